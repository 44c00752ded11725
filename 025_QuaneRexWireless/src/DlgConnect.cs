/*
 * Collects wireless connection settings (SSID, authentication mode, key, key index and privacy
 * mode), or only a security key for an already known network, and hands them to subscribers of
 * OKPressed or CancelPressed. The constructor localizes the form from an XML file and fills both
 * list boxes. ShowDialog sets up one of two modes, and ShowLastData re-shows the form, running
 * ShowDialog(false, null) on its first call. The list handlers and the checkbox keep authMode,
 * privacyMode and keyIndex in step with the controls. The OK handler validates through CheckData
 * before raising OKPressed, and OK and Cancel hide the form rather than close it, so one instance
 * and its fields are reused.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using static ProntoLib.WLAN;


namespace QuaneRexWireless
{
	public class DlgConnect : System.Windows.Forms.Form
	{
		#region delegate definitions
		/// <summary>
		/// In auth-only mode the network is passed and the other arguments are placeholders (empty
		/// SSID and key, Unknown modes, index 0). Otherwise network is null and the remaining
		/// arguments carry the entered settings. The shown calls always pass true for
		/// infrastructure.
		/// </summary>
		public delegate void OnOKPressed(Network network, string ssid, AuthenticationMode authMode, string authKey, int keyIndex, EncryptionMode privacyMode, bool infrastructure);
		public delegate void OnCancelPressed();
		#endregion delegate definitions

		/// <summary>
		/// The constructor reads the "ConnectDialog" and "AppStrings" sections from this file.
		/// </summary>
		private string			WLAN_XML_LOC_FILE = "WlanConfig.xml";

		#region Events

		OnOKPressed			OKHandler;
		OnCancelPressed		CancelHandler;
			
		/// <summary>
		/// The accessors store subscribers in OKHandler, which btnOK_Click_1 invokes.
		/// </summary>
		public event OnOKPressed OKPressed
		{
			add
			{
				OKHandler += value;
			}
			remove
			{
				OKHandler -= value;
			}

		}

		public event OnCancelPressed CancelPressed
		{
			add
			{
				CancelHandler += value;
			}
			remove
			{
				CancelHandler -= value;
			}
		}

		#endregion Events



		#region Local members

		Pronto.FormReader fr;
		/// <summary>
		/// Set by ShowDialog. In auth-only mode OK writes the entered key into its AuthKey.
		/// </summary>
		Network				network;
		bool isActive;
		/// <summary>
		/// Stays false until ShowDialog runs, and ShowLastData checks it to decide whether the form
		/// needs its first setup.
		/// </summary>
		bool isInitialized;
		/// <summary>
		/// Chosen by ShowDialog, it picks which branch of the OK handler runs.
		/// </summary>
		bool authOnly;
		/// <summary>
		/// These two values are what OK sends when chkReq is unchecked. ToggleRequiredAuth and the
		/// list handlers overwrite the initial Unknown.
		/// </summary>
		AuthenticationMode	authMode		= AuthenticationMode.Unknown;
		EncryptionMode		privacyMode		= EncryptionMode.Unknown;
		/// <summary>
		/// Holds 0 until ToggleRequiredAuth(false) sets it to 1 or OK parses the key index box.
		/// </summary>
		int					keyIndex;

		#endregion //Local members

		#region Interface

		internal Pronto.Controls.Button btnCancel;
		internal Pronto.Controls.Button btnOK;
		internal Pronto.Controls.CheckBox chkInfrastructure;
		internal System.Windows.Forms.Label Label5;
		internal Pronto.Controls.TextBox txtKeyIndex;
		internal System.Windows.Forms.Label Label4;
		internal System.Windows.Forms.Label Label3;
		internal System.Windows.Forms.Label Label2;
		internal System.Windows.Forms.Label Label1;
		internal Pronto.Controls.TextBox txtKey;
		internal Pronto.Controls.TextBox txtSSID;
		private Pronto.Controls.TextBox txtStatus;
		private System.Windows.Forms.Label lblInfo;
		private Pronto.Controls.CheckBox chkReq;
		private Pronto.Controls.ListBox lstAuthType;
		private Pronto.Controls.ListBox lstPrivacy;


		#endregion Interface
		
		#region Windows Form Designer generated code
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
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
			this.btnCancel = new Pronto.Controls.Button();
			this.btnOK = new Pronto.Controls.Button();
			this.chkInfrastructure = new Pronto.Controls.CheckBox();
			this.Label5 = new System.Windows.Forms.Label();
			this.txtKeyIndex = new Pronto.Controls.TextBox();
			this.Label4 = new System.Windows.Forms.Label();
			this.Label3 = new System.Windows.Forms.Label();
			this.Label2 = new System.Windows.Forms.Label();
			this.Label1 = new System.Windows.Forms.Label();
			this.txtKey = new Pronto.Controls.TextBox();
			this.txtSSID = new Pronto.Controls.TextBox();
			this.txtStatus = new Pronto.Controls.TextBox();
			this.lblInfo = new System.Windows.Forms.Label();
			this.chkReq = new Pronto.Controls.CheckBox();
			this.lstAuthType = new Pronto.Controls.ListBox();
			this.lstPrivacy = new Pronto.Controls.ListBox();
			this.SuspendLayout();
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(215, 237);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(72, 20);
			this.btnCancel.TabIndex = 26;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click_1);
			// 
			// btnOK
			// 
			this.btnOK.Location = new System.Drawing.Point(42, 237);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(72, 20);
			this.btnOK.TabIndex = 25;
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click_1);
			// 
			// chkInfrastructure
			// 
			this.chkInfrastructure.Enabled = false;
			this.chkInfrastructure.Location = new System.Drawing.Point(8, 198);
			this.chkInfrastructure.Name = "chkInfrastructure";
			this.chkInfrastructure.Size = new System.Drawing.Size(140, 20);
			this.chkInfrastructure.TabIndex = 24;
			this.chkInfrastructure.Text = "Infrastructure";
			// 
			// Label5
			// 
			this.Label5.Location = new System.Drawing.Point(8, 156);
			this.Label5.Name = "Label5";
			this.Label5.Size = new System.Drawing.Size(77, 20);
			this.Label5.Text = "Privacy:";
			// 
			// txtKeyIndex
			// 
			this.txtKeyIndex.Location = new System.Drawing.Point(273, 104);
			this.txtKeyIndex.Name = "txtKeyIndex";
			this.txtKeyIndex.Size = new System.Drawing.Size(38, 23);
			this.txtKeyIndex.TabIndex = 22;
			this.txtKeyIndex.Text = "1";
			// 
			// Label4
			// 
			this.Label4.Location = new System.Drawing.Point(195, 104);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(72, 20);
			this.Label4.Text = "Key Index:";
			// 
			// Label3
			// 
			this.Label3.Location = new System.Drawing.Point(8, 104);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(58, 20);
			this.Label3.Text = "Key:";
			// 
			// Label2
			// 
			this.Label2.Location = new System.Drawing.Point(8, 73);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(77, 20);
			this.Label2.Text = "Auth Type:";
			// 
			// Label1
			// 
			this.Label1.Location = new System.Drawing.Point(8, 37);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(40, 20);
			this.Label1.Text = "SSID:";
			// 
			// txtKey
			// 
			this.txtKey.Location = new System.Drawing.Point(91, 104);
			this.txtKey.Name = "txtKey";
			this.txtKey.PasswordChar = '*';
			this.txtKey.Size = new System.Drawing.Size(98, 23);
			this.txtKey.TabIndex = 20;
			// 
			// txtSSID
			// 
			this.txtSSID.Location = new System.Drawing.Point(54, 39);
			this.txtSSID.Name = "txtSSID";
			this.txtSSID.Size = new System.Drawing.Size(163, 23);
			this.txtSSID.TabIndex = 19;
			// 
			// txtStatus
			// 
			this.txtStatus.Location = new System.Drawing.Point(91, 5);
			this.txtStatus.Name = "txtStatus";
			this.txtStatus.ReadOnly = true;
			this.txtStatus.Size = new System.Drawing.Size(220, 23);
			this.txtStatus.TabIndex = 32;
			// 
			// lblInfo
			// 
			this.lblInfo.Location = new System.Drawing.Point(8, 5);
			this.lblInfo.Name = "lblInfo";
			this.lblInfo.Size = new System.Drawing.Size(72, 20);
			this.lblInfo.Text = "Info:";

			// 
			// chkReq
			// 
			this.chkReq.Location = new System.Drawing.Point(245, 44);
			this.chkReq.Name = "chkReq";
			this.chkReq.Size = new System.Drawing.Size(66, 20);
			this.chkReq.TabIndex = 38;
			this.chkReq.Text = "Requires authetication";
			this.chkReq.CheckedChanged += new System.EventHandler(this.chkReq_CheckStateChanged);
			// 
			// lstAuthType
			// 
			this.lstAuthType.Location = new System.Drawing.Point(91, 74);
			this.lstAuthType.Name = "lstAuthType";
			this.lstAuthType.Size = new System.Drawing.Size(126, 18);
			this.lstAuthType.TabIndex = 45;
			this.lstAuthType.SelectedIndexChanged += new System.EventHandler(this.lstAuthType_SelectedIndexChanged);
			// 
			// lstPrivacy
			// 
			this.lstPrivacy.Location = new System.Drawing.Point(92, 159);
			this.lstPrivacy.Name = "lstPrivacy";
			this.lstPrivacy.Size = new System.Drawing.Size(125, 18);
			this.lstPrivacy.TabIndex = 46;
			this.lstPrivacy.SelectedIndexChanged += new System.EventHandler(this.lstPrivacy_SelectedIndexChanged);
			// 
			// DlgConnect
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(318, 284);
			this.ControlBox = false;
			this.Controls.Add(this.lstPrivacy);
			this.Controls.Add(this.lstAuthType);
			this.Controls.Add(this.chkReq);
			this.Controls.Add(this.lblInfo);
			this.Controls.Add(this.txtStatus);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.chkInfrastructure);
			this.Controls.Add(this.Label5);
			this.Controls.Add(this.txtKeyIndex);
			this.Controls.Add(this.Label4);
			this.Controls.Add(this.Label3);
			this.Controls.Add(this.Label2);
			this.Controls.Add(this.Label1);
			this.Controls.Add(this.txtKey);
			this.Controls.Add(this.txtSSID);
			this.Text = "Connect";
			this.Name = "DlgConnect";
			this.ResumeLayout(false);
		}



		/// <summary>
		/// Together with the Activated handler below, this keeps isActive current for the IsActive
		/// property.
		/// </summary>
		private void DlgInfo_Deactivate(object sender, System.EventArgs e)
		{
			isActive = false;
		}

		private void DlgInfo_Activated(object sender, System.EventArgs e)
		{
			isActive = true;
		}

		#endregion Windows Form Designer generated code

		#region Members

		public bool IsActive
		{
			get
			{
				return isActive;
			}
		}

		#endregion Members

		/// <summary>
		/// Initializes a new instance of the <see cref="DlgConnect"/> class.
		/// </summary>
		public DlgConnect()
		{
			InitializeComponent();

			// This must follow InitializeComponent, because the FormReader works on controls that
			// already exist.
			fr = new Pronto.FormReader(this, true);
			fr.LocalizeControls(WLAN_XML_LOC_FILE, "ConnectDialog");
			fr.LocalizeStrings(ProntoWirelessForm.appStrings, 
				WLAN_XML_LOC_FILE, "AppStrings");
			
			fr.SetDefaultButton(btnOK);
			fr.SetCancelButton(btnCancel);

			this.Activated += new EventHandler(DlgInfo_Activated); 
			this.Deactivate += new EventHandler(DlgInfo_Deactivate);

			isActive = false;

			PopulateAuthModeList();
			PopulatePrivacyList();

			// Reset after the lists are filled, so the first ShowLastData still runs ShowDialog's
			// full setup.
			isInitialized = false;
		}



		/// <summary>
		/// Re-shows the dialog with the earlier entries but always clears the key. Focus goes to
		/// the status box when it is enabled (auth-only mode), otherwise to the SSID box.
		/// </summary>
		public void ShowLastData()
		{
			if(!this.Visible)
			{
				this.Show();
			}

			this.BringToFront();

			if(!isInitialized)
			{
				ShowDialog(false, null);
			}

			txtKey.Text = string.Empty;

			if (this.txtStatus.Enabled)
			{
				this.txtStatus.Focus();
			}
			else
			{
				this.txtSSID.Focus();
			}
		}

		public void ShowDialog(bool authOnly, Network network)
		{
			if(!this.Visible)
			{
				this.Show();
			}

			this.BringToFront();

			this.isInitialized = true;

			this.authOnly = authOnly;
			this.network = network;

			if(authOnly)
			{
				this.txtStatus.Enabled = true;
				// With authOnly true, network must not be null, since its SSID is read here and
				// again in the OK handler.
				this.txtStatus.Text = String.Format(ProntoWirelessForm.appStrings.ENTER_SECURIY_KEY, network.SSID);
				
				this.txtKey.Enabled = true;
				this.txtKey.Text = String.Empty;
				this.txtSSID.Enabled = false;
				this.txtKeyIndex.Enabled = false;
				this.lstAuthType.Enabled = false;
				this.lstPrivacy.Enabled = false;
				this.chkReq.Enabled = false;

				this.txtStatus.Focus();
			}
			else
			{
				this.txtStatus.Enabled = false;
				this.txtSSID.Enabled = true;
				
				this.chkReq.Enabled = true;

				this.txtSSID.Text = String.Empty;
				
				this.txtKeyIndex.Text = String.Empty;
				this.txtKeyIndex.Text = "1";
				this.txtKey.Text = String.Empty;

				// Enables or disables the security fields to match the checkbox and resets or
				// re-reads the mode values.
				ToggleRequiredAuth(chkReq.Checked);

				this.txtSSID.Focus();
			}
		}



		/// <summary>
		/// Stops at the first failed check, moves focus to that control and shows an error. The
		/// checks run in this order: SSID, then, only when chkReq is checked, auth selection,
		/// non-empty key, key index, and privacy selection. For the key index only parsing is
		/// checked, so "abc" fails while "0" or "-3" passes.
		/// </summary>
		private bool CheckData()
		{
			if(txtSSID.Text.Equals(String.Empty))
			{
				this.txtSSID.Focus();
				Pronto.StandardDialogs.MsgBox.ShowMessage(ProntoWirelessForm.appStrings.CD_MISSING_SSID, Pronto.StandardDialogs.MsgBox.enMessageType.@error);
				return false; 
			}

			if(!chkReq.Checked)
			{
				return true;
			}

			// A null SelectedItem makes the member access throw, and that is caught and reported
			// as a missing auth mode. The privacy check below works the same way.
			try
			{
				AuthenticationMode	temp = (AuthenticationMode)((AuthorizationWrapper)lstAuthType.SelectedItem).AuthMode;;
			}
			catch
			{
				this.lstAuthType.Focus();
				Pronto.StandardDialogs.MsgBox.ShowMessage(ProntoWirelessForm.appStrings.CD_MISSING_AUTH_MODE, Pronto.StandardDialogs.MsgBox.enMessageType.@error);
				return false;
			}

			if(txtKey.Text.Equals(String.Empty))
			{
				this.txtKey.Focus();
				Pronto.StandardDialogs.MsgBox.ShowMessage(ProntoWirelessForm.appStrings.CD_MISSING_KEY, Pronto.StandardDialogs.MsgBox.enMessageType.@error);
				return false;	
			}

			try
			{
				int tempInt = int.Parse(txtKeyIndex.Text);
			}
			catch
			{
				this.txtKeyIndex.Focus();
				Pronto.StandardDialogs.MsgBox.ShowMessage(ProntoWirelessForm.appStrings.CD_MISSING_KEY_INDEX, Pronto.StandardDialogs.MsgBox.enMessageType.@error);
				return false;		
			}

			try
			{
				EncryptionMode		temp = (EncryptionMode)((PrivacyWrapper)lstPrivacy.SelectedItem).Privacy;
			}
			catch
			{
				this.lstPrivacy.Focus();
				Pronto.StandardDialogs.MsgBox.ShowMessage(ProntoWirelessForm.appStrings.CD_MISSING_PRIVACY, Pronto.StandardDialogs.MsgBox.enMessageType.@error);
				return false;
			}

			return true;
		}

		/// <summary>
		/// Adds eight auth modes and selects index 0 (Auto) as the default.
		/// </summary>
		private void PopulateAuthModeList()
		{
			AuthorizationWrapper AWrapper;
			
			AWrapper = new AuthorizationWrapper(AuthenticationMode.Auto);
			this.lstAuthType.Items.Add(AWrapper);

			AWrapper = new AuthorizationWrapper(AuthenticationMode.Open);
			this.lstAuthType.Items.Add(AWrapper);

			AWrapper = new AuthorizationWrapper(AuthenticationMode.Shared);
			this.lstAuthType.Items.Add(AWrapper);

			AWrapper = new AuthorizationWrapper(AuthenticationMode.Unknown);
			this.lstAuthType.Items.Add(AWrapper);

			AWrapper = new AuthorizationWrapper(AuthenticationMode.WPA);
			this.lstAuthType.Items.Add(AWrapper);

			AWrapper = new AuthorizationWrapper(AuthenticationMode.WPA2);
			this.lstAuthType.Items.Add(AWrapper);

			AWrapper = new AuthorizationWrapper(AuthenticationMode.WPA2PSK);
			this.lstAuthType.Items.Add(AWrapper);

			AWrapper = new AuthorizationWrapper(AuthenticationMode.WPAPSK);
			this.lstAuthType.Items.Add(AWrapper);

			this.lstAuthType.SelectedIndex = 0;
		}


		/// <summary>
		/// Adds nine privacy modes and selects index 0 (AESEnabled) as the default.
		/// </summary>
		private void PopulatePrivacyList()
		{
			PrivacyWrapper PWrapper;
			
			PWrapper = new PrivacyWrapper(EncryptionMode.AESEnabled);
			this.lstPrivacy.Items.Add(PWrapper);

			PWrapper = new PrivacyWrapper(EncryptionMode.AESKeyAbsent);
			this.lstPrivacy.Items.Add(PWrapper);

			PWrapper = new PrivacyWrapper(EncryptionMode.TKIPEnabled);
			this.lstPrivacy.Items.Add(PWrapper);

			PWrapper = new PrivacyWrapper(EncryptionMode.TKIPKeyAbsent);
			this.lstPrivacy.Items.Add(PWrapper);

			PWrapper = new PrivacyWrapper(EncryptionMode.Unknown);
			this.lstPrivacy.Items.Add(PWrapper);

			PWrapper = new PrivacyWrapper(EncryptionMode.WEPDisabled);
			this.lstPrivacy.Items.Add(PWrapper);

			PWrapper = new PrivacyWrapper(EncryptionMode.WEPEnabled);
			this.lstPrivacy.Items.Add(PWrapper);

			PWrapper = new PrivacyWrapper(EncryptionMode.WEPKeyAbsent);
			this.lstPrivacy.Items.Add(PWrapper);

			PWrapper = new PrivacyWrapper(EncryptionMode.WEPNotSupported);
			this.lstPrivacy.Items.Add(PWrapper);

			this.lstPrivacy.SelectedIndex = 0;
		}
	
		/// <summary>
		/// When state is false the values are fixed at Open, WEPDisabled and index 1. When it is
		/// true the current list selections are read and a field is left unchanged if nothing is
		/// selected. keyIndex is not re-read here; the OK handler parses it.
		/// </summary>
		private void ToggleRequiredAuth(bool state)
		{
			txtKey.Enabled = state;
			txtKeyIndex.Enabled = state;
			lstAuthType.Enabled = state;
			lstPrivacy.Enabled = state;		

			if(!state)
			{
				authMode = AuthenticationMode.Open;
				privacyMode = EncryptionMode.WEPDisabled;
				keyIndex = 1;
			}
			else
			{
				AuthorizationWrapper AWrapper = lstAuthType.SelectedItem as AuthorizationWrapper;

				if(AWrapper != null)
				{
					authMode = AWrapper.AuthMode; 
				}

				PrivacyWrapper PWrapper = lstPrivacy.SelectedItem as PrivacyWrapper;

				if(PWrapper != null)
				{
					privacyMode = PWrapper.Privacy;
				}
			}
		}

		private void btnOK_Click_1(object sender, System.EventArgs e)
		{
			if(this.authOnly)
			{
				// An empty key keeps the dialog open and repeats the prompt as an error.
				if(!txtKey.Text.Equals(string.Empty))
				{
					network.AuthKey = txtKey.Text;

					if(OKHandler != null)
					{
						OKHandler(network, string.Empty, AuthenticationMode.Unknown, String.Empty, 0, EncryptionMode.Unknown, true);
					}
					this.Hide();
				}
				else
				{
					String msg = String.Format(ProntoWirelessForm.appStrings.ENTER_SECURIY_KEY, network.SSID);
					this.txtKey.Focus();
					Pronto.StandardDialogs.MsgBox.ShowMessage(msg, msg, Pronto.StandardDialogs.MsgBox.enMessageType.@error);
				}
			}
			else
			{			
				// With no subscriber, validation is skipped and the dialog simply hides.
				if(OKHandler != null)
				{
					if(!CheckData())
					{
						return;
					}

					if(chkReq.Checked)
					{
						// CheckData has already verified these values, so a failure here leaves
						// the earlier field values in place.
						try
						{
							this.authMode = (AuthenticationMode)((AuthorizationWrapper)lstAuthType.SelectedItem).AuthMode;
							this.privacyMode = (EncryptionMode)((PrivacyWrapper)lstPrivacy.SelectedItem).Privacy;
							this.keyIndex = int.Parse(this.txtKeyIndex.Text);
						}
						catch
						{
						}
					}

					// With chkReq unchecked this sends Open, WEPDisabled and index 1 from
					// ToggleRequiredAuth. txtKey.Text is passed even while that box is disabled.
					OKHandler(null, txtSSID.Text, authMode, txtKey.Text, keyIndex, privacyMode, true);
				}

				this.Hide();
			}
		}

		/// <summary>
		/// Notifies any subscriber and hides the form. No fields are reset, so ShowLastData shows
		/// the same entries again.
		/// </summary>
		private void btnCancel_Click_1(object sender, System.EventArgs e)
		{
			if(CancelHandler != null)
			{
				CancelHandler();
			}
			this.Hide();
		}

		private void chkReq_CheckStateChanged(object sender, System.EventArgs e)
		{
			ToggleRequiredAuth(this.chkReq.Checked);
		}

		/// <summary>
		/// This handler and the one below mirror the list selections into privacyMode and authMode
		/// as they change, ignoring a null selection.
		/// </summary>
		private void lstPrivacy_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			PrivacyWrapper PWrapper = lstPrivacy.SelectedItem as PrivacyWrapper;

			if(PWrapper != null)
			{
				privacyMode = PWrapper.Privacy;
			}
		}

		private void lstAuthType_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			AuthorizationWrapper AWrapper = lstAuthType.SelectedItem as AuthorizationWrapper;

			if(AWrapper != null)
			{
				authMode = AWrapper.AuthMode;
			}
		}
		#endregion
	}
}
