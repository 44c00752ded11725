/* Stand-in for RichEdCt.dll, the device's native rich-edit control that clsRichEdIPC.vb declares.
 * Each "window" is a text store (UTF-16, lines end with CR as in the control) with a selection.
 * Strings come in as UTF-16 (the declares are Unicode); getseltext_b hands back UTF-16; the sentence-end
 * callback gets the word as the runtime's ANSI string (UTF-8 under Mono).
 * Files: flags 1 = plain ANSI (read as UTF-8 when valid, else Windows-1252), 16 = Unicode (UTF-16 LE),
 * 2 = RTF (plain text with \par, \tab, \page, \'hh, \uN; font and colour tables are skipped).
 * Copy/cut/paste go through the clipboard of the coredll stand-in (CF_UNICODETEXT), as the control's did.
 * Character formats are accepted and not kept: the text store holds plain text. */
#define _GNU_SOURCE
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <stdio.h>
#include <dlfcn.h>
#include <libgen.h>
#include <pthread.h>

typedef uint16_t wch;
typedef struct ed { intptr_t h; wch *t; int len, cap, s1, s2, limit; struct ed *next; } ed_t;
static ed_t *eds;
static intptr_t next_h = 0x7E000000;
static int instances;
static wch *selbuf;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static ed_t *get(intptr_t h) { for (ed_t *e = eds; e; e = e->next) if (e->h == h) return e; return NULL; }

/* ---------- UTF-8 <-> UTF-16 ---------- */
static int utf8_valid(const unsigned char *s, size_t n)
{
    for (size_t i = 0; i < n;) {
        unsigned c = s[i], k = c < 0x80 ? 0 : (c >> 5) == 6 ? 1 : (c >> 4) == 14 ? 2 : (c >> 3) == 30 ? 3 : 9;
        if (k == 9) return 0;
        for (unsigned j = 1; j <= k; j++) if (i + j >= n || (s[i + j] & 0xC0) != 0x80) return 0;
        i += k + 1;
    }
    return 1;
}
static wch *from_utf8(const char *s, size_t n, int *outlen)
{
    wch *w = malloc((n + 1) * sizeof(wch)); int o = 0;
    const unsigned char *u = (const unsigned char *)s;
    for (size_t i = 0; i < n;) {
        unsigned c = u[i], cp, k;
        if (c < 0x80) { cp = c; k = 0; } else if ((c >> 5) == 6) { cp = c & 0x1F; k = 1; }
        else if ((c >> 4) == 14) { cp = c & 0x0F; k = 2; } else if ((c >> 3) == 30) { cp = c & 0x07; k = 3; }
        else { cp = c; k = 0; }
        for (unsigned j = 1; j <= k && i + j < n; j++) cp = (cp << 6) | (u[i + j] & 0x3F);
        i += k + 1;
        if (cp >= 0x10000) { cp -= 0x10000; w[o++] = 0xD800 | (cp >> 10); w[o++] = 0xDC00 | (cp & 0x3FF); }
        else w[o++] = (wch)cp;
    }
    w[o] = 0; *outlen = o; return w;
}
static char *to_utf8(const wch *w, int n)
{
    char *s = malloc((size_t)n * 3 + 1); int o = 0;
    for (int i = 0; i < n; i++) {
        unsigned cp = w[i];
        if (cp >= 0xD800 && cp < 0xDC00 && i + 1 < n && w[i + 1] >= 0xDC00 && w[i + 1] < 0xE000) { cp = 0x10000 + ((cp - 0xD800) << 10) + (w[i + 1] - 0xDC00); i++; }
        if (cp < 0x80) s[o++] = cp;
        else if (cp < 0x800) { s[o++] = 0xC0 | (cp >> 6); s[o++] = 0x80 | (cp & 0x3F); }
        else if (cp < 0x10000) { s[o++] = 0xE0 | (cp >> 12); s[o++] = 0x80 | ((cp >> 6) & 0x3F); s[o++] = 0x80 | (cp & 0x3F); }
        else { s[o++] = 0xF0 | (cp >> 18); s[o++] = 0x80 | ((cp >> 12) & 0x3F); s[o++] = 0x80 | ((cp >> 6) & 0x3F); s[o++] = 0x80 | (cp & 0x3F); }
    }
    s[o] = 0; return s;
}
/* Windows-1252's 0x80-0x9F; the rest of the byte range is Latin-1. */
static const wch cp1252[32] = { 0x20AC,0x81,0x201A,0x192,0x201E,0x2026,0x2020,0x2021,0x2C6,0x2030,0x160,0x2039,0x152,0x8D,0x17D,0x8F,
                                0x90,0x2018,0x2019,0x201C,0x201D,0x2022,0x2013,0x2014,0x2DC,0x2122,0x161,0x203A,0x153,0x9D,0x17E,0x178 };
static wch from_1252(unsigned char b) { return b >= 0x80 && b < 0xA0 ? cp1252[b - 0x80] : b; }
static int to_1252(wch c)
{
    if (c < 0x80 || (c >= 0xA0 && c < 0x100)) return c;
    for (int i = 0; i < 32; i++) if (cp1252[i] == c) return 0x80 + i;
    return -1;
}

/* ---------- text store ---------- */
static int is_space(wch c) { return c == ' ' || c == '\t' || c == '\r' || c == '\n' || c == 0x0B || c == 0x0C || c == 0xA0; }

/* Replaces [a,b) with n characters; CR LF and LF become CR as the control keeps them. Caret goes behind. */
static void replace(ed_t *e, int a, int b, const wch *w, int n)
{
    wch *c = malloc((n + 1) * sizeof(wch)); int m = 0;
    for (int i = 0; i < n; i++) {
        if (w[i] == '\r' && i + 1 < n && w[i + 1] == '\n') { c[m++] = '\r'; i++; }
        else c[m++] = w[i] == '\n' ? '\r' : w[i];
    }
    if (e->limit > 0 && e->len - (b - a) + m > e->limit) { m = e->limit - (e->len - (b - a)); if (m < 0) m = 0; }
    int newlen = e->len - (b - a) + m;
    if (newlen + 1 > e->cap) { e->cap = newlen * 2 + 16; e->t = realloc(e->t, e->cap * sizeof(wch)); }
    memmove(e->t + a + m, e->t + b, (e->len - b) * sizeof(wch));
    memcpy(e->t + a, c, m * sizeof(wch));
    e->len = newlen; e->t[e->len] = 0;
    e->s1 = e->s2 = a + m;
    free(c);
}
static void replace_sel(ed_t *e, const wch *w, int n) { replace(e, e->s1, e->s2, w, n); }

int init(void) { pthread_mutex_lock(&lock); instances++; pthread_mutex_unlock(&lock); return 1; }
void terminate(void) { pthread_mutex_lock(&lock); if (instances > 0) instances--; pthread_mutex_unlock(&lock); }
int get_instance_cnt(void) { return instances; }

intptr_t createRichWindow(intptr_t parent, int left, int top, int width, int height)
{
    ed_t *e = calloc(1, sizeof *e);
    e->cap = 256; e->t = calloc(e->cap, sizeof(wch));
    pthread_mutex_lock(&lock); e->h = next_h++; e->next = eds; eds = e; pthread_mutex_unlock(&lock);
    return e->h;
}
int destroyRichWindow(intptr_t h)
{
    pthread_mutex_lock(&lock);
    for (ed_t **p = &eds; *p; p = &(*p)->next)
        if ((*p)->h == h) { ed_t *e = *p; *p = e->next; free(e->t); free(e); pthread_mutex_unlock(&lock); return 1; }
    pthread_mutex_unlock(&lock);
    return 0;
}

/* As EM_SETSEL: a negative end selects to the end, a negative start removes the selection. */
int setsel(intptr_t h, int p1, int p2)
{
    ed_t *e = get(h); if (!e) return -1;
    if (p2 < 0 || p2 > e->len) p2 = e->len;
    if (p1 < 0) p1 = p2;
    if (p1 > e->len) p1 = e->len;
    if (p1 > p2) { int t = p1; p1 = p2; p2 = t; }
    e->s1 = p1; e->s2 = p2;
    return 0;
}
int getsel(intptr_t h, int *p1, int *p2)
{
    ed_t *e = get(h); if (!e) return -1;
    *p1 = e->s1; *p2 = e->s2; return 0;
}
int get_text_length(intptr_t h) { ed_t *e = get(h); return e ? e->len : 0; }
int set_limit_text(intptr_t h, int limit) { ed_t *e = get(h); if (!e) return -1; e->limit = limit; return 0; }
int set_charformat_ex(intptr_t h, int effects, int mask, int size, int offset, const wch *font, int area) { return get(h) ? 0 : -1; }

static int wlen(const wch *w) { int n = 0; if (w) while (w[n]) n++; return n; }
/* Device paths (\Flashdisk\x.txt) name the same files with slashes here, as MONO_IOMAP maps them for managed code. */
static char *wpath(const wch *w) { char *p = to_utf8(w, wlen(w)); for (char *c = p; *c; c++) if (*c == '\\') *c = '/'; return p; }

void replace_sel_text(intptr_t h, const wch *text)
{
    ed_t *e = get(h); if (!e) return;
    replace_sel(e, text, wlen(text));
}
int clear_sel_text(intptr_t h) { ed_t *e = get(h); if (!e) return -1; replace_sel(e, NULL, 0); return 0; }

/* ---------- clipboard through the coredll stand-in loaded beside this library ---------- */
static void *coredll(void)
{
    static void *lib;
    if (!lib) {
        Dl_info info; char path[4096];
        if (dladdr((void *)coredll, &info) && info.dli_fname) {
            snprintf(path, sizeof path, "%s", info.dli_fname);
            char dir[4096]; snprintf(dir, sizeof dir, "%s/libcoredll.so", dirname(path));
            lib = dlopen(dir, RTLD_NOW);
        }
        if (!lib) lib = dlopen("libcoredll.so", RTLD_NOW);
    }
    return lib;
}
#define CF_UNICODETEXT 13
int copy_sel_text(intptr_t h)
{
    ed_t *e = get(h); void *lib = coredll(); if (!e || !lib) return -1;
    int (*open_)(void *) = dlsym(lib, "OpenClipboard"); int (*empty)(void) = dlsym(lib, "EmptyClipboard");
    int (*close_)(void) = dlsym(lib, "CloseClipboard"); void *(*alloc)(int, int) = dlsym(lib, "LocalAlloc");
    void *(*set)(int, intptr_t) = dlsym(lib, "SetClipboardData");
    if (!open_ || !empty || !close_ || !alloc || !set) return -1;
    int n = e->s2 - e->s1;
    wch *m = alloc(0x40, (n + 1) * sizeof(wch)); if (!m) return -1;
    memcpy(m, e->t + e->s1, n * sizeof(wch)); m[n] = 0;
    open_(NULL); empty(); set(CF_UNICODETEXT, (intptr_t)m); close_();
    return 0;
}
int cut_sel_text(intptr_t h) { int r = copy_sel_text(h); if (r == 0) clear_sel_text(h); return r; }
int paste(intptr_t h)
{
    ed_t *e = get(h); void *lib = coredll(); if (!e || !lib) return -1;
    void *(*getd)(int) = dlsym(lib, "GetClipboardData"); if (!getd) return -1;
    wch *m = getd(CF_UNICODETEXT); if (!m) return -1;
    int n = 0; while (m[n]) n++;
    replace_sel(e, m, n);
    return 0;
}

/* ---------- selection text for get_sel_text ---------- */
intptr_t getseltext_b(intptr_t h)
{
    ed_t *e = get(h); if (!e) return 0;
    int n = e->s2 - e->s1;
    free(selbuf); selbuf = malloc((n + 1) * sizeof(wch));
    memcpy(selbuf, e->t + e->s1, n * sizeof(wch)); selbuf[n] = 0;
    return (intptr_t)selbuf;
}
void FlushBuffer(void) { free(selbuf); selbuf = NULL; }

/* ---------- search ---------- */
static wch fold(wch c)
{
    if (c >= 'a' && c <= 'z') return c - 32;
    if ((c >= 0xE0 && c <= 0xFE && c != 0xF7)) return c - 32;
    return c;
}
static int is_word_char(wch c) { return (c >= '0' && c <= '9') || (c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || c == '_' || (c >= 0xC0 && c != 0xD7 && c != 0xF7 && !(c >= 0x2000 && c <= 0x206F)); }

/* The position of the first (or, backwards, the last) match lying within [first, last); -1 if none. */
int find(intptr_t h, const wch *w, int first, int last, int backwards, int case_sensitive, int whole_words)
{
    ed_t *e = get(h); if (!e || !w) return -1;
    int n = wlen(w);
    if (last < 0 || last > e->len) last = e->len;
    if (first < 0) first = 0;
    int found = -1;
    for (int i = backwards ? last - n : first; n > 0 && (backwards ? i >= first : i + n <= last); i += backwards ? -1 : 1) {
        int j = 0;
        while (j < n && (case_sensitive ? e->t[i + j] == w[j] : fold(e->t[i + j]) == fold(w[j]))) j++;
        if (j < n) continue;
        if (whole_words && ((i > 0 && is_word_char(e->t[i - 1])) || (i + n < e->len && is_word_char(e->t[i + n])))) continue;
        found = i; break;
    }
    return found;
}

/* ---------- words, sentences, lines ---------- */
/* Right: the start of the next word after pos; left: the start of the word before pos (WB_MOVEWORDRIGHT/LEFT). */
int find_word_start(intptr_t h, int pos, int left, int stop_at_changes)
{
    ed_t *e = get(h); if (!e) return 0;
    if (pos < 0) pos = 0;
    if (pos > e->len) pos = e->len;
    int i = pos;
    if (left) {
        while (i > 0 && !is_word_char(e->t[i - 1])) i--;
        while (i > 0 && is_word_char(e->t[i - 1])) i--;
    } else {
        while (i < e->len && is_word_char(e->t[i])) i++;
        while (i < e->len && !is_word_char(e->t[i])) i++;
    }
    return i;
}

typedef int (*sentence_end_t)(const char *word);
static int ends_sentence(ed_t *e, int a, int b, sentence_end_t cb)
{
    char *s = to_utf8(e->t + a, b - a); int r = cb ? cb(s) : 0; free(s); return r;
}
/* Right: the next sentence start after pos. Left: the start of the sentence holding pos - 1.
 * A sentence ends after a word the callback calls a sentence end, or at a line end. */
int find_sentence_start(intptr_t h, int pos, int left, sentence_end_t cb)
{
    ed_t *e = get(h); if (!e) return 0;
    wch *t = e->t; int len = e->len;
    if (left) {
        int target = pos - 1;
        if (target <= 0) return 0;
        if (target > len) target = len;
        for (int b = target; b > 0; b--) {
            if ((b < len && is_space(t[b])) || !is_space(t[b - 1])) continue;
            int r = b, cr = 0;
            while (r > 0 && is_space(t[r - 1])) { if (t[r - 1] == '\r' || t[r - 1] == 0x0C) cr = 1; r--; }
            if (cr) return b;
            if (r == 0) return 0;
            int ws = r; while (ws > 0 && !is_space(t[ws - 1])) ws--;
            if (ends_sentence(e, ws, r, cb)) return b;
            b = r;
        }
        return 0;
    }
    if (pos < 0) pos = 0;
    if (pos >= len) return len;
    int i = pos;
    while (i > 0 && !is_space(t[i]) && !is_space(t[i - 1])) i--;
    for (;;) {
        int cr = 0;
        while (i < len && is_space(t[i])) { if ((t[i] == '\r' || t[i] == 0x0C) && i >= pos) cr = 1; i++; }
        if (cr && i > pos) return i;
        if (i >= len) return len;
        int ws = i; while (i < len && !is_space(t[i])) i++;
        if (ends_sentence(e, ws, i, cb)) { while (i < len && is_space(t[i])) i++; if (i > pos) return i; }
    }
}

int linefromchar(intptr_t h, int pos)
{
    ed_t *e = get(h); if (!e) return 0;
    if (pos < 0) pos = e->s1;
    if (pos > e->len) pos = e->len;
    int l = 0; for (int i = 0; i < pos; i++) if (e->t[i] == '\r') l++;
    return l;
}
/* -1 is the line of the caret, as EM_LINEINDEX; a line past the end gives -1. */
int firstcharinline(intptr_t h, int line)
{
    ed_t *e = get(h); if (!e) return -1;
    if (line < 0) line = linefromchar(h, e->s1);
    int l = 0;
    for (int i = 0; i <= e->len; i++) { if (l == line) return i; if (i < e->len && e->t[i] == '\r') l++; }
    return -1;
}
int linelength(intptr_t h, int pos)
{
    ed_t *e = get(h); if (!e) return 0;
    if (pos < 0 || pos > e->len) pos = e->len;
    int a = pos, b = pos;
    while (a > 0 && e->t[a - 1] != '\r') a--;
    while (b < e->len && e->t[b] != '\r') b++;
    return b - a;
}

/* ---------- files ---------- */
#define SF_TEXT 1
#define SF_RTF 2
#define SF_UNICODE 16

static void buf_put(char **b, size_t *n, size_t *cap, const char *s)
{
    size_t k = strlen(s);
    if (*n + k + 1 > *cap) { *cap = (*n + k + 1) * 2; *b = realloc(*b, *cap); }
    memcpy(*b + *n, s, k); *n += k; (*b)[*n] = 0;
}

static int write_rtf(FILE *f, const wch *t, int n)
{
    char *b = NULL; size_t bn = 0, cap = 0; char tmp[32];
    buf_put(&b, &bn, &cap, "{\\rtf1\\ansi\\ansicpg1252\\deff0{\\fonttbl{\\f0\\fnil Courier New;}}\r\n\\pard\\f0\\fs24 ");
    for (int i = 0; i < n; i++) {
        wch c = t[i]; int a = to_1252(c);
        if (c == '\r') buf_put(&b, &bn, &cap, "\\par\r\n");
        else if (c == '\t') buf_put(&b, &bn, &cap, "\\tab ");
        else if (c == 0x0C) buf_put(&b, &bn, &cap, "\\page ");
        else if (c == '\\' || c == '{' || c == '}') { tmp[0] = '\\'; tmp[1] = (char)c; tmp[2] = 0; buf_put(&b, &bn, &cap, tmp); }
        else if (c >= 0x20 && c < 0x80) { tmp[0] = (char)c; tmp[1] = 0; buf_put(&b, &bn, &cap, tmp); }
        else if (a >= 0) { snprintf(tmp, sizeof tmp, "\\'%02x", a); buf_put(&b, &bn, &cap, tmp); }
        else { snprintf(tmp, sizeof tmp, "\\u%d?", (int)(int16_t)c); buf_put(&b, &bn, &cap, tmp); }
    }
    buf_put(&b, &bn, &cap, "\r\n}\r\n");
    int ok = fwrite(b, 1, bn, f) == bn;
    free(b);
    return ok;
}

/* The plain text of an RTF document: destinations other than the body are skipped. */
static wch *read_rtf(const char *s, size_t n, int *outlen)
{
    wch *w = malloc((n + 1) * sizeof(wch)); int o = 0;
    int depth = 0, skip_depth = -1, uc = 1, pending_skip = 0;
    int ucstack[256]; ucstack[0] = 1;
    for (size_t i = 0; i < n;) {
        char c = s[i];
        if (c == '{') { depth++; if (depth < 256) ucstack[depth] = uc; i++; continue; }
        if (c == '}') { if (depth == skip_depth) skip_depth = -1; if (depth > 0 && depth < 256) uc = ucstack[depth - 1]; depth--; i++; continue; }
        if (c == '\r' || c == '\n') { i++; continue; }
        int skipping = skip_depth >= 0;
        if (c != '\\') { if (pending_skip > 0) pending_skip--; else if (!skipping) w[o++] = from_1252((unsigned char)c); i++; continue; }
        i++;
        if (i >= n) break;
        c = s[i];
        if (c == '\\' || c == '{' || c == '}') { if (pending_skip > 0) pending_skip--; else if (!skipping) w[o++] = c; i++; continue; }
        if (c == '\'') {
            unsigned v = 0; if (i + 2 < n) sscanf(s + i + 1, "%2x", &v); i += 3;
            if (pending_skip > 0) pending_skip--; else if (!skipping) w[o++] = from_1252((unsigned char)v);
            continue;
        }
        if (c == '*') { if (skip_depth < 0) skip_depth = depth; i++; continue; }
        if (c == '~') { if (!skipping) w[o++] = 0xA0; i++; continue; }
        if (c == '_') { if (!skipping) w[o++] = 0x2011; i++; continue; }
        if (c == '\r' || c == '\n') { if (!skipping) w[o++] = '\r'; i++; continue; }
        if (!((c >= 'a' && c <= 'z') || (c >= 'A' && c <= 'Z'))) { i++; continue; }   /* \- \| \: and the like */
        char word[32]; int k = 0;
        while (i < n && ((s[i] >= 'a' && s[i] <= 'z') || (s[i] >= 'A' && s[i] <= 'Z'))) { if (k < 31) word[k++] = s[i]; i++; }
        word[k] = 0;
        int has = 0, neg = 0; long num = 0;
        if (i < n && s[i] == '-') { neg = 1; i++; }
        while (i < n && s[i] >= '0' && s[i] <= '9') { has = 1; num = num * 10 + (s[i] - '0'); i++; }
        if (neg) num = -num;
        if (i < n && s[i] == ' ') i++;
        static const char *dest[] = { "fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer", "headerl", "headerr",
                                      "footerl", "footerr", "object", "listtable", "listoverridetable", "revtbl", "rsidtbl", "generator", "xmlnstbl", 0 };
        for (int d = 0; dest[d]; d++) if (!strcmp(word, dest[d]) && skip_depth < 0) skip_depth = depth;
        if (skip_depth >= 0) continue;
        wch out = 0;
        if (!strcmp(word, "par") || !strcmp(word, "line") || !strcmp(word, "sect")) out = '\r';
        else if (!strcmp(word, "tab")) out = '\t';
        else if (!strcmp(word, "page")) out = 0x0C;
        else if (!strcmp(word, "emdash")) out = 0x2014;
        else if (!strcmp(word, "endash")) out = 0x2013;
        else if (!strcmp(word, "bullet")) out = 0x2022;
        else if (!strcmp(word, "lquote")) out = 0x2018;
        else if (!strcmp(word, "rquote")) out = 0x2019;
        else if (!strcmp(word, "ldblquote")) out = 0x201C;
        else if (!strcmp(word, "rdblquote")) out = 0x201D;
        else if (!strcmp(word, "uc") && has) { uc = (int)num; continue; }
        else if (!strcmp(word, "u") && has) { out = (wch)(num < 0 ? num + 65536 : num); w[o++] = out; pending_skip = uc; continue; }
        if (out) w[o++] = out;
    }
    w[o] = 0; *outlen = o; return w;
}

static char *slurp(const char *fname, size_t *n)
{
    FILE *f = fopen(fname, "rb"); if (!f) return NULL;
    fseek(f, 0, SEEK_END); long sz = ftell(f); fseek(f, 0, SEEK_SET);
    char *b = malloc(sz + 1); *n = fread(b, 1, sz, f); b[*n] = 0; fclose(f);
    return b;
}

/* 0 on success; 1 when the file can't be opened or written. */
int read_file_ex(intptr_t h, const wch *wname, int flags, int insert)
{
    ed_t *e = get(h); if (!e || !wname) return 1;
    char *fname = wpath(wname);
    size_t n; char *b = slurp(fname, &n); free(fname); if (!b) return 1;
    wch *w; int wl = 0;
    if (flags & SF_RTF) w = read_rtf(b, n, &wl);
    else if (flags & SF_UNICODE) {
        wl = (int)(n / 2); w = malloc((wl + 1) * sizeof(wch));
        for (int i = 0; i < wl; i++) w[i] = (wch)((unsigned char)b[2 * i] | ((unsigned char)b[2 * i + 1] << 8));
    } else if (utf8_valid((unsigned char *)b, n)) w = from_utf8(b, n, &wl);
    else { wl = (int)n; w = malloc((n + 1) * sizeof(wch)); for (size_t i = 0; i < n; i++) w[i] = from_1252((unsigned char)b[i]); }
    free(b);
    if (!insert) { e->len = 0; e->s1 = e->s2 = 0; }
    int at = e->s1;
    replace_sel(e, w, wl);
    if (!insert) e->s1 = e->s2 = 0; else e->s1 = e->s2 = at;
    free(w);
    return 0;
}
int read_file(intptr_t h, const wch *fname, int rtf, int insert) { return read_file_ex(h, fname, rtf ? SF_RTF : SF_TEXT, insert); }

int save_file_ex(intptr_t h, const wch *wname, int flags, int selection)
{
    ed_t *e = get(h); if (!e || !wname) return 1;
    int a = selection ? e->s1 : 0, z = selection ? e->s2 : e->len;
    char *fname = wpath(wname);
    FILE *f = fopen(fname, "wb"); free(fname); if (!f) return 1;
    int ok = 1;
    if (flags & SF_RTF) ok = write_rtf(f, e->t + a, z - a);
    else for (int i = a; i < z && ok; i++) {
        wch c = e->t[i];
        if (flags & SF_UNICODE) {
            if (c == '\r') { unsigned char crlf[4] = { '\r', 0, '\n', 0 }; ok = fwrite(crlf, 1, 4, f) == 4; }
            else { unsigned char p[2] = { c & 0xFF, c >> 8 }; ok = fwrite(p, 1, 2, f) == 2; }
        } else {
            if (c == '\r') ok = fputs("\r\n", f) >= 0;
            else { int x = to_1252(c); ok = fputc(x >= 0 ? x : '?', f) != EOF; }
        }
    }
    if (fclose(f) != 0) ok = 0;
    return ok ? 0 : 1;
}
int save_file(intptr_t h, const wch *fname, int rtf, int selection) { return save_file_ex(h, fname, rtf ? SF_RTF : SF_TEXT, selection); }
