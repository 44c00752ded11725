/* Stand-in for WlanConfig.dll, the device's WLAN card interface that ProntoLib's WLAN.Card calls
 * (Init, Terminate, GetState, Scan, Connect, Disconnect), and for the card itself. The card is powered
 * through the PTO1: driver's WLAN power line (ProntoDevice's stand-in calls SetPower here); it then
 * reports PoweredOn / PoweredOff. The networks in range are those listed in the stand-in's configuration
 * file (WlanNetworks.txt beside the program, i.e. /Pronto/WlanNetworks.txt, or $PRONTO_WLAN_NETWORKS),
 * one a line, fields separated by '|':
 *     SSID|BSSID (12 hex digits)|authentication|encryption|signal dBm|channel|key
 * authentication: Open Shared Auto WPA WPAPSK WPANone WPA2 WPA2PSK; encryption: WEPEnabled WEPDisabled
 * WEPKeyAbsent WEPNotSupported TKIPEnabled TKIPKeyAbsent AESEnabled AESKeyAbsent (WEPDisabled: no key).
 * Connect reports Connecting, Authenticating, ObtainingIp and Connected through the callback, or
 * Disconnected with BadEncryptionKey for a wrong key, AssociationFailed for a network not in range. */
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

typedef struct { int64_t mac; int32_t ssidLen; uint8_t ssid[32]; } NetworkId;
typedef struct {
    NetworkId id; int32_t pwLen; uint8_t pw[64];
    int32_t infrastructure, authentication, encryption, signal, channel, wepKeyIndex;
} WLC_NETWORK;
typedef void (*StateCallback)(WLC_NETWORK *net, int32_t state, int32_t err);

enum { PoweredOff, PoweredOn, Disconnecting, Disconnected, Connecting, Authenticating, Authenticated, ObtainingIp, Connected };
enum { NoError, InfrastructureModeFailed, AuthModeFailed, EncryptionFailed, BadEncryptionKey, CouldNotSetSSID, AuthenticationFailed, AssociationFailed };

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static StateCallback callback;
static int state = PoweredOff, powered;
static WLC_NETWORK current;  /* the network connected or being connected */
static int generation;       /* a newer request cancels a pending connect */

static const char *auths[] = { "Open", "Shared", "Auto", "WPA", "WPAPSK", "WPANone", "WPA2", "WPA2PSK", 0 };
static const char *encs[] = { "WEPEnabled", "WEPDisabled", "WEPKeyAbsent", "WEPNotSupported", "TKIPEnabled", "TKIPKeyAbsent", "AESEnabled", "AESKeyAbsent", 0 };

static int lookup(const char **names, const char *s)
{
    for (int i = 0; names[i]; i++) if (strcmp(names[i], s) == 0) return i;
    return -1;
}

static const char *config_path(void)
{
    const char *p = getenv("PRONTO_WLAN_NETWORKS");
    return p && *p ? p : "/Pronto/WlanNetworks.txt";
}

/* Reads the networks in range; keys[i] gets each network's key. Returns the count (at most max). */
static int read_networks(WLC_NETWORK *nets, char (*keys)[64], int max)
{
    FILE *f = fopen(config_path(), "r");
    if (!f) return 0;
    char line[512];
    int n = 0;
    while (n < max && fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        if (!line[0] || line[0] == '#') continue;
        char *field[7] = { 0 };
        char *p = line;
        for (int i = 0; i < 7; i++) { field[i] = p; p = strchr(p, '|'); if (!p) { if (i < 6) field[i + 1] = 0; break; } *p++ = 0; }
        if (!field[5]) continue;
        WLC_NETWORK *w = &nets[n];
        memset(w, 0, sizeof *w);
        size_t len = strlen(field[0]); if (len > 32) len = 32;
        memcpy(w->id.ssid, field[0], len); w->id.ssidLen = (int32_t)len;
        w->id.mac = (int64_t)strtoll(field[1], 0, 16);
        w->authentication = lookup(auths, field[2]);
        w->encryption = lookup(encs, field[3]);
        w->signal = atoi(field[4]);
        w->channel = atoi(field[5]);
        w->infrastructure = 1;
        w->wepKeyIndex = 1;
        snprintf(keys[n], 64, "%s", field[6] ? field[6] : "");
        n++;
    }
    fclose(f);
    return n;
}

static void report(WLC_NETWORK *net, int st, int err)
{
    StateCallback cb;
    pthread_mutex_lock(&lock);
    state = st;
    cb = callback;
    pthread_mutex_unlock(&lock);
    WLC_NETWORK copy;
    if (net) copy = *net; else memset(&copy, 0, sizeof copy);
    if (cb) cb(&copy, st, err);
}

static void *power_thread(void *arg)
{
    int on = (int)(intptr_t)arg;
    usleep(300000);
    pthread_mutex_lock(&lock);
    int was_connected = state >= Connecting;
    WLC_NETWORK net = current;
    if (!on) generation++;
    pthread_mutex_unlock(&lock);
    if (!on && was_connected) report(&net, Disconnected, NoError);
    report(0, on ? PoweredOn : PoweredOff, NoError);
    return 0;
}

/* Called by the device stand-in when the WLAN power line changes. */
void SetPower(int on)
{
    pthread_mutex_lock(&lock);
    int changed = powered != (on != 0);
    powered = on != 0;
    pthread_mutex_unlock(&lock);
    if (!changed) return;
    pthread_t t;
    if (pthread_create(&t, 0, power_thread, (void *)(intptr_t)(on != 0)) == 0) pthread_detach(t);
}

void Init(StateCallback cb) { pthread_mutex_lock(&lock); callback = cb; pthread_mutex_unlock(&lock); }
void Terminate(void) { pthread_mutex_lock(&lock); callback = 0; generation++; pthread_mutex_unlock(&lock); }
int32_t GetState(void) { pthread_mutex_lock(&lock); int s = state; pthread_mutex_unlock(&lock); return s; }

/* Fills networks (room for *count) with the networks in range; returns 0 when the card is off. */
int32_t Scan(WLC_NETWORK *networks, int32_t *count)
{
    pthread_mutex_lock(&lock);
    int on = powered && state != PoweredOff;
    pthread_mutex_unlock(&lock);
    if (!on) return 0;
    char (*keys)[64] = calloc(*count > 0 ? *count : 1, 64);
    *count = read_networks(networks, keys, *count);
    free(keys);
    return 1;
}

struct request { WLC_NETWORK net; int gen; };

static int still(int gen) { pthread_mutex_lock(&lock); int ok = gen == generation; pthread_mutex_unlock(&lock); return ok; }

static void *connect_thread(void *arg)
{
    struct request *r = arg;
    WLC_NETWORK want = r->net, nets[32];
    char keys[32][64];
    int gen = r->gen;
    free(r);
    report(&want, Connecting, NoError);
    usleep(200000);
    if (!still(gen)) return 0;
    int n = read_networks(nets, keys, 32), found = -1;
    for (int i = 0; i < n; i++)
        if (nets[i].id.ssidLen == want.id.ssidLen && memcmp(nets[i].id.ssid, want.id.ssid, want.id.ssidLen) == 0 && nets[i].signal > -77
            && (want.id.mac == 0 || want.id.mac == nets[i].id.mac)) found = i;
    if (found < 0) { report(&want, Disconnected, AssociationFailed); return 0; }
    WLC_NETWORK net = nets[found];
    net.pwLen = want.pwLen; memcpy(net.pw, want.pw, sizeof net.pw);
    pthread_mutex_lock(&lock); current = net; pthread_mutex_unlock(&lock);
    report(&net, Authenticating, NoError);
    usleep(200000);
    if (!still(gen)) return 0;
    char given[65] = { 0 };
    int len = want.pwLen < 0 ? 0 : want.pwLen > 64 ? 64 : want.pwLen;
    memcpy(given, want.pw, len);
    if (net.encryption != 1 && strcmp(given, keys[found]) != 0) { report(&net, Disconnected, BadEncryptionKey); return 0; }
    report(&net, ObtainingIp, NoError);
    usleep(300000);
    if (!still(gen)) return 0;
    report(&net, Connected, NoError);
    return 0;
}

void Connect(WLC_NETWORK *network)
{
    struct request *r = malloc(sizeof *r);
    r->net = *network;
    pthread_mutex_lock(&lock);
    r->gen = ++generation;
    int on = powered;
    pthread_mutex_unlock(&lock);
    if (!on) { free(r); return; }
    pthread_t t;
    if (pthread_create(&t, 0, connect_thread, r) == 0) pthread_detach(t); else free(r);
}

void Disconnect(void)
{
    pthread_mutex_lock(&lock);
    int connected = state >= Connecting;
    WLC_NETWORK net = current;
    generation++;
    pthread_mutex_unlock(&lock);
    if (connected) report(&net, Disconnected, NoError);
}
