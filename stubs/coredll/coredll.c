/* Stands in for coredll.dll, the Windows CE system library: the system time, PlaySound and the
 * hot-key calls that CTR-Rcvr declares with Lib "coredll.dll". Built as libcoredll.so and put
 * beside the exe, where Mono finds it for that name:
 *     gcc -shared -fPIC -o libcoredll.so coredll.c
 */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdint.h>
#include <string.h>
#include <stdlib.h>
#include <time.h>
#include <stdarg.h>
#include <sys/stat.h>

/* Prints a line to stdout and, when the environment variable COREDLL_LOG names a file, appends
 * it there too (so a test can read back what was played, set and registered). */
static void report(const char *fmt, ...)
{
    va_list ap;
    const char *log = getenv("COREDLL_LOG");
    FILE *f;
    va_start(ap, fmt);
    vprintf(fmt, ap);
    va_end(ap);
    fflush(stdout);
    if (log != NULL && *log != '\0' && (f = fopen(log, "a")) != NULL) {
        va_start(ap, fmt);
        vfprintf(f, fmt, ap);
        va_end(ap);
        fclose(f);
    }
}

/* Windows SYSTEMTIME: eight 16-bit fields, always UTC here. */
typedef struct {
    uint16_t wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

/* A set time is kept as this offset (ms) to the machine's UTC; the machine's clock is never set. */
static int64_t clock_offset_ms = 0;

static int64_t real_utc_ms(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_REALTIME, &ts);
    return (int64_t)ts.tv_sec * 1000 + ts.tv_nsec / 1000000;
}

void GetSystemTime(SYSTEMTIME *st)
{
    int64_t ms = real_utc_ms() + clock_offset_ms;
    time_t secs = (time_t)(ms / 1000);
    struct tm tm;
    if (st == NULL) return;
    gmtime_r(&secs, &tm);
    st->wYear = (uint16_t)(tm.tm_year + 1900);
    st->wMonth = (uint16_t)(tm.tm_mon + 1);
    st->wDayOfWeek = (uint16_t)tm.tm_wday;
    st->wDay = (uint16_t)tm.tm_mday;
    st->wHour = (uint16_t)tm.tm_hour;
    st->wMinute = (uint16_t)tm.tm_min;
    st->wSecond = (uint16_t)tm.tm_sec;
    st->wMilliseconds = (uint16_t)(ms % 1000);
}

static int days_in_month(int year, int month)
{
    static const int days[] = {31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31};
    int leap = (year % 4 == 0 && year % 100 != 0) || year % 400 == 0;
    return (month == 2 && leap) ? 29 : days[month - 1];
}

/* Returns nonzero when set, 0 for a field out of range (as Windows, wDayOfWeek is ignored). */
int SetSystemTime(const SYSTEMTIME *st)
{
    struct tm tm;
    int64_t target;
    if (st == NULL) return 0;
    if (st->wYear < 1601 || st->wYear > 30827 || st->wMonth < 1 || st->wMonth > 12 ||
        st->wDay < 1 || st->wDay > days_in_month(st->wYear, st->wMonth) ||
        st->wHour > 23 || st->wMinute > 59 || st->wSecond > 59 || st->wMilliseconds > 999) {
        report("SetSystemTime %04d-%02d-%02d %02d:%02d:%02d (refused)\n", st->wYear, st->wMonth,
               st->wDay, st->wHour, st->wMinute, st->wSecond);
        return 0;
    }
    memset(&tm, 0, sizeof tm);
    tm.tm_year = st->wYear - 1900;
    tm.tm_mon = st->wMonth - 1;
    tm.tm_mday = st->wDay;
    tm.tm_hour = st->wHour;
    tm.tm_min = st->wMinute;
    tm.tm_sec = st->wSecond;
    target = (int64_t)timegm(&tm) * 1000 + st->wMilliseconds;
    clock_offset_ms = target - real_utc_ms();
    report("SetSystemTime %04d-%02d-%02d %02d:%02d:%02d UTC\n", st->wYear, st->wMonth, st->wDay,
           st->wHour, st->wMinute, st->wSecond);
    return 1;
}

/* Plays nothing: prints the clip (backslashes read as path separators, as on CE) and returns 1
 * when the file exists, 0 when it does not. A NULL file (stop playing) returns 1. */
int PlaySound(const char *file, void *hmod, unsigned flags)
{
    char path[4096];
    struct stat sb;
    size_t i;
    (void)hmod;
    (void)flags;
    if (file == NULL) return 1;
    strncpy(path, file, sizeof path - 1);
    path[sizeof path - 1] = '\0';
    for (i = 0; path[i] != '\0'; i++)
        if (path[i] == '\\') path[i] = '/';
    if (stat(path, &sb) == 0 && S_ISREG(sb.st_mode)) {
        report("PlaySound %s\n", path);
        return 1;
    }
    report("PlaySound %s (missing)\n", path);
    return 0;
}

/* Registered hot keys: one entry per window and id. */
#define MAX_HOTKEYS 64
static struct {
    int used;
    void *hwnd;
    int id;
    unsigned modifiers;
    unsigned vk;
} hotkeys[MAX_HOTKEYS];

static int find_hotkey(void *hwnd, int id)
{
    int i;
    for (i = 0; i < MAX_HOTKEYS; i++)
        if (hotkeys[i].used && hotkeys[i].hwnd == hwnd && hotkeys[i].id == id) return i;
    return -1;
}

/* Fails (0) when the window already has this id, when the same key and modifiers are already
 * taken, or when the table is full. */
int RegisterHotKey(void *hwnd, int id, unsigned modifiers, unsigned vk)
{
    int i, slot = -1;
    for (i = 0; i < MAX_HOTKEYS; i++) {
        if (hotkeys[i].used && hotkeys[i].vk == vk && hotkeys[i].modifiers == modifiers) slot = -2;
        if (slot == -1 && !hotkeys[i].used) slot = i;
    }
    if (find_hotkey(hwnd, id) >= 0 || slot < 0) {
        report("RegisterHotKey id=%d vk=%u mod=%u (refused)\n", id, vk, modifiers);
        return 0;
    }
    hotkeys[slot].used = 1;
    hotkeys[slot].hwnd = hwnd;
    hotkeys[slot].id = id;
    hotkeys[slot].modifiers = modifiers;
    hotkeys[slot].vk = vk;
    report("RegisterHotKey id=%d vk=%u mod=%u\n", id, vk, modifiers);
    return 1;
}

/* Returns 0 when the window has no hot key with this id. */
int UnregisterHotKey(void *hwnd, int id)
{
    int i = find_hotkey(hwnd, id);
    report("UnregisterHotKey id=%d%s\n", id, i < 0 ? " (not registered)" : "");
    if (i < 0) return 0;
    hotkeys[i].used = 0;
    return 1;
}

/* On CE this takes a hardware key away from the shell; there is no shell here, so it only
 * reports and succeeds. */
int UnregisterFunc1(unsigned modifiers, int id)
{
    report("UnregisterFunc1 id=%d mod=%u\n", id, modifiers);
    return 1;
}

/* Not in coredll: the MessageWindow stand-in asks which hot key id a key (virtual-key code) has
 * for its window; -1 when none. Modifiers are not matched. */
int HotKeyId(void *hwnd, unsigned vk)
{
    int i;
    for (i = 0; i < MAX_HOTKEYS; i++)
        if (hotkeys[i].used && hotkeys[i].hwnd == hwnd && hotkeys[i].vk == vk) return hotkeys[i].id;
    return -1;
}
