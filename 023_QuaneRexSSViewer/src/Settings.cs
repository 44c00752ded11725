/*
 * Shows one checkbox for comment notifications. The property reads and writes the checkbox
 * directly, so the value lives only in the control.
 */
using System;
using System.Windows.Forms;

using Pronto;

namespace QuaneRexSSViewer
{
	/// <summary>
	/// The viewer's settings: whether arriving at a cell with a comment is announced. The viewer
	/// sets ShowCellCommentNotify before Show and reads it back in its OnOk handler.
	/// </summary>
	public class Settings : System.Windows.Forms.Form
	{
		private FormReader FormReader;
		public event System.EventHandler OnOk;
		private System.Windows.Forms.CheckBox CommentNotifyCheckBox;
		private System.Windows.Forms.Button OkButton;
		private System.Windows.Forms.Button CancelButton;

		private void InitializeComponent()
		{
			this.CommentNotifyCheckBox = new System.Windows.Forms.CheckBox();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.CommentNotifyCheckBox.Location = new System.Drawing.Point(3, 22);
			this.CommentNotifyCheckBox.Name = "CommentNotifyCheckBox";
			this.CommentNotifyCheckBox.Size = new System.Drawing.Size(256, 20);
			this.CommentNotifyCheckBox.TabIndex = 0;
			this.CommentNotifyCheckBox.Text = "Notify cell comments";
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
			this.Controls.Add(this.CommentNotifyCheckBox);
			this.Name = "Settings";
			this.Text = "Settings";
			this.ResumeLayout(false);
		}

		public Settings()
		{
			InitializeComponent();
			this.FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("SSViewer.xml", null);
			FormReader.SetDefaultButton(OkButton);
			FormReader.SetCancelButton(CancelButton);
		}

		public bool ShowCellCommentNotify
		{
			// Because the checkbox holds the value, a tick changed before Cancel stays in the
			// control until the viewer sets this property again.
			get { return CommentNotifyCheckBox.Checked; }
			set { CommentNotifyCheckBox.Checked = value; }
		}

		public new void Show()
		{
			CommentNotifyCheckBox.Focus();
			base.Show();
		}

		private void OkButton_Click(object sender, System.EventArgs e)
		{
			// Hide comes before OnOk, so the handler reads ShowCellCommentNotify with the dialog
			// already hidden.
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
