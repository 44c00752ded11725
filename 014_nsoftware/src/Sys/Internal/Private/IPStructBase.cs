using System;
using System.Runtime.InteropServices;

namespace nsoftware.Sys.Internal.Private
{
    /// <summary>
    /// A base class for all the other marshalable structures
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class StructBase : IDisposable
    {
        /// <summary>
        /// Read once when the type loads; CHAR_WIDTH below depends on it.
        /// </summary>
        protected static PlatformID os = Environment.OSVersion.Platform;

        /// <summary>
        /// Bytes per character in the non-ANSI string path. It is 1 on Windows CE and the runtime's
        /// default character size elsewhere. It sets the terminator width and the byte-to-character
        /// conversions in WriteCString and ReadCString.
        /// </summary>
        protected static int CHAR_WIDTH = (os == PlatformID.WinCE ? 1 : Marshal.SystemDefaultCharSize);

        // Implicit conversion for all structs
        // see point 2 on this page: http://msdn.microsoft.com/msdnmag/issues/02/12/NET/default.aspx
        public static implicit operator IntPtr(StructBase obj)
        {
            // conversion to IntPtr
            return (obj == null) ? IntPtr.Zero : obj.ptr;
        }

        /// <summary>
        /// a pointer to the native struct.
        /// </summary>
        public IntPtr ptr = IntPtr.Zero;

        /// <summary>
        /// Overridden by a derived class in case the struct contains a field
        /// that has to be initialized with the struct size.
        /// </summary>
        virtual protected int posStructSize { get { return -1;} }

        /// <summary>
        /// Overriden by a derived class to return the size of
        /// native struct.
        /// </summary>
        virtual protected int Size { get { return 0;} }

        // is struct member alignment forced?
        private bool wordBounded = false;

        // Is this an ANSI platform
        private bool ansiString = true;

        /// <summary>
        /// Constructor.
        /// </summary>
        public StructBase() : this(false, true) { }

        /// <summary>
        /// Constructor. Allocates a buffer of Size length and
        /// writes the size of the struct in the sSize field, if posStructSize
        /// is greater than -1.
        /// </summary>
        public StructBase(bool wordBounded, bool ansi)
        {
            // Both flags must be set before ReAlloc, because dwSize reads wordBounded to choose
            // the allocation size.
            this.wordBounded = wordBounded;
            this.ansiString = ansi;
            ReAlloc();
            // The size field is written only after the buffer exists. A posStructSize of -1 means
            // the struct has no such field.
            if (posStructSize > -1)
                Marshal.WriteInt32(ptr, posStructSize, dwSize);
        }

        /// <summary>
        /// Constructor. Assumes the 'ptr' parameter points to an unmanaged memory block that contains the structure.
        /// </summary>
        public StructBase(IntPtr ptr) : this(false, true, ptr) { }

        /// <summary>
        /// Wraps memory the caller supplies and allocates nothing. Dispose and the finalizer still
        /// pass this pointer to FreeHLocal, so a caller that does not own the block clears ptr
        /// before dropping the wrapper.
        /// </summary>
        public StructBase(bool wordBounded, bool ansi, IntPtr ptr)
        {
            this.wordBounded = wordBounded;
            this.ansiString = ansi;
            this.ptr = ptr;
            // When a size field is declared, this writes into the caller's block and overwrites
            // whatever sits at that offset.
            if (posStructSize > -1)
                Marshal.WriteInt32(ptr, posStructSize, dwSize);
        }

        /// <summary>
        /// Finalizer.
        /// </summary>
        ~StructBase()
        {
            // Collection runs Dispose, so a wrapper whose ptr is still set hands it to FreeHLocal
            // here. Wrappers over borrowed memory must have ptr cleared first.
            Dispose();
        }

        /// <summary>
        /// Frees the memory buffer.
        /// </summary>
        public void Dispose()
        {
            // The field is passed by reference so the helper can update it.
            CSystem.FreeHLocal(ref ptr);
        }

        /// <summary>
        /// Size of the native struct, rounded up to a multiple of 4 when word bounded.
        /// </summary>
        public int dwSize
        {
            get
            {
                // Without word bounding the native size is used unchanged.
                if (!wordBounded)
                    return Size;
                else
                {
                    int size = Size;
                    // Rounds up to the next multiple of 4. A Size of 10 gives 8 + 4 = 12, and a
                    // Size of 12 stays 12.
                    return (((size / 4) * 4) + ((size % 4) == 0 ? 0 : 4));
                }
            }
        }

        /// <summary>
        /// Deletes previously allocated resources and reallocates new ones.
        /// </summary>
        public void ReAlloc()
        {
            // The size comes from dwSize, so word padding applies here too.
            ReAlloc(dwSize);
        }

        /// <summary>
        /// Deletes previously allocated resources and reallocates new ones.
        /// </summary>
        public void ReAlloc(int size)
        {
            // The old block is freed before the new one is allocated. Its contents are not carried
            // over, and any interior pointer taken from it stops being valid.
            CSystem.FreeHLocal(ref ptr);
            // The native-call retries use this to grow the buffer to the size the call reported.
            ptr = CSystem.AllocHLocal(size);
        }

        /// <summary>
        /// Writes a C-style string to the native memory of the struct.
        /// </summary>
        protected void WriteCString(int offset, String value, int length)
        {
            // Clamps the write to the room left between offset and the end of the struct. An
            // offset at the end leaves zero room, and nothing is written.
            if (offset + length > Size)
                length = Size - offset;
            if (length == 0)
                return;

            // Never copies more characters than the string has.
            length = Math.Min(value.Length, length);
            // Address arithmetic is done in 32 bits, matching the 4-byte pointer slots of these
            // layouts.
            IntPtr p = new IntPtr(ptr.ToInt32() + offset);

            if (ansiString)
            {
                // Each character is cast to a byte, which keeps only its low 8 bits.
                for (int i = 0; i < length; i++)
                    Marshal.WriteByte(p, i, (byte)value[i]);

                // The terminator goes directly after the copied characters, at byte offset length.
                Marshal.WriteByte(p, length, (byte)0);
            }
            else
            {
                // Copies length characters from the managed array into native memory.
                Marshal.Copy(value.ToCharArray(), 0, p, length);
                // Turns the character count into the byte offset of the terminator. Five
                // characters at width 2 put it at byte 10.
                length *= CHAR_WIDTH;

                // The terminator is as wide as one character. Any other width gets no terminator.
                switch (CHAR_WIDTH)
                {
                    case 1:
                        Marshal.WriteByte(p, length, (byte)0);
                        break;

                    case 2:
                        Marshal.WriteInt16(p, length, (short)0);
                        break;
                }
            }
        }

        /// <summary>
        /// Reads a C-style string from the native memory of the struct.
        /// </summary>
        protected string ReadCString(int offset, int length)
        {
            // Clamped the same way as WriteCString. A zero-length window returns an empty string
            // without reading memory.
            if (offset + length > Size)
                length = Size - offset;
            if (length == 0)
                return "";

            IntPtr p = new IntPtr(ptr.ToInt32() + offset);
            string str;
            if (ansiString)
            {
                int i;
                for (i = 0; i < length; i++)
                {
                    // Stops at the first zero byte. If the window holds no zero, the whole window
                    // is read.
                    if (Marshal.ReadByte(p, i) == (byte)0)
                    {
                        length = i;
                        break;
                    }
                }

                byte[] buf = new byte[length];
                Marshal.Copy(p, buf, 0, length);
                // Decoded as ASCII, so only 7-bit characters come back as they were written.
                str = System.Text.Encoding.ASCII.GetString(buf, 0, buf.Length);
            }
            else
            {
                // Scans in character-sized steps. Setting length to a terminator's offset also
                // ends the loop, so the first zero unit found is used.
                for (int i = 0; i < length; i += CHAR_WIDTH)
                {
                    switch (CHAR_WIDTH)
                    {
                        case 1:
                            if (Marshal.ReadByte(p, i) == 0)
                                length = i;
                            break;
                        case 2:
                            if (Marshal.ReadInt16(p, i) == 0)
                                length = i;
                            break;
                    }
                }

                // Converts bytes to characters. A terminator at byte 10 with width 2 yields 5
                // characters.
                char[] buf = new char[length / CHAR_WIDTH];
                Marshal.Copy(p, buf, 0, buf.Length);
                str = new String(buf);
            }
            return str;
        }

        /// <summary>
        /// Writes a byte array to the native memory of the struct.
        /// </summary>
        protected void WriteBString(int offset, byte[] value, int length)
        {
            // Clamped like WriteCString, but raw bytes get no terminator.
            if (offset + length > Size)
                length = Size - offset;
            if (length == 0)
                return;

            // Copies whichever is shorter, the array or the clamped window.
            length = Math.Min(value.Length, length);
            IntPtr p = new IntPtr(ptr.ToInt32() + offset);
            Marshal.Copy(value, 0, p, length);
        }

        /// <summary>
        /// Reads a byte array from the native memory of the struct.
        /// </summary>
        protected byte[] ReadBString(int offset, int length)
        {
            // Clamped like ReadCString. The result holds exactly the clamped length, including any
            // zero bytes.
            if (offset + length > Size)
                length = Size - offset;
            if (length == 0)
                return new byte[0];

            IntPtr p = new IntPtr(ptr.ToInt32() + offset);
            byte[] buf = new byte[length];
            Marshal.Copy(p, buf, 0, length);
            return buf;
        }

        /// <summary>
        /// Reads a native struct from the native memory of the struct.
        /// </summary>
        protected IntPtr ReadStruct(int offset, int length)
        {
            // Unlike the string readers this does not clamp. An embedded struct that does not fit
            // is an error.
            if (offset + length > Size)
                throw new Exception("Cannot read structure: offset plus length is out of bounds.");

            // Returns a pointer into this object's own buffer, not a copy. It stays valid only
            // until this object is reallocated or freed.
            IntPtr p = new IntPtr(ptr.ToInt32() + offset);
            return p;
        }

        /// <summary>
        /// Pointers are stored as 32-bit values, matching the 4-byte pointer slots in every offset
        /// table below.
        /// </summary>
        protected void WriteIntPtr(int offset, IntPtr ptr)
        {
            WriteInt32(offset, ptr.ToInt32());
        }

        protected IntPtr ReadIntPtr(int offset)
        {
            IntPtr value = new IntPtr(ReadInt32(offset));
            return value;
        }

        protected void WriteByte(int offset, byte value)
        {
            Marshal.WriteByte(ptr, offset, value);
        }

        protected byte ReadByte(int offset)
        {
            byte value = Marshal.ReadByte(ptr, offset);
            return value;
        }

        protected void WriteInt16(int offset, short value)
        {
            Marshal.WriteInt16(ptr, offset, value);
        }

        protected short ReadInt16(int offset)
        {
            short value = Marshal.ReadInt16(ptr, offset);
            return value;
        }

        protected void WriteInt32(int offset, int value)
        {
            Marshal.WriteInt32(ptr, offset, value);
        }

        protected int ReadInt32(int offset)
        {
            int value = Marshal.ReadInt32(ptr, offset);
            return value;
        }
    }

    /// <summary>
    /// A base class for all the other marshalable structures that are used by the
    /// IpHLPApi.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class IPHlpApiStructBase : StructBase
    {
        // max length constants from iptypes.h
        public const int MAX_ADAPTER_DESCRIPTION_LENGTH = 128;
        /// <summary>
        /// Native character arrays in these structures are declared as the maximum plus 4, which is
        /// why the readers below pass MAX + 4 as the window.
        /// </summary>
        public const int MAX_ADAPTER_NAME_LENGTH = 256;
        public const int MAX_ADAPTER_ADDRESS_LENGTH = 8;
        public const int DEFAULT_MINIMUM_ENTITIES = 32;
        public const int MAX_HOSTNAME_LEN = 128;
        public const int MAX_DOMAIN_NAME_LEN = 128;
        public const int MAX_SCOPE_ID_LEN = 256;
        public const int MAX_ADAPTER_NAME = 128;

        /// <summary>
        /// In these wrappers, IP Helper structures are read unpadded and with single-byte
        /// characters.
        /// </summary>
        public IPHlpApiStructBase() : base(false, true) { }
        public IPHlpApiStructBase(IntPtr ptr) : base(false, true, ptr) { }
    }

    /// <summary>
    /// Struct that allows to read data from an IP_ADDRESS_STRING struct.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class IP_ADDRESS_STRING : IPHlpApiStructBase
    {
        public static int posStr = 0;
        public static int size = posStr + 16;

        /// <summary>
        /// The size in bytes of the structure pointed to by this pointer.
        /// </summary>
        protected override int Size { get { return size;} }

        /// <summary>
        /// Constructor.
        /// </summary>
        public IP_ADDRESS_STRING() : base() { }

        /// <summary>
        /// Constructor.
        /// </summary>
        public IP_ADDRESS_STRING(IntPtr ptr) : base(ptr) { }

        /// <summary>
        /// Null-terminated, dotted IP address.
        /// </summary>
        public string Str
        {
            get
            {
                // Passing the full 16 bytes as the window lets ReadCString stop at the terminator.
                string value = ReadCString(posStr, size);
                return value;
            }
        }
    }

    /// <summary>
    /// Struct that allows to read data from an IP_ADDR_STRING struct.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class IP_ADDR_STRING : IPHlpApiStructBase
    {
        /// <summary>
        /// Layout is the Next pointer (4), address (16), mask (16) and Context (4), giving offsets
        /// 0, 4, 20 and 36 and a size of 40.
        /// </summary>
        public static int posNext = 0;
        public static int posIpAddress  = posNext + 4;
        public static int posIpMask = posIpAddress + IP_ADDRESS_STRING.size;
        public static int posContext = posIpMask + IP_ADDRESS_STRING.size;
        public static int size = posContext + 4;

        /// <summary>
        /// The size in bytes of the structure pointed to by this pointer.
        /// </summary>
        protected override int Size { get { return size;} }

        /// <summary>
        /// Constructor.
        /// </summary>
        public IP_ADDR_STRING() : base() { }

        /// <summary>
        /// Constructor.
        /// </summary>
        public IP_ADDR_STRING(IntPtr ptr) : base(ptr) { }

        /// <summary>
        /// Pointer to the next <see cref="IP_ADDR_STRING"/> structure in the linked list.
        /// </summary>
        public IntPtr Next
        {
            get
            {
                // A zero result marks the end of the list.
                IntPtr value = ReadIntPtr(posNext);
                return value;
            }
        }

        /// <summary>
        /// Null-terminated string specifying an IP address.
        /// </summary>
        public IP_ADDRESS_STRING IpAddress
        {
            get
            {
                // The returned wrapper points into this struct's memory and owns nothing. Clear
                // its ptr before dropping it, as GetIPAddress does.
                IP_ADDRESS_STRING value = new IP_ADDRESS_STRING(ReadStruct(posIpAddress, IP_ADDRESS_STRING.size));
                return value;
            }
        }

        /// <summary>
        /// Null-terminated string specifying an IP mask.
        /// </summary>
        public IP_ADDRESS_STRING IpMask
        {
            get
            {
                IP_ADDRESS_STRING value = new IP_ADDRESS_STRING(ReadStruct(posIpMask, IP_ADDRESS_STRING.size));
                return value;
            }
        }

        /// <summary>
        /// DWORD value that is used in context with the <a href="ms_addip2.asp">AddIPAddress</a> and <a href="ms_delip2.asp">DeleteIPAddress</a> functions. 
        /// </summary>
        public int Context
        {
            get
            {
                int value = ReadInt32(posContext);
                return value;
            }
        }
    }

    /// <summary>
    /// Struct that allows to read data from an IP_PER_ADAPTER_INFO struct.
    /// </summary>
    public class IP_PER_ADAPTER_INFO : IPHlpApiStructBase
    {
        /// <summary>
        /// Three 4-byte fields followed by an embedded list head, giving offsets 0, 4, 8 and 12 and
        /// a size of 12 + 40 = 52. The native call may report that it needs more than 52 bytes.
        /// </summary>
        public static int posAutoconfigEnabled = 0;
        public static int posAutoconfigActive = posAutoconfigEnabled + 4;
        public static int posCurrentDnsServer = posAutoconfigActive + 4;
        public static int posDnsServerList = posCurrentDnsServer + 4;
        public static int size = posDnsServerList + IP_ADDR_STRING.size;

        /// <summary>
        /// The size in bytes of the structure pointed to by this pointer.
        /// </summary>
        protected override int Size { get { return size;} }

        /// <summary>
        /// Constructor.
        /// </summary>
        public IP_PER_ADAPTER_INFO() : base() { }

        /// <summary>
        /// If the local computer is configured to obtain an IP address for this specific adapter, this member is set to TRUE.
        /// If the local computer is configured with a static IP address for this specific adapter, this member is set to FALSE.
        /// </summary>
        public bool AutoconfigEnabled
        {
            get
            {
                bool value = (ReadInt32(posAutoconfigEnabled) != 0);
                return value;
            }
        }

        /// <summary>
        /// If the local computer is configured with an IP address that was obtained from a DHCP server, this member is set to TRUE.
        /// If the local computer is configured with an APIPA address as a result of not being able to contact a DHCP server, 
        /// this member is set to FALSE.
        /// </summary>
        public bool AutoconfigActive
        {
            get
            {
                bool value = (ReadInt32(posAutoconfigActive) != 0);
                return value;
            }
        }

        /// <summary>
        /// The IP address of the currently assigned DNS server. This member is an IP_ADDR_STRING structure and contains the IP address of 
        /// the DNS server in the IpAddress member and an empty string in the IpMask member.
        /// If the local computer is not using a DNS server, the IpAddress member contains the value "0.0.0.0". 
        /// </summary>
        public IP_ADDR_STRING CurrentDnsServer
        {
            get
            {
                // The pointer read here is wrapped without a check. A zero pointer yields a
                // wrapper that converts to IntPtr.Zero.
                IP_ADDR_STRING value = new IP_ADDR_STRING(ReadIntPtr(posCurrentDnsServer));
                return value;
            }
        }

        /// <summary>
        /// A list of the IP addresses of the DNS servers associated with the adapter. This member is an <see cref="IP_ADDR_STRING"/> 
        /// structure that contains the IP address of the first DNS server in the IpAddress member and a secondary DNS server in 
        /// the <see cref="IP_ADDR_STRING.Next"/> member of the structure.
        /// </summary>
        public IntPtr DnsServerList
        {
            get
            {
                // Address of the embedded list head inside this buffer, for use with
                // GetAddressList. It is valid only while this object's buffer is.
                IntPtr value = ReadStruct(posDnsServerList, IP_ADDR_STRING.size);
                return value;
            }
        }
    }


    /// <summary>
    ///  This structure holds adapter info.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class IP_ADAPTER_INFO : IPHlpApiStructBase
    {
        /// <summary>
        /// These offsets and the size have no initializer, so they stay 0 until assigned. Every
        /// accessor below and the first buffer size in GetAdapterInfo read them.
        /// </summary>
        public static int posNext;
        public static int posComboIndex;
        public static int posAdapterName;
        public static int posDescription;
        public static int posAddressLength;
        public static int posAddress;
        public static int posIndex;
        public static int posAdapterType;
        public static int posDhcpEnabled;
        public static int posCurrentIpAddress;
        public static int posIpAddressList;
        public static int posGatewayList;
        public static int posDhcpServer;
        public static int posHaveWins;
        public static int posPrimaryWinsServer;
        public static int posSecondaryWinsServer;
        public static int posLeaseObtained;
        public static int posLeaseExpires;
        public static int size;

        /// <summary>
        /// Base for the lease times, which count seconds from the Unix epoch.
        /// </summary>
        private static DateTime BaseDateTime = new DateTime(1970, 1, 1, 0, 0, 0, 0);

        /// <summary>
        /// The size in bytes of the structure pointed to by this pointer.
        /// </summary>
        protected override int Size { get { return size;} }

        /// <summary>
        /// Constructor.
        /// </summary>
        public IP_ADAPTER_INFO() : base() { }

        /// <summary>
        /// Constructor.
        /// </summary>
        public IP_ADAPTER_INFO(IntPtr ptr) : base(ptr) { }

        /// <summary>
        /// Pointer to the next <see cref="IP_ADAPTER_INFO"/> structure in the list.
        /// </summary>
        public IP_ADAPTER_INFO Next
        {
            get
            {
                // Where the native pointer is zero, the wrapper converts to IntPtr.Zero, and that
                // ends the loop in GetAdapterInfo.
                IP_ADAPTER_INFO value = new IP_ADAPTER_INFO(ReadIntPtr(posNext));
                return value;
            }
        }

        /// <summary>
        /// ComboIndex value can be used as a parameter to the 
        /// <a href="iphlp/iphlp/ms_getcpstats.asp">GetComplexPathStats</a> 
        /// function call to identify the adapter.
        /// </summary>
        public int ComboIndex
        {
            get
            {
                int value = ReadInt32(posComboIndex);
                return value;
            }
        }

        /// <summary>
        /// Name of the adapter. This is usually the name of the network adapter associated with the adapter.
        /// </summary>
        public string AdapterName
        {
            get
            {
                // The window is the native array length, MAX + 4. Reading stops at the terminator.
                string value = ReadCString(posAdapterName, MAX_ADAPTER_NAME_LENGTH + 4);
                return value;
            }
        }

        /// <summary>
        /// Description of the adapter. This is usually the model name of the network adapter associated with the adapter.
        /// </summary>
        public string Description
        {
            get
            {
                string value = ReadCString(posDescription, MAX_ADAPTER_DESCRIPTION_LENGTH + 4);
                return value;
            }
        }

        /// <summary>
        /// Length of the physical address for the adapter. This member will 6 for an Ethernet adapter card. 
        /// Value can be less than <see cref="MAX_ADAPTER_ADDRESS_LENGTH"/>.
        /// </summary>
        public int AddressLength
        {
            get
            {
                // Clamped to the 8-byte address array, so Address never reads past it whatever the
                // native length field holds.
                int value = Math.Min(MAX_ADAPTER_ADDRESS_LENGTH, ReadInt32(posAddressLength));
                return value;
            }
        }

        /// <summary>
        /// Physical address for the adapter.
        /// </summary>
        public byte[] Address
        {
            get
            {
                byte[] value = ReadBString(posAddress, AddressLength);
                return value;
            }
        }

        /// <summary>
        /// Adapter index. This member is deprecated; use <see cref="IP_ADAPTER_INFO.ComboIndex"/>.
        /// </summary>
        public int Index
        {
            get
            {
                int value = ReadInt32(posIndex);
                return value;
            }
        }

        /// <summary>
        /// Adapter type. This member can be one of the following values.<br/>
        /// <b>MIB_IF_TYPE_OTHER</b>, <b>MIB_IF_TYPE_ETHERNET</b>, <b>MIB_IF_TYPE_TOKENRING</b>, <b>MIB_IF_TYPE_FDDI</b>, 
        /// <b>MIB_IF_TYPE_PPP</b>, <b>MIB_IF_TYPE_LOOPBACK</b>, <b>MIB_IF_TYPE_SLIP</b>.
        /// </summary>
        public int AdapterType
        {
            get
            {
                int value = ReadInt32(posAdapterType);
                return value;
            }
        }

        /// <summary>
        /// If set to TRUE, the adapter uses <a href="dhcp/start_16fs.asp">Dynamic Host Configuration Protocol (DHCP)</a> 
        /// to obtain an IP address.
        /// </summary>
        public bool DhcpEnabled
        {
            get
            {
                bool value = (ReadInt32(posDhcpEnabled) != 0);
                return value;
            }
        }

        /// <summary>
        /// Pointer to the <see cref="IP_ADDR_STRING"/> structure that holds the IP address currently used by the adapter.
        /// </summary>
        public IP_ADDR_STRING CurrentIpAddress
        {
            get
            {
                IP_ADDR_STRING value = new IP_ADDR_STRING(ReadIntPtr(posCurrentIpAddress));
                return value;
            }
        }

        /// <summary>
        /// IP address list. This member is an <see cref="IP_ADDR_STRING"/> structure that contains the IP address in the 
        /// IpAddress member and contains a secondary IP address in the Next member.
        /// </summary>
        public IP_ADDR_STRING IpAddressList
        {
            get
            {
                IP_ADDR_STRING value = new IP_ADDR_STRING(ReadStruct(posIpAddressList, IP_ADDR_STRING.size));
                return value;
            }
        }

        /// <summary>
        /// Gateway IP address list. This member is an <see cref="IP_ADDR_STRING"/> structure that contains the IP addresses of 
        /// the gateway in the IpAddress member and a secondary gateway in the Next member.
        /// </summary>
        public IntPtr GatewayList
        {
            get
            {
                IntPtr value = ReadStruct(posGatewayList, IP_ADDR_STRING.size);
                return value;
            }
        }

        /// <summary>
        ///DHCP server IP address list. This member is an <see cref="IP_ADDR_STRING"/> structure that contains the IP addresses of the 
        /// DHCP servers in the IpAddress member and a secondary DHCP server in the Next member.
        /// </summary>
        public IntPtr DhcpServer
        {
            get
            {
                IntPtr value = ReadStruct(posDhcpServer, IP_ADDR_STRING.size);
                return value;
            }
        }

        /// <summary>
        /// If the adapter uses WINS resolution, set to TRUE. Otherwise it is FALSE.
        /// </summary>
        public bool HaveWins
        {
            get
            {
                bool value = (ReadInt32(posHaveWins) != 0);
                return value;
            }
        }

        /// <summary>
        /// IP address of the primary WINS server. This member is an <see cref="IP_ADDR_STRING"/> structure that contains 
        /// the IP address in the IpAddress member and an empty string in the IpMask member. If the adapter cannot connect 
        /// to a WINS server, the IpAddress member is empty.
        /// </summary>
        public IP_ADDR_STRING PrimaryWinsServer
        {
            get
            {
                IP_ADDR_STRING value = new IP_ADDR_STRING(ReadStruct(posPrimaryWinsServer, IP_ADDR_STRING.size));
                return value;
            }
        }

        /// <summary>
        /// IP address of the secondary WINS server. This member is an <see cref="IP_ADDR_STRING"/> structure that contains the 
        /// IP address in the IpAddress member and an empty string in the IpMask member. If the adapter cannot connect to a WINS 
        /// server, the IpAddress member is empty.
        /// </summary>
        public IP_ADDR_STRING SecondaryWinsServer
        {
            get
            {
                IP_ADDR_STRING value = new IP_ADDR_STRING(ReadStruct(posSecondaryWinsServer, IP_ADDR_STRING.size));
                return value;
            }
        }

        /// <summary>
        /// Time the lease was obtained. This member is a <see cref="long"/> value that indicates the number of seconds since 00:00, January 1, 1970. 
        /// This structure is valid only if DHCP is enabled.
        /// </summary>
        public DateTime LeaseObtained
        {
            get
            {
                // Seconds are widened to double and scaled to milliseconds, then ToLocalTime
                // treats the result as UTC. For example, 86400 gives midnight one day after the
                // epoch in UTC, before conversion.
                DateTime value = BaseDateTime.AddMilliseconds((double)ReadInt32(posLeaseObtained)*1000).ToLocalTime();
                return value;
            }
        }

        /// <summary>
        /// Time the lease expires. This member is a <see cref="long"/> value that indicates the number of seconds since 00:00, January 1, 1970. 
        /// This member is valid only if DHCP is enabled.
        /// </summary>
        public DateTime LeaseExpires
        {
            get
            {
                DateTime value = BaseDateTime.AddMilliseconds((double)ReadInt32(posLeaseExpires)*1000).ToLocalTime();
                return value;
            }
        }
    }

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class FIXED_INFO : IPHlpApiStructBase
    {
        /// <summary>
        /// Offsets: host name at 0, domain name at 132, current DNS pointer at 264, DNS list head
        /// at 268, node type at 308 and scope ID at 312. The three flags follow at 572, 576 and
        /// 580, for a size of 584.
        /// </summary>
        public static int posHostName = 0;
        public static int posDomainName = posHostName + MAX_HOSTNAME_LEN + 4;
        public static int posCurrentDnsServer = posDomainName + MAX_DOMAIN_NAME_LEN + 4;
        public static int posDnsServerList = posCurrentDnsServer + 4;
        public static int posNodeType = posDnsServerList + IP_ADDR_STRING.size;
        public static int posScopeId = posNodeType + 4;
        public static int posEnableRouting = posScopeId + MAX_SCOPE_ID_LEN + 4;
        public static int posEnableProxy = posEnableRouting + 4;
        public static int posEnableDns = posEnableProxy + 4;
        public static int size = posEnableDns + 4;

        /// <summary>
        /// The size in bytes of the structure pointed to by this pointer.
        /// </summary>
        protected override int Size { get { return size;} }

        /// <summary>
        /// Constructor.
        /// </summary>
        public FIXED_INFO() : base() { }

        /// <summary>
        /// A string specifying the host name of the computer. Note that the host name is not necessarily the same as the computer name.
        /// </summary>
        public string HostName
        {
            get
            {
                string value = ReadCString(posHostName, MAX_HOSTNAME_LEN+4);
                return value;
            }
        }

        /// <summary>
        /// The domain name of the computer. If the computer is not part of a domain, this member is an empty string.
        /// </summary>
        public string DomainName
        {
            get
            {
                string value = ReadCString(posDomainName, MAX_DOMAIN_NAME_LEN+4);
                return value;
            }
        }

        /// <summary>
        /// The IP address of the current DNS server for the computer. This member is an <see cref="IP_ADDR_STRING"/> structure 
        /// that contains the IP address of the DNS server in the IpAddress member and an empty string in the IpMask member. 
        /// If the computer is not part of a LAN, this member is set to 255.255.255.255.
        /// </summary>
        public IP_ADDR_STRING CurrentDnsServer
        {
            get
            {
                IP_ADDR_STRING value = new IP_ADDR_STRING(ReadIntPtr(posCurrentDnsServer));
                return value;
            }
        }

        /// <summary>
        /// A pointer to a list of IP addresses for DNS servers for use in name resolution. The list consists of <see cref="IP_ADDR_STRING"/> structures. 
        /// The IP address of the primary DNS server is stored in the IpAddress member of the first <see cref="IP_ADDR_STRING"/> structure in the list; 
        /// the  Next member of that structure points to a structure that contains one or more IP addresses for alternate DNS servers.
        /// </summary>
        public IntPtr DnsServerList
        {
            get
            {
                // Pointer to the embedded list head for GetAddressList. It points into this
                // buffer.
                IntPtr value = ReadStruct(posDnsServerList, IP_ADDR_STRING.size);
                return value;
            }
        }

        /// <summary>
        /// The node type of the computer. This member can be one of the following values.<br/>
        /// Value           Meaning<br/>
        /// BROADCAST_NODETYPE 1 Broadcast node<br/>
        /// PEER_TO_PEER_NODETYPE 2 Peer to peer node<br/>
        /// MIXED_NODETYPE 4 Mixed node<br/>
        /// HYBRID_NODETYPE 8 Hybrid node<br/>
        /// </summary>
        public int NodeType
        {
            get
            {
                int value = ReadInt32(posNodeType);
                return value;
            }
        }

        /// <summary>
        /// The DHCP scope identifier of the computer. The DHCP Scope ID is used in the NetBIOS protocol to give computers a single domain. 
        /// The DHCP Scope ID should only be set at the direction of your IT department.
        /// </summary>
        public string ScopeId
        {
            get
            {
                string value = ReadCString(posScopeId, MAX_SCOPE_ID_LEN+4);
                return value;
            }
        }

        /// <summary>
        /// If the computer has routing enabled, this member is set to TRUE. 
        /// If the computer does not have routing enabled, this member is set to its initial value of zero.
        /// </summary>
        public bool EnableRouting
        {
            get
            {
                bool value = (ReadInt32(posEnableRouting) != 0);
                return value;
            }
        }

        /// <summary>
        /// If the computer has WINS proxy enabled, this member is set to TRUE. If the computer has WINS proxy disabled this member is set to FALSE.
        /// </summary>
        public bool EnableProxy
        {
            get
            {
                bool value = (ReadInt32(posEnableProxy) != 0);
                return value;
            }
        }

        /// <summary>
        /// If the computer has WINS DNS disabled, this member is set to TRUE. If the computer has WINS DNS enabled, this member is set to FALSE.
        /// </summary>
        public bool EnableDns
        {
            get
            {
                bool value = (ReadInt32(posEnableDns) != 0);
                return value;
            }
        }
    }

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class IP_ADAPTER_INDEX_MAP : IPHlpApiStructBase
    {
        /// <summary>
        /// Index at 0 and a wide-character name at 4, giving a size of 4 + 256 = 260.
        /// </summary>
        public static int posIndex = 0;
        public static int posName = posIndex + 4;
        public static int size = posName + MAX_ADAPTER_NAME * 2;

        /// <summary>
        /// The size in bytes of the structure pointed to by this pointer.
        /// </summary>
        protected override int Size { get { return size; } }

        /// <summary>
        /// Constructor.
        /// </summary>
        public IP_ADAPTER_INDEX_MAP() : base() { }

        /// <summary>
        /// Constructor.
        /// </summary>
        public IP_ADAPTER_INDEX_MAP(IntPtr ptr) : base(ptr) { }

        /// <summary>
        /// Adapter index.
        /// </summary>
        public int Index
        {
            get
            {
                int value = ReadInt32(posIndex);
                return value;
            }
        }

        /// <summary>
        /// Adapter name.
        /// </summary>
        public string Name
        {
            get
            {
                string value = ReadCString(posName, MAX_ADAPTER_NAME);
                return value;
            }
        }
    }

    /// <summary>
    /// Struct that allows to read data from an IP_INTERFACE_INFO struct.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class IP_INTERFACE_INFO : IPHlpApiStructBase
    {
        public static int posNumAdapters = 0;
        public static int posAdapter = posNumAdapters + 4;
        /// <summary>
        /// Sized for one map entry, 4 + 260 = 264. More adapters need a larger buffer, and
        /// GetInterfaceInfo reports how large.
        /// </summary>
        public static int size = posAdapter + IP_ADAPTER_INDEX_MAP.size;

        /// <summary>
        /// The size in bytes of the structure pointed to by this pointer.
        /// </summary>
        override protected int Size { get { return size; } }

        /// <summary>
        /// Constructor.
        /// </summary>
        public IP_INTERFACE_INFO() : base() { }

        /// <summary>
        /// The number of network adapters as defined by the <see cref="Adapter"/> array.
        /// </summary>
        public int NumAdapters
        {
            get
            {
                int value = ReadInt32(posNumAdapters);
                return value;
            }
        }

        /// <summary>
        /// A <see cref="NumAdapters"/>-sized array of <see cref="IP_ADAPTER_INDEX_MAP"/> structures
        /// that specify index values that correspond to network adapters.
        /// </summary>
        public AdapterIndexer Adapter
        {
            get { return new AdapterIndexer(this); }
        }

        /// <summary>
        /// Lets callers write Adapter[i]. Each access builds a new wrapper.
        /// </summary>
        public class AdapterIndexer
        {
            IP_INTERFACE_INFO _ipInterfaceInfo;

            public AdapterIndexer(IP_INTERFACE_INFO ipInterfaceInfo)
            {
                _ipInterfaceInfo = ipInterfaceInfo;
            }

            /// <summary>
            /// Callers pass an index from 0 up to NumAdapters - 1.
            /// </summary>
            public IP_ADAPTER_INDEX_MAP this[int index] 
            {
                get 
                {
                    if (index >= _ipInterfaceInfo.NumAdapters)
                        throw new Exception("IP_ADAPTER_INDEX_MAP index out of range.");
                    IntPtr ptr = _ipInterfaceInfo.ptr;
                    // Entries follow the 4-byte count back to back. Index 2 lands at 4 + 2 × 260 =
                    // 524 bytes into the buffer.
                    ptr = new IntPtr(ptr.ToInt32() + posAdapter + index * IP_ADAPTER_INDEX_MAP.size);
                    // The map points into the parent's buffer and owns nothing. It is valid only
                    // while that buffer is.
                    IP_ADAPTER_INDEX_MAP obj = new IP_ADAPTER_INDEX_MAP(ptr);
                    return obj;
                }
            }
        }
    }

    /// <summary>
    /// A class that wraps IPHlpAPI DLL's functions related to obtaining/freeing/updating info about
    /// network adapters.
    /// Must be run as an administrator user in order to work.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class CIPHlpAPI
    {
        /// <summary>
        /// The GetNetworkParams function retrieves network parameters for the local computer.
        /// </summary>
        /// <param name="info">
        /// Type: <b>PFIXED_INFO</b><br/>
        /// A pointer to a buffer that is the type <a href="aa366066.asp">FIXED_INFO</a> structure to receive the network parameter information.
        /// If this parameter is NULL, the <b>pOutBufLen</b> parameter receives the size of the 
        /// <a href="aa366066.asp">FIXED_INFO</a> structure required to hold the 
        /// network parameter information, and the <b>GetNetworkParams</b> function returns 
        /// ERROR_BUFFER_OVERFLOW.
        /// </param>
        /// <param name="size">Type: <b>PULONG</b><br/>
        /// <b>IN</b>: The size of the buffer pointed to by the <i>pFixedInfo</i> parameter.<br/>
        /// <b>OUT</b>: If the buffer pointed to by the <i>pFixedInfo</i> parameter is 
        /// not large enough, this receives the required buffer size.
        /// </param>
        /// <returns>Type: <b>DWORD</b><br/>
        /// If the function succeeds, the return value is ERROR_SUCCESS.<br/>
        /// If the function fails, the return value can be one of the following error codes.<br/>
        /// This function can return the following error codes:<br/>
        /// <b>ERROR_BUFFER_OVERFLOW</b>: The buffer pointed to by the <i>pFixedInfo</i> parameter is not large enough 
        /// to hold the network parameter information for the local computer. The required size is returned in the 
        /// buffer pointed to by the <i>pOutBufLen</i> parameter.
        /// </returns>
        [DllImport("IPHlpAPI.dll", CharSet = CharSet.Auto)]
        public static extern int GetNetworkParams(IntPtr info, ref int size);

        /// <summary>
        /// The GetAdaptersInfo function retrieves information about the adapters on the local computer.
        /// </summary>
        /// <param name="pAdapterInfo">
        /// Type: <b>PIP_ADAPTER_INFO</b><br/>
        /// A pointer to a buffer that receives a <a href="aa365917.asp">linked list of IP_ADAPTER_INFO</a> structures.<br/>
        /// If this parameter is NULL, the <b>pOutBufLen</b> parameter receives the size of the 
        /// <a href="aa365917.asp">IP_ADAPTER_INFO</a> structure, required to hold the 
        /// adapter information, and the <b>GetAdaptersInfo</b> function returns 
        /// ERROR_BUFFER_OVERFLOW.<br/><br/>
        /// If the buffer pointer to by <i>pAdapterInfo</i> is non-NULL, it must point to a block of memory suitably aligned 
        /// for the <a href="aa365917.asp">IP_ADAPTER_INFO</a> structure - for example the 
        /// block should be allocated by calling HeapAlloc.
        /// </param>
        /// <param name="pOutBufLen">
        /// Type: <b>PULONG</b><br/>
        /// <b>IN</b>: A pointer to a variable that specifies the size of the buffer pointed to by the <i>pAdapterInfo</i> 
        /// parameter.<br/>
        /// <b>OUT</b>: If the buffer pointed to by the <i>pAdapterInfo</i> parameter is 
        /// not large enough, this receives the required buffer size.
        /// </param>
        /// <returns>
        /// Type: <b>DWORD</b><br/>
        /// If the function succeeds, the return value is ERROR_SUCCESS.<br/>
        /// If the function fails, the return value can be one of the following error codes.<br/>
        /// This function can return the following error codes:<br/>
        /// <b>ERROR_BUFFER_OVERFLOW</b>: The buffer pointed to by the <i>pAdapterInfo</i> parameter is not large enough to 
        /// hold the list of adapter information for the local computer. The required size is returned in the 
        /// buffer pointed to by the <i>pOutBufLen</i> parameter.
        /// </returns>
        [DllImport("IPHlpAPI.dll", CharSet = CharSet.Auto)]
        public static extern int GetAdaptersInfo(IntPtr pAdapterInfo, ref int pOutBufLen);

        /// <summary>
        /// The GetAdapterIndex function retrieves the interface index of the adapter specified by a string name.
        /// </summary>
        /// <param name="AdapterName">Type: <b>LPWSTR</b><br/>
        /// A null-terminated array of wide-characters that specifies the adapter name for which to retrieve the associated interface index. 
        /// This string must be obtained from a call to a function that retreives a string name, such as the GetInterfaceInfo function.
        /// </param>
        /// <param name="IfIndex">Type: <b>PULONG</b><br/>
        /// A pointer to a variable that receives the adapter index associated with the adapter name specified by the AdapterName parameter.
        /// </param>
        /// <returns>Type: <b>DWORD</b><br/>
        /// If the function succeeds, the return value is NO_ERROR. If the function fails, the return value is one of the following error codes.<br/>
        /// <b>ERROR_BUFFER_OVERFLOW</b>: the buffer AdapterName is not large enough.<br/>
        /// <b>ERROR_INVALID_PARAMETER</b>: the AdapterName or IfIndex parameter is NULL.<br/>
        /// <b>ERROR_INVALID_PARAMETER</b>: the AdapterName parameter contains an invalid character (for example, in some versions of Windows, an 
        /// ampersand (&amp;) is flagged as an invalid character).
        /// </returns>
        [DllImport("IPHlpAPI.dll", CharSet = CharSet.Auto)]
        public static extern int GetAdapterIndex([In, Out] String AdapterName, 
            ref int IfIndex);

        /// <summary>
        /// The IpReleaseAddress function releases the IPv4 address configured on the adapter specified in the AdapterInfo parameter.
        /// </summary>
        /// <param name="AdapterInfo">Type: <b>PIP_ADAPTER_INDEX_MAP</b><br/>
        /// A pointer to an <a href="aa366047.asp">IP_ADAPTER_INDEX_MAP</a> structure that contains information about which 
        /// adapter to release the IPv4 address.
        /// </param>
        /// <returns>Type: <b>DWORD</b><br/>
        /// If the function succeeds, the return value is NO_ERROR. If the function fails, the return value is one of the following error codes.<br/>
        /// <b>ERROR_INVALID_PARAMETER</b>: the AdapterInfo parameter is NULL.<br/>
        /// <b>ERROR_INVALID_DATA</b>: either the previous IPv4 address is not configurable or a DHCP-configured IPv4 address is not assigned.
        /// </returns>
        [DllImport("IPHlpAPI.dll", CharSet = CharSet.Auto)]
        public static extern int IpReleaseAddress(IntPtr AdapterInfo);

        /// <summary>
        /// The GetPerAdapterInfo function retrieves adapter-specific information about the specified network adapter. 
        /// The list of adapters on a computer is obtained by calling the GetAdaptersInfo function.
        /// </summary>
        /// <param name="IfIndex">Type: <b>ULONG</b><br/>
        /// The adapter's interface index as it appears in the DHCP server. That is, the AdapterInfo parameter must contain a pointer to an 
        /// IP_ADAPTER_INFO structure; the Index member contains the interface index.
        /// </param>
        /// <param name="pPerAdapterInfo">Type: <b>PIP_PER_ADAPTER_INFO</b><br/>
        /// A pointer to a <a href="aa365918.asp">IP_PER_ADAPTER_INFO</a> structure to receive the adapter-specific information. 
        /// If this parameter is NULL, the pOutBufLen parameter receives the size of the IP_PER_ADAPTER_INFO structure, required to hold the 
        /// adapter information, and the GetPerAdapterInfo function returns ERROR_BUFFER_OVERFLOW.
        /// </param>
        /// <param name="pOutBufLen">Type: <b>PULONG</b><br/>
        /// A pointer to a variable that contains the size of the buffer pointed to by the pAdapterInfo parameter. 
        /// This parameter is required when an application specifies a pointer in the pAdapterInfo parameter.
        /// </param>
        /// <returns>
        /// Type: <b>DWORD</b><br/>
        /// If the function succeeds, the return value is ERROR_SUCCESS.<br/>
        /// If the function fails, the return value can be one of the following error codes.<br/>
        /// <b>ERROR_BUFFER_OVERFLOW</b>: The buffer pointed to by the <i>pAdapterInfo</i> parameter is not large enough  
        /// to hold the per-adapter information for the local computer. The required size is returned in the 
        /// buffer pointed to by the <i>pOutBufLen</i> parameter.
        /// </returns>
        [DllImport("IPHlpAPI.dll", CharSet = CharSet.Auto)]
        public static extern int GetPerAdapterInfo(int IfIndex, IntPtr pPerAdapterInfo, ref int pOutBufLen);

        /// <summary>
        /// The IpRenewAddress function renews the IPv4 address configured on the adapter specified in the AdapterInfo parameter.
        /// </summary>
        /// <param name="AdapterInfo">Type: <b>PIP_ADAPTER_INDEX_MAP</b><br/>
        /// A pointer to an <a href="aa366047.asp">IP_ADAPTER_INDEX_MAP</a> structure that contains information about which 
        /// adapter to renew the IPv4 address.
        /// </param>
        /// <returns>Type: <b>DWORD</b><br/>
        /// If the function succeeds, the return value is NO_ERROR. If the function fails, the return value is one of the following error codes.<br/>
        /// <b>ERROR_INVALID_PARAMETER</b>: the AdapterInfo parameter is NULL.
        /// </returns>
        [DllImport("IPHlpAPI.dll", CharSet = CharSet.Auto)]
        public static extern int IpRenewAddress(IntPtr AdapterInfo);

        /// <summary>
        /// The SendARP function obtains the media access control (MAC) address that corresponds to an IPv4 address.
        /// </summary>
        /// <param name="DestIP">Type: <b>IPAddr</b><br/>
        /// The IPv4 address of the destination host. The MAC address for the host is determined from this IP address.
        /// </param>
        /// <param name="SrcIP">Type: <b>IPAddr</b><br/>
        /// The IPv4 address of the sender. On multi-homed computers, this parameter determines which interface of the computer sends the ARP request. 
        /// If this parameter is zero, the first interface that is bound to the destination IP address is used to send the request.
        /// </param>
        /// <param name="pMacAddr">
        /// Type: <b>PULONG</b><br/>
        /// A pointer to an array of at least two ULONGs for the buffer to receive the MAC address.
        /// </param>
        /// <param name="PhyAddrLen">
        /// Type: <b>PULONG</b><br/>
        /// A pointer to a ULONG variable for the size, in bytes, of the buffer provided by the <i>pMacAddr</i> parameter.
        /// </param>
        /// <returns>
        /// Type: <b>DWORD</b><br/>
        /// If the function receives a reply to the ARP request from the specified host, the function returns NO_ERROR. 
        /// Otherwise, the function returns an error value such as ERROR_INVALID_PARAMETER.
        /// </returns>
        [DllImport("IPHlpAPI.dll", CharSet = CharSet.Auto)]
        public static extern int SendARP(int DestIP, int SrcIP, ref long pMacAddr, ref int PhyAddrLen);

        /// <summary>
        /// The GetInterfaceInfo function obtains the list of network adapters on a computer. 
        /// </summary>
        /// <param name="pIfTable">
        /// Type: <b>PIP_INTERFACE_INFO</b><br/>
        /// A pointer to the buffer that contains the <a href="aa366068.asp">IP_INTERFACE_INFO</a> structure to receive 
        /// the network adapter information. If this parameter is NULL, the pOutBufLen parameter receives the size of IP_INTERFACE_INFO structure 
        /// required to hold the network adapter information, and the GetInterfaceInfo function returns ERROR_INSUFFICIENT_BUFFER.
        /// </param>
        /// <param name="dwOutBufLen">
        /// Type: <b>PULONG</b><br/>
        /// <b>IN</b>: A pointer to a variable that indicates the size of the buffer pointed to by the pIfTable parameter.<br/>
        /// <b>OUT</b>: If the buffer pointed to by the pIfTable parameter is not large enough, this receives the required buffer size.
        /// </param>
        /// <returns>
        /// Type: <b>DWORD</b><br/>
        /// If the function succeeds, the return value is NO_ERROR.<br/>
        /// If the function fails, the return value is one of the system error codes.<br/>
        /// This function can return the following error codes.<br/>
        /// <b>ERROR_INSUFFICIENT_BUFFER</b><br/>
        /// The buffer pointed to by the pIfTable parameter is not large enough to hold the network adapter information for the local computer. 
        /// The required size is returned in the buffer pointed to by the pOutBufLen parameter.
        /// </returns>
        [DllImport("IPHlpAPI.dll", CharSet = CharSet.Auto)]
        public static extern int GetInterfaceInfo(IntPtr pIfTable, ref int dwOutBufLen);

        /// <summary>
        /// The GetNumberOfInterfaces function retrieves the number of network interfaces in the system.
        /// </summary>
        /// <param name="pdwNumIf">
        /// Type: <b>PDWORD</b><br/>
        /// A pointer to a DWORD value that receives the number of network interfaces in the system.
        /// </param>
        /// <returns>
        /// Type: <b>DWORD</b><br/>
        /// If the function succeeds, the return value is NO_ERROR.<br/>
        /// If the function fails, the return value is ERROR_NOT_SUPPORTED.
        /// </returns>
        [DllImport("IPHlpAPI.dll", CharSet = CharSet.Auto)]
        public static extern int GetNumberOfInterfaces(ref int pdwNumIf);

        /// <summary>
        /// Release the IP address on a specified interface. The call must have administrator rights.
        /// </summary>
        /// <param name="deviceIndex">Device index.</param>
        public static void DHCPRelease(int deviceIndex)
        {
            DHCPReleaseRenew(deviceIndex, true);
        }

        /// <summary>
        /// Updates the IP address on a specified interface. The call must have administrator rights.
        /// </summary>
        /// <param name="deviceIndex">Device index.</param>
        public static void DHCPRenew(int deviceIndex)
        {
            DHCPReleaseRenew(deviceIndex, false);
        }

        /// <summary>
        /// Releases or updates the IP address on a specified interface. The call must have administrator rights.
        /// </summary>
        /// <param name="deviceIndex">Device index.</param>
        /// <param name="release">True to release; false - renew.</param>
        public static void DHCPReleaseRenew(int deviceIndex, bool release)
        {
            // get the list of adapters
            IP_INTERFACE_INFO interfaceList = new IP_INTERFACE_INFO();
            // The first attempt uses a buffer for one adapter. The call updates size when that is
            // too small.
            int size = IP_INTERFACE_INFO.size;
            int ret = 0;
            if ((ret = CIPHlpAPI.GetInterfaceInfo(interfaceList, ref size)) != 0)
            {
                // Only a too-small buffer gets a retry. Any other error is thrown.
                if (ret != (int)API_ReturnCodes.ERROR_INSUFFICIENT_BUFFER)
                    throw new CSystemException(ret);

                // Grows the buffer to the reported size and asks once more. A second failure is
                // thrown.
                interfaceList.ReAlloc(size);
                if ((ret = CIPHlpAPI.GetInterfaceInfo(interfaceList, ref size)) != 0)
                    throw new CSystemException(ret);
            }

            // find the adapter with matching index value
            for (int i = 0; i < interfaceList.NumAdapters; i++)
            {
                // Matched against the interface index. If nothing matches, the method returns
                // having done nothing.
                IP_ADAPTER_INDEX_MAP map = interfaceList.Adapter[i];
                int mapIndex = map.Index;
                IntPtr mapPtr = map.ptr;
                // The map borrows the list's memory, so its pointer is cleared before the
                // finalizer can see it.
                map.ptr = IntPtr.Zero;
                if (mapIndex == deviceIndex)
                {
                    // The entry's pointer is the address the native call receives.
                    if (release)
                        ret = CIPHlpAPI.IpReleaseAddress(mapPtr);
                    else
                        ret = CIPHlpAPI.IpRenewAddress(mapPtr);
                    GC.KeepAlive(interfaceList);
                    
                    if (ret != (int)API_ReturnCodes.ERROR_SUCCESS)
                        throw new CSystemException(ret);

                    // Only the first adapter with a matching index is acted on.
                    break;
                }
            }
        }

        /// <summary>
        /// Find the MAC address that corresponds to given IP address. Both the given address and the local host IP address must be on the same subnet.
        /// </summary>
        /// <param name="ipAddress">IP address.</param>
        /// <returns>MAC address in a form "xx-yy-zz-...".</returns>
        public static string GetMacAddress(string ipAddress)
        {
            // Host names are resolved too, and only the first address is used.
            System.Net.IPHostEntry destinationHostEntry = System.Net.Dns.Resolve(ipAddress);
            if (destinationHostEntry.AddressList.Length == 0)
                throw new Exception("Cannot resolve remote host.");
            int destIP = System.BitConverter.ToInt32(destinationHostEntry.AddressList[0].GetAddressBytes(), 0);

            // The sender is the first address of the local host name. It picks the interface the
            // request leaves from.
            System.Net.IPHostEntry sourceHostEntry = System.Net.Dns.Resolve(System.Net.Dns.GetHostName());
            if (sourceHostEntry.AddressList.Length == 0)
                throw new Exception("Cannot resolve local host.");
            int srcIP = System.BitConverter.ToInt32(sourceHostEntry.AddressList[0].GetAddressBytes(), 0);

            // Number of bytes reserved for the MAC address
            long physicalAddress = 0;
            // Offers 6 bytes of the 8-byte long as the receive buffer. The call may change the
            // length to the number of bytes it wrote.
            int addressLen = 6;

            int ret = CIPHlpAPI.SendARP(destIP, srcIP, ref physicalAddress, ref addressLen);
            if (ret != (int)API_ReturnCodes.ERROR_SUCCESS)
                throw new CSystemException(ret);

            byte[] bytes = new byte[addressLen];
            int i;
            // Low byte first, matching the order the bytes lie in memory. 0x554433221100 gives 00,
            // 11, 22, 33, 44, 55.
            for (i = 0; i < addressLen; i++)
                bytes[i] = (byte)((physicalAddress >> (8 * i)) & 0xFF);

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            for (i = 0; i < addressLen; i++)
                sb.Append(string.Format("{0}{1}{2:X}", ((i > 0) ? "-" : ""), ((bytes[i] < 16) ? "0" : ""), bytes[i]));
            return sb.ToString();
        }

        /// <summary>
        /// Get network parameters.
        /// </summary>
        /// <returns>Network parameters.</returns>
        public static NetworkParameters GetNetworkParams()
        {
            FIXED_INFO fixedInfo = new FIXED_INFO();
            // Starts with the managed size of FIXED_INFO, which is 584 bytes.
            int size = FIXED_INFO.size;
            int ret = 0;
            if ((ret = CIPHlpAPI.GetNetworkParams(fixedInfo, ref size)) != 0)
            {
                // Only a too-small buffer gets one retry with the reported size. Other errors are
                // thrown.
                if (ret != (int)API_ReturnCodes.ERROR_BUFFER_OVERFLOW)
                    throw new CSystemException(ret);
                
                fixedInfo.ReAlloc(size);
                if ((ret = CIPHlpAPI.GetNetworkParams(fixedInfo, ref size)) != 0)
                    throw new CSystemException(ret);
            }

            NetworkParameters networkParams = new NetworkParameters();
            networkParams.hostName = fixedInfo.HostName;
            networkParams.domainName = fixedInfo.DomainName;
            networkParams.nodeType = fixedInfo.NodeType;
            // All DNS servers, primary first, separated by single spaces.
            networkParams.dnsServer = GetAddressList(fixedInfo.DnsServerList);
            networkParams.scopeId = fixedInfo.ScopeId;
            networkParams.routingEnabled = fixedInfo.EnableRouting;
            networkParams.proxyEnabled = fixedInfo.EnableProxy;
            networkParams.dnsEnabled = fixedInfo.EnableDns;

            return networkParams;
        }

        /// <summary>
        /// Get information about the adapters on the local computer.
        /// </summary>
        /// <returns>Array of network adapters info.</returns>
        public static IPInterface[] GetAdapterInfo()
        {
            IP_ADAPTER_INFO interfaceInfo = new IP_ADAPTER_INFO();
            // Unlike the other queries, a failure here returns an empty array instead of throwing.
            int size = IP_ADAPTER_INFO.size;
            int ret = 0;
            if ((ret = CIPHlpAPI.GetAdaptersInfo(interfaceInfo, ref size)) != 0)
            {
                if (ret != (int)API_ReturnCodes.ERROR_BUFFER_OVERFLOW)
                    return new IPInterface[0];
                
                interfaceInfo.ReAlloc(size);
                if ((ret = CIPHlpAPI.GetAdaptersInfo(interfaceInfo, ref size)) != 0)
                    return new IPInterface[0];
            }

            int count = 0;
            // Capacity is the number of whole structures the reported buffer can hold. For
            // example, 1280 bytes with 640-byte entries allow 2, and the loop never fills more.
            IPInterface[] list = new IPInterface[size/IP_ADAPTER_INFO.size];
            IP_ADAPTER_INFO interfaceInfo_c = interfaceInfo;
            // Stops at the end of the native chain or when the array is full. If the chain is
            // shorter, the remaining array slots stay null.
            while (interfaceInfo_c != IntPtr.Zero && count < list.Length)
            {
                IPInterface obj = new IPInterface();
                obj.adapterName = interfaceInfo_c.AdapterName;
                obj.comboIndex = interfaceInfo_c.ComboIndex;
                obj.adapterType = interfaceInfo_c.AdapterType;
                obj.description = interfaceInfo_c.Description;
                obj.physicalAddress = GetMacAddress(interfaceInfo_c.Address, interfaceInfo_c.AddressLength);
                obj.index = interfaceInfo_c.Index;
                obj.dhcpEnabled = interfaceInfo_c.DhcpEnabled;
                // ip points into the adapter buffer. The head's address and mask become ipAddress
                // and subnetMask.
                IP_ADDR_STRING ip = interfaceInfo_c.IpAddressList;
                obj.ipAddress = GetIPAddress(ip.IpAddress);
                obj.subnetMask = GetIPAddress(ip.IpMask);
                obj.otherIPAddresses = GetAddressList(ip, false);
                // ip borrows adapter memory, so its pointer is cleared before the finalizer can
                // see it.
                ip.ptr = IntPtr.Zero;
                obj.gateways = GetAddressList(interfaceInfo_c.GatewayList);
                obj.dhcpServers = GetAddressList(interfaceInfo_c.DhcpServer);

                try
                {
                    IP_PER_ADAPTER_INFO perAdapterInfo = new IP_PER_ADAPTER_INFO();
                    // size is reused for the per-adapter buffer. The list length was already taken
                    // from it.
                    size = perAdapterInfo.dwSize;
                    ret = CIPHlpAPI.GetPerAdapterInfo(obj.index, perAdapterInfo, ref size);
                    // Only a too-small buffer gets one retry. Any other failure leaves dnsServer
                    // empty.
                    if (ret != (int)API_ReturnCodes.ERROR_SUCCESS && ret == (int)API_ReturnCodes.ERROR_BUFFER_OVERFLOW)
                    {
                        perAdapterInfo.ReAlloc(size);
                        ret = CIPHlpAPI.GetPerAdapterInfo(obj.index, perAdapterInfo, ref size);
                    }
                    if (ret == (int)API_ReturnCodes.ERROR_SUCCESS)
                    {
                        obj.dnsServer = GetAddressList(perAdapterInfo.DnsServerList);
                    }
                } 
                catch (Exception)
                {
                    // not a critical failure, call GetNetworkParams() instead
                    NetworkParameters net = GetNetworkParams();
                    // Falls back to the computer-wide DNS list. An exception thrown here is not
                    // caught.
                    obj.dnsServer = net.dnsServer + " " + net.otherDNSServers;
                }

                obj.usesWINS = interfaceInfo_c.HaveWins;
                // WINS addresses are read only when WINS is in use. Otherwise they stay empty.
                if (interfaceInfo_c.HaveWins)
                {
                    obj.primaryWINSServer = GetIPAddress(interfaceInfo_c.PrimaryWinsServer);
                    obj.secondaryWINSServer = GetIPAddress(interfaceInfo_c.SecondaryWinsServer);
                }
                // Lease times are converted whatever DhcpEnabled says.
                obj.leaseObtained = interfaceInfo_c.LeaseObtained;
                obj.leaseExpires = interfaceInfo_c.LeaseExpires;
                list[count++] = obj;

                // Next must be read before the previous wrapper's pointer is cleared, because
                // reading it goes through that pointer.
                IP_ADAPTER_INFO previous = interfaceInfo_c;
                interfaceInfo_c = interfaceInfo_c.Next;
                // Every wrapper in the chain points into one allocation. Clearing the pointer
                // keeps the finalizer from passing an interior pointer to FreeHLocal.
                previous.ptr = IntPtr.Zero;
            }
            // The returned objects hold only managed copies, so nothing refers to the native
            // buffer after this point.
            interfaceInfo.ptr = IntPtr.Zero;
            return list;
}

        /// <summary>
        /// Same format as the public overload. length must not exceed bytes.Length, which holds
        /// when it comes from AddressLength.
        /// </summary>
        private static String GetMacAddress(byte[] bytes, int length)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            for (int i = 0; i < length; i++)
                sb.Append(string.Format("{0}{1}{2:X}", ((i > 0) ? "-" : ""), ((bytes[i] < 16) ? "0" : ""), bytes[i]));
            return sb.ToString();
        }

        /// <summary>
        /// Uses only the address part of the entry. Both wrappers borrow memory and have their
        /// pointers cleared.
        /// </summary>
        private static String GetIPAddress(IP_ADDR_STRING ip)
        {
            String value = GetIPAddress(ip.IpAddress);
            ip.ptr = IntPtr.Zero;
            return value;
        }

        /// <summary>
        /// Reads the string, then clears the borrowed pointer.
        /// </summary>
        private static String GetIPAddress(IP_ADDRESS_STRING ip)
        {
            String value = ip.Str;
            ip.ptr = IntPtr.Zero;
            return value;
        }

        /// <summary>
        /// This overload includes the first entry.
        /// </summary>
        private static String GetAddressList(IntPtr firstPtr)
        {
            String value = GetAddressList(firstPtr, true);
            return value;
        }

        private static String GetAddressList(IntPtr firstPtr, bool readFirstAddress)
        {
            // A zero pointer gives an empty string.
            if (firstPtr == IntPtr.Zero)
                return "";
            // One wrapper walks the whole chain by moving its pointer. It never owns any entry.
            IP_ADDR_STRING ip = new IP_ADDR_STRING(firstPtr);

            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            if (readFirstAddress)
                sb.Append(GetIPAddress(ip.IpAddress));

            while (ip.Next != IntPtr.Zero && ip.Next != ip.ptr)
            {
                ip.ptr = ip.Next;
                sb.Append(" " + GetIPAddress(ip.IpAddress));
            }
            // Cleared so the finalizer does not pass a borrowed pointer to FreeHLocal.
            ip.ptr = IntPtr.Zero;
            return sb.ToString();
        }
    }

    /// <summary>
    /// Plain result holder filled by GetNetworkParams. Its strings start empty, never null.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class NetworkParameters
    {
        public string hostName = "";
        public string domainName = "";
        public string dnsServer = "";
        public string otherDNSServers = "";
        public int nodeType = 0;
        public string scopeId = "";
        public bool routingEnabled = false;
        public bool proxyEnabled = false;
        public bool dnsEnabled = false;
    }

    /// <summary>
    /// Plain result holder filled by GetAdapterInfo. Address lists are space-separated strings.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class IPInterface
    {
        private static DateTime BaseDateTime = new DateTime(1970, 1, 1, 0, 0, 0, 0);

        public int comboIndex = 0;
        public string adapterName = "";
        public string description = "";
        public string physicalAddress = "";
        public int index = 0;
        public int adapterType = 0;
        public bool dhcpEnabled = false;
        public string ipAddress = "";
        public string subnetMask = "";
        public string otherIPAddresses = "";
        public string gateways = "";
        public string dhcpServers = "";
        public string dnsServer = "";
        public bool usesWINS = false;
        public string primaryWINSServer = "";
        public string secondaryWINSServer = "";
        /// <summary>
        /// Lease fields default to the epoch with no time zone conversion, unlike values copied
        /// from an adapter.
        /// </summary>
        public DateTime leaseObtained = BaseDateTime;
        public DateTime leaseExpires = BaseDateTime;
    }
}
