/* Stand-in for BluetoothHelper.dll, the RFCOMM socket helper of the braille monitor (018): a socket to
 * a remote Bluetooth address is a TCP connection to the simulated device of that address on 127.0.0.1.
 * The port comes from the Bluetooth stand-in's configuration file (BtDevices.txt, i.e.
 * /Pronto/BtDevices.txt, or $PRONTO_BT_DEVICES): the line of the address ends in "port=<N>".
 * The simulated braille device (braille_device.py beside this folder) sends the device's protocol. */
#include <arpa/inet.h>
#include <netinet/in.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <unistd.h>

typedef struct { int fd; } BTSocket;

static int port_of(uint64_t address)
{
    const char *path = getenv("PRONTO_BT_DEVICES");
    FILE *f = fopen(path && *path ? path : "/Pronto/BtDevices.txt", "r");
    if (!f) return 0;
    char line[512];
    int port = 0;
    while (!port && fgets(line, sizeof line, f)) {
        unsigned long long a;
        if (line[0] == '#' || sscanf(line, "%llx", &a) != 1 || a != address) continue;
        char *p = strstr(line, "port=");
        if (p) port = atoi(p + 5);
    }
    fclose(f);
    return port;
}

void *CreateBTSocket(void)
{
    BTSocket *s = calloc(1, sizeof *s);
    s->fd = -1;
    return s;
}

int BTConnect(void *sock, uint64_t address)
{
    BTSocket *s = sock;
    int port = port_of(address);
    if (!s || port <= 0) return 0;
    int fd = socket(AF_INET, SOCK_STREAM, 0);
    if (fd < 0) return 0;
    struct sockaddr_in sa;
    memset(&sa, 0, sizeof sa);
    sa.sin_family = AF_INET;
    sa.sin_port = htons((uint16_t)port);
    sa.sin_addr.s_addr = htonl(INADDR_LOOPBACK);
    if (connect(fd, (struct sockaddr *)&sa, sizeof sa) != 0) { close(fd); return 0; }
    s->fd = fd;
    return 1;
}

/* Blocks until data arrives; returns the count (0 when the device closed the link, -1 on error). */
int BTReceive(void *sock, unsigned char *data, int *count)
{
    BTSocket *s = sock;
    if (!s || s->fd < 0) return -1;
    ssize_t n = recv(s->fd, data, *count > 0 ? (size_t)*count : 0, 0);
    *count = n > 0 ? (int)n : 0;
    return (int)n;
}

void BTClose(void *sock)
{
    BTSocket *s = sock;
    if (!s || s->fd < 0) return;
    shutdown(s->fd, SHUT_RDWR);
    close(s->fd);
    s->fd = -1;
}
