/*
 * Provides Java-style runtime helpers: array copy and epoch time, a reentrant monitor with
 * per-thread nesting counts, a string wrapper with Java method names, a file wrapper over
 * FileInfo, an ArrayList-backed vector and an enumerator shell. Many members have short aliases
 * that only forward to the full-named method.
 */
namespace nsoftware.core.j2cs
{
    using System;
    using System.Collections;
    using System.IO;

    #region Utility Classes
    internal class ipw61v {
        // Called as b elsewhere in the library.
        internal static void b(Array src, int src_position, Array dst, int dst_position, int length) { arraycopy(src, src_position, dst, dst_position, length); }
        internal static void arraycopy(Array src, int src_position, Array dst, int dst_position, int length) {
            Array.Copy(src,src_position,dst,dst_position,length);
        }
        /// <summary>
        /// Returns milliseconds since 1970-01-01 UTC. The constant is that instant measured in .NET
        /// ticks.
        /// </summary>
        internal static long a() {
            return ((DateTime.UtcNow.Ticks - 621355968000000000) / TimeSpan.TicksPerMillisecond);
        }
    }
    /// <summary>
    /// d and c form a reentrant lock: threadTables maps each sync object to a table of per-thread
    /// nesting counts.
    /// </summary>
    internal class ipw61g
    {
        private static Hashtable threadTables;

        private static void monitorexit(object obj) {
            System.Threading.Monitor.Exit(obj);
        }
        private static void monitorenter(object obj) {
            System.Threading.Monitor.Enter(obj);
        }
        /// <summary>
        /// Returns the per-thread nesting counts for syncRoot, creating the table and a zero entry
        /// for the current thread if missing. The caller must already hold the monitor; threadTables
        /// is shared across monitors and is locked on itself.
        /// </summary>
        private static Hashtable getThreadTable(object syncRoot) {
            Hashtable myThreadTable;
            System.Threading.Thread curThread = System.Threading.Thread.CurrentThread;
            lock (threadTables) {
                if (threadTables.ContainsKey(syncRoot)) {
                    myThreadTable = (Hashtable)(threadTables[syncRoot]);
                } else {
                    myThreadTable = new Hashtable();
                    threadTables.Add(syncRoot, myThreadTable);
                }
            }
            if (!myThreadTable.Contains(curThread)) myThreadTable.Add(curThread, (int)0);
            return myThreadTable;
        }
        /// <summary>
        /// The monitor is entered every time, then exited again when the count shows it was already
        /// held. The object therefore stays entered exactly once per owner however deep the
        /// nesting. For example, d, d, c, c enters at count 1, enters and exits at 2, drops to 1,
        /// then exits at 0.
        /// </summary>
        internal static void d(object syncRoot) {
            System.Threading.Monitor.Enter(syncRoot);
            Hashtable myThreadTable = getThreadTable(syncRoot);
            int threadCount = (int)myThreadTable[System.Threading.Thread.CurrentThread];
            myThreadTable[System.Threading.Thread.CurrentThread] = ++threadCount;
            if (threadCount != 1) System.Threading.Monitor.Exit(syncRoot);
        }
        /// <summary>
        /// Each call must match an earlier d on the same thread. At count 0 the thread's entry is
        /// removed, or the whole table if it was the last entry, and the single held monitor level
        /// is released.
        /// </summary>
        internal static void c(object syncRoot) {
            Hashtable myThreadTable = getThreadTable(syncRoot);
            int threadCount = (int)myThreadTable[System.Threading.Thread.CurrentThread];
            myThreadTable[System.Threading.Thread.CurrentThread] = --threadCount;
            if (threadCount == 0) {
                if (myThreadTable.Count == 1) { lock (threadTables) threadTables.Remove(syncRoot); }
                else myThreadTable.Remove(System.Threading.Thread.CurrentThread);
                System.Threading.Monitor.Exit(syncRoot);
            }
        }

        static ipw61g() {
            threadTables = new Hashtable();
        }
        /// <summary>
        /// Because d holds the monitor only once, one exit fully releases it. Other threads get a
        /// 20 ms window, and the nesting counts are left unchanged for when the monitor is
        /// re-entered.
        /// </summary>
        internal static void a(object syncRoot, int timeout) {
            monitorexit(syncRoot);
            System.Threading.Thread.Sleep(20);
            monitorenter(syncRoot);
        }
        /// <summary>
        /// Only yields the rest of the time slice.
        /// </summary>
        internal static void b(object syncRoot) {
            System.Threading.Thread.Sleep(0);
        }
    }
    /// <summary>
    /// make and getString pass null through. plus turns a null operand into the text "null", so
    /// plus(null, make("x")) is "nullx".
    /// </summary>
    internal class ipw61s : IComparable {
        private string str;
        [System.Runtime.CompilerServices.SpecialName]
        internal int length() {
            return str.Length;
        }
        internal ipw61s(string str) {
            this.str = str;
        }
        /// <summary>
        /// Encoding.Default is the machine's default code page, so the conversion between bytes and
        /// text depends on the system.
        /// </summary>
        internal ipw61s(byte[] chars) {
            this.str = System.Text.Encoding.Default.GetString(chars, (int)0, chars.Length);
        }
        /// <summary>
        /// hi is the start offset into the byte array.
        /// </summary>
        internal ipw61s(byte[] ascii, int hi, int length) {
            this.str = System.Text.Encoding.Default.GetString(ascii, hi, length);
        }
        [System.Runtime.CompilerServices.SpecialName]
        public static string getString(ipw61s value) {
            return (null == value ? null : value.str);
        }
        [System.Runtime.CompilerServices.SpecialName]
        public static ipw61s make(string str) {
            return (null == str ? null : new ipw61s(str));
        }
        [System.Runtime.CompilerServices.SpecialName]
        public static ipw61s plus(ipw61s first, ipw61s second) {
            return (new ipw61s((null == first ? "null" : first.str) + (null == second ? "null" : second.str)));
        }
        // The rest of the library calls make, getString and plus by these short names.
        internal static ipw61s e(string str) { return make(str); }
        internal static string c(ipw61s value) { return getString(value); }
        internal static ipw61s l(ipw61s first, ipw61s second) { return plus(first, second); }
        internal int s() { return length(); }
        internal char p(int index) { return charAt(index); }
        internal string o(int index) { return substring(index); }
        internal string d(int start, int end) { return substring(start, end); }
        internal string t() { return toLowerCase(); }
        internal ipw61s r() { return trim(); }
        internal int j(string value) { return indexOf(value); }
        internal int n(string value, int start) { return indexOf(value, start); }
        internal int x(char chr) { return indexOf(chr); }
        internal int b(char chr, int index) { return indexOf(chr, index); }
        internal int w(char chr) { return lastIndexOf(chr); }
        internal bool k(string prefix) { return startsWith(prefix); }
        internal bool f(string suffix) { return endsWith(suffix); }
        internal bool g(string value) { return equals(value); }
        internal bool i(string value) { return equalsIgnoreCase(value); }
        internal byte[] u() { return getBytes(); }
        internal char charAt(int index) {
            return str[index];
        }
        internal static string valueOf(Object obj) {
            return obj.ToString();
        }
        internal string substring(int index) {
            return str.Substring(index);
        }
        /// <summary>
        /// end is exclusive, in Java style. For example, substring(2, 5) of "abcdef" is "cde".
        /// </summary>
        internal string substring(int start, int end) {
            return str.Substring(start, end - start);
        }
        internal string toUpperCase() {
            return str.ToUpper();
        }
        internal string toLowerCase() {
            return str.ToLower();
        }
        internal ipw61s trim() {
            return make(str.Trim());
        }
        internal int indexOf(string substring) {
            return str.IndexOf(substring);
        }
        internal int indexOf(string substring, int start) {
            return str.IndexOf(substring, start);
        }
        internal int indexOf(char chr) {
            return str.IndexOf(chr);
        }
        internal int indexOf(char chr, int index) {
            return str.IndexOf(chr, index);
        }
        internal int lastIndexOf(char chr) {
            return str.LastIndexOf(chr);
        }
        internal int lastIndexOf(string str) {
            return this.str.LastIndexOf(str);
        }
        internal int lastIndexOf(char chr, int start) {
            return str.LastIndexOf(chr, start);
        }
        internal int lastIndexOf(string str, int index) {
            return this.str.LastIndexOf(str, index);
        }
        internal bool startsWith(string prefix) {
            return str.StartsWith(prefix);
        }
        internal bool endsWith(string suffix) {
            return str.EndsWith(suffix);
        }
        /// <summary>
        /// An ipw61s argument is unwrapped first, so a wrapper equals both another wrapper and a
        /// plain string with the same text.
        /// </summary>
        public override bool Equals(object value) {
            if (value is ipw61s) value = ((ipw61s)value).str;
            return str.Equals(value);
        }
        public override int GetHashCode() {
            return str.GetHashCode();
        }
        internal bool equals(string value) {
            return str.Equals(value);
        }
        /// <summary>
        /// Uses a case-insensitive comparison under the current culture.
        /// </summary>
        internal bool equalsIgnoreCase(string value) {
            return String.Compare(str,value,true) == 0;
        }
        public int CompareTo(object value) {
            if (value is ipw61s) value = ((ipw61s)value).str;
            return str.CompareTo(value); 
        }
        internal byte[] getBytes() {
            return System.Text.Encoding.Default.GetBytes(str);
        }
        public override String ToString()
        {
            return str;
        }
    }
    /// <summary>
    /// file is null for an empty path or when the path cannot be turned into a FileInfo. j then
    /// throws the stored not-found exception.
    /// </summary>
    internal class ipw61t
    {
        private System.IO.FileInfo file;
        private String path;
        private FileNotFoundException notFoundException = null;
        internal ipw61t(string path)
        {
            this.path = path;
            if (path.Equals(""))
                file = null;
            else
            {
                try
                {
                    // Removes one trailing separator so the FileInfo names the directory itself
                    // and f returns its last segment. this.path keeps the original text.
                    if (path.EndsWith(@"\") || path.EndsWith("/"))
                        path = path.Substring(0, path.Length - 1);
                    file = new FileInfo(path);
                }
                catch (Exception) { file = null; }
            }
            notFoundException = new FileNotFoundException("File " + path + " not found.");
        }
        internal ipw61t(string dir, string name)
            : this(combinePath(dir, name))
        {
        }
        /// <summary>
        /// Two empty parts give "", which leads the constructor to a null file.
        /// </summary>
        private static string combinePath(string dir, string name)
        {
            if (dir.Equals("") && name.Equals(""))
                return "";
            else
                return System.IO.Path.Combine(dir,name);
        }
        internal ipw61s f()
        {
            if (null == file)
                return ipw61s.make("");
            else
                return ipw61s.make(file.Name);
        }
        public string h()
        {
            return file.FullName;
        }
        /// <summary>
        /// Returns true for an existing file or directory.
        /// </summary>
        internal bool exists()
        {
            if (null == file)
                return false;
            else
                return file.Exists || isDirectory();
        }
        /// <summary>
        /// Returns false on any exception. Directory.Delete without the recursive flag fails on a
        /// non-empty directory.
        /// </summary>
        internal bool delete()
        {
            try
            {
                if (this.isDirectory())
                    System.IO.Directory.Delete(file.FullName);
                else
                    file.Delete();
                return true;
            }
            catch (Exception) { }
            return false;
        }

        /// <summary>
        /// Returns 0 when the length cannot be read, for example for a directory or a null file.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        internal long l()
        {
            try
            {
                return file.Length;
            }
            catch (Exception) { }
            return 0;
        }
        internal static ipw61t createTempFile(string prefix, string suffix)
        {
            // The name comes from a new GUID, so each call produces a distinct file. prefix and
            // suffix are not used.
            ipw61t result = new ipw61t(System.IO.Path.GetTempPath() + Guid.NewGuid().ToString("N") + ".tmp");
            return result;
        }
        /// <summary>
        /// The name is the tick count modulo 100003, so it lies between 0 and 100002 and is not
        /// unique. dir is prefixed without a separator, so it must end with one.
        /// </summary>
        internal static ipw61t c(string dir)
        {
            ipw61t result = new ipw61t(dir + (DateTime.Now.Ticks % 100003L) + ".tmp");
            return result;
        }
        [System.Runtime.CompilerServices.SpecialName]
        public static string getSeparator()
        {
            return "" + System.IO.Path.DirectorySeparatorChar;
        }
        /// <summary>
        /// A failed move returns false, as does a target whose j throws.
        /// </summary>
        internal bool renameTo(ipw61t target)
        {
            try
            {
                file.MoveTo(ipw61s.getString(target.j()));
            }
            catch (Exception) { return false; }
            return true;
        }
        internal ipw61s j()
        {
            if (file == null) throw notFoundException;
            return ipw61s.make(file.FullName);
        }
        internal string getCanonicalNetPath()
        {
            return file.FullName;
        }
        internal bool isDirectory()
        {
            if (null == file)
                return false;
            else
                return Directory.Exists(file.FullName);
        }
        /// <summary>
        /// Each entry is cut after its last '/' and then after its last '\\', leaving a bare name.
        /// Only entries for which filter.t returns true are kept. Any exception, such as a path
        /// that is not a directory, returns null.
        /// </summary>
        internal ipw61s[] list(ipw61j filter)
        {
            try
            {
                String[] strl = Directory.GetFileSystemEntries(file.FullName);
                ArrayList newl = new ArrayList();
                for (int i = 0; i < strl.Length; i++)
                {
                    ipw61s a = new ipw61s(strl[i]);
                    int isUnixSlash = a.lastIndexOf('/');
                    a = ipw61s.make(a.substring(isUnixSlash + 1));
                    int isDosSlash = a.lastIndexOf('\\');
                    a = ipw61s.make(a.substring(isDosSlash + 1));
                    if (filter.t(this, a))
                        newl.Add(a);

                }
                ipw61s[] retval = new ipw61s[newl.Count];
                for (int i = 0; i < retval.Length; i++)
                    retval[i] = (ipw61s)newl[i];
                return retval;
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
    internal class ipw61o : ICloneable {
        private ArrayList vect;
        internal ipw61o() {
            vect = new ArrayList();
        }
        internal ipw61o(ArrayList vect) {
            this.vect = vect;
        }
        /// <summary>
        /// ArrayList.Clone is shallow, so the clone shares its elements.
        /// </summary>
        public object Clone() {
            return new ipw61o((ArrayList)vect.Clone());
        }
        internal int g() {
            return vect.Count;
        }
        internal void removeAllElements() {
            vect = new ArrayList();
        }
        /// <summary>
        /// Truncates the list or pads it with nulls until it has exactly size elements.
        /// </summary>
        internal void c(int size) {
            if (size < vect.Count) {
                vect.RemoveRange(size, vect.Count - size);
            }
            while (size > vect.Count) q(null);
        }
        internal void insertElementAt(object obj, int index) {
            vect.Insert(index, obj);
        }
        internal void q(object obj) {
            vect.Add(obj);
        }
        internal void m(object obj) {
            vect.Add(obj);
        }
        internal void setElementAt(object obj, int index) {
            vect[index] = obj;
        }
        internal void set(int index, object obj) {
            vect[index] = obj;
        }
        /// <summary>
        /// A string argument is wrapped in ipw61s first, so it can match stored ipw61s elements
        /// with the same text.
        /// </summary>
        internal int n(object obj) {
            if (obj is string) return vect.IndexOf(new ipw61s((string)obj));
            else return vect.IndexOf(obj);
        }
        internal int indexOf(object obj, int index) {
            if (obj is string) return vect.IndexOf(new ipw61s((string)obj), index, vect.Count - index);
            else return vect.IndexOf(obj, index, vect.Count - index);
        }
        internal bool contains(object obj) {
            return vect.Contains(obj);
        }
        /// <summary>
        /// Returns the last element and throws a plain Exception when the list is empty.
        /// </summary>
        internal object h() {
            if (vect.Count == 0) throw new Exception();
            return vect[vect.Count-1];
        }
        internal bool f() {
            return vect.Count == 0;
        }
        /// <summary>
        /// Searches backward and returns the highest matching index, or -1. String arguments are
        /// wrapped as in n.
        /// </summary>
        internal int o(object value) {
            for (int i = vect.Count - 1; i >= 0; i--) {
                if (value is string) {
                    if (new ipw61s((string)value).Equals(vect[i])) return i;
                } else if (value.Equals(vect[i])) return i;
            }
            return -1;
        }
        internal object b(int index) {
            return vect[index];
        }
        internal object get(int index) {
            return vect[index];
        }
        internal void a(int index) {
            vect.RemoveAt(index);
        }
        public override string ToString() {
            System.Text.StringBuilder buf = new System.Text.StringBuilder();
            buf.Append('[');
            for (int i = 0; i < vect.Count; i++) {
                if (i > 0) buf.Append(", ");
                buf.Append(vect[i] == null ? "null" : vect[i].ToString());
            }
            buf.Append(']');
            return buf.ToString();
        }
    }
    internal class ipw61d : Exception
    {
        internal ipw61d()
            : base("No more elements.")
        {
        }
    }
    /// <summary>
    /// When constructed here, elements is null, so a5 returns false and a4 throws ipw61d.
    /// </summary>
    internal class ipw61f
    {
        private int position;
        private ArrayList elements;

        internal ipw61f() {
            position = 0;
            elements = null;
        }
        public virtual Object a4() {
            if ((elements == null) || (position > elements.Count))
                throw new ipw61d();
            else
                return elements[position++];
        }
        public virtual bool a5() {
            if ((elements != null) && (position < elements.Count))
                return true;
            else
                return false;
        }
    }
    #endregion
}
