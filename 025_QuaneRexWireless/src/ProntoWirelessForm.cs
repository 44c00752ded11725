using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using ProntoLib;
using Pronto;
using Pronto.Controls;
using Pronto.StandardDialogs;

using Network = ProntoLib.WLAN.Network;
using WlanState = ProntoLib.WLAN.WlanState;
using WlanError = ProntoLib.WLAN.WlanError;
using AuthenticationMode = ProntoLib.WLAN.AuthenticationMode;
using EncryptionMode = ProntoLib.WLAN.EncryptionMode;
using Braille = Pronto.Braille;
using Audio = Pronto.Audio;

namespace QuaneRexWireless
{
    public partial class ProntoWirelessForm : Form
    {
        /// <summary>
        /// Localization file read by FormReader for the control texts and for appStrings.
        /// </summary>
        string WLAN_XML_LOC_FILE = "WlanConfig.xml";
        byte MAX_RESCAN_ATTEMPTS = 10;
        
        int SCAN_INTERVAL_DEFAULT = 30000;
        int SCAN_INTERVAL_INFO = 10000;
        /// <summary>
        /// Starts below MAX_RESCAN_ATTEMPTS, so the first list event is applied only if it comes
        /// with a non-empty list.
        /// </summary>
        int rescanIndex = 5;

        public enum CONNECTION_STATUS
        {
            DISCONNECTED,
            ASOC_FAILED,
            AUTH_FAILED,
            CONNECTED
        };

        public enum TIMERS_ENUM
        {
            TIMER_SCAN,
            TIMER_RESCAN,
            TIMER_AUTHERROR,
            TIMER_AUTHCONNECT
        };

        FormReader fr;
        AppManager mng;

        public static Strings appStrings;

        bool isWifiInitialized;
        bool isActive;

        bool presentListOfAPs;
        bool speakAP;
        bool stopScanning = false;
        string lastSpokenString;

        long NO_MAC_ADDR;
        long lastMACAddr;
        long usedConnectedMAC;

        bool ignoreLabel;
        bool showConnectMessage;
        bool showMsgEvenNotActive;

        DlgInfo dlgInfo;
        DlgConnect dlgConnect;

        MyLogger log;

        AutoConnectStack autoConnectStack;
        
        bool showStartingOrStopingDlg;
        bool showConnectingDlg;
        bool showWaitingDlg;

        bool reloadingStack;
        bool manualConnect;
        Network lastConnectedNet;
        bool obtainingIP = false;
        bool successfullConnection;
        bool manualDisconnect;
        Network autoConnectNetwork;

        Network obtainingIPNet;
        bool isObtainingIPMessageShowing;

        Network disconnectedNetwork;
        Network authNetwork;

        bool suspending;
        bool startedBeforeSuspending = false;
        bool manualScan;

        [Flags]
        enum APState : int
        {
            CONNECTED = 0x01,
            PREFERRED = 0x02,
            DISCONNECTED = 0x04,
            UNDEFINED = 0x08
        };

        public ProntoWirelessForm()
        {
            InitializeComponent();

            showStartingOrStopingDlg = false;
            SetShowConnectingDialog(false);
            SetShowWaitingDialog(false);

            log = new MyLogger();
            
            appStrings = new Strings();

            isActive = false;

            speakAP = true;
            SetPresentListOfAPs(false);
            lastSpokenString = String.Empty;

            ignoreLabel = false;

            showConnectMessage = true;
            showMsgEvenNotActive = false;

            reloadingStack = false;

            SetManualConnectValue(false);
            lastConnectedNet = null;

            SetAutoconnectNetwork(null);
            authNetwork = null;

            suspending = false;

            mng = new AppManager(this);
            mng.AddMenuItem(appStrings.APP_NAME, AppManager.MenuSection.main, 0);
            mng.On_MenuItemClick += new AppManager.On_MenuItemClickEventHandler(appManagerClick);
            AppManager.On_SwitchOn += new AppManager.On_SwitchOnEventHandler(AppManager_On_SwitchOn);
            mng.On_RequestSuspend += new AppManager.On_RequestSuspendEventHandler(mng_On_RequestSuspend);

            fr = new FormReader(this, true);
            fr.LocalizeControls(WLAN_XML_LOC_FILE, "WirelessMainForm");
            fr.LocalizeStrings(appStrings, WLAN_XML_LOC_FILE, "AppStrings");
            fr.SetDefaultButton(btnOK);
            fr.SetCancelButton(btnOK);
            fr.ON_SpeechOut += new FormReader.ON_SpeechOutEventHandler(fr_ON_SpeechOut);

            // Events are subscribed before Initialized is read, so a change that arrives during
            // start-up is not missed.
            WLAN.ConnectionChanged += new WLAN.ConnectionChangedEventHandler(this.WLAN_ConnectionChanged);
            WLAN.InitializedChanged += new WLAN.InitializedChangedEventHandler(this.WLAN_InitializedChanged);
            WLAN.NetworkListChanged += new WLAN.NetworkListChangedEventHandler(this.WLAN_NetworkListChanged);
            isWifiInitialized = WLAN.Initialized;

            dlgInfo = new DlgInfo();
            dlgInfo.OKPressed += new DlgInfo.OnOKPressed(dlgInfo_OKPressed);
            dlgInfo.ChangeTimerInterval += new DlgInfo.OnChangeTimerInterval(dlgInfo_ChangeTimerInterval);

            dlgConnect = new DlgConnect();
            dlgConnect.OKPressed += new DlgConnect.OnOKPressed(dlgConnect_OKPressed);
            dlgConnect.CancelPressed += new DlgConnect.OnCancelPressed(dlgConnect_CancelPressed);

            Activated += new EventHandler(ProntoWirelessForm_Activated);
            Deactivate += new EventHandler(ProntoWirelessForm_Deactivate);

            lstAPs.GotFocus += new EventHandler(lstAPs_GotFocus);
            lstAPs.LostFocus += new EventHandler(lstAPs_LostFocus);

            autoConnectStack = new AutoConnectStack();

            log.WriteLine("START");
            
            // The first scan happens only if the radio is already on. ScanForNetworks does nothing
            // otherwise.
            ScanForNetworks();
        }

        private void lstAPs_LostFocus(object sender, EventArgs e)
        {
            SetPresentListOfAPs(false);
        }

        private void lstAPs_GotFocus(object sender, EventArgs e)
        {
            SetPresentListOfAPs(true);
            speakAP = true;
        }

        void fr_ON_SpeechOut(FormReader.clsControl C, ref string content, ref string label, ref ParserControl ContentSpeechControl)
        {
            if(C.C == lstAPs)
            {
                // A list item is spoken again only after a new item is reached or after speakAP is
                // set again. This keeps a list refresh that reselects the same item from repeating
                // it aloud.
                if(lastSpokenString != content)
                {
                    lastSpokenString = content;
                }
                else if(!speakAP)
                {
                    content = String.Empty;
                    label = String.Empty;
                }

                // ignoreLabel is set when the radio is off and the list is empty, and it is
                // cleared on the next list refresh.
                if (ignoreLabel)
                {
                    label = String.Empty;
                }
            }
            else
            {
                lastSpokenString = content;
            }
        }
        
        #region DLG_CONNECT EVENT HANDLERS

        /// <summary>
        /// When the developer presses the cancel button on the connect form
        /// we check to see if we are trying to connect to a network
        /// we then cancel that attempt
        /// </summary>
        void dlgConnect_CancelPressed()
        {
            // Returns to waiting for networks. When the device is suspending, only the flags are
            // reset.
            SetShowWaitingDialog(true);
            SetManualConnectValue(false);
            lastSpokenString = String.Empty;

            if (suspending)
            {
                return;
            }

            ShowStatusBox(appStrings.WAITING_FOR_NETWORKS, delegate(object Object)
            {                
                RepeatedScan();
                StartScanTimer();
            },
            delegate()
            {
                return !showWaitingDlg;
            });

            SetFocusOnListOrScanButton();
        }

        /// <summary>
        /// the user pressed the ok button, so we are continuing with the login
        /// but we need to check if it is a preferred or unkown ap
        /// </summary>
        /// <param name="network"></param>
        /// <param name="ssid"></param>
        /// <param name="authMode"></param>
        /// <param name="authKey"></param>
        /// <param name="keyIndex"></param>
        /// <param name="privacyMode"></param>
        /// <param name="infrastructure"></param>
        void dlgConnect_OKPressed(Network network, string ssid, AuthenticationMode authMode, string authKey, int keyIndex, EncryptionMode privacyMode, bool infrastructure)
        {
            // A network from the list is connected with its own stored settings. A null network
            // means the user typed the SSID and security settings, and those values are passed to
            // WLAN.Connect directly.
            if (network != null)
            {
                // Periodic scans are paused while the connection is being made. Every failure path
                // sets this back to false.
                stopScanning = true;
                SetManualConnectValue(true);
                SetShowConnectingDialog(true);

                ShowStatusBox(String.Format(appStrings.CONNECTING, network.SSID), delegate(object obj)
                {
                    log.WriteLine("START CONNECTING TO: " + network.SSID);
                    try
                    {                        
                        StartBusyState(String.Format(appStrings.CONNECTING, network.SSID));
                        
                        if (WLAN.State == WlanState.Connected)
                        {
                            WLAN.Disconnect(WLAN.Connected);
                        }

                        WLAN.Connect(network);                        
                        showMsgEvenNotActive = true;
                    }
                    catch
                    {
                        SetShowConnectingDialog(false);
                        log.WriteLine("COULDN'T CONNECT - Exception Thrown");
                        StopBusyState();
                        StringBuilder errMsg = new StringBuilder();
                        errMsg.Append(String.Format(appStrings.AUTHENTICATION_ERROR_FOR_NETWORK, network.SSID));
                        errMsg.Append(String.Format(appStrings.RETRY_CONNECTING));
                        stopScanning = false;
                        MsgBox.Show(errMsg.ToString()
                            , MsgBox.enButtons.YesNo
                            , MsgBox.enDefaultBt.BtNo
                            , new MsgBox.MsgBoxDone(Result));
                    }
                },
                delegate()
                {
                    return !showConnectingDlg;
                });
            }
            else // we need to show a volatile message
            {
                stopScanning = true;
                SetManualConnectValue(true);
                SetShowConnectingDialog(true);

                ShowStatusBox(String.Format(appStrings.CONNECTING, ssid), delegate(object obj)
                {
                    try
                    {                        
                        StartBusyState(String.Format(appStrings.CONNECTING, ssid));
                        
                        if (WLAN.State == WlanState.Connected)
                        {
                            WLAN.Disconnect(WLAN.Connected);
                        }

                        WLAN.Connect(ssid, authMode, authKey, keyIndex, privacyMode, infrastructure);                        
                        showMsgEvenNotActive = true;
                    }
                    catch (Exception)
                    {
                        SetShowConnectingDialog(false);
                        log.WriteLine("COULDN'T CONNECT - Exception Thrown");
                        StopBusyState();
                        StringBuilder errMsg = new StringBuilder();
                        errMsg.Append(String.Format(appStrings.AUTHENTICATION_ERROR_FOR_NETWORK, ssid));
                        errMsg.Append(String.Format(appStrings.RETRY_CONNECTING));
                        stopScanning = false;
                        MsgBox.Show(errMsg.ToString()
                            , MsgBox.enButtons.YesNo
                            , MsgBox.enDefaultBt.BtNo
                            , new MsgBox.MsgBoxDone(Result));
                    }
                },
                delegate()
                {
                    return !showConnectingDlg;
                });
            }
        }

        #endregion

        #region DLG_INFO EVENT HANDLERS

        void dlgInfo_OKPressed()
        {
            lastSpokenString = String.Empty;
            SetPresentListOfAPs(true);
            ManualScan();
            SetFocusOnListOrScanButton();
        }

        void dlgInfo_ChangeTimerInterval(bool isUpdatingInfo)
        {
            // While the info dialog is refreshing live data, the scan period drops from 30 s to 10
            // s. It is restored when the dialog stops.
            if (isUpdatingInfo)
            {
                tmrScan.Interval = SCAN_INTERVAL_INFO;
                log.WriteLine("Interval changed to:" + SCAN_INTERVAL_INFO.ToString());
            }
            else
            {
                tmrScan.Interval = SCAN_INTERVAL_DEFAULT;
                log.WriteLine("Interval changed to:" + SCAN_INTERVAL_DEFAULT.ToString());
            }
        }

        #endregion

        void ProntoWirelessForm_Deactivate(object sender, EventArgs e)
        {
            isActive = false;

            if (!IsAppActive())
            {
                Audio.BusyBeep_Stop(false);
            }
        }

        void ProntoWirelessForm_Activated(object sender, EventArgs e)
        {
            isActive = true;

            try
            {
                // Rescans on return unless the user has just forgotten a network. The try swallows
                // any failure while the radio is unavailable.
                if(lstAPs.Items.Count == 0 && !manualDisconnect)
                {
                    ScanForNetworks();
                }
            }
            catch(Exception){}


            if (!manualDisconnect)
            {
                RepeatedScan();
            }
        }

        /// <summary>
        /// When this program is being displayed and the user checks
        /// this checkbox we want to toggle the WLAN status
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void chkToggleWireless_CheckStateChanged(object sender, EventArgs e)
        {
            // Disabled until the radio change is reported. setChkChecked and
            // WLAN_InitializedChanged enable it again.
            chkToggleWireless.Enabled = false;
            ToggleWlan(chkToggleWireless.Checked);
        }

        /// <summary>
        /// When this program is being displayed and the user presses
        /// the scan button we want to scan for APs
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void btnScan_Click(object sender, EventArgs e)
        {            
            manualScan = true;
            SetPresentListOfAPs(true);
            ManualScan();
            SetFocusOnListOrScanButton();
        }

        /// <summary>
        /// When this program is being displayed and the user presses
        /// the connect button we want to connect to the AP selected
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void btnConnect_Click(object sender, EventArgs e)
        {
            lstAPs.Focus();
            SetManualConnectValue(true);
            showConnectMessage = true;
            Connect();
        }        

        /// <summary>
        /// When this program is being displayed and the user presses
        /// the forget button we want to forget the AP selected
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void btnForget_Click(object sender, EventArgs e)
        {
            lstAPs.Focus();
            manualDisconnect = true;            
            Forget();
        }

        /// <summary>
        /// When this program is being displayed and the user presses
        /// the info button on the main program we launch a info dialog
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void btnInfo_Click(object sender, EventArgs e)
        {
            NetworkAndInfo netInfo = null;
            try
            {
                netInfo = (NetworkAndInfo)lstAPs.SelectedItem;
            }
            catch
            {
                netInfo = null;
            }

            if (netInfo == null)
            {
                return;
            }

            dlgInfo.SetNetworkData(netInfo.NetworkData, true);
        }

        void btnManual_Click(object sender, EventArgs e)
        {
            StopScanTimer();
            // The scan timer is stopped so that periodic scans do not disturb the dialog while it
            // is open.
            dlgConnect.ShowDialog(false, null);
        }

        /// <summary>
        /// When this program is being displayed and the user focuses on
        /// a new AP we want to update the button availability
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void lstAPs_SelectedIndexChanged(object sender, EventArgs e)
        {
            speakAP = true;

            if (lstAPs.SelectedItem == null)
            {
                SetButtonsState(APState.UNDEFINED);
                return;
            }

            try
            {
                NetworkAndInfo selectedNetwork = lstAPs.SelectedItem as NetworkAndInfo;
                if (selectedNetwork == null)
                {
                    SetButtonsState(APState.UNDEFINED);
                    return;
                }

                // The checks run in order of priority: connected, then preferred, then any other
                // network. A preferred network out of range may be forgotten but not connected.
                if (selectedNetwork.NetworkData.Connected)
                {
                    SetButtonsState(APState.CONNECTED);
                    return;
                }

                if (selectedNetwork.NetworkData.Preferred)
                {
                    SetButtonsState(APState.PREFERRED);
                    if (!selectedNetwork.NetworkData.InRange)
                    {
                        btnConnect.Enabled = false;
                    }
                    return;
                }

                if (!selectedNetwork.NetworkData.Connected)
                {
                    SetButtonsState(APState.DISCONNECTED);
                    return;
                }
            }
            catch
            {
                SetButtonsState(APState.UNDEFINED);
            }
        }
        
        void mng_On_RequestSuspend(ref bool deny)
        {
            suspending = true;
            // The flag is combined with OR, so a second suspend request after the radio is already
            // off does not lose the earlier "was on" state. deny is left unchanged, so the suspend
            // is allowed.
            startedBeforeSuspending = startedBeforeSuspending || WLAN.Initialized;

            debugsci.write("WLAN::startedBeforeSuspending is [" + startedBeforeSuspending + "]");

            //try to stop everything goin' on
            SetShowWaitingDialog(false);
            SetAutoconnectNetwork(null);
            SetManualConnectValue(false);
            SetShowConnectingDialog(false);
            obtainingIP = false;
            obtainingIPNet = null;
        }

        void AppManager_On_SwitchOn()
        {
            suspending = false;

            SetShowWaitingDialog(false);
            SetAutoconnectNetwork(null);
            SetManualConnectValue(false);
            SetShowConnectingDialog(false);
            obtainingIP = false;
            obtainingIPNet = null;

            debugsci.write("AppManager_On_SwitchOn::startedBeforeSuspending is [" + startedBeforeSuspending + "]");
            // The flag is reset before the radio is switched on, so it counts once per suspend.
            if (startedBeforeSuspending)
            {
                startedBeforeSuspending = false;

                WLAN.On();
                OnWLANStartFunctionalityBackground();
            }
        }

        void appManagerClick(MenuItem mi)
        {
            ShowMe();
            SetPresentListOfAPs(true);

            if (obtainingIP)
            {
                ShowObtainingIPStatusBox(obtainingIPNet);
            }
        }

        void OnWLANStartFunctionalityBackground()
        {
            ScanForNetworks();
        }

        void OnWLANStartFunctionalityForeground()
        {
            SetShowWaitingDialog(true);
            showMsgEvenNotActive = true;
            lstAPs.Focus();

            ShowStatusBox(appStrings.WAITING_FOR_NETWORKS, delegate(object Object)
            {
                manualScan = true;
                SetPresentListOfAPs(true);
                RepeatedScan();
                SetPresentListOfAPs(true);
                AutomaticConnect();
            },
            delegate()
            {
                if (!presentListOfAPs)
                {
                    SetPresentListOfAPs(true);
                }

                if (!showWaitingDlg)
                {
                    // Focus moves only once the waiting box is done: to the list if it has
                    // entries, otherwise to Scan.
                    if (lstAPs.Items.Count > 0)
                    { lstAPs.Focus(); }
                    else
                    { btnScan.Focus(); }
                }

                return !showWaitingDlg;
            });
        }

        /// <summary>
        /// connects to the next network in the auto connect stack
        /// </summary>
        void AutomaticConnect()
        {
            // Each guard stops an automatic attempt from overriding work in progress: a stack
            // reload, a manual connect, IP acquisition, an open connecting or waiting box, or an
            // automatic attempt already pending.
            if (reloadingStack || manualConnect)
            {
                return;
            }

            if (obtainingIP)
            {
                return;
            }

            if (showConnectingDlg || showWaitingDlg)
            {
                return;
            }

            if (autoConnectNetwork != null)
            {
                return;
            }

            autoConnectStack.SetNetworks(WLAN.Networks);
            log.WriteLine("Automatic connect - START");
            log.WriteLine("Number of APs in autoconnect list:" + autoConnectStack.Count().ToString());

            if (autoConnectStack.Count() > 0)
            {
                Network candidate = null;
                // Skips the network that most recently disconnected, so a failed network is not
                // retried at once. If Pop returns null, the stack is exhausted, and the skip
                // marker is cleared so that network can be chosen on a later pass.
                do
                {
                    candidate = autoConnectStack.Pop();
                    if (candidate == null)
                    {
                        disconnectedNetwork = null;
                        return;
                    }
                } while (candidate == disconnectedNetwork);

                log.WriteLine("Dequeue network :" + candidate.SSID);
                try
                {
                    // A candidate with zero signal quality has already been popped but is not
                    // tried. The next candidate waits for a later call.
                    if (candidate.SignalQuality != WLAN.StrengthType.NoSignal)
                    {
                        log.WriteLine("NET NAME: " + candidate.SSID);

                        if (WLAN.State == WlanState.Connected)
                        {
                            WLAN.Disconnect(WLAN.Connected);
                        }

                        SetAutoconnectNetwork(candidate);
                        WLAN.Connect(candidate);
                    }
                }
                catch { }

                // The skip applies to one pass only. A later list change may offer the same
                // network again.
                disconnectedNetwork = null;
            }

            log.WriteLine("Automatic connect - STOP");
        }

        bool IsAppActive()
        {
            // The connect and info dialogs count as the app being in front, so the busy beep keeps
            // going while one of them has focus.
            if(isActive || dlgConnect.IsActive || dlgInfo.IsActive)
            {
                return true;
            }

            return false;
        }

        void UpdateNetworkInfo()
        {
            if (!dlgInfo.IsActive)
            {
                return;
            }

            IEnumerable<Network> networks = WLAN.Networks;
            Network usedNetwork = null;

            if (lastMACAddr != 0)
            {
                foreach (Network net in networks)
                {
                    try
                    {
                        if (net.Mac == lastMACAddr)
                        {
                            usedNetwork = net;
                            log.WriteLine("SetNetworkData1");
                            dlgInfo.SetNetworkData(net,false);
                            break;
                        }
                    }
                    catch { break; }


                }
            }

            if (usedNetwork != dlgInfo.UsedNetwork)
            {
                log.WriteLine("SetNetworkData2");
                dlgInfo.SetNetworkData(null, false);
            }
        }

        /// <summary>
        /// sets the check box state without firing an onChecked event
        /// </summary>
        /// <param name="check"></param>
        void setChkChecked(bool check)
        {
            if (!chkToggleWireless.Enabled)
            {
                chkToggleWireless.Enabled = true;
            }

            if (chkToggleWireless.Checked != check)
            {
                // The handler is detached while the box is set, so that setting it from code does
                // not call ToggleWlan and restart or stop the radio.
                chkToggleWireless.CheckedChanged -= new EventHandler(chkToggleWireless_CheckStateChanged);
                chkToggleWireless.Checked = check;
                chkToggleWireless.CheckedChanged += new EventHandler(chkToggleWireless_CheckStateChanged);
            }
        }

        #region SHOW & STATE FUNCS

        public void ShowMe()
        {
            if (!Visible)
            {
                Show();
            }

            BringToFront();

            // With the radio on, showing the form starts a waiting scan and cancels any
            // manual-connect flag. With the radio off, the list is emptied and focus goes to the
            // wireless check box.
            if (WLAN.Initialized) // if WiFi RADIO is ON
            {
                setChkChecked(true);            //turn wireless ON in form
                SetListBoxState(true);          //enable ListBoc and related buttons
                SetFormControlState(true);      //if there is no APs displayed clear the list and show it to the user
              
                SetShowWaitingDialog(true);       //we start scanning
                SetManualConnectValue(false);
                ScanForNetworks();
            }
            else
            {
                setChkChecked(false);           //otherwise set wireless to off
                SetListBoxState(false);         //disable ListBox and related buttons
                SetFormControlState(false);
                ignoreLabel = true;
                ClearAPsList();
                setFocus(chkToggleWireless);
            }
        }

        void SetListBoxState(bool state)
        {
            lstAPs.Enabled = state;
        }

        void SetButtonsState(APState apState)
        {
            switch (apState)
            {
                case APState.CONNECTED:
                    btnConnect.Enabled = false;
                    btnForget.Enabled = true;
                    btnInfo.Enabled = true;
                    break;

                case APState.PREFERRED:
                    btnConnect.Enabled = true;
                    btnForget.Enabled = true;
                    btnInfo.Enabled = true;
                    break;

                case APState.DISCONNECTED:
                    btnConnect.Enabled = true;
                    btnForget.Enabled = false;
                    btnInfo.Enabled = true;
                    break;

                case APState.UNDEFINED:
                    btnConnect.Enabled = false;
                    btnForget.Enabled = false;
                    btnInfo.Enabled = false;
                    break;

                // A network that is both connected and preferred leaves the buttons as they are.
                case APState.CONNECTED | APState.PREFERRED:
                    break;

                default:
                    break;
            }
        }

        /// <summary>
        /// The parameter means that the radio is on, not that a network is connected.
        /// </summary>
        void SetFormControlState(bool connected)
        {
            // Focus and list clearing happen only while the form is active. The enabled state of
            // the buttons is set in every case.
            if (isActive)
            {
                if (connected)
                {
                    lastSpokenString = string.Empty;
                    SetFocusOnListOrScanButton();
                }
                else
                {
                    ClearAPsList();
                }

            }

            btnScan.Enabled = connected;
            btnConnect.Enabled = connected;
            btnForget.Enabled = connected;
            btnInfo.Enabled = connected;
            btnManual.Enabled = connected;
        }


        /// <summary>
        /// Updates the networks in the form's tables and sets the focus
        /// </summary>
        void RefreshNetworkList()
        {
            log.WriteLine("RefreshNetworkList");
            ignoreLabel = false;
            NetworkAndInfo netInfo;
            // Chooses which entry to reselect after the rebuild. It uses the network just
            // connected or disconnected if there is one. Otherwise it uses the current selection,
            // and failing that it falls back to usedConnectedMAC.
            if (usedConnectedMAC != NO_MAC_ADDR)
            {
                lastMACAddr = usedConnectedMAC;
            }
            else
            {
                if(lstAPs.SelectedItem != null)
                {
                    try
                    {
                        netInfo = lstAPs.SelectedItem as NetworkAndInfo;
                        if(netInfo != null)
                        {
                            lastMACAddr = netInfo.NetworkData.Mac;
                        }
                    }
                    catch { lastMACAddr = usedConnectedMAC; }
                }
                // NO_MAC_ADDR is never assigned, so it holds the default 0. That is the same value
                // that the check against lastMACAddr below treats as "no entry".
                if(lastMACAddr == NO_MAC_ADDR)
                {
                    lastMACAddr = usedConnectedMAC;
                }
            }

           
            // While the form is hidden and no waiting box is up, only the open info dialog is
            // refreshed and the list is left untouched.
            if(!isActive && !showWaitingDlg)
            {
                log.WriteLine("UpdateNetworkInfo");
                UpdateNetworkInfo();
                return;
            }

            if (!presentListOfAPs && !showWaitingDlg) return;
            
            lstAPs.BeginUpdate();

            List<Network> networks = WLAN.Networks.ToList();

            if (networks.Any())
            {
                ClearAPsList();
                // Orders the list so that networks in range come before those out of range, and
                // networks in range are sorted by descending SignalStrength. Networks out of range
                // keep no particular order among themselves. For example, in-range strengths 40,
                // 75 and 60 plus one network out of range are listed as 75, 60, 40, then the one
                // out of range.
                networks.Sort(delegate(Network l, Network r)
                {
                    if (!r.InRange && !l.InRange)
                    { return 0; }

                    if (!r.InRange) { return -1; }
                    if (!l.InRange) { return 1; }
                    return r.SignalStrength.CompareTo(l.SignalStrength);
                });
            }

            NetworkAndInfo inf;

            foreach (Network net in networks)
            {
                inf = new NetworkAndInfo(net);
                log.WriteLine("NET NAME:" + inf.NetworkData.SSID);
                // The connected network always goes to the top, whatever its signal strength.
                if (inf.NetworkData.Connected)
                {
                    lstAPs.Items.Insert(0, inf);
                }
                else
                {
                    lstAPs.Items.Add(inf);
                }
            }

            if (lastMACAddr != 0)
            {
                foreach (NetworkAndInfo net in lstAPs.Items)
                {
                    try
                    {
                        if (net.NetworkData.Mac == lastMACAddr)
                        {
                            lstAPs.SelectedItem = net;
                            // The reselected item was already spoken, so speech is suppressed for
                            // this selection.
                            speakAP = false;
                            break;
                        }
                    }
                    catch { break; }
                }
            }
            // The remembered MAC is used for one rebuild only, and later refreshes fall back to
            // the user's selection.
            usedConnectedMAC = NO_MAC_ADDR;
            
            if (lstAPs.SelectedItem == null && lstAPs.Items.Count > 0)
            {
                speakAP = true;
                lstAPs.SelectedIndex = 0;
            }


            if (lstAPs.Items.Count == 0)
            {

                // The "no networks" message appears only for a scan the user asked for, and only
                // after the repeated scan has run out of attempts.
                if(rescanIndex >= MAX_RESCAN_ATTEMPTS && manualScan)
                {                    
                    ClearAPsList();
                    setFocus(chkToggleWireless);
                    MsgBox.ShowMessage(appStrings.NO_NETWORK_AVAILABLE, MsgBox.enMessageType.hint);                    
                }
            }
            else
            {
                // A non-empty list ends any repeated scan, because the rescan tick stops once the
                // index reaches the maximum.
                rescanIndex = MAX_RESCAN_ATTEMPTS;
            }

            lstAPs.EndUpdate();
            
            if (presentListOfAPs)
            {
                SetFocusOnListOrScanButton();
            }
        }

        #endregion

        #region TOGGLE STATUS

        void ToggleWlan(bool state)
        {
            log.WriteLine(String.Format("Toggle WLAN {0}", state ? "ON" : "OFF"));
            if (state)
            {
                StartWireless();
            }
            else
            {
                StopWireless();
            }
        }

        void StartWireless()
        {
            ClearAPsList();

            showStartingOrStopingDlg = true;
            ShowStatusBox(appStrings.STARTING_WIFI, delegate(object obj)
            {
                StartBusyState(appStrings.STARTING_WIFI);
                try
                {
                    // The foreground start-up runs here only when WLAN.On returns false.
                    if (!WLAN.On())
                    {
                        OnWLANStartFunctionalityForeground();
                    }
                }
                catch
                {
                    showStartingOrStopingDlg = false;
                    StopBusyState();
                    MsgBox.ShowMessage(appStrings.ERR_STARTING, MsgBox.enMessageType.@error);
                }
            },
            delegate()
            {
                return !showStartingOrStopingDlg;
            });
        }

        void StopWireless()
        {
            if (WLAN.Initialized)
            {
                StopScanTimer();
                ClearAPsList();

                showStartingOrStopingDlg = true;
                ShowStatusBox(appStrings.STOPPING_WIFI, delegate(object obj)
                {
                    StartBusyState(appStrings.STOPPING_WIFI);
                    try
                    {
                        WLAN.Off();
                    }
                    catch
                    {
                        showStartingOrStopingDlg = false;
                        StopBusyState();
                        MsgBox.ShowMessage(appStrings.ERR_STOPPING, MsgBox.enMessageType.@error);
                    }
                },
                delegate()
                {
                    return !showStartingOrStopingDlg;
                });
            }
        }

        #endregion

        #region WLAN COMMANDS

        /// <summary>
        /// starts the repeated scanning timer and some of the appropriate values
        /// </summary>
        void RepeatedScan()
        {
            BusyBeepDelayedStart2s(delegate
            {
                tmrReScan.Enabled = false;
                // The repeated scan starts after a 2 s delay, with its attempt counter reset to 0.
                // The list-change handler treats 0 as the start of a new run.
                rescanIndex = 0;
                StartTimer(TIMERS_ENUM.TIMER_RESCAN);
                ManualScan();
                tmrReScan.Enabled = true;
            });
        }

        void ManualScan()
        {
            RestartScanTimer();
            ScanForNetworks();
        }

        /// <summary>
        /// scans for new networks after the user pressed the scan button
        /// </summary>
        void ScanForNetworks()
        {
            // No scans run while an automatic connect attempt is pending, so fresh results cannot
            // rebuild the stack halfway through that attempt.
            if (autoConnectNetwork != null)
            {
                return;
            }

            if (WLAN.Initialized)
            {
                WLAN.Scan();
            }
        }
                

        /// <summary>
        /// connects to a network that the user selected
        /// if the network is preferred or open we skip straight to connecting
        /// if not we display the connect dialog box
        /// </summary>
        void Connect()
        {
            Network usedNetwork = null;
            
            if (lstAPs.SelectedItem != null)
            {
                try
                {
                    usedNetwork = ((NetworkAndInfo)lstAPs.SelectedItem).NetworkData;
                }
                catch { usedNetwork = null; }
            }

            if (usedNetwork == null)
            {
                MsgBox.ShowMessage(appStrings.NETWORK_IS_NOT_LONGER_AVAILABLE, appStrings.NETWORK_IS_NOT_LONGER_AVAILABLE, MsgBox.enMessageType.@error);
                return;
            }

            // The credentials dialog is skipped for a preferred network with a stored key and for
            // an open network without encryption. Every other network goes through dlgConnect.
            if ((usedNetwork.Preferred && usedNetwork.AuthKey != string.Empty) || (usedNetwork.AuthMode == AuthenticationMode.Open && usedNetwork.PrivacyMode == EncryptionMode.WEPDisabled))
            {
                stopScanning = true;
                SetShowConnectingDialog(true);

                ShowStatusBox(String.Format(appStrings.CONNECTING, usedNetwork.SSID), delegate(object obj)
                {
                    try
                    {
                        StartBusyState(String.Format(appStrings.CONNECTING, usedNetwork.SSID));
                        showMsgEvenNotActive = true;

                        // An existing authenticated link is dropped before the new one is
                        // requested.
                        if (WLAN.State == WlanState.Connected)
                        {
                            WLAN.Disconnect(WLAN.Connected);
                        }

                        WLAN.Connect(usedNetwork);

                    }
                    catch
                    {
                        SetShowConnectingDialog(false);
                        StopBusyState();
                        StringBuilder errMsg = new StringBuilder();
                        errMsg.Append(String.Format(appStrings.AUTHENTICATION_ERROR_FOR_NETWORK, usedNetwork.SSID));
                        errMsg.Append(String.Format(appStrings.RETRY_CONNECTING));
                        stopScanning = false;
                        MsgBox.Show(errMsg.ToString()
                            , MsgBox.enButtons.YesNo
                            , MsgBox.enDefaultBt.BtNo
                            , new MsgBox.MsgBoxDone(Result));
                    }
                },
                delegate()
                {
                    return !showConnectingDlg;
                });
            }
            else
            {
                StopScanTimer();
                // For networks that need credentials, periodic scanning stops while the connect
                // dialog is open.
                dlgConnect.ShowDialog(true, usedNetwork);
            }
        }

        void ManualConnect()
        {
            // Unlike btnManual_Click, this keeps the scan timer running while the dialog is open.
            StartScanTimer();
            dlgConnect.ShowDialog(false, null);
        }

        /// <summary>
        /// disconnects from the Ap selected and forgets about it
        /// </summary>
        void Forget()
        {
            if (lstAPs.SelectedItem != null)
            {
                Network network = ((NetworkAndInfo)lstAPs.SelectedItem).NetworkData;

                // A connected network is forgotten behind a status box, and periodic and repeated
                // scans are stopped first so that scan results do not disturb the disconnect. A
                // network that is not connected is forgotten straight away and then rescanned.
                if (network.Connected)
                {
                    stopScanning = true;
                    StopScanTimer();

                    tmrReScan.Enabled = false;
                    rescanIndex = 0;

                    SetShowConnectingDialog(true);
                    ShowStatusBox(String.Format(appStrings.DISCONNECTING, network.SSID), delegate(object obj)
                    {
                        StartBusyState(String.Format(appStrings.DISCONNECTING, network.SSID));
                        try
                        {
                            WLAN.Forget(network);
                        }
                        catch
                        {
                            StopBusyState();
                            SetShowConnectingDialog(false);
                            // network is already non-null at this point. Only SSID can be missing,
                            // and UNKNOWN stands in for it.
                            String ssid = network == null ? appStrings.UNKNOWN : network.SSID == null ? appStrings.UNKNOWN : network.SSID;
                            MsgBox.ShowMessage(String.Format(appStrings.FORGET_ERROR, ssid), MsgBox.enMessageType.@error);
                            stopScanning = false;
                            SetShowConnectingDialog(false);
                        }
                    },
                    delegate()
                    {
                        return !showConnectingDlg;                        
                    });

                    return;
                }

                WLAN.Forget(network);
                ManualScan();
            }

        }

        #endregion

        #region EVENT HANDLERS

        /// <summary>
        /// Handle a network list change
        /// </summary>
        /// <param name="networks"></param>
        void WLAN_NetworkListChanged(IEnumerable<Network> networks)
        {
            if (!WLAN.Initialized)
            {
                return;
            }

            // Results are applied when a repeated scan has just started (index 0), when no
            // repeated scan is running (index at or above the maximum), or when the list already
            // has entries. Empty intermediate results during a repeated scan are ignored, so the
            // waiting box stays up. Setting the index to the maximum makes the next rescan tick
            // turn its timer off.
            if (rescanIndex == 0 || rescanIndex >= MAX_RESCAN_ATTEMPTS || lstAPs.Items.Count > 0)
            {
                rescanIndex = MAX_RESCAN_ATTEMPTS;

                // Only refresh the form if the program has activated
                if (isActive || dlgInfo.IsActive || showWaitingDlg)
                {
                    RefreshNetworkList();
                }

                if (!obtainingIP)
                {
                    SetShowWaitingDialog(false);
                }
            }

            // if no access points are connected attempt to connect on strongest signal
            if (WLAN.State == WlanState.Disconnected || WLAN.State == WlanState.PoweredOn)
            {
                // While this flag is set, AutomaticConnect returns at once, so it cannot read a
                // stack that is being refilled.
                reloadingStack = true;

                autoConnectStack.Clear();
                autoConnectStack.SetNetworks(networks);

                reloadingStack = false;
                AutomaticConnect();                
            }

            // if we are connected we need to update the stack
            if (WLAN.State == WlanState.Connected)
            {
                autoConnectStack.Clear();
                autoConnectStack.SetNetworks(networks);

                Network curNet = WLAN.Connected;

                // The && parts bind tighter than ||, so this reads (A) || (B). A: the current
                // network reports no signal. B: its quality is under Good while the top of the
                // stack is a different AP with quality Good or better. For example, current Low and
                // top VeryGood triggers a roam; current Low and top Low does not.
                if (curNet != null && curNet.SignalQuality <= WLAN.StrengthType.NoSignal
                    || curNet != null && curNet.SignalQuality < WLAN.StrengthType.Good && autoConnectStack.Peek() != null && autoConnectStack.Peek().Mac != curNet.Mac && autoConnectStack.Peek().SignalQuality >= WLAN.StrengthType.Good)
                {
                    WLAN.Disconnect(curNet);
                    // After the drop, the 1 s auto-connect timer calls AutomaticConnect, which
                    // picks the strongest candidate. StartTimer also stops the scan timer here.
                    StartTimer(TIMERS_ENUM.TIMER_AUTHCONNECT);
                }
            }

            manualScan = false;
        }

        /// <summary>
        /// sets the controls for WLAN
        /// </summary>
        /// <param name="initialized"></param>
        void WLAN_InitializedChanged(bool initialized)
        {
            debugsci.write("WLAN::WLAN_InitializedChanged -> [" + initialized + "]");

            // The radio was switched on outside this form, for example from the device control
            // panel. Only a background scan is started, and the controls are updated the next time
            // ShowMe runs.
            if (initialized && !isActive && !showStartingOrStopingDlg) //the radio is turned on from the Device control panel 
            {
                OnWLANStartFunctionalityBackground();
                return;
            }

            // Makes the starting or stopping box's done check return true, so the box closes.
            showStartingOrStopingDlg = false;           // we don't need the status box anymore

            if (initialized) // WiFi is on
            {
                StartTimer(TIMERS_ENUM.TIMER_SCAN); // start scanning
            }
            else // it is off
            {
                tmrScan.Enabled = false;  // don't scan, as there is nothing to scan for ;)
            }

            Braille.Busy.stop();

            //we need to update all controls to reflect the new state of the wifi
            if (!chkToggleWireless.Enabled)
            {
                chkToggleWireless.Enabled = true;
            }

            setChkChecked(initialized);
            SetListBoxState(initialized);
            SetFormControlState(initialized);

            if (initialized)
            {
                showConnectMessage = true; // so we don't show the reconnect message after the program first opens
                OnWLANStartFunctionalityForeground();
            }
            else
            {
                // A radio-off caused by suspend keeps the resume flag, so On_SwitchOn can turn the
                // radio back on. A radio-off from the user clears it.
                if(!suspending)
                {
                    startedBeforeSuspending = false;
                }

                Braille.Busy.stop();

                autoConnectStack.Clear();
                setFocus(chkToggleWireless);
                
                SetShowWaitingDialog(false);
                SetAutoconnectNetwork(null);
                SetManualConnectValue(false);
                SetShowConnectingDialog(false);
                obtainingIP = false;
                obtainingIPNet = null; 
            }
        }

        /// <summary>
        /// Handle a change in connection state.
        /// </summary>
        /// <param name="network"></param>
        /// <param name="connected"></param>
        /// <param name="error"></param>
        void WLAN_ConnectionChanged(Network network, WlanState connected, WlanError error)
        {
            if (!WLAN.Initialized)
            {
                return;
            }

            StringBuilder msg = new StringBuilder();
            String netName = String.Empty;

            switch (connected)
            {
                case WlanState.Connecting:
                    // Scanning pauses while associating. Both a successful authentication and a
                    // disconnect set stopScanning back to false.
                    stopScanning = true;
                    StopScanTimer();
                    break;

                case WlanState.Authenticating:
                    // Kept so that the authentication-error timer knows which network to forget.
                    authNetwork = network;
                    StartTimer(TIMERS_ENUM.TIMER_AUTHERROR);
                    break;



                case WlanState.Connected:                     
                    // A completed connection ends any automatic or manual attempt and empties the
                    // candidate stack.
                    lastConnectedNet = network;
                    successfullConnection = true;
                    obtainingIP = false;
                    SetManualConnectValue(false);
                    stopScanning = false;
                    autoConnectStack.Clear();
                    SetAutoconnectNetwork(null);
                    break;

                case WlanState.ObtainingIp:
                   
                    // Association succeeded, so any pending authentication-error timeout is
                    // cancelled.
                    tmr_AuthError.Enabled = false;
                    successfullConnection = false;
                    obtainingIP = true;
                    stopScanning = true;
                    obtainingIPNet = network;                    
                    // When the app is hidden and no connect was started from it, the obtaining-IP
                    // state is recorded but no box is shown. appManagerClick shows the box later
                    // if the user opens the app while the state still holds.
                    if(!showMsgEvenNotActive && !isActive && !showConnectingDlg && !showWaitingDlg)
                    {
                        return;
                    }
                    ShowObtainingIPStatusBox(network);
                    break;

                case WlanState.Authenticated:
                    break;



                case WlanState.Disconnected:
                    if (!tmrScan.Enabled)
                    { StartScanTimer(); }

                    successfullConnection = false;
                    stopScanning = false;
                    if (network == null)
                    { netName = appStrings.UNKNOWN; }
                    else
                    { netName = network.SSID; }

                    switch (error)
                    {
                        case WlanError.AssociationFailed:
                            // Failure messages are shown when the obtaining-IP box is up, or when
                            // the network was not the automatic-connect target and the user is in
                            // the app or connecting manually. Failures of automatic attempts
                            // therefore stay silent, and the next candidate is tried below.
                            if (isObtainingIPMessageShowing || ((network != autoConnectNetwork) && (isActive || manualConnect)))
                            {
                                Braille.Busy.stop();
                                msg.Append(String.Format(appStrings.ASOCIATION_FAILED_FOR_NETWORK, netName));
                                msg.Append(appStrings.RETRY_CONNECTING);
                                MsgBox.Show(msg.ToString()
                                    , MsgBox.enButtons.YesNo
                                    , MsgBox.enDefaultBt.BtNo
                                    , new MsgBox.MsgBoxDone(Result));
                            }
                            SetShowConnectingDialog(false);
                            break;

                        case WlanError.AuthenticationFailed:
                            if (isObtainingIPMessageShowing || ((network != autoConnectNetwork) && (isActive || manualConnect)))
                            {
                                Braille.Busy.stop();
                                msg.Append(String.Format(appStrings.AUTHENTICATION_FAILED_FOR_NETWORK, netName));
                                msg.Append(appStrings.RETRY_CONNECTING);
                                MsgBox.Show(msg.ToString()
                                    , MsgBox.enButtons.YesNo
                                    , MsgBox.enDefaultBt.BtNo
                                    , new MsgBox.MsgBoxDone(Result));
                            }
                            SetShowConnectingDialog(false);
                            break;

                        case WlanError.AuthModeFailed:
                            if (isObtainingIPMessageShowing || ((network != autoConnectNetwork) && (isActive || manualConnect)))
                            {
                                Braille.Busy.stop();
                                msg.Append(String.Format(appStrings.AUTHENTICATION_MODE_FAILED_FOR_NETWORK, netName));
                                msg.Append(appStrings.RETRY_CONNECTING);
                                MsgBox.Show(msg.ToString()
                                    , MsgBox.enButtons.YesNo
                                    , MsgBox.enDefaultBt.BtNo
                                    , new MsgBox.MsgBoxDone(Result));
                            }
                            SetShowConnectingDialog(false);
                            break;

                        case WlanError.BadEncryptionKey:
                            if (isObtainingIPMessageShowing || ((network != autoConnectNetwork) && (isActive || manualConnect)))
                            {
                                Braille.Busy.stop();
                                msg.Append(String.Format(appStrings.BAD_ENCRYPTION_KEY_FOR_NETWORK, netName));
                                msg.Append(appStrings.RETRY_CONNECTING);
                                MsgBox.Show(msg.ToString()
                                    , MsgBox.enButtons.YesNo
                                    , MsgBox.enDefaultBt.BtNo
                                    , new MsgBox.MsgBoxDone(Result));
                            }
                            SetShowConnectingDialog(false);
                            break;

                        case WlanError.CouldNotSetSSID:
                            if (isObtainingIPMessageShowing || ((network != autoConnectNetwork) && (isActive || manualConnect)))
                            {
                                Braille.Busy.stop();
                                msg.Append(String.Format(appStrings.COULD_NOT_SET_SSID_FOR_NETWORK, netName));
                                msg.Append(appStrings.RETRY_CONNECTING);
                                MsgBox.Show(msg.ToString()
                                    , MsgBox.enButtons.YesNo
                                    , MsgBox.enDefaultBt.BtNo
                                    , new MsgBox.MsgBoxDone(Result));
                            }
                            SetShowConnectingDialog(false);
                            break;

                        case WlanError.EncryptionFailed:
                            if (isObtainingIPMessageShowing || ((network != autoConnectNetwork) && (isActive || manualConnect)))
                            {
                                Braille.Busy.stop();
                                msg.Append(String.Format(appStrings.ENCRYPTION_FAILED_FOR_NETWORK, netName));
                                msg.Append(appStrings.RETRY_CONNECTING);
                                MsgBox.Show(msg.ToString()
                                    , MsgBox.enButtons.YesNo
                                    , MsgBox.enDefaultBt.BtNo
                                    , new MsgBox.MsgBoxDone(Result));
                            }
                            SetShowConnectingDialog(false);
                            break;

                        case WlanError.InfrastructureModeFailed:
                            if (isObtainingIPMessageShowing || ((network != autoConnectNetwork) && (isActive || manualConnect)))
                            {
                                Braille.Busy.stop();
                                msg.Append(String.Format(appStrings.INFRASTRUCTURE_MODE_FAILED_FOR_NETWORK, netName));
                                msg.Append(appStrings.RETRY_CONNECTING);
                                MsgBox.Show(msg.ToString()
                                    , MsgBox.enButtons.YesNo
                                    , MsgBox.enDefaultBt.BtNo
                                    , new MsgBox.MsgBoxDone(Result));
                            }
                            SetShowConnectingDialog(false);
                            break;

                        case WlanError.NoError:
                            // A clean disconnect is announced for the obtaining-IP box, for a
                            // disconnect while the form is active and no manual connect is
                            // running, and for a Forget. usedConnectedMAC makes the next refresh
                            // select the disconnected network.
                            if (isObtainingIPMessageShowing || (isActive && !manualConnect) || manualDisconnect)
                            {
                                showConnectMessage = true;
                                if (network == null)
                                { netName = appStrings.UNKNOWN; }
                                else
                                { netName = network.SSID; }

                                msg.Append(String.Format(appStrings.NET_DISCONNECTED, netName));
                                lstAPs.Focus();
                                if (network != null)
                                {
                                    usedConnectedMAC = network.Mac;
                                }
                                tmrReScan.Enabled = false;
                                MsgBox.ShowVolatile(msg.ToString(), msg.ToString(), 5000, new MsgBox.MsgBoxDone(CloseMessage));
                            }
                            // The connecting box is left open when the network that dropped was
                            // the one last connected, unless the user forgot it.
                            if (network != lastConnectedNet || manualDisconnect)
                            {
                                SetShowConnectingDialog(false);
                            }
                            break;
                    }

                    // Recorded so that AutomaticConnect skips this network once.
                    disconnectedNetwork = network;
                    if (network == autoConnectNetwork)
                    {
                        SetAutoconnectNetwork(null);

                        // An automatic attempt that failed moves on to the next candidate. User
                        // actions stop the chain.
                        if (!manualConnect && !manualDisconnect)
                        {
                            RestartScanTimer();
                            AutomaticConnect();
                            RestartScanTimer();
                        }
                    }

                    if (manualConnect && network != lastConnectedNet)
                    {
                        SetManualConnectValue(false);
                    }

                    // Every disconnect ends IP acquisition, so the obtaining-IP box's done check
                    // returns true.
                    obtainingIP = false;
                    manualDisconnect = false;                    
                    break;
            }
        }

        #endregion

        #region WiFiITM

        /// <summary>
        /// starts the timer provided
        /// </summary>
        /// <param name="tmr"></param>
        void StartTimer(TIMERS_ENUM tmr)
        {
            // Starting any timer stops all four first, so after this call only the requested timer
            // runs.
            tmrScan.Enabled = false;
            tmrReScan.Enabled = false;
            tmr_AuthError.Enabled = false;
            tmr_AutoConnect.Enabled = false;

            switch (tmr)
            {
                case TIMERS_ENUM.TIMER_SCAN:
                    tmrScan.Enabled = true;
                    break;

                case TIMERS_ENUM.TIMER_RESCAN:
                    tmrReScan.Enabled = true;
                    break;

                case TIMERS_ENUM.TIMER_AUTHERROR:
                    tmr_AuthError.Enabled = true;
                    break;

                case TIMERS_ENUM.TIMER_AUTHCONNECT:
                    tmr_AutoConnect.Enabled = true;
                    break;
            }
        }

        /// <summary>
        /// When the timer's inteval has been reached the timer
        /// will raise the tick event which will scan for networks
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void tmrScan_Tick(object sender, EventArgs e)
        {            
            log.WriteLine("SCAN TIMER AT INTERVAL: " + tmrScan.Interval.ToString());

            if (!stopScanning)
            {
                ScanForNetworks();
            }
        }

        /// <summary>
        /// When the timer's inteval has been reached the timer
        /// will raise the tick event which will repeat the scan
        /// until the maximum number of attempts is reached
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void tmrReScan_Tick(object sender, EventArgs e)
        {
            if(stopScanning)
            {
                return;
            }

            log.WriteLine("REPEATED SCAN Nb: " + rescanIndex.ToString());
            Utilities.DbgWriteLine("RESCAN_TICK nb:" + rescanIndex.ToString());
            // The counter stops at MAX_RESCAN_ATTEMPTS (10), so a repeated scan runs at most 10
            // extra scans about 2 s apart. A non-empty result ends it earlier by setting the
            // counter to the maximum.
            if (rescanIndex >= MAX_RESCAN_ATTEMPTS)
            {
                tmrReScan.Enabled = false;
                return;
            }

            rescanIndex++;
            ManualScan();
            tmrReScan.Enabled = true;
        }
        
        /// <summary>
        /// This timer gets called when the wireless is unable to connect
        /// so we can try to connect to the next AP in the stack
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void tmr_AutoConnect_Tick(object sender, EventArgs e)
        {
            // One-shot: the timer turns itself off before trying the next candidate.
            tmr_AutoConnect.Enabled = false;
            AutomaticConnect();
        }

        /// <summary>
        /// function to act on on result dialog
        /// modal and non-modal
        /// </summary>
        /// <param name="DlgResult"></param>
        void Result(DialogResult DlgResult)
        {
            debugsci.write("WLAN::Result\r\n");

            // Nothing is reopened while the device is suspending. The suspend handler has already
            // cleared all pending states.
            if (suspending)
            {
                return;
            }

            // Yes reopens the connect dialog with the values last entered. Cancel returns to the
            // waiting scan. Any other result does nothing here.
            if (DlgResult == DialogResult.Yes)
            {
                StopScanTimer();
                dlgConnect.ShowLastData();
            }
            else if (DlgResult == DialogResult.Cancel)
            {
                SetShowWaitingDialog(true);
                SetManualConnectValue(false);
                ShowStatusBox(appStrings.WAITING_FOR_NETWORKS, delegate(object Object)
                {
                    RepeatedScan();                    
                },
                delegate()
                {
                    return !showWaitingDlg;
                });
                SetFocusOnListOrScanButton();
            }
        }

        /// <summary>
        /// Call back function to close the volatile message
        /// and activate the scanning dialog box
        /// </summary>
        /// <param name="DlgResult"></param>
        void CloseMessage(DialogResult DlgResult)
        {
            debugsci.write("WLAN::CloseMessage\r\n");

            ClearAPsList();
            // The list is emptied and waiting is flagged before the box opens. The box stays up
            // until a network list event clears showWaitingDlg.
            SetShowWaitingDialog(true);
            SetPresentListOfAPs(true);

            // The flags are still set during suspend, so the state is ready when the device
            // resumes, but no box is opened.
            if (suspending)
            {
                return;
            }

            ShowStatusBox(appStrings.WAITING_FOR_NETWORKS, delegate(object Object)
            {                
                stopScanning = false;
                RepeatedScan();
            },
            delegate()
            {
                return !showWaitingDlg;
            });
            StartScanTimer();
        }

        #endregion
        
        #region Busy / Waiting beeps
        void BusyBeepDelayedStart2s(Action clb)
        {
            // One-shot timer: a period of -1 means it fires once, 2000 ms after creation. The
            // callback runs on a thread-pool thread, so Invoke moves the work back to the UI
            // thread before any control or WinForms timer is touched.
            System.Threading.Timer T = new System.Threading.Timer(delegate(object state)
                {
                    this.Invoke(new Action(() => clb()));
                }
                , null    
                , 2000      //ms
                , -1);
        }
        #endregion

        #region Status Box & Busy State

        void StartBusyState(String msg)
        {
            Braille.Busy.start(msg);
        }

        void StopBusyState()
        {
            if (Braille.Busy.running)
            {
                Braille.Busy.stop();
            }
        }

        void ShowStatusBox(string text, StatusBox.fnDoWork doWork, StatusBox.fnStatusBox_WorkDone isWorkDone)
        {
            StatusBox.Show(
                text
                , text
                , doWork
                , null
                , isWorkDone
                , delegate(DialogResult DlgResult)
                {
                    StopBusyState(); 
                }
                , 5000
                , 0
                , 500
            );
        }
        #endregion

        #region Focus

        void SetFocusOnListOrScanButton()
        {
            if (lstAPs.Items.Count > 0)
            {
                setFocus(lstAPs);
            }
            else
            {
                setFocus(btnScan);
            }
        }

        void setFocus(Control ctrl)
        {
            // Focus is moved only while the form is active, so background events never take focus
            // away from another app.
            if (isActive)
            {
                ctrl.Focus();
            }
        }

        #endregion

        private void btnOK_Click(object sender, EventArgs e)
        {
            Hide();
        }

        void ShowObtainingIPStatusBox(Network net)
        {
            String netName = String.Empty;
            StringBuilder msg = new StringBuilder();

            isObtainingIPMessageShowing = true;
            StopBusyState();
            showMsgEvenNotActive = true;
            showConnectMessage = true;
            SetShowConnectingDialog(false);

            ShowStatusBox(String.Format(appStrings.OBTAINING_IP_FOR_NETWORK, net.SSID), delegate(object obj)
            {
                StartBusyState(String.Format(appStrings.OBTAINING_IP_FOR_NETWORK, net.SSID));
                SetShowConnectingDialog(false);
                SetShowWaitingDialog(false);
            },
            delegate()
            {
                // This done check is polled while the box is open. The box closes once obtainingIP
                // is false, whether the connection succeeded or failed.
                if (!obtainingIP)
                {
                    isObtainingIPMessageShowing = false;
                }

                if (successfullConnection && !obtainingIP)
                {
                    if (!tmrScan.Enabled)
                    { StartScanTimer(); }
                    
                    if (net == null)
                    { netName = appStrings.UNKNOWN; }
                    else
                    { netName = net.SSID; }
                    log.WriteLine("CONNECT SUCCEEDED TO: " + netName);

                    if (showMsgEvenNotActive || isActive)
                    {
                        showMsgEvenNotActive = false;
                        
                        if (lstAPs.Items.Count > 0)
                        { lstAPs.Focus(); }
                        else
                        { btnScan.Focus(); }
                        
                        try
                        {
                            log.WriteLine("Connected - lastMACAddr: " + lastMACAddr + "network.Mac: "+ net.Mac);
                        }
                        catch (Exception) { }
                        
                        // showConnectMessage is cleared below after the first success, so
                        // reconnects that nobody asked for are not announced again until something
                        // sets it back to true.
                        if (showConnectMessage)
                        {
                            tmrReScan.Enabled = false;

                            msg.Append(String.Format(appStrings.NET_CONNECTED, netName));
                            // The success message stays for 10 s. When it closes, CloseMessage
                            // clears the list and starts a fresh waiting scan.
                            MsgBox.ShowVolatile(msg.ToString(), msg.ToString(), 10000, new MsgBox.MsgBoxDone(CloseMessage));
                        }
                    }
                    // Remembered so that the next list rebuild selects the connected network.
                    usedConnectedMAC = WLAN.Connected == null ? NO_MAC_ADDR : WLAN.Connected.Mac;

                    showConnectMessage = false;
                    stopScanning = false;
                }
                                
                return !obtainingIP;
            });
        }

        #region Timers

        /// <summary>
        /// Enables the scan timer and stops all the other timers
        /// </summary>
        void StartScanTimer()
        {
            StartTimer(TIMERS_ENUM.TIMER_SCAN);
        }

        void StopScanTimer()
        {
            tmrScan.Enabled = false;
        }

        void RestartScanTimer()
        {
            StopScanTimer();
            StartScanTimer();
        }

        #endregion

        #region Status values

        void SetManualConnectValue(bool value)
        {
            manualConnect = value;
        }

        void SetAutoconnectNetwork(Network net)
        {
            autoConnectNetwork = net;
        }

        void SetShowWaitingDialog(bool value)
        {
            showWaitingDlg = value;
        }

        void SetShowConnectingDialog(bool value)
        {
            showConnectingDlg = value;
        }

        void tmr_AuthError_Tick(object sender, EventArgs e)
        {
            // Fires once, 5 s after being started. The network that was authenticating is
            // forgotten before the failure is reported, and the report follows the same visibility
            // rule as the disconnect errors.
            tmr_AuthError.Enabled = false;
            if(authNetwork != null)
            {
                WLAN.Forget(authNetwork);
            }
            if (isObtainingIPMessageShowing || ((authNetwork != autoConnectNetwork) && (isActive || manualConnect)))
            {
                StringBuilder msg = new StringBuilder();
                String netName = String.Empty;

                if (authNetwork == null)
                {
                    netName = appStrings.UNKNOWN;
                }
                else
                {
                    netName = authNetwork.SSID;
                }
                SetShowConnectingDialog(false);
                StopBusyState();
                msg.Append(String.Format(appStrings.AUTHENTICATION_FAILED_FOR_NETWORK, netName));
                msg.Append(appStrings.RETRY_CONNECTING);
                MsgBox.Show(msg.ToString()
                    , MsgBox.enButtons.YesNo
                    , MsgBox.enDefaultBt.BtNo
                    , new MsgBox.MsgBoxDone(Result));
            }
            
        }

        #endregion

        #region networks list
        void SetPresentListOfAPs(bool value)
        {
            presentListOfAPs = value;
        }

        void ClearAPsList()
        {            
            lstAPs.Items.Clear();
        }
        #endregion

    }
}
