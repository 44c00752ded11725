/*
 * Turns a typed cell reference into zero-based row and column numbers. The dialog is hidden rather
 * than closed, so Show empties the entry each time. OK hides it and raises OnOk, and Cancel only
 * hides it. GetCell parses whatever text is in the box when it is called.
 */
using System;
using System.Text.RegularExpressions;
using System.Windows.Forms;

using Pronto;

namespace QuaneRexSSViewer
{
	/// <summary>
	/// Asks for a cell reference such as "B3"; the viewer reads it with GetCell from its OnOk handler.
	/// </summary>
	public class GotoCell : System.Windows.Forms.Form
	{
		/// <summary>The largest sheet a workbook can hold: column XFD, row 1048576.</summary>
		const int MaxCols = 16384, MaxRows = 1048576;

		private FormReader FormReader;
		public event System.EventHandler OnOk;
		private System.Windows.Forms.Label label1;
		private Pronto.Controls.TextBox CellTextBox;
		private System.Windows.Forms.Button OkButton;
		private System.Windows.Forms.Button CancelButton;

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.CellTextBox = new Pronto.Controls.TextBox();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.label1.Location = new System.Drawing.Point(3, 22);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(95, 20);
			this.label1.Text = "Cell:";
			this.CellTextBox.Location = new System.Drawing.Point(104, 22);
			this.CellTextBox.Name = "CellTextBox";
			this.CellTextBox.Size = new System.Drawing.Size(155, 23);
			this.CellTextBox.TabIndex = 0;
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
			this.Controls.Add(this.CellTextBox);
			this.Controls.Add(this.label1);
			this.Name = "GotoCell";
			this.Text = "Go to Cell";
			this.ResumeLayout(false);
		}

		public GotoCell()
		{
			InitializeComponent();
			this.FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("SSViewer.xml", null);
			FormReader.SetDefaultButton(OkButton);
			FormReader.SetCancelButton(CancelButton);
		}

		public new void Show()
		{
			CellTextBox.Text = "";
			CellTextBox.Focus();
			base.Show();
		}

		/// <summary>
		/// The zero-based row and column of the reference typed ("B3" gives r 2, c 1); false when it
		/// is no cell reference or lies beyond the largest sheet.
		/// </summary>
		public bool GetCell(out int r, out int c)
		{
			r = c = -1;
			// Trimmed and uppercased first, so " b3 " matches. The pattern allows one to three
			// letters followed by one to seven digits, with nothing else such as a $ sign or a
			// sheet name.
			Match m = Regex.Match(CellTextBox.Text.Trim().ToUpperInvariant(), "^([A-Z]{1,3})([0-9]{1,7})$");
			if (!m.Success)
				return false;
			int col = 0;
			// Letters are read as base-26 digits with A as 1. "AA" gives 1*26+1 = 27, and "XFD"
			// gives (24*26+6)*26+4 = 16384.
			foreach (char ch in m.Groups[1].Value)
				col = col * 26 + (ch - 'A' + 1);
			// Seven digits at most keep this within int, so Parse cannot overflow. "0" passes the
			// pattern and is rejected below.
			int row = int.Parse(m.Groups[2].Value);
			if (row < 1 || row > MaxRows || col > MaxCols)
				return false;
			r = row - 1;
			c = col - 1;
			return true;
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
