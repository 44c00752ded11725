/*
 * A form with no control box shows the local Bluetooth name in an editable box and the device
 * address in a read-only box. Callers pass both values to ShowBTName, which shows the form if it
 * is hidden, brings it to the front and focuses the name box. The change button writes the typed
 * name to ProntoLib.Bluetooth.LocalName and reads it back, while OK only hides the form so the
 * same instance can be shown again.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Pronto;

namespace QuaneRexBluetooth
{
	/// <summary>
	/// Dialog that shows and changes the device Bluetooth name.
	/// </summary>
	public class BTNameDlg : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label lblBTName;
		private System.Windows.Forms.Label lblBtAddress;
		private Pronto.Controls.TextBox txtBTName;
		private Pronto.Controls.Button btnOK;
		private Pronto.Controls.TextBox txtBTAddress;		
		private System.Windows.Forms.Button btnChangeBTName;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		protected override void Dispose( bool disposing )
		{
			if( disposing && (components != null) )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblBTName = new System.Windows.Forms.Label();
			this.txtBTName = new Pronto.Controls.TextBox();
			this.btnOK = new Pronto.Controls.Button();
			this.lblBtAddress = new System.Windows.Forms.Label();
			this.txtBTAddress = new Pronto.Controls.TextBox();
			this.btnChangeBTName = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblBTName
			// 
			this.lblBTName.Location = new System.Drawing.Point( 3, 19 );
			this.lblBTName.Name = "lblBTName";
			this.lblBTName.Size = new System.Drawing.Size( 154, 20 );
			this.lblBTName.Text = "Device Bluetooth name:";
			// 
			// txtBTName
			// 
			this.txtBTName.Location = new System.Drawing.Point( 23, 42 );
			this.txtBTName.Name = "txtBTName";
			this.txtBTName.Size = new System.Drawing.Size( 262, 23 );
			this.txtBTName.TabIndex = 1;
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point( 108, 146 );
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size( 72, 20 );
			this.btnOK.TabIndex = 2;
			this.btnOK.Text = "OK";
			// 
			// lblBtAddress
			// 
			this.lblBtAddress.Location = new System.Drawing.Point( 4, 92 );
			this.lblBtAddress.Name = "lblBtAddress";
			this.lblBtAddress.Size = new System.Drawing.Size( 166, 20 );
			this.lblBtAddress.Text = "Device Bluetooth Address:";
			// 
			// txtBTAddress
			// 
			this.txtBTAddress.Location = new System.Drawing.Point( 23, 116 );
			this.txtBTAddress.Name = "txtBTAddress";
			this.txtBTAddress.ReadOnly = true;
			this.txtBTAddress.Size = new System.Drawing.Size( 262, 23 );
			this.txtBTAddress.TabIndex = 5;
			// 
			// btnChangeBTName
			// 
			this.btnChangeBTName.Location = new System.Drawing.Point( 66, 71 );
			this.btnChangeBTName.Name = "btnChangeBTName";
			this.btnChangeBTName.Size = new System.Drawing.Size( 156, 20 );
			this.btnChangeBTName.TabIndex = 8;
			this.btnChangeBTName.Text = "Change Bluetooth Name";
			this.btnChangeBTName.Click += new System.EventHandler( this.btnChangeBTName_Click );
			// 
			// BTNameDlg
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF( 96F, 96F );
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size( 306, 170 );
			this.ControlBox = false;
			this.Controls.Add( this.btnChangeBTName );
			this.Controls.Add( this.txtBTAddress );
			this.Controls.Add( this.lblBtAddress );
			this.Controls.Add( this.btnOK );
			this.Controls.Add( this.txtBTName );
			this.Controls.Add( this.lblBTName );
			this.Name = "BTNameDlg";
			this.Text = "BTNameDlg";
			this.ResumeLayout( false );

		}
		#endregion

		public BTNameDlg()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// This must run after InitializeComponent so the controls exist when the nameform
			// section of bluetoothAppPronto.xml is applied.
			FormReader fr = new FormReader( this, false );
			fr.LocalizeControls( "bluetoothAppPronto.xml", "nameform" );
			fr.SetDefaultButton( this.btnOK );

			// Initialize event handlers here

			this.btnOK.Click += new EventHandler(btnOK_Click);
		}
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			this.Hide();
		}

		public void ShowBTName( string BTName, string BTAddress )
		{
			if( !this.Visible )
				this.Show();

			this.BringToFront();
			this.txtBTName.Text = BTName;
			this.txtBTAddress.Text = BTAddress;
			this.txtBTName.Focus();
		}

		private void btnChangeBTName_Click(object sender, System.EventArgs e)
		{
			try
			{
				ProntoLib.Bluetooth.LocalName = txtBTName.Text; 
				// Reading the name back shows the value as the device reports it, not just as
				// typed.
				txtBTName.Text = ProntoLib.Bluetooth.LocalName;
				this.txtBTName.Focus();
			}
			catch( Exception )
			{
				// Any exception from setting or reading the name ends here with a localized error
				// box, and the text box keeps what it held.
				Pronto.StandardDialogs.MsgBox.Show( BluetoothForm.options.localizationStrings.ErrorChangingBTName, Pronto.StandardDialogs.MsgBox.enButtons.OK );
			}
		}

	}
}
