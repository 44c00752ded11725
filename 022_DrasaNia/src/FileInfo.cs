/*
 * Shows a file's name, page count and two optional status messages in read-only boxes, with
 * captions localized from PDFViewer.xml through a FormReader. The form disposes itself on OK or as
 * soon as it loses activation, so each display needs a new instance.
 */
using System;
using System.IO;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Pronto;

namespace DrasaNia
{
	public class FileInfo : System.Windows.Forms.Form
	{
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Label labelFilename;
        private System.Windows.Forms.TextBox FilenameTextBox;
        private System.Windows.Forms.TextBox PageCountTextBox;
        private System.Windows.Forms.Label labelPageCount;
        private System.Windows.Forms.Button OkButton;
        private TextBox CopyProtectedTextBox;
        private TextBox HasBookmarksTextBox;

        private FormReader FormReader;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if( disposing && (components != null) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.labelFilename = new System.Windows.Forms.Label();
            this.FilenameTextBox = new System.Windows.Forms.TextBox();
            this.PageCountTextBox = new System.Windows.Forms.TextBox();
            this.labelPageCount = new System.Windows.Forms.Label();
            this.OkButton = new System.Windows.Forms.Button();
            this.CopyProtectedTextBox = new System.Windows.Forms.TextBox();
            this.HasBookmarksTextBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // labelFilename
            // 
            this.labelFilename.Location = new System.Drawing.Point(3, 14);
            this.labelFilename.Name = "labelFilename";
            this.labelFilename.Size = new System.Drawing.Size(100, 20);
            this.labelFilename.Text = "Filename:";
            // 
            // FilenameTextBox
            // 
            this.FilenameTextBox.Location = new System.Drawing.Point(109, 14);
            this.FilenameTextBox.Name = "FilenameTextBox";
            this.FilenameTextBox.ReadOnly = true;
            this.FilenameTextBox.Size = new System.Drawing.Size(131, 23);
            this.FilenameTextBox.TabIndex = 1;
            // 
            // PageCountTextBox
            // 
            this.PageCountTextBox.Location = new System.Drawing.Point(109, 43);
            this.PageCountTextBox.Name = "PageCountTextBox";
            this.PageCountTextBox.ReadOnly = true;
            this.PageCountTextBox.Size = new System.Drawing.Size(131, 23);
            this.PageCountTextBox.TabIndex = 3;
            // 
            // labelPageCount
            // 
            this.labelPageCount.Location = new System.Drawing.Point(3, 43);
            this.labelPageCount.Name = "labelPageCount";
            this.labelPageCount.Size = new System.Drawing.Size(100, 20);
            this.labelPageCount.Text = "Page Count:";
            // 
            // OkButton
            // 
            this.OkButton.Location = new System.Drawing.Point(80, 135);
            this.OkButton.Name = "OkButton";
            this.OkButton.Size = new System.Drawing.Size(72, 20);
            this.OkButton.TabIndex = 5;
            this.OkButton.Text = "Ok";
            this.OkButton.Click += new System.EventHandler(this.OkButton_Click);
            // 
            // CopyProtectedTextBox
            // 
            this.CopyProtectedTextBox.Location = new System.Drawing.Point(109, 72);
            this.CopyProtectedTextBox.Name = "CopyProtectedTextBox";
            this.CopyProtectedTextBox.ReadOnly = true;
            this.CopyProtectedTextBox.Size = new System.Drawing.Size(131, 23);
            this.CopyProtectedTextBox.TabIndex = 6;
            // 
            // HasBookmarksTextBox
            // 
            this.HasBookmarksTextBox.Location = new System.Drawing.Point(109, 101);
            this.HasBookmarksTextBox.Name = "HasBookmarksTextBox";
            this.HasBookmarksTextBox.ReadOnly = true;
            this.HasBookmarksTextBox.Size = new System.Drawing.Size(131, 23);
            this.HasBookmarksTextBox.TabIndex = 9;
            // 
            // FileInfo
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(243, 158);
            this.ControlBox = false;
            this.Controls.Add(this.HasBookmarksTextBox);
            this.Controls.Add(this.CopyProtectedTextBox);
            this.Controls.Add(this.OkButton);
            this.Controls.Add(this.PageCountTextBox);
            this.Controls.Add(this.labelPageCount);
            this.Controls.Add(this.FilenameTextBox);
            this.Controls.Add(this.labelFilename);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FileInfo";
            this.Text = "FileInfo";
            this.ResumeLayout(false);

        }
        #endregion

        public FileInfo(string filename, int pageCount, string copyProtectMsg, string hasBkmksMsg)
		{
            InitializeComponent();

            this.FormReader = new FormReader(this, false);
            FormReader.LocalizeControls("PDFViewer.xml", null);
            // The same button takes both roles, so the form has no separate cancel path.
            FormReader.SetDefaultButton(OkButton);
            FormReader.SetCancelButton(OkButton);

            FilenameTextBox.Text = filename;
            PageCountTextBox.Text = pageCount.ToString();
            // A null or empty message leaves its box disabled and its text unset; a null
            // copyProtectMsg, for example, greys out the third box.
            if (!string.IsNullOrEmpty(copyProtectMsg))
            {
                CopyProtectedTextBox.Enabled = true;
                CopyProtectedTextBox.Text = copyProtectMsg;
            }
            else
                CopyProtectedTextBox.Enabled = false;
            if (!string.IsNullOrEmpty(hasBkmksMsg))
            {
                HasBookmarksTextBox.Enabled = true;
                HasBookmarksTextBox.Text = hasBkmksMsg;
            }
            else
                HasBookmarksTextBox.Enabled = false;

            // Losing activation, for example when another window comes forward, disposes the form
            // just as OK does.
            this.Deactivate += new EventHandler(FileInfo_Deactivate);
        }

        void FileInfo_Deactivate(object sender, EventArgs e)
        {
            this.Dispose();
        }

        /// <summary>
        /// Dispose closes and releases the form, so this instance cannot be shown again.
        /// </summary>
        private void OkButton_Click(object sender, System.EventArgs e)
        {
            this.Dispose();
        }
	}
}
