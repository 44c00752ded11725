/*
 * Random-access file wrapper. Mode "r" opens the file for reading, "w" opens or creates it for
 * writing without truncating, and "rw" opens or creates it for both. It reads and writes byte
 * ranges, seeks to absolute positions, sets the length and reads single lines. Any failure while
 * opening is rethrown as IOException carrying only the original message.
 */
using System;
using System.IO;

namespace nsoftware.core.j2cs{
    class ipw61k {
        private     FileStream          file;

        private void open(ipw61s _name, ipw61s _mode) {
            try {
				if (_mode.g("r")) {
					file = File.OpenRead(ipw61s.c(_name));
				} else if (_mode.g("w")) {
					file = File.OpenWrite(ipw61s.c(_name));
				} else if (_mode.g("rw")) {
					file = File.Open(ipw61s.c(_name), FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite);
				} else {
					throw new System.IO.IOException("Invalid argument to RandomAccessFile constructor.");
				}
			}
			catch(System.Exception e_0) {
				throw new System.IO.IOException(e_0.Message);
			}
		}

		internal ipw61k(ipw61s _name, ipw61s _mode) {
			open(_name, _mode);
		}

		public void b() {
			file.Close();
		}

		/// <summary>
		/// A zero length returns 0 without touching the file. Otherwise a read of 0 bytes is
		/// reported as -1, meaning end of file.
		/// </summary>
		public virtual int b9(byte[] _b, int _off, int _len) {
			int i;
			if (_len == 0) {
				return 0;
			}
			i = file.Read(_b, _off, _len);
			return (i == 0 ? -1 : i);
		}

		/// <summary>
		/// Reads bytes up to a line ending of "\n", "\r" or "\r\n". The ending is not included in
		/// the result, and the collected bytes are converted through ipw61b2.h.
		/// </summary>
		public virtual string c() {
			nsoftware.core.ipw61j b = new nsoftware.core.ipw61j();
			int i = -1;
			while ((i = file.ReadByte()) != -1) {
				if (i == '\r') {
                    i = file.ReadByte();
                    // After a lone '\r', the byte just peeked belongs to the next line, so the
                    // position steps back by one byte and the next call rereads it.
                    if (i != '\n' && i != -1) file.Position--;
					break;
				} else if (i == '\n') {
					break;
				}
				b.a((byte) i);
			}
            string databag = ipw61s.c(ipw61b2.h(b.ab()));
			return databag;
		}

		public void g(long pos) {
			file.Seek(pos, SeekOrigin.Begin);
		}

		public void f(long _len) {
			file.SetLength(_len);
		}

		public void a(byte[] _b) {
			d(_b, 0, _b.Length);
		}

		public void d(byte[] _b, int _off, int _len) {
			file.Write(_b, _off, _len);
		}
	}
}
