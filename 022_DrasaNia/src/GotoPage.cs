/*
 * Collects a page number in a reusable dialog that is hidden rather than closed. Show clears and
 * focuses the entry. OK sets the owner's SuppressActivateMsg, hides the form and then raises OnOk.
 * Cancel only hides it.
 */
using System;
using System.Windows.Forms;

using Pronto;

namespace DrasaNia
{
	/// <summary>
	/// Asks for a page number; the viewer reads it with GetPageNum from its OnOk handler and checks
	/// it against the page count.
	/// </summary>
	public class GotoPage : System.Windows.Forms.Form
	{
		private FormReader FormReader;
		private PDFViewer OwnerPDFViewer;
		public event System.EventHandler OnOk;
		private System.Windows.Forms.Label label1;
		private Pronto.Controls.TextBox PageTextBox;
		private System.Windows.Forms.Button OkButton;
		private System.Windows.Forms.Button CancelButton;

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.PageTextBox = new Pronto.Controls.TextBox();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.label1.Location = new System.Drawing.Point(3, 22);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(95, 20);
			this.label1.Text = "Page number:";
			this.PageTextBox.Location = new System.Drawing.Point(104, 22);
			this.PageTextBox.Name = "PageTextBox";
			this.PageTextBox.Size = new System.Drawing.Size(155, 23);
			this.PageTextBox.TabIndex = 0;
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
			this.Controls.Add(this.PageTextBox);
			this.Controls.Add(this.label1);
			this.Name = "GotoPage";
			this.Text = "Go to Page";
			this.ResumeLayout(false);
		}

		public GotoPage(PDFViewer owner)
		{
			this.OwnerPDFViewer = owner;
			InitializeComponent();
			this.FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("PDFViewer.xml", null);
			FormReader.SetDefaultButton(OkButton);
			FormReader.SetCancelButton(CancelButton);
		}

		public new void Show()
		{
			// Emptied on every Show, so a number typed before a cancel is not offered again.
			PageTextBox.Text = "";
			PageTextBox.Focus();
			base.Show();
		}

		/// <summary>The 1-based page typed; 0 when the entry is not a number.</summary>
		public int GetPageNum()
		{
			int page;
			// Trim lets " 12 " parse as 12. An empty entry, "abc" or a value beyond the int range
			// gives 0. Negative input such as "-3" parses and is returned unchanged.
			return int.TryParse(PageTextBox.Text.Trim(), out page) ? page : 0;
		}

		private void OkButton_Click(object sender, System.EventArgs e)
		{
			// Set on the owner before Hide, so it is already true when the form hides and when
			// OnOk handlers run.
			OwnerPDFViewer.SuppressActivateMsg = true;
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
