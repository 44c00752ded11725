/* Stand-in for the Windows CE coredll.dll functions that 014_nsoftware (nsoftware.BribeNex)
 * calls: SetSystemTime (Sys/Internal/Private/CSystemTime.cs) and GetLastError/SetLastError
 * (Sys/Internal/Private/CSystem.cs reads the error the ICMP calls leave). Built as
 * libcoredll.so beside nsoftware.BribeNex.dll; Mono maps DllImport("coredll.dll") to it. */
#define _GNU_SOURCE
#include <stdint.h>
#include <string.h>
#include <sys/time.h>
#include <time.h>

typedef struct {
    uint16_t wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

static __thread uint32_t last_error;

uint32_t GetLastError(void) { return last_error; }
void SetLastError(uint32_t code) { last_error = code; }

/* Sets the clock to the given UTC time; needs the right to change the clock (root). */
int SetSystemTime(const SYSTEMTIME *st) {
    struct tm tm;
    struct timeval tv;
    if (st == NULL) { last_error = 87; return 0; }           /* ERROR_INVALID_PARAMETER */
    memset(&tm, 0, sizeof tm);
    tm.tm_year = st->wYear - 1900;
    tm.tm_mon = st->wMonth - 1;
    tm.tm_mday = st->wDay;
    tm.tm_hour = st->wHour;
    tm.tm_min = st->wMinute;
    tm.tm_sec = st->wSecond;
    tv.tv_sec = timegm(&tm);
    tv.tv_usec = st->wMilliseconds * 1000;
    if (tv.tv_sec == (time_t)-1 || settimeofday(&tv, NULL) != 0) { last_error = 5; return 0; }  /* ERROR_ACCESS_DENIED */
    return 1;
}
