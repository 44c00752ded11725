/*
 * A find dialog that sends text searches to the owning WebBrowser and tracks whether one is under
 * way. New opens it ready for input, and Repeat reruns the current text at once. Cancel or Hide
 * clears the searching state that IsSearching reports.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZendaVan
{
	public class Find : System.Windows.Forms.Form
	{
		private Pronto.FormReader FormReader;
      private WebBrowser OwnerWebBrowser;

      private bool Searching;

      private System.ComponentModel.IContainer components = null;
      private System.Windows.Forms.Label label1;
      private Pronto.Controls.TextBox FindTxtBox;
      private System.Windows.Forms.CheckBox MatchCheckBox;
      private System.Windows.Forms.Button FindButton;
      private new System.Windows.Forms.Button CancelButton;
      private System.Windows.Forms.CheckBox FindBackCheckBox;
      private System.Windows.Forms.TextBox SearchingTB;

		public Find(WebBrowser owner)
		{
         OwnerWebBrowser = owner;
			InitializeComponent();

			FormReader = new Pronto.FormReader(this, false);

         // localize controls
         FormReader.LocalizeControls("WebBrowser.xml", null);

         FormReader.SetDefaultButton(FindButton);
         FormReader.SetCancelButton(CancelButton);

			FindTxtBox.Text = "";
			MatchCheckBox.Checked = false;
         FindBackCheckBox.Checked = false;
		}

      public void New()
      {
         // new find
         SetSearching(false);
         this.Show();
      }

      /// <summary>
      /// With an empty box Repeat behaves like New and only shows the dialog for input.
      /// </summary>
      public void Repeat()
      {
         // find next
         SetSearching(!string.IsNullOrEmpty(FindTxtBox.Text));
         this.Show();
      }

      public string GetText()
      {
         return FindTxtBox.Text;
      }

      /// <summary>
      /// Switches between input mode and searching mode. While searching, the inputs are disabled
      /// and the read-only status box takes focus, showing SearchingMsg with _TEXT_ replaced by the
      /// search text. Entering searching mode sends the search, forward unless Search Backwards is
      /// checked.
      /// </summary>
      private void SetSearching(bool searching)
      {
         this.Searching = searching;
         SearchingTB.Text = OwnerWebBrowser.Strings.SearchingMsg.Replace("_TEXT_", FindTxtBox.Text);
         FindTxtBox.Enabled = !searching;
         FindBackCheckBox.Enabled = !Searching;
         MatchCheckBox.Enabled = !searching;
         FindButton.Enabled = !searching;
         SearchingTB.Enabled = searching;

         if (searching)
         {
            OwnerWebBrowser.SendFind(FindTxtBox.Text, !FindBackCheckBox.Checked, MatchCheckBox.Checked);
            SearchingTB.Focus();
         }
         else
         {
            FindTxtBox.Focus();
         }
      }

		private void FindButton_Click(object sender, System.EventArgs e)
		{
			if (string.IsNullOrEmpty(FindTxtBox.Text))
			{
				FindTxtBox.Focus();
            return;
			}

         SetSearching(true);
		}

		private void CancelButton_Click(object sender, System.EventArgs e)
		{
         // A cancel goes to the browser only while a search runs; in input mode the dialog is just
         // hidden.
         if (Searching)
         {
            OwnerWebBrowser.SendFindCancel();
         }
         Hide();
		}

      /// <summary>
      /// Hides the base Hide so that Searching is cleared; a call through a Form reference skips
      /// that.
      /// </summary>
      public new void Hide()
      {
         Searching = false;
         base.Hide();
      }

      public bool IsSearching()
      {
         return Searching;
      }

      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      private void InitializeComponent()
      {
         this.label1 = new System.Windows.Forms.Label();
         this.FindTxtBox = new Pronto.Controls.TextBox();
         this.MatchCheckBox = new System.Windows.Forms.CheckBox();
         this.FindButton = new System.Windows.Forms.Button();
         this.CancelButton = new System.Windows.Forms.Button();
         this.FindBackCheckBox = new System.Windows.Forms.CheckBox();
         this.SearchingTB = new System.Windows.Forms.TextBox();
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
         this.MatchCheckBox.Location = new System.Drawing.Point(3, 53);
         this.MatchCheckBox.Name = "MatchCheckBox";
         this.MatchCheckBox.Size = new System.Drawing.Size(111, 20);
         this.MatchCheckBox.TabIndex = 1;
         this.MatchCheckBox.Text = "Match Case";
         // 
         // FindButton
         // 
         this.FindButton.Location = new System.Drawing.Point(3, 90);
         this.FindButton.Name = "FindButton";
         this.FindButton.Size = new System.Drawing.Size(100, 20);
         this.FindButton.TabIndex = 3;
         this.FindButton.Text = "Search";
         this.FindButton.Click += new System.EventHandler(this.FindButton_Click);
         // 
         // CancelButton
         // 
         this.CancelButton.Location = new System.Drawing.Point(167, 90);
         this.CancelButton.Name = "CancelButton";
         this.CancelButton.Size = new System.Drawing.Size(100, 20);
         this.CancelButton.TabIndex = 4;
         this.CancelButton.Text = "Cancel";
         this.CancelButton.Click += new System.EventHandler(this.CancelButton_Click);
         // 
         // FindBackCheckBox
         // 
         this.FindBackCheckBox.Location = new System.Drawing.Point(120, 53);
         this.FindBackCheckBox.Name = "FindBackCheckBox";
         this.FindBackCheckBox.Size = new System.Drawing.Size(147, 20);
         this.FindBackCheckBox.TabIndex = 2;
         this.FindBackCheckBox.Text = "Search Backwards";
         // 
         // SearchingTB
         // 
         this.SearchingTB.Enabled = false;
         this.SearchingTB.Location = new System.Drawing.Point(3, 121);
         this.SearchingTB.Name = "SearchingTB";
         this.SearchingTB.ReadOnly = true;
         this.SearchingTB.Size = new System.Drawing.Size(264, 23);
         this.SearchingTB.TabIndex = 6;
         // 
         // Find
         // 
         this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
         this.AutoScroll = true;
         this.ClientSize = new System.Drawing.Size(270, 147);
         this.ControlBox = false;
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
	}
}
