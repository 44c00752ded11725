/*
 * Converts data between raw bytes and several text encodings (uuencode, Base64, quoted-printable,
 * URL escaping, yEnc and hex), computes MD5 or SHA1 digests, and runs two routines that hand data
 * to ipw61b2 with the ISO-2022-JP name, either file to file or in memory. Each public entry point
 * passes an operation code to RunOperation, which marks the instance busy, sets g to a source and
 * h to a destination, then dispatches on k to one routine that streams from g to h. For in-memory
 * operations the result is copied from h back into decodedData or encodedData, while for file
 * operations those same fields hold paths. The uuencode routines share the 63-byte window v and
 * the cursors s and t, and ez depends on ec having left the first data line at the front of v.
 */
using System;
using nsoftware.core;
using nsoftware.core.j2cs;

namespace nsoftware.core
{
	internal class ipw61c3 : ipw61b6
	{
		private static j2cs.ipw61s md5Algorithm;
		private static j2cs.ipw61s sha1Algorithm;
		/// <summary>
		/// Marker that ez looks for in v to find where the data lines end; the static constructor
		/// derives uuEndMarkerBytes from it.
		/// </summary>
		private static j2cs.ipw61s uuEndMarker;
		private static byte[] uuEndMarkerBytes;
		/// <summary>
		/// Filled by e3 with 64 symbols that ex indexes with 6-bit values, so every index from 0 to
		/// 63 must be set.
		/// </summary>
		private static char[] base64Alphabet;
		/// <summary>
		/// Reverse table for ey: each entry is a 6-bit value, or -1 for a byte ey skips, or 99 for
		/// the padding marker.
		/// </summary>
		private static sbyte[] base64Values;
		/// <summary>
		/// Cached length of base64Values, so ey can reject bytes of 128 and above before it indexes
		/// the table.
		/// </summary>
		private static int base64ValuesLength;
		/// <summary>
		/// Upper-case hex digits that EncodeHex indexes with each nibble.
		/// </summary>
		private static char[] hexDigits;
		/// <summary>
		/// Source of the running operation: a file built from a path, or an ipw61c over an
		/// in-memory array. CloseStreams clears it.
		/// </summary>
		internal j2cs.ipw61q g;
		/// <summary>
		/// Destination of the running operation: the output file from OpenOutputFile, or an ipw61e
		/// whose d() result becomes the in-memory result.
		/// </summary>
		internal j2cs.ipw61q h;
		/// <summary>
		/// Position in v for the uuencode routines. It is the read position in ez and the input
		/// offset in eu.
		/// </summary>
		internal int s;
		/// <summary>
		/// Position in w. It is the output length in eu and ez, and the length of the pending line
		/// in e2 and FlushQuotedLine.
		/// </summary>
		internal int t;
		/// <summary>
		/// Two 100-byte line buffers that FlushQuotedLine alternates between, so the tail of a
		/// split line can go into one buffer while the other is written.
		/// </summary>
		internal byte[][] u;
		/// <summary>
		/// 63 bytes is one full uuencode line for 45 input bytes: 1 length byte, 60 symbols and CR
		/// LF.
		/// </summary>
		internal byte[] v;
		/// <summary>
		/// The buffer of u currently being filled; it starts as u[0].
		/// </summary>
		internal byte[] w;
		/// <summary>
		/// Stays null unless the owner given to the constructor is an ipw61cf; cw forwards progress
		/// to it.
		/// </summary>
		private ipw61cf progressTarget = null;
		/// <summary>
		/// Holds 0 when idle; RunOperation refuses to start while it holds any other value.
		/// </summary>
		private int currentOperation;
		/// <summary>
		/// cv keeps this at 1 or more.
		/// </summary>
		private int countSetting = 1;
		private bool overwrite = false;
		/// <summary>
		/// Selects the format in RunOperation: 0 uuencode, 1 Base64, 2 quoted-printable, 3 URL
		/// escaping, 4 the ISO-2022-JP routines, 5 yEnc, 6 MD5 and 7 SHA1 (encode operations only),
		/// 8 hex (in-memory operations only).
		/// </summary>
		protected internal int k = 0;
		/// <summary>
		/// Name written into uuencode and yEnc headers. When decoding, it is set from the header
		/// that was read.
		/// </summary>
		private j2cs.ipw61s fileName = j2cs.ipw61s.e("");
		private j2cs.ipw61s uuPermissions = j2cs.ipw61s.e("755");
		/// <summary>
		/// In-memory encoded data; for file operations it holds the bytes of the encoded file's
		/// path instead.
		/// </summary>
		private byte[] encodedData = ipw61bp.b;
		/// <summary>
		/// In-memory decoded data, or the decoded file's path. ec also reads it as a requested
		/// output name.
		/// </summary>
		private byte[] decodedData = ipw61bp.b;
		private bool optionFlag;
		private int maxFileSize = 0;
		/// <summary>
		/// Index into u of the buffer currently in w; FlushQuotedLine flips it between 0 and 1.
		/// </summary>
		internal int vl = 0;
		/// <summary>
		/// yEnc part size. A value of 0 or less, or one at least as large as the input, gives a
		/// single part.
		/// </summary>
		private long partSize = 0L;
		/// <summary>
		/// Number of encoded bytes per yEnc line; it is also the value written after line= in the
		/// begin line.
		/// </summary>
		private int yencLineLength = 128;
		/// <summary>
		/// With 0 the whole-data yEnc checksum is skipped. With 1, eq checks it only when the last
		/// trailer holds a readable value; any other value makes eq always check it.
		/// </summary>
		private int crcMode = 0;
		/// <summary>
		/// When false, ex writes no line break after each 76 output characters.
		/// </summary>
		private bool insertLineBreaks = true;

		/// <summary>
		/// Allocates the quoted-printable buffer pair and the uuencode window, points w at u[0],
		/// and fills the static tables through e3, which writes into the arrays the static
		/// constructor allocated.
		/// </summary>
		public ipw61c3(object owner, object parent) : base(parent)
		{
			if (owner is ipw61cf)
			{
				progressTarget = (ipw61cf)owner;
			}
			u = new byte[2][];
			u[0] = new byte[100];
			u[1] = new byte[100];
			v = new byte[63];
			w = u[vl];
			e3();
		}

		/// <summary>
		/// Handles MaxFileSize itself and passes any other setting name to the base class. When b()
		/// on the setting is false, the value from f() goes to jb and ipw61bp.d is returned;
		/// otherwise el() is returned appended to ipw61bp.d.
		/// </summary>
		protected internal override j2cs.ipw61s c9(ipw61en setting)
		{
			j2cs.ipw61s result;
			if (setting.a(j2cs.ipw61s.e("MaxFileSize")))
			{
				if (!setting.b())
				{
					jb(setting.f());
					result = ipw61bp.d;
				}
				else
				{
					result = j2cs.ipw61s.e(j2cs.ipw61s.c(ipw61bp.d) + el());
				}
			}
			else
			{
				result = base.c9(setting);
			}
			return result;
		}

		/// <summary>
		/// Each of the four public entry points only passes a code to cx: eo 1 (file decode), eg 3
		/// (memory decode), er 2 (file encode) and en 4 (memory encode).
		/// </summary>
		public void eo()
		{
			cx(1);
		}

		public void eg()
		{
			cx(3);
		}

		public void er()
		{
			cx(2);
		}

		public void en()
		{
			cx(4);
		}

		public int eh()
		{
			int result = countSetting;
			return result;
		}

		/// <summary>
		/// A value of zero or below is stored as 1.
		/// </summary>
		public void cv(int value)
		{
			countSetting = value > 0 ? value : 1;
		}

		public j2cs.ipw61s em()
		{
			j2cs.ipw61s result = fileName;
			return result;
		}

		public void r(j2cs.ipw61s value)
		{
			// A null value is replaced with ipw61bp.d, so the header code does not get null from
			// this setter.
			fileName = value != null ? value : ipw61bp.d;
		}

		public void dy(byte[] value)
		{
			// The array is first passed through ipw61b2.k and then stored whole through bu.
			value = ipw61b2.k(value);
			bu(value, 0, value.Length);
		}

		public void bu(byte[] value, int offset, int length)
		{
			// Stores the result of ipw61b2.a2 over the given range and replaces any earlier value;
			// bv does the same for encodedData.
			decodedData = ipw61b2.a2(value, offset, length);
		}

		public byte[] e0()
		{
			byte[] result = decodedData;
			return result;
		}

		public void dz(byte[] value)
		{
			value = ipw61b2.k(value);
			bv(value, 0, value.Length);
		}

		public void bv(byte[] value, int offset, int length)
		{
			encodedData = ipw61b2.a2(value, offset, length);
		}

		public byte[] ed()
		{
			byte[] result = encodedData;
			return result;
		}

		public bool es()
		{
			bool result = overwrite;
			return result;
		}

		public void cf(bool value)
		{
			overwrite = value;
		}

		public bool ee()
		{
			bool result = optionFlag;
			return result;
		}

		public void cg(bool value)
		{
			optionFlag = value;
		}

		public int et()
		{
			int result = k;
			return result;
		}

		public void cy(int value)
		{
			k = value;
		}

		public long el()
		{
			long result = maxFileSize;
			return result;
		}

		public void jb(long value)
		{
		}

		public j2cs.ipw61s ev()
		{
			j2cs.ipw61s result = uuPermissions;
			return result;
		}

		public void p(j2cs.ipw61s value)
		{
			uuPermissions = value != null ? value : ipw61bp.d;
		}

		/// <summary>
		/// Passes v, start, v, 0 and keep to ipw61v.b to bring the kept bytes to the front, then
		/// asks g.v for up to 63 - keep more bytes at position keep. A -1 count counts as zero. The
		/// caller can therefore spot input with no new data when the returned text is still exactly
		/// keep long.
		/// </summary>
		private j2cs.ipw61s ShiftAndFill(int start, int keep)
		{
			j2cs.ipw61v.b(v, start, v, 0, keep);
			int read = g.v(v, keep, 63 - keep);
			if (read == -1)
			{
				read = 0;
			}
			j2cs.ipw61s result = ipw61b2.ax(v, 0, read + keep);
			return result;
		}

		/// <summary>
		/// Scans g for a uuencode header in three states: state 1 looks for "begin ", state 2 takes
		/// the text up to the next space as uuPermissions, and state 3 gathers the name up to the
		/// end of the line. It sets and returns fileName, and leaves the bytes after the header
		/// line at the front of v for ez.
		/// </summary>
		internal j2cs.ipw61s ec()
		{
			int index;
			int remaining;
			j2cs.ipw61r nameBuilder = null;
			int state = 1;
			// Text of decodedData; in a file decode it is the requested output path, and it
			// decides below how the entry name is used.
			j2cs.ipw61s requestedName = ipw61b2.h(decodedData);
			j2cs.ipw61s buffer = ShiftAndFill(0, 0);
			int length;
			while (true)
			{
				switch (state)
				{
					case 1:
						if ((index = buffer.j("begin ")) != -1)
						{
							state = 2;
							remaining = buffer.s() - (index + 6);
							buffer = ShiftAndFill(index + 6, remaining);
						}
						else
						{
							// Keeps the last five characters so that a "begin " split across two
							// fills is still found. If the refill adds nothing, the buffer stays
							// five long and the input has no header.
							buffer = ShiftAndFill(buffer.s() - 5, 5);
							if (buffer.s() == 5)
							{
								throw new ipw61bn(1, j2cs.ipw61s.e("Protocol error."));
							}
						}
						break;
					case 2:
						// With no space in view, the scan goes back to state 1 to look for another
						// "begin ".
						if ((index = buffer.j(" ")) != -1)
						{
							uuPermissions = j2cs.ipw61s.e(buffer.d(0, index));
							state = 3;
							remaining = buffer.s() - (index + 1);
							nameBuilder = new j2cs.ipw61r();
							buffer = ShiftAndFill(index + 1, remaining);
						}
						else
						{
							state = 1;
						}
						break;
					case 3:
						// Once the line end is in view, the name is the text gathered so far plus
						// the text before the line end.
						if ((index = buffer.j("\n")) != -1)
						{
							remaining = buffer.s() - (index + 1);
							ShiftAndFill(index + 1, remaining);
							// When the position of "\r\n" is the one just before the LF, index is
							// stepped back so that the CR is left out of the name.
							if (buffer.j("\r\n") + 1 == index)
							{
								index--;
							}
							// EntryFileName keeps only the last path component of the name taken
							// from the header.
							buffer = EntryFileName(j2cs.ipw61s.l(nameBuilder.g(), j2cs.ipw61s.e(buffer.d(0, index))));
							// Names are tried in order. If requestedName passes f(ipw61bp.o), the
							// entry name is appended to it; any other non-empty requestedName is
							// used unchanged; otherwise the same f test on the current fileName
							// decides between appending and using the entry name alone. For
							// example, with both empty, "begin 644 docs/a.txt" gives a.txt.
							if (requestedName.f(ipw61bp.o))
							{
								fileName = j2cs.ipw61s.l(requestedName, buffer);
							}
							else if (requestedName.s() > 0)
							{
								fileName = requestedName;
							}
							else if (fileName.f(ipw61bp.o))
							{
								fileName = j2cs.ipw61s.l(fileName, buffer);
							}
							else
							{
								fileName = buffer;
							}
							return fileName;
						}
						// No line end yet: all but the last character joins the name, and the last
						// is kept for the next scan. An empty refill means the header line never
						// ended.
						length = buffer.s();
						nameBuilder.i(buffer.d(0, length - 1));
						buffer = ShiftAndFill(length - 1, 1);
						if (buffer.s() == 1)
						{
							throw new ipw61bn(1, j2cs.ipw61s.e("Protocol error."));
						}
						break;
				}
			}
		}

		/// <summary>
		/// Path.GetFileName drops any directory part, so dir/a.txt becomes a.txt. An
		/// ArgumentException from invalid path characters is reported as a protocol error.
		/// </summary>
		private static j2cs.ipw61s EntryFileName(j2cs.ipw61s name)
		{
			j2cs.ipw61s result;
			try
			{
				result = j2cs.ipw61s.e(System.IO.Path.GetFileName(j2cs.ipw61s.c(name)));
			}
			catch (ArgumentException)
			{
				throw new ipw61bn(1, j2cs.ipw61s.e("Protocol error."));
			}
			return result;
		}

		/// <summary>
		/// With overwrite false, an existing file fails at once with code 8. Existence is checked
		/// before the open so that, if the open fails, code 4 (an existing file) can be told apart
		/// from code 3 (a file that could not be created).
		/// </summary>
		private void OpenOutputFile(j2cs.ipw61s path)
		{
			bool exists = new System.IO.FileInfo(j2cs.ipw61s.c(path)).Exists;
			if (!overwrite)
			{
				if (exists)
				{
					throw new ipw61bn(8, j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.e("File \""), path), j2cs.ipw61s.e("\" exists and Overwrite is set to false.")));
				}
			}
			try
			{
				h = new j2cs.ipw61u(j2cs.ipw61s.c(path));
			}
			catch (System.IO.IOException)
			{
				if (exists)
				{
					throw new ipw61bn(4, j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.e("Cannot open file \""), path), j2cs.ipw61s.e("\".")));
				}
				else
				{
					throw new ipw61bn(3, j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.e("Cannot create file \""), path), j2cs.ipw61s.e("\".")));
				}
			}
		}

		/// <summary>
		/// Each close has its own try, so an IOException from g does not leave h open. Both fields
		/// are then cleared so the next operation starts with no streams.
		/// </summary>
		private void CloseStreams()
		{
			try
			{
				if (g != null)
				{
					g.w();
				}
			}
			catch (System.IO.IOException)
			{
			}
			try
			{
				if (h != null)
				{
					h.w();
				}
			}
			catch (System.IO.IOException)
			{
			}
			g = null;
			h = null;
		}

		public int ei()
		{
			int result = 0;
			return result;
		}

		public void cx(int operation)
		{
			RunOperation(operation);
		}

		/// <summary>
		/// Marks the instance busy, opens the source and destination for the operation code, and
		/// dispatches on k. Codes 1 and 2 use files named by encodedData and decodedData; codes 3
		/// and 4 wrap the in-memory arrays and copy the result back. The finally block reports 100,
		/// closes both streams and clears currentOperation after both success and failure, so a
		/// failed call does not leave the instance busy.
		/// </summary>
		private void RunOperation(int operation)
		{
			// The busy test and the claim run between ipw61g.d and ipw61g.c on base.s. ipw61g.c
			// sits in a finally block, so it also runs when the busy error is thrown.
			j2cs.ipw61g.d(base.s);
			try
			{
				if (currentOperation != 0)
				{
					throw new ipw61bn(9, j2cs.ipw61s.e("Control is busy."));
				}
				currentOperation = operation;
			}
			finally
			{
				j2cs.ipw61g.c(base.s);
			}
			// Progress 1 is reported only after the claim succeeds.
			cw(1);
			try
			{
				switch (operation)
				{
					case 1:
						try
						{
							// A missing input file is reported with code 4 and its path.
							g = new j2cs.ipw61l(j2cs.ipw61s.c(ipw61b2.h(encodedData)));
						}
						catch (System.IO.FileNotFoundException)
						{
							throw new ipw61bn(4, j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.e("Cannot open file \""), ipw61b2.h(encodedData)), j2cs.ipw61s.e("\".")));
						}
						// For uuencode, ec parses the header before the output is opened, because
						// its result names the output file. The other formats write to the path
						// held in decodedData.
						OpenOutputFile(k == 0 ? ec() : ipw61b2.h(decodedData));
						switch (k)
						{
							case 0:
								ez();
								break;
							case 1:
								ey();
								break;
							case 2:
								ek();
								break;
							case 3:
								ew();
								break;
							case 4:
								ef();
								break;
							case 5:
								eq();
								break;
						}
						break;
					case 2:
						try
						{
							g = new j2cs.ipw61l(j2cs.ipw61s.c(ipw61b2.h(decodedData)));
						}
						catch (System.IO.FileNotFoundException)
						{
							throw new ipw61bn(4, j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.e("Cannot open file \""), ipw61b2.h(decodedData)), j2cs.ipw61s.e("\".")));
						}
						OpenOutputFile(ipw61b2.h(encodedData));
						switch (k)
						{
							case 0:
								// An empty fileName is replaced with the encoded file's path for
								// the uuencode begin line.
								if (fileName.s() == 0)
								{
									fileName = ipw61b2.h(encodedData);
								}
								eu();
								break;
							case 1:
								ex();
								break;
							case 2:
								e2();
								break;
							case 3:
								ep();
								break;
							case 4:
								e1();
								break;
							case 6:
								q(md5Algorithm);
								break;
							case 7:
								q(sha1Algorithm);
								break;
							case 5:
								ej();
								break;
						}
						break;
					case 3:
						// In an in-memory uuencode decode, ec runs only to set fileName and prime
						// v for ez; its return value is not used as a path.
						g = new j2cs.ipw61c(encodedData);
						h = new j2cs.ipw61e();
						switch (k)
						{
							case 0:
								ec();
								ez();
								break;
							case 1:
								ey();
								break;
							case 2:
								ek();
								break;
							case 3:
								ew();
								break;
							case 4:
								ef();
								break;
							case 5:
								eq();
								break;
							case 8:
								DecodeHex();
								break;
						}
						// The destination's d() result replaces decodedData.
						decodedData = ((j2cs.ipw61e)h).d();
						break;
					case 4:
						g = new j2cs.ipw61c(decodedData);
						h = new j2cs.ipw61e();
						switch (k)
						{
							case 0:
								// In-memory uuencode requires a non-empty decodedData.
								if (decodedData.Length == 0)
								{
									throw new ipw61bn(7, j2cs.ipw61s.e("No FileName is provided."));
								}
								eu();
								break;
							case 1:
								ex();
								break;
							case 2:
								e2();
								break;
							case 3:
								ep();
								break;
							case 4:
								e1();
								break;
							case 6:
								q(md5Algorithm);
								break;
							case 7:
								q(sha1Algorithm);
								break;
							case 5:
								ej();
								break;
							case 8:
								EncodeHex();
								break;
						}
						encodedData = ((j2cs.ipw61e)h).d();
						break;
				}
			}
			catch (System.IO.IOException ex)
			{
				// An IOException from any routine is wrapped in ipw61bn.
				throw new ipw61bn(ex);
			}
			finally
			{
				cw(100);
				CloseStreams();
				currentOperation = 0;
			}
		}

		/// <summary>
		/// Fills the static tables in place. base64Alphabet is written in index order, and
		/// base64Values gets one entry per byte value, each a 6-bit value, -1 or 99.
		/// </summary>
		internal void e3()
		{
			int index = 0;
			base64Alphabet[index++] = (char)0x41;
			base64Alphabet[index++] = (char)0x42;
			base64Alphabet[index++] = (char)0x43;
			base64Alphabet[index++] = (char)0x44;
			base64Alphabet[index++] = (char)0x45;
			base64Alphabet[index++] = (char)0x46;
			base64Alphabet[index++] = (char)0x47;
			base64Alphabet[index++] = (char)0x48;
			base64Alphabet[index++] = (char)0x49;
			base64Alphabet[index++] = (char)0x4a;
			base64Alphabet[index++] = (char)0x4b;
			base64Alphabet[index++] = (char)0x4c;
			base64Alphabet[index++] = (char)0x4d;
			base64Alphabet[index++] = (char)0x4e;
			base64Alphabet[index++] = (char)0x4f;
			base64Alphabet[index++] = (char)0x50;
			base64Alphabet[index++] = (char)0x51;
			base64Alphabet[index++] = (char)0x52;
			base64Alphabet[index++] = (char)0x53;
			base64Alphabet[index++] = (char)0x54;
			base64Alphabet[index++] = (char)0x55;
			base64Alphabet[index++] = (char)0x56;
			base64Alphabet[index++] = (char)0x57;
			base64Alphabet[index++] = (char)0x58;
			base64Alphabet[index++] = (char)0x59;
			base64Alphabet[index++] = (char)0x5a;
			base64Alphabet[index++] = (char)0x61;
			base64Alphabet[index++] = (char)0x62;
			base64Alphabet[index++] = (char)0x63;
			base64Alphabet[index++] = (char)0x64;
			base64Alphabet[index++] = (char)0x65;
			base64Alphabet[index++] = (char)0x66;
			base64Alphabet[index++] = (char)0x67;
			base64Alphabet[index++] = (char)0x68;
			base64Alphabet[index++] = (char)0x69;
			base64Alphabet[index++] = (char)0x6a;
			base64Alphabet[index++] = (char)0x6b;
			base64Alphabet[index++] = (char)0x6c;
			base64Alphabet[index++] = (char)0x6d;
			base64Alphabet[index++] = (char)0x6e;
			base64Alphabet[index++] = (char)0x6f;
			base64Alphabet[index++] = (char)0x70;
			base64Alphabet[index++] = (char)0x71;
			base64Alphabet[index++] = (char)0x72;
			base64Alphabet[index++] = (char)0x73;
			base64Alphabet[index++] = (char)0x74;
			base64Alphabet[index++] = (char)0x75;
			base64Alphabet[index++] = (char)0x76;
			base64Alphabet[index++] = (char)0x77;
			base64Alphabet[index++] = (char)0x78;
			base64Alphabet[index++] = (char)0x79;
			base64Alphabet[index++] = (char)0x7a;
			base64Alphabet[index++] = (char)0x30;
			base64Alphabet[index++] = (char)0x31;
			base64Alphabet[index++] = (char)0x32;
			base64Alphabet[index++] = (char)0x33;
			base64Alphabet[index++] = (char)0x34;
			base64Alphabet[index++] = (char)0x35;
			base64Alphabet[index++] = (char)0x36;
			base64Alphabet[index++] = (char)0x37;
			base64Alphabet[index++] = (char)0x38;
			base64Alphabet[index++] = (char)0x39;
			base64Alphabet[index++] = (char)0x2b;
			base64Alphabet[index++] = (char)0x2f;
			// index restarts at 0 for the reverse table.
			index = 0;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)62;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)63;
			base64Values[index++] = (sbyte)52;
			base64Values[index++] = (sbyte)53;
			base64Values[index++] = (sbyte)54;
			base64Values[index++] = (sbyte)55;
			base64Values[index++] = (sbyte)56;
			base64Values[index++] = (sbyte)57;
			base64Values[index++] = (sbyte)58;
			base64Values[index++] = (sbyte)59;
			base64Values[index++] = (sbyte)60;
			base64Values[index++] = (sbyte)61;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)99;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)0;
			base64Values[index++] = (sbyte)1;
			base64Values[index++] = (sbyte)2;
			base64Values[index++] = (sbyte)3;
			base64Values[index++] = (sbyte)4;
			base64Values[index++] = (sbyte)5;
			base64Values[index++] = (sbyte)6;
			base64Values[index++] = (sbyte)7;
			base64Values[index++] = (sbyte)8;
			base64Values[index++] = (sbyte)9;
			base64Values[index++] = (sbyte)10;
			base64Values[index++] = (sbyte)11;
			base64Values[index++] = (sbyte)12;
			base64Values[index++] = (sbyte)13;
			base64Values[index++] = (sbyte)14;
			base64Values[index++] = (sbyte)15;
			base64Values[index++] = (sbyte)16;
			base64Values[index++] = (sbyte)17;
			base64Values[index++] = (sbyte)18;
			base64Values[index++] = (sbyte)19;
			base64Values[index++] = (sbyte)20;
			base64Values[index++] = (sbyte)21;
			base64Values[index++] = (sbyte)22;
			base64Values[index++] = (sbyte)23;
			base64Values[index++] = (sbyte)24;
			base64Values[index++] = (sbyte)25;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)-1;
			base64Values[index++] = (sbyte)26;
			base64Values[index++] = (sbyte)27;
			base64Values[index++] = (sbyte)28;
			base64Values[index++] = (sbyte)29;
			base64Values[index++] = (sbyte)30;
			base64Values[index++] = (sbyte)31;
			base64Values[index++] = (sbyte)32;
			base64Values[index++] = (sbyte)33;
			base64Values[index++] = (sbyte)34;
			base64Values[index++] = (sbyte)35;
			base64Values[index++] = (sbyte)36;
			base64Values[index++] = (sbyte)37;
			base64Values[index++] = (sbyte)38;
			base64Values[index++] = (sbyte)39;
			base64Values[index++] = (sbyte)40;
			base64Values[index++] = (sbyte)41;
			base64Values[index++] = (sbyte)42;
			base64Values[index++] = (sbyte)43;
			base64Values[index++] = (sbyte)44;
			base64Values[index++] = (sbyte)45;
			base64Values[index++] = (sbyte)46;
			base64Values[index++] = (sbyte)47;
			base64Values[index++] = (sbyte)48;
			base64Values[index++] = (sbyte)49;
			base64Values[index++] = (sbyte)50;
			base64Values[index++] = (sbyte)51;
		}

		public void ce(bool value)
		{
			insertLineBreaks = value;
		}

		/// <summary>
		/// Base64-encodes g into h three bytes at a time. A short final group is padded with one or
		/// two '=' and ends the loop, as does end of input at a group boundary. For example, the
		/// bytes 0x4D 0x61 0x6E give the indices 19, 22, 5 and 46.
		/// </summary>
		internal void ex()
		{
			byte[] group = new byte[3];
			int count, value;
			int lineLength = 0;
			do
			{
				count = 0;
				while (count < 3)
				{
					value = g.u();
					if (value == -1)
					{
						break;
					}
					group[count] = (byte)value;
					count++;
				}
				switch (count)
				{
					case 0:
						break;
					case 1:
						h.a(base64Alphabet[(group[0] >> 2) & 63]);
						h.a(base64Alphabet[(group[0] << 4) & 48]);
						h.a('=');
						h.a('=');
						break;
					case 2:
						h.a(base64Alphabet[(group[0] >> 2) & 63]);
						h.a(base64Alphabet[((group[0] << 4) & 48) + ((group[1] >> 4) & 15)]);
						h.a(base64Alphabet[(group[1] << 2) & 60]);
						h.a('=');
						break;
					case 3:
						h.a(base64Alphabet[(group[0] >> 2) & 63]);
						h.a(base64Alphabet[((group[0] << 4) & 48) + ((group[1] >> 4) & 15)]);
						h.a(base64Alphabet[((group[1] << 2) & 60) + ((group[2] >> 6) & 3)]);
						h.a(base64Alphabet[group[2] & 63]);
						break;
				}
				// Each group adds four symbols, so the line break comes after every 19 groups.
				lineLength += 4;
				if (lineLength == 76)
				{
					if (insertLineBreaks)
					{
						h.l(ipw61bp.k);
					}
					lineLength = 0;
				}
			}
			while (count == 3);
		}

		/// <summary>
		/// Decodes Base64 from g into h four symbols at a time. Bytes with no 6-bit value,
		/// including bytes of 128 and above, are skipped. End of input inside a group returns and
		/// drops that partial group.
		/// </summary>
		internal void ey()
		{
			sbyte[] group = new sbyte[4];
			int count, value;
			while (true)
			{
				count = 0;
				while (count < 4)
				{
					value = g.u();
					if (value == -1)
					{
						return;
					}
					if ((value < base64ValuesLength) && (base64Values[value] >= 0))
					{
						group[count++] = base64Values[value];
					}
				}
				// The 99 marker sets how many bytes the group yields: padding in both of the last
				// two positions gives 1, padding in the last only gives 2, and no padding gives 3.
				value = (group[3] == 99) ? ((group[2] == 99) ? 1 : 2) : 3;
				switch (value)
				{
					case 1:
						// & 0xff keeps only the low byte of each shifted combination.
						h.c(((group[0] << 2) | (group[1] >> 4)) & 0xff);
						break;
					case 2:
						h.c(((group[0] << 2) | (group[1] >> 4)) & 0xff);
						h.c(((group[1] << 4) | (group[2] >> 2)) & 0xff);
						break;
					case 3:
						h.c(((group[0] << 2) | (group[1] >> 4)) & 0xff);
						h.c(((group[1] << 4) | (group[2] >> 2)) & 0xff);
						h.c(((group[2] << 6) | group[3]) & 0xff);
						break;
				}
			}
		}

		/// <summary>
		/// Collects the whole input and converts it with ipw61b2.am and base.q.ai(). It passes the
		/// text through j2cs.ipw61i.a, then writes the bytes after k has been given the single byte
		/// 43 and the bytes of "%20".
		/// </summary>
		internal void ep()
		{
			ipw61j collected = new ipw61j();
			byte[] chunk = new byte[1000];
			int read;
			while ((read = g.a(chunk)) != -1)
			{
				collected.e(chunk, 0, read);
			}
			string encoded = j2cs.ipw61i.a(j2cs.ipw61s.c(ipw61b2.am(collected.ab(), base.q.ai())));
			ipw61j result = new ipw61j().r(ipw61b2.s(j2cs.ipw61s.e(encoded)));
			byte[] output = result.k(new byte[] {43}, ipw61b2.s(j2cs.ipw61s.e("%20"))).ab();
			h.l(output);
		}

		/// <summary>
		/// Reverses URL escaping. A "%" followed by two hex digits yields that byte and skips the
		/// digits, "+" yields 32, and any other character is written as its code. If the two
		/// characters after "%" cannot be read or parsed, the exception is caught and the "%" is
		/// written as it is, for example in "%zz".
		/// </summary>
		internal void ew()
		{
			ipw61j collected = new ipw61j();
			byte[] chunk = new byte[1000];
			int read;
			while ((read = g.a(chunk)) != -1)
			{
				collected.e(chunk, 0, read);
			}
			j2cs.ipw61s text = ipw61b2.g(collected.ab());
			int value;
			{
				int position;
				for (position = 0; position < text.s(); position++)
				{
					char current = text.p(position);
					value = current;
					if (current == '%')
					{
						try
						{
							value = int.Parse(text.d(position + 1, position + 3), System.Globalization.NumberStyles.HexNumber);
							position += 2;
						}
						catch (Exception)
						{
						}
					}
					else if (current == '+')
					{
						value = 32;
					}
					h.c(value);
				}
			}
		}

		/// <summary>
		/// Reads the whole input, turns it into text with ipw61b2.h, passes that to ipw61b2.m with
		/// the ISO-2022-JP name, and writes what m returns.
		/// </summary>
		internal void e1()
		{
			ipw61j collected = new ipw61j();
			byte[] chunk = new byte[1000];
			int read;
			while ((read = g.a(chunk)) != -1)
			{
				collected.e(chunk, 0, read);
			}
			h.l(ipw61b2.m(j2cs.ipw61s.c(ipw61b2.h(collected.ab())), "ISO-2022-JP"));
		}

		/// <summary>
		/// Reads the whole input, passes it with the ISO-2022-JP name to ipw61b2.am, and writes the
		/// result through ipw61b2.t.
		/// </summary>
		internal void ef()
		{
			ipw61j collected = new ipw61j();
			byte[] chunk = new byte[1000];
			int read;
			while ((read = g.a(chunk)) != -1)
			{
				collected.e(chunk, 0, read);
			}
			h.l(ipw61b2.t(ipw61b2.am(collected.ab(), j2cs.ipw61s.e("ISO-2022-JP"))));
		}

		/// <summary>
		/// Writes the begin line with uuPermissions and fileName, then one line for each block of
		/// up to 45 input bytes, then the closing lines. Each line starts with count + 32 and holds
		/// four symbols for every three bytes, so 45 bytes give a 63-byte line in w.
		/// </summary>
		internal void eu()
		{
			h.l(ipw61b2.t(j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.e("begin "), uuPermissions), j2cs.ipw61s.e(" ")), fileName), ipw61bp.g)));
			int count;
			while ((count = g.v(v, 0, 45)) != -1)
			{
				// Zeroing the two bytes after the block makes a final partial triple encode with
				// zero padding. For example, 10 bytes give the length byte 42 and 16 symbols.
				v[count] = v[count + 1] = (byte)0;
				w[0] = (byte)(count + 32);
				s = 0;
				t = 1;
				while (s < count)
				{
					int value = v[s] >> 2;
					// A 6-bit value of 0 is written as 0x60 rather than 32; ez maps 96 back to 0.
					w[t++] = (byte)((value == 0) ? 0x60 : (value + 32));
					value = ((v[s] & 3) << 4) | ((v[s + 1] & 0xff) >> 4);
					w[t++] = (byte)((value == 0) ? 0x60 : (value + 32));
					value = ((v[s + 1] & 15) << 2) | ((v[s + 2] & 0xff) >> 6);
					w[t++] = (byte)((value == 0) ? 0x60 : (value + 32));
					value = v[s + 2] & 63;
					w[t++] = (byte)((value == 0) ? 0x60 : (value + 32));
					s += 3;
				}
				w[t++] = (byte)13;
				w[t++] = (byte)10;
				h.j(w, 0, t);
			}
			// The closing lines are the zero-length line followed by the end marker.
			h.l(ipw61b2.t(j2cs.ipw61s.e("`\r\nend\r\n")));
		}

		/// <summary>
		/// Decodes uuencode lines from v, which ec has left holding the first data line at index 0.
		/// It stops at a line whose length byte is 96, or after the line where the end marker
		/// appears. Any exception, including an index beyond the buffers from a malformed line,
		/// becomes a protocol error.
		/// </summary>
		internal void ez()
		{
			bool done = false;
			try
			{
				while (!done)
				{
					if (v[0] == 96)
					{
						break;
					}
					int byteCount;
					if (ipw61j.j(v, uuEndMarkerBytes) != -1)
					{
						// When the end marker is in the window, the count is capped by the
						// marker's position, so the marker is not decoded as data.
						byteCount = Math.Min(ipw61j.j(v, uuEndMarkerBytes) - 1, v[0] - 32);
						done = true;
					}
					else
					{
						byteCount = v[0] - 32;
					}
					s = 1;
					t = 0;
					// Every four symbols give three bytes, so t can run up to two past byteCount;
					// only byteCount bytes are written.
					while (t < byteCount)
					{
						int first = v[s++];
						first = (first == 96) ? 0 : first - 32;
						int second = v[s++];
						second = (second == 96) ? 0 : second - 32;
						w[t++] = (byte)((first << 2) + (second >> 4));
						int third = v[s++];
						third = (third == 96) ? 0 : third - 32;
						w[t++] = (byte)((second << 4) + (third >> 2));
						int fourth = v[s++];
						fourth = (fourth == 96) ? 0 : fourth - 32;
						w[t++] = (byte)((third << 6) + fourth);
					}
					h.j(w, 0, byteCount);
					// Skips an LF or a CR LF, so s points at the next line.
					if (v[s] == 10)
					{
						s++;
					}
					else if ((v[s] == 13) && (v[s + 1] == 10))
					{
						s += 2;
					}
					// Moves what remains of the window to the front and refills s bytes after it.
					// For example, a full 45-byte line uses positions 0 to 62, s reaches 63,
					// nothing is moved and the whole window is refilled.
					if (s < 63)
					{
						j2cs.ipw61v.b(v, s, v, 0, 63 - s);
					}
					g.v(v, 63 - s, s);
				}
			}
			catch (Exception)
			{
				throw new ipw61bn(1, j2cs.ipw61s.e("Protocol error."));
			}
		}

		/// <summary>
		/// Bytes that e2 writes as they are: 0x20 to 0x7e except 0x3d, plus tab. 0x3d is excluded
		/// because e2 uses it to start each escape.
		/// </summary>
		private static bool IsPrintable(int value)
		{
			bool result = (value >= 0x20 && value <= 0x3c) || (value >= 0x3e && value <= 0x7e) || (value == 0x9);
			return result;
		}

		/// <summary>
		/// Ends the pending line in w with CR LF and switches w to the other buffer of u, which
		/// receives any carried text; t is left as the length of that carried text.
		/// </summary>
		private void FlushQuotedLine()
		{
			int breakAt = 75;
			vl = 1 - vl;
			byte[] next = u[vl];
			// An over-long line breaks at the first 0x3d from position 73, so no escape is split,
			// and otherwise at 75. The tail moves to the next buffer and a 0x3d soft break is
			// added. For example, t = 78 with no escape there gives 75 characters, the soft break
			// and CR LF, with 3 characters carried.
			if (t > 76)
			{
				for (int position = 73; position < t - 2; position++)
				{
					if (w[position] == 0x3d)
					{
						breakAt = position;
						break;
					}
				}
				t -= breakAt;
				j2cs.ipw61v.b(w, breakAt, next, 0, t);
				w[breakAt++] = (byte)0x3d;
			}
			else if (t > 0)
			{
				// At a hard line end, a trailing space or tab is replaced by 0x3d and carried,
				// followed by CR LF, to the start of the next buffer.
				breakAt = t;
				t = 0;
				byte last = w[breakAt - 1];
				if ((last == 0x20) || (last == 0x9))
				{
					w[breakAt - 1] = (byte)0x3d;
					next[0] = last;
					next[1] = (byte)0x0d;
					next[2] = (byte)0x0a;
					t = 3;
				}
			}
			else
			{
				// An empty line writes only CR LF.
				breakAt = 0;
			}
			w[breakAt++] = (byte)0x0d;
			w[breakAt++] = (byte)0x0a;
			h.j(w, 0, breakAt);
			w = next;
		}

		/// <summary>
		/// Encodes g as quoted-printable. A CR LF in the input becomes a hard break through
		/// FlushQuotedLine, printable bytes are copied, other bytes become 0x3d and two hex digits,
		/// and a line longer than 76 is split. Text left at the end of input is written with no
		/// line end.
		/// </summary>
		internal void e2()
		{
			int current = g.u();
			// next holds 0x0a when no byte has been read ahead. After a CR with no LF, next holds
			// the byte read ahead, and that byte becomes the next current instead of being lost.
			int next = 0x0a;
			t = 0;
			while (current != -1)
			{
				if ((current == 0x0d) && ((next = g.u()) == 0x0a))
				{
					FlushQuotedLine();
					current = g.u();
					continue;
				}
				if (IsPrintable(current))
				{
					w[t++] = (byte)current;
				}
				else
				{
					j2cs.ipw61s hex = ipw61b2.n(current);
					w[t++] = (byte)0x3d;
					// A one-digit result from ipw61b2.n gets a leading 0x30, so every escape is
					// three bytes long.
					if (hex.s() == 1)
					{
						w[t++] = (byte)0x30;
						w[t++] = (byte)hex.p(0);
					}
					else
					{
						w[t++] = (byte)hex.p(0);
						w[t++] = (byte)hex.p(1);
					}
				}
				if (t > 76)
				{
					FlushQuotedLine();
				}
				current = next == 0x0a ? g.u() : next;
				next = 0x0a;
			}
			if (t > 0)
			{
				h.j(w, 0, t);
			}
		}

		/// <summary>
		/// Decodes quoted-printable. A 0x3d must be followed by two bytes: CR LF is a soft break
		/// and is dropped, and a hex pair gives one byte, so "3D" yields 61. A short read or a pair
		/// that is not hex is a protocol error.
		/// </summary>
		internal void ek()
		{
			int current;
			byte[] pair = new byte[2];
			while ((current = g.u()) != -1)
			{
				if ((char)current == 0x3d)
				{
					int read = g.a(pair);
					if (read != 2)
					{
						throw new ipw61bn(1, j2cs.ipw61s.e("Protocol error."));
					}
					if ((pair[0] == 13) && (pair[1] == 10))
					{
						continue;
					}
					try
					{
						int value = int.Parse(j2cs.ipw61s.c(ipw61b2.g(pair)), System.Globalization.NumberStyles.HexNumber);
						h.c(value);
					}
					catch (FormatException)
					{
						throw new ipw61bn(1, j2cs.ipw61s.e("Protocol error."));
					}
				}
				else
				{
					h.c(current);
				}
			}
		}

		/// <summary>
		/// Creates the digest named by algorithm, hashes all of g.stream in one call, and passes
		/// the returned digest to h.l as it is. Any failure is wrapped in ipw61bn.
		/// </summary>
		internal void q(j2cs.ipw61s algorithm)
		{
			try
			{
				HashFunction digest = HashFunction.Create(j2cs.ipw61s.c(algorithm));
				h.l(digest.ComputeHash(g.stream));
			}
			catch (Exception ex)
			{
				throw new ipw61bn(ex);
			}
		}

		/// <summary>
		/// Writes each byte as two hex digits, high nibble first, so 0xAF becomes A and then F.
		/// </summary>
		private void EncodeHex()
		{
			try
			{
				byte[] single = new byte[1];
				while (g.a(single) == 1)
				{
					h.a(hexDigits[(single[0] >> 4) & 15]);
					h.a(hexDigits[single[0] & 15]);
				}
			}
			catch (Exception ex)
			{
				throw new ipw61bn(ex);
			}
		}

		/// <summary>
		/// Reads two characters at a time and stops when fewer than two come back, so an odd
		/// trailing character is dropped.
		/// </summary>
		private void DecodeHex()
		{
			try
			{
				byte[] pair = new byte[2];
				byte[] output = new byte[1];
				while (g.a(pair) == pair.Length)
				{
					// Subtracting 87 above 96, 55 above 64 and 48 otherwise maps a hex digit of
					// either case to 0 through 15. For example, the pair 51, 102 gives 3 and 15,
					// which is the byte 0x3F.
					pair[0] = (byte)(pair[0] - (pair[0] > 96 ? 87 : pair[0] > 64 ? 55 : 48));
					output[0] = (byte)((pair[0] << 4) & 0xf0);
					pair[1] = (byte)(pair[1] - (pair[1] > 96 ? 87 : pair[1] > 64 ? 55 : 48));
					output[0] = (byte)(output[0] | (pair[1] & 15));
					h.l(output);
				}
			}
			catch (Exception ex)
			{
				throw new ipw61bn(ex);
			}
		}

		/// <summary>
		/// For example, part 2, line length 128, size 5000 and name x give "=ybegin part=2 line=128
		/// size=5000 name=x". Part 0 leaves out the part field.
		/// </summary>
		private j2cs.ipw61s YencBeginLine(int part, int lineLength, long size, j2cs.ipw61s name)
		{
			j2cs.ipw61s result = j2cs.ipw61s.l(j2cs.ipw61s.e("=ybegin" + ((part > 0) ? " part=" + part : "") + " line=" + lineLength + " size=" + size + " name="), name);
			return result;
		}

		/// <summary>
		/// When a checksum object is given, the hex text of its ay() value is appended.
		/// </summary>
		private j2cs.ipw61s YencEndLine(long size, ipw61c0 crc)
		{
			j2cs.ipw61s line = j2cs.ipw61s.e("=yend size=" + size);
			if (crc != null)
			{
				line = j2cs.ipw61s.l(line, j2cs.ipw61s.l(j2cs.ipw61s.e(""), ipw61b2.n((int)crc.ay())));
			}
			j2cs.ipw61s result = line;
			return result;
		}

		/// <summary>
		/// begin is 1-based and end is inclusive: offset 1000 with length 1000 gives begin=1001
		/// end=2000.
		/// </summary>
		private j2cs.ipw61s YencPartLine(long offset, long length)
		{
			j2cs.ipw61s result = j2cs.ipw61s.e("=ypart begin=" + (offset + 1L) + " end=" + (offset + length));
			return result;
		}

		/// <summary>
		/// The part checksum always follows pcrc32=. The whole-data checksum is appended only when
		/// totalCrc is given, which ej does for the last part.
		/// </summary>
		private j2cs.ipw61s YencPartEndLine(long part, long size, ipw61c0 partCrc, ipw61c0 totalCrc)
		{
			j2cs.ipw61s line = j2cs.ipw61s.l(j2cs.ipw61s.e("=yend size=" + size + " part=" + part + " pcrc32="), ipw61b2.n((int)partCrc.ay()));
			if (totalCrc != null)
			{
				line = j2cs.ipw61s.l(line, j2cs.ipw61s.l(j2cs.ipw61s.e(""), ipw61b2.n((int)totalCrc.ay())));
			}
			j2cs.ipw61s result = line;
			return result;
		}

		/// <summary>
		/// Encodes exactly count bytes from g and feeds each byte to whichever checksum objects are
		/// present. Each byte has 42 added modulo 256; the results 0, 10, 13 and 61 are written as
		/// 0x3d followed by the value plus 64. Input that ends early throws, and ej turns that into
		/// ipw61bn.
		/// </summary>
		private void YencEncodeBlock(long count, ipw61c0 partCrc, ipw61c0 totalCrc)
		{
			// The spare byte leaves room for an escape pair that starts just under the limit: with
			// a limit of 128, length 127 plus a pair reaches 129, the size of the array.
			byte[] line = new byte[yencLineLength + 1];
			int length = 0;
			for (; count > 0L; count--)
			{
				int value = g.u();
				if (value == -1)
				{
					throw new Exception();
				}
				if (partCrc != null)
				{
					partCrc.a(value);
				}
				if (totalCrc != null)
				{
					totalCrc.a(value);
				}
				// For example, input 19 becomes 61 and is written as 0x3d then 125, while input
				// 214 wraps to 0 and is written as 0x3d then 64.
				byte encoded = (byte)(value + 42);
				switch (encoded)
				{
					case 0:
					case 10:
					case 13:
					case 61:
						line[length++] = (byte)0x3d;
						line[length++] = (byte)(encoded + 64);
						break;
					default:
						line[length++] = encoded;
						break;
				}
				if (length >= yencLineLength)
				{
					h.j(line, 0, length);
					h.l(ipw61bp.k);
					length = 0;
				}
			}
			if (length > 0)
			{
				h.j(line, 0, length);
				h.l(ipw61bp.k);
			}
		}

		/// <summary>
		/// Writes yEnc for all of g, using the size from g.h(). When partSize is above 0 and below
		/// that size, each part gets a begin line, a part line, data and an end line with its own
		/// checksum. Otherwise a single begin line, the data and one end line are written. Header
		/// lines pass through base.q.z before they are written.
		/// </summary>
		internal void ej()
		{
			try
			{
				long total = g.h();
				ipw61c0 totalCrc = (crcMode == 0) ? null : new ipw61c0();
				if ((total > partSize) && (partSize > 0L))
				{
					long offset = 0L;
					int part = 1;
					while (offset < total)
					{
						ipw61c0 partCrc = new ipw61c0();
						h.l(base.q.z(j2cs.ipw61s.l(YencBeginLine(part, yencLineLength, total, fileName), ipw61bp.g)));
						// The last part takes whatever remains, so a size of 2500 with partSize
						// 1000 gives parts of 1000, 1000 and 500.
						long length = (offset + partSize) > total ? total - offset : partSize;
						h.l(base.q.z(j2cs.ipw61s.l(YencPartLine(offset, length), ipw61bp.g)));
						YencEncodeBlock(length, partCrc, totalCrc);
						// Only the trailer of the part that reaches the end carries the whole-data
						// checksum.
						j2cs.ipw61s trailer = j2cs.ipw61s.l(YencPartEndLine(part, length, partCrc, (offset + length == total) ? totalCrc : null), ipw61bp.g);
						h.l(base.q.z(trailer));
						offset += length;
						part++;
					}
				}
				else
				{
					h.l(base.q.z(j2cs.ipw61s.l(YencBeginLine(0, yencLineLength, total, fileName), ipw61bp.g)));
					YencEncodeBlock(total, null, totalCrc);
					j2cs.ipw61s trailer = j2cs.ipw61s.l(YencEndLine(total, totalCrc), ipw61bp.g);
					h.l(base.q.z(trailer));
				}
			}
			catch (Exception ex)
			{
				throw new ipw61bn(ex);
			}
		}

		/// <summary>
		/// Throws a protocol error naming prefix when k reports that line does not have it.
		/// </summary>
		private void RequirePrefix(j2cs.ipw61s line, j2cs.ipw61s prefix)
		{
			if (!line.k(j2cs.ipw61s.c(prefix)))
			{
				throw new ipw61bn(1, j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.e("Protocol error. "), prefix), j2cs.ipw61s.e(" not found.")));
			}
		}

		/// <summary>
		/// Finds key in line and passes the text after it to ipw61b2.ap. That text ends at the next
		/// space, else at the next tab, else at the end of the line. For example, key "size=" in
		/// "=yend size=584 part=1" gives 584. A missing key and a value that cannot be parsed raise
		/// different protocol errors.
		/// </summary>
		private int ReadTrailerValue(j2cs.ipw61s line, j2cs.ipw61s key)
		{
			int start = line.j(j2cs.ipw61s.c(key));
			int end, value;
			if (start != -1)
			{
				try
				{
					end = line.n(" ", start + key.s());
					if (end == -1)
					{
						end = line.n("\t", start + key.s());
					}
					if (end == -1)
					{
						end = line.s();
					}
					value = (int)ipw61b2.ap(line.d(start + key.s(), end));
				}
				catch (Exception)
				{
					throw new ipw61bn(1, j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.e("Protocol error. Trailer line contains a non valid "), key), j2cs.ipw61s.e(" value.")));
				}
			}
			else
			{
				throw new ipw61bn(1, j2cs.ipw61s.l(j2cs.ipw61s.l(j2cs.ipw61s.e("Protocol error. Trailer line does not contain a "), key), j2cs.ipw61s.e(" value.")));
			}
			return value;
		}

		/// <summary>
		/// Throws when the trailer value differs from the checksum's ay() taken as an int.
		/// </summary>
		private void VerifyCrc(j2cs.ipw61s line, j2cs.ipw61s key, ipw61c0 crc)
		{
			if (ReadTrailerValue(line, key) != (int)crc.ay())
			{
				throw new ipw61bn(1, j2cs.ipw61s.e("Protocol error. Failed CRC32 verification."));
			}
		}

		/// <summary>
		/// Reverses YencEncodeBlock for one line. A 61 means the next byte minus 64 is used, then
		/// 42 is subtracted, so the pair 61, 125 gives 19. partCrc must not be null; totalCrc may
		/// be null.
		/// </summary>
		private void YencDecodeLine(byte[] line, int length, ipw61c0 partCrc, ipw61c0 totalCrc)
		{
			for (int position = 0; position < length; position++)
			{
				int value = (int)((line[position] == 61) ? line[++position] - 64 : line[position]);
				try
				{
					value -= 42;
					h.c(value);
					partCrc.a(value);
					if (totalCrc != null)
					{
						totalCrc.a(value);
					}
				}
				catch (Exception ex)
				{
					throw new ipw61bn(ex);
				}
			}
		}

		/// <summary>
		/// Decodes yEnc line by line. Bytes other than CR and LF build up a line, and only a
		/// non-empty line reaches the state machine, so CR LF pairs and blank lines add no extra
		/// steps. State 1 requires a begin line and takes the name, state 2 requires a part line,
		/// and state 3 decodes data until an end line. After the input ends, crcMode decides
		/// whether the whole-data checksum is checked against the last trailer.
		/// </summary>
		internal void eq()
		{
			int current;
			int state = 1;
			byte[] line = new byte[4096];
			int length = 0;
			j2cs.ipw61s text;
			j2cs.ipw61s lastTrailer = null;
			ipw61c0 partCrc = new ipw61c0();
			ipw61c0 totalCrc = (crcMode == 0) ? null : new ipw61c0();
			while (true)
			{
				try
				{
					current = g.u();
				}
				catch (System.IO.IOException ex)
				{
					throw new ipw61bn(ex);
				}
				if (current == -1)
				{
					break;
				}
				if ((current != 13) && (current != 10))
				{
					line[length++] = (byte)current;
				}
				else if (length > 0)
				{
					text = ipw61b2.ax(line, 0, length);
					int nameIndex;
					switch (state)
					{
						case 1:
							RequirePrefix(text, j2cs.ipw61s.e("=ybegin "));
							nameIndex = text.j(" name=");
							fileName = j2cs.ipw61s.e((nameIndex == -1) ? "" : text.o(nameIndex + 6));
							// A begin line with a part field must be followed by a part line.
							state = (text.j(" part=") != -1) ? 2 : 3;
							break;
						case 2:
							RequirePrefix(text, j2cs.ipw61s.e("=ypart "));
							state = 3;
							break;
						case 3:
							if (text.k("=yend "))
							{
								if (text.j(" part=") != -1)
								{
									VerifyCrc(text, j2cs.ipw61s.e(""), partCrc);
								}
								// Each part starts with a fresh checksum, and the trailer is kept
								// for the final check.
								partCrc = new ipw61c0();
								lastTrailer = text;
								state = 1;
							}
							else
							{
								YencDecodeLine(line, length, partCrc, totalCrc);
							}
							break;
					}
					length = 0;
				}
			}
			// Mode 0 skips the check and mode 1 skips it when the last trailer has no readable
			// value. Any other mode falls through to the check.
			switch (crcMode)
			{
				case 0:
					return;
				case 1:
					try
					{
						ReadTrailerValue(lastTrailer, j2cs.ipw61s.e(""));
					}
					catch (Exception)
					{
						return;
					}
					break;
			}
			VerifyCrc(lastTrailer, j2cs.ipw61s.e(""), totalCrc);
		}

		/// <summary>
		/// Passes progress to progressTarget.au when the owner was an ipw61cf, and does nothing
		/// otherwise.
		/// </summary>
		public virtual void cw(int progress)
		{
			if (progressTarget != null)
			{
				progressTarget.au(progress);
			}
		}

		/// <summary>
		/// Runs before any instance exists, so the arrays that e3 fills are allocated here.
		/// base64Values gets 128 entries, which sets base64ValuesLength for the bounds check in ey.
		/// </summary>
		static ipw61c3()
		{
			md5Algorithm = j2cs.ipw61s.e("MD5");
			sha1Algorithm = j2cs.ipw61s.e("SHA1");
			uuEndMarker = j2cs.ipw61s.e("\r\nend");
			uuEndMarkerBytes = uuEndMarker.u();
			base64Alphabet = new char[64];
			base64Values = new sbyte[128];
			base64ValuesLength = base64Values.Length;
			char[] digits = new char[] { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9', 'A', 'B', 'C', 'D', 'E', 'F' };
			hexDigits = digits;
		}
	}
}
