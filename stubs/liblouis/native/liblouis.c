/*
 * Stand-in for the vendor wrapper liblouis.DLL that ProntoGrade2_ENG (026) P/Invokes:
 * translateString, backTranslateString, forwardTranslate, backTranslate, each taking a language
 * number (LCID in the low 16 bits, a secondary LCID in the high 16 bits) and a braille type
 * (1 = uncontracted, 2 = contracted). The work is handed on to Debian's liblouis (liblouis20,
 * liblouis-data) with the US English grade-1/grade-2 tables, loaded at run time. Strings are
 * UTF-16 (the device's wide strings). Forward translation gives Unicode braille with plain spaces;
 * back translation reads Unicode braille or North American ASCII braille (as the editor holds it).
 * Each function returns the output length in characters, or 0 on failure.
 */
#include <dlfcn.h>
#include <stdlib.h>
#include <string.h>

typedef unsigned short wchar16;
typedef unsigned int widechar;          /* liblouis 3.x on Debian: UCS-4 */
typedef unsigned short formtype;

typedef int (*lou_translate_fn)(const char *, const widechar *, int *, widechar *, int *,
                                formtype *, char *, int *, int *, int *, int);

static lou_translate_fn fwd, back;

static int load(void)
{
    if (fwd && back) return 1;
    void *h = dlopen("liblouis.so.20", RTLD_NOW | RTLD_GLOBAL);
    if (!h) return 0;
    fwd = (lou_translate_fn)dlsym(h, "lou_translate");
    back = (lou_translate_fn)dlsym(h, "lou_backTranslate");
    return fwd && back;
}

/* The table for the primary language, else the secondary one; US English only. */
static const char *table(int language, int brailleType, int unicode)
{
    int primary = language & 0xFFFF, secondary = (language >> 16) & 0xFFFF;
    if (primary != 1033 && secondary != 1033) return NULL;
    if (brailleType == 1) return unicode ? "unicode.dis,en-us-g1.ctb" : "en-us-g1.ctb";
    if (brailleType == 2) return unicode ? "unicode.dis,en-us-g2.ctb" : "en-us-g2.ctb";
    return NULL;
}

static int len16(const wchar16 *s) { int n = 0; while (s && s[n]) n++; return n; }

static int run(int backward, int language, int brailleType, const wchar16 *inbuf, wchar16 *outbuf,
               int outlen, unsigned char *typeform, int *outputPos, int *inputPos, int *cursorPos, int mode)
{
    int inlen = len16(inbuf), olen = outlen, i, unicode = !backward;
    for (i = 0; i < inlen; i++) if (inbuf[i] >= 0x2800 && inbuf[i] <= 0x28FF) unicode = 1;
    const char *tab = table(language, brailleType, unicode);
    if (!tab || !outbuf || outlen <= 0 || !load()) return 0;
    if (inlen == 0) { outbuf[0] = 0; return 0; }
    widechar *in = calloc(inlen + 1, sizeof(widechar)), *out = calloc(outlen + 1, sizeof(widechar));
    formtype *tf = calloc((inlen > outlen ? inlen : outlen) + 1, sizeof(formtype));
    for (i = 0; i < inlen; i++) in[i] = inbuf[i];
    if (typeform && !backward) for (i = 0; i < inlen; i++) tf[i] = typeform[i];
    int ok = (backward ? back : fwd)(tab, in, &inlen, out, &olen, typeform ? tf : NULL, NULL,
                                     outputPos, inputPos, cursorPos, mode);
    if (ok && olen > outlen - 1) olen = outlen - 1;
    if (!ok) olen = 0;
    for (i = 0; i < olen; i++) outbuf[i] = (!backward && out[i] == 0x2800) ? ' ' : (wchar16)out[i];
    outbuf[olen] = 0;
    if (ok && typeform && backward) for (i = 0; i < olen; i++) typeform[i] = (unsigned char)tf[i];
    free(in); free(out); free(tf);
    return olen;
}

int translateString(int language, int brailleType, const wchar16 *inbuf, wchar16 *outbuf, int outlen)
{
    return run(0, language, brailleType, inbuf, outbuf, outlen, NULL, NULL, NULL, NULL, 0);
}

int backTranslateString(int language, int brailleType, const wchar16 *inbuf, wchar16 *outbuf, int outlen)
{
    return run(1, language, brailleType, inbuf, outbuf, outlen, NULL, NULL, NULL, NULL, 0);
}

int forwardTranslate(int language, int brailleType, const wchar16 *inbuf, wchar16 *outbuf, int outlen,
                     unsigned char *typeform, int *outputPos, int *inputPos, int *cursorPos, int mode)
{
    return run(0, language, brailleType, inbuf, outbuf, outlen, typeform, outputPos, inputPos, cursorPos, mode);
}

int backTranslate(int language, int brailleType, const wchar16 *inbuf, wchar16 *outbuf, int outlen,
                  unsigned char *typeform, int *outputPos, int *inputPos, int *cursorPos, int mode)
{
    return run(1, language, brailleType, inbuf, outbuf, outlen, typeform, outputPos, inputPos, cursorPos, mode);
}
