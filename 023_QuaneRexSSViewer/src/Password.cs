/*
 * Prompts for a workbook password in a dialog that is hidden rather than closed. Show clears the
 * masked entry. OK refuses an empty entry with a warning that shows the message given to the
 * constructor; otherwise it hides the form and raises OnOk. Cancel hides the form and then raises
 * OnCancel.
 */
using System;
using System.Windows.Forms;

using Pronto;
using Pronto.StandardDialogs;

namespace QuaneRexSSViewer
{
	/// <summary>
	/// Password prompt for a protected workbook. The viewer keeps the file to open again in
	/// Filename and reads the entry with GetPassword from its OnOk handler; Cancel raises OnCancel.
	/// </summary>
	public class Password : System.Windows.Forms.Form
	{
		private FormReader FormReader;
		private string RequiredMsg;
		public string Filename = "";
		public event System.EventHandler OnOk;
		public event System.EventHandler OnCancel;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox PasswordTextBox;
		private System.Windows.Forms.Button OkButton;
		private System.Windows.Forms.Button CancelButton;

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.PasswordTextBox = new System.Windows.Forms.TextBox();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.label1.Location = new System.Drawing.Point(3, 22);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(72, 20);
			this.label1.Text = "Password";
			this.PasswordTextBox.Location = new System.Drawing.Point(81, 22);
			this.PasswordTextBox.Name = "PasswordTextBox";
			this.PasswordTextBox.Size = new System.Drawing.Size(178, 23);
			this.PasswordTextBox.TabIndex = 0;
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
			this.Controls.Add(this.PasswordTextBox);
			this.Controls.Add(this.label1);
			this.Name = "Password";
			this.Text = "Password";
			this.ResumeLayout(false);
		}

		public Password(string requiredMsg)
		{
			RequiredMsg = requiredMsg;
			InitializeComponent();
			// Masking is set after InitializeComponent, since the text box exists only once that
			// has run.
			PasswordTextBox.PasswordChar = '*';
			this.FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("SSViewer.xml", null);
			FormReader.SetDefaultButton(OkButton);
			FormReader.SetCancelButton(CancelButton);
		}

		public new void Show()
		{
			// Emptied on each Show, so a rejected password is not offered again when the dialog
			// reappears.
			PasswordTextBox.Text = "";
			PasswordTextBox.Focus();
			base.Show();
		}

		public string GetPassword()
		{
			// Not trimmed, so leading or trailing spaces stay part of the password.
			return PasswordTextBox.Text;
		}

		private void OkButton_Click(object sender, System.EventArgs e)
		{
			// An empty entry keeps the dialog open with a warning.
			if (PasswordTextBox.Text.Length == 0)
			{
				PasswordTextBox.Focus();
				// The form stays visible, so OK can be pressed again after typing.
				MsgBox.ShowMessage(RequiredMsg, MsgBox.enMessageType.warning);
				return;
			}
			this.Hide();
			if (OnOk != null)
				OnOk(sender, e);
		}

		private void CancelButton_Click(object sender, System.EventArgs e)
		{
			this.Hide();
			// Raised after Hide, so handlers see the dialog already gone.
			if (OnCancel != null)
				OnCancel(sender, e);
		}
	}
}
