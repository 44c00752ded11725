/*
 * Holds the settings of a dial-up connection, a RASENTRY copy that b2 loads from the phonebook,
 * and a bitmask of dial flags edited through the named options in c9. Each public action goes to
 * the base class as an operation number through cv. A message window made in Initialize passes
 * dial progress to km, which reports it through kj and, on failure, hangs up dialHandle and marks
 * the state settled while locked on base.s. ae runs operation 2 before base cleanup whenever
 * either handle is non-zero.
 */
using System;
using System.Threading;
using nsoftware.core.j2cs;
using nsoftware.Sys.Internal.Private;
namespace nsoftware.core
{
	internal class ipw61bv : ipw61b6
	{
		private string settingB;
		private string settingC;
		private string settingD;
		private string settingE;
		private string entryName;
		private string settingG;
		private string settingH;
		/// <summary>
		/// Both handles are checked by ae; km hangs up dialHandle and zeroes it, so that later
		/// check skips it.
		/// </summary>
		private IntPtr connectionHandle;
		private IntPtr dialHandle;
		private ipw61e4 owner;
		private int state = 0;
		/// <summary>
		/// Bits set and cleared by AccessFlag from the options in c9; Initialize starts it at 1, so
		/// the RasDialExtFlags bit begins set.
		/// </summary>
		private uint dialFlags = 0u;
		private bool interactiveDial = false;
		private ipw61dn messageWindow = null;
		private string networkGuid = "";
		private RASENTRY entry;
		/// <summary>
		/// Set true by km once the state is 8192 or 8193, or when a dial fails.
		/// </summary>
		private bool stateSettled = true;
		private bool allowEntryOverride = false;
		internal ipw61bv(object events, object parent) : base(parent)
		{
			if (events is ipw61e4)
			{
				this.owner = (ipw61e4)events;
			}
			this.Initialize();
		}
		/// <summary>
		/// Queries return ipw61bp.d followed by True only if every bit of flag is set; other calls
		/// set or clear those bits. With dialFlags 1 and flag 4, a query ends in "False", a set
		/// makes it 5 and a clear leaves 1.
		/// </summary>
		private ipw61s AccessFlag(ipw61en option, uint flag)
		{
			ipw61s result = ipw61bp.d;
			if (option.b())
			{
				result = ipw61s.e(ipw61s.c(result) + ((this.dialFlags & flag) == flag));
			}
			else if (option.e())
			{
				this.dialFlags |= flag;
			}
			else
			{
				this.dialFlags &= ~flag;
			}
			return result;
		}
		/// <summary>
		/// Options are matched by name in order; the named flag options map to bits 1, 2, 4, 8, 16,
		/// 32 and 1024 of dialFlags, and names not listed here go to the base class.
		/// </summary>
		protected internal override ipw61s c9(ipw61en option)
		{
			ipw61s result;
			if (option.a(ipw61s.e("InteractiveDial")))
			{
				if (option.b())
				{
					result = ipw61s.l(ipw61bp.d, ipw61s.e(this.interactiveDial ? "True" : "False"));
					return result;
				}
				this.interactiveDial = option.e();
			}
			else if (option.a(ipw61s.e("AllowEntryOverride")))
			{
				if (option.b())
				{
					result = ipw61s.e(ipw61s.c(ipw61bp.d) + this.allowEntryOverride);
					return result;
				}
				this.allowEntryOverride = option.e();
			}
			else
			{
				if (option.a(ipw61s.e("RasDialExtFlags")))
				{
					result = this.AccessFlag(option, 1u);
					return result;
				}
				if (option.a(ipw61s.e("PausedStates")))
				{
					result = this.AccessFlag(option, 2u);
					return result;
				}
				if (option.a(ipw61s.e("IgnoreModemSpeaker")))
				{
					result = this.AccessFlag(option, 4u);
					return result;
				}
				if (option.a(ipw61s.e("SetModemSpeaker")))
				{
					result = this.AccessFlag(option, 8u);
					return result;
				}
				if (option.a(ipw61s.e("IgnoreSoftwareCompression")))
				{
					result = this.AccessFlag(option, 16u);
					return result;
				}
				if (option.a(ipw61s.e("SetSoftwareCompression")))
				{
					result = this.AccessFlag(option, 32u);
					return result;
				}
				if (option.a(ipw61s.e("PauseOnScript")))
				{
					result = this.AccessFlag(option, 1024u);
					return result;
				}
				if (option.a(ipw61s.e("NetworkGuid")))
				{
					if (option.b())
					{
						result = ipw61s.e(this.networkGuid);
						return result;
					}
					// Stored as given, with no format check.
					this.networkGuid = ipw61s.c(option.d());
				}
				else
				{
					result = base.c9(option);
					return result;
				}
			}
			// Setters of the three stored values fall through to here and return ipw61bp.d.
			result = ipw61bp.d;
			return result;
		}
		/// <summary>
		/// Every public action below reaches the base class through here: ew 0, en 1, ek 2, ei 3,
		/// ez 4, es 5, eb 6, ep 7.
		/// </summary>
		internal void cv(int operation)
		{
			base.cu(operation);
		}
		internal string ex()
		{
			string result = this.settingB;
			return result;
		}
		internal void cd(string value)
		{
			// Null is stored as an empty string, so after Initialize these string getters never
			// return null.
			this.settingB = ((value != null) ? value : "");
		}
		internal string eo()
		{
			string result = this.settingC;
			return result;
		}
		internal void cb(string value)
		{
			this.settingC = ((value != null) ? value : "");
		}
		/// <summary>
		/// Device and phone fields are read from and written straight into the entry copy, so a
		/// later b2 call that reloads the entry discards them.
		/// </summary>
		internal string et()
		{
			string result = this.entry.szDeviceName;
			return result;
		}
		internal void b6(string value)
		{
			this.entry.szDeviceName = value;
		}
		internal string ed()
		{
			string result = this.entry.szDeviceType;
			return result;
		}
		internal void b1(string value)
		{
			this.entry.szDeviceType = value;
		}
		/// <summary>
		/// Address fields pass through FormatAddress and ParseAddress, so an unset address reads as
		/// an empty string.
		/// </summary>
		internal string eu()
		{
			string result = this.FormatAddress(this.entry.ipaddrDns);
			return result;
		}
		internal void ca(string value)
		{
			this.entry.ipaddrDns = this.ParseAddress(value);
		}
		internal string ee()
		{
			string result = this.FormatAddress(this.entry.ipaddr);
			return result;
		}
		internal void b5(string value)
		{
			this.entry.ipaddr = this.ParseAddress(value);
		}
		internal string el()
		{
			string result = this.entry.szLocalPhoneNumber;
			return result;
		}
		internal void b7(string value)
		{
			this.entry.szLocalPhoneNumber = value;
		}
		internal string ev()
		{
			string result = this.FormatAddress(this.entry.ipaddrWins);
			return result;
		}
		internal void b4(string value)
		{
			this.entry.ipaddrWins = this.ParseAddress(value);
		}
		internal object em()
		{
			object result = this.connectionHandle;
			return result;
		}
		/// <summary>
		/// The object is unboxed to IntPtr; any other type throws InvalidCastException.
		/// </summary>
		internal void f(object handle)
		{
			this.connectionHandle = (IntPtr)handle;
		}
		/// <summary>
		/// True while state is 0, the value Initialize gives it.
		/// </summary>
		internal bool ec()
		{
			bool result = this.state == 0;
			return result;
		}
		internal string ej()
		{
			string result = this.settingD;
			return result;
		}
		internal void b9(string value)
		{
			this.settingD = ((value != null) ? value : "");
		}
		internal string eg()
		{
			string result = this.settingE;
			return result;
		}
		internal void b8(string value)
		{
			this.settingE = ((value != null) ? value : "");
		}
		internal string er()
		{
			string result = this.entryName;
			return result;
		}
		/// <summary>
		/// Names longer than 19 characters are cut, so a 23-character name keeps its first 19. An
		/// empty name resets the entry and reads the properties for an empty entry name. Any other
		/// name is first probed into a throwaway RASENTRY, and the entry is reset and reloaded only
		/// when the probe returns 0 or 603; otherwise the previous entry stays.
		/// </summary>
		internal void b2(string name)
		{
			this.entryName = ((name != null) ? name.Substring(0, Math.Min(19, name.Length)) : "");
			if (this.entryName.Length == 0)
			{
				this.ResetEntry();
				int size = this.entry.dwSize;
				int status = (int)Ras.RasGetEntryProperties(null, "", (IntPtr)this.entry, ref size, 0, 0);
				// On 603 the call is repeated once, with the size the first call wrote back
				// through size.
				if (status == 603)
				{
					status = (int)Ras.RasGetEntryProperties(null, "", (IntPtr)this.entry, ref size, 0, 0);
				}
			}
			else
			{
				RASENTRY probe = new RASENTRY();
				int size = probe.dwSize;
				int status = (int)Ras.RasGetEntryProperties(this.GetPhonebookPath(), this.entryName, (IntPtr)probe, ref size, 0, 0);
				if (status == 603 || status == 0)
				{
					this.ResetEntry();
					// size carries whatever the probe wrote back, and the same variable serves the
					// retry below.
					status = (int)Ras.RasGetEntryProperties(this.GetPhonebookPath(), this.entryName, (IntPtr)this.entry, ref size, 0, 0);
					if (status == 603)
					{
						status = (int)Ras.RasGetEntryProperties(this.GetPhonebookPath(), this.entryName, (IntPtr)this.entry, ref size, 0, 0);
					}
				}
			}
		}
		internal string eq()
		{
			string result = this.settingG;
			return result;
		}
		internal void cc(string value)
		{
			this.settingG = ((value != null) ? value : "");
		}
		internal bool eh()
		{
			bool result = true;
			return result;
		}
		internal string ey()
		{
			string result = this.settingH;
			return result;
		}
		internal void b3(string value)
		{
			this.settingH = ((value != null) ? value : "");
		}
		public void ew()
		{
			this.cv(0);
		}
		public void en()
		{
			this.cv(1);
		}
		public void eb()
		{
			this.cv(6);
		}
		public void ep()
		{
			this.cv(7);
		}
		public void ek()
		{
			this.cv(2);
		}
		public void ez()
		{
			this.cv(4);
		}
		public void es()
		{
			this.cv(5);
		}
		public void ei()
		{
			this.cv(3);
		}
		/// <summary>
		/// Runs operation 1 with interactiveDial forced on; the finally restores the caller's
		/// setting even when cv throws.
		/// </summary>
		public void ef()
		{
			bool previous = this.interactiveDial;
			try
			{
				this.interactiveDial = true;
				this.cv(1);
			}
			finally
			{
				this.interactiveDial = previous;
			}
		}
		internal override void ae(bool force)
		{
			if (this.dialHandle != IntPtr.Zero || this.connectionHandle != IntPtr.Zero)
			{
				this.ek();
			}
			base.ae(force);
		}
		/// <summary>
		/// Called from the constructor; the null check keeps one message window if it runs again.
		/// </summary>
		private void Initialize()
		{
			this.state = 0;
			this.settingB = "";
			this.settingC = "";
			this.settingD = "";
			this.settingE = "";
			this.entryName = "";
			this.settingG = "";
			this.settingH = "";
			this.dialFlags = 1u;
			this.interactiveDial = false;
			this.ResetEntry();
			if (this.messageWindow == null)
			{
				this.messageWindow = new ipw61dn(this);
			}
		}
		private void ResetEntry()
		{
			this.entry = new RASENTRY();
		}
		/// <summary>
		/// Only message 52429 is handled. The state is first reported through kj and then judged:
		/// 4096–4099 and 601–801 count as failure, 8192 and 8193 only mark the state settled, and
		/// states up to 17 never fail by themselves. Any non-zero error also fails, so state 3 with
		/// error 5 still hangs up.
		/// </summary>
		internal void km(int message, int connectionState, int error)
		{
			object syncRoot;
			Monitor.Enter(syncRoot = base.s);
			try
			{
				if (message == 52429)
				{
					string stateDescription = this.DescribeState((RASCONNSTATE)connectionState);
					string errorDescription = ipw61bt.d(error);
					this.kj(connectionState, error, ipw61s.e(stateDescription), ipw61s.e(errorDescription));
					bool failed = false;
					if (connectionState > 17)
					{
						switch (connectionState)
						{
						case 4096:
						case 4097:
						case 4098:
						case 4099:
							failed = true;
							break;
						case 8192:
						case 8193:
							this.stateSettled = true;
							break;
						default:
							if (connectionState > 600 && connectionState <= 801)
							{
								failed = true;
							}
							break;
						}
					}
					if (failed || error != 0)
					{
						// Zeroing dialHandle after hanging up keeps ae from acting on it again.
						Ras.RasHangUp(this.dialHandle);
						this.dialHandle = IntPtr.Zero;
						this.stateSettled = true;
					}
				}
			}
			finally
			{
				Monitor.Exit(syncRoot);
			}
		}
		/// <summary>
		/// Null is passed to RasGetEntryProperties as the phonebook, which the RAS API reads as the
		/// default phonebook.
		/// </summary>
		private string GetPhonebookPath()
		{
			string result = null;
			return result;
		}
		/// <summary>
		/// Values without a case, including unknown numbers, get "no description available".
		/// </summary>
		private string DescribeState(RASCONNSTATE connectionState)
		{
			string result;
			switch (connectionState)
			{
			case RASCONNSTATE.RASCS_OpenPort:
				result = "open port";
				break;
			case RASCONNSTATE.RASCS_PortOpened:
				result = "port opened";
				break;
			case RASCONNSTATE.RASCS_ConnectDevice:
				result = "connect device";
				break;
			case RASCONNSTATE.RASCS_DeviceConnected:
				result = "device connected";
				break;
			case RASCONNSTATE.RASCS_AllDevicesConnected:
				result = "all devices connected";
				break;
			case RASCONNSTATE.RASCS_Authenticate:
				result = "authenticate";
				break;
			case RASCONNSTATE.RASCS_AuthNotify:
				result = "authenticate: notify";
				break;
			case RASCONNSTATE.RASCS_AuthRetry:
				result = "authentication: retry";
				break;
			case RASCONNSTATE.RASCS_AuthCallback:
				result = "authentication: callback";
				break;
			case RASCONNSTATE.RASCS_AuthChangePassword:
				result = "authentication: change password";
				break;
			case RASCONNSTATE.RASCS_AuthProject:
				result = "authentication: project";
				break;
			case RASCONNSTATE.RASCS_AuthLinkSpeed:
				result = "authentication: link speed";
				break;
			case RASCONNSTATE.RASCS_AuthAck:
				result = "authentication: acknowledge";
				break;
			case RASCONNSTATE.RASCS_ReAuthenticate:
				result = "reauthentication";
				break;
			case RASCONNSTATE.RASCS_Authenticated:
				result = "authenticated";
				break;
			case RASCONNSTATE.RASCS_PrepareForCallback:
				result = "prepare for callback";
				break;
			case RASCONNSTATE.RASCS_WaitForModemReset:
				result = "wait for modem reset";
				break;
			case RASCONNSTATE.RASCS_WaitForCallback:
				result = "wait for modem callback";
				break;
			case RASCONNSTATE.RASCS_Projected:
				result = "projected";
				break;
			case RASCONNSTATE.RASCS_Interactive:
				result = "interactive";
				break;
			case RASCONNSTATE.RASCS_RetryAuthentication:
				result = "retry authentication";
				break;
			case RASCONNSTATE.RASCS_CallbackSetByCaller:
				result = "callback set by Caller";
				break;
			case RASCONNSTATE.RASCS_PasswordExpired:
				result = "password expired";
				break;
			case RASCONNSTATE.RASCS_Connected:
				result = "connected";
				break;
			case RASCONNSTATE.RASCS_Disconnected:
				result = "disconnected";
				break;
			default:
				result = "no description available";
				break;
			}
			return result;
		}
		private string FormatAddress(int address)
		{
			byte[] bytes = BitConverter.GetBytes(address);
			string result;
			if (bytes[0] == 0 && bytes[1] == 0 && bytes[2] == 0 && bytes[3] == 0)
			{
				result = "";
			}
			else
			{
				result = string.Format("{0}.{1}.{2}.{3}", new object[]
				{
					bytes[0],
					bytes[1],
					bytes[2],
					bytes[3]
				});
			}
			return result;
		}
		/// <summary>
		/// A string without exactly four dot-separated parts gives 0, which FormatAddress shows as
		/// empty; a part outside 0–255 makes byte.Parse throw.
		/// </summary>
		private int ParseAddress(string address)
		{
			string text = address;
			char[] separator = new char[]
			{
				'.'
			};
			string[] parts = text.Split(separator);
			byte[] value = new byte[4];
			int result;
			if (parts.Length != 4)
			{
				result = BitConverter.ToInt32(value, 0);
			}
			else
			{
				value[0] = byte.Parse(parts[0]);
				value[1] = byte.Parse(parts[1]);
				value[2] = byte.Parse(parts[2]);
				value[3] = byte.Parse(parts[3]);
				result = BitConverter.ToInt32(value, 0);
			}
			return result;
		}
		/// <summary>
		/// The event methods do nothing when the events object given to the constructor was not an
		/// ipw61e4.
		/// </summary>
		public void kl(object item, ipw61s first, ipw61s second, ipw61s third, ipw61s fourth)
		{
			if (this.owner != null)
			{
				this.owner.cv(item, first, second, third, fourth);
			}
		}
		public void hn(ipw61s name, ipw61s value)
		{
			if (this.owner != null)
			{
				this.owner.cv(name, value);
			}
		}
		public void o(ipw61s message)
		{
			if (this.owner != null)
			{
				this.owner.cv(message);
			}
		}
		public void kj(int connectionState, int error, ipw61s stateDescription, ipw61s errorDescription)
		{
			if (this.owner != null)
			{
				this.owner.cv(connectionState, error, stateDescription, errorDescription);
			}
		}
	}
}
