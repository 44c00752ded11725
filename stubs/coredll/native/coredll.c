/* Stand-in for Windows CE's coredll.dll: the calls the program declares itself with Lib "coredll"
 * (named events, windows and window messages, CreateProcess, the time zone).
 * - Events are kept here (named ones are shared by name).
 * - Windows: this library's own windows (the speech server below); messages for any other window
 *   handle go to the managed window table of the Microsoft.WindowsCE.Forms stand-in (MessageWindow),
 *   which registers itself with coredll_set_bridge.
 * - CreateProcess of a "...\TTSServer.exe" starts the speech server stand-in in this process: it
 *   speaks the client protocol of ProntoLib.Speaker (window caption = its command line, start-up
 *   result in the event named after the client window, WM_SETTEXT = text to speak, UM_CLIENT_COMMAND
 *   = parameters) and writes what it would say to the device log ($PRONTO_DEVICE_LOG, default
 *   /Temp/device.log) as "SPEECH <text>". Other programs are not started (CreateProcess fails).
 * - The audio player server xasrv.exe (ProntoLib.Mp3PlayerEx): the player starts it with Process.Start
 *   and then looks for its window, FindWindow("Dialog", "<client window> <technology>"). Here that
 *   window is opened in this process when it is first looked for: WM_SETTEXT plays a file (logged as
 *   "SOUND <file>"; nothing is heard, it lasts as long as the file: WAV from its header,
 *   MP3 from its frame header, other files at 128 kbit/s), pause/resume/stop/seek/volume/balance as the player sends them, state changes,
 *   time code and file information go back to the player window.
 *   An http:// URL is a stream: the server connects to it and asks for it (GET); a 200 answer gives
 *   "playing" (time code each second, no length) until Stop or the end of the stream, no answer the player error.
 * Built by build.sh (every stubs/NAME/native folder) and by ProntoDevice.csproj: gcc -shared -fPIC -o libcoredll.so coredll.c */
#include <errno.h>
#include <signal.h>
#include <fcntl.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/time.h>
#include <time.h>
#include <sys/mman.h>
#include <netdb.h>
#include <poll.h>
#include <sys/socket.h>
#include <unistd.h>

#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 258
#define WAIT_FAILED 0xFFFFFFFFu
#define EVENT_PULSE 1
#define EVENT_RESET 2
#define EVENT_SET 3

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t changed = PTHREAD_COND_INITIALIZER;

/* ---------- device log ---------- */
static void log_line(const char *kind, const char *text)
{
    const char *path = getenv("PRONTO_DEVICE_LOG");
    if (!path || !*path) path = "/Temp/device.log";
    struct timeval tv; gettimeofday(&tv, NULL);
    struct tm tm; localtime_r(&tv.tv_sec, &tm);
    size_t n = strlen(text) + strlen(kind) + 32;
    char *line = malloc(n);
    if (!line) return;
    int len = snprintf(line, n, "%02d:%02d:%02d.%03d %s %s\n", tm.tm_hour, tm.tm_min, tm.tm_sec, (int)(tv.tv_usec / 1000), kind, text);
    for (int i = 0; i < len - 1; i++) if (line[i] == '\n' || line[i] == '\r') line[i] = ' ';
    int fd = open(path, O_WRONLY | O_APPEND | O_CREAT, 0644);
    if (fd >= 0) { if (write(fd, line, len) < 0) { } close(fd); }
    free(line);
}

/* ---------- events ---------- */
int CloseHandle(void *h);
typedef struct event { char *name; int manual, state, data, refs; int mutex, count; pthread_t owner; } event_t;
typedef struct ehandle { intptr_t h; event_t *ev; struct ehandle *next; } ehandle_t;
static ehandle_t *ehandles;
static intptr_t next_handle = 0x60000000;

static event_t *find_named(const char *name)
{
    for (ehandle_t *e = ehandles; e; e = e->next)
        if (e->ev->name && name && strcmp(e->ev->name, name) == 0) return e->ev;
    return NULL;
}

static void *add_handle(event_t *ev)
{
    ehandle_t *e = calloc(1, sizeof *e);
    e->h = ++next_handle; e->ev = ev; e->next = ehandles; ehandles = e;
    ev->refs++;
    return (void *)e->h;
}

static event_t *get_event(void *h)
{
    for (ehandle_t *e = ehandles; e; e = e->next) if (e->h == (intptr_t)h) return e->ev;
    return NULL;
}

void *CreateEventA(void *attr, int manual, int initial, const char *name)
{
    pthread_mutex_lock(&lock);
    event_t *ev = (name && *name) ? find_named(name) : NULL;
    if (!ev) {
        ev = calloc(1, sizeof *ev);
        ev->manual = manual; ev->state = initial; ev->name = (name && *name) ? strdup(name) : NULL;
    }
    void *h = add_handle(ev);
    pthread_mutex_unlock(&lock);
    return h;
}
void *CreateEvent(void *attr, int manual, int initial, const char *name) { return CreateEventA(attr, manual, initial, name); }

void *OpenEventA(unsigned access, int inherit, const char *name)
{
    pthread_mutex_lock(&lock);
    event_t *ev = name ? find_named(name) : NULL;
    void *h = ev ? add_handle(ev) : NULL;
    pthread_mutex_unlock(&lock);
    return h;
}
void *OpenEvent(unsigned access, int inherit, const char *name) { return OpenEventA(access, inherit, name); }

int EventModify(void *h, int func)
{
    pthread_mutex_lock(&lock);
    event_t *ev = get_event(h);
    if (ev) {
        if (func == EVENT_RESET) ev->state = 0;
        else { ev->state = 1; pthread_cond_broadcast(&changed); } /* a pulse wakes a waiter like a set */
    }
    pthread_mutex_unlock(&lock);
    return ev != NULL;
}
int SetEvent(void *h) { return EventModify(h, EVENT_SET); }
int ResetEvent(void *h) { return EventModify(h, EVENT_RESET); }

int SetEventData(void *h, int data)
{
    pthread_mutex_lock(&lock);
    event_t *ev = get_event(h);
    if (ev) ev->data = data;
    pthread_mutex_unlock(&lock);
    return ev != NULL;
}

int GetEventData(void *h)
{
    pthread_mutex_lock(&lock);
    event_t *ev = get_event(h);
    int d = ev ? ev->data : 0;
    pthread_mutex_unlock(&lock);
    return d;
}

unsigned WaitForSingleObject(void *h, int ms)
{
    struct timespec until;
    clock_gettime(CLOCK_REALTIME, &until);
    if (ms >= 0) {
        until.tv_sec += ms / 1000; until.tv_nsec += (long)(ms % 1000) * 1000000L;
        if (until.tv_nsec >= 1000000000L) { until.tv_sec++; until.tv_nsec -= 1000000000L; }
    }
    pthread_mutex_lock(&lock);
    event_t *ev = get_event(h);
    unsigned r = WAIT_FAILED;
    while (ev) {
        if (ev->mutex) {
            if (ev->count == 0 || pthread_equal(ev->owner, pthread_self())) { ev->owner = pthread_self(); ev->count++; r = WAIT_OBJECT_0; break; }
        } else if (ev->state) { if (!ev->manual) ev->state = 0; r = WAIT_OBJECT_0; break; }
        if (ms < 0) pthread_cond_wait(&changed, &lock);
        else if (pthread_cond_timedwait(&changed, &lock, &until) == ETIMEDOUT) { r = WAIT_TIMEOUT; break; }
        ev = get_event(h);
    }
    pthread_mutex_unlock(&lock);
    return r;
}

/* Mutexes are waited for with WaitForSingleObject like events; the owning thread may take one again. */
void *CreateMutexW(void *attr, int initialOwner, const char *name)
{
    pthread_mutex_lock(&lock);
    event_t *ev = (name && *name) ? find_named(name) : NULL;
    if (!ev) {
        ev = calloc(1, sizeof *ev);
        ev->mutex = 1; ev->name = (name && *name) ? strdup(name) : NULL;
        if (initialOwner) { ev->owner = pthread_self(); ev->count = 1; }
    }
    void *h = add_handle(ev);
    pthread_mutex_unlock(&lock);
    return h;
}
void *CreateMutex(void *attr, int initialOwner, const char *name) { return CreateMutexW(attr, initialOwner, name); }

int ReleaseMutex(void *h)
{
    pthread_mutex_lock(&lock);
    event_t *ev = get_event(h);
    int ok = ev && ev->mutex && ev->count > 0 && pthread_equal(ev->owner, pthread_self());
    if (ok && --ev->count == 0) pthread_cond_broadcast(&changed);
    pthread_mutex_unlock(&lock);
    return ok;
}

/* ---------- debug output, local memory, memory status ---------- */
void NKDbgPrintfW(const char *text) { if (text) { fputs(text, stderr); fflush(stderr); } }

/* Local memory comes from the low 2 GB of the address space, as handles did on Windows CE: the
 * program keeps some of them in 32-bit integers (e.g. SetClipboardData(format, hMem As Integer)). */
/* A process's memory ends with its 32 MB slot on the device: LocalAlloc fails once the blocks it holds
 * would pass that (the program measures free RAM by allocating 100 KB blocks until one fails). */
typedef struct { size_t size, mapped; } lhdr_t;
#define PROCESS_SLOT_BYTES 0x02000000u
static size_t local_bytes;
void *LocalAlloc(int flags, int bytes)
{
    size_t n = sizeof(lhdr_t) + (bytes > 0 ? (size_t)bytes : 0);
    if (__atomic_add_fetch(&local_bytes, n, __ATOMIC_SEQ_CST) > PROCESS_SLOT_BYTES) { __atomic_sub_fetch(&local_bytes, n, __ATOMIC_SEQ_CST); return NULL; }
    void *m = mmap(NULL, n, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS | MAP_32BIT, -1, 0);
    if (m == MAP_FAILED) { __atomic_sub_fetch(&local_bytes, n, __ATOMIC_SEQ_CST); return NULL; }   /* mmap memory is zeroed: LMEM_ZEROINIT holds */
    lhdr_t *p = m;
    p->size = bytes > 0 ? (size_t)bytes : 0; p->mapped = n;
    return p + 1;
}
void *LocalFree(void *mem) { if (mem) { lhdr_t *p = (lhdr_t *)mem - 1; __atomic_sub_fetch(&local_bytes, p->mapped, __ATOMIC_SEQ_CST); munmap(p, p->mapped); } return NULL; }
int LocalSize(void *mem) { return mem ? (int)((lhdr_t *)mem - 1)->size : 0; }

typedef struct { unsigned length, load, totalPhys, availPhys, totalPage, availPage, totalVirtual, availVirtual; } memstat_t;
void GlobalMemoryStatus(memstat_t *m)
{
    long pages = sysconf(_SC_PHYS_PAGES), avail = sysconf(_SC_AVPHYS_PAGES), page = sysconf(_SC_PAGESIZE);
    unsigned long long total = (unsigned long long)pages * page, free_ = (unsigned long long)avail * page;
    if (total > 0xFFFFFFFFull) { free_ = (unsigned long long)((double)free_ * 0xFFFFFFFFull / total); total = 0xFFFFFFFFull; }
    m->length = sizeof *m;
    m->totalPhys = (unsigned)total; m->availPhys = (unsigned)free_;
    m->load = total ? (unsigned)(100 - free_ * 100 / total) : 0;
    m->totalPage = m->availPage = 0;
    m->totalVirtual = 0x7FFFFFFF; m->availVirtual = 0x7FFFFFFF;
}

/* The object store (the device's RAM file system): this machine's root file system; above 4 GB scaled
 * down to 4 GB as GlobalMemoryStatus does. */
#include <sys/statvfs.h>
typedef struct { unsigned storeSize, freeSize; } store_info_t;
int GetStoreInformation(store_info_t *s)
{
    struct statvfs v;
    if (!s || statvfs("/", &v) != 0) return 0;
    unsigned long long total = (unsigned long long)v.f_blocks * v.f_frsize, free_ = (unsigned long long)v.f_bavail * v.f_frsize;
    if (total > 0xFFFFFFFFull) { free_ = (unsigned long long)((double)free_ * 0xFFFFFFFFull / total); total = 0xFFFFFFFFull; }
    s->storeSize = (unsigned)total; s->freeSize = (unsigned)free_;
    return 1;
}

/* VirtualQuery over the device's process slots. The Toolhelp stand-in's snapshot hands over which
 * process sits in which slot (coredll_set_process_slots). A slot is described from that process's
 * resident memory (/proc/<pid>/status): its first 64 KB unused, then the image pages (RssFile: program
 * and DLLs), the private memory (RssAnon: heap and stacks), the rest free; a process bigger than its
 * slot fills it, both parts scaled down alike. */
#define MAX_SLOTS 32
static int slot_pid[MAX_SLOTS], slot_count;
static unsigned first_slot, slot_size;
void coredll_set_process_slots(const int *pids, int n, unsigned first, unsigned size)
{
    pthread_mutex_lock(&lock);
    slot_count = n < 0 ? 0 : n > MAX_SLOTS ? MAX_SLOTS : n;
    memcpy(slot_pid, pids, slot_count * sizeof *pids);
    first_slot = first; slot_size = size;
    pthread_mutex_unlock(&lock);
}
static unsigned long long status_bytes(int pid, const char *key)
{
    char path[64], line[256];
    unsigned long long kb = 0;
    snprintf(path, sizeof path, "/proc/%d/status", pid);
    FILE *f = fopen(path, "r");
    if (!f) return 0;
    while (fgets(line, sizeof line, f))
        if (strncmp(line, key, strlen(key)) == 0 && line[strlen(key)] == ':') { sscanf(line + strlen(key) + 1, "%llu", &kb); break; }
    fclose(f);
    return kb * 1024;
}
typedef struct { unsigned base, allocBase, allocProtect, size, state, protect, type; } mbi_t;
int VirtualQuery(unsigned addr, mbi_t *m, unsigned size)
{
    pthread_mutex_lock(&lock);
    unsigned slot_bytes = slot_size, slot = slot_bytes ? addr / slot_bytes : 0;
    int pid = slot_bytes && slot >= first_slot && slot - first_slot < (unsigned)slot_count ? slot_pid[slot - first_slot] : 0;
    pthread_mutex_unlock(&lock);
    if (!pid || !m || size < sizeof *m) return 0;
    unsigned long long room = slot_bytes - 0x10000u;
    unsigned long long image = (status_bytes(pid, "RssFile") + 0xFFF) & ~0xFFFull, heap = (status_bytes(pid, "RssAnon") + 0xFFF) & ~0xFFFull;
    if (image + heap > room) { image = (room * image / (image + heap)) & ~0xFFFull; heap = room - image; }
    unsigned end[4] = { 0x10000u, 0x10000u + (unsigned)image, 0x10000u + (unsigned)(image + heap), slot_bytes };
    static const unsigned state[4] = { 0x10000, 0x1000, 0x1000, 0x10000 };   /* MEM_FREE, MEM_COMMIT */
    static const unsigned protect[4] = { 1, 0x20, 4, 1 };                     /* PAGE_NOACCESS, PAGE_EXECUTE_READ, PAGE_READWRITE */
    static const unsigned type[4] = { 0, 0x1000000, 0x20000, 0 };             /* MEM_IMAGE, MEM_PRIVATE */
    unsigned page = (addr - slot * slot_bytes) & ~0xFFFu;
    int r = 0;
    while (r < 3 && page >= end[r]) r++;
    m->base = slot * slot_bytes + page;
    m->allocBase = slot * slot_bytes + (r ? end[r - 1] : 0);
    m->allocProtect = protect[r];
    m->size = end[r] - page;
    m->state = state[r]; m->protect = protect[r]; m->type = type[r];
    return sizeof *m;
}

/* The device follows the time zone rule itself; nothing to switch here. */
void SetDaylightTime(int dst) { }

/* ---------- windows ---------- */
struct window;
typedef intptr_t (*wndproc_t)(struct window *, int, intptr_t, intptr_t);
typedef struct window { intptr_t hwnd; char *cls, *caption; wndproc_t proc; intptr_t client; int params[8]; struct window *next;
                         int state, position, duration, generation; } window_t;
static window_t *windows;
static intptr_t next_hwnd = 0x7D000000;

typedef intptr_t (*find_cb_t)(const char *caption);
typedef int (*iswindow_cb_t)(intptr_t hwnd);
typedef intptr_t (*deliver_cb_t)(intptr_t hwnd, int msg, intptr_t w, intptr_t l, int post);
typedef intptr_t (*foreground_cb_t)(void);
typedef int (*text_cb_t)(intptr_t hwnd, char *buf, int len);
static foreground_cb_t bridge_foreground;
static text_cb_t bridge_text;
static find_cb_t bridge_find;
static iswindow_cb_t bridge_iswindow;
static deliver_cb_t bridge_deliver;

/* Called by the managed MessageWindow stand-in so messages reach its windows. */
void coredll_set_bridge(find_cb_t find, iswindow_cb_t iswindow, deliver_cb_t deliver)
{
    bridge_find = find; bridge_iswindow = iswindow; bridge_deliver = deliver;
}

/* Called by the managed stand-in too: the focused window and a window's text. */
void coredll_set_bridge2(foreground_cb_t foreground, text_cb_t text) { bridge_foreground = foreground; bridge_text = text; }

static window_t *get_window(intptr_t h)
{
    for (window_t *w = windows; w; w = w->next) if (w->hwnd == h) return w;
    return NULL;
}

static intptr_t xasrv_open(const char *caption);

/* Windows of other processes (the viewers' helper services) publish themselves as a file named after
 * their caption ('/' as '_') in $CORE_WINDOWS_DIR (default /tmp/coredll-windows), holding "<pid> <hwnd>". */
static intptr_t find_published(const char *caption)
{
    const char *dir = getenv("CORE_WINDOWS_DIR"); if (!dir || !*dir) dir = "/tmp/coredll-windows";
    char path[1024]; int n = snprintf(path, sizeof path, "%s/", dir);
    for (const char *c = caption; *c && n < (int)sizeof path - 1; c++) path[n++] = *c == '/' ? '_' : *c;
    path[n] = 0;
    FILE *f = fopen(path, "r"); if (!f) return 0;
    long pid = 0; long long h = 0; int ok = fscanf(f, "%ld %lld", &pid, &h) == 2; fclose(f);
    if (ok && pid > 0 && (kill((pid_t)pid, 0) == 0 || errno == EPERM)) return (intptr_t)h;
    unlink(path); return 0;
}

void *FindWindow(const char *cls, const char *caption)
{
    pthread_mutex_lock(&lock);
    intptr_t found = 0;
    for (window_t *w = windows; w && !found; w = w->next)
        if ((!cls || !*cls || strcmp(cls, w->cls) == 0) && caption && strcmp(caption, w->caption) == 0) found = w->hwnd;
    pthread_mutex_unlock(&lock);
    if (!found && cls && strcmp(cls, "Dialog") == 0) found = xasrv_open(caption);
    if (!found && caption && *caption) found = find_published(caption);
    if (!found && bridge_find && caption) found = bridge_find(caption);
    return (void *)found;
}
void *FindWindowA(const char *cls, const char *caption) { return FindWindow(cls, caption); }

/* A message window of another process: the managed MessageWindow stand-in claims each handle as the file
 * $TMPDIR/pronto-hwnd/<handle> holding "<pid> <port>"; it is a window while that process runs. */
static int claimed_window(intptr_t h)
{
    const char *t = getenv("TMPDIR"); if (!t || !*t) t = "/tmp";
    char path[1024]; snprintf(path, sizeof path, "%s/pronto-hwnd/%lld", t, (long long)h);
    FILE *f = fopen(path, "r"); if (!f) return 0;
    long pid = 0; int ok = fscanf(f, "%ld", &pid) == 1; fclose(f);
    return ok && pid > 0 && (kill((pid_t)pid, 0) == 0 || errno == EPERM);
}

int IsWindow(void *h)
{
    pthread_mutex_lock(&lock);
    int yes = get_window((intptr_t)h) != NULL;
    pthread_mutex_unlock(&lock);
    if (!yes && bridge_iswindow) yes = bridge_iswindow((intptr_t)h);
    if (!yes) yes = claimed_window((intptr_t)h);
    return yes;
}

/* Delivers a message: to a window of this library, else through the bridge. handled != NULL marks a
 * call from the managed side, which is told whether a window here took it and is not called back. */
intptr_t coredll_deliver(intptr_t h, int msg, intptr_t w, intptr_t l, int post, int *handled)
{
    pthread_mutex_lock(&lock);
    window_t *win = get_window(h);
    pthread_mutex_unlock(&lock);
    if (handled) *handled = win != NULL;
    if (win) return win->proc(win, msg, w, l);
    deliver_cb_t d = bridge_deliver;
    if (d && !handled) return d(h, msg, w, l, post);
    return 0;
}

int PostMessage(void *h, int msg, int w, int l) { coredll_deliver((intptr_t)h, msg, w, l, 1, NULL); return 1; }
int PostMessageA(void *h, int msg, int w, int l) { return PostMessage(h, msg, w, l); }
intptr_t SendMessage(void *h, int msg, int w, intptr_t l) { return coredll_deliver((intptr_t)h, msg, w, l, 0, NULL); }
intptr_t SendMessageA(void *h, int msg, int w, intptr_t l) { return SendMessage(h, msg, w, l); }
int SendMessageTimeout(void *h, int msg, int w, intptr_t l, int flags, int timeout, int *result)
{
    intptr_t r = coredll_deliver((intptr_t)h, msg, w, l, 0, NULL);
    if (result) *result = (int)r;
    return 1;
}

void *GetForegroundWindow(void) { return bridge_foreground ? (void *)bridge_foreground() : NULL; }
/* The window holding the mouse capture (the managed stand-in knows which control took it). */
typedef intptr_t (*capture_cb_t)(void);
static capture_cb_t bridge_capture;
void coredll_set_bridge3(capture_cb_t capture) { bridge_capture = capture; }
void *GetCapture(void) { return bridge_capture ? (void *)bridge_capture() : NULL; }

int GetWindowText(void *h, char *buf, int len)
{
    if (!buf || len <= 0) return 0;
    buf[0] = 0;
    pthread_mutex_lock(&lock);
    window_t *w = get_window((intptr_t)h);
    if (w) { strncpy(buf, w->caption, len - 1); buf[len - 1] = 0; }
    pthread_mutex_unlock(&lock);
    if (!w && bridge_text) bridge_text((intptr_t)h, buf, len);
    return (int)strlen(buf);
}

int GetWindowTextLength(void *h)
{
    char buf[1024];
    return GetWindowText(h, buf, sizeof buf);
}

/* Only this library's windows (the speech server) are enumerated. */
typedef int (*enumwnd_t)(intptr_t hwnd, int lparam);
int EnumWindows(enumwnd_t fn, int lparam)
{
    intptr_t list[64]; int n = 0;
    pthread_mutex_lock(&lock);
    for (window_t *w = windows; w && n < 64; w = w->next) list[n++] = w->hwnd;
    pthread_mutex_unlock(&lock);
    for (int i = 0; i < n; i++) if (!fn(list[i], lparam)) break;
    return 1;
}

/* Registered messages: one number from 0xC000 up per name. */
#include <sys/file.h>
#include <sys/stat.h>
/* Registered window messages are machine-wide on Windows: the same name gives the same number in
   every process. The names live in one shared file, one per line; the number is 0xC000 + the line. */
int RegisterWindowMessage(const char *name)
{
    if (!name || !*name) return 0;
    const char *dir = getenv("TMPDIR");
    char path[512];
    snprintf(path, sizeof path, "%s/pronto-wm", dir && *dir ? dir : "/tmp");
    mkdir(path, 0777);
    strncat(path, "/names", sizeof path - strlen(path) - 1);
    int fd = open(path, O_RDWR | O_CREAT | O_APPEND, 0666);
    if (fd < 0) return 0;
    flock(fd, LOCK_EX);
    FILE *f = fdopen(dup(fd), "r");
    char line[512];
    int i = 0, found = -1;
    while (f && fgets(line, sizeof line, f)) {
        line[strcspn(line, "\n")] = 0;
        if (strcmp(line, name) == 0) { found = i; break; }
        i++;
    }
    if (f) fclose(f);
    if (found < 0 && i < 0x3FFF) {
        dprintf(fd, "%s\n", name);
        found = i;
    }
    flock(fd, LOCK_UN);
    close(fd);
    return found < 0 ? 0 : 0xC000 + found;
}
int RegisterWindowMessageW(const char *name) { return RegisterWindowMessage(name); }

/* ---------- clipboard (this process's; formats share the registered-name numbers, as on Windows) ---------- */
#define CLIP_MAX 32
static struct { int format; void *mem; } clip[CLIP_MAX];
static int clip_count, clip_owner;

int RegisterClipboardFormat(const char *name) { return RegisterWindowMessage(name); }
int RegisterClipboardFormatW(const char *name) { return RegisterWindowMessage(name); }
int OpenClipboard(void *hwnd) { pthread_mutex_lock(&lock); clip_owner = (int)(intptr_t)hwnd; pthread_mutex_unlock(&lock); return 1; }
int CloseClipboard(void) { return 1; }
int GetClipboardOwner(void) { return clip_owner; }

int EmptyClipboard(void)
{
    pthread_mutex_lock(&lock);
    for (int i = 0; i < clip_count; i++) LocalFree(clip[i].mem);
    clip_count = 0;
    pthread_mutex_unlock(&lock);
    return 1;
}

static int clip_find(int format) { for (int i = 0; i < clip_count; i++) if (clip[i].format == format) return i; return -1; }

/* The clipboard takes over the LocalAlloc block; a block for a format already there replaces it. */
void *SetClipboardData(int format, intptr_t mem)
{
    void *m = (void *)(uintptr_t)(uint32_t)mem;
    pthread_mutex_lock(&lock);
    int i = clip_find(format);
    if (i < 0 && clip_count < CLIP_MAX) { i = clip_count++; clip[i].mem = NULL; }
    if (i >= 0) {
        if (clip[i].mem && clip[i].mem != m) LocalFree(clip[i].mem);
        clip[i].format = format; clip[i].mem = m;
    }
    pthread_mutex_unlock(&lock);
    return i >= 0 ? m : NULL;
}

void *GetClipboardData(int format)
{
    pthread_mutex_lock(&lock);
    int i = clip_find(format);
    void *m = i >= 0 ? clip[i].mem : NULL;
    pthread_mutex_unlock(&lock);
    return m;
}

/* A copy the caller frees with LocalFree. */
int GetClipboardDataAlloc(int format)
{
    pthread_mutex_lock(&lock);
    int i = clip_find(format);
    void *copy = NULL;
    if (i >= 0) { int n = LocalSize(clip[i].mem); copy = LocalAlloc(0, n); if (copy) memcpy(copy, clip[i].mem, n); }
    pthread_mutex_unlock(&lock);
    return (int)(intptr_t)copy;
}

int IsClipboardFormatAvailable(int format)
{
    pthread_mutex_lock(&lock);
    int r = clip_find(format) >= 0;
    pthread_mutex_unlock(&lock);
    return r;
}

int CountClipboardFormats(void) { return clip_count; }

/* 0 gives the first format, a format the one after it, the last one 0. */
int EnumClipboardFormats(int format)
{
    pthread_mutex_lock(&lock);
    int next = 0;
    if (format == 0) next = clip_count ? clip[0].format : 0;
    else { int i = clip_find(format); if (i >= 0 && i + 1 < clip_count) next = clip[i + 1].format; }
    pthread_mutex_unlock(&lock);
    return next;
}

/* ---------- audio player server stand-in (xasrv.exe) ---------- */
#define WM_SETTEXT 0x0C
#define WM_CLOSE 0x10
#define XA_TIMECODE 0x8015
#define XA_STATE 0x8016
#define XA_VOLUME 0x8018
#define XA_BALANCE 0x8019
#define WM_COPYDATA 0x4A
#define WM_QUIT 0x12
#define UM_PAUSE 0x8001
#define UM_RESUME 0x8002
#define UM_STOP 0x8003
#define UM_SEEK 0x8004
#define UM_SET_VOL 0x8005
#define UM_GET_VOL 0x8006
#define UM_SET_BAL 0x8007
#define UM_GET_BAL 0x8008
enum { PLAYING = 0, PAUSED = 1, STOPPED = 2 };

static void xa_post(window_t *w, int msg, intptr_t wp, intptr_t lp) { deliver_cb_t d = bridge_deliver; if (d) d(w->client, msg, wp, lp, 1); }

/* MPEG audio (MP3) from its first frame header, after an ID3v2 tag: bitrate, channels, frequency;
 * the duration from the Xing/Info frame count where there is one, else from the size at that bitrate. */
static int mp3_info(FILE *f, long size, int *bitrate, int *channels, int *frequency)
{
    static const int br[2][16] = { { 0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 0 },
                                   { 0, 8, 16, 24, 32, 40, 48, 56, 64, 80, 96, 112, 128, 144, 160, 0 } };
    static const int sr[3] = { 44100, 48000, 32000 };
    unsigned char b[4096]; long start = 0; size_t n, i;
    fseek(f, 0, SEEK_SET);
    if (fread(b, 1, 10, f) == 10 && memcmp(b, "ID3", 3) == 0)
        start = 10 + ((b[6] & 0x7f) << 21 | (b[7] & 0x7f) << 14 | (b[8] & 0x7f) << 7 | (b[9] & 0x7f));
    fseek(f, start, SEEK_SET);
    n = fread(b, 1, sizeof b, f);
    for (i = 0; i + 4 <= n; i++) {
        if (b[i] != 0xff || (b[i + 1] & 0xe6) != 0xe2) continue;          /* sync, layer III */
        int ver = (b[i + 1] >> 3) & 3, bi = b[i + 2] >> 4, si = (b[i + 2] >> 2) & 3;
        if (ver == 1 || bi == 0 || bi == 15 || si == 3) continue;
        int lsf = ver != 3, kbps = br[lsf][bi], freq = sr[si] >> (ver == 3 ? 0 : ver == 2 ? 1 : 2);
        int mono = (b[i + 3] >> 6) == 3, side = lsf ? (mono ? 9 : 17) : (mono ? 17 : 32);
        *bitrate = kbps * 1000; *frequency = freq; *channels = mono ? 1 : 2;
        size_t x = i + 4 + side;
        if (x + 12 <= n && (memcmp(b + x, "Xing", 4) == 0 || memcmp(b + x, "Info", 4) == 0) && (b[x + 7] & 1)) {
            long frames = (long)b[x + 8] << 24 | b[x + 9] << 16 | b[x + 10] << 8 | b[x + 11];
            return (int)(frames * (lsf ? 576 : 1152) / freq);
        }
        return (int)((size - start - (long)i) * 8 / *bitrate);
    }
    return -2;
}

/* Duration in seconds and the stream's format: WAV and MP3 from their headers, anything else at 128 kbit/s. */
static int media_info(const char *file, int *bitrate, int *channels, int *frequency)
{
    char path[1024]; size_t i;
    for (i = 0; file[i] && i < sizeof path - 1; i++) path[i] = file[i] == '\\' ? '/' : file[i];
    path[i] = 0;
    *bitrate = 128000; *channels = 2; *frequency = 44100;
    FILE *f = fopen(path, "rb");
    if (!f) return -1;
    fseek(f, 0, SEEK_END); long size = ftell(f); fseek(f, 0, SEEK_SET);
    unsigned char h[44]; int secs = (int)(size * 8 / 128000);
    if (fread(h, 1, 44, f) == 44 && memcmp(h, "RIFF", 4) == 0 && memcmp(h + 8, "WAVE", 4) == 0) {
        int rate = h[24] | h[25] << 8 | h[26] << 16 | h[27] << 24, byterate = h[28] | h[29] << 8 | h[30] << 16 | h[31] << 24;
        *channels = h[22] | h[23] << 8; *frequency = rate; *bitrate = byterate * 8;
        secs = byterate > 0 ? (int)((size - 44) / byterate) : 0;
    } else {
        int mp3 = mp3_info(f, size, bitrate, channels, frequency);
        if (mp3 >= 0) secs = mp3;
    }
    fclose(f);
    return secs;
}

typedef struct { window_t *w; int generation; } playback_t;

/* Plays in real time: a time code (position, length in seconds) each second, "stopped" at the end. */
static void *xa_play(void *arg)
{
    playback_t *pb = arg; window_t *w = pb->w;
    for (;;) {
        usleep(100000);
        pthread_mutex_lock(&lock);
        if (w->generation != pb->generation || w->state == STOPPED) { pthread_mutex_unlock(&lock); break; }
        int tick = 0, end = 0;
        if (w->state == PLAYING) {
            w->params[7] += 100;
            if (w->params[7] >= 1000) { w->params[7] -= 1000; w->position++; tick = 1; }
            if (w->position >= w->duration) { w->state = STOPPED; end = 1; }
        }
        int pos = w->position, total = w->duration;
        pthread_mutex_unlock(&lock);
        if (tick) xa_post(w, XA_TIMECODE, pos, total);
        if (end) { xa_post(w, XA_STATE, STOPPED, 0); break; }
    }
    free(pb);
    return NULL;
}

static void xa_set_state(window_t *w, int state)
{
    pthread_mutex_lock(&lock);
    int changed = w->state != state;
    w->state = state;
    pthread_mutex_unlock(&lock);
    if (changed) xa_post(w, XA_STATE, state, 0);
}

typedef struct { window_t *w; int generation; char *url; } stream_t;

/* An http:// stream: connect (5 s at most), GET, a 200 status gives "playing"; the data is read and
 * dropped, a time code goes back each second while playing; Stop, a new file or the stream's end ends it. */
static void *xa_stream(void *arg)
{
    stream_t *st = arg; window_t *w = st->w;
    char host[256] = "", port[16] = "80", buf[4096]; const char *path = "/";
    const char *h = st->url + 7, *e = h + strcspn(h, ":/");
    snprintf(host, sizeof host, "%.*s", (int)(e - h), h);
    if (*e == ':') { snprintf(port, sizeof port, "%.*s", (int)strcspn(e + 1, "/"), e + 1); e += 1 + strcspn(e + 1, "/"); }
    if (*e == '/') path = e;
    int fd = -1, ok = 0;
    struct addrinfo hints = { 0 }, *ai = NULL;
    hints.ai_socktype = SOCK_STREAM;
    if (getaddrinfo(host, port, &hints, &ai) == 0 && (fd = socket(ai->ai_family, SOCK_STREAM, 0)) >= 0) {
        fcntl(fd, F_SETFL, O_NONBLOCK);
        struct pollfd pf = { fd, POLLOUT, 0 }; int err = 0; socklen_t len = sizeof err;
        if (connect(fd, ai->ai_addr, ai->ai_addrlen) == 0 ||
            (errno == EINPROGRESS && poll(&pf, 1, 5000) == 1 && getsockopt(fd, SOL_SOCKET, SO_ERROR, &err, &len) == 0 && err == 0)) {
            fcntl(fd, F_SETFL, 0);
            struct timeval tv = { 5, 0 }; setsockopt(fd, SOL_SOCKET, SO_RCVTIMEO, &tv, sizeof tv);
            int n = snprintf(buf, sizeof buf, "GET %s HTTP/1.0\r\nHost: %s\r\n\r\n", path, host);
            ssize_t got = send(fd, buf, n, MSG_NOSIGNAL) == n ? recv(fd, buf, sizeof buf - 1, 0) : -1;
            if (got > 0) { buf[got] = 0; const char *sp = strchr(buf, ' '); ok = sp && strncmp(sp + 1, "200", 3) == 0; }
        }
    }
    if (ai) freeaddrinfo(ai);
    pthread_mutex_lock(&lock);
    int current = w->generation == st->generation;
    pthread_mutex_unlock(&lock);
    if (current && !ok) xa_post(w, 0x801A, 0 /* CannotStartPlayback */, 0);
    if (current && ok) {
        xa_set_state(w, PLAYING);
        xa_post(w, XA_TIMECODE, 0, 0);
        struct timeval tv = { 0, 100000 }; setsockopt(fd, SOL_SOCKET, SO_RCVTIMEO, &tv, sizeof tv);
        for (;;) {
            ssize_t got = recv(fd, buf, sizeof buf, 0);
            int end = got == 0 || (got < 0 && errno != EAGAIN && errno != EWOULDBLOCK), tick = 0;
            struct timeval now; gettimeofday(&now, NULL);
            pthread_mutex_lock(&lock);
            if (w->generation != st->generation || w->state == STOPPED) { pthread_mutex_unlock(&lock); break; }
            if (w->state == PLAYING && now.tv_sec != w->params[6]) { w->params[6] = (int)now.tv_sec; w->position++; tick = 1; }
            int pos = w->position;
            pthread_mutex_unlock(&lock);
            if (end) { xa_set_state(w, STOPPED); break; }
            if (tick) xa_post(w, XA_TIMECODE, pos, 0);
        }
    }
    if (fd >= 0) close(fd);
    free(st->url); free(st);
    return NULL;
}

static intptr_t xasrv_proc(window_t *w, int msg, intptr_t wp, intptr_t lp)
{
    switch (msg) {
    case WM_SETTEXT: {
        const char *file = lp ? (const char *)lp : "";
        if (strncasecmp(file, "http://", 7) == 0) {
            log_line("SOUND", file);
            stream_t *st = malloc(sizeof *st); st->w = w; st->url = strdup(file);
            pthread_mutex_lock(&lock);
            st->generation = ++w->generation; w->position = 0; w->duration = 0; w->state = STOPPED;
            struct timeval now; gettimeofday(&now, NULL); w->params[6] = (int)now.tv_sec;
            pthread_mutex_unlock(&lock);
            pthread_t t; pthread_create(&t, NULL, xa_stream, st); pthread_detach(t);
            return 1;
        }
        int bitrate, channels, frequency, secs = media_info(file, &bitrate, &channels, &frequency);
        log_line("SOUND", file);
        if (secs < 0) { xa_post(w, 0x801A, 0 /* CannotStartPlayback */, 0); return 0; }
        pthread_mutex_lock(&lock);
        w->generation++; w->position = 0; w->params[7] = 0; w->duration = secs; w->state = STOPPED;
        playback_t *pb = malloc(sizeof *pb); pb->w = w; pb->generation = w->generation;
        pthread_mutex_unlock(&lock);
        int info[4] = { secs, bitrate, channels, frequency };
        struct { int dwData, cbData; void *lpData; } cds = { 0, (int)sizeof info, info };
        deliver_cb_t d = bridge_deliver;
        if (d) d(w->client, WM_COPYDATA, (intptr_t)w->hwnd, (intptr_t)&cds, 0);
        xa_set_state(w, PLAYING);
        xa_post(w, XA_TIMECODE, 0, secs);
        pthread_t t; pthread_create(&t, NULL, xa_play, pb); pthread_detach(t);
        return 1;
    }
    case UM_PAUSE: if (w->state == PLAYING) xa_set_state(w, PAUSED); return 0;
    case UM_RESUME: if (w->state == PAUSED) xa_set_state(w, PLAYING); return 0;
    case UM_STOP: /* a new generation also ends a stream still connecting */
        pthread_mutex_lock(&lock); w->generation++; pthread_mutex_unlock(&lock);
        xa_set_state(w, STOPPED); return 0;
    case UM_SEEK:
        pthread_mutex_lock(&lock);
        w->position = wp < 0 ? 0 : wp > w->duration ? w->duration : (int)wp;
        pthread_mutex_unlock(&lock);
        return 0;
    case UM_SET_VOL: w->params[0] = (int)wp; xa_post(w, XA_VOLUME, wp, 0); return 0;
    case UM_GET_VOL: return w->params[0];
    case UM_SET_BAL: w->params[1] = (int)wp; xa_post(w, XA_BALANCE, wp, 0); return 0;
    case UM_GET_BAL: return w->params[1];
    case WM_QUIT:
    case WM_CLOSE:
        pthread_mutex_lock(&lock);
        w->generation++; w->state = STOPPED;
        for (window_t **p = &windows; *p; p = &(*p)->next)
            if (*p == w) { *p = w->next; break; }
        pthread_mutex_unlock(&lock);
        /* the window's memory is kept: a playback thread may still look at it */
        return 0;
    }
    return 0; /* equalizer and rate settings: nothing to hear */
}

/* The caption the player looks for is "<client window> <technology 0|1>". */
static intptr_t xasrv_open(const char *caption)
{
    char *end;
    if (!caption) return 0;
    long long client = strtoll(caption, &end, 10);
    if (end == caption || (strcmp(end, " 0") != 0 && strcmp(end, " 1") != 0)) return 0;
    if (!bridge_iswindow || !bridge_iswindow((intptr_t)client)) return 0;
    window_t *w = calloc(1, sizeof *w);
    w->cls = strdup("Dialog");
    w->caption = strdup(caption);
    w->proc = xasrv_proc;
    w->client = (intptr_t)client;
    w->state = STOPPED; w->params[0] = 100; w->params[1] = 50;
    pthread_mutex_lock(&lock);
    w->hwnd = ++next_hwnd;
    w->next = windows; windows = w;
    pthread_mutex_unlock(&lock);
    return w->hwnd;
}

/* ---------- speech server stand-in (TTSServer.exe) ---------- */
#define UM_CLIENT_COMMAND 0x8001
#define UM_SPEECH_START 0x401
#define UM_SPEECH_END 0x403
#define SSC_SHUT_UP 10
#define SSC_FIRST 101

static void to_client(window_t *w, int msg)
{
    deliver_cb_t d = bridge_deliver;
    if (d) d(w->client, msg, 0, 0, 1);
}

static intptr_t tts_proc(window_t *w, int msg, intptr_t wp, intptr_t lp)
{
    switch (msg) {
    case WM_SETTEXT:
        log_line("SPEECH", lp ? (const char *)lp : "");
        to_client(w, UM_SPEECH_START);
        to_client(w, UM_SPEECH_END);
        return 1;
    case UM_CLIENT_COMMAND:
        if (wp >= SSC_FIRST && wp < SSC_FIRST + 14) {           /* GET / SET pairs: volume .. roughness */
            int i = (int)(wp - SSC_FIRST) / 2;
            if ((wp - SSC_FIRST) % 2) {                         /* a changed value is logged, as a listener hears it */
                static const char *names[] = { "volume", "rate", "pitch", "intonation", "breathiness", "head size", "roughness" };
                if (w->params[i] != (int)lp) { char t[48]; snprintf(t, sizeof t, "speech %s %d", names[i], (int)lp); log_line("INFO", t); }
                w->params[i] = (int)lp; return 0;
            }
            return w->params[i];
        }
        if (wp >= SSC_FIRST + 14 && wp <= SSC_FIRST + 20)       /* HAS: volume, rate and pitch */
            return wp <= SSC_FIRST + 16;
        return 0;                                               /* SHUT_UP: speech has already ended */
    case WM_CLOSE:
        pthread_mutex_lock(&lock);
        for (window_t **p = &windows; *p; p = &(*p)->next)
            if (*p == w) { *p = w->next; break; }
        pthread_mutex_unlock(&lock);
        free(w->cls); free(w->caption); free(w);
        return 0;
    }
    return 0;
}

typedef struct { void *process, *thread; int pid, tid; } process_information_t;

int CreateProcess(const char *image, const char *cmdline, int psa, int tsa, int inherit, int flags, int env, int dir, int *startinfo, process_information_t *pi)
{
    const char *base = image ? image : "";
    for (const char *p = base; *p; p++) if (*p == '\\' || *p == '/') base = p + 1;
    if (strcasecmp(base, "TTSServer.exe") != 0 || !cmdline || cmdline[0] != '"') return 0;

    window_t *w = calloc(1, sizeof *w);
    w->cls = strdup("Dialog");
    w->caption = strdup(cmdline);
    w->proc = tts_proc;
    w->client = strtoll(cmdline + 1, NULL, 10);
    w->params[0] = 100; w->params[1] = 50; w->params[2] = 50;
    pthread_mutex_lock(&lock);
    w->hwnd = ++next_hwnd;
    w->next = windows; windows = w;
    pthread_mutex_unlock(&lock);

    char name[32];
    snprintf(name, sizeof name, "%lld", (long long)w->client);
    void *ev = OpenEventA(0, 0, name);
    if (ev) { SetEventData(ev, 1 /* TTSError.NoError */); SetEvent(ev); CloseHandle(ev); }
    log_line("INFO", "speech server started");
    if (pi) { pi->process = (void *)(intptr_t)0x61000001; pi->thread = (void *)(intptr_t)0x61000002; pi->pid = getpid(); pi->tid = 0; }
    return 1;
}

int CloseHandle(void *h)
{
    pthread_mutex_lock(&lock);
    int ok = 0;
    for (ehandle_t **p = &ehandles; *p; p = &(*p)->next)
        if ((*p)->h == (intptr_t)h) {
            ehandle_t *e = *p; *p = e->next;
            if (--e->ev->refs == 0) { free(e->ev->name); free(e->ev); }
            free(e); ok = 1; break;
        }
    pthread_mutex_unlock(&lock);
    return ok || ((intptr_t)h & ~0xF) == 0x61000000;
}

/* ---------- time zone ---------- */
static unsigned char tzi[172];
static int tzi_set;

int SetTimeZoneInformation(const unsigned char *info)
{
    if (!info) return 0;
    pthread_mutex_lock(&lock); memcpy(tzi, info, sizeof tzi); tzi_set = 1; pthread_mutex_unlock(&lock);
    return 1;
}

/* Not a coredll call: lets the managed stand-in read the zone the program set. */
int GetStoredTimeZoneInformation(unsigned char *info)
{
    pthread_mutex_lock(&lock);
    int r = tzi_set;
    if (r && info) memcpy(info, tzi, sizeof tzi);
    pthread_mutex_unlock(&lock);
    return r;
}

/* The thread's last error (GetLastError/SetLastError), as 014_nsoftware's CSystem and the ICMP stand-in use it. */
static __thread uint32_t last_error;
uint32_t GetLastError(void) { return last_error; }
void SetLastError(uint32_t code) { last_error = code; }

/* Windows CE point-to-point message queues for the code that declares them from coredll (Pronto's OSUI.CEMsgQueue
 * answers the system's certificate and network-login prompts through them): a queue is found by its name, so a
 * reader and a writer that open the same name share it; messages are read in order. */
typedef struct msgq { struct msgq *next; char name[128]; int refs; int maxmsg; int count, head;
                      char *data[64]; int len[64]; } msgq_t;
typedef struct { int dwSize, dwFlags, dwMaxMessages, cbMaxMessage, bReadAccess; } msgqopts_t;
static msgq_t *queues;
static pthread_mutex_t qlock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t qcond = PTHREAD_COND_INITIALIZER;

void *CreateMsgQueue(const char *name, msgqopts_t *opts)
{
    pthread_mutex_lock(&qlock);
    msgq_t *q = NULL;
    if (name && *name) for (q = queues; q && strcmp(q->name, name) != 0; q = q->next) ;
    if (!q) {
        q = calloc(1, sizeof *q);
        if (name) strncpy(q->name, name, sizeof q->name - 1);
        q->maxmsg = opts && opts->cbMaxMessage > 0 ? opts->cbMaxMessage : 4096;
        q->next = queues; queues = q;
    }
    q->refs++;
    pthread_mutex_unlock(&qlock);
    return q;
}

int WriteMsgQueue(void *h, const void *buf, int size, int timeout, int flags)
{
    msgq_t *q = h; int ok = 0;
    pthread_mutex_lock(&qlock);
    if (q && size >= 0 && size <= q->maxmsg && q->count < 64) {
        int i = (q->head + q->count) % 64;
        q->data[i] = malloc(size > 0 ? size : 1); memcpy(q->data[i], buf, size); q->len[i] = size;
        q->count++; ok = 1;
        pthread_cond_broadcast(&qcond);
    }
    pthread_mutex_unlock(&qlock);
    return ok;
}

int ReadMsgQueue(void *h, void *buf, int size, int *read, int timeout, int *flags)
{
    msgq_t *q = h; int ok = 0;
    struct timespec until; clock_gettime(CLOCK_REALTIME, &until);
    if (timeout > 0) { until.tv_sec += timeout / 1000; until.tv_nsec += (long)(timeout % 1000) * 1000000; if (until.tv_nsec >= 1000000000) { until.tv_sec++; until.tv_nsec -= 1000000000; } }
    pthread_mutex_lock(&qlock);
    while (q && q->count == 0 && timeout != 0)
        if (timeout < 0) pthread_cond_wait(&qcond, &qlock);
        else if (pthread_cond_timedwait(&qcond, &qlock, &until) != 0) break;
    if (q && q->count > 0) {
        int n = q->len[q->head] < size ? q->len[q->head] : size;
        memcpy(buf, q->data[q->head], n); free(q->data[q->head]);
        q->head = (q->head + 1) % 64; q->count--;
        if (read) *read = n;
        if (flags) *flags = 0;
        ok = 1;
    }
    pthread_mutex_unlock(&qlock);
    return ok;
}

int CloseMsgQueue(void *h)
{
    msgq_t *q = h;
    pthread_mutex_lock(&qlock);
    if (q) q->refs--;
    pthread_mutex_unlock(&qlock);
    return q != NULL;
}

/* Z-order and placement of a window: this stand-in has no screen of its own; it reports success. */
int SetWindowPos(intptr_t hwnd, int after, int x, int y, int cx, int cy, int flags) { return 1; }
