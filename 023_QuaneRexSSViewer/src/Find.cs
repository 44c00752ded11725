/*
 * Shows a modeless find dialog that collects search text and options and hands them to the owning
 * SSViewer through SendFind. New opens it ready for fresh input, and Repeat searches again at once
 * when text is left over. While a search runs, the input controls are locked and a read-only box
 * shows the localized searching message. Cancel asks the owner to stop a running search, then
 * hides the form, which clears the searching flag.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace QuaneRexSSViewer
{
	/// <summary>
	/// Summary description for Find.
	/// </summary>
	public class Find : System.Windows.Forms.Form
	{
		private Pronto.FormReader FormReader;
		private SSViewer OwnerSSViewer;
		/// <summary>
		/// Set by SetSearching and cleared by Hide; CancelButton_Click reads it to decide whether
		/// the owner needs a cancel request.
		/// </summary>
		private bool Searching;
		private System.Windows.Forms.Label label1;
		private Pronto.Controls.TextBox FindTxtBox;
		private System.Windows.Forms.CheckBox MatchCheckBox;
		private System.Windows.Forms.Button FindButton;
		private System.Windows.Forms.Button CancelButton;
		private System.Windows.Forms.CheckBox FindBackCheckBox;
		private Pronto.Controls.TextBox SearchingTB;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ListBox SearchWithinList;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.ListBox SearchByList;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;

		public Find(SSViewer owner)
		{
			OwnerSSViewer = owner;
			InitializeComponent();
			// Runs after InitializeComponent, because localization and the default and cancel
			// button setup need the controls to exist.
			FormReader = new Pronto.FormReader(this, false);
			FormReader.LocalizeControls("SSViewer.xml", null);
			FormReader.SetDefaultButton(FindButton);
			FormReader.SetCancelButton(CancelButton);
			FindTxtBox.Text = "";
			MatchCheckBox.Checked = false;
			FindBackCheckBox.Checked = false;

			// Get Lists from resources
			SearchWithinList.DataSource = Pronto.Strings.ConvertToWordList(owner.Strings.SearchWithinList);
			SearchByList.DataSource = Pronto.Strings.ConvertToWordList(owner.Strings.SearchByList);

			// Index 0 must match SearchWithin.Worksheet and SearchBy.Rows, since SetSearching
			// compares the selected index against those enum values.
			SearchWithinList.SelectedIndex = 0; // Worksheet;
			SearchByList.SelectedIndex = 0; // Rows;
		}

		public void New()
		{
			SetSearching(false);
			Show();
		}

		public void Repeat()
		{
			// With empty text this acts like New and leaves the dialog editable.
			SetSearching(!string.IsNullOrEmpty(FindTxtBox.Text));
			Show();
		}

		
		public string GetText()
		{
			return FindTxtBox.Text;
		}
		
		private void SetSearching(bool searching)
		{
			Searching = searching;
			// Swaps the _TEXT_ placeholder for the current search text, even when the search is
			// being turned off.
			SearchingTB.Text = OwnerSSViewer.Strings.SearchingMsg.Replace("_TEXT_", FindTxtBox.Text);

			FindTxtBox.Enabled = ! searching;
			SearchWithinList.Enabled = ! searching;
			SearchByList.Enabled = ! searching;
			FindBackCheckBox.Enabled = ! Searching;
			MatchCheckBox.Enabled = ! searching;
			FindButton.Enabled = ! searching;
			SearchingTB.Enabled = searching;

			if (searching)
			{
				bool searchWithinSheet = SearchWithinList.SelectedIndex == (int)SearchWithin.Worksheet;
				bool searchRowWise = SearchByList.SelectedIndex == (int)SearchBy.Rows;
				// The second argument means forward, so it is the inverse of the backwards check
				// box.
				OwnerSSViewer.SendFind(FindTxtBox.Text, ! FindBackCheckBox.Checked, MatchCheckBox.Checked, searchWithinSheet, searchRowWise);
				SearchingTB.Focus();
			}
			else 
			{
				FindTxtBox.Focus();
			}

		}

		private void FindButton_Click(object sender, System.EventArgs e)
		{
			// An empty search string starts no search; focus goes back to the text box instead.
			if (string.IsNullOrEmpty(FindTxtBox.Text))
			{
				FindTxtBox.Focus();
				return;
			}
			SetSearching(true);
		}

		private void CancelButton_Click(object sender, System.EventArgs e)
		{
			if (Searching)
			{
				OwnerSSViewer.SendFindCancel();
			}
			Hide();
		}

		public void Hide()
		{
			// Clearing the flag first means a later Cancel after reopening does not send a stale
			// cancel to the owner.
			Searching = false;
			base.Hide();
		}

		public bool IsSearching()
		{
			return Searching;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.FindTxtBox = new Pronto.Controls.TextBox();
			this.MatchCheckBox = new System.Windows.Forms.CheckBox();
			this.FindButton = new System.Windows.Forms.Button();
			this.CancelButton = new System.Windows.Forms.Button();
			this.FindBackCheckBox = new System.Windows.Forms.CheckBox();
			this.SearchingTB = new Pronto.Controls.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.SearchWithinList = new System.Windows.Forms.ListBox();
			this.label3 = new System.Windows.Forms.Label();
			this.SearchByList = new System.Windows.Forms.ListBox();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(3, 15);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(95, 20);
			this.label1.Text = "Search for:";
			// 
			// FindTxtBox
			// 
			this.FindTxtBox.Location = new System.Drawing.Point(104, 15);
			this.FindTxtBox.Name = "FindTxtBox";
			this.FindTxtBox.Size = new System.Drawing.Size(163, 23);
			this.FindTxtBox.TabIndex = 0;
			// 
			// MatchCheckBox
			// 
			this.MatchCheckBox.Location = new System.Drawing.Point(3, 92);
			this.MatchCheckBox.Name = "MatchCheckBox";
			this.MatchCheckBox.Size = new System.Drawing.Size(111, 20);
			this.MatchCheckBox.TabIndex = 1;
			this.MatchCheckBox.Text = "Match Case";
			// 
			// FindButton
			// 
			this.FindButton.Location = new System.Drawing.Point(3, 123);
			this.FindButton.Name = "FindButton";
			this.FindButton.Size = new System.Drawing.Size(100, 20);
			this.FindButton.TabIndex = 3;
			this.FindButton.Text = "Search";
			this.FindButton.Click += new System.EventHandler(this.FindButton_Click);
			// 
			// CancelButton
			// 
			this.CancelButton.Location = new System.Drawing.Point(167, 123);
			this.CancelButton.Name = "CancelButton";
			this.CancelButton.Size = new System.Drawing.Size(100, 20);
			this.CancelButton.TabIndex = 4;
			this.CancelButton.Text = "Cancel";
			this.CancelButton.Click += new System.EventHandler(this.CancelButton_Click);
			// 
			// FindBackCheckBox
			// 
			this.FindBackCheckBox.Location = new System.Drawing.Point(120, 92);
			this.FindBackCheckBox.Name = "FindBackCheckBox";
			this.FindBackCheckBox.Size = new System.Drawing.Size(147, 20);
			this.FindBackCheckBox.TabIndex = 2;
			this.FindBackCheckBox.Text = "Search Backwards";
			// 
			// SearchingTB
			// 
			this.SearchingTB.Enabled = false;
			this.SearchingTB.Location = new System.Drawing.Point(3, 149);
			this.SearchingTB.Name = "SearchingTB";
			this.SearchingTB.ReadOnly = true;
			this.SearchingTB.Size = new System.Drawing.Size(264, 23);
			this.SearchingTB.TabIndex = 6;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(3, 44);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(95, 20);
			this.label2.Text = "Search within:";
			// 
			// SearchWithinList
			// 
			this.SearchWithinList.Location = new System.Drawing.Point(104, 44);
			this.SearchWithinList.Name = "SearchWithinList";
			this.SearchWithinList.Size = new System.Drawing.Size(163, 18);
			this.SearchWithinList.TabIndex = 9;
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(3, 68);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(95, 20);
			this.label3.Text = "Search by:";
			// 
			// SearchByList
			// 
			this.SearchByList.Location = new System.Drawing.Point(104, 68);
			this.SearchByList.Name = "SearchByList";
			this.SearchByList.Size = new System.Drawing.Size(163, 18);
			this.SearchByList.TabIndex = 12;
			// 
			// Find
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(270, 175);
			this.ControlBox = false;
			this.Controls.Add(this.SearchByList);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.SearchWithinList);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.SearchingTB);
			this.Controls.Add(this.FindBackCheckBox);
			this.Controls.Add(this.CancelButton);
			this.Controls.Add(this.FindButton);
			this.Controls.Add(this.MatchCheckBox);
			this.Controls.Add(this.FindTxtBox);
			this.Controls.Add(this.label1);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "Find";
			this.Text = "Find";
			this.ResumeLayout(false);

		}
		#endregion
		
		/// <summary>
		/// Member order matches the list positions, for example Workbook is 1, the second entry.
		/// </summary>
		public enum SearchWithin
		{
			Worksheet, Workbook
		}

		public enum SearchBy
		{
			Rows, Cols
		}
	}
}
