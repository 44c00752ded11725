/*
 * Shows a dialog that reports braille display connections and disconnections on USB and Bluetooth
 * channels and lets the user choose which channel to use. Callers open it with ShowMe after a
 * connection change on a specific channel, or with ShowAllDevices to pick from every connected
 * channel. The form reports the user's choice through its events and then hides itself. While it
 * is active it listens to BrailleDisplayMode.ConnectionChanged and rebuilds the list of connected
 * channels, each wrapped in a ConnectedDevice whose ToString supplies the list text. The shared
 * Strings object supplies the displayed texts, localized from the XML file.
 */
namespace QuaneRexBrailleDisplay
{
  using ProntoLib;
  using static ProntoLib.Bluetooth;
  using System;
  using System.ComponentModel;
  using System.Drawing;
  using System.Text;
  using System.Threading;
  using System.Windows.Forms;

  public class SwitchForm : Form
  {
    #region consts

    /// <summary>
    /// Localization file read by the constructor for both the control texts and the AppStrings
    /// texts.
    /// </summary>
    const string locFile = "BrailleDisplayPronto.xml";

    #endregion consts

    #region privates

    private IContainer components;
    private Button btnContinueON;
    private Button btnSwitch;
    private Pronto.Controls.TextBox txtMessage;
    private Label lblInfo;
    private Button btnOK;
    private ListBox lstConnections;
    private Label lblConn;
    private Button btnCancel;
    private Button btnBTMapping;

    #endregion privates

    #region protected_overrides
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }
    #endregion protected

    #region Form_Methods

    /// <summary>
    /// Lays out the dialog and wires the button handlers. Activated and Deactivate are hooked here
    /// so the connection listener is attached only while the form is active. ControlBox is false,
    /// so the buttons are the only way to close the dialog.
    /// </summary>
    private void InitializeComponent()
    {
      this.txtMessage = new Pronto.Controls.TextBox();
      this.btnContinueON = new Button();
      this.btnSwitch = new Button();
      this.lblInfo = new Label();
      this.btnOK = new Button();
      this.lstConnections = new ListBox();
      this.lblConn = new Label();
      this.btnCancel = new Button();
      this.btnBTMapping = new Button();
      this.SuspendLayout();
      // txtMessage
      this.txtMessage.Location = new System.Drawing.Point(3, 23);
      this.txtMessage.Name = "txtMessage";
      this.txtMessage.ReadOnly = true;
      this.txtMessage.Size = new System.Drawing.Size(389, 23);
      this.txtMessage.TabIndex = 0;
      // btnContinueON
      this.btnContinueON.Location = new System.Drawing.Point(3, 153);
      this.btnContinueON.Name = "btnContinueON";
      this.btnContinueON.Size = new System.Drawing.Size(92, 20);
      this.btnContinueON.TabIndex = 2;
      this.btnContinueON.Text = "Continue on...";
      this.btnContinueON.Click += new System.EventHandler(this.btnContinueON_Click);
      // btnSwitch
      this.btnSwitch.Location = new System.Drawing.Point(101, 153);
      this.btnSwitch.Name = "btnSwitch";
      this.btnSwitch.Size = new System.Drawing.Size(81, 20);
      this.btnSwitch.TabIndex = 3;
      this.btnSwitch.Text = "Switch to...";
      this.btnSwitch.Click += new System.EventHandler(this.btnSwitch_Click);
      // lblInfo
      this.lblInfo.Location = new System.Drawing.Point(0, 0);
      this.lblInfo.Name = "lblInfo";
      this.lblInfo.Size = new System.Drawing.Size(55, 20);
      this.lblInfo.Text = "Info:";
      // btnOK
      this.btnOK.Location = new System.Drawing.Point(282, 153);
      this.btnOK.Name = "btnOK";
      this.btnOK.Size = new System.Drawing.Size(52, 20);
      this.btnOK.TabIndex = 5;
      this.btnOK.Text = "OK";
      this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
      // lstConnections
      this.lstConnections.Location = new System.Drawing.Point(3, 68);
      this.lstConnections.Name = "lstConnections";
      this.lstConnections.Size = new System.Drawing.Size(389, 82);
      this.lstConnections.TabIndex = 1;
      // lblConn
      this.lblConn.Location = new System.Drawing.Point(1, 48);
      this.lblConn.Name = "lblConn";
      this.lblConn.Size = new System.Drawing.Size(142, 20);
      this.lblConn.Text = "Available connections:";
      // btnCancel
      this.btnCancel.Location = new System.Drawing.Point(340, 153);
      this.btnCancel.Name = "btnCancel";
      this.btnCancel.Size = new System.Drawing.Size(52, 20);
      this.btnCancel.TabIndex = 6;
      this.btnCancel.Text = "Cancel";
      this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
      //btnBTMapping
      this.btnBTMapping.Location = new System.Drawing.Point(188, 153);
      this.btnBTMapping.Name = "btnBTMapping";
      this.btnBTMapping.Size = new System.Drawing.Size(88, 20);
      this.btnBTMapping.TabIndex = 4;
      this.btnBTMapping.Text = "Bluetooth mapping";
      this.btnBTMapping.Click += new System.EventHandler(this.btnBTMapping_Click);
      // SwitchForm
      this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
      this.AutoScroll = true;
      this.ClientSize = new System.Drawing.Size(395, 176);
      this.ControlBox = false;
      this.Controls.Add(btnBTMapping);
      this.Controls.Add(this.btnCancel);
      this.Controls.Add(this.lblConn);
      this.Controls.Add(this.lstConnections);
      this.Controls.Add(this.btnOK);
      this.Controls.Add(this.lblInfo);
      this.Controls.Add(this.btnSwitch);
      this.Controls.Add(this.btnContinueON);
      this.Controls.Add(this.txtMessage);
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "SwitchForm";
      this.Text = "SwitchForm";
      this.Deactivate += new System.EventHandler(this.SwitchForm_Deactivate);
      this.Activated += new System.EventHandler(this.SwitchForm_Activated);
      this.ResumeLayout(false);
    }
    #endregion FromMethods

    #region Events

    #region Delegates
    /// <summary>
    /// OK and SwitchTo pass a channel to their subscribers. Cancel and ContinueON carry no data.
    /// RemapChannel passes the channel chosen for Bluetooth mapping, or None.
    /// </summary>
    public delegate void OKPressedEventHandler(ProntoLib.BrailleDisplayMode.Channels channel);
    public delegate void CancelSelectionEventHandler();
    public delegate void ContinueONPressEventHandler();
    public delegate void SwitchToPressEventHandler(ProntoLib.BrailleDisplayMode.Channels channel);
    public delegate void RemapChannelHandler(ProntoLib.BrailleDisplayMode.Channels channel);
    #endregion delegates

    public event OKPressedEventHandler OKPressed;
    public event CancelSelectionEventHandler CancelPressed;
    public event ContinueONPressEventHandler ContinueON;
    public event SwitchToPressEventHandler SwitchToPressed;
    public event RemapChannelHandler RemapChannel;

    #endregion Events

    /// <summary>
    /// Static and replaced each time a SwitchForm is constructed, so ConnectedDevice items and
    /// every form share the most recently localized texts.
    /// </summary>
    internal static Strings appStrings;
    /// <summary>
    /// Channel from the latest ShowMe call: SwitchToPressed sends it, and btnBTMapping sends it
    /// when the list is disabled.
    /// </summary>
    private ProntoLib.BrailleDisplayMode.Channels channel;
    /// <summary>
    /// Channel that OK reports when forgetTheLastChannel is false.
    /// </summary>
    private ProntoLib.BrailleDisplayMode.Channels oldChannel;
    /// <summary>
    /// Selection remembered across a list rebuild; it is a reference to an old item and is matched
    /// later by Channel.
    /// </summary>
    private ConnectedDevice selectedDevice;
    private bool connected;
    private Pronto.FormReader fr;
    /// <summary>
    /// When true, OK reports the list selection (or None); when false, it reports oldChannel.
    /// </summary>
    private bool forgetTheLastChannel;

    #region Form_Methods
    public SwitchForm()
    {
      InitializeComponent();

      // Must exist before LocalizeStrings, which receives this object to fill.
      appStrings = new Strings();

      fr = new Pronto.FormReader(this, true);

      fr.LocalizeControls(locFile, "SwitchForm");
      fr.LocalizeStrings(appStrings, locFile,"AppStrings");
      
      this.forgetTheLastChannel = false;
      this.selectedDevice = null;
    }
    
    #endregion Form_Methods

    #region Methods

    /// <summary>
    /// Opens the dialog in picker mode: OK reads "Connect", Cancel is active, and Switch and
    /// ContinueON are disabled. If nothing is connected, the message area shows the no-devices text
    /// and OK changes to a plain "OK".
    /// </summary>
    public void ShowAllDevices()
    {
      if (!this.Visible)
        this.Show();
      this.BringToFront();

      this.btnOK.Enabled = true;
      this.btnSwitch.Enabled = false;
      this.btnContinueON.Enabled = false;
      
      var data = this.fr[this.btnOK];
      data.braille = fr.RTLize(appStrings.connectMessage);
      data.speech = fr.RTLize(appStrings.connectMessage);
      this.fr.SetDefaultButton(this.btnOK);

      this.btnCancel.Enabled = true;
      this.fr.SetCancelButton(this.btnCancel);

      // Cleared first because PopulateListOfAvailableDevices appends its prompt to the existing
      // text.
      this.txtMessage.Text = string.Empty;
      this.txtMessage.Enabled = false;
      if (!PopulateListOfAvailableDevices())
      {
        this.txtMessage.Enabled = true;
        this.txtMessage.Text = string.Empty;
        this.txtMessage.Text = fr.RTLize(appStrings.noAvailableDevices);

        var data1 = this.fr[this.btnOK];
        data1.braille = fr.RTLize(appStrings.okMessage);
        data1.speech = fr.RTLize(appStrings.okMessage);
        this.fr.SetDefaultButton(this.btnOK);

        this.txtMessage.Focus();
      }
      else
      {
        SetFocusOnList();
      }
      // Set after the list is built so that OK reports whichever list entry is selected.
      this.forgetTheLastChannel = true;
    }

    /// <summary>
    /// Opens the dialog in message mode for a change on channel. connected selects the
    /// Switch/ContinueON prompt; otherwise it shows a disconnect notice that OK dismisses. An empty
    /// deviceName falls back to the localized channel name, or to the unknown-device text.
    /// </summary>
    public void ShowMe(ProntoLib.BrailleDisplayMode.Channels channel,
                       ProntoLib.BrailleDisplayMode.Channels oldChannel, 
                       string deviceName, 
                       bool connected)
    {
      if (!this.Visible)
        this.Show();
      this.BringToFront();

      this.channel = channel;
      this.connected = connected;
      this.oldChannel = oldChannel;

      this.txtMessage.Enabled = true;
      EnableButtonsOnShowing(connected);

      if (!connected)
      {
        var data = this.fr[this.btnOK];
        data.braille = fr.RTLize(appStrings.okMessage);
        data.speech = fr.RTLize(appStrings.okMessage);
        this.lstConnections.Enabled = false;
        this.fr.SetDefaultButton(this.btnOK);
        // OK is both the default and the cancel button here, because Cancel is disabled by
        // EnableButtonsOnShowing.
        this.fr.SetCancelButton(this.btnOK);
        var channelFrom = deviceName == string.Empty ? appStrings.GetChannel(channel) : deviceName;
        this.txtMessage.Text = string.Format(
             fr.RTLize(appStrings.connectionClosed), channelFrom);
        // The channel in use was the one that dropped. The list is filled, which re-enables it
        // when anything remains, and OK then reports the chosen entry. Example: oldChannel and
        // channel are both Bluetooth1, so a USB entry can be picked. If a different channel
        // dropped, OK keeps oldChannel.
        if (oldChannel == channel)
        {
          this.forgetTheLastChannel = true;
          PopulateListOfAvailableDevices();
        }
        else
          this.forgetTheLastChannel = false;

        this.txtMessage.Focus();
      }
      else
      {
        this.lstConnections.Enabled = false;
        // These spoken and braille labels append the enum member name of the channel, not the
        // localized GetChannel text.
        StringBuilder sbOldChannel = new StringBuilder(appStrings.continueOn);
        sbOldChannel.Append(this.oldChannel);
        StringBuilder sbNewChannel = new StringBuilder(appStrings.switchTo);
        sbNewChannel.Append(this.channel);

        var continueOnData = this.fr[this.btnContinueON];
        continueOnData.braille = sbOldChannel.ToString();
        continueOnData.speech = sbOldChannel.ToString();

        var switchData = this.fr[this.btnSwitch];
        switchData.braille = sbNewChannel.ToString();
        switchData.speech = sbNewChannel.ToString();

        // ContinueON is both default and cancel, so dismissing the prompt keeps the current
        // channel.
        this.fr.SetDefaultButton(this.btnContinueON);
        this.fr.SetCancelButton(this.btnContinueON);
        var nameToShow = deviceName == string.Empty ? appStrings.unknownDevice : deviceName;
        this.txtMessage.Text = string.Format(
             fr.RTLize(appStrings.newChannelConnection), nameToShow, appStrings.GetChannel(channel));
        this.txtMessage.Focus();
      }
    }

    #endregion Methods

    #region Event_Handlers

    /// <summary>
    /// Moves focus to OK and then, after a 10 ms pause on the calling thread, to the list.
    /// </summary>
    private void SetFocusOnList()
    {
      this.btnOK.Focus();
      Thread.Sleep(10);
      this.lstConnections.Focus();
    }

    /// <summary>
    /// Connected: Switch and ContinueON are enabled and OK is disabled. Disconnected: the reverse.
    /// Cancel is disabled in both cases.
    /// </summary>
    private void EnableButtonsOnShowing(bool state)
    {
      this.btnSwitch.Enabled = state;
      this.btnContinueON.Enabled = state;
      this.btnOK.Enabled = !state;
      this.btnCancel.Enabled = false;
    }

    /// <summary>
    /// Rebuilds the list from the ConnectedChannels flags, checking USB and then Bluetooth1 to
    /// Bluetooth4, one item per set bit. It returns true if any item was added. With no channels it
    /// disables the list and Cancel and leaves the message untouched. Otherwise it appends the
    /// prompt text and makes OK read "Connect".
    /// </summary>
    private bool PopulateListOfAvailableDevices()
    {
      bool ret = false;
      this.lstConnections.Items.Clear();
      if (ProntoLib.BrailleDisplayMode.ConnectedChannels == ProntoLib.BrailleDisplayMode.Channels.None)
      {
        this.lstConnections.Enabled = false;
        this.btnCancel.Enabled = false;
        return false;
      }

      this.lstConnections.Enabled = true;
      this.txtMessage.Text += fr.RTLize(appStrings.availableConnections);
      
      var data = this.fr[this.btnOK];
      data.braille = fr.RTLize(appStrings.connectMessage);
      data.speech = fr.RTLize(appStrings.connectMessage);

      this.btnCancel.Enabled = true;
      this.fr.SetCancelButton(this.btnCancel);

      // Each check tests one bit. Example: ConnectedChannels with the USB and Bluetooth2 bits set
      // yields a USB entry followed by a Bluetooth2 entry.
      if ((ProntoLib.BrailleDisplayMode.ConnectedChannels
                   & ProntoLib.BrailleDisplayMode.Channels.USB) 
                   == ProntoLib.BrailleDisplayMode.Channels.USB)
      {
        // USB carries an empty name, so its list text uses the unknown-device string.
        var item = new ConnectedDevice(ProntoLib.BrailleDisplayMode.Channels.USB, 
          string.Empty, appStrings);
        this.lstConnections.Items.Add(item);
        ret = true;
      }
      if ((ProntoLib.BrailleDisplayMode.ConnectedChannels
                    & ProntoLib.BrailleDisplayMode.Channels.
                    Bluetooth1) == ProntoLib.BrailleDisplayMode.Channels.Bluetooth1)
      {
        var item = new ConnectedDevice(
               ProntoLib.BrailleDisplayMode.Channels.Bluetooth1,
               ProntoLib.BrailleDisplayMode.get_GetDeviceName(
               ProntoLib.BrailleDisplayMode.Channels.Bluetooth1),
               appStrings);
        this.lstConnections.Items.Add(item);
        ret = true;
      }
      if ((ProntoLib.BrailleDisplayMode.ConnectedChannels
                       & ProntoLib.BrailleDisplayMode.Channels.Bluetooth2)
                       == ProntoLib.BrailleDisplayMode.Channels.Bluetooth2)
      {
        var item = new ConnectedDevice(
            ProntoLib.BrailleDisplayMode.Channels.Bluetooth2,
            ProntoLib.BrailleDisplayMode.get_GetDeviceName(
              ProntoLib.BrailleDisplayMode.Channels.Bluetooth2),
              appStrings);
        this.lstConnections.Items.Add(item);
        ret = true;
      }
      if ((ProntoLib.BrailleDisplayMode.ConnectedChannels
                       & ProntoLib.BrailleDisplayMode.Channels.Bluetooth3)
                       == ProntoLib.BrailleDisplayMode.Channels.Bluetooth3)
      {
        var item = new ConnectedDevice(
            ProntoLib.BrailleDisplayMode.Channels.Bluetooth3,
            ProntoLib.BrailleDisplayMode.get_GetDeviceName(
              ProntoLib.BrailleDisplayMode.Channels.Bluetooth3),
              appStrings);
        this.lstConnections.Items.Add(item);
        ret = true;
      }

      if ((ProntoLib.BrailleDisplayMode.ConnectedChannels
                       & ProntoLib.BrailleDisplayMode.Channels.Bluetooth4)
                       == ProntoLib.BrailleDisplayMode.Channels.Bluetooth4)
      {
        var item = new ConnectedDevice(
            ProntoLib.BrailleDisplayMode.Channels.Bluetooth4,
            ProntoLib.BrailleDisplayMode.get_GetDeviceName(
              ProntoLib.BrailleDisplayMode.Channels.Bluetooth4),
              appStrings);
        this.lstConnections.Items.Add(item);
        ret = true;
      }

      // False also when ConnectedChannels is not None but none of these five bits is set; in that
      // case the list stays enabled and empty.
      return ret;
    }

    /// <summary>
    /// Rebuilds the list after a connection change and restores a selection. With chanToSelect None
    /// (a disconnect), the previously selected item is captured first, because the list gets
    /// cleared. Selection order: the remembered item's channel, then chanToSelect, then the first
    /// entry.
    /// </summary>
    private void RePopulateTheDeviceList(
           ProntoLib.BrailleDisplayMode.Channels chanToSelect)
    {
      this.selectedDevice = null;
      // Example: USB is selected and Bluetooth1 disconnects. selectedDevice holds the old USB
      // item, the rebuilt list reselects USB by channel, and focus moves to the list.
      if (chanToSelect == ProntoLib.BrailleDisplayMode.Channels.None)
      {
        this.selectedDevice = this.lstConnections.SelectedIndex >= 0 ?
          this.lstConnections.Items[this.lstConnections.SelectedIndex]
          as ConnectedDevice : null;
      }

      this.btnOK.Enabled = true;
      this.fr.SetDefaultButton(this.btnOK);

      this.txtMessage.Text = string.Empty;

      bool isDevAvailable = PopulateListOfAvailableDevices();
      if (!isDevAvailable)
      {
        this.txtMessage.Text = appStrings.noAvailableDevices;

        var data = this.fr[this.btnOK];
        data.braille = fr.RTLize(appStrings.okMessage);
        data.speech = fr.RTLize(appStrings.okMessage);

        return;
      }

      if (this.lstConnections.Items.Count > 0)
      {
        ProntoLib.BrailleDisplayMode.Channels chanToSet = 
          this.selectedDevice != null ? this.selectedDevice.Channel : chanToSelect;
        foreach (ConnectedDevice curr in lstConnections.Items)
        {
          if (curr.Channel == chanToSet)
          {
            this.lstConnections.SelectedItem = curr;
            SetFocusOnList();
            return;
          }
        }
        this.lstConnections.SelectedIndex = 0;
        SetFocusOnList();
      }
    }

    #region BUTTONS

    /// <summary>
    /// Reports the channel announced by ShowMe.
    /// </summary>
    private void btnSwitch_Click(object sender, EventArgs e)
    {
      if (SwitchToPressed != null)
        SwitchToPressed(this.channel);
      
      Hide();
    }

    private void btnOK_Click(object sender, EventArgs e)
    {
      if (OKPressed != null)
      {
        // In picker mode the selected entry is reported, or None if nothing is selected; otherwise
        // the previous channel is kept.
        if (this.forgetTheLastChannel)
        {
          var selectedItem = (ConnectedDevice)lstConnections.SelectedItem;

          if (selectedItem != null)
            OKPressed(selectedItem.Channel);
          else
            OKPressed(ProntoLib.BrailleDisplayMode.Channels.None);
        }
        else
          OKPressed(oldChannel);
      }

      // Emptied on close so the next showing starts from a fresh build.
      lstConnections.Items.Clear();

      Hide();
    }

    private void btnContinueON_Click(object sender, EventArgs e)
    {
      if (ContinueON != null)
        ContinueON();
      
      Hide();
    }

    private void btnBTMapping_Click(object sender, EventArgs e)
    {
      ProntoLib.BrailleDisplayMode.Channels selectedItm = 
          ProntoLib.BrailleDisplayMode.Channels.None;
      // A disabled list means ShowMe's notice is showing, so the announced channel is used.
      // Otherwise the selected entry is used, and None if nothing is selected.
      if (this.lstConnections.Enabled == false) //message is displayed
      {
        selectedItm = this.channel;
      }
      else if(this.lstConnections.SelectedItem != null)
      {
            var selectedItem = (ConnectedDevice)lstConnections.SelectedItem;
            if(selectedItem != null)
            {
              selectedItm = selectedItem.Channel;
            }
      }
      if (RemapChannel != null)
          RemapChannel(selectedItm);
    }

    private void btnCancel_Click(object sender, EventArgs e)
    {
      lstConnections.Items.Clear();
      if (CancelPressed != null)
        CancelPressed();
      
      Hide();
    }

    #endregion BUTTONS

    /// <summary>
    /// Subscribed on every activation and removed on every deactivation, so the handler is attached
    /// at most once and only while the form is active.
    /// </summary>
    private void SwitchForm_Activated(object sender, EventArgs e)
    {
      ProntoLib.BrailleDisplayMode.ConnectionChanged += 
         BrlDispMode_ConnectionChanged;
      
    }

    private void SwitchForm_Deactivate(object sender, EventArgs e)
    {
      ProntoLib.BrailleDisplayMode.ConnectionChanged -= 
         BrlDispMode_ConnectionChanged;
      
    }

    /// <summary>
    /// Any connection change overrides the ShowMe prompt: Switch and ContinueON stop applying and
    /// OK reports the list choice. A new connection's channel is preselected; a disconnect keeps
    /// the current selection.
    /// </summary>
    private void BrlDispMode_ConnectionChanged(
         ProntoLib.BrailleDisplayMode.Channels channel, 
         bool connected, string deviceName)
    {
      this.forgetTheLastChannel = true;
      this.btnSwitch.Enabled = false;
      this.btnContinueON.Enabled = false;

      var chanToSet = ProntoLib.BrailleDisplayMode.Channels.None;
      if (connected)
        chanToSet = channel;
      RePopulateTheDeviceList(chanToSet);
    }

    #endregion Event_Handlers
  }

  #region Embedded_classes

  /// <summary>
  /// List entry for one connected channel; the ListBox shows its ToString.
  /// </summary>
  class ConnectedDevice
  {
    private ProntoLib.BrailleDisplayMode.Channels channel;

    public string DevName { get; set; }
    
    public BluetoothAddress Address { get; set;}
    public ConnectedDevice(
       ProntoLib.BrailleDisplayMode.Channels channel,
       string devName, 
       Strings appStrings)
    {
      this.channel = channel;
      this.DevName = devName;
      this.appStrings = appStrings;
      this.Address = BluetoothAddress.Empty;
    }


    /// <summary>
    /// Fills an empty DevName with the unknown-device text permanently, then formats it as "{name}
    /// connected on channel {channel}". Example: an empty name on Bluetooth2 gives "Unknown
    /// connected on channel Bluetooth 2" with the default texts.
    /// </summary>
    public override string ToString()
    {
      if (this.DevName == string.Empty)
        this.DevName = appStrings.unknownDevice;
      return string.Format(
          appStrings.newChannelConnection, 
          this.DevName, 
          this.appStrings.GetChannel(channel));
    }

    public ProntoLib.BrailleDisplayMode.Channels Channel
    {
      get { return this.channel; }
    }
    private Strings appStrings;
  }

  /// <summary>
  /// Default English texts; SwitchForm passes an instance to FormReader.LocalizeStrings to be
  /// filled from the AppStrings section.
  /// </summary>
  internal class Strings
  {
    public string unknownDevice          = "Unknown";
    public string appTitle               = "Braille Display Mode";
    public string brailleDisplayModeStartedFmt 
                                         = "Braille display mode started on {0}";
    public string brailleDisplayModeExited 
                                         = "Braille display mode stopped.";
    public string internalError          = 
                    "Internal error. Please contact developer.";
    public string bluetoothNotStarted    = 
                    "Bluetooth is not started. Goto Bluetooth app ?";
    public string noChannelsConnected    = "No channels are connected.";
    public string noAvailableDevices     = "No available devices";

    public string pleaseWaitWhileBtTurnOn = 
                    "Please wait while bluetooth is turned on";

    public string newChannelConnection   = "{0} connected on channel {1}";

    public string devOnChannel           = "{0} on {1}";

    public string connectionClosed       = "{0} disconnected.";

    public string availableConnections   = 
           " You can connect to the following devices:";

    public string infoMessage            = "{0}% {1} {2} {3}";
    public string approximately          = "approx. ";
    public string accuQuickcharge        = "quick charge";
    public string accuPreservecharge     = "trickle charge";
    
    public string unavailable            = "unavailable";

    public string usb                    = "USB";
    public string bt1                    = "Bluetooth 1";
    public string bt2                    = "Bluetooth 2";
    public string bt3                    = "Bluetooth 3";
    public string bt4                    = "Bluetooth 4"; 

    public string connected              = "connected";
    public string disconnected           = "disconnected";
    public string continueOn             = "Continue on ";
    public string switchTo               = "Switch to ";
    public string okMessage              = "OK";
    public string connectMessage         = "Connect";

    public string selectChannelFor       = "Select a channel for ";
    public string noChannelSelected      = "No channel is selected";

    /// <summary>
    /// Maps a single channel flag to its display name. None, combined flags or any other value give
    /// an empty string.
    /// </summary>
    public string GetChannel(ProntoLib.BrailleDisplayMode.Channels channel)
    {
      switch (channel)
      {
        case ProntoLib.BrailleDisplayMode.Channels.USB:
          return usb;
        case ProntoLib.BrailleDisplayMode.Channels.Bluetooth1:
          return bt1;
        case ProntoLib.BrailleDisplayMode.Channels.Bluetooth2:
          return bt2;
        case ProntoLib.BrailleDisplayMode.Channels.Bluetooth3:
          return bt3;
        case ProntoLib.BrailleDisplayMode.Channels.Bluetooth4:
          return bt4;
        default:
          return string.Empty;
      }
    }
  }
  #endregion Embedded_classes
}
