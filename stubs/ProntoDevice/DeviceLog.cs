// Stand-in for what a user of the note-taker sees and hears: the braille display and the speech output.
// Both (and a few other device happenings) are written as text lines to one log file, flushed per line:
//   <HH:mm:ss.fff> <KIND> <text>
// KIND is BRAILLE, SPEECH, KEY, SOUND, POWER or INFO. Path: $PRONTO_DEVICE_LOG, default /Temp/device.log.
using System;
using System.IO;
using System.Text;

namespace ProntoDevice
{
    public static class DeviceLog
    {
        static readonly object sync = new object();
        static readonly Encoding utf8 = new UTF8Encoding(false);

        public static string Path
        {
            get
            {
                string p = Environment.GetEnvironmentVariable("PRONTO_DEVICE_LOG");
                return string.IsNullOrEmpty(p) ? "/Temp/device.log" : p;
            }
        }

        public static void Write(string kind, string text)
        {
            lock (sync)
            {
                try
                {
                    // Opened for each line and written in one piece at the end of the file, so lines the
                    // native stand-in (libcoredll.so) appends to the same file are kept.
                    string dir = System.IO.Path.GetDirectoryName(Path);
                    if (!string.IsNullOrEmpty(dir)) Directory.CreateDirectory(dir);
                    byte[] line = utf8.GetBytes(DateTime.Now.ToString("HH:mm:ss.fff") + " " + kind + " " + text.Replace("\r", " ").Replace("\n", " ") + "\n");
                    using (var fs = new FileStream(Path, FileMode.Append, FileAccess.Write, FileShare.ReadWrite | FileShare.Delete))
                        fs.Write(line, 0, line.Length);
                }
                catch (IOException) { }
                catch (UnauthorizedAccessException) { }
            }
        }
    }
}
