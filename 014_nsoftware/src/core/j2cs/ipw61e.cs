/*
 * In-memory stream wrapper: the implicit base() call creates a MemoryStream. It exposes the
 * stream's length and a copy of its bytes.
 */
namespace nsoftware.core.j2cs{
    class ipw61e : ipw61q {
        public long e() {
            long length = stream.Length;
            return length;
        }

        public byte[] d() {
            byte[] data = i();
            return data;
        }

        public ipw61e() {
        }
    }
}
