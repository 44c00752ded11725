/* Stand-in for Windows CE's toolhelp.dll, the process snapshot (CreateToolhelp32Snapshot with
 * TH32CS_SNAPPROCESS, Process32First/Next, CloseToolhelp32Snapshot), over this machine's /proc.
 * The device's processes are those that see the caller's file system (same mount namespace) and run a
 * program (kernel threads have no command line), in the order of their ids. The device has 32 process
 * slots of 32 MB (slot 2 on, th32MemoryBase = slot * 32 MB): with more processes the oldest are left
 * out, never the caller. Each snapshot tells the coredll stand-in beside this library which process
 * sits in which slot, so its VirtualQuery describes that slot.
 * A Mono program is named by its .exe (e.g. "Notetaker.exe"), any other by its program file.
 * PROCESSENTRY32 as the program declares it: nine DWORDs, szExeFile[260] (one byte a character as Mono
 * marshals CharSet.Auto here, two where dwSize says so), th32MemoryBase, th32AccessKey.
 * Built by build.sh: gcc -shared -fPIC -o libToolhelp.so Toolhelp.c */
#define _GNU_SOURCE
#include <ctype.h>
#include <dirent.h>
#include <dlfcn.h>
#include <limits.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define TH32CS_SNAPPROCESS 2
#define SLOTS 32
#define SLOT_SIZE 0x02000000u
#define FIRST_SLOT 2

typedef struct { int pid, ppid, threads; char name[260]; } proc_t;
typedef struct { int count, next; proc_t p[SLOTS]; } snapshot_t;

static char *read_file(const char *path, size_t *len)
{
    FILE *f = fopen(path, "rb");
    if (!f) return NULL;
    size_t cap = 4096, n = 0;
    char *b = malloc(cap + 1);
    size_t r;
    while (b && (r = fread(b + n, 1, cap - n, f)) > 0) {
        n += r;
        if (n == cap) { char *nb = realloc(b, cap * 2 + 1); if (!nb) { free(b); b = NULL; break; } b = nb; cap *= 2; }
    }
    fclose(f);
    if (b) b[n] = 0;
    if (len) *len = n;
    return b;
}

static const char *base_name(const char *path) { const char *s = strrchr(path, '/'); return s ? s + 1 : path; }

static int ends_exe(const char *s) { size_t n = strlen(s); return n > 4 && strcasecmp(s + n - 4, ".exe") == 0; }

/* Fills p from /proc/<pid>; 0 for a kernel thread or a process that is gone. */
static int read_proc(int pid, proc_t *p)
{
    char path[64];
    size_t len;
    snprintf(path, sizeof path, "/proc/%d/cmdline", pid);
    char *cmd = read_file(path, &len);
    if (!cmd || len == 0) { free(cmd); return 0; }
    const char *name = base_name(cmd);
    if (strncmp(name, "mono", 4) == 0)
        for (size_t i = strlen(cmd) + 1; i < len; i += strlen(cmd + i) + 1)
            if (cmd[i] != '-' && ends_exe(cmd + i)) { name = base_name(cmd + i); break; }
    memset(p, 0, sizeof *p);
    p->pid = pid;
    snprintf(p->name, sizeof p->name, "%s", name);
    free(cmd);
    snprintf(path, sizeof path, "/proc/%d/stat", pid);
    char *stat = read_file(path, NULL);
    char *end = stat ? strrchr(stat, ')') : NULL;   /* after "pid (comm)": state ppid ... field 20 = threads */
    if (end) {
        char state; int ppid; long threads = 0;
        if (sscanf(end + 1, " %c %d %*d %*d %*d %*d %*u %*u %*u %*u %*u %*u %*u %*d %*d %*d %*d %ld", &state, &ppid, &threads) >= 2) {
            p->ppid = ppid; p->threads = (int)threads;
        }
    }
    free(stat);
    return 1;
}

static int same_mount_ns(int pid, const char *mine)
{
    char path[64], ns[PATH_MAX];
    snprintf(path, sizeof path, "/proc/%d/ns/mnt", pid);
    ssize_t n = readlink(path, ns, sizeof ns - 1);
    if (n < 0) return 0;
    ns[n] = 0;
    return strcmp(ns, mine) == 0;
}

static int cmp_int(const void *a, const void *b) { return *(const int *)a - *(const int *)b; }

/* Tells the coredll stand-in beside this library the process of each slot. */
static void hand_slots_to_coredll(const snapshot_t *s)
{
    Dl_info info;
    char path[PATH_MAX];
    if (!dladdr((void *)hand_slots_to_coredll, &info) || !info.dli_fname) return;
    snprintf(path, sizeof path, "%s", info.dli_fname);
    char *slash = strrchr(path, '/');
    snprintf(slash ? slash + 1 : path, sizeof path - (slash ? (size_t)(slash + 1 - path) : 0), "libcoredll.so");
    void *lib = dlopen(path, RTLD_LAZY);
    void (*set)(const int *, int, unsigned, unsigned) = lib ? (void (*)(const int *, int, unsigned, unsigned))dlsym(lib, "coredll_set_process_slots") : NULL;
    int pids[SLOTS];
    for (int i = 0; i < s->count; i++) pids[i] = s->p[i].pid;
    if (set) set(pids, s->count, FIRST_SLOT, SLOT_SIZE);
    if (lib) dlclose(lib);
}

void *CreateToolhelp32Snapshot(unsigned flags, unsigned pid)
{
    snapshot_t *s = calloc(1, sizeof *s);
    if (!s) return (void *)(intptr_t)-1;
    if (!(flags & TH32CS_SNAPPROCESS)) return s;
    char mine[PATH_MAX];
    ssize_t n = readlink("/proc/self/ns/mnt", mine, sizeof mine - 1);
    mine[n < 0 ? 0 : n] = 0;
    int self = getpid();
    int cap = 256, count = 0, *pids = malloc(cap * sizeof *pids);
    DIR *d = opendir("/proc");
    struct dirent *e;
    while (pids && d && (e = readdir(d))) {
        if (!isdigit((unsigned char)e->d_name[0])) continue;
        int id = atoi(e->d_name);
        if (id != self && !same_mount_ns(id, mine)) continue;
        if (count == cap) { int *np = realloc(pids, (cap *= 2) * sizeof *pids); if (!np) break; pids = np; }
        pids[count++] = id;
    }
    if (d) closedir(d);
    if (pids) qsort(pids, count, sizeof *pids, cmp_int);
    /* The newest processes first, the caller always, until the slots are full; then back in id order. */
    proc_t kept[SLOTS];
    int k = 0, have_self = 0;
    for (int i = count - 1; i >= 0 && k < SLOTS; i--) {
        if (k == SLOTS - 1 && !have_self && pids[i] != self) { if (read_proc(self, &kept[k])) k++; have_self = 1; break; }
        if (read_proc(pids[i], &kept[k])) { if (pids[i] == self) have_self = 1; k++; }
    }
    free(pids);
    for (int i = 0; i < k; i++) s->p[i] = kept[k - 1 - i];
    qsort(s->p, k, sizeof s->p[0], cmp_int);   /* pid is the first member */
    s->count = k;
    hand_slots_to_coredll(s);
    return s;
}

static int fill(snapshot_t *s, unsigned char *pe)
{
    if (!s || s == (void *)(intptr_t)-1 || !pe || s->next >= s->count) return 0;
    unsigned size;
    memcpy(&size, pe, 4);
    int wide = size >= 9 * 4 + 260 * 2 + 2 * 4;
    proc_t *p = &s->p[s->next];
    unsigned dw[9] = { size, 1, (unsigned)p->pid, 0, 0, (unsigned)p->threads, (unsigned)p->ppid, 8, 0 };
    memcpy(pe, dw, sizeof dw);
    unsigned char *name = pe + sizeof dw;
    memset(name, 0, wide ? 520 : 260);
    for (int i = 0; p->name[i] && i < 259; i++) {
        if (wide) { name[2 * i] = (unsigned char)p->name[i]; name[2 * i + 1] = 0; }
        else name[i] = (unsigned char)p->name[i];
    }
    unsigned tail[2] = { (FIRST_SLOT + (unsigned)s->next) * SLOT_SIZE, 0 };
    memcpy(name + (wide ? 520 : 260), tail, sizeof tail);
    s->next++;
    return 1;
}

int Process32First(snapshot_t *s, unsigned char *pe) { if (!s || s == (void *)(intptr_t)-1) return 0; s->next = 0; return fill(s, pe); }
int Process32Next(snapshot_t *s, unsigned char *pe) { return fill(s, pe); }
int CloseToolhelp32Snapshot(snapshot_t *s) { if (s && s != (void *)(intptr_t)-1) free(s); return 1; }
