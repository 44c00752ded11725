/*
 * Writes text to the native debug output with CRLF appended and each % doubled, so it prints
 * literally.
 */
using System.Runtime.InteropServices;

namespace Evvelio.Net.Storage.Tools
{
    public class DebugHelper {
        [DllImport("coredll.dll", SetLastError = true)]
        public static extern void NKDbgPrintfW(string str);

        public static void WriteRetailsMessage(string str) {
            DebugHelper.NKDbgPrintfW((str + "\r\n").Replace("%", "%%"));
        }
    }
}
