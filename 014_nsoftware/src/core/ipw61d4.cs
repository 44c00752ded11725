/*
 * Parses XML- or HTML-like markup one character at a time. Callers feed text through u or v, or a
 * file through w; each character goes through b2 into processChar, a state machine keyed on mode.
 * Finished pieces go out through the virtual event methods (b7, b3, b4, ah, ai, aj, ak, al, b8,
 * b5, b6, j), which forward to an ipw61c7 handler when one was passed in. With namespaceAware set,
 * prefix declarations and open element names are kept on stacks so names can be resolved and end
 * tags checked. With buildTree set, each element becomes an ipw61e1 node; x then selects a node
 * into z and points the attribute accessors at that node's lists.
 */
using System;
using nsoftware.core.j2cs;

namespace nsoftware.core {
	internal class ipw61d4 : ipw61bp {
		/// <summary>
		/// Passed as the isEmpty argument of startElement, endElement, b3 and b4: true for
		/// "&lt;a/&gt;" and false for an ordinary open or close tag.
		/// </summary>
		private static bool  emptyTag = true;
		private static bool  openTag = false;

		/// <summary>
		/// Current parser state. processChar switches on it, and the code labels some values (0
		/// text, 8 after a tag).
		/// </summary>
		private int mode = 0;
		protected internal ipw61bn  c;
		/// <summary>
		/// lastChar and prevChar hold the two previous characters, so terminators such as "/&gt;",
		/// "?&gt;", "--&gt;" and "]]&gt;" can be seen one character at a time.
		/// </summary>
		private char  lastChar;
		private char  prevChar;
		/// <summary>
		/// Pending character data. It also holds the body of a "&lt;![...[" section, which is safe
		/// because any pending text is flushed when "&lt;!" is seen.
		/// </summary>
		private j2cs.ipw61r  textBuffer;
		private j2cs.ipw61r  entityBuffer;
		/// <summary>
		/// Holds the name, attribute value or comment, instruction or declaration body being read,
		/// depending on mode.
		/// </summary>
		private j2cs.ipw61r  tokenBuffer;
		private j2cs.ipw61r  entityValue;
		private bool  namespaceAware = false;
		/// <summary>
		/// Raw copy of every input character, kept only after ck(true); ex and hk slice it by
		/// offsets.
		/// </summary>
		private j2cs.ipw61r  inputBuffer;
		private bool  buildTree = false;
		private ipw61s  extraNameChars = ipw61s.e("");
		private ipw61s  extraWhitespaceChars = ipw61s.e("");
		private ipw61s  elementName;
		private ipw61s  attributeName;
		private bool  inScript;
		/// <summary>
		/// Number of characters fed through b2, counted before the character is handled.
		/// </summary>
		private int  position;
		/// <summary>
		/// Offset of the most recent '&lt;'. Example: for input "ab&lt;", position is 3 when '&lt;'
		/// arrives, so elementStart is 2.
		/// </summary>
		private int  elementStart;
		/// <summary>
		/// Bit 0x1 is set through cg and IgnoreBadAttributePrefixes; bit 0x2 through cj and
		/// IgnoreBadElementPrefixes.
		/// </summary>
		private int  flags = 0;
		private ipw61c7  handler;
		private bool  flushOnNewline = true;

		/// <summary>
		/// p and rr receive declared prefixes and their URIs together in endAttribute, so the same
		/// index links a prefix to its URI. rs receives open element names in beginElement, and rt
		/// the value of p.g() at that moment.
		/// </summary>
		protected internal ipw61o  p;
		protected internal ipw61o  rr;
		protected internal ipw61o  rs;
		protected internal ipw61o  rt;
		/// <summary>
		/// ru, rv and rw receive the current element's attribute name, namespace and value
		/// together, so one index selects all three; x swaps in a tree node's lists.
		/// </summary>
		protected internal ipw61o  ru;
		protected internal ipw61o  rv;
		protected internal ipw61o  rw;
		/// <summary>
		/// Declarations seen on the current start tag only; startElement hands them to the new tree
		/// node as f and g.
		/// </summary>
		private ipw61o  elementPrefixes;
		private ipw61o  elementNamespaces;

		/// <summary>
		/// During parsing y is the innermost open tree element. endElement moves up only when a
		/// parent exists, so after a complete document y is the root. z is the node selected by x.
		/// </summary>
		protected internal ipw61e1  y = null;
		protected internal ipw61e1  z = null;

		/// <summary>
		/// Events reach a handler only when owner is an ipw61c7; otherwise the virtual event
		/// methods do nothing unless a subclass overrides them.
		/// </summary>
		public ipw61d4(Object owner, Object config) : base(config) {
			if (owner is ipw61c7) {
				this.handler = (ipw61c7)owner;
			} // internal event handler
			this.reset();
		}

		/// <summary>
		/// Handles two named settings and passes all others to the base class. Depending on
		/// setting.b(), a setting either stores setting.e() into its flag bit or returns ipw61bp.d
		/// joined with the flag's current value.
		/// </summary>
		protected internal override ipw61s c9(ipw61en setting) {
			if (setting.a(ipw61s.e("IgnoreBadAttributePrefixes"))) {
				if (!setting.b()) {
					this.cg(setting.e());
					return ipw61bp.d;
				}
				else {
					return ipw61s.e(ipw61s.c(ipw61bp.d) + this.ev());
				}
			}
			else if (setting.a(ipw61s.e("IgnoreBadElementPrefixes"))) {
				if (!setting.b()) {
					this.cj(setting.e());
					return ipw61bp.d;
				}
				else {
					return ipw61s.e(ipw61s.c(ipw61bp.d) + this.eq());
				}
			}
			else {
				return base.c9(setting);
			}
		}

		public void cg(bool value) {
			this.flags = value ? this.flags | 0x1 : this.flags & ~0x1;
		}

		public bool ev() {
			bool r = (this.flags & 0x1) != 0;
			return r;
		}

		public void cj(bool value) {
			this.flags = value ? this.flags | 0x2 : this.flags & ~0x2;
		}

		public bool eq() {
			bool r = (this.flags & 0x2) != 0;
			return r;
		}

		/// <summary>
		/// Clears all parse state for a new document. inputBuffer is replaced only when it already
		/// exists, so buffering turned on by ck survives a reset.
		/// </summary>
		private void reset() {
			mode = 0;
			lastChar = ' ';
			prevChar = ' ';
			position = 0;
			inScript = false;
			this.textBuffer = new j2cs.ipw61r();
			this.entityBuffer = new j2cs.ipw61r();
			this.tokenBuffer = new j2cs.ipw61r();
			this.entityValue = new j2cs.ipw61r();
			this.elementName = ipw61s.e("");
			this.attributeName = ipw61s.e("");
			this.p = new ipw61o();
			this.rr = new ipw61o();
			this.rs = new ipw61o();
			this.rt = new ipw61o();
			this.ru = new ipw61o();
			this.rv = new ipw61o();
			this.rw = new ipw61o();
			this.elementPrefixes = new ipw61o();
			this.elementNamespaces = new ipw61o();
			this.y = null;
			this.z = null;
			if (this.inputBuffer != null) {
				this.inputBuffer = new j2cs.ipw61r();
			}
		}

		/// <summary>
		/// Finds the name's index in ru and returns the value at the same index in rw, relying on
		/// endAttribute appending to both together. An unknown name gives "".
		/// </summary>
		public ipw61s t(ipw61s name) {
			int i = this.ru.n(name);
			if (i >= 0) {
				return (ipw61s)this.rw.b(i);
			}
			else {
				return ipw61s.e("");
			}
		}

		public void ei() {
			this.eu();
		}

		public void v(ipw61s text) {
			this.u(text);
		}

		/// <summary>
		/// Reads the file in blocks of 10000 characters and stops early once c is set, then throws
		/// c. IO failures are wrapped in ipw61bn, and errors while closing are ignored.
		/// </summary>
		public void w(ipw61s path) {
			System.IO.StreamReader reader = null;
			try {
				reader = new System.IO.StreamReader(ipw61s.c(path));
				char[] ca = new char[10000];
				int i = reader.Read(ca, 0, ca.Length);
				while (i > 0 && this.c == null) {
					for (int l = 0; l < i; l++) {
						this.b2(ca[l]);
					}
					i = reader.Read(ca, 0, ca.Length);
				}
				if (this.c != null) {
					throw this.c;
				}
			}
			catch (System.IO.IOException ioe) {
				throw new ipw61bn(ioe);
			}
			finally {
				if (reader != null) {
					try {
						reader.Close();
					}
					catch (System.IO.IOException) {;}
				}
			}
		}

		public void e2() {
			this.a6();
		}

		/// <summary>
		/// Must be called before feeding input for ex and hk to have text to slice.
		/// </summary>
		public void ck(bool value) {
			this.inputBuffer = value ? new j2cs.ipw61r() : null;
		}

		public int et() {
			int r = this.ru.g();
			return r;
		}

		/// <summary>
		/// The index is 1-based, so index 1 reads entry 0 of ru; the result is the text after the
		/// first ':'. A bad index returns "" instead of throwing.
		/// </summary>
		public ipw61s cv(int index) {
			try {
				ipw61s s = (ipw61s)this.ru.b(index -= 1);
				return ipw61s.e(s.o(s.j(":") + 1));
			}
			catch (Exception) {
				return ipw61s.e("");
			}
		}

		public ipw61s cw(int index) {
			try {
				return (ipw61s)this.rw.b(index -= 1);
			}
			catch (Exception) {
				return ipw61s.e("");
			}
		}

		/// <summary>
		/// Like cw but reads the attribute's resolved namespace from rv. The attribute accessors
		/// cv, cw, c0 and cz return "" on a bad index, while the namespace accessors cx, cy and cu
		/// throw.
		/// </summary>
		public ipw61s c0(int index) {
			try {
				return (ipw61s)this.rv.b(index -= 1);
			}
			catch (Exception) {
				return ipw61s.e("");
			}
		}

		public ipw61s cz(int index) {
			try {
				ipw61s s = (ipw61s)this.ru.b(index -= 1);
				return ipw61s.e(s.d(0, s.j(":")));
			}
			catch (Exception) {
				return ipw61s.e("");
			}
		}

		public int ez() {
			int r = this.rs.g();
			return r;
		}

		/// <summary>
		/// Reads the open-element stack rs with a 1-based index; a bad index is rethrown as
		/// ipw61bn.
		/// </summary>
		public ipw61s cx(int index) {
			try {
				return (ipw61s)this.rs.b(index -= 1);
			}
			catch (Exception e) {
				throw new ipw61bn(e);
			}
		}

		public int ew() {
			int r = this.p.g();
			return r;
		}

		public ipw61s cy(int index) {
			try {
				return (ipw61s)this.rr.b(index -= 1);
			}
			catch (Exception e) {
				throw new ipw61bn(e);
			}
		}

		public ipw61s cu(int index) {
			try {
				return (ipw61s)this.p.b(index -= 1);
			}
			catch (Exception e) {
				throw new ipw61bn(e);
			}
		}

		/* END of getAttribute interface methods */

		public ipw61s el() {
			ipw61s r = this.extraNameChars;
			return r;
		}

		/// <summary>
		/// Characters accumulate: each call appends to the set isNameChar accepts, and a null
		/// argument is ignored.
		/// </summary>
		public void r(ipw61s chars) {
			if (chars == null) {
				return;
			}
			this.extraNameChars = ipw61s.l(this.extraNameChars, chars);
		}

		public ipw61s ep() {
			ipw61s r = this.extraWhitespaceChars;
			return r;
		}

		/// <summary>
		/// Appends to the set isWhitespace accepts; this also changes where flushText trims and
		/// where names and unquoted values end.
		/// </summary>
		public void s(ipw61s chars) {
			if (chars == null) {
				return;
			}
			this.extraWhitespaceChars = ipw61s.l(this.extraWhitespaceChars, chars);
		}

		public bool e1() {
			bool r = this.flushOnNewline;
			return r;
		}

		public void cl(bool value) {
			this.flushOnNewline = value;
		}

		public bool er() {
			bool r = this.buildTree;
			return r;
		}

		/// <summary>
		/// Turning tree building on also turns namespace handling on; turning it off leaves
		/// namespaceAware as it was.
		/// </summary>
		public void ch(bool value) {
			this.buildTree = value;
			if (value) {
				this.namespaceAware = true;
			}
		}

		public bool e0() {
			bool r = this.namespaceAware;
			return r;
		}

		public void ci(bool value) {
			this.namespaceAware = value;
		}

		public int ek() {
			int r = this.position;
			return r;
		}

		public void u(ipw61s text) {
			int l = text.s();
			for (int i = 0; i < l; i++) {
				this.b2(text.p(i));
			}
		}

		/// <summary>
		/// Emits any pending text, then clears state and c so the parser can take a new document.
		/// </summary>
		public virtual void a6() {
			this.flushText(0);
			this.reset();
			this.c = null;
		}

		/// <summary>
		/// Emits pending text. In namespace-aware mode, names still left in rs mean some element
		/// was never closed, and ipw61ee(206) is thrown.
		/// </summary>
		internal void eu() {
			this.flushText(0);
			if (this.namespaceAware && this.rs.g() > 0) {
				throw new ipw61ee(206);
			}
		}

		public ipw61s eh() {
			ipw61s s = this.ex();
			return (s != null) ? s : ipw61bp.d;
		}

		/// <summary>
		/// Returns null unless an element is selected and ck(true) was called before parsing;
		/// otherwise returns the raw input between z.s and z.t.
		/// </summary>
		public ipw61s ex() {
			if (this.z == null || this.inputBuffer == null) {
				return null;
			}
			return this.hk(this.z.s, this.z.t);
		}

		public ipw61s hk(int start, int end) {
			ipw61s r = ipw61s.e(ipw61b2.ao(ipw61s.c(this.inputBuffer.g()), start, end));
			return r;
		}

		public int ej() {
			return (this.z == null) ? 0 : this.z.d();
		}

		public ipw61s es() {
			return (this.z == null) ? ipw61s.e("") : this.z.abf;
		}

		public ipw61s e4() {
			return (this.z == null) ? ipw61s.e("") : this.z.abd;
		}

		public ipw61s ey() {
			return (this.z == null) ? ipw61s.e("") : this.z.abc;
		}

		public ipw61s eo() {
			return ((this.z == null) || (this.z.abb == null)) ? ipw61s.e("") : this.z.abb.abd;
		}

		/// <summary>
		/// Text of e4 before its first ':'; no colon, or a colon at index 0, gives "".
		/// </summary>
		public ipw61s e3() {
			int i = this.e4().x(':');
			return ipw61s.e((i > 0) ? this.e4().d(0, i) : "");
		}

		public ipw61s en() {
			return (this.z == null) ? ipw61s.e("") : this.z.p.g();
		}

		/// <summary>
		/// Walks from z up through abb, putting each node's abd in front, so a node c under b under
		/// a gives "/a/b/c".
		/// </summary>
		public ipw61s em() {
			if (this.z == null) {
				return ipw61s.e("");
			}
			ipw61s s = ipw61s.e("");
			for (ipw61e1 l = this.z; l != null; l = l.abb) {
				s = ipw61s.l(ipw61s.l(ipw61s.e("/"), l.abd), s);
			}
			return s;
		}

		/// <summary>
		/// Checks a path without moving z; q returns false wherever x would throw. A path starting
		/// with "/", or any path while no node is selected, starts from y, which is the root after
		/// a complete parse.
		/// </summary>
		public bool q(ipw61s path) {
			if ((path == null) || path.g("") || path.g(".")) {
				return false;
			}
			if (this.y == null) {
				return false;
			}
			j2cs.ipw61a j = new j2cs.ipw61a(path, ipw61s.e("/"));
			bool flag = path.k("/") || (this.z == null);
			ipw61e1 l = this.z;
			if (flag) {
				l = this.y;
			}
			while (j.g()) {
				l = this.findChild(l, j.e(), flag);
				if (l == null) {
					return false;
				}
				flag = false;
			}
			return true;
		}

		/// <summary>
		/// On success z becomes the found node, and the attribute and namespace lists are pointed
		/// at that node's own lists, so et, cv, cw, c0, ew, cu and cy then describe it.
		/// </summary>
		public void x(ipw61s path) {
			if ((path == null) || path.g("") || path.g(".")) {
				return;
			}
			if (this.y == null) {
				throw new ipw61ee(210);
			}
			j2cs.ipw61a j = new j2cs.ipw61a(path, ipw61s.e("/"));
			bool flag = path.k("/") || (this.z == null);
			ipw61e1 l = this.z;
			if (flag) {
				l = this.y;
			}
			while (j.g()) {
				l = this.findChild(l, j.e(), flag);
				if (l == null) {
					throw new ipw61ee(207);
				}
				flag = false;
			}
			this.z = l;
			this.ru = this.z.h;
			this.rw = this.z.j;
			this.rv = this.z.i;
			this.p = this.z.f;
			this.rr = this.z.g;
		}

		/// <summary>
		/// Resolves one path step. ".." goes to the parent. On the first step of a search the node
		/// itself must match: the step must start with its abd, abe or abf name, or be "[1]", and
		/// if nothing is left after that the node itself is the result. Other steps look up a child
		/// by name, then fall back to a "name[n]" form, where n is 1-based. A bare "[2]" picks
		/// child index 1. A number that fails to parse returns null.
		/// </summary>
		private ipw61e1 findChild(ipw61e1 node, ipw61s step, bool first) {
			if (step.g("..")) {
				return node.abb;
			}
			else {
				if (first) {
					if (step.k(ipw61s.c(node.abd))) {
						step = ipw61s.e(step.o(node.abd.s()));
					}
					else if (step.k(ipw61s.c(node.abe))) {
						step = ipw61s.e(step.o(node.abe.s()));
					}
					else if (step.k(ipw61s.c(node.abf))) {
						step = ipw61s.e(step.o(node.abf.s()));
					}
					else if (step.g("[1]")) {
						step = ipw61s.e("");
					}
					else {
						return null;
					}
					if (step.s() == 0) {
						return node;
					}
				}
				int i = node.b(step);
				if (i != -1) {
					return node.c(i);
				}
				else {
					int l;
					if (step.f("]")) {
						l = step.j("[");
						if (l == -1) {
							return null;
						}
						try {
							i = int.Parse(step.d(l + 1, step.s() - 1)) - 1;
							if (l > 0) {
								step = ipw61s.e(step.d(0, l));
								node = this.findChild(node, step, false);
							}
							return node.c(i);
						}
						catch (Exception) {;}
					}
					return null;
				}
			}
		}

		/// <summary>
		/// Besides the five ASCII whitespace characters, anything added through s counts.
		/// </summary>
		private bool isWhitespace(char ch) {
			bool r = (ch == ' ') || (ch == '\t') || (ch == '\n') || (ch == '\r') || (ch == '\f') || (this.extraWhitespaceChars.x(ch) != -1);
			return r;
		}

		/// <summary>
		/// ':' counts as a name character, so a prefixed name such as "a:b" is read as one token
		/// and split later.
		/// </summary>
		private bool isNameChar(char ch) {
			bool r = (((ch >= 'A') && (ch <= 'Z')) || ((ch >= 'a') && (ch <= 'z')) || ((ch >= '0') && (ch <= '9')) || (ch == '.') || (ch == '-') || (ch == '_') || (ch == ':') || (this.extraNameChars.x(ch) != -1));
			return r;
		}

		private bool isValidName(j2cs.ipw61r name) {
			return true;
		}

		private void appendChar(char ch) {
			this.textBuffer.a(ch);
		}

		private void appendText(ipw61s text) {
			this.textBuffer.i(ipw61s.c(text));
		}

		/// <summary>
		/// kind 0 emits the whole buffer as text. kind 1 sends it to ah. kind 2 emits the text up
		/// to the last non-whitespace character and sends the trailing whitespace to ah. kind 3
		/// emits the same leading part but keeps the trailing whitespace buffered and returns
		/// without clearing. Example: "abc  " with kind 2 gives b7("abc") and ah("  ").
		/// </summary>
		private void flushText(int kind) {
			if (this.textBuffer.f() == 0) {
				return;
			}
			ipw61s s;
			switch (kind) {
				case 0:  //PARSERSTATE_DOCUMENT
					s = this.textBuffer.g();
					this.b7(s);
					if (this.buildTree && (this.y != null)) {
						// In tree mode, text also goes to the innermost open element through y.p.
						this.y.p.i(ipw61s.c(s));
					}
					break;
				case 1:  //PARSERSTATE_PROCINST
					this.ah(this.textBuffer.g());
					break;
				case 2: { //PARSERSTATE_PRE_ELEMENT
					int i = this.textBuffer.f();
					// Scans back from the end; i ends just past the last non-whitespace character,
					// or at 0 when the buffer is all whitespace.
					while (i > 0) {
						if (!this.isWhitespace(this.textBuffer.e(--i))) {
							++i;
							break;
						}
					}
					if (i > 0) {
						s = ipw61s.e(this.textBuffer.g().d(0, i));
						this.b7(s);
						if (this.buildTree && (this.y != null)) {
							this.y.p.i(ipw61s.c(s));
						}
					}
					if (i < this.textBuffer.f()) {
						this.ah(ipw61s.e(this.textBuffer.g().o(i)));
					}
				}
				break;
				case 3: { //PARSERSTATE_POST_ELEMENT
					int i = this.textBuffer.f();
					while (i > 0) {
						if (!this.isWhitespace(this.textBuffer.e(--i))) {
							++i;
							break;
						}
					}
					if (i > 0) {
						s = ipw61s.e(this.textBuffer.g().d(0, i));
						this.b7(s);
						if (this.buildTree && (this.y != null)) {
							this.y.p.i(ipw61s.c(s));
						}
					}
					// Trailing whitespace stays pending, so a newline-triggered flush does not
					// decide yet whether that whitespace comes before a tag.
					this.textBuffer = new j2cs.ipw61r(this.textBuffer.g().o(i));
				}
				return;
			}
			this.textBuffer.d(0);
		}

		/// <summary>
		/// Pending text is emitted first, so text on either side of an entity reaches b7 in
		/// separate pieces.
		/// </summary>
		private void resolveEntity(char terminator) {
			this.flushText(0);
			this.entityValue.d(0);
			ipw61s s = this.entityBuffer.g();
			// Only in tree mode are the five predefined entities and decimal "#" references
			// decoded; a reference that fails int.Parse is left undecoded.
			if (this.buildTree) {
				if (s.g("lt")) {
					this.entityValue.i("<");
				}
				else if (s.g("gt")) {
					this.entityValue.i(">");
				}
				else if (s.g("amp")) {
					this.entityValue.i("&");
				}
				else if (s.g("apos")) {
					this.entityValue.i("'");
				}
				else if (s.g("quot")) {
					this.entityValue.i("\"");
				}
				else if (s.k("#")) {
					try {
						char c = (char)int.Parse(s.o(1));
						this.entityValue.a(c);
					}
					catch (Exception) {;}
				}
			}
			// An entity that was not decoded is rebuilt as written: "&name", plus ';' only if that
			// was the terminator. Example: "&lt;" gives "<" in tree mode and "&lt;" otherwise.
			if (this.entityValue.f() == 0) {
				this.entityValue.a('&');
				this.entityValue.i(ipw61s.c(s));
				if (terminator == ';') {
					this.entityValue.a(terminator);
				}
			}
			this.ai(s, this.entityValue);
			this.entityBuffer.d(0);
		}

		/// <summary>
		/// Runs when the name ends, before any attributes, so the mark pushed onto rt does not
		/// include this element's own xmlns declarations; endElement then removes them at this
		/// element's end.
		/// </summary>
		private void beginElement() {
			this.flushText(0);
			this.elementName = this.tokenBuffer.g();
			this.tokenBuffer.d(0);
			this.attributeName = ipw61s.e("");
			if (this.namespaceAware) {
				this.rs.q(this.elementName);
				this.rt.m(this.p.g());
			}
		}

		private void endAttributeName() {
			this.attributeName = this.tokenBuffer.g();
			this.tokenBuffer.d(0);
		}

		private void endAttribute() {
			// Namespace declarations go to the prefix and URI lists and are reported through b5
			// instead of being stored as attributes.
			if ((this.namespaceAware && (this.attributeName.k("xmlns:") || this.attributeName.g("xmlns"))) || (this.attributeName.g(""))) {
				ipw61s prefix = ipw61s.e(this.attributeName.o(this.attributeName.j(":") + 1));
				ipw61s uri = this.tokenBuffer.g();
				this.p.q(prefix);
				this.rr.q(uri);
				this.elementPrefixes.q(prefix);
				this.elementNamespaces.q(uri);
				this.b5(prefix, uri);
			}
			else {
				j2cs.ipw61r prefixBuffer = new j2cs.ipw61r();
				j2cs.ipw61r namespaceBuffer = new j2cs.ipw61r();
				try {
					this.resolveAttributeName(this.attributeName, prefixBuffer, namespaceBuffer);
				}
				catch (ipw61bn) {;}
				this.ru.q(this.attributeName);
				this.rv.q(namespaceBuffer.g());
				this.rw.q(this.tokenBuffer.g());
			}
			this.attributeName = ipw61s.e("");
			this.tokenBuffer.d(0);
		}

		/// <summary>
		/// endElement reads the element name from tokenBuffer, so the name is put back there before
		/// the start and end events are raised together.
		/// </summary>
		private void closeEmptyElement() {
			this.tokenBuffer.d(0);
			this.tokenBuffer.i(ipw61s.c(this.elementName));
			this.startElement(ipw61d4.emptyTag);
			this.endElement(ipw61d4.emptyTag);
		}

		/// <summary>
		/// Runs after all attributes, so a prefix declared on this same start tag is already in p
		/// when the element name is resolved.
		/// </summary>
		private void startElement(bool isEmpty) {
			j2cs.ipw61r localName = new j2cs.ipw61r();
			j2cs.ipw61r namespaceUri = new j2cs.ipw61r();
			if (this.namespaceAware) {
				this.resolveElementName(this.elementName, localName, namespaceUri);
			}
			else {
				localName.i(ipw61s.c(this.elementName));
			}
			if (this.elementName.i("SCRIPT")) {
				this.inScript = true;
			}
			this.b3(namespaceUri.g(), localName.g(), this.elementName, isEmpty);
			// The new node takes the current attribute and declaration lists; fresh lists are
			// created afterwards so the next element does not share them.
			if (this.buildTree) {
				this.y = new ipw61e1(this.y, namespaceUri.g(), this.elementName, localName.g(), this.ru, this.rv, this.rw, this.elementStart, this.position);
				this.y.f = this.elementPrefixes; 
				this.y.g = this.elementNamespaces;
			}
			this.ru = new ipw61o();
			this.rv = new ipw61o();
			this.rw = new ipw61o();
			this.elementPrefixes = new ipw61o();
			this.elementNamespaces = new ipw61o();
			this.elementName = ipw61s.e("");
		}

		private void endElement(bool isEmpty) {
			this.flushText(0);
			ipw61s s0 = this.tokenBuffer.g();
			j2cs.ipw61r localName = new j2cs.ipw61r();
			j2cs.ipw61r namespaceUri = new j2cs.ipw61r();
			if (this.namespaceAware) {
				this.resolveElementName(s0, localName, namespaceUri);
			}
			else {
				localName.i(ipw61s.c(s0));
			}
			if (this.inScript && s0.i("SCRIPT")) {
				this.inScript = false;
			}
			// In tree mode, the node gets its end offsets, is added to its parent through e, and y
			// moves to the parent. A root node stays in y.
			this.b4(namespaceUri.g(), localName.g(), s0, isEmpty);
			if (this.buildTree) {
				this.y.r = this.position;
				this.y.t = this.elementStart;
				if (this.y.abb != null) {
					this.y.abb.e(this.y);
					this.y = this.y.abb;
				}
			}
			if (this.namespaceAware) {
				// The closing name must match the name on top of rs; otherwise ipw61ee(10201) is
				// thrown.
				if (this.rs.f() || !s0.Equals(this.rs.h())) {
					throw new ipw61ee(10201);
				}
				int e = this.rr.g();
				int s = (int)this.rt.h();
				this.rt.c(this.rt.g() - 1);
				this.rs.c(this.rs.g() - 1);
				// Removes every declaration added since the element's start mark, calling b6 for
				// each one, so prefixes go out of scope at the end tag.
				while (e > s) {
					this.b6(ipw61s.e(this.p.h().ToString()));
					e--;
					this.p.c(e);
					this.rr.c(e);
				}
			}
			tokenBuffer.d(0);
		}

		private void endComment() {
			this.flushText(0);
			this.ak(this.tokenBuffer.g());
			this.tokenBuffer.d(0);
		}

		private void endProcessingInstruction() {
			this.flushText(0);
			this.aj(this.tokenBuffer.g());
			this.tokenBuffer.d(0);
		}

		private void endDeclaration() {
			this.flushText(0);
			this.al(this.tokenBuffer.g());
			this.tokenBuffer.d(0);
		}

		/// <summary>
		/// Reports a "&lt;![name[...]]&gt;" section. In tree mode, a CDATA body is also added to
		/// the current node's text.
		/// </summary>
		private void endSection() {
			this.b8(this.tokenBuffer.g(), this.textBuffer.g());
			if (this.buildTree && this.tokenBuffer.g().g("CDATA") && (this.y != null)) {
				this.y.p.b(this.textBuffer);
			}
			this.tokenBuffer.d(0);
			this.textBuffer.d(0);
		}

		/// <summary>
		/// An unprefixed name is looked up under "". If the prefix is unknown and bit 0x2 is set,
		/// the namespace is left empty with no report; otherwise the error is reported through j
		/// and parsing continues.
		/// </summary>
		private void resolveElementName(ipw61s name, j2cs.ipw61r localName, j2cs.ipw61r namespaceUri) {
			int i = name.x(':');
			localName.i(name.o(i + 1));
			int index = this.p.o((i > 0) ? name.d(0, i) : "");
			if (index < 0) {
				if ((this.flags & 0x2) != 0) {
					return;
				}
				else {
					this.j(new ipw61ee(202));
					return;
				}
			}
			namespaceUri.i(ipw61s.c((ipw61s)(this.rr.b(index))));
		}

		/// <summary>
		/// Returns -1 when there is no prefix and for the reserved "xml" prefix, which maps to the
		/// fixed XML namespace. Otherwise it returns the prefix's index in p. An unknown prefix
		/// leaves both buffers empty, and its handling depends on bit 0x1.
		/// </summary>
		private int resolveAttributeName(ipw61s name, j2cs.ipw61r prefix, j2cs.ipw61r namespaceUri) {
			int i = name.x(':');
			if (i == -1) {
				return -1;
			}
			ipw61s s = ipw61s.e(name.d(0, i));
			if (s.g("xml")) {
				namespaceUri.i("http://www.w3.org/XML/1998/namespace");
				prefix.i("xml");
				return -1;
			}
			int index = this.p.o(s);
			if (index < 0) {
				if ((this.flags & 0x1) != 0) {
					throw new ipw61ee(203);
				}
				else {
					this.j(new ipw61ee(203));
				}
			}
			else {
				namespaceUri.i(ipw61s.c((ipw61s)(this.rr.b(index))));
				prefix.i(ipw61s.c(s));
			}
			return index;
		}

		/// <summary>
		/// Entry point for every input character: it buffers the raw input, then counts the
		/// character, then dispatches it.
		/// </summary>
		protected internal virtual void b2(char ch) {
			if (this.inputBuffer != null) {
				this.inputBuffer.a(ch);
			}
			++position;
			this.processChar(ch);
		}

		private void processChar(char ch) {
			switch (this.mode) {
				// Whitespace right after a tag is held; the first other character sends it to ah,
				// then falls through to text handling.
				case 8: { //PARSERMODE_WAITFORELEMENT
					if (this.isWhitespace(ch)) {
						this.appendChar(ch);
						break;
					}
					this.flushText(1);
					this.mode = 0;
					goto case 0;
				}
				case 0: { //PARSERMODE_TEXT
					if (ch == '<') {
						this.elementStart = this.position - 1;
						// Trailing whitespace before the tag goes to ah instead of b7.
						this.flushText(2);
						this.tokenBuffer.d(0);
						this.mode = 2;
					}
					else if (ch == '\n') {
						this.appendChar(ch);
						if (this.flushOnNewline) {
							this.flushText(3);
						}
					}
					else if (ch == '&') {
						this.entityBuffer.d(0);
						this.mode = 14;
					}
					else {
						this.appendChar(ch);
					}
				}
				break;
				// In namespace-aware mode, a '<' that cannot start a tag is kept as a literal '<',
				// and the character is handled again as text. Example: "1 < 2".
				case 2: { //PARSERMODE_PRECHECKELEMENT
					if (this.namespaceAware && !this.isNameChar(ch) && (ch != '/') && (ch != '?') && (ch != '!')) {
						this.appendChar('<');
						this.mode = 0;
						this.processChar(ch);
						return;
					}
					this.mode = 1;
					goto case 1;
				}
				case 1: { //PARSERMODE_NAME
					if (this.isNameChar(ch)) {
						this.tokenBuffer.a(ch);
					}
					else if (ch == '!') {
						this.tokenBuffer.d(0);
						this.flushText(0);
						this.mode = 22;
					}
					else if (ch == '?') {
						this.tokenBuffer.d(0);
						this.flushText(0);
						this.mode = 21;
					}
					else if ((ch == '/') && (this.lastChar == '<')) {
						this.mode = 13;
					}
					else if (this.inScript) {
						this.appendChar('<');
						this.appendText(this.tokenBuffer.g());
						this.mode = 0;
						this.processChar(ch);
						return;
					}
					else if (this.isValidName(this.tokenBuffer)) {
						this.beginElement();
						// Reached when the name ends directly at '>'. A self-closing "<br/>"
						// instead ends the name at '/', which mode 3 skips, and is closed there.
						if (ch == '>') {
							if (this.lastChar == '/') {
								this.closeEmptyElement();
							}
							else {
								this.startElement(ipw61d4.openTag);
							}
							this.mode = 8;
						}
						else {
							this.mode = 3;
						}
					}
					else {
						this.appendChar('<');
						this.appendText(this.tokenBuffer.g());
						this.mode = 0;
						this.processChar(ch);
						return;
					}
				}
				break;
				case 3: { //PARSERMODE_ELEMENTPARMS
					// Whitespace and '/' between attributes are skipped; '>' after '/' closes an
					// empty element.
					if (!this.isWhitespace(ch) && (ch != '/')) {
						if (ch == '>') {
							if (this.lastChar == '/') {
								this.closeEmptyElement();
							}
							else {
								this.startElement(ipw61d4.openTag);
							}
							this.mode = 8;
						}
						else {
							this.tokenBuffer.a(ch);
							this.mode = 4;
						}
					}
				}
				break;
				case 4: { //PARSERMODE_PREPARMVALUE
					// An attribute name ends at whitespace, '=', '/' or '>'. Ending at '/' or '>'
					// stores it as an attribute with no value.
					if (this.isWhitespace(ch) || (ch == '>') || (ch == '=') || (ch == '/')) {
						this.endAttributeName();
						if (this.isWhitespace(ch)) {
							this.mode = 5;
						}
						else {
							if (ch != '=') {
								this.endAttribute();
							}
							if (ch == '>') {
								if (this.lastChar == '/') {
									this.closeEmptyElement();
								}
								else {
									this.startElement(ipw61d4.openTag);
								}
								this.mode = 8;
							}
							else {
								this.mode = (ch == '=') ? 6 : 5;
							}
						}
					}
					else {
						this.tokenBuffer.a(ch);
					}
				}
				break;
				case 5: { //PARSERMODE_POSTPARMNAME
					if (!this.isWhitespace(ch)) {
						switch (ch) {
							case '>': {
								this.endAttribute();
								if (this.lastChar == '/') {
									this.closeEmptyElement();
								}
								else {
									this.startElement(ipw61d4.openTag);
								}
								this.mode = 8;
							}
							break;
							case '=': {
								this.mode = 6;
							}
							break;
							// Any other character means the previous name had no value; it is
							// stored, and this character begins the next name.
							default: {
								this.endAttribute();
								this.tokenBuffer.a(ch);
								this.mode = 4;
							}
							break;
						}
					}
				}
				break;
				case 6: { //PARSERMODE_PREPARMVALUEASSIGNMENT
					if (this.isWhitespace(ch)) {
						// No-Op
					}
					else {
						switch (ch) {
							case '>': {
								// A missing value before '>' is an error only in namespace-aware
								// mode.
								if (this.namespaceAware) {
									throw new ipw61ee(204);
								}
								this.endAttribute();
								if (this.lastChar == '/') {
									this.closeEmptyElement();
								}
								else {
									this.startElement(ipw61d4.openTag);
								}
								this.mode = 8;
							}
							break;
							case '\'': {
								this.mode = 11;
							}
							break;
							case '"': {
								this.mode = 12;
							}
							break;
							case '&': {
								this.entityBuffer.d(0);
								this.mode = 15;
							}
							break;
							default: {
								this.tokenBuffer.a(ch);
								this.mode = 7;
							}
							break;
						}
					}
				}
				break;
				case 7: { //PARSERMODE_UNQUOTEDPARM
					if (ch == '&') {
						this.entityBuffer.d(0);
						this.mode = 15;
					}
					else if (this.isWhitespace(ch) || (ch == '>')) {
						// In "<a b=c/>" the '/' was collected into the value; it is removed here
						// so the value is "c" and the element is closed as empty.
						if ((ch == '>') && (this.lastChar == '/')) {
							this.tokenBuffer.d(this.tokenBuffer.f() - 1);
						}
						this.endAttribute();
						if (ch == '>') {
							if (this.lastChar == '/') {
								this.closeEmptyElement();
							}
							else {
								this.startElement(ipw61d4.openTag);
							}
							this.mode = 8;
						}
						else {
							this.mode = 3;
						}
					}
					else {
						this.tokenBuffer.a(ch);
					}
				}
				break;
				// Single-quoted value: it ends only at the matching quote, so '>' and '"' inside
				// it are kept.
				case 11: {
					switch (ch) {
						case '&': {
							this.entityBuffer.d(0);
							this.mode = 16;
						}
						break;
						case '\'': {
							this.endAttribute();
							this.mode = 3;
						}
						break;
						default: {
							this.tokenBuffer.a(ch);
						}
						break;
					}
				}
				break;
				// Double-quoted value, handled the same way as mode 11.
				case 12: {
					switch (ch) {
						case '&': {
							this.entityBuffer.d(0);
							this.mode = 17;
						}
						break;
						case '"': {
							this.endAttribute();
							this.mode = 3;
						}
						break;
						default: {
							this.tokenBuffer.a(ch);
						}
						break;
					}
				}
				break;
				case 13: { //PARSERMODE_ELEMENTCLOSING
					if (this.isNameChar(ch)) {
						this.tokenBuffer.a(ch);
					}
					else {
						// The character ending the closing name is handled again in mode 29.
						this.mode = 29;
						this.processChar(ch);
					}
				}
				break;
				case 29: { //PARSERMODE_ELEMENTCLOSING_CONTENT
					// Whitespace after the closing name is skipped. Any other character closes the
					// element and is not handled again; if it is not '>', mode 18 skips to the
					// next '>'.
					if (!this.isWhitespace(ch)) {
						if (!this.isValidName(this.tokenBuffer)) {
							ipw61s closingPrefix = ipw61s.e("</");
							this.appendText(closingPrefix);
							this.appendText(this.tokenBuffer.g());
							this.mode = 0;
							this.processChar(ch);
							return;
						}
						this.endElement(ipw61d4.openTag);
						this.mode = (ch != '>') ? 18 : 8;
					}
				} break;
				case 18: { //PARSERMODE_SELFCLOSING
					// In namespace-aware mode, anything after a closing name other than whitespace
					// and '>' is an error.
					if (this.namespaceAware) {
						throw new ipw61ee(204);
					}
					else if (ch == '>') {
						this.mode = 0;
					}
				}
				break;
				// Entity modes 14 to 17 differ only in where the result goes: text, or an
				// unquoted, single-quoted or double-quoted value. Each returns to its owning mode.
				// A terminator other than ';' is handled again in that mode.
				case 14: {
					if (this.isNameChar(ch) || (ch == '#')) {
						this.entityBuffer.a(ch);
					}
					else {
						this.resolveEntity(ch);
						this.appendText(this.entityValue.g());
						this.mode = 0;
						if (ch != ';') {
							this.processChar(ch);
							return;
						}
					}
				}
				break;
				case 15: {
					if (this.isNameChar(ch) || (ch == '#')) {
						this.entityBuffer.a(ch);
					}
					else {
						this.resolveEntity(ch);
						this.tokenBuffer.i(ipw61s.c(this.entityValue.g()));
						this.mode = 7;
						if (ch != ';') {
							this.processChar(ch);
							return;
						}
					}
				}
				break;
				case 16: {
					if (this.isNameChar(ch) || (ch == '#')) {
						this.entityBuffer.a(ch);
					}
					else {
						this.resolveEntity(ch);
						this.tokenBuffer.i(ipw61s.c(this.entityValue.g()));
						this.mode = 11;
						if (ch != ';') {
							this.processChar(ch);
							return;
						}
					}
				}
				break;
				case 17: {
					if (this.isNameChar(ch) || (ch == '#')) {
						this.entityBuffer.a(ch);
					}
					else {
						this.resolveEntity(ch);
						this.tokenBuffer.i(ipw61s.c(this.entityValue.g()));
						this.mode = 12;
						if (ch != ';') {
							this.processChar(ch);
							return;
						}
					}
				}
				break;
				// Reached after "<!-": a second '-' starts a comment; anything else is read as a
				// declaration.
				case 19: {
					if (ch == '-') {
						this.tokenBuffer.d(0);
						this.mode = 20;
					}
					else {
						this.mode = 23;
						this.tokenBuffer.a(ch);
					}
				}
				break;
				case 20: {
					// A comment ends at "-->", and the two dashes already collected are trimmed.
					// Example: "<!--x-->" gives "x".
					if ((ch == '>') && (this.lastChar == '-') && (this.prevChar == '-')) {
						this.tokenBuffer.d(this.tokenBuffer.f() - 2);
						this.endComment();
						this.mode = 8;
					}
					else {
						this.tokenBuffer.a(ch);
					}
				}
				break;
				case 21: {
					// An instruction ends at "?>", and the collected '?' is trimmed. Example:
					// "<?xml v?>" gives "xml v".
					if ((ch == '>') && (this.lastChar == '?')) {
						this.tokenBuffer.d(this.tokenBuffer.f() - 1);
						this.endProcessingInstruction();
						this.mode = 8;
					}
					else {
						this.tokenBuffer.a(ch);
					}
				}
				break;
				case 22: {
					if (ch == '[') {
						this.mode = 25;
					}
					else if (ch == '-') {
						this.tokenBuffer.a(ch);
						this.mode = 19;
					}
					else {
						this.mode = 23;
						this.tokenBuffer.a(ch);
					}
				}
				break;
				// A declaration ends at a '>' outside quotes and brackets; modes 26 to 28 track
				// those parts. All characters are kept in the token.
				case 23: {
					if (ch == '>') {
						this.mode = 8;
						this.endDeclaration();
					}
					else {
						if (ch == '[') {
							this.mode = 28;
						}
						else if (ch == '"') {
							this.mode = 27;
						}
						else if (ch == '\'') {
							this.mode = 26;
						}
						this.tokenBuffer.a(ch);
					}
				}
				break;
				case 24: {
					// A section body ends at "]]>" and the two collected brackets are trimmed.
					// Example: "<![CDATA[x]]>" gives b8("CDATA", "x").
					if ((ch == '>') && (this.lastChar == ']') && (this.prevChar == ']')) {
						this.textBuffer.d(this.textBuffer.f() - 2);
						this.endSection();
						this.mode = 0;
					}
					else {
						this.textBuffer.a(ch);
					}
				}
				break;
				// Collects the section name, such as CDATA, up to the second '['.
				case 25: {
					if (ch == '[') {
						this.mode = 24;
					}
					else if (!this.isWhitespace(ch)) {
						this.tokenBuffer.a(ch);
					}
				}
				break;
				case 26: {
					if (ch == '\'') {
						this.mode = 23;
					}
					this.tokenBuffer.a(ch);
				}
				break;
				case 27: {
					if (ch == '"') {
						this.mode = 23;
					}
					this.tokenBuffer.a(ch);
				}
				break;
				case 28: {
					if (ch == ']') {
						this.mode = 23;
					}
					this.tokenBuffer.a(ch);
				}
				break;
			}
			// Branches that hand a character to a nested processChar call return early, so the
			// nested call is the one that records it here.
			this.prevChar = this.lastChar;
			this.lastChar = ch;
		}

		public virtual void b7(ipw61s text) {
			if (this.handler != null) {
				this.handler.cb(ipw61b2.t(text));
			}
		}

		public virtual void b5(ipw61s prefix, ipw61s uri) {
			if (this.handler != null) {
				this.handler.cc(prefix, uri);
			}
		}

		public virtual void b6(ipw61s prefix) {
			if (this.handler != null) {
				this.handler.cd(prefix);
			}
		}

		public virtual void ah(ipw61s text) {
			if (this.handler != null) {
				this.handler.ce(text);
			}
		}

		/// <summary>
		/// The value is passed as a one-element array so the handler can replace it; the result is
		/// copied back into value, which the caller then inserts.
		/// </summary>
		public virtual void ai(ipw61s name, j2cs.ipw61r value) {
			if (this.handler != null) {
				ipw61s[] values = new ipw61s[] {value.g()};
				this.handler.cf(name, values);
				value.d(0);
				value.i(ipw61s.c(values[0]));
			}
		}

		public virtual void b3(ipw61s namespaceUri, ipw61s localName, ipw61s qualifiedName, bool isEmpty) {
			if (this.handler != null) {
				this.handler.cg(namespaceUri, localName, qualifiedName, isEmpty);
			}
		}

		public virtual void b4(ipw61s namespaceUri, ipw61s localName, ipw61s qualifiedName, bool isEmpty) {
			if (this.handler != null) {
				this.handler.ch(namespaceUri, localName, qualifiedName, isEmpty);
			}
		}

		public virtual void aj(ipw61s text) {
			if (this.handler != null) {
				this.handler.ci(text);
			}
		}

		public virtual void ak(ipw61s text) {
			if (this.handler != null) {
				this.handler.cj(text);
			}
		}

		public virtual void b8(ipw61s name, ipw61s text) {
			if (this.handler != null) {
				this.handler.ck(name, text);
			}
		}

		public virtual void al(ipw61s text) {
			if (this.handler != null) {
				this.handler.cl(text);
			}
		}

		/// <summary>
		/// Does not throw; with no handler, errors such as an unknown element prefix are dropped.
		/// </summary>
		public virtual void j(ipw61bn error) {
			if ((this.handler != null) && (error != null)) {
				this.handler.ca(error.b(), error.da());
			}
		}
	}
}
