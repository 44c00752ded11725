/*
 * Lets the user pick one of the reading orders and keeps the choice between openings. The list is
 * filled once from the localized comma-separated string. Show selects the stored mode by its
 * position, and OK copies the selected position back before raising OnOk. Enum values and list
 * entries are matched by index, so the string must list its choices in the order Default,
 * Newspaper, TopDown.
 */
using System;
using System.Windows.Forms;

using Pronto;

namespace DrasaNia
{
	/// <summary>
	/// Reading-order setting of the open document (PDFViewer_Strings.ReadingOrder lists the
	/// choices); the viewer reads ReadingOrder from its OnOk handler and tells the service.
	/// </summary>
	public class Settings : System.Windows.Forms.Form
	{
		/// <summary>
		/// The values 0, 1 and 2 double as list positions in Show and OkButton_Click.
		/// </summary>
		public enum ReadingOrderMode
		{
			Default,
			Newspaper,
			TopDown
		}

		private FormReader FormReader;
		private PDFViewer OwnerPDFViewer;
		public event System.EventHandler OnOk;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox ReadingOrderListBox;
		private System.Windows.Forms.Button OkButton;
		private System.Windows.Forms.Button CancelButton;
		private ReadingOrderMode readingOrder = ReadingOrderMode.Default;

		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.ReadingOrderListBox = new System.Windows.Forms.ListBox();
			this.OkButton = new System.Windows.Forms.Button();
			this.CancelButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.label1.Location = new System.Drawing.Point(3, 15);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(110, 20);
			this.label1.Text = "Reading order:";
			this.ReadingOrderListBox.Location = new System.Drawing.Point(119, 15);
			this.ReadingOrderListBox.Name = "ReadingOrderListBox";
			this.ReadingOrderListBox.Size = new System.Drawing.Size(140, 60);
			this.ReadingOrderListBox.TabIndex = 0;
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
			this.Controls.Add(this.ReadingOrderListBox);
			this.Controls.Add(this.label1);
			this.Name = "Settings";
			this.Text = "Settings";
			this.ResumeLayout(false);
		}

		public Settings(PDFViewer owner)
		{
			this.OwnerPDFViewer = owner;
			InitializeComponent();
			// Split keeps empty pieces, so "a,,b" would give three entries. Each entry's position
			// is the enum value it selects.
			ReadingOrderListBox.Items.AddRange(owner.Strings.ReadingOrder.Split(','));
			this.FormReader = new FormReader(this, false);
			FormReader.LocalizeControls("PDFViewer.xml", null);
			FormReader.SetDefaultButton(OkButton);
			FormReader.SetCancelButton(CancelButton);
		}

		/// <summary>The chosen order; the list shows it again on the next Show.</summary>
		public ReadingOrderMode ReadingOrder
		{
			get { return readingOrder; }
			set { readingOrder = value; }
		}

		public new void Show()
		{
			int i = (int)readingOrder;
			// If the list is shorter than the stored mode, nothing is selected. For example,
			// TopDown (2) with only two entries shows no selection.
			ReadingOrderListBox.SelectedIndex = i < ReadingOrderListBox.Items.Count ? i : -1;
			ReadingOrderListBox.Focus();
			base.Show();
		}

		private void OkButton_Click(object sender, System.EventArgs e)
		{
			// With nothing selected, OK keeps the previous order rather than resetting it.
			if (ReadingOrderListBox.SelectedIndex >= 0)
				readingOrder = (ReadingOrderMode)ReadingOrderListBox.SelectedIndex;
			OwnerPDFViewer.SuppressActivateMsg = true;
			this.Hide();
			if (OnOk != null)
				OnOk(sender, e);
		}

		private void CancelButton_Click(object sender, System.EventArgs e)
		{
			// Cancel leaves readingOrder untouched, so the next Show reselects the earlier choice.
			this.Hide();
		}
	}
}
