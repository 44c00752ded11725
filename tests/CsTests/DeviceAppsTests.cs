// Tests of the device apps 016 (Bluetooth), 017 (braille display mode), 018 (braille monitor) and
// 025 (wireless), run in the program started as Notetaker does (the "Viewers" collection's start of
// Pronto.Loader.RunPronto against /Pronto), each app opened from its main menu item. The radios are the
// device stand-in's (stubs/ProntoDevice Btdrt and BrailleDisplayModeDriver, stubs/WlanConfig); their
// lists of devices and networks are written here.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace CsTests
{
	[Collection("Viewers")]
	public class DeviceAppsTests
	{
		readonly ViewerFixture p;
		const string Pronto18 = "00A0960C0D01", Vario = "00A0960C0D02", OfficePc = "001A7DDA7113";
		// networks (addresses, and Home's name) that no earlier run stored as preferred: wireless on connects a preferred one
		static readonly string Home = "Home " + Environment.TickCount % 100000, HomeMac = "0011" + (Environment.TickCount & 0x7FFFFFFF).ToString("X8"), CafeMac = "0022" + HomeMac.Substring(4);

		public DeviceAppsTests(ViewerFixture p)
		{
			this.p = p;
			string bt = Path.Combine(p.Dir, "BtDevices.txt");
			File.WriteAllText(bt, Pronto18 + " 1344 1111 Pronto 18 port=7431\n" + Vario + " 10092800 1111 Vario Ultra port=7432\n" + OfficePc + " 5898764 4321 Office PC\n");
			Environment.SetEnvironmentVariable("PRONTO_BT_DEVICES", bt);
			string wlan = Path.Combine(p.Dir, "WlanNetworks.txt");
			File.WriteAllText(wlan, Home + "|" + HomeMac + "|WPA2PSK|AESEnabled|-48|6|home-secret\nCafe Free|" + CafeMac + "|Open|WEPDisabled|-62|11|\n");
			Environment.SetEnvironmentVariable("PRONTO_WLAN_NETWORKS", wlan);
		}

		Form Open(string menuText, string formName)
		{
			p.Ui(() => p.Menu.Menu.MenuItems[0].MenuItems.Cast<MenuItem>().First(m => m.Text == menuText).PerformClick());
			Form f = p.Form(formName);
			Assert.NotNull(f);
			return f;
		}

		T Ctl<T>(Form f, string name) where T : Control { return (T)f.Controls.Find(name, true)[0]; }

		void Click(Form f, string button) { p.Ui(() => Ctl<Button>(f, button).PerformClick()); }

		/// <summary>Polls get until it gives a value. A status box shown again after a dialog closed is left inactive by
		/// the window manager here, so it says nothing and its work never starts; the device activates it, so does this.</summary>
		string Until(Func<string> get, int ms = 25000)
		{
			return ViewerFixture.Wait(() =>
			{
				p.Ui(() => { Form sb = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Name == "StatusBox" && f.Visible); if (sb != null && Form.ActiveForm != sb) sb.Activate(); });
				return get();
			}, ms);
		}

		static string MessageText(string part)
		{
			return Application.OpenForms.Cast<Form>().Where(f => f.GetType().Name == "MsgBox" && f.Visible).SelectMany(f => f.Controls.Cast<Control>()).Select(c => c.Text).FirstOrDefault(t => t.Contains(part));
		}

		/// <summary>Waits for an item; the wireless list is emptied after each connection until its next scan.</summary>
		string WaitItem(Form f, string list, string part)
		{
			return Until(() => p.Ui(() => Ctl<ListBox>(f, list).Items.Cast<object>().Select(o => o.ToString()).FirstOrDefault(t => t.Contains(part))), 60000);
		}

		void Select(Form f, string list, string part)
		{
			Assert.NotNull(WaitItem(f, list, part));
			p.Ui(() => { var l = Ctl<ListBox>(f, list); l.SelectedIndex = l.Items.Cast<object>().ToList().FindIndex(o => o.ToString().Contains(part)); });
		}

		/// <summary>Waits for the message box showing part and answers it with the button named answer.</summary>
		void CloseMessage(string part, string answer = "OK")
		{
			Assert.NotNull(Until(() => p.Ui(() => MessageText(part))));
			p.Answer(answer);
		}

		static void BluetoothUp(ViewerFixture p)
		{
			p.Ui(() => ProntoLib.Bluetooth.On());
			Assert.NotNull(ViewerFixture.Wait(() => ProntoLib.Bluetooth.State == ProntoLib.Bluetooth.BT_STATE.STACK_UP ? "" : null));
		}

		Form TurnBluetoothOn()
		{
			Form bt = Open("Bluetooth", "BluetoothForm");
			p.Ui(() => Ctl<CheckBox>(bt, "chkBTOnOff").Checked = true); // as the toggle key does (FormReader sets Checked)
			Assert.NotNull(ViewerFixture.Wait(() => ProntoLib.Bluetooth.State == ProntoLib.Bluetooth.BT_STATE.STACK_UP ? "" : null, 20000));
			return bt;
		}

		[Fact]
		public void Bluetooth_ScanPairsWithTheRightPinOnly_AndUnpairs()
		{
			Form bt = TurnBluetoothOn();
			Click(bt, "btRefresh");
			Assert.NotNull(WaitItem(bt, "lsDevices", "Office PC in range"));
			Select(bt, "lsDevices", "Pronto 18 in range");
			Click(bt, "btPair");
			CloseMessage("Pronto 18 paired successful");
			Assert.NotNull(WaitItem(bt, "lsDevices", "Pronto 18 in range, trusted"));
			Assert.Contains("addr=\"" + Pronto18 + "\"", File.ReadAllText("/Pronto/User/BT.XML"));
			Select(bt, "lsDevices", "Office PC");
			Click(bt, "btPair");
			CloseMessage("Office PC not paired");
			Select(bt, "lsDevices", "Pronto 18");
			Click(bt, "btUnpair");
			Assert.NotNull(WaitItem(bt, "lsDevices", "Pronto 18 in range"));
			Assert.NotNull(ViewerFixture.Wait(() => File.ReadAllText("/Pronto/User/BT.XML").Contains(Pronto18) ? null : ""));
		}
	
		[Fact]
		public void Wireless_ScanListsBySignal_OpenNetworkConnects_WrongKeyIsRefused()
		{
			Form w = Open("Wireless configurator", "ProntoWirelessForm");
			p.Ui(() => Ctl<CheckBox>(w, "chkToggleWireless").CheckState = CheckState.Checked);
			Assert.NotNull(WaitItem(w, "lstAPs", "Cafe Free"));
			var names = p.Ui(() => Ctl<ListBox>(w, "lstAPs").Items.Cast<object>().Select(o => o.ToString()).ToList());
			Assert.True(names.FindIndex(n => n.Contains(Home)) < names.FindIndex(n => n.Contains("Cafe Free")), string.Join("; ", names)); // by signal
			Select(w, "lstAPs", "Cafe Free");
			Click(w, "btnConnect"); // open and unencrypted: no dialog
			CloseMessage("Cafe Free connected."); // answered, as the user does: the box may wait for its speech to end
			Assert.Equal("Cafe Free", ProntoLib.WLAN.Connected.SSID);
			Select(w, "lstAPs", Home);
			Click(w, "btnConnect");
			Form d = p.Form("DlgConnect"); // asks for the key only
			p.Ui(() => Ctl<TextBox>(d, "txtKey").Text = "wrong-key");
			Click(d, "btnOK");
			CloseMessage("Bad encryption key for network " + Home, "no");
		}

		[Fact]
		public void Wireless_InfoShowsTheNetwork_AndOkGoesBackToTheList()
		{
			Form w = Open("Wireless configurator", "ProntoWirelessForm");
			p.Ui(() => Ctl<CheckBox>(w, "chkToggleWireless").CheckState = CheckState.Checked);
			for (int i = 0; i < 2; i++) // opened again, it shows the network again and closes again
			{
				Select(w, "lstAPs", "Cafe Free");
				p.Ui(() => { Button info = Ctl<Button>(w, "btnInfo"); info.Focus(); info.PerformClick(); });
				Form d = p.Form("DlgInfo");
				Assert.NotNull(WaitItem(d, "lstNetInfo", "SSID: Cafe Free"));
				long start = new FileInfo(ProntoDevice.DeviceLog.Path).Length;
				Click(d, "btnOK");
				Assert.NotNull(Until(() => LogSince(start).Contains("SPEECH list Available Networks") ? "" : null));
				Assert.False(p.Ui(() => d.Visible));
			}
		}

		/// <summary>What the device log got from the given length on.</summary>
		internal static string LogSince(long start)
		{
			using (var s = new FileStream(ProntoDevice.DeviceLog.Path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
			{
				s.Seek(start, SeekOrigin.Begin);
				return new StreamReader(s).ReadToEnd();
			}
		}

		[Fact]
		public void BrailleMonitor_ListsPairedDisplays_ShowsWhatTheDeviceSends_AndNoticesTheDrop()
		{
			BluetoothUp(p);
			File.WriteAllText("/Pronto/User/BT.XML", "<BT_CONFIG><TRUSTED_DEVICES><BTD name=\"Pronto 18\" addr=\"" + Pronto18 + "\" cod=\"1344\" />"
				+ "<BTD name=\"Office PC\" addr=\"" + OfficePc + "\" cod=\"5898764\" /><BTD name=\"\" addr=\"" + Vario + "\" cod=\"10092800\" /></TRUSTED_DEVICES></BT_CONFIG>");
			var device = new TcpListener(IPAddress.Loopback, 7431);
			device.Start();
			try
			{
				Form m = Open("Braille monitor", "FormBrailleMonitor");
				Assert.Equal("ListBoxPairedDevices", p.Ui(() => m.ActiveControl.Name)); // its Load focuses the list
				Click(m, "ButtonRefresh");
				Assert.NotNull(WaitItem(m, "ListBoxPairedDevices", Vario));
				Assert.Equal(new[] { "Pronto 18", Vario }, p.Ui(() => Ctl<ListBox>(m, "ListBoxPairedDevices").Items.Cast<object>().Select(o => o.ToString()).ToArray()));
				Select(m, "ListBoxPairedDevices", "Pronto 18");
				Click(m, "ButtonConnect");
				using (Socket link = device.AcceptSocket())
				{
					Assert.Contains("[Connected]", p.Ui(() => m.Text));
					// cells 40; B1+B3, released; joystick up; dots 1-2-5 and 1-3, the block split inside its length bytes
					foreach (byte[] chunk in new[] { new byte[] { 27, 1, 40, 27, 0x33, 0, 5 }, new byte[] { 27, 0x33, 0, 0, 27, 0x34, 1, 27, 3, 0 }, new byte[] { 2, 0x13, 0x05 } })
					{
						link.Send(chunk);
						Thread.Sleep(300);
					}
					Assert.NotNull(WaitItem(m, "ListBoxEvents", "Cells count 40"));
					Assert.NotNull(WaitItem(m, "ListBoxEvents", "Braille key B1 B3"));
					Assert.NotNull(WaitItem(m, "ListBoxEvents", "All braille keys released"));
					Assert.NotNull(WaitItem(m, "ListBoxEvents", "Joystick up"));
					Assert.NotNull(WaitItem(m, "ListBoxEvents", "Dots received"));
					Assert.Equal("\u2813\u2805", p.Ui(() => Ctl<TextBox>(m, "TextBoxDotsReceived").Text));
					// blocks ending in an ESC data byte, the next block in the same chunk: cells 27 (sent once), sensor 27 (doubled)
					link.Send(new byte[] { 27, 1, 27, 27, 0x27, 27, 27, 27, 0x34, 8 });
					Assert.NotNull(WaitItem(m, "ListBoxEvents", "Joystick right"));
					Assert.NotNull(WaitItem(m, "ListBoxEvents", "Cells count 27"));
					Assert.NotNull(WaitItem(m, "ListBoxEvents", "Sensor key 27"));
				}
				Assert.NotNull(WaitItem(m, "ListBoxEvents", "Device disconnected"));
				Assert.Contains("[Disconnected]", p.Ui(() => m.Text));
			}
			finally { device.Stop(); }
		}
	
		[Fact]
		public void BrailleDisplayMode_StartsOnThePickedChannel_ShowsBatteryAndTime_StopsWhenTheHostLeaves()
		{
			BluetoothUp(p);
			Form b = Open("Braille Display Mode", "BrlApp");
			Assert.Equal("btStart", p.Ui(() => b.ActiveControl.Name)); // first in tab order, not the read-only Info box above it
			Click(b, "btStart");
			CloseMessage("No channels are connected.");
			ProntoDevice.DeviceEvents.Run("bdm connect usb");
			ProntoDevice.DeviceEvents.Run("bdm connect " + Vario);
			var both = ProntoLib.BrailleDisplayMode.Channels.USB | ProntoLib.BrailleDisplayMode.Channels.Bluetooth1;
			Assert.NotNull(ViewerFixture.Wait(() => ProntoLib.BrailleDisplayMode.ConnectedChannels == both ? "" : null));
			Click(b, "btStart");
			Form s = p.Form("SwitchForm"); // two hosts: the picker
			Assert.NotNull(s);
			Assert.NotNull(WaitItem(s, "lstConnections", "Bluetooth 1"));
			Select(s, "lstConnections", "USB");
			Click(s, "btnOK");
			Assert.Equal("Braille display mode started on USB", p.WaitText(b, "tbInfo", "started"));
			Assert.Equal(ProntoLib.BrailleDisplayMode.Channels.USB, ProntoLib.BrailleDisplayMode.FocusChannel);
			ProntoDevice.DeviceEvents.Run("bdm shortcut none");
			CloseMessage("100% trickle charge"); // battery and time; the mode then starts again
			Assert.NotNull(ViewerFixture.Wait(() => ProntoLib.BrailleDisplayMode.Running ? "" : null));
			ProntoDevice.DeviceEvents.Run("bdm disconnect usb");
			Assert.NotNull(Until(() => p.Ui(() => MessageText("Braille display mode stopped."))));
			Assert.NotNull(ViewerFixture.Wait(() => p.Ui(() => b.Visible) ? null : ""));
			p.Ui(() => ProntoLib.Bluetooth.Off()); // B4+S2 turns it on, then starts on the host's channel and says so
			Assert.NotNull(ViewerFixture.Wait(() => ProntoLib.Bluetooth.State == ProntoLib.Bluetooth.BT_STATE.STACK_DOWN ? "" : null));
			long start = new FileInfo(ProntoDevice.DeviceLog.Path).Length;
			ProntoDevice.DeviceKeys.RunLine("dots 4 S2");
			Assert.NotNull(Until(() => LogSince(start).Contains("SPEECH Braille display mode started on") ? "" : null));
			ProntoDevice.DeviceEvents.Run("bdm disconnect " + Vario);
		}
	}
}
