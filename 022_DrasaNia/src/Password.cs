/*
 * Asks for a password for the owning PDFViewer and reports the result through the OnOk and
 * OnCancel events rather than a dialog result. Callers subscribe, call Show, and read GetPassword
 * in the OnOk handler; each Show clears the previous entry. Text is masked with '*' and captions
 * are localized from PDFViewer.xml.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Pronto;
using Pronto.StandardDialogs;


namespace DrasaNia
{
	public class Password : System.Windows.Forms.Form
	{
        private FormReader FormReader;
        public event System.EventHandler OnOk;
        public event System.EventHandler OnCancel;
        private PDFViewer OwnerPDFViewer;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button OkButton;
        private System.Windows.Forms.Button CancelButton;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox PasswordTextBox;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.OkButton = new System.Windows.Forms.Button();
            this.CancelButton = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.PasswordTextBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // OkButton
            // 
            this.OkButton.Location = new System.Drawing.Point(3, 113);
            this.OkButton.Name = "OkButton";
            this.OkButton.Size = new System.Drawing.Size(72, 20);
            this.OkButton.TabIndex = 0;
            this.OkButton.Text = "OK";
            this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
            // 
            // CancelButton
            // 
            this.CancelButton.Location = new System.Drawing.Point(187, 113);
            this.CancelButton.Name = "CancelButton";
            this.CancelButton.Size = new System.Drawing.Size(72, 20);
            this.CancelButton.TabIndex = 1;
            this.CancelButton.Text = "Cancel";
            this.CancelButton.Click += new System.EventHandler(this.CancelButton_Click);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(3, 22);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(72, 20);
            this.label1.Text = "Password";
            // 
            // PasswordTextBox
            // 
            this.PasswordTextBox.Location = new System.Drawing.Point(81, 22);
            this.PasswordTextBox.Name = "PasswordTextBox";
            this.PasswordTextBox.Size = new System.Drawing.Size(178, 23);
            this.PasswordTextBox.TabIndex = 3;
            // 
            // Password
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(262, 136);
            this.Controls.Add(this.PasswordTextBox);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.CancelButton);
            this.Controls.Add(this.OkButton);
            this.Name = "Password";
            this.Text = "Password";
            this.ResumeLayout(false);

        }
        #endregion

        public Password(PDFViewer owner)
        {
            this.OwnerPDFViewer = owner;

            InitializeComponent();

            PasswordTextBox.PasswordChar = '*';

            this.FormReader = new FormReader(this, false);
            FormReader.LocalizeControls("PDFViewer.xml", null);
            FormReader.SetDefaultButton(OkButton);
            FormReader.SetCancelButton(CancelButton);
        }

        /// <summary>
        /// Clearing here means a second Show, for example after an earlier OnOk, starts from an
        /// empty box.
        /// </summary>
        public new void Show()
        {
            PasswordTextBox.Text = "";
            PasswordTextBox.Focus();
            base.Show();
        }

        /// <summary>
        /// Returns the whole entry, spaces included: "abc def" gives "abc def", and an empty box
        /// gives "".
        /// </summary>
        public string GetPassword()
        {
            return PasswordTextBox.Text;
        }

        #region Events
        private void OkButton_Click(object sender, System.EventArgs e)
        {
            // Only an empty box is refused, so a box of spaces passes. The warning uses the
            // owner's PWRequiredMsg and the form stays open.
            if (PasswordTextBox.Text.Length == 0)
            {
                PasswordTextBox.Focus();
                MsgBox.ShowMessage(OwnerPDFViewer.Strings.PWRequiredMsg, Pronto.StandardDialogs.MsgBox.enMessageType.warning);
                return;
            }
            // The viewer flag is set and the form hidden before OnOk runs, so a handler can call
            // Show again to ask once more.
            OwnerPDFViewer.SuppressActivateMsg = true;
            this.Hide();
            if (OnOk != null)
                OnOk(sender, e);
        }

        private void CancelButton_Click(object sender, System.EventArgs e)
        {
            this.Hide();
            // Nothing is cleared on cancel; the next Show empties the box.
            if (OnCancel != null)
                OnCancel(sender, e);
        }
        #endregion
    }
}
