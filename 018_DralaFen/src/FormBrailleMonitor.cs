/*
 * Lists paired Bluetooth devices from a settings XML file, connects to the chosen one, and logs
 * what that device reports. After ButtonConnect_Click succeeds, ReceivingThread reads raw bytes on
 * a worker thread and passes them to the parser. The parser raises InfoBlockAvailable, the
 * protocol decodes each block, and its events reach the protocol_* handlers. Each handler builds
 * the shared EventMessage field and calls WriteDataToEventList, which marshals list updates and
 * speech onto the UI thread. FormActive, Suspend and DisconnectPressed are read by the worker
 * thread and set by UI handlers, so they decide when receiving stops and whether the UI is reset
 * automatically.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Globalization;
using System.Threading;
using System.Xml;
using System.Linq;
using Pronto;
using static Pronto.Audio;
using Pronto.Controls;
using static Pronto.Keyboard;
using Pronto.StandardDialogs;
using DralaFen.Evvelio;

namespace DralaFen
{
    public partial class FormBrailleMonitor : Form
    {
        /// <summary>
        /// One paired-device entry from the XML file; the list box holds these objects, and the
        /// connect handler casts the selected item back to this type.
        /// </summary>
        private class BTDevice
        {
            public string Name { get; set; }
            public ulong Address { get; set; }
            /// <summary>
            /// List boxes show an item through ToString, so returning Name makes the entry appear
            /// by its name rather than by its type.
            /// </summary>
            public override string ToString()
            {
                return Name;
            }
        }
        /// <summary>
        /// Entry i names the key for bit i of a braille-key report, so the order must match the bit
        /// mapping in protocol_BrailleKeysReceived.
        /// </summary>
        private string[] bKeys = { "B1", "B2", "B3", "B4", "B5", "B6", "B7", "B8", "B9", "B0" };
        /// <summary>
        /// Keys seen as pressed since the last all-released report; they add up across several
        /// reports and are cleared once the combined message has been written.
        /// </summary>
        private bool[] BKeysPressed = new bool[10];

        private string[] dKeys = { "D1", "D2", "D3", "D4", "D5", "D6" };
        private bool[] DKeysPressed = new bool[6];

        private AppManager AppMgr;
        private FormReader FrmReader;
        /// <summary>
        /// Static so the key handlers can reach the localized texts through the class name as well
        /// as through the instance.
        /// </summary>
        public static Strings ApplicationStrings;
        /// <summary>
        /// Holds the content last passed through the speech hook, after any blanking done there.
        /// </summary>
        private string lastSpokenString;
        /// <summary>
        /// Shared between each protocol handler and WriteDataToEventList: a handler sets it, then
        /// the writer reads it, so the two must run in that order.
        /// </summary>
        private string EventMessage;
        bool SpeakEvents;
        /// <summary>
        /// The user's checkbox choice, kept apart from SpeakEvents so the key handlers can mute
        /// speech for a moment and then restore it.
        /// </summary>
        bool SpeakEventsChecked;
        Evvelio.Parser parser;
        Evvelio.Protocol protocol;
        Evvelio.BrailleDevice BrailleDevice;
        /// <summary>
        /// Receive buffer sized to the largest read the worker thread requests.
        /// </summary>
        byte[] ReceivedBytes;
        Thread RT;
        /// <summary>
        /// Set on Activated and cleared on Deactivate; while false, incoming data is dropped and no
        /// events are logged or voiced.
        /// </summary>
        static bool FormActive;
        /// <summary>
        /// True when the user started the disconnect, which stops the worker thread from running
        /// the disconnect handler a second time after its loop ends.
        /// </summary>
        private bool DisconnectPressed;
        /// <summary>
        /// Set by a suspend request; the receive loop checks it on each pass and stops.
        /// </summary>
        private bool Suspend;
        /// <summary>
        /// InitializeComponent must run first because localization and the default and cancel
        /// button calls refer to the designer controls.
        /// </summary>
        public FormBrailleMonitor()
        {
            InitializeComponent();
            ApplicationStrings = new Strings();
            lastSpokenString = string.Empty;
            Suspend = false;
            AppMgr = new AppManager(this);
            FrmReader = new FormReader(this, false);
            AppMgr.AddMenuItem(ApplicationStrings.ApplicationName, AppManager.MenuSection.main, 1030);
            AppMgr.On_MenuItemClick += new AppManager.On_MenuItemClickEventHandler(AppMgr_On_MenuItemClick);
            AppMgr.On_RequestSuspend += new AppManager.On_RequestSuspendEventHandler(AppMgr_On_RequestSuspend);
            FrmReader.ON_SpeechOut += new FormReader.ON_SpeechOutEventHandler(FrmReader_ON_SpeechOut);
            FrmReader.ON_DeviceKey += new FormReader.ON_DeviceKeyEventHandler(FrmReader_ON_DeviceKey);
            FrmReader.ON_BrailleOut += new FormReader.ON_BrailleOutEventHandler(FrmReader_ON_BrailleOut);
            FrmReader.LocalizeControls(Constants.BrailleMonitorLocalizerXML, "FormBrailleMonitor");
            FrmReader.LocalizeStrings(ApplicationStrings, Constants.BrailleMonitorLocalizerXML, "strings");
            FrmReader.SetDefaultButton(btnClose);
            FrmReader.SetCancelButton(btnClose);
            // Allocated once here, then refilled by each Receive call on the worker thread.
            ReceivedBytes = new byte[Constants.MAX_RECEIVED_BUFFER_LENGTH];
            parser = new Evvelio.Parser();
            // Chains the decoders: each complete block from the parser is handed to the protocol,
            // whose events are wired below.
            parser.InfoBlockAvailable += new Action<InfoBlock>(parser_InfoBlockAvailable);
            protocol = new Protocol();
            protocol.DeviceIDReceived += new Action<string>(protocol_DeviceIDReceived);
            protocol.CellCountReceived += new Action<int>(protocol_CellCountReceived);
            protocol.SerialNumberReceived += new Action<string>(protocol_SerialNumberReceived);
            protocol.BrailleKeysReceived += new Action<byte[]>(protocol_BrailleKeysReceived);
            protocol.DisplayKeysReceived += new Action<byte>(protocol_DisplayKeysReceived);
            protocol.JoystickReceived += new Action<byte>(protocol_JoystickReceived);
            protocol.SensorKeysReceived += new Action<byte>(protocol_SensorKeysReceived);
            protocol.DotsReceived += new Action<byte[]>(protocol_DotsReceived);
        } // FormBrailleMonitor
        /// <summary>
        /// Reuses the existing hidden instance, so its connection and log survive between openings
        /// from the menu.
        /// </summary>
        private void ShowForm()
        {
            if (!this.Visible)
                this.Show();
            this.BringToFront();
        } // ShowForm()
        /// <summary>
        /// Deny is left unchanged, so the suspend goes ahead; the flag only makes the receive loop
        /// end at its next check.
        /// </summary>
        public void AppMgr_On_RequestSuspend(ref bool Deny)
        {
            Suspend = true;
        }
        public void AppMgr_On_MenuItemClick(MenuItem mi)
        {
            ShowForm();
        }
        /// <summary>
        /// Blanks speech while another window is active; for the dots box it blanks both label and
        /// content, and for the events list it drops only the label.
        /// </summary>
        private void FrmReader_ON_SpeechOut(FormReader.clsControl C, ref string content, ref string label, ref ParserControl ContentSpeechControl)
        {
            if (!FormActive)
            {
                label = string.Empty;
                content = string.Empty;
            }
            if (C.C == TextBoxDotsReceived)
            {
                label = string.Empty;
                content = string.Empty;
            }
            if (C.C == ListBoxEvents)
                label = string.Empty;
            lastSpokenString = content;
        }
        private void FrmReader_ON_DeviceKey(FormReader.clsControl C, clsDeviceKeys ie, ref bool Consumed)
        {

        }
        /// <summary>
        /// Blanks braille output while the form is inactive; for the dots box the label is dropped
        /// but the content still reaches the display.
        /// </summary>
        private void FrmReader_ON_BrailleOut(FormReader.clsControl C, ref string content, ref string label)
        {
            if (!FormActive)
            {
                label = string.Empty;
                content = string.Empty;
            }
            if (C.C == TextBoxDotsReceived)
                label = string.Empty;
        }
        /// <summary>
        /// Resets the form to the disconnected state and rebuilds the device list; it runs on Load
        /// and on Refresh.
        /// </summary>
        private void initform()
        {
            this.Text = "Braille monitor [Disconnected]";
            LabelPairedDevices.Text = ApplicationStrings.LabelPairedDevicesText;
            LabelEvents.Text = ApplicationStrings.LabelEventsText;
            ButtonConnect.Visible = false;
            ButtonDisconnect.Visible = false;
            TextBoxDotsReceived.Text = string.Empty;
            TextBoxDotsReceived.Visible = false;
            LabelDotsReceived.Visible = false;
            ListBoxEvents.Items.Clear();
            ListBoxPairedDevices.Enabled = true;
            ListBoxPairedDevices.Items.Clear();
            DisconnectPressed = false;
            // If this file is missing, a second path is tried; if both are missing, a hint is
            // shown and the method returns without setting FormActive.
            string BTXMLPath = @"\Pronto\User\BT.XML";
            if (!File.Exists(BTXMLPath))
            {
                BTXMLPath = @"\VarioUltra\User\BT.xml";
                if (!File.Exists(BTXMLPath))
                {
                    ButtonConnect.Visible = false;
                    ButtonDisconnect.Visible = false;
                    ButtonRefresh.Focus();
                    MsgBox.ShowMessage(ApplicationStrings.NoPairedDevices, MsgBox.enMessageType.hint);
                    return;
                }
            }
            XmlTextReader reader = new XmlTextReader(BTXMLPath);
            reader.XmlResolver = null;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element)
                {
                    if (reader.Name == "BTD")
                    {
                        // Only BTD elements matter; a device is listed when its name has one of
                        // two prefixes (case-insensitive) or when it has no name but a matching
                        // cod value.
                        reader.MoveToAttribute("name");
                        if (reader.Value != string.Empty)
                        {
                            if ((reader.Value.StartsWith("Pronto", StringComparison.InvariantCultureIgnoreCase)) || (reader.Value.StartsWith("Vario", StringComparison.InvariantCultureIgnoreCase)))
                            {
                                BTDevice device = new BTDevice();
                                device.Name = reader.Value;
                                reader.MoveToAttribute("addr");
                                // The addr attribute is read as hexadecimal; a value that is not
                                // hex makes ulong.Parse throw a FormatException.
                                device.Address = ulong.Parse(reader.Value, NumberStyles.HexNumber);
                                ListBoxPairedDevices.Items.Add(device);
                            }
                        }
                        else
                        {
                            reader.MoveToAttribute("cod");
                            if (reader.Value == "10092800" || reader.Value == "1344")
                            {
                                BTDevice device = new BTDevice();
                                reader.MoveToAttribute("addr");
                                // A device without a name is shown by its address text.
                                device.Name = reader.Value;
                                device.Address = ulong.Parse(reader.Value, NumberStyles.HexNumber);
                                ListBoxPairedDevices.Items.Add(device);
                            }
                        }
                    }
                }
            }
            reader.Close();
            // With no devices, focus goes to Refresh; otherwise the first entry is selected, which
            // gives the connect handler a selected item to cast.
            if (ListBoxPairedDevices.Items.Count == 0)
            {
                ButtonConnect.Visible = false;
                ButtonDisconnect.Visible = false;
                ButtonRefresh.Focus();
                MsgBox.ShowMessage(ApplicationStrings.NoPairedDevices, MsgBox.enMessageType.hint);
            }
            else
            {
                ListBoxPairedDevices.SelectedIndex = 0;
                ButtonConnect.Visible = true;
                ButtonDisconnect.Visible = false;
                ListBoxPairedDevices.Focus();
            }
            // Set here as well as on Activated, so events count as active as soon as the list has
            // loaded.
            FormActive = true;

        }
        private void FormBrailleMonitor_Load(object sender, EventArgs e)
        {
            initform();
            // Checking the box raises CheckedChanged, and both flags are also set here
            // directly.
            CheckBoxSpeakEvents.Checked = true;
            SpeakEventsChecked = true;
            SpeakEvents = true;
        }
        /// <summary>
        /// Needs the Bluetooth stack to be up and a device to be selected; on success it starts the
        /// worker thread.
        /// </summary>
        private void ButtonConnect_Click(object sender, EventArgs e)
        {
            if (ProntoLib.Bluetooth.State != ProntoLib.Bluetooth.BT_STATE.STACK_UP)
            {
                MsgBox.ShowMessage(ApplicationStrings.BluetoothOFF, MsgBox.enMessageType.@error);
                return;
            }
            // Cleared so a loop stopped by an earlier suspend can run again for this connection.
            Suspend = false;
            BTDevice selectedDevice = (BTDevice)ListBoxPairedDevices.SelectedItem;
            BrailleDevice = new Evvelio.BrailleDevice(selectedDevice.Name, selectedDevice.Address);
            // Cleared before connecting so that if the link drops, the worker thread resets the UI
            // through DisconnectFromThread.
            DisconnectPressed = false;
            if (BrailleDevice.Connect())
            {
                ListBoxPairedDevices.Enabled = false;
                ButtonConnect.Visible = false;
                ButtonRefresh.Visible = false;
                ButtonDisconnect.Visible = true;
                this.Text = "Braille monitor [Connected]";
                ListBoxEvents.Items.Clear();
                TextBoxDotsReceived.Text = string.Empty;
                TextBoxDotsReceived.Visible = true;
                LabelDotsReceived.Visible = true;
                ListBoxEvents.Items.Add(ApplicationStrings.Connected);
                // A new thread starts for each successful connection, and it stops once its loop
                // conditions fail.
                RT = new Thread(new ThreadStart(ReceivingThread));
                RT.Start();
                TextBoxDotsReceived.Focus();
            }
            else
            {
                // On failure the device object is disposed at once, and the dots display stays
                // hidden.
                BrailleDevice.Dispose();
                TextBoxDotsReceived.Text = string.Empty;
                TextBoxDotsReceived.Visible = false;
                LabelDotsReceived.Visible = false;
                MsgBox.ShowMessage(ApplicationStrings.ConnectionError, MsgBox.enMessageType.@error);
            }
        }
        private void ButtonRefresh_Click(object sender, EventArgs e)
        {
            initform();
        }
        /// <summary>
        /// Runs on a user click or on the UI thread through DisconnectFromThread, and returns the
        /// form to the state it has after initform with devices found.
        /// </summary>
        private void ButtonDisconnect_Click(object sender, EventArgs e)
        {
            // Set first so the worker thread, when its loop ends, does not call this handler
            // again.
            DisconnectPressed = true;
            // Disconnect and Dispose are wrapped separately, so a failure in one still lets the
            // other run and the UI reset.
            try
            {
                BrailleDevice.Disconnect();
            }
            catch (Exception)
            {
                //Do nothing.
            }
            try
            {
                BrailleDevice.Dispose();
            }
            catch (Exception)
            {
                //Do nothing.
            }
            ListBoxPairedDevices.Enabled = true;
            ButtonConnect.Visible = true;
            ButtonRefresh.Visible = true;
            ButtonDisconnect.Visible = false;
            this.Text = "Braille monitor [Disconnected]";
            TextBoxDotsReceived.Text = string.Empty;
            TextBoxDotsReceived.Visible = false;
            LabelDotsReceived.Visible = false;
            ListBoxEvents.Items.Clear();
            ListBoxEvents.Items.Add(ApplicationStrings.Disconnected);
            ListBoxEvents.SelectedIndex = 0;
            if (SpeakEvents)
                SpeakerContent.speak(ApplicationStrings.Disconnected);
            ListBoxPairedDevices.Focus();
        }
        /// <summary>
        /// Hides without closing, so any connection and the worker thread keep running and the menu
        /// item can show the form again.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Hide();
        }
        /// <summary>
        /// Updates both flags; the key handlers use SpeakEventsChecked to restore SpeakEvents after
        /// muting it.
        /// </summary>
        private void CheckBoxSpeakEvents_CheckStateChanged(object sender, EventArgs e)
        {
            SpeakEvents = CheckBoxSpeakEvents.Checked;
            SpeakEventsChecked = CheckBoxSpeakEvents.Checked;
        }
        private void FormBrailleMonitor_Activated(object sender, EventArgs e)
        {
            FormActive = true;
        }
        private void FormBrailleMonitor_Deactivate(object sender, EventArgs e)
        {
            FormActive = false;
        }
        /// <summary>
        /// Worker loop: Received starts at 1 so the first pass runs, and the loop stops when the
        /// link drops, the stack goes down, a read returns 0 or less, or a suspend is requested.
        /// </summary>
        public void ReceivingThread()
        {
            int Received = 1;
            while (BrailleDevice.Connected && ProntoLib.Bluetooth.State == ProntoLib.Bluetooth.BT_STATE.STACK_UP && Received > 0 && !Suspend)
            {
                // Reset on each pass because Receive takes the size by reference.
                int size = Constants.MAX_RECEIVED_BUFFER_LENGTH;
                Received = BrailleDevice.Receive(ref ReceivedBytes, ref size);
                // Data read while the form is inactive is dropped instead of parsed.
                if (!FormActive)
                    ReceivedBytes = null;
                // Take(Received) passes only the bytes filled by this read, not the rest of the
                // buffer.
                if (ReceivedBytes != null && Received > 0)
                    parser.ProcessData(ReceivedBytes.Take(Received).ToArray());
            }
            // Covers a link loss or suspend: the UI is reset as if Disconnect had been pressed.
            if (!DisconnectPressed)
                DisconnectFromThread();
        }
        /// <summary>
        /// Runs the disconnect handler on the UI thread; it does nothing when called on the UI
        /// thread, since InvokeRequired is then false.
        /// </summary>
        private void DisconnectFromThread()
        {
            if (this.ButtonDisconnect.InvokeRequired)
            {
                this.ButtonDisconnect.Invoke(new Action(() =>
                    {
                        ButtonDisconnect_Click(null, null);
                    }));
            }
        }
        /// <summary>
        /// Writes EventMessage to the top of the list and, if SpeakEvents is set, also voices it;
        /// the list changes happen only when called from the worker thread.
        /// </summary>
        private void WriteDataToEventList()
        {
            if (!FormActive)
                return;
            // BeginInvoke queues the speech, so EventMessage is read when the queued call runs,
            // not when it is queued.
            if (SpeakEvents)
                this.BeginInvoke(new Action(() =>
                    {
                        SpeakerContent.speak(EventMessage);
                    }));
            if (this.ListBoxEvents.InvokeRequired)
            {
                // Trims before inserting: at 101 items, index 100 is removed and the new one
                // added, so the list holds at most 101 entries, newest first and selected.
                if (this.ListBoxEvents.Items.Count > 100)
                    this.ListBoxEvents.Invoke(new Action(() =>
                        {
                            this.ListBoxEvents.Items.RemoveAt(100);
                        }));
                this.ListBoxEvents.Invoke(new Action(() =>
                    {
                        this.ListBoxEvents.Items.Insert(0, EventMessage);
                    }));
                this.ListBoxEvents.Invoke(new Action(() =>
                    {
                        this.ListBoxEvents.SelectedIndex = 0;
                    }));
            }
        }
        /// <summary>
        /// Moves focus to the events list and selects its newest entry; like the writer, it acts
        /// only off the UI thread and while the form is active.
        /// </summary>
        private void FocusToEvents()
        {
            if (!FormActive)
                return;
            if (this.ListBoxEvents.InvokeRequired)
            {
                this.ListBoxEvents.Invoke(new Action(() =>
                    {
                        this.ListBoxEvents.Focus();
                    }));
                this.ListBoxEvents.Invoke(new Action(() =>
                    {
                        this.ListBoxEvents.SelectedIndex = 0;
                    }));
            }
        }
        /// <summary>
        /// Shows the given text in the read-only dots box, marshalled to the UI thread.
        /// </summary>
        private void FocusToDots(string TextToDisplay)
        {
            if (!FormActive)
                return;
            if (this.TextBoxDotsReceived.InvokeRequired)
                this.TextBoxDotsReceived.Invoke(new Action(() =>
                    {
                        this.TextBoxDotsReceived.Text = TextToDisplay;
                    }));
        }
        private void parser_InfoBlockAvailable(InfoBlock infoBlock)
        {
            protocol.DecodeInfoBlock(infoBlock);
        }

        private void protocol_SerialNumberReceived(string serialNo)
        {
        }

        /// <summary>
        /// Saves the reported cell count on the device object before logging it.
        /// </summary>
        private void protocol_CellCountReceived(int cells)
        {
            BrailleDevice.NumberOfCells = cells;
            StringBuilder builder = new StringBuilder();
            builder.Append(ApplicationStrings.CellsCount);
            builder.Append(cells.ToString());
            EventMessage = builder.ToString();
            WriteDataToEventList();
        }

        private void protocol_DeviceIDReceived(string deviceID)
        {
        }

        /// <summary>
        /// Reads B1–B8 from bits 0–7 of byte 1 and B9, B0 from bits 0–1 of byte 0; a report with
        /// none of these bits set logs the keys gathered so far. Example: [0x00,0x05] marks B1 and
        /// B3, then [0x00,0x00] logs "B1 B3" pressed and then all keys released.
        /// </summary>
        private void protocol_BrailleKeysReceived(byte[] brailleKeys)
        {
            try
            {
                int index = 1;
                bool KFound = false;
                for (int i = 0; i < BKeysPressed.Length; i++)
                {
                    // From i = 8 the byte changes to index 0, and i % 8 restarts the bit at 0.
                    if (i > 7)
                        index = 0;
                    if ((brailleKeys[index] & (1 << i % 8)) == (1 << i % 8))
                    {
                        BKeysPressed[i] = true;
                        KFound = true;
                    }
                }
                // A report shorter than two bytes throws inside the try and is caught by the empty
                // handler, so nothing is logged.
                if (!KFound)
                {
                    StringBuilder builder = new StringBuilder();
                    builder.Append(FormBrailleMonitor.ApplicationStrings.BrailleKey);
                    for (int i = 0; i < BKeysPressed.Length; i++)
                    {
                        if (BKeysPressed[i])
                            builder.Append(bKeys[i] + " ");
                    }
                    builder.Append(ApplicationStrings.Pressed);
                    EventMessage = builder.ToString();
                    WriteDataToEventList();
                    for (int i = 0; i < BKeysPressed.Length; i++)
                        BKeysPressed[i] = false;
                    // Speech is switched off only while the release message is written, so only
                    // the key list is voiced; then the user's setting is restored.
                    SpeakEvents = false;
                    builder.Remove(0, builder.Length);
                    builder.Append(ApplicationStrings.AllBrailleKeysReleased);
                    EventMessage = builder.ToString();
                    WriteDataToEventList();
                    SpeakEvents = SpeakEventsChecked;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// A non-zero value is logged as a pressed key together with that number; zero is logged as
        /// released.
        /// </summary>
        private void protocol_SensorKeysReceived(byte keys)
        {
            StringBuilder builder = new StringBuilder();
            if (keys > 0)
                builder.Append(ApplicationStrings.SensorKey + keys.ToString() + ApplicationStrings.Pressed);
            else
                builder.Append(ApplicationStrings.SensorKey + ApplicationStrings.Released);
            EventMessage = builder.ToString();
            WriteDataToEventList();
        }

        /// <summary>
        /// Each set bit adds its text, so several can combine: 17 (1+16) gives up followed by
        /// pressed, and 0 gives only the unpressed text.
        /// </summary>
        private void protocol_JoystickReceived(byte direction)
        {
            StringBuilder builder = new StringBuilder();
            builder.Append(ApplicationStrings.JoystickKey);
            if (direction == 0)
            {
                builder.Append(ApplicationStrings.Unpressed);
            }
            if ((direction & 1) == 1)
                builder.Append(ApplicationStrings.JoystickUP);
            if ((direction & 2) == 2)
                builder.Append(ApplicationStrings.JoystickLEFT);
            if ((direction & 4) == 4)
                builder.Append(ApplicationStrings.JoystickDOWN);
            if ((direction & 8) == 8)
                builder.Append(ApplicationStrings.JoystickRIGHT);
            if ((direction & 16) == 16)
                builder.Append(ApplicationStrings.Pressed);
            EventMessage = builder.ToString();
            WriteDataToEventList();
        }

        /// <summary>
        /// Same gather-then-report scheme as the braille keys, using bits 0–5 for D1–D6; bits 6 and
        /// 7 are ignored, so 0x40 counts as all released.
        /// </summary>
        private void protocol_DisplayKeysReceived(byte keys)
        {
            try
            {
                bool KFound = false;
                for (int i = 0; i < DKeysPressed.Length; i++)
                {
                    if ((keys & (1 << i)) == (1 << i))
                    {
                        DKeysPressed[i] = true;
                        KFound = true;
                    }
                }
                if (!KFound)
                {
                    StringBuilder builder = new StringBuilder();
                    builder.Append(FormBrailleMonitor.ApplicationStrings.DisplayKey);
                    for (int i = 0; i < DKeysPressed.Length; i++)
                    {
                        if (DKeysPressed[i])
                            builder.Append(dKeys[i] + " ");
                    }
                    builder.Append(ApplicationStrings.Pressed);
                    EventMessage = builder.ToString();
                    WriteDataToEventList();
                    for (int i = 0; i < DKeysPressed.Length; i++)
                        DKeysPressed[i] = false;
                    SpeakEvents = false;
                    builder.Remove(0, builder.Length);
                    builder.Append(ApplicationStrings.AllDisplayKeysReleased);
                    EventMessage = builder.ToString();
                    WriteDataToEventList();
                    SpeakEvents = SpeakEventsChecked;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Logs the event, then caches the dots on the device and shows its current display text in
        /// the dots box.
        /// </summary>
        private void protocol_DotsReceived(byte[] dots)
        {
            EventMessage = ApplicationStrings.DotsReceived;
            WriteDataToEventList();
            BrailleDevice.DotsToCache(ref dots);
            FocusToDots(BrailleDevice.BrailleDisplay);
        }
    }
}
