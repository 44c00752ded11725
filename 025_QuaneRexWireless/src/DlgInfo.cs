/*
 * A dialog lists the details of one wireless network in a list box and tells its owner when it is
 * activated, deactivated or dismissed. The owner sends data through SetNetworkData. A call with
 * ignoreActive true brings the dialog up, and any other call is dropped unless the dialog is
 * active. Each call rebuilds the list and restores the remembered selection when it still fits. A
 * FormReader localizes the form, and its speech-out event is used to blank repeated list-box text.
 * OK raises OKPressed, hides the form and resets the selection, focus and activity state for the
 * next show.
 */
using ProntoLib;
using System;
using System.Windows.Forms;
using Pronto;
using Pronto.Controls;

namespace QuaneRexWireless
{
    public partial class DlgInfo : Form
    {
        /// <summary>
        /// Raised by btnOK_Click before the dialog hides itself.
        /// </summary>
        public delegate void OnOKPressed();
        public event OnOKPressed OKPressed;

        /// <summary>
        /// Raised with true when the form is activated and with false when it is deactivated.
        /// </summary>
        public delegate void OnChangeTimerInterval(bool isUpdatingInfo);
        public event OnChangeTimerInterval ChangeTimerInterval;
        
        /// <summary>
        /// Localization file read by the FormReader: its InfoDialog section is applied to the
        /// controls and its AppStrings section to ProntoWirelessForm.appStrings.
        /// </summary>
        private string WLAN_XML_LOC_FILE = "WlanConfig.xml";
        
        private FormReader fr;
        /// <summary>
        /// Set by Activated and Deactivate, and cleared at once by OK; SetNetworkData drops updates
        /// while it is false unless told to ignore it.
        /// </summary>
        private bool isActive;
        /// <summary>
        /// Tracks whether the list box has focus, so a rebuild refocuses the list only when it
        /// already had focus; OK sets it so the list is focused on the next show.
        /// </summary>
        private bool focused;


        /// <summary>
        /// Last network accepted by SetNetworkData and returned by UsedNetwork; a dropped update
        /// leaves the previous value in place.
        /// </summary>
        private ProntoLib.WLAN.Network network;
        /// <summary>
        /// List index the user last selected; -1 means none, and the next rebuild then selects the
        /// SSID line.
        /// </summary>
        private int selectedIndex = -1;
        /// <summary>
        /// Last text let through for the list box's speech, kept so that repeats can be silenced.
        /// </summary>
        private string lastSpokenString = string.Empty;
        
        MyLogger log;

        public DlgInfo()
        {
            InitializeComponent();

            //logging
            log = new MyLogger();

            //formreader 
            fr = new FormReader(this, true);
            fr.LocalizeControls(WLAN_XML_LOC_FILE, "InfoDialog");
            fr.LocalizeStrings(ProntoWirelessForm.appStrings, WLAN_XML_LOC_FILE, "AppStrings");
            // btnOK is given to the FormReader as both the default and the cancel button; the
            // designer turns the form's control box off.
            fr.SetDefaultButton(btnOK);
            fr.SetCancelButton(btnOK);
            // Hooks speech output so repeated list-box text can be blanked.
            fr.ON_SpeechOut += new FormReader.ON_SpeechOutEventHandler(fr_ON_SpeechOut);


            //events for Activate/Deactivate
            Activated += new EventHandler(DlgInfo_Activated);
            Deactivate += new EventHandler(DlgInfo_Deactivate);


            isActive = false;

            //selected index
            selectedIndex = -1;

            focused = false;

            lastSpokenString = string.Empty;

            //selectedIndexchanged
            lstNetInfo.SelectedIndexChanged += new EventHandler(lstNetInfo_SelectedIndexChanged);
            lstNetInfo.GotFocus += new EventHandler(lstNetInfo_GotFocus);
            lstNetInfo.LostFocus += new EventHandler(lstNetInfo_LostFocus);
        }
        #region Event Handlers
        /// <summary>
        /// content and label are ref parameters, so blanking them here changes what the FormReader
        /// gets back. For example, rebuilding the list with the same line selected produces the
        /// same content, which is blanked; a different line, or the first text after the list
        /// regains focus, passes and is remembered.
        /// </summary>
        void fr_ON_SpeechOut(FormReader.clsControl C, ref string content, ref string label, ref ParserControl ContentSpeechControl)
        {
            //if we have speachout for list box we just need it if we are changin the content of it
            if (C.C == lstNetInfo)
            {
                if (this.lastSpokenString != content)
                {
                    this.lastSpokenString = content;
                }
                else
                {
                    content = string.Empty; label = string.Empty;
                }
            }
        }
        private void lstNetInfo_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Remembers the user's choice so the next rebuild can restore it.
            selectedIndex = this.lstNetInfo.SelectedIndex;
        }

        private void lstNetInfo_LostFocus(object sender, EventArgs e)
        {
            this.focused = false;
        }

        private void lstNetInfo_GotFocus(object sender, EventArgs e)
        {
            this.focused = true;
            // Clearing the remembered text lets the first speech after the list regains focus
            // through, even when it matches what was last spoken.
            lastSpokenString = string.Empty;
        }
        #endregion

        public bool IsActive
        {
            get { return isActive; }
        }
        public ProntoLib.WLAN.Network UsedNetwork
        {
            get { return this.network; }
        }

        #region Form Events (deactive, activated)
        private void DlgInfo_Deactivate(object sender, EventArgs e)
        {
            isActive = false;
            // Passes false so subscribers learn the dialog is no longer updating its info.
            this.ChangeTimerInterval(false);
        }

        private void DlgInfo_Activated(object sender, EventArgs e)
        {
            isActive = true;
            ChangeTimerInterval(true);
        }
        #endregion
        
        #region SetNetworkData
        //public method for updating this form with data from currently selected network
        public void SetNetworkData(ProntoLib.WLAN.Network network, bool ignoreActive)
        {
            // A null network is logged as none.
            log.WriteLine("START of data updating for AP:" + ((network != null) ? network.SSID : "none"));

            // Calls with ignoreActive false are dropped while the dialog is inactive, before
            // network is stored, so UsedNetwork keeps the older value.
            if (!ignoreActive)
            {
                if (!isActive)
                {
                    return;
                }
            }
            this.network = network;

            // The Info button's call (ignoreActive) shows the hidden dialog.
            if (!this.Visible)
            {
                Show();
            }

            BringToFront();

            //ovde cu da apend-ujem novo info
            lstNetInfo.Items.Clear();

            //ovde uzimam vrednosti iz mreze koju sam dobila kao parametar i na odogovarajuce pozicije poredi u listu.
            //Ako je mreza null - info nije dostupan
            if (network == null)
            {
                // A null network gives a single line, which is selected and focused; the selection
                // restore below is skipped and selectedIndex is left untouched.
                this.lstNetInfo.Items.Add(ProntoWirelessForm.appStrings.NO_INFO_AVAILABLE);
                if (this.lstNetInfo.Items.Count > 0)
                {
                    this.lstNetInfo.SelectedIndex = 0;
                }
                this.lstNetInfo.Focus();
                return;
            }

            //Network must not be null
            this.lstNetInfo.Items.Add("SSID: " + network.SSID);

            //network is not in range
            if (!network.InRange)
            {
                // When the network is out of range, the list stops at two lines: the SSID and this
                // status.
                lstNetInfo.Items.Add(ProntoWirelessForm.appStrings.NM_NOT_IN_RANGE);
            }
            else
            {
                //if connected, show IP
                if (network.Connected)
                {
                    // A connected network adds the IP label and a value taken from ProntoLib.WLAN,
                    // not from the network argument.
                    lstNetInfo.Items.Add(string.Format("{0}, {1}, {2} {3}",
                                                                    ProntoWirelessForm.appStrings.NM_IN_RANGE,
                                                                    ProntoWirelessForm.appStrings.NM_CONNECTED,
                                                                    ProntoWirelessForm.appStrings.IP,
                                                                    ProntoLib.WLAN.Ip));
                }
                else
                {
                    // A network that is in range but not connected gets the in-range status, with
                    // preferred added when the network is marked as preferred.
                    if (network.Preferred)
                    {
                        lstNetInfo.Items.Add(string.Format("{0}, {1}",
                                                           ProntoWirelessForm.appStrings.NM_IN_RANGE,
                                                           ProntoWirelessForm.appStrings.NM_PREFERRED));
                    }
                    else
                    {
                        lstNetInfo.Items.Add(string.Format("{0}",
                                                           ProntoWirelessForm.appStrings.NM_IN_RANGE));
                    }
                }


                //sign quality and strength
                lstNetInfo.Items.Add(string.Format("{0}, {1}{2}",
                                                              Util.ReturnSignalQualityString(
                                                                network.SignalQuality),
                                                                network.SignalStrength.ToString(),
                                                                ProntoWirelessForm.appStrings.DB));

                //channel
                lstNetInfo.Items.Add(string.Format("{0} {1}",
                                                   ProntoWirelessForm.appStrings.CHANNEL,
                                                   network.Channel.ToString()));

                //auth mode
                lstNetInfo.Items.Add(string.Format("{0} {1}",
                                                    ProntoWirelessForm.appStrings.AUTH,
                                                    Util.ReturnAuthorizationModeString(network.AuthMode)));

                //privacy mode
                lstNetInfo.Items.Add(string.Format("{0} {1}",
                                                   ProntoWirelessForm.appStrings.PRIVACY,
                                                   Util.ReturnPrivacyString(network.PrivacyMode)));
            }
            //sets the current item to Network name info
            if (selectedIndex == -1 && this.lstNetInfo.Items.Count > 0)
            {
                // When the network is in range, the lines are SSID at 0, status at 1, signal at 2,
                // channel at 3, auth at 4 and privacy at 5.
                this.lstNetInfo.SelectedIndex = 0;
            }
            else
            {
                // A remembered index is kept only if it still fits the new list. For example, the
                // user picked auth at 4 and then the network left range; the list now holds 2
                // lines, 4 >= 2, so the selection falls back to the SSID line.
                if (this.selectedIndex < 0 || this.selectedIndex >= this.lstNetInfo.Items.Count || this.lstNetInfo.Items[selectedIndex] == null)
                {
                    this.lstNetInfo.SelectedIndex = 0;
                }
                else
                {
                    this.lstNetInfo.SelectedIndex = this.selectedIndex;
                }

            }

            // Refocusing only when the list already had focus keeps an update from moving focus
            // into the list.
            if (this.focused)
            {
                this.lstNetInfo.Focus();
            }

            log.WriteLine("END of data updating for AP:" + ((network != null) ? network.SSID : "none"));
        }
        #endregion


        #region Button Click
        private void btnOK_Click(object sender, EventArgs e)
        {
            //inform delegate on attached event
            if (this.OKPressed != null)
            {
                // Subscribers run before the form hides.
                this.OKPressed();
            }

            // Hiding instead of closing keeps the instance alive, so SetNetworkData with
            // ignoreActive true can show it again.
            Hide();
            // Inactive at once: Mono raises Deactivate later, after the answer of the scan started
            // above, which would otherwise show the dialog again.
            isActive = false;
            // The reset makes the next show start on the SSID line with the list focused.
            this.selectedIndex = -1;
            this.focused = true;
        }
        #endregion
          
    }
}
