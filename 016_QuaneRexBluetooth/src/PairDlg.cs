/*
 * Pairing dialog that shows a read-only device name and a PIN box prefilled from the localized
 * options, then reports the user's choice to subscribers. Callers set the texts with
 * SetDeviceText, show the form with ShowMe, and listen to okClicked or cancelClicked. Either
 * button hides the form rather than closing it, so one instance can be shown again.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using Pronto;
using Pronto.Controls;

namespace QuaneRexBluetooth
{
	public class PairDlg : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		#region Designer
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		private Pronto.Controls.Button btOk;
        private Pronto.Controls.Button btCancel;
        private System.Windows.Forms.Label lbEnterPin;
        private Pronto.Controls.TextBox tbEnterPin;
        private Pronto.Controls.TextBox tbDevice;

		private void InitializeComponent()
		{
            this.btOk = new Pronto.Controls.Button();
            this.btCancel = new Pronto.Controls.Button();
            this.lbEnterPin = new System.Windows.Forms.Label();
            this.tbEnterPin = new Pronto.Controls.TextBox();
            this.tbDevice = new Pronto.Controls.TextBox();
            this.SuspendLayout();
            // 
            // btOk
            // 
            this.btOk.Location = new System.Drawing.Point(17, 116);
            this.btOk.Name = "btOk";
            this.btOk.Size = new System.Drawing.Size(72, 20);
            this.btOk.TabIndex = 2;
            this.btOk.Text = "Ok";
            this.btOk.Click += new System.EventHandler(this.btOk_Click);
            // 
            // btCancel
            // 
            this.btCancel.Location = new System.Drawing.Point(166, 116);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(72, 20);
            this.btCancel.TabIndex = 3;
            this.btCancel.Text = "Cancel";
            this.btCancel.Click += new System.EventHandler(this.btCancel_Click);
            // 
            // lbEnterPin
            // 
            this.lbEnterPin.Location = new System.Drawing.Point(17, 49);
            this.lbEnterPin.Name = "lbEnterPin";
            this.lbEnterPin.Size = new System.Drawing.Size(126, 20);
            this.lbEnterPin.Text = "Enter pin";
            // 
            // tbEnterPin
            // 
            this.tbEnterPin.Location = new System.Drawing.Point(17, 72);
            this.tbEnterPin.Name = "tbEnterPin";
            this.tbEnterPin.Size = new System.Drawing.Size(185, 23);
            this.tbEnterPin.TabIndex = 1;
            // 
            // tbDevice
            // 
            this.tbDevice.Location = new System.Drawing.Point(17, 23);
            this.tbDevice.Name = "tbDevice";
            this.tbDevice.ReadOnly = true;
            this.tbDevice.Size = new System.Drawing.Size(221, 23);
            this.tbDevice.TabIndex = 0;
            // 
            // PairDlg
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(368, 175);
            this.ControlBox = false;
            this.Controls.Add(this.tbDevice);
            this.Controls.Add(this.tbEnterPin);
            this.Controls.Add(this.lbEnterPin);
            this.Controls.Add(this.btCancel);
            this.Controls.Add(this.btOk);
            this.Name = "PairDlg";
            this.Text = "PairDlg";
            this.ResumeLayout(false);

		}
		#endregion

        public delegate void OkPairEventHandler(string pin);
        public delegate void CancelPairEventHandler();

        private event OkPairEventHandler okClickedEventHandler;
        private event CancelPairEventHandler cancelClickedEventHandler;

        /// <summary>
        /// Public accessors forward subscriptions to the private events, so code outside this class
        /// can subscribe but cannot raise them.
        /// </summary>
        public event OkPairEventHandler okClicked
        {
            add { okClickedEventHandler += value; }
            remove { okClickedEventHandler -= value; }
        }

        public event CancelPairEventHandler cancelClicked
        {
            add { cancelClickedEventHandler += value; }
            remove { cancelClickedEventHandler -= value; }
        }

        public PairDlg()
		{
            InitializeComponent();

            // Localization reads the pairform section and runs after InitializeComponent, so the
            // controls it localizes already exist.
            FormReader formReader = new FormReader(this, false);
            formReader.LocalizeControls("bluetoothAppPronto.xml", "pairform");

            formReader.SetDefaultButton(btOk);
            formReader.SetCancelButton(btCancel);
        }

        public void ShowMe()
        {
            if (!this.Visible)
            {
                Show();
            }
            BringToFront();
            tbEnterPin.Focus();
        }

        public void SetDeviceText(string newText)
        {
            tbDevice.Text = newText;
            // Each call resets the PIN to the localized default, overwriting whatever was typed
            // before.
            tbEnterPin.Text = BluetoothForm.options.localizationStrings.DefaultPIN;
        }

        private void btOk_Click(object sender, EventArgs e)
        {
            if (okClickedEventHandler != null)
            {
                // The PIN is passed before the box is cleared; with no subscriber the text is
                // kept, and the dialog still hides.
                okClickedEventHandler(tbEnterPin.Text);
                tbEnterPin.Text = string.Empty;
            }
            Hide();
        }

        private void btCancel_Click(object sender, EventArgs e)
        {
            if (cancelClickedEventHandler != null)
            {
                tbEnterPin.Text = string.Empty;
                cancelClickedEventHandler();
            }
            Hide();
        }
	}
}
