/*
 * Base stream wrapper with read, write, seek and copy helpers. A read of 0 bytes is reported as
 * -1, meaning end of stream, and the wrapper defaults to an empty MemoryStream.
 */
namespace nsoftware.core.j2cs{
    class ipw61q {
		protected internal System.IO.Stream stream;
		
        internal ipw61q(System.IO.Stream _s) {
			stream = _s;
		}
        internal ipw61q() : this((System.IO.Stream)new System.IO.MemoryStream()) {}

        /// <summary>
        /// Bytes left from the current position to the end, cast to int.
        /// </summary>
        public virtual int h() {
			int i = (int) (this.stream.Length - this.stream.Position);
			return i;
		}
        public virtual long b(long _pos) {
			// Passing 0 as the SeekOrigin means Begin, so _pos is an absolute offset.
			long i = stream.Seek(_pos, 0);
			return i;
		}
        public virtual int u() {
            int b = stream.ReadByte();
            return b;
		}
        public virtual int a(byte[] _b) {
			int i = v(_b, 0, _b.Length);
			return i;
		}
        public virtual int v(byte[] _b, int _off, int _len) {
            int i = stream.Read(_b, _off, _len);
			int j = (i == 0 ? -1 : i);
			return j;
		}
        /// <summary>
        /// Only the low byte is written; for example, c(0x1FF) writes 0xFF, and m and a(char)
        /// truncate the same way.
        /// </summary>
        public virtual void c(int _b) {
            stream.WriteByte((byte)_b);
		}
        public virtual void m(long _b) {
            stream.WriteByte((byte)_b);
		}
		public virtual void a(char _b) {
            stream.WriteByte((byte)_b);
		}
        public virtual void j(byte[] _b, int _off, int _len) {
			stream.Write(_b, _off, _len);
		}
        public virtual void l(byte[] _b) {
			stream.Write(_b, 0, _b.Length);
		}
        public virtual byte[] i() {
            // ToArray copies the whole buffer regardless of Position. A stream that is not a
            // MemoryStream yields null.
            byte[] i = (this.stream is System.IO.MemoryStream ? ((System.IO.MemoryStream)this.stream).ToArray() : null);
			return i;
		}
        public virtual void w() {
			if (stream != null) {
				stream.Close();
			} 
		}
	}
}
