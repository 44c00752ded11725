/* Stand-in for NativeHelpers.dll: the voice licence verifier and the sound recorder helpers.
 * - LHVerifyLicense always refuses (returns 0): no voice licence is ever valid here.
 * - The SR* sound recorder (ProntoLib.SoundRecorder): the internal microphone is there (SRCheckRecord(0)
 *   = 1), no USB microphone (SRCheckRecord(1) = 0). SRRecord writes a real RIFF WAV file of silence, as
 *   long as the recording lasts, at the requested rate, channels (Stereo 0: mono, else 2) and bits, and
 *   posts to the window given at SRInitialize(Ex2): UM_REC_BEGIN at once, UM_REC_MAX_TIME when MaxTime
 *   (ms, 0 = none) has passed (the window then calls SRStop), UM_REC_COMPLETE once the file is closed
 *   after SRStop. Encoding "MP3": the samples go through a pipe to Debian's lame, which writes the file
 *   at the requested bit rate; where no lame is on PATH, SRRecord returns 0 (can't) and records nothing.
 *   Playback goes through ProntoLib's player, not SRPlayback. Messages reach the managed window through
 *   the coredll stand-in's PostMessage (the libcoredll.so loaded in the process).
 * Built by build.sh (every stubs/NAME/native folder) and by ProntoDevice.csproj. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <link.h>
#include <fcntl.h>
#include <signal.h>
#include <pthread.h>
#include <spawn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/time.h>
#include <sys/wait.h>
#include <stdint.h>
#include <strings.h>
#include <time.h>
#include <unistd.h>

int LHVerifyLicense(const char *productID, const char *licFile) { return 0; }

#define UM_REC_BEGIN 0x401
#define UM_REC_MAX_TIME 0x402
#define UM_REC_COMPLETE 0x404

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t stop_cond = PTHREAD_COND_INITIALIZER;
static int hwnd, input_device, gain[3] = { 100, 100, 100 };
static int recording, stop_asked;

/* The coredll stand-in's PostMessage, from the libcoredll.so the program has loaded (the MessageWindow stand-in loads it). */
static int find_coredll(struct dl_phdr_info *info, size_t size, void *path)
{
    const char *n = info->dlpi_name; size_t len = n ? strlen(n) : 0;
    if (len < 14 || strcmp(n + len - 14, "/libcoredll.so") != 0) return 0;
    snprintf(path, 1024, "%s", n);
    return 1;
}

static void post(int msg)
{
    static int (*post_message)(void *, int, int, int);
    if (!post_message) {
        char path[1024]; void *lib;
        if (dl_iterate_phdr(find_coredll, path) && (lib = dlopen(path, RTLD_NOW | RTLD_NOLOAD)))
            post_message = (int (*)(void *, int, int, int))dlsym(lib, "PostMessage");
    }
    if (post_message && hwnd) post_message((void *)(intptr_t)hwnd, msg, 0, 0);
}

int SRGetChannels(int deviceID) { return deviceID == 0 ? 1 : -1; }
int SRAudioSetGain(int gainVal, int divider, int deviceID) { if (deviceID < 0 || deviceID > 2) return 0; gain[deviceID] = gainVal; return 1; }
int SRAudioGetGain(int deviceID) { return deviceID < 0 || deviceID > 2 ? -1 : gain[deviceID]; }
int SRCheckRecord(int device) { return device == 0 ? 1 : 0; }
int SRChangeDevice(int inputDevice, int outputDevice) { input_device = inputDevice; return 1; }
int SRInitialize(int window) { hwnd = window; return 1; }
int SRInitializeEx2(int inputDevice, int outputDevice, int window) { input_device = inputDevice; hwnd = window; return 1; }

typedef struct { char target[1024]; int channels, rate, bits, max_ms, kbps, mp3; } rec_t;

static void put32(unsigned char *p, unsigned v) { p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24; }
static long long now_ms(void) { struct timeval tv; gettimeofday(&tv, NULL); return tv.tv_sec * 1000LL + tv.tv_usec / 1000; }

/* MP3: lame reads the samples from a pipe (raw PCM) and writes the file. */
static FILE *start_lame(rec_t *r, pid_t *pid)
{
    int fd[2];
    if (pipe2(fd, O_CLOEXEC) != 0) return NULL;
    char khz[16], bits[8], kbps[16];
    snprintf(khz, sizeof khz, "%g", r->rate / 1000.0); snprintf(bits, sizeof bits, "%d", r->bits); snprintf(kbps, sizeof kbps, "%d", r->kbps);
    char *argv[] = { "lame", "--quiet", "-r", "-s", khz, "--bitwidth", bits, "-m", r->channels == 1 ? "m" : "j", "-b", kbps, "-", r->target, NULL };
    posix_spawn_file_actions_t fa; posix_spawn_file_actions_init(&fa); posix_spawn_file_actions_adddup2(&fa, fd[0], 0);
    posix_spawn_file_actions_addopen(&fa, 2, "/dev/null", O_WRONLY, 0);   /* its notes on raw input */
    extern char **environ;
    int ok = posix_spawnp(pid, "lame", &fa, NULL, argv, environ) == 0;
    posix_spawn_file_actions_destroy(&fa);
    close(fd[0]);
    if (!ok) { close(fd[1]); return NULL; }
    return fdopen(fd[1], "wb");
}

/* Writes silence as time passes until SRStop (or MaxTime, which asks the window to stop), then the sizes. */
static void *record_thread(void *arg)
{
    rec_t *r = arg;
    sigset_t pipe_signal; sigemptyset(&pipe_signal); sigaddset(&pipe_signal, SIGPIPE);
    pthread_sigmask(SIG_BLOCK, &pipe_signal, NULL);   /* a lame that ends early must not end the program */
    unsigned align = r->channels * r->bits / 8, byterate = r->rate * align;
    unsigned char h[44] = "RIFF\0\0\0\0WAVEfmt \x10\0\0\0\x01\0\0\0\0\0\0\0\0\0\0\0\0\0\0\0data\0\0\0\0";
    h[22] = r->channels; put32(h + 24, r->rate); put32(h + 28, byterate); h[32] = align; h[34] = r->bits;
    pid_t lame = 0;
    FILE *f = r->mp3 ? start_lame(r, &lame) : fopen(r->target, "wb");
    static const unsigned char zeros[65536];
    unsigned long long written = 0;
    long long start = now_ms();
    int max_posted = 0;
    if (f && !r->mp3) fwrite(h, 1, sizeof h, f);
    pthread_mutex_lock(&lock);
    for (;;) {
        long long elapsed = now_ms() - start;
        if (r->max_ms > 0 && elapsed > r->max_ms) elapsed = r->max_ms;
        unsigned long long due = (unsigned long long)elapsed * byterate / 1000 / align * align;
        while (f && written < due) {
            size_t n = due - written > sizeof zeros ? sizeof zeros : (size_t)(due - written);
            fwrite(zeros, 1, n, f); written += n;
        }
        if (stop_asked) break;
        if (r->max_ms > 0 && elapsed >= r->max_ms && !max_posted) { max_posted = 1; post(UM_REC_MAX_TIME); }
        struct timespec ts; clock_gettime(CLOCK_REALTIME, &ts);
        ts.tv_nsec += 100000000; if (ts.tv_nsec >= 1000000000) { ts.tv_sec++; ts.tv_nsec -= 1000000000; }
        pthread_cond_timedwait(&stop_cond, &lock, &ts);
    }
    pthread_mutex_unlock(&lock);
    if (f && !r->mp3) { put32(h + 4, 36 + written); put32(h + 40, written); fseek(f, 0, SEEK_SET); fwrite(h, 1, sizeof h, f); }
    if (f) fclose(f);
    if (lame > 0) { int status; waitpid(lame, &status, 0); }
    pthread_mutex_lock(&lock); recording = 0; pthread_mutex_unlock(&lock);
    free(r);
    post(UM_REC_COMPLETE);
    return NULL;
}

static int on_path(const char *name)
{
    const char *p = getenv("PATH"); char dir[1024];
    for (; p && *p; p += strcspn(p, ":"), p += *p == ':') {
        snprintf(dir, sizeof dir, "%.*s/%s", (int)strcspn(p, ":"), p, name);
        if (access(dir, X_OK) == 0) return 1;
    }
    return 0;
}

int SRRecord(short format, short stereo, short bps, int sampleRate, int bitRate, const char *fileName, int maxTime, const char *encoding)
{
    if (!fileName || sampleRate <= 0) return 0;
    int mp3 = encoding && strcasecmp(encoding, "MP3") == 0;
    if (mp3 && !on_path("lame")) return 0;
    rec_t *r = calloc(1, sizeof *r);
    size_t i;
    for (i = 0; fileName[i] && i < sizeof r->target - 1; i++) r->target[i] = fileName[i] == '\\' ? '/' : fileName[i];
    r->channels = stereo ? 2 : 1; r->rate = sampleRate; r->bits = bps > 0 ? bps : 16;
    r->max_ms = maxTime; r->kbps = bitRate; r->mp3 = mp3;
    pthread_mutex_lock(&lock);
    if (recording) { pthread_mutex_unlock(&lock); free(r); return 0; }
    recording = 1; stop_asked = 0;
    pthread_mutex_unlock(&lock);
    pthread_t t;
    if (pthread_create(&t, NULL, record_thread, r) != 0) { recording = 0; free(r); return 0; }
    pthread_detach(t);
    post(UM_REC_BEGIN);
    return 1;
}

int SRStop(void)
{
    pthread_mutex_lock(&lock);
    int was = recording;
    if (was) { stop_asked = 1; pthread_cond_signal(&stop_cond); }
    pthread_mutex_unlock(&lock);
    return was;
}

int SRTerminate(void) { SRStop(); hwnd = 0; return 1; }
int SRPlayback(const char *fileName) { return 0; }
int SRPausePlayback(void) { return 0; }
int SRResumePlayback(void) { return 0; }
int SRSetPlaybackRate(double *percent) { return 1; }
int SRSetPlaybackVolume(double *percent) { return 1; }
