/*
 * Declares Windows interop shapes: GUID and LUID layouts, IP Helper size limits and type codes,
 * RAS dial callback delegates, connection states, entry flags, a dial-dialog structure, and
 * registry key dispositions. Each name and value mirrors a Windows SDK constant or struct of the
 * same name, so renumbering a value or reordering a field would break any native call that passes
 * them. Every type except KeyDisposition carries EditorBrowsable(Never), which hides it from
 * IntelliSense.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Windows.Forms;

namespace nsoftware.Sys.Internal.Private
{
	/// <summary>
	/// A 16-byte GUID made of 4, 2 and 2 bytes followed by eight single bytes in GUIDData. C#
	/// structs are sequential by default, so the field order is the memory order.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public struct GUID
	{
		public Int32 Data1;
		public Int16 Data2;
		public Int16 Data3;
		public GUIDData Data8;
	}

	/// <summary>
	/// The last eight GUID bytes are held as separate byte fields rather than an array, so the
	/// struct stays blittable without a marshaling attribute.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public struct GUIDData
	{
		public byte head;
		public byte byte1;
		public byte byte2;
		public byte byte3;
		public byte byte4;
		public byte byte5;
		public byte byte6;
		public byte byte7;
	}

	/// <summary>
	/// IP Helper buffer limits. MAX_ADAPTER_NAME (128) and MAX_ADAPTER_NAME_LENGTH (256) are
	/// distinct values. Cast a member to int before using it as an array length.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum IPHLPAPIFieldSizes
	{
		MAX_ADAPTER_DESCRIPTION_LENGTH = 128,
		MAX_ADAPTER_NAME_LENGTH = 256,
		MAX_ADAPTER_ADDRESS_LENGTH = 8,
		DEFAULT_MINIMUM_ENTITIES = 32,
		MAX_HOSTNAME_LEN = 128,
		MAX_DOMAIN_NAME_LEN = 128,
		MAX_SCOPE_ID_LEN = 256,
		MAX_ADAPTER_NAME = 128
	}

	/// <summary>
	/// Interface type codes, e.g. 6 for Ethernet and 24 for loopback. Casting a raw integer can
	/// still yield a code that is not listed here.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum AdapterTypes
	{
		MIB_IF_TYPE_OTHER = 1,
		MIB_IF_TYPE_ETHERNET = 6,
		MIB_IF_TYPE_TOKENRING = 9,
		MIB_IF_TYPE_FDDI = 15,
		MIB_IF_TYPE_PPP = 23,
		MIB_IF_TYPE_LOOPBACK = 24,
		MIB_IF_TYPE_SLIP = 28
	}

	/// <summary>
	/// Node types given as single bits: 1, 2, 4 and 8.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum NodeTypes
	{
		BROADCAST_NODETYPE = 1,
		PEER_TO_PEER_NODETYPE = 2,
		MIXED_NODETYPE = 4,
		HYBRID_NODETYPE = 8
	}

	/// <summary>
	/// An 8-byte identifier split into two private 32-bit halves. Outside code can only copy it
	/// whole, not read the halves.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential)]
	public struct LUID
	{
		Int32 a;
		Int32 b;
	}

	/// <summary>
	/// Three forms of the RAS dial progress callback. The later forms add the connection handle,
	/// sub-entry and extended error, and pass the state as RASCONNSTATE.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public delegate void RasDialFunc(Int32 unMsg, Int32 rasconnstate, Int32 dwError);

	[EditorBrowsable(EditorBrowsableState.Never)]
	public delegate void RasDialFunc1(IntPtr hrasconn, UInt32 unMsg, RASCONNSTATE rascs, UInt32 dwError, UInt32 dwExtendedError);

	[EditorBrowsable(EditorBrowsableState.Never)]
	public delegate void RasDialFunc2(Int32 dwCallbackId, Int32 dwSubEntry, IntPtr hrasconn, UInt32 unMsg, RASCONNSTATE rascs, UInt32 dwError, UInt32 dwExtendedError);

	/// <summary>
	/// Ordinary states run 0–23, paused states start at 4096, and final states at 8192.
	/// RASCS_PAUSED and RASCS_DONE reuse 4096 and 8192, so a switch can list only one label from
	/// each equal pair, and ToString may report either name.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum RASCONNSTATE
	{
		RASCS_OpenPort = 0,
		RASCS_PortOpened = 1,
		RASCS_ConnectDevice = 2,
		RASCS_DeviceConnected = 3,
		RASCS_AllDevicesConnected = 4,
		RASCS_Authenticate = 5,
		RASCS_AuthNotify = 6,
		RASCS_AuthRetry = 7,
		RASCS_AuthCallback = 8,
		RASCS_AuthChangePassword = 9,
		RASCS_AuthProject = 10,
		RASCS_AuthLinkSpeed = 11,
		RASCS_AuthAck = 12,
		RASCS_ReAuthenticate = 13,
		RASCS_Authenticated = 14,
		RASCS_PrepareForCallback = 15,
		RASCS_WaitForModemReset = 16,
		RASCS_WaitForCallback = 17,
		RASCS_Projected = 18,
		RASCS_StartAuthentication = 19,
		RASCS_CallbackComplete = 20,
		RASCS_LogonNetwork = 21,
		RASCS_SubEntryConnected = 22,
		RASCS_SubEntryDisconnected = 23,
		RASCS_Interactive = 4096,
		RASCS_RetryAuthentication = 4097,
		RASCS_CallbackSetByCaller = 4098,
		RASCS_PasswordExpired = 4099,
		RASCS_Connected = 8192,
		RASCS_Disconnected = 8193,
		/// <summary>
		/// Base of the paused range, equal to RASCS_Interactive.
		/// </summary>
		RASCS_PAUSED = 4096,
		RASCS_DONE = 8192
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum EntryFramingProtocols
	{
		/// <summary>
		/// Single-bit framing protocol codes: 1, 2 and 4.
		/// </summary>
		RASFP_Ppp = 1,
		RASFP_Slip = 2,
		RASFP_Ras = 4
	}

	/// <summary>
	/// Bit flags, each a distinct power of two from 1 to 65536. Combine them with | and test them
	/// with &amp;. The enum lacks [Flags], so ToString prints a number for a combination.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum EntryOptions
	{
		RASEO_UseCountryAndAreaCodes = 1,
		RASEO_SpecificIpAddr = 2,
		RASEO_SpecificNameServers = 4,
		RASEO_IpHeaderCompression = 8,
		RASEO_RemoteDefaultGateway = 16,
		RASEO_DisableLcpExtensions = 32,
		RASEO_TerminalBeforeDial = 64,
		RASEO_TerminalAfterDial = 128,
		RASEO_ModemLights = 256,
		RASEO_SwCompression = 512,
		RASEO_RequireEncryptedPw = 1024,
		RASEO_RequireMsEncryptedPw = 2048,
		RASEO_RequireDataEncryption = 4096,
		RASEO_NetworkLogon = 8192,
		RASEO_UseLogonCredentials = 16384,
		RASEO_PromoteAlternates = 32768,
		RASEO_SecureLocalFiles = 65536
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum EntryProtocols
	{
		/// <summary>
		/// Single bits (1, 2, 4) that combine like EntryOptions.
		/// </summary>
		RASNP_NetBEUI = 1,
		RASNP_Ipx = 2,
		RASNP_Ip = 4
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum EntryTypes
	{
		/// <summary>
		/// Plain ordinals 1–4, not flags.
		/// </summary>
		RASET_Phone = 1,
		RASET_Vpn = 2,
		RASET_Direct = 3,
		RASET_Internet = 4
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum RASCREDMASK
	{
		/// <summary>
		/// Bits marking which credential fields are valid; user name plus password is 1|2 = 3.
		/// </summary>
		RASCM_UserName = 1,
		RASCM_Password = 2,
		RASCM_Domain = 4
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum EncryptionTypes
	{
		/// <summary>
		/// Zero-based ordinals, not flags; an unset field means ET_None.
		/// </summary>
		ET_None = 0,
		ET_Require = 1,
		ET_RequireMax = 2,
		ET_Optional = 3
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential)]
	public struct RASIPADDR
	{
		public byte a;
		public byte b;
		public byte c;
		public byte d;
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	[StructLayout(LayoutKind.Sequential)]
	public struct MY_RASDIALDLG
	{
		/// <summary>
		/// Seven 32-bit fields followed by two pointer-sized ones. Marshal.SizeOf gives 36 on
		/// 32-bit and 48 on 64-bit, because 28 bytes pad to 32 before the first 8-byte pointer.
		/// Win32 structs of this kind take that byte size in dwSize.
		/// </summary>
		public Int32 dwSize;
		public Int32 hwndOwnder;
		public Int32 dwFlags;
		public Int32 xDlg;
		public Int32 yDlg;
		public Int32 dwSubEntry;
		public Int32 dwError;
		public IntPtr reserved1;
		public IntPtr reserved2;
	}

	/// <summary>
	/// The uint base matches DWORD. RASCN_All (0xF) is the OR of the four single-bit events.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum RASNOTIFICATION : uint
	{
		RASCN_Connection = 0x00000001,
		RASCN_Disconnection = 0x00000002,
		RASCN_BandwidthAdded = 0x00000004,
		RASCN_BandwidthRemoved = 0x00000008,
		RASCN_All = 0x0000000F
	}

	[EditorBrowsable(EditorBrowsableState.Never)]
	public enum RDEOptions
	{
		/// <summary>
		/// Eleven single-bit options from 0x1 to 0x400, combined with |.
		/// </summary>
		RDEOPT_UsePrefixSuffix = 0x00000001,
		RDEOPT_PausedStates = 0x00000002,
		RDEOPT_IgnoreModemSpeaker = 0x00000004,
		RDEOPT_SetModemSpeaker = 0x00000008,
		RDEOPT_IgnoreSoftwareCompression = 0x00000010,
		RDEOPT_SetSoftwareCompression = 0x00000020,
		RDEOPT_DisableConnectedUI = 0x00000040,
		RDEOPT_DisableReconnectUI = 0x00000080,
		RDEOPT_DisableReconnect = 0x00000100,
		RDEOPT_NoUser = 0x00000200,
		RDEOPT_PauseOnScript = 0x00000400
	}

	/// <summary>
	/// Outcome reported by registry key creation: 1 when a new key was made, 2 when an existing key
	/// was opened.
	/// </summary>
	public enum KeyDisposition
	{
		REG_CREATED_NEW_KEY = 0x1,
		REG_OPENED_EXISTING_KEY = 0x2
	}
}
