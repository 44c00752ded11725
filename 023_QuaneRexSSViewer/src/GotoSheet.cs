/*
 * Offers the workbook's sheets for selection in a dialog that is hidden rather than closed. Show
 * neither fills nor resets the list, so entries and selection are whatever the last AddSheets call
 * left. OK hides the form and raises OnOk, while Cancel only hides it.
 */
using System;
using System.Windows.Forms;

using Pronto;

namespace QuaneRexSSViewer
{
	/// <summary>
	/// Lists the workbook's sheets by name; the viewer reads the choice with GetSheet from its OnOk
	/// handler.
	/// </summary>
	public class GotoSheet : System.Windows.Forms.Form
	{
		private FormReader FormReader;
		public event System.EventHandler OnOk;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox SheetListBox;
		private System.Windows.Forms.Button OkButton;
		private System.Windows.Forms.Button CancelButton;

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.SheetListBox = new System.Windows.Forms.ListBox();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.label1.Location = new System.Drawing.Point(3, 15);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(95, 20);
			this.label1.Text = "Sheet:";
			this.SheetListBox.Location = new System.Drawing.Point(104, 15);
			this.SheetListBox.Name = "SheetListBox";
			this.SheetListBox.Size = new System.Drawing.Size(155, 80);
			this.SheetListBox.TabIndex = 0;
			this.OkButton.Location = new System.Drawing.Point(3, 113);
			this.OkButton.Name = "OkButton";
			this.OkButton.Size = new System.Drawing.Size(72, 20);
			this.OkButton.TabIndex = 1;
			this.OkButton.Text = "OK";
			this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
			this.CancelButton.Location = new System.Drawing.Point(187, 113);
			this.CancelButton.Name = "CancelButton";
			this.CancelButton.Size = new System.Drawing.Size(72, 20);
			this.CancelButton.TabIndex = 2;
			this.CancelButton.Text = "Cancel";
			this.CancelButton.Click += new System.EventHandler(this.CancelButton_Click);
			this.ClientSize = new System.Drawing.Size(262, 136);
			this.Controls.Add(this.CancelButton);
			this.Controls.Add(this.OkButton);
			this.Controls.Add(this.SheetListBox);
			this.Controls.Add(this.label1);
			this.Name = "GotoSheet";
			this.Text = "Go to Sheet";
			this.ResumeLayout(false);
		}

		public GotoSheet()
		{
			InitializeComponent();
			this.FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("SSViewer.xml", null);
			FormReader.SetDefaultButton(OkButton);
			FormReader.SetCancelButton(CancelButton);
		}

		/// <summary>Fills the list with the sheet names in workbook order, the current sheet selected.</summary>
		public void AddSheets(Spreadsheet ss)
		{
			// Clearing first lets the same dialog be refilled for another workbook without keeping
			// old names.
			SheetListBox.Items.Clear();
			for (int i = 0; i < ss.SheetCount; i++)
				SheetListBox.Items.Add(ss.SheetName(i));
			// With no current sheet, or an index past the list, the selection stays empty after
			// Clear. GetSheet then reports false until the user picks a sheet.
			if (ss.Sheet != null && ss.Sheet.Idx < SheetListBox.Items.Count)
				SheetListBox.SelectedIndex = ss.Sheet.Idx;
		}

		public new void Show()
		{
			SheetListBox.Focus();
			base.Show();
		}

		/// <summary>The index of the chosen sheet; false when none is chosen.</summary>
		public bool GetSheet(out int s)
		{
			// SelectedIndex is -1 when nothing is selected. A position equals the workbook index
			// because AddSheets adds names in order from 0.
			s = SheetListBox.SelectedIndex;
			return s >= 0;
		}

		private void OkButton_Click(object sender, System.EventArgs e)
		{
			this.Hide();
			if (OnOk != null)
				OnOk(sender, e);
		}

		private void CancelButton_Click(object sender, System.EventArgs e)
		{
			this.Hide();
		}
	}
}
