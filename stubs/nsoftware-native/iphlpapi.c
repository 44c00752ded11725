/* Stand-in for the iphlpapi.dll ICMP echo functions that 014_nsoftware calls
 * (Sys/Internal/Private/CICMPDLL.cs, used by the ICMP port engine core/ipw61e0.cs):
 * IcmpCreateFile, IcmpCloseHandle, IcmpSendEcho, over a Linux ICMP socket (an unprivileged
 * "ping" socket, or a raw socket when that is refused). Errors are left for GetLastError
 * in libcoredll.so. Built as libiphlpapi.so beside nsoftware.BribeNex.dll. */
#define _GNU_SOURCE
#include <arpa/inet.h>
#include <errno.h>
#include <netinet/in.h>
#include <netinet/ip.h>
#include <netinet/ip_icmp.h>
#include <poll.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <sys/time.h>
#include <unistd.h>

extern void SetLastError(uint32_t code);

#define IP_SUCCESS 0
#define IP_REQ_TIMED_OUT 11010
#define IP_DEST_HOST_UNREACHABLE 11003
#define IP_TTL_EXPIRED_TRANSIT 11013
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_INVALID_HANDLE 6

typedef struct {
    uint8_t Ttl, Tos, Flags, OptionsSize;
    void *OptionsData;
} IP_OPTION_INFORMATION;

typedef struct {
    uint32_t Address, Status, RoundTripTime;
    uint16_t DataSize, Reserved;
    void *Data;
    IP_OPTION_INFORMATION Options;
} ICMP_ECHO_REPLY;

typedef struct { int fd; int raw; uint16_t seq; } handle_t;

static uint16_t checksum(const uint8_t *p, size_t n) {
    uint32_t sum = 0;
    for (; n > 1; p += 2, n -= 2) sum += (uint32_t)(p[0] << 8 | p[1]);
    if (n) sum += (uint32_t)(p[0] << 8);
    while (sum >> 16) sum = (sum & 0xFFFF) + (sum >> 16);
    return (uint16_t)~sum;
}

void *IcmpCreateFile(void) {
    handle_t *h = calloc(1, sizeof *h);
    if (h == NULL) return (void *)-1;
    h->fd = socket(AF_INET, SOCK_DGRAM, IPPROTO_ICMP);
    if (h->fd < 0) { h->fd = socket(AF_INET, SOCK_RAW, IPPROTO_ICMP); h->raw = 1; }
    if (h->fd < 0) { SetLastError(5); free(h); return (void *)-1; }
    return h;
}

int IcmpCloseHandle(void *handle) {
    handle_t *h = handle;
    if (h == NULL || h == (void *)-1) return 0;
    close(h->fd);
    free(h);
    return 1;
}

/* Sends one echo request to destAddress (network byte order, as IPAddress.Address gives it)
 * and waits up to timeout ms for its reply; returns the number of replies (0 or 1). */
int IcmpSendEcho(void *handle, uint32_t destAddress, const uint8_t *data, int16_t size,
                 IP_OPTION_INFORMATION *options, void *replyBuffer, int replySize, int timeout) {
    handle_t *h = handle;
    if (h == NULL || h == (void *)-1) { SetLastError(ERROR_INVALID_HANDLE); return 0; }
    if (size < 0) size = 0;
    if ((size_t)replySize < sizeof(ICMP_ECHO_REPLY) + (size_t)size + 8) { SetLastError(ERROR_INSUFFICIENT_BUFFER); return 0; }
    uint8_t packet[8 + 65535];
    struct icmphdr *icmp = (struct icmphdr *)packet;
    memset(icmp, 0, sizeof *icmp);
    icmp->type = ICMP_ECHO;
    icmp->un.echo.id = htons((uint16_t)getpid());
    icmp->un.echo.sequence = htons(++h->seq);
    if (size > 0) memcpy(packet + 8, data, (size_t)size);
    icmp->checksum = htons(checksum(packet, 8 + (size_t)size));
    if (options != NULL && options->Ttl) { int ttl = options->Ttl; setsockopt(h->fd, IPPROTO_IP, IP_TTL, &ttl, sizeof ttl); }
    struct sockaddr_in to;
    memset(&to, 0, sizeof to);
    to.sin_family = AF_INET;
    to.sin_addr.s_addr = destAddress;
    struct timeval start, now;
    gettimeofday(&start, NULL);
    if (sendto(h->fd, packet, 8 + (size_t)size, 0, (struct sockaddr *)&to, sizeof to) < 0) {
        SetLastError(IP_DEST_HOST_UNREACHABLE);
        return 0;
    }
    for (;;) {
        gettimeofday(&now, NULL);
        long elapsed = (now.tv_sec - start.tv_sec) * 1000 + (now.tv_usec - start.tv_usec) / 1000;
        if (elapsed >= timeout) break;
        struct pollfd pfd = { h->fd, POLLIN, 0 };
        if (poll(&pfd, 1, (int)(timeout - elapsed)) <= 0) break;
        uint8_t in[65535 + 60];
        struct sockaddr_in from;
        socklen_t fromlen = sizeof from;
        ssize_t n = recvfrom(h->fd, in, sizeof in, 0, (struct sockaddr *)&from, &fromlen);
        if (n < 0) break;
        uint8_t *msg = in;
        uint8_t ttl = 0;
        if (h->raw) {                       /* a raw socket delivers the IP header too */
            size_t ihl = (size_t)(in[0] & 0x0F) * 4;
            if ((size_t)n < ihl + 8) continue;
            ttl = in[8];
            msg = in + ihl;
            n -= (ssize_t)ihl;
        }
        struct icmphdr *r = (struct icmphdr *)msg;
        uint32_t status;
        if (r->type == ICMP_ECHOREPLY) {
            if (h->raw && (r->un.echo.id != icmp->un.echo.id || r->un.echo.sequence != icmp->un.echo.sequence)) continue;
            status = IP_SUCCESS;
        } else if (r->type == ICMP_TIME_EXCEEDED) status = IP_TTL_EXPIRED_TRANSIT;
        else if (r->type == ICMP_DEST_UNREACH) status = IP_DEST_HOST_UNREACHABLE;
        else continue;
        ICMP_ECHO_REPLY *reply = replyBuffer;
        uint8_t *payload = (uint8_t *)replyBuffer + sizeof *reply;
        size_t len = n > 8 ? (size_t)n - 8 : 0;
        if (len > (size_t)replySize - sizeof *reply) len = (size_t)replySize - sizeof *reply;
        memcpy(payload, msg + 8, len);
        gettimeofday(&now, NULL);
        memset(reply, 0, sizeof *reply);
        reply->Address = from.sin_addr.s_addr;
        reply->Status = status;
        reply->RoundTripTime = (uint32_t)((now.tv_sec - start.tv_sec) * 1000 + (now.tv_usec - start.tv_usec) / 1000);
        reply->DataSize = (uint16_t)len;
        reply->Data = payload;
        reply->Options.Ttl = ttl;
        return 1;
    }
    SetLastError(IP_REQ_TIMED_OUT);
    return 0;
}
