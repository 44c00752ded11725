/*
 * Drives a braille display mode from a Windows Forms form. It picks a connection channel (USB or
 * one of four Bluetooth channels), starts and stops the mode through the static BrailleDisplayMode
 * API, and reports status in a read-only text box. Control comes in from global device keys, the
 * Start button, the app menu item, SwitchForm choices and static BrailleDisplayMode and Bluetooth
 * events, and each start path ends in BrailleDisplayMode.Start. Shared flags coordinate the
 * handlers: hideApplication decides whether the next Stopped event hides the form, oldChannel
 * remembers the channel to resume on, isBtTurningOn ends the Bluetooth wait, and isCustomShortcut
 * suppresses one channel message.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Pronto;
using Pronto.StandardDialogs;
using static Pronto.Keyboard;
using ProntoLib;
using Pronto.Controls;
using QuaneRexBluetooth;
using BrailleDisplayMode = ProntoLib.BrailleDisplayMode;
using Audio = Pronto.Audio;

namespace QuaneRexBrailleDisplay
{
    public class BrlApp : System.Windows.Forms.Form
    {
        // main form
        internal const string locFile = "BrailleDisplayPronto.xml";
        /// <summary>
        /// Filled by fr.LocalizeStrings in the constructor from the "AppStrings" section of
        /// locFile; the user-facing texts below are read from it.
        /// </summary>
        internal static Strings appStrings = new Strings();

        private IContainer components;
        private Pronto.Controls.Button btStart;
        private Pronto.Controls.TextBox tbInfo;
        private System.Windows.Forms.Label lbInfo;

        /// <summary>
        /// Enabled by BrlDispMode_Started and disabled by BrlDispMode_Stopped, so its 5 s ticks
        /// only run while the mode is on.
        /// </summary>
        private System.Windows.Forms.Timer tmSuspend;
        /// <summary>
        /// One-shot 3 s delay armed when a device connects while the mode is not running; its tick
        /// disables it before trying to connect.
        /// </summary>
        private System.Windows.Forms.Timer tmrConnect;
        FormReader fr = null;
        AppManager mng = null;

        /// <summary>
        /// Set by Activated and cleared by Deactivate; gates the focus shuffle in ShowMessage,
        /// ConnectionChanged handling and the cancel message.
        /// </summary>
        bool active;
        /// <summary>
        /// Set on TURNING_ON and cleared on STACK_UP by Bluetooth_OnStateChanged; the status-box
        /// wait treats its being false as done.
        /// </summary>
        bool isBtTurningOn;
        /// <summary>
        /// Defaults to true. Handlers that stop the mode only to show other UI set it false before
        /// Stop, so BrlDispMode_Stopped keeps the form visible, and Stopped resets it to true.
        /// </summary>
        bool hideApplication;
        /// <summary>
        /// Set by every custom shortcut so the next CurrentChannelChanged skips its message, then
        /// cleared there.
        /// </summary>
        bool isCustomShortcut;
        /// <summary>
        /// Maps device key strings from mng_On_GlobalKeys to channels; the entry mapped to None
        /// opens the device list instead of starting.
        /// </summary>
        Dictionary<String, BrailleDisplayMode.Channels> commandDict;
        /// <summary>
        /// Last channel reported by Started or CurrentChannelChanged; ContinueON and OnInfoSeen
        /// resume on it, and None means nothing recorded yet.
        /// </summary>
        BrailleDisplayMode.Channels oldChannel;

        private SwitchForm switchForm;
        MapDlg mapDlg;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.btStart = new Pronto.Controls.Button();
            this.tbInfo = new Pronto.Controls.TextBox();
            this.lbInfo = new System.Windows.Forms.Label();
            this.tmSuspend = new System.Windows.Forms.Timer();
            this.tmrConnect = new System.Windows.Forms.Timer();
            this.SuspendLayout();
            // 
            // btStart
            // 
            this.btStart.Location = new System.Drawing.Point(3, 252);
            this.btStart.Name = "btStart";
            this.btStart.Size = new System.Drawing.Size(72, 20);
            this.btStart.TabIndex = 2;
            this.btStart.Text = "Start";
            this.btStart.Click += new System.EventHandler(this.btStart_Click);
            // 
            // tbInfo
            // 
            this.tbInfo.Location = new System.Drawing.Point(3, 42);
            this.tbInfo.Name = "tbInfo";
            this.tbInfo.ReadOnly = true;
            this.tbInfo.Size = new System.Drawing.Size(312, 23);
            this.tbInfo.TabIndex = 3;
            // 
            // lbInfo
            // 
            this.lbInfo.Location = new System.Drawing.Point(3, 19);
            this.lbInfo.Name = "lbInfo";
            this.lbInfo.Size = new System.Drawing.Size(100, 20);
            this.lbInfo.Text = "Info:";
            // 
            // tmSuspend
            // 
            this.tmSuspend.Interval = 5000;
            this.tmSuspend.Tick += new System.EventHandler(this.tmSuspend_Tick);
            // 
            // tmrConnect
            // 
            this.tmrConnect.Interval = 3000;
            this.tmrConnect.Tick += new System.EventHandler(this.tmrConnect_Tick);
            // 
            // BrlApp
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(318, 275);
            this.ControlBox = false;
            this.Controls.Add(this.lbInfo);
            this.Controls.Add(this.tbInfo);
            this.Controls.Add(this.btStart);
            this.Name = "BrlApp";
            this.Text = "BrlApp";
            this.Deactivate += new System.EventHandler(this.BrlApp_Deactivate);
            this.Load += new System.EventHandler(this.BrlApp_Load);
            this.Activated += new System.EventHandler(this.BrlApp_Activated);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Controls are created first because FormReader localizes and reads them. Handlers are
        /// then hooked to the app manager, FormReader, SwitchForm and the static mode and Bluetooth
        /// events, and the shortcut table and flags are set up.
        /// </summary>
        public BrlApp()
        {
            InitializeComponent();
            mng = new AppManager(this);
            mng.AddMenuItem(appStrings.appTitle, AppManager.MenuSection.main, 0);
            mng.On_MenuItemClick += new AppManager.On_MenuItemClickEventHandler(appManagerClick);
            mng.On_GlobalKeys += new AppManager.On_GlobalKeysEventHandler(mng_On_GlobalKeys);
            AppManager.On_SwitchOn += new AppManager.On_SwitchOnEventHandler(AppManager_On_SwitchOn);

            // Must follow InitializeComponent, since the controls and btStart have to exist before
            // they are localized or made default.
            fr = new FormReader(this, true);
            fr.LocalizeControls(locFile, "MainForm");
            fr.LocalizeStrings(appStrings, locFile, "AppStrings");
            fr.SetDefaultButton(btStart);
            fr.ON_SpeechOut += new FormReader.ON_SpeechOutEventHandler(fr_ON_SpeechOut);
            fr.ON_BrailleOut += new FormReader.ON_BrailleOutEventHandler(fr_ON_BrailleOut);

            switchForm = new SwitchForm();
            switchForm.OKPressed += new SwitchForm.OKPressedEventHandler(switchForm_OKPressed);
            switchForm.SwitchToPressed += new SwitchForm.SwitchToPressEventHandler(switchForm_SwitchToPressed);
            switchForm.ContinueON += new SwitchForm.ContinueONPressEventHandler(switchForm_ContinueON);
            switchForm.CancelPressed += new SwitchForm.CancelSelectionEventHandler(switchForm_CancelPressed);
            switchForm.RemapChannel += new SwitchForm.RemapChannelHandler(switchForm_RemapChannel);

            oldChannel = BrailleDisplayMode.Channels.None;

            // These are static events, so the handlers fire for mode changes no matter which code
            // started the mode.
            BrailleDisplayMode.Started += new BrailleDisplayMode.StartedEventHandler(BrlDispMode_Started);
            BrailleDisplayMode.Stopped += new BrailleDisplayMode.StoppedEventHandler(BrlDispMode_Stopped);
            BrailleDisplayMode.ConnectionChanged += new BrailleDisplayMode.ConnectionChangedEventHandler(BrlDispMode_ConnectionChanged);
            BrailleDisplayMode.CurrentChannelChanged += new BrailleDisplayMode.CurrentChannelChangedEventHandler(BrlDispMode_CurrentChannelChanged);
            BrailleDisplayMode.ListDevices += new BrailleDisplayMode.ListDevicesEventHandler(BrlDispMode_ListDevices);
            BrailleDisplayMode.CustomShortcut += new BrailleDisplayMode.CustomShortcutEventHandler(BrailleDisplayMode_CustomShortcut);

            Bluetooth.OnStateChanged += new Bluetooth.OnStateChangedEventHandler(Bluetooth_OnStateChanged);

            // Add throws on a duplicate key, so each key string may appear once.
            commandDict = new Dictionary<string, BrailleDisplayMode.Channels>();
            commandDict.Add("B1S2", BrailleDisplayMode.Channels.USB);
            commandDict.Add("B4S2", BrailleDisplayMode.Channels.Bluetooth1);
            commandDict.Add("B5S2", BrailleDisplayMode.Channels.Bluetooth2);
            commandDict.Add("B6S2", BrailleDisplayMode.Channels.Bluetooth3);
            commandDict.Add("B8S2", BrailleDisplayMode.Channels.Bluetooth4);
            commandDict.Add("B3S2", BrailleDisplayMode.Channels.None);
            isBtTurningOn = false;
            active = false;
            hideApplication = true;
            isCustomShortcut = false;
            mapDlg = new MapDlg();
        }

        private void switchForm_RemapChannel(BrailleDisplayMode.Channels channel)
        {
            mapDlg.Show(channel);
                     
        }

        /// <summary>
        /// Resumes on the channel recorded before the mode was stopped for SwitchForm.
        /// </summary>
        private void switchForm_ContinueON()
        {
            bool success = BrailleDisplayMode.Start(oldChannel);
            if (!success)
                tbInfo.Text = appStrings.brailleDisplayModeExited;
        }

        private void switchForm_SwitchToPressed(BrailleDisplayMode.Channels channel)
        {
            bool success = BrailleDisplayMode.Start(channel);
            if (!success)
                tbInfo.Text = appStrings.brailleDisplayModeExited;
        }

        /// <summary>
        /// None starts nothing. Otherwise the form is shown and raised before starting, so the
        /// Started message lands in a visible form.
        /// </summary>
        private void switchForm_OKPressed(BrailleDisplayMode.Channels channel)
        {   if (channel == BrailleDisplayMode.Channels.None)
                return;
            if (!this.Visible)
                this.Show();
            this.BringToFront();
            bool success = BrailleDisplayMode.Start(channel);
            if (!success)
                tbInfo.Text = appStrings.brailleDisplayModeExited;
        }

        /// <summary>
        /// The exit text is only written while the form is active.
        /// </summary>
        private void switchForm_CancelPressed()
        {
            if (!active)
                return;
            tbInfo.Text = appStrings.brailleDisplayModeExited;
            tbInfo.Focus();
        }

        /// <summary>
        /// Only TURNING_ON and STACK_UP change the flag; any other state leaves it as it was, so a
        /// running wait keeps waiting.
        /// </summary>
        private void Bluetooth_OnStateChanged()
        {

            switch (Bluetooth.State)
            {
                case Bluetooth.BT_STATE.TURNING_ON:
                    {
                        isBtTurningOn = true;
                        break;
                    }
                case Bluetooth.BT_STATE.STACK_UP:
                    {
                        isBtTurningOn = false;
                        break;
                    }
            }
        }

        /// <summary>
        /// Example: key string "B4S2" maps to Bluetooth1, is consumed, shows the form and calls
        /// StartBrailleDisplayMode(Bluetooth1). "B3S2" maps to None and opens the device list.
        /// Strings not in the table are left unconsumed.
        /// </summary>
        private void mng_On_GlobalKeys(clsDeviceKeys ie, ref bool consumed)
        {
            BrailleDisplayMode.Channels channel;
            if (commandDict.TryGetValue(ie.DeviceKeyString(), out channel))
            {
                consumed = true;
                if (channel != BrailleDisplayMode.Channels.None)
                {
                    if (!this.Visible)
                        this.Show();
                    this.BringToFront();
                    StartBrailleDisplayMode(channel);
                }
                else
                    switchForm.ShowAllDevices();
            }
        }

        /// <summary>
        /// On device switch-on the mode status is refreshed so connection events reflect the
        /// current state.
        /// </summary>
        void AppManager_On_SwitchOn()
        {
            BrailleDisplayMode.UpdateStatus();
        }

        private void appManagerClick(System.Windows.Forms.MenuItem mi)
        {
            if (!this.Visible)
                this.Show();
            this.BringToFront();
        }

        /// <summary>
        /// While the mode runs the spoken label is blanked, so only the content is spoken.
        /// </summary>
        private void fr_ON_SpeechOut(FormReader.clsControl C, ref string content, ref string label, ref ParserControl ContentSpeechControl)
        {
            if (BrailleDisplayMode.Running)
                label = "";
        }
        private void fr_ON_BrailleOut(FormReader.clsControl C, ref string content, ref string label)
        {

        }

        private void BrlApp_Load(object sender, System.EventArgs e)
        {
        }

        private void BrlApp_Activated(object sender, System.EventArgs e)
        {
            active = true;
        }

        private void BrlApp_Deactivate(object sender, System.EventArgs e)
        {
            active = false;
        }

        /// <summary>
        /// Three outcomes: with no connected channel a 2 s volatile notice is shown. With the
        /// Bluetooth stack up, it connects or lists devices. Otherwise it asks whether to start
        /// Bluetooth, where Yes opens the Bluetooth app form and No starts the mode with no channel
        /// argument.
        /// </summary>
        private void btStart_Click(object sender, EventArgs e)
        {   if (!BrailleDisplayMode.Connected)
            {
                MsgBox.ShowVolatile(appStrings.noChannelsConnected, appStrings.noChannelsConnected,2000,null);
                return;
            }
            if (Bluetooth.State == Bluetooth.BT_STATE.STACK_UP)
            {
                ConnectOrShowDevicesList();
                return;
            }
            MsgBox.Show(appStrings.bluetoothNotStarted, MsgBox.enButtons.YesNo, MsgBox.enDefaultBt.BtNo,
                delegate(DialogResult dialogRes)
                {
                    switch (dialogRes)
                    {
                        case DialogResult.Yes:
                            // When no form is returned the case just breaks and nothing else
                            // happens.
                            BluetoothForm form = QuaneRexBluetooth.Loader.getBtAppForm();
                            if (form != null)
                            {
                                form.ShowMe();
                                return;
                            }
                            break;
                        case DialogResult.No:
                            BrailleDisplayMode.Start();
                            break;
                    }
                }
            );
        }
        /// <summary>
        /// Moving focus to the button and back to the text box makes the new text get read out;
        /// this is only done while the form is active.
        /// </summary>
        private void ShowMessage(string msg)
        {
            this.tbInfo.Text = msg;
            if (active)
            {
                this.btStart.Focus();
                System.Threading.Thread.Sleep(10); // let screenreader "accept" focus change
                this.tbInfo.Focus();
            }
        }

#region -----BrailleDisplayMode Events Trapping-----

        /// <summary>
        /// Only the BrailleKeys.None combination acts. It stops the mode without hiding the form
        /// and shows the info message, whose dismissal restarts the mode.
        /// </summary>
        private void BrailleDisplayMode_CustomShortcut(BrailleDisplayMode.BrailleKeys brlKeys)
        {   switch (brlKeys)
            {
                case BrailleDisplayMode.BrailleKeys.None:
                    {   hideApplication = false;
                        BrailleDisplayMode.Stop();
                        ShowInfoMessage();
                        break;
                    }
            }
            // Set for any key so the channel message that follows does not replace what the
            // shortcut shows.
            isCustomShortcut = true;
        }
        private void BrlDispMode_ListDevices(BrailleDisplayMode.Channels channel)
        {
            // need to stop listings before show Switch From!
            hideApplication = false; // don't hide form on Stop()
            BrailleDisplayMode.Stop();
            switchForm.ShowAllDevices();
        }

        /// <summary>
        /// Example: a switch to Bluetooth2 with the stack down turns Bluetooth on and opens a
        /// status box. Its work stops the mode without hiding the form and starts the busy beep,
        /// the wait ends when isBtTurningOn is false, and ShowStatusBox then restarts on
        /// Bluetooth2.
        /// </summary>
        private void BrlDispMode_CurrentChannelChanged(BrailleDisplayMode.Channels channel, string deviceName)
        {   oldChannel = channel;
            // An empty device name is shown as the unknown-device text.
            string devName = deviceName == string.Empty ? appStrings.unknownDevice : deviceName;
            if ( (Bluetooth.State != Bluetooth.BT_STATE.STACK_UP) && (channel != BrailleDisplayMode.Channels.USB)
                && (channel != BrailleDisplayMode.Channels.None))
            {
                // start Bluetooth
                Bluetooth.On();
                string strMsg = appStrings.pleaseWaitWhileBtTurnOn;
                StatusBox.fnDoWork doWork = delegate(object obj)
                {
                    hideApplication = false;
                    BrailleDisplayMode.Stop();
                    Bluetooth.On();
                    Audio.BusyBeep_Start(System.Threading.ThreadPriority.Normal, "Progress.wav", false);
                };
                StatusBox.fnStatusBox_WorkDone isWorkDone = delegate()
                {
                    return (!isBtTurningOn);
                };
                ShowStatusBox(strMsg, doWork, isWorkDone, channel);
            }
            if (!isCustomShortcut)
            {
                // Example: ConnectedChannels = USB|Bluetooth1 and channel Bluetooth1 gives
                // Bluetooth1 after the mask, so the device-on-channel text is shown; for an
                // unconnected channel only the channel name is shown.
                if ((BrailleDisplayMode.ConnectedChannels & channel) == channel)
                    ShowMessage(string.Format(appStrings.devOnChannel, devName, appStrings.GetChannel(channel)));
                else
                    ShowMessage(appStrings.GetChannel(channel));
            }
            // Cleared so that only one channel change is suppressed after a shortcut.
            isCustomShortcut = false;
        }

        /// <summary>
        /// Ignored unless the form is active. While the mode runs, it is stopped without hiding the
        /// form and SwitchForm gets the new channel, the previous one, the name and the connection
        /// state. Otherwise a connect arms the delayed connect and a disconnect cancels it.
        /// </summary>
        private void BrlDispMode_ConnectionChanged(BrailleDisplayMode.Channels channel, bool connected, string deviceName)
        {
            if (!active)
                return;
            if (BrailleDisplayMode.Running)
            {
                hideApplication = false;
                BrailleDisplayMode.Stop();
                tbInfo.Text = appStrings.brailleDisplayModeExited;
                switchForm.ShowMe(channel, oldChannel, deviceName, connected);
            }
            else
            {
                if (connected)
                    tmrConnect.Enabled = true;
                else
                {
                    if (!connected)
                        tmrConnect.Enabled = false;
                }
            }
        }

        /// <summary>
        /// The mode is always suspended from auto power-off resets here. The form is hidden with a
        /// 1 s notice unless a handler cleared hideApplication before stopping.
        /// </summary>
        private void BrlDispMode_Stopped()
        {
            tmSuspend.Enabled = false;
            if (hideApplication)
            {
                MsgBox.ShowVolatile(appStrings.brailleDisplayModeExited, appStrings.brailleDisplayModeExited,1000,null);
                this.Hide();
            }
            hideApplication = true;
        }

        /// <summary>
        /// Records the channel for later resumes and falls back to the channel name when the device
        /// name is empty.
        /// </summary>
        private void BrlDispMode_Started(BrailleDisplayMode.Channels channel, string deviceName)
        {
            tmSuspend.Enabled = true;
            oldChannel = channel;
            string devName = deviceName == string.Empty ? appStrings.GetChannel(channel) : deviceName;
            string msg = string.Format(appStrings.brailleDisplayModeStartedFmt, devName);
            ShowMessage(msg);
        }

#endregion -----BrailleDisplayMode Events Trapping-----

        /// <summary>
        /// More than one connected device opens the list, exactly one is started directly, and none
        /// leaves the exit text.
        /// </summary>
        private void ConnectOrShowDevicesList()
        {
            ProntoLib.BrailleDisplayMode.Channels channelToConnect;
            if ( AreMultipleDevicesConnected(out channelToConnect) )
                switchForm.ShowAllDevices();
            else
            {
                if (channelToConnect == BrailleDisplayMode.Channels.None)
                    tbInfo.Text = appStrings.brailleDisplayModeExited;
                else // start BrailleDeviceMode with the only connected device
                {
                    bool success = BrailleDisplayMode.Start(channelToConnect);
                    if (!success)
                        tbInfo.Text = appStrings.brailleDisplayModeExited;
                }
            }
        }

        /// <summary>
        /// Checks the five channel bits in order USB, Bluetooth1 to Bluetooth4; channelToConnect
        /// ends as the last set bit found, so it matters only when the count is one. Example: USB
        /// alone gives count 1, false and USB. USB|Bluetooth3 gives count 2 and true.
        /// </summary>
        private bool AreMultipleDevicesConnected(out ProntoLib.BrailleDisplayMode.Channels channelToConnect)
        {
            int numberOfconnected = 0;
            channelToConnect = channelToConnect = BrailleDisplayMode.Channels.None;
            if ((BrailleDisplayMode.ConnectedChannels & BrailleDisplayMode.Channels.USB) == BrailleDisplayMode.Channels.USB)
            {
                ++numberOfconnected;
                channelToConnect = BrailleDisplayMode.Channels.USB;
            }
            if ((BrailleDisplayMode.ConnectedChannels & BrailleDisplayMode.Channels.Bluetooth1) == BrailleDisplayMode.Channels.Bluetooth1)
            {
                ++numberOfconnected;
                channelToConnect = BrailleDisplayMode.Channels.Bluetooth1;
            }
            if ((BrailleDisplayMode.ConnectedChannels & BrailleDisplayMode.Channels.Bluetooth2) == BrailleDisplayMode.Channels.Bluetooth2)
            {
                ++numberOfconnected;
                channelToConnect = BrailleDisplayMode.Channels.Bluetooth2;
            }
            if ((BrailleDisplayMode.ConnectedChannels & BrailleDisplayMode.Channels.Bluetooth3) == BrailleDisplayMode.Channels.Bluetooth3)
            {
                ++numberOfconnected;
                channelToConnect = BrailleDisplayMode.Channels.Bluetooth3;
            }
            if ((BrailleDisplayMode.ConnectedChannels & BrailleDisplayMode.Channels.Bluetooth4) == BrailleDisplayMode.Channels.Bluetooth4)
            {
                ++numberOfconnected;
                channelToConnect = BrailleDisplayMode.Channels.Bluetooth4;
            }
            if (numberOfconnected <= 1)//not more than 1 device !!!
                return false;
            return true;
        }

        /// <summary>
        /// USB needs no Bluetooth, and with the stack up any channel starts directly. Otherwise
        /// Bluetooth is turned on and the start waits in a status box; unlike the
        /// CurrentChannelChanged path, this work does not stop the mode.
        /// </summary>
        private void StartBrailleDisplayMode(BrailleDisplayMode.Channels channel)
        {
            if ((Bluetooth.State == Bluetooth.BT_STATE.STACK_UP) || (channel == BrailleDisplayMode.Channels.USB))
            {
                bool success = BrailleDisplayMode.Start(channel);
                if (!success)
                    tbInfo.Text = appStrings.brailleDisplayModeExited;
                return;
            }
            // start bluetooth...
            Bluetooth.On();
            ShowStatusBox(appStrings.pleaseWaitWhileBtTurnOn,
                delegate(object obj)
                {
                    Bluetooth.On();
                    Audio.BusyBeep_Start(System.Threading.ThreadPriority.Normal, "Progress.wav", false);
                },
                    delegate()
                    {
                        return (!isBtTurningOn);
                    }
                , channel);
        }

        /// <summary>
        /// Builds the info text from battery charge, charging state, time and date. A failed charge
        /// read leaves the unavailable text, and the approximately prefix is added while battery
        /// calibration is incomplete.
        /// </summary>
        private void ShowInfoMessage()
        {
            string msgInfo = appStrings.infoMessage;
            System.DateTime T = Clock.LocalTime;
            string Time = Pronto.DateTime.Time2HMSStr(T);
            string Date = Pronto.DateTime.Date2Str(T);
            string batteryPercentage = appStrings.unavailable;
            try
            {
                int res = Battery.CurrentState.Charge;
                batteryPercentage = res.ToString();
            }
            catch (Exception)
            { }
            if (!Battery.Calibration.CalibrationProcessComplete)
                batteryPercentage = appStrings.approximately + batteryPercentage;
            // Stays empty unless AC power is connected, then tells quick charge from preserve
            // charge by whether the battery is charging.
            string batteryCharging = string.Empty;
            if (Battery.CurrentState.ACConnected)
            {
                if (Battery.CurrentState.Charging)
                    batteryCharging = appStrings.accuQuickcharge;
                else
                    batteryCharging = appStrings.accuPreservecharge;
            }
            // Placeholders are filled in the order percentage, charging text, time, date; the
            // message stays for 10 s and then calls OnInfoSeen.
            msgInfo = string.Format(appStrings.infoMessage, batteryPercentage, batteryCharging, Time, Date);
            MsgBox.ShowVolatile(msgInfo, msgInfo, 10000, OnInfoSeen);
        }

        /// <summary>
        /// Restarts the mode after the info message: on the recorded channel if there is one,
        /// otherwise through the no-argument Start.
        /// </summary>
        void OnInfoSeen(DialogResult res)
        {
            if (oldChannel == BrailleDisplayMode.Channels.None)
                BrailleDisplayMode.Start();
            else
                BrailleDisplayMode.Start(oldChannel);
        }

        /// <summary>
        /// The same text serves as display and speech. The result callback runs for any
        /// DialogResult, stops the busy beep started by doWork and starts the mode on the given
        /// channel.
        /// </summary>
        private void ShowStatusBox(string text, StatusBox.fnDoWork doWork, StatusBox.fnStatusBox_WorkDone isWorkDone, BrailleDisplayMode.Channels channel)
        {
            StatusBox.Show(text, text, doWork, null,
                isWorkDone,
                delegate(DialogResult DlgResult)
                {
                    Audio.BusyBeep_Stop();
                    BrailleDisplayMode.Start(channel);
                }
            );
        }

        /// <summary>
        /// Keeps the device from powering off on its own while the mode is running.
        /// </summary>
        private void tmSuspend_Tick(object sender, System.EventArgs e)
        {
            if (BrailleDisplayMode.Running)
                mng.AutoPowerOff_ResetCounter();
        }

        /// <summary>
        /// Disabled first so the 3 s delay triggers only one connect attempt per arming.
        /// </summary>
        private void tmrConnect_Tick(object sender, EventArgs e)
        {
            tmrConnect.Enabled = false;
            ConnectOrShowDevicesList();
        }
    }
}
