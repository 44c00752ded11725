/* Stand-in for coredll.dll (Windows CE kernel), the one function Evvelio.Net.Storage calls:
 * NKDbgPrintfW, the kernel debug print (DropboxClient, Tools/DebugHelper). Built as libcoredll.so,
 * which Mono loads for DllImport("coredll.dll"). The callers declare it with the default
 * (ANSI) marshalling, so Mono hands over UTF-8 text; it goes to stderr. */
#include <stdio.h>

void NKDbgPrintfW(const char *text)
{
    if (text != NULL) {
        fputs(text, stderr);
        fflush(stderr);
    }
}
