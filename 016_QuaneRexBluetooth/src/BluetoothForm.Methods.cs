/*
 * Drives a Bluetooth settings window: a checkbox switches the radio on and off, a list shows
 * nearby devices with trusted ones first, and buttons scan, pair, unpair and show the local name
 * and address. The constructor wires the form to AppManager and FormReader events and to the
 * static ProntoLib.Bluetooth events. Every Bluetooth state change goes through updateBtStatus,
 * which resets the controls. Long operations run inside StatusBox dialogs whose work-done checks
 * poll shared flags (isBtTurningOn, isDiscoverDevicesRunning, isPairInProgress), and the Bluetooth
 * event handlers clear those flags. A 30-second timer is enabled on activation and disabled on
 * deactivation, and starts one background discovery each time it is enabled.
 */
using System;
using System.Text;
using Pronto.StandardDialogs;

namespace QuaneRexBluetooth
{
	public partial class BluetoothForm : System.Windows.Forms.Form
	{
		Pronto.AppManager	oMgr;
		Pronto.FormReader	oFr;

		public BluetoothForm()
		{
			// Reset so the next list announcement is spoken; see oFr_ON_SpeechOut.
			lastStringRead = String.Empty;
			InitializeComponent();

			// init quaneRexDK objects
			#region quaneRexDK

			// create AppManager
			oMgr = new Pronto.AppManager(this);

			// create FormReader
			oFr = new Pronto.FormReader(this, false);

			// assing buttons to enter/escape keys
			oFr.SetDefaultButton(btnOK);
			// Both Enter (default) and Escape (cancel) map to btnOK, whose click handler only
			// hides the form.
			oFr.SetCancelButton(btnOK);

			// add menu and specify connected event
			oMgr.AddMenuItem("Bluetooth", Pronto.AppManager.MenuSection.main, 1000);

			// localize
			oFr.LocalizeControls("bluetoothAppPronto.xml", "mainform");

			// get strings from xml
			oFr.LocalizeStrings(BluetoothForm.options.localizationStrings, "bluetoothAppPronto.xml", "strings");

			oFr.ON_SpeechOut += new Pronto.FormReader.ON_SpeechOutEventHandler(oFr_ON_SpeechOut);

			// manage events
			oMgr.On_MenuItemClick += new Pronto.AppManager.On_MenuItemClickEventHandler(oMgr_On_MenuItemClick);

			// manage events
			oFr.ON_MenuClosed += new Pronto.FormReader.ON_MenuClosedEventHandler(oFr_ON_MenuClosed);
			// Records whether Bluetooth was up before a suspend, so AppManager_On_SwitchOn can
			// turn it back on.
			oMgr.On_RequestSuspend += new Pronto.AppManager.On_RequestSuspendEventHandler(oMgr_On_RequestSuspend);
			// On_SwitchOn is subscribed through the class, not the oMgr instance, so it is a
			// static event.
			Pronto.AppManager.On_SwitchOn += new Pronto.AppManager.On_SwitchOnEventHandler(AppManager_On_SwitchOn);

			#endregion

			// Auxiliary Forms
			pairDlg = new PairDlg();
			// The pairing dialog reports its answer through these two handlers, which reply to the
			// device stored in pairingCallbackDevice.
			pairDlg.okClicked += new PairDlg.OkPairEventHandler(onPairFormOk);
			pairDlg.cancelClicked += new PairDlg.CancelPairEventHandler(onPairFormCancel);

			btNameDlg = new BTNameDlg();

			// GUI event handlers
			chkBTOnOff.CheckedChanged += new System.EventHandler(chkBTOnOff_CheckStateChanged);

			// Discovery and pairing completion clear the flags that the status boxes poll.
			ProntoLib.Bluetooth.OnDiscoverDevicesComplete += new ProntoLib.Bluetooth.OnDiscoverDevicesCompleteEventHandler(Bluetooth_onDiscoverDevicesComplete);
			ProntoLib.Bluetooth.OnDeviceListChanged += new ProntoLib.Bluetooth.OnDeviceListChangedEventHandler(Bluetooth_OnDeviceListChanged);
			ProntoLib.Bluetooth.OnStateChanged += new ProntoLib.Bluetooth.OnStateChangedEventHandler(Bluetooth_OnStateChanged);
			ProntoLib.Bluetooth.OnPairingComplete += new ProntoLib.Bluetooth.OnPairingCompleteEventHandler(Bluetooth_OnPairingComplete);
			ProntoLib.Bluetooth.OnPairingRequest += new ProntoLib.Bluetooth.OnPairingRequestEventHandler(Bluetooth_OnPairingRequest);
			
			// The list is still empty here, so this disables both Pair and Unpair.
			UpdateBtnsForSelectedItem();

			// Timer for autorefresh
			this.Activated += (object o, EventArgs e) => { 
				// The timer field is read only when the event fires, after the constructor has
				// created it below.
				autoDiscoverDevicesTimer.Enabled = true;
				// isFocused gates list selection, focus moves and the pairing popups, so they
				// happen only while the user is on this form.
				this.isFocused = true;
			};
			this.Deactivate += (object o, EventArgs e) => { 
				autoDiscoverDevicesTimer.Enabled = false;
				this.isFocused = false;
			};
			
            this.autoDiscoverDevicesTimer = new System.Windows.Forms.Timer();
			// 30000 ms: a background scan starts 30 seconds after the timer is enabled.
			this.autoDiscoverDevicesTimer.Interval = 30000;
            this.autoDiscoverDevicesTimer.Tick += (object o, EventArgs e) => {
                // The timer does not start a scan while a manual discovery or a pairing status box
                // is running.
                if (!isDiscoverDevicesRunning && !isPairInProgress)
                {
                    // Bluetooth_onDiscoverDevicesComplete clears this flag when the scan ends.
                    isDiscoverDevicesRunning = true;
                    ProntoLib.Bluetooth.DiscoverDevices();
                }

                // One-shot: after each tick the timer stays off until activation, ShowMe or a
                // STACK_UP state enables it again.
                autoDiscoverDevicesTimer.Enabled = false;
            };
		}

		/// <summary>
		/// Called from the main-menu item; makes the form visible and brings the controls in line
		/// with the current Bluetooth state.
		/// </summary>
		public void ShowMe()
		{
			// First of all verify app is loaded or not
			if (!Visible)
			{
				Show();
			}

			BringToFront();
			// Custom code initialization
			if (ProntoLib.Bluetooth.State == ProntoLib.Bluetooth.BT_STATE.STACK_UP)
			{
				setChkChecked(true);
				updateRefreshButton(true);
				UpdateBTInfoButton(true);
				this.autoDiscoverDevicesTimer.Enabled = true;
				this.lsDevices.Enabled = true;

				// hasBTBeenStarted is set by a suspend with Bluetooth up; when it is not set,
				// focus starts on the on/off checkbox.
				if (!this.hasBTBeenStarted)
				{
				    this.chkBTOnOff.Focus();
				}
			}
			else
			{
				setChkChecked(false);
				// With Bluetooth down, the list is emptied and the list, Info and Scan controls
				// are disabled.
				this.lsDevices.Items.Clear();
				UpdateBTInfoButton(false);
				updateRefreshButton(false);
				this.lsDevices.Enabled = false;
				this.chkBTOnOff.Focus();
			}
			
			oFr.SetInitialFocus(chkBTOnOff);
		}

		#region private methods
		
		/// <summary>
		/// StopBusyState is called from the StatusBox completion callbacks to end this.
		/// </summary>
		private void StartBusyState(string msg)
		{
			Pronto.Braille.Busy.start(msg);
		}

		private void StopBusyState()
		{
			// Checked first, so a stop without a running busy state does nothing.
			if (Pronto.Braille.Busy.running)
			{
				Pronto.Braille.Busy.stop();
			}
		}

		/// <summary>
		/// Name and address are read in separate try blocks, so if one throws the other is still
		/// shown and the failed one shows BtOffNoDataAvailable.
		/// </summary>
		private void GetLocalDeviceBTInfo()
		{
			lastStringRead = String.Empty;

			String btNameStr = String.Empty;
			try
			{
				btNameStr = ProntoLib.Bluetooth.LocalName;
			}
			catch (Exception)
			{
				btNameStr = BluetoothForm.options.localizationStrings.BtOffNoDataAvailable;
			}

			String btAddressStr = String.Empty;
			try
			{
				btAddressStr = ProntoLib.Bluetooth.LocalAddress.ToString();
			}
			catch (Exception)
			{
				btAddressStr = BluetoothForm.options.localizationStrings.BtOffNoDataAvailable;
			}

			btNameDlg.ShowBTName(btNameStr, btAddressStr);
		}

		/// <summary>
		/// Rebuilds the list from ProntoLib.Bluetooth.Devices. Trusted devices are inserted at
		/// index 0, so they come first in reverse enumeration order: enumerating A (trusted), B, C
		/// (trusted) gives C, A, B, and untrusted ones keep their order after them.
		/// </summary>
		private void RefreshDevicesList()
		{
			BluetoothDeviceDisplayItem previousOnScreenItem = null;
			
			// After an unpair, forgetListDevice skips restoring the old selection once and is
			// reset here.
			if (!forgetListDevice)
			{
				previousOnScreenItem = this.lsDevices.SelectedItem as BluetoothDeviceDisplayItem;
			}
			else
			{
				forgetListDevice = false;
			}
			
			this.lsDevices.Items.Clear();
			
			foreach (ProntoLib.Bluetooth.BluetoothDevice newBtDevice in ProntoLib.Bluetooth.Devices.Values)
			{
			    BluetoothDeviceDisplayItem newDisplayItem = new BluetoothDeviceDisplayItem(newBtDevice);
				if (newDisplayItem.Trusted())
				{
					this.lsDevices.Items.Insert(0, newDisplayItem);
				}
			    else
				{
					this.lsDevices.Items.Add(newDisplayItem);
				}
			}
			
			// The old selection is restored, or the first item selected, only while the form is
			// focused.
			if (isFocused)
			{
				if (previousOnScreenItem != null)
			    {
			        // Any exception from restoring the selection is swallowed and the selection is
			        // left as it is.
			        try
			        {
			            this.lsDevices.SelectedItem = previousOnScreenItem;	
			        }
			        catch {}
			    }
			    else if (this.lsDevices.Items.Count > 0)
			    {
			        this.lsDevices.SelectedIndex = 0;
			    }
			}
			else 
			{
				setFocusOnDevicesList(false);
			}

			// Pair and Unpair must follow the new selection, since clearing the list dropped the
			// old one.
			UpdateBtnsForSelectedItem();
		}
        
		/// <summary>
		/// Selects the first device and moves focus to the list, or to Scan when the list is empty.
		/// Returns at once when the form is not focused, unless ignoreIsFocused is true, as after a
		/// status box or message box closes.
		/// </summary>
		private void setFocusOnDevicesList(Boolean ignoreIsFocused)
		{
			if (!isFocused && !ignoreIsFocused)
			{
				return;
			}

			// Going through -1 makes selecting index 0 a real change even when it was already 0.
			this.lsDevices.SelectedIndex = -1;
			
			
			if (this.lsDevices.Items.Count > 0)
			{
				this.lsDevices.SelectedIndex = 0;
				
				if (!this.lsDevices.Focused)
				{
					this.lsDevices.Focus();
				}
			}
			else
			{
				this.btRefresh.Focus();
			}

			UpdateBtnsForSelectedItem();
		}
		
		private void enableButtons(Boolean btPairEnabled, Boolean btUnpairEnabled)
		{
			if (btPair.Enabled != btPairEnabled)
			{
				btPair.Enabled = btPairEnabled;
			}
			
			if (btUnpair.Enabled != btUnpairEnabled)
			{
				btUnpair.Enabled = btUnpairEnabled;
			}
		}
		
		/// <summary>
		/// A trusted selection enables only Unpair, an untrusted one only Pair, and no selection
		/// disables both.
		/// </summary>
		private void UpdateBtnsForSelectedItem()
		{
			BluetoothDeviceDisplayItem selectedItem = this.lsDevices.SelectedItem as BluetoothDeviceDisplayItem;
			if (selectedItem != null)
		    {
		        if (selectedItem.Trusted())
		        {
		            enableButtons(false, true);
		        }
				else 
				{
					enableButtons(true, false);
				}
		    }
			else
			{
				enableButtons(false, false);
			}
		}
		
		private void updateRefreshButton(Boolean refreshEnabled)
		{
			if (btRefresh.Enabled != refreshEnabled)
			{
				btRefresh.Enabled = refreshEnabled;
			}
		}
		
		private void UpdateBTInfoButton(Boolean showInfo)
		{
			if (btShowBTInfo.Enabled != showInfo)
			{
				btShowBTInfo.Enabled = showInfo;
			}
		}

		private void enableOnOffChkbox(Boolean enable)
		{
			if (chkBTOnOff.Enabled != enable)
			{
				chkBTOnOff.Enabled = enable;
			}
		}

		/// <summary>
		/// Runs on every ProntoLib.Bluetooth state change. For every state the list is cleared and
		/// Scan disabled first; only STACK_UP refills the list and re-enables Scan.
		/// </summary>
		private void updateBtStatus()
		{
			this.lsDevices.Items.Clear();
			updateRefreshButton(false);
			UpdateBtnsForSelectedItem();

			switch (ProntoLib.Bluetooth.State)  
			{
				case ProntoLib.Bluetooth.BT_STATE.UNKNOWN:
				autoDiscoverDevicesTimer.Enabled = false;
				setFocusOnDevicesList(false);
				break;
				
				// isBtTurningOn keeps the switch-on status box from ToggleBTOnOff open until
				// STACK_UP clears it.
				case ProntoLib.Bluetooth.BT_STATE.TURNING_ON:
				autoDiscoverDevicesTimer.Enabled = false;
				isBtTurningOn = true;
				break;
				
				case ProntoLib.Bluetooth.BT_STATE.STACK_UP:
				isBtTurningOn = false;
				setChkChecked(true);
				updateRefreshButton(true);
				UpdateBTInfoButton(true);
				// chkBTOnOff_CheckStateChanged disabled the checkbox; within this switch only
				// STACK_UP and STACK_DOWN enable it again.
				enableOnOffChkbox(true);
				RefreshDevicesList();
				autoDiscoverDevicesTimer.Enabled = true;
				this.lsDevices.Enabled = true;

				if (this.isFocused)
				{
					this.btRefresh.Focus();
				}
				
				// Cleared once Bluetooth is up, so a later switch-on does not turn it on again
				// unless another suspend records it.
				this.hasBTBeenStarted = false;
				break;
				
				case ProntoLib.Bluetooth.BT_STATE.TURNING_OFF:
				autoDiscoverDevicesTimer.Enabled = false;
				setFocusOnDevicesList(false);
				break;
				
				case ProntoLib.Bluetooth.BT_STATE.STACK_DOWN:
				setFocusOnDevicesList(false);
				setChkChecked(false);
				enableOnOffChkbox(true);
				UpdateBTInfoButton(false);
				this.autoDiscoverDevicesTimer.Enabled = false;
				this.lsDevices.Enabled = false;

				if (!this.hasBTBeenStarted)
				{
				    this.chkBTOnOff.Focus();
				}
				break;
			}
		}
		
		/// <summary>
		/// Changes the checkbox without running chkBTOnOff_CheckStateChanged, so matching the real
		/// state does not call ToggleBTOnOff. Removing a freshly created delegate works because
		/// delegates compare by target and method.
		/// </summary>
		private void setChkChecked(Boolean check)
		{
			if (chkBTOnOff.Checked != check)
			{
				chkBTOnOff.CheckedChanged -= new System.EventHandler(this.chkBTOnOff_CheckStateChanged); // unsubscribing to the event
				chkBTOnOff.Checked = check;
				chkBTOnOff.CheckedChanged += new System.EventHandler(this.chkBTOnOff_CheckStateChanged);
			}
		}

		/// <summary>
		/// Manual scan: clears the list and starts discovery inside a status box. The box closes
		/// when Bluetooth_onDiscoverDevicesComplete clears isDiscoverDevicesRunning, and the
		/// completion in ShowStatusBox then stops the busy state and focuses the list.
		/// </summary>
		private void StartDiscoverDevices()
		{
			this.lsDevices.Items.Clear();
			this.isDiscoverDevicesRunning = true;

			ShowStatusBox(
				BluetoothForm.options.localizationStrings.LookingForDevices, 
				(Object obj) => { 
					// Search for devices
				    if (ProntoLib.Bluetooth.State == ProntoLib.Bluetooth.BT_STATE.STACK_UP)
					{
				        ProntoLib.Bluetooth.DiscoverDevices();
					}

				    StartBusyState(BluetoothForm.options.localizationStrings.LookingForDevices);
				}, 
				() => { 
			    	// When stops looking for devices, refresh the dev list.
				    return !this.isDiscoverDevicesRunning;
				}
			);
		}
		
		/// <summary>
		/// Toggle function to power on/off bluetooth, Turning on takes time until finish(determined by the bluetooth state machine) meanwhile it has to be locked
		/// until finish, also a busystate text should be displayed.
		/// </summary>
		private void ToggleBTOnOff(Boolean state)
		{
			ProntoLib.Bluetooth.BT_STATE st = ProntoLib.Bluetooth.State; // cache bluetooth State as a local var
			
			// state is the checkbox's new Checked value. Turning on while already STACK_UP, or off
			// while already STACK_DOWN, does nothing here.
			if (state)
			{
				// State = true -> user wants to switch BT On
				if (st != ProntoLib.Bluetooth.BT_STATE.STACK_UP)
				{
					String done = BluetoothForm.options.localizationStrings.PleaseWaitWhileBtTurnOn;
					
					ShowStatusBox(
						done,
						(Object obj) => { 
								ProntoLib.Bluetooth.On(); // try to switch bluetooth on
								StartBusyState(BluetoothForm.options.localizationStrings.PleaseWaitWhileBtTurnOn);
						}, 
						() => {
							// Is WorkDone?, can be finished as soon as BT is ON
							return !isBtTurningOn;
						}
					);
				}
			}
			else if (st != ProntoLib.Bluetooth.BT_STATE.STACK_DOWN)
			{
				// Switching off uses StatusBox directly, with empty texts and no completion
				// callback. It closes once the polled state reaches STACK_DOWN, and updateBtStatus
				// then sets the controls.
				StatusBox.Show(
					"", 
					"", 
					(Object obj) => {
							ProntoLib.Bluetooth.Off();
						} , 
					null, 
					() => {
  						return ProntoLib.Bluetooth.State == ProntoLib.Bluetooth.BT_STATE.STACK_DOWN;
					},
					null,
					50,
					0,
					50);

			}
		}
		
		/// <summary>
		/// Shared by discovery and switch-on: text is used for both messages and no argument is
		/// passed to doWork. The completion stops the busy state and selects the first device even
		/// if the form is not focused.
		/// </summary>
		private void ShowStatusBox(String text, StatusBox.fnDoWork doWork, StatusBox.fnStatusBox_WorkDone isWorkDone)
		{
			StatusBox.Show(
				text, 
				text,
				doWork,
				null,
				isWorkDone,
				(System.Windows.Forms.DialogResult DlgResult) => { 
					// Work Done, fist of all stop BusyState (enable braille device)
					StopBusyState();					
					setFocusOnDevicesList(true);
				},
				5000,
				0,
				500);
		}
		
		#endregion
		
		#region quaneRexDK event manager

		/// <summary>
		/// After the device switches on, the Bluetooth state is resynchronised; Bluetooth is turned
		/// on again if a suspend recorded it as up.
		/// </summary>
		void AppManager_On_SwitchOn()
		{
			ProntoLib.Bluetooth.ResyncronizeBTState();
			
			if (hasBTBeenStarted)
			{
				ProntoLib.Bluetooth.On();
			}   
		}

		/// <summary>
		/// deny is never set, so this handler does not block the suspend. The OR keeps an earlier
		/// true until STACK_UP clears it.
		/// </summary>
		void oMgr_On_RequestSuspend(ref bool deny)
		{
			hasBTBeenStarted = hasBTBeenStarted || ProntoLib.Bluetooth.State == ProntoLib.Bluetooth.BT_STATE.STACK_UP;
		}

		void oMgr_On_MenuItemClick(System.Windows.Forms.MenuItem mi)
		{
			// raised when app is chosen in the Main Tools Menu
			// Non modal show for custom app workflow
			ShowMe();
		}

		/// <summary>
		/// Suppresses repeated speech for the list: when content equals the last string read,
		/// content and label are blanked. Other controls only record their content, so moving back
		/// to the list with different content speaks it again.
		/// </summary>
		void oFr_ON_SpeechOut(Pronto.FormReader.clsControl C, ref string content, ref string label, ref Pronto.ParserControl ContentSpeechControl)
		{
			if (C.C == lsDevices)
			{
				if (lastStringRead != content)
				{
					lastStringRead = content;
				}
				else
				{
					content = String.Empty;
					label = String.Empty;
				}
			}
			else
			{
				lastStringRead = content;
			}
		}

		void oFr_ON_MenuClosed(bool manually)
		{
			// Clearing it lets the next list announcement play after a menu closes.
			lastStringRead = String.Empty;		
		}

		#endregion

		#region GUI Event Handlers

		/// <summary>
		/// Disables the checkbox until updateBtStatus reaches STACK_UP or STACK_DOWN, so it cannot
		/// be toggled again during a transition.
		/// </summary>
		private void chkBTOnOff_CheckStateChanged(object sender, EventArgs e)
		{
			lastStringRead = String.Empty;

			enableOnOffChkbox(false);
			ToggleBTOnOff(chkBTOnOff.Checked);
		}
		
		private void lsDevices_SelectedIndexChanged(object sender, EventArgs e)
		{
			UpdateBtnsForSelectedItem();
		}
		private void lsDevices_GotFocus(object sender, EventArgs e)
		{
			UpdateBtnsForSelectedItem();
			lastStringRead = String.Empty;
		}
		private void btRefresh_Click(object sender, EventArgs e)
		{
			StartDiscoverDevices();
		}
		
		/// <summary>
		/// Pairs the selected device with options.DefaultPin inside a status box.
		/// Bluetooth_OnPairingComplete stores the outcome in pairDevice and pairResult and clears
		/// isPairInProgress, which closes the box and runs the result callback below.
		/// </summary>
		private void btPair_Click(object sender, EventArgs e)
		{
			BluetoothDeviceDisplayItem selectedItem = this.lsDevices.SelectedItem as BluetoothDeviceDisplayItem;
			if (selectedItem != null)
			{
				// First of all try to pair with default pin
                System.Text.StringBuilder pairingMsg = new System.Text.StringBuilder(BluetoothForm.options.localizationStrings.PairWithDevice);
                // The message is the PairWithDevice text followed by the device name, and it
                // serves as both box messages and the busy text.
                pairingMsg.Append(selectedItem.Name());
				
				String looking = pairingMsg.ToString();
				String done = pairingMsg.ToString();

				StatusBox.Show(
					looking,
					done,
					(Object obj) => { 
						// try to pair with the last selected item
						BluetoothDeviceDisplayItem obj_DeviceItem = obj as BluetoothDeviceDisplayItem;
						if (obj_DeviceItem != null)
					    {
					        // While this is set, the timer skips auto-discovery and the pairing
					        // outcome goes to this box instead of a separate message box.
					        isPairInProgress = true;

					        enableButtons(false, false);
						    StartBusyState(pairingMsg.ToString());
							// do pairing
						    obj_DeviceItem.Pair(BluetoothForm.options.DefaultPin);
						}
					}, 
					selectedItem,
					() => { 
						// Is WorkDone?, workdone state is until not getting OnPairComplete events (return true)
						return !isPairInProgress;
					}, 
					(System.Windows.Forms.DialogResult DlgResult) => { 
						// After pairing has accomplished (OnPair received)
						
						if (pairDevice == null)
						{
							// No outcome was stored, so there is nothing to report.
							return;
						}
						
						StopBusyState();

						System.Text.StringBuilder msg = new System.Text.StringBuilder(pairDevice.Name);

						if (pairResult)
						{
							// PAIR BT SUCESS
							msg.Append(BluetoothForm.options.localizationStrings.PairSuccessful);
							Pronto.StandardDialogs.MsgBox.Show(
								msg.ToString(), 
								Pronto.StandardDialogs.MsgBox.enButtons.OK, 
								Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK,
								(System.Windows.Forms.DialogResult dlgResult)=> {
								setFocusOnDevicesList(true);
                            }
							);
						}
						else
						{
							msg.Append(BluetoothForm.options.localizationStrings.PairUnsuccessful);
							Pronto.StandardDialogs.MsgBox.Show(
								msg.ToString(), 
								Pronto.StandardDialogs.MsgBox.enButtons.OK, 
								Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK,
								(System.Windows.Forms.DialogResult dlgResult)=> {
								setFocusOnDevicesList(true);
							});
						}
						// Cleared so the next pairing starts without a leftover outcome.
						pairResult = false;
						pairDevice = null;
						// Rebuilt so the device's list position and its Pair/Unpair buttons follow
						// its new trusted state.
						RefreshDevicesList();
					},
					5000,
					0,
					500);
			}
		}
		
		private void btUnpair_Click(object sender, EventArgs e)
		{
			BluetoothDeviceDisplayItem selectedItem = this.lsDevices.SelectedItem as BluetoothDeviceDisplayItem;
			if (selectedItem != null)
			{
				selectedItem.Unpair();
				// The next RefreshDevicesList should not try to reselect the unpaired device.
				forgetListDevice = true;
				// true selects the first device even when the form is not focused.
				setFocusOnDevicesList(true);
			}
		}
		
		#endregion

		#region Pairing Requests and Events

		/// <summary>
		/// Answers the request stored by Bluetooth_OnPairingRequest with the entered PIN; the field
		/// is then cleared, so a second answer does nothing.
		/// </summary>
		private void onPairFormOk(String pin)
		{			
			if (pairingCallbackDevice == null)
			{
				return;
			}
				
			pairingCallbackDevice.AcceptPairing(pin);
			pairingCallbackDevice = null;
		}

		private void onPairFormCancel()
		{
			if (pairingCallbackDevice == null)
			{
				return;
			}
			
			pairingCallbackDevice.RefusePairing();
			pairingCallbackDevice = null;
		}

	    #endregion
		
		#region Event Handlers

		void Bluetooth_OnStateChanged()
		{
			updateBtStatus();
		}
		/// <summary>
		/// Clears the flag polled by the StartDiscoverDevices status box and checked by the timer;
		/// the list is rebuilt only if Bluetooth is still up.
		/// </summary>
		void Bluetooth_onDiscoverDevicesComplete(int DevicesInRangeCnt, int TrustedDevicesInRangeCnt)
		{
            this.isDiscoverDevicesRunning = false;

			if (ProntoLib.Bluetooth.State == ProntoLib.Bluetooth.BT_STATE.STACK_UP)
			{
				RefreshDevicesList();
			}
		}
		
		void Bluetooth_OnDeviceListChanged()
		{
			if (ProntoLib.Bluetooth.State != ProntoLib.Bluetooth.BT_STATE.STACK_UP)
			{
				return;
			}
			RefreshDevicesList();
		}
		
		/// <summary>
		/// A pairing started from btPair_Click hands its outcome to that status box. Any other
		/// pairing shows its own message, but only while the form is focused.
		/// </summary>
		void Bluetooth_OnPairingComplete(ProntoLib.Bluetooth.BluetoothDevice device, bool Result)
		{
			UpdateBtnsForSelectedItem();

			if (isPairInProgress)
			{
				pairDevice = device;
				pairResult = Result;
				isPairInProgress = false;
			}
			else
			{
				if (!isFocused)
			    {
			        return;
			    }
			    
				if (Result)
				{
					// PAIR BT SUCESS
					StringBuilder bldr = new StringBuilder(device.Name);
					bldr.Append(BluetoothForm.options.localizationStrings.PairSuccessful);	
					
					
					Pronto.StandardDialogs.MsgBox.Show(
						bldr.ToString(), 
						Pronto.StandardDialogs.MsgBox.enButtons.OK, 
						Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK,
						(System.Windows.Forms.DialogResult dlgResult)=> {
							setFocusOnDevicesList(true);
       					});
					
				}
				else
				{
					// PAIR BT FAILED
					StringBuilder bldr = new StringBuilder(device.Name);
					bldr.Append(BluetoothForm.options.localizationStrings.PairUnsuccessful);	

					Pronto.StandardDialogs.MsgBox.Show(
						bldr.ToString(), 
						Pronto.StandardDialogs.MsgBox.enButtons.OK, 
						Pronto.StandardDialogs.MsgBox.enDefaultBt.BtOK,
						(System.Windows.Forms.DialogResult dlgResult)=> {
							setFocusOnDevicesList(true);
       					});
				}
			}
		}
		
		/// <summary>
		/// Handled only while the form is focused; the device stays in pairingCallbackDevice until
		/// the dialog's OK or Cancel answers it.
		/// </summary>
		void Bluetooth_OnPairingRequest(ProntoLib.Bluetooth.BluetoothDevice device)
		{
			if (!isFocused)
			{
				return;
			}
			
			// PAIR REQUEST
			StringBuilder bldr = new StringBuilder(BluetoothForm.options.localizationStrings.AcceptPairing);
			bldr.Append(device.Name);
			bldr.Append(BluetoothForm.options.localizationStrings.EnterPin);
			
			pairingCallbackDevice = device;
			pairDlg.SetDeviceText(bldr.ToString());
			pairDlg.ShowMe();
		}
		
		#endregion

		private void btProperties_Click(object sender, EventArgs e)
		{
			GetLocalDeviceBTInfo();
		}

		/// <summary>
		/// Hides rather than closes, so ShowMe can show the same form again.
		/// </summary>
		private void btnOK_Click(object sender, EventArgs e)
		{
			Hide();
		}
	}
}
