/*
 * Shows a read-only dialog with a spreadsheet's filename, sheet count, active sheet label and
 * dimensions. The constructor builds the controls, localizes them from SSViewer.xml and makes OK
 * both the default and cancel button. Callers fill the fields with SetInfo, and OK hides the form
 * instead of closing it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Pronto;
using Pronto.Controls;

namespace QuaneRexSSViewer {
	public class Info : System.Windows.Forms.Form {
		FormReader FormReader;
		private string SheetNameStr;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Button OkButton;
		private Label FilenameLabel;
		private Pronto.Controls.TextBox FilenameTextBox;
		private Pronto.Controls.TextBox SheetCountTextBox;
		private Label SheetCountLabel;
		private Pronto.Controls.TextBox ActiveTextBox;
		private Label ActiveLabel;
		private Pronto.Controls.TextBox ActiveDimsTextBox;
		private Label ActiveDimsLabel;

		#region Windows Form Designer generated code
		public Info(string sheetNameStr) {
            InitializeComponent();
			SheetNameStr = sheetNameStr;
			FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("SSViewer.xml", null);
			FormReader.SetDefaultButton(OkButton);
			FormReader.SetCancelButton(OkButton);
        }

		public void SetInfo(Spreadsheet ss) {
			// A null spreadsheet leaves any earlier text in place.
			if(ss != null) {
				FilenameTextBox.Text = ss.Filename;
				SheetCountTextBox.Text = ss.SheetCount.ToString();

				ActiveDimsTextBox.Text = ss.Sheet.Dimensions;
				if(!String.IsNullOrEmpty(ss.Sheet.Name)) {
					// SheetNameStr is a template: for example "Sheet _NUM_: _NAME_" with
					// zero-based Idx 0 and name "Data" gives "Sheet 1: Data".
					string s = SheetNameStr.Replace("_NUM_", (ss.Sheet.Idx + 1).ToString());
					ActiveTextBox.Text = s.Replace("_NAME_", ss.Sheet.Name);
				}
				else
					ActiveTextBox.Text = (ss.Sheet.Idx + 1).ToString();
			}
		}

        /// <summary>
        /// Declared with new, so a call through a Form reference skips this focus step.
        /// </summary>
        public new void Show() {
			FilenameTextBox.Focus();
            base.Show();
        }

		private void OkButton_Click(object sender, System.EventArgs e) {
			Hide();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if(components != null) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent() {
			this.OkButton = new System.Windows.Forms.Button();
			this.FilenameLabel = new System.Windows.Forms.Label();
			this.FilenameTextBox = new Pronto.Controls.TextBox();
			this.SheetCountTextBox = new Pronto.Controls.TextBox();
			this.SheetCountLabel = new System.Windows.Forms.Label();
			this.ActiveTextBox = new Pronto.Controls.TextBox();
			this.ActiveLabel = new System.Windows.Forms.Label();
			this.ActiveDimsTextBox = new Pronto.Controls.TextBox();
			this.ActiveDimsLabel = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// OkButton
			// 
			this.OkButton.Location = new System.Drawing.Point(126, 152);
			this.OkButton.Name = "OkButton";
			this.OkButton.Size = new System.Drawing.Size(72, 20);
			this.OkButton.TabIndex = 0;
			this.OkButton.Text = "Ok";
			this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
			// 
			// FilenameLabel
			// 
			this.FilenameLabel.Location = new System.Drawing.Point(3, 24);
			this.FilenameLabel.Name = "FilenameLabel";
			this.FilenameLabel.Size = new System.Drawing.Size(159, 20);
			this.FilenameLabel.Text = "Filename:";
			// 
			// FilenameTextBox
			// 
			this.FilenameTextBox.Location = new System.Drawing.Point(168, 24);
			this.FilenameTextBox.Name = "FilenameTextBox";
			this.FilenameTextBox.NonLiteraryContext = true;
			this.FilenameTextBox.ParserControlData = Pronto.ParserControl.AllSymbols;
			this.FilenameTextBox.ReadOnly = true;
			this.FilenameTextBox.Size = new System.Drawing.Size(147, 23);
			this.FilenameTextBox.TabIndex = 2;
			// 
			// SheetCountTextBox
			// 
			this.SheetCountTextBox.Location = new System.Drawing.Point(168, 53);
			this.SheetCountTextBox.Name = "SheetCountTextBox";
			this.SheetCountTextBox.ReadOnly = true;
			this.SheetCountTextBox.Size = new System.Drawing.Size(147, 23);
			this.SheetCountTextBox.TabIndex = 4;
			// 
			// SheetCountLabel
			// 
			this.SheetCountLabel.Location = new System.Drawing.Point(3, 53);
			this.SheetCountLabel.Name = "SheetCountLabel";
			this.SheetCountLabel.Size = new System.Drawing.Size(159, 20);
			this.SheetCountLabel.Text = "Sheet Count:";
			// 
			// ActiveTextBox
			// 
			this.ActiveTextBox.Location = new System.Drawing.Point(168, 82);
			this.ActiveTextBox.Name = "ActiveTextBox";
			this.ActiveTextBox.ReadOnly = true;
			this.ActiveTextBox.Size = new System.Drawing.Size(147, 23);
			this.ActiveTextBox.TabIndex = 7;
			this.ActiveTextBox.UseReadingVoiceForContent = true;
			// 
			// ActiveLabel
			// 
			this.ActiveLabel.Location = new System.Drawing.Point(3, 82);
			this.ActiveLabel.Name = "ActiveLabel";
			this.ActiveLabel.Size = new System.Drawing.Size(159, 20);
			this.ActiveLabel.Text = "Active Sheet:";
			// 
			// ActiveDimsTextBox
			// 
			this.ActiveDimsTextBox.Location = new System.Drawing.Point(168, 111);
			this.ActiveDimsTextBox.Name = "ActiveDimsTextBox";
			this.ActiveDimsTextBox.ReadOnly = true;
			this.ActiveDimsTextBox.Size = new System.Drawing.Size(147, 23);
			this.ActiveDimsTextBox.TabIndex = 10;
			this.ActiveDimsTextBox.UncontractedContext = true;
			// 
			// ActiveDimsLabel
			// 
			this.ActiveDimsLabel.Location = new System.Drawing.Point(3, 111);
			this.ActiveDimsLabel.Name = "ActiveDimsLabel";
			this.ActiveDimsLabel.Size = new System.Drawing.Size(159, 20);
			this.ActiveDimsLabel.Text = "Active Sheet Dimensions:";
			// 
			// Info
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(318, 175);
			this.ControlBox = false;
			this.Controls.Add(this.ActiveDimsTextBox);
			this.Controls.Add(this.ActiveDimsLabel);
			this.Controls.Add(this.ActiveTextBox);
			this.Controls.Add(this.ActiveLabel);
			this.Controls.Add(this.SheetCountTextBox);
			this.Controls.Add(this.SheetCountLabel);
			this.Controls.Add(this.FilenameTextBox);
			this.Controls.Add(this.FilenameLabel);
			this.Controls.Add(this.OkButton);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "Info";
			this.Text = "Spreadsheet Information";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
