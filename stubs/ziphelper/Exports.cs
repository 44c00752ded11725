// Stand-in for the device's native ziphelper.dll (015 Tools/Zip.vb, ZipWrapper): the zip work behind
// the exports InitZip/AddFile/AddFolder/TerminateZip (writing) and OpenArchive/ReturnZipItem/
// UnzipBaseDir/UnCompressItem/TerminateZipU (reading), done with SharpZipLib (ZipCrypto passwords, so
// Info-ZIP's zip/unzip read and write the same archives). native/ziphelper.c exports the C entry
// points and calls Register once to get one function pointer per export.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using ICSharpCode.SharpZipLib.Zip;

namespace ZipHelperStandIn
{
    public static class Exports
    {
        const int ERR_PASSWORD = 0x1000; // what Zip.vb expects for a wrong or missing password

        [StructLayout(LayoutKind.Sequential)]
        struct FileTime { public uint LowTime; public uint HighTime; }

        // Same layout as Zip.vb's ZipWrapper.Entry.
        [StructLayout(LayoutKind.Sequential)]
        struct Entry
        {
            public int index;
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 260)] public char[] name;
            public uint attr;
            public FileTime atime, ctime, mtime;
            public int comp_size;
            public int unc_size;
        }

        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int D_sp(IntPtr file, IntPtr pw);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int D_iss(int hz, IntPtr a, IntPtr b);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int D_is(int hz, IntPtr a);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int D_i(int hz);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int D_iip(int hz, int index, IntPtr entry);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)] delegate int D_iis(int hz, int index, IntPtr file);

        static readonly Delegate[] exports =
        {
            new D_sp(InitZip), new D_iss(AddFile), new D_is(AddFolder), new D_i(TerminateZip),
            new D_iip(ReturnZipItem), new D_sp(OpenArchive), new D_is(UnzipBaseDir), new D_iis(UnCompressItem),
            new D_i(TerminateZipU),
        };

        public static void Register(IntPtr table)
        {
            for (int i = 0; i < exports.Length; i++)
                Marshal.WriteIntPtr(table, i * IntPtr.Size, Marshal.GetFunctionPointerForDelegate(exports[i]));
        }

        class Reader { public ZipFile Zip; public string BaseDir = ""; }

        static readonly Dictionary<int, object> handles = new Dictionary<int, object>();
        static int lastHandle;

        static int Add(object o) { lock (handles) { handles[++lastHandle] = o; return lastHandle; } }
        static T Get<T>(int hz) where T : class { lock (handles) { return handles.TryGetValue(hz, out var o) ? o as T : null; } }
        static object Remove(int hz) { lock (handles) { if (!handles.TryGetValue(hz, out var o)) return null; handles.Remove(hz); return o; } }

        // Device paths come with backslashes; here they are the same paths with slashes (as MONO_IOMAP maps them).
        static string Str(IntPtr p) => p == IntPtr.Zero ? null : Marshal.PtrToStringAnsi(p)?.Replace('\\', '/');
        static string Password(IntPtr p) { var s = p == IntPtr.Zero ? null : Marshal.PtrToStringAnsi(p); return string.IsNullOrEmpty(s) ? null : s; }

        static int InitZip(IntPtr file, IntPtr pw)
        {
            try
            {
                var zip = new ZipOutputStream(File.Create(Str(file)));
                zip.Password = Password(pw);
                return Add(zip);
            }
            catch (Exception) { return 0; }
        }

        static int AddFile(int hz, IntPtr dest, IntPtr file)
        {
            var zip = Get<ZipOutputStream>(hz);
            if (zip == null) return -1;
            try
            {
                var fi = new FileInfo(Str(file));
                var entry = new ZipEntry(ZipEntry.CleanName(Str(dest))) { DateTime = fi.LastWriteTime, Size = fi.Length };
                zip.PutNextEntry(entry);
                using (var src = fi.OpenRead()) src.CopyTo(zip);
                zip.CloseEntry();
                return 0;
            }
            catch (Exception) { return 1; }
        }

        static int AddFolder(int hz, IntPtr dest)
        {
            var zip = Get<ZipOutputStream>(hz);
            if (zip == null) return -1;
            try
            {
                zip.PutNextEntry(new ZipEntry(ZipEntry.CleanName(Str(dest)).TrimEnd('/') + "/") { DateTime = DateTime.Now });
                zip.CloseEntry();
                return 0;
            }
            catch (Exception) { return 1; }
        }

        static int TerminateZip(int hz)
        {
            var zip = Remove(hz) as ZipOutputStream;
            if (zip == null) return -1;
            try { zip.Finish(); zip.Close(); return 0; } catch (Exception) { return 1; }
        }

        static int OpenArchive(IntPtr file, IntPtr pw)
        {
            try
            {
                var zip = new ZipFile(Str(file)) { Password = Password(pw) };
                return Add(new Reader { Zip = zip });
            }
            catch (Exception) { return 0; }
        }

        // index -1 gives the number of entries in entry.index.
        static int ReturnZipItem(int hz, int index, IntPtr entryPtr)
        {
            var r = Get<Reader>(hz);
            var e = new Entry { name = new char[260] };
            string n = "";
            if (r == null) { Marshal.StructureToPtr(e, entryPtr, false); return -1; }
            if (index < 0)
            {
                e.index = (int)r.Zip.Count;
            }
            else
            {
                if (index >= r.Zip.Count) return -1;
                var ze = r.Zip[index];
                e.index = index;
                n = ze.Name.Length > 259 ? ze.Name.Substring(0, 259) : ze.Name;
                n.CopyTo(0, e.name, 0, n.Length);
                e.attr = (uint)(ze.IsDirectory ? FileAttributes.Directory : FileAttributes.Archive);
                long ft = ze.DateTime.ToFileTime();
                e.mtime = e.ctime = e.atime = new FileTime { LowTime = (uint)ft, HighTime = (uint)(ft >> 32) };
                e.comp_size = (int)ze.CompressedSize;
                e.unc_size = (int)ze.Size;
            }
            Marshal.StructureToPtr(e, entryPtr, false);
            // Mono copies a char array only up to its first NUL; the caller reuses its Entry, so the
            // whole name field is written here, zero-padded.
            int nameAt = (int)Marshal.OffsetOf(typeof(Entry), "name"), nameSize = (int)Marshal.OffsetOf(typeof(Entry), "attr") - nameAt;
            var bytes = new byte[nameSize];
            byte[] utf8 = System.Text.Encoding.UTF8.GetBytes(n); // Mono's "ANSI" is UTF-8
            Array.Copy(utf8, bytes, Math.Min(utf8.Length, nameSize - 1));
            Marshal.Copy(bytes, 0, entryPtr + nameAt, nameSize);
            return 0;
        }

        static int UnzipBaseDir(int hz, IntPtr dir)
        {
            var r = Get<Reader>(hz);
            if (r == null) return -1;
            r.BaseDir = Str(dir) ?? "";
            return 0;
        }

        // A relative name is extracted below UnzipBaseDir, a rooted one to itself.
        static int UnCompressItem(int hz, int index, IntPtr file)
        {
            var r = Get<Reader>(hz);
            if (r == null || index < 0 || index >= r.Zip.Count) return -1;
            var ze = r.Zip[index];
            string target = Str(file);
            if (!Path.IsPathRooted(target)) target = Path.Combine(r.BaseDir, target);
            try
            {
                if (ze.IsDirectory) { Directory.CreateDirectory(target); return 0; }
                Stream src;
                try { src = r.Zip.GetInputStream(ze); }
                catch (ZipException) when (ze.IsCrypted) { return ERR_PASSWORD; }
                using (src)
                {
                    string dir = Path.GetDirectoryName(target);
                    if (!string.IsNullOrEmpty(dir)) Directory.CreateDirectory(dir);
                    using (var dst = File.Create(target)) src.CopyTo(dst);
                }
                File.SetLastWriteTime(target, ze.DateTime);
                return 0;
            }
            catch (Exception) { return 1; }
        }

        static int TerminateZipU(int hz)
        {
            var r = Remove(hz) as Reader;
            if (r == null) return -1;
            r.Zip.Close();
            return 0;
        }
    }
}
