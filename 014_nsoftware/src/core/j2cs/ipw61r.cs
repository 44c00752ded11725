/*
 * String builder wrapper with chained append methods, index access to characters and length
 * control. It starts with a capacity of 2048 unless another capacity is given.
 */
using System.Text;

namespace nsoftware.core.j2cs{
	class ipw61r {
		private StringBuilder    builder;

        [System.Runtime.CompilerServices.SpecialName]
        public int f() {
			int i = builder.Length;
			return i;
		}
        [System.Runtime.CompilerServices.SpecialName]
		public void c(int length) {
			builder.Length = length;
		}
		internal ipw61r(string s) : this() {
			i(s);
		}
        internal ipw61r() : this(2048) { }
        internal ipw61r(int capacity) {
            builder = new System.Text.StringBuilder(capacity);
		}
        internal void d(int length) {
			c(length);
		}
		/// <summary>
		/// Appends o.ToString(), so a null o throws. Every append returns this for chaining.
		/// </summary>
		public virtual ipw61r j(object o) {
			ipw61r result = i(o.ToString());
			return result;
		}
		public virtual ipw61r b(ipw61r s) {
			ipw61r result = i(ipw61s.c(s.g()));
			return result;
		}
		public virtual ipw61r i(string s) {
			this.builder.Append(s);
			ipw61r i = this;
			return i;
		}
		public virtual ipw61r a(char ch) {
            this.builder.Append(ch);
			ipw61r i = this;
			return i;
		}
		public char e(int i) {
			char result = builder[i];
			return result;
		}
		public void h(int i, char ch) {
			builder[i] = ch;
		}
		public ipw61s g() {
			ipw61s i = ipw61s.e(builder.ToString());
			return i;
		}
	}
}
