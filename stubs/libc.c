/* Stand-in for the maker's native "libc" DLL: the time and math helpers that the viewer
 * declares in its libc module, on top of the C library. struct_tm in the viewer is the
 * nine ints of struct tm, in the same order. */
#define _GNU_SOURCE
#include <math.h>
#include <string.h>
#include <time.h>

typedef struct { int sec, min, hour, mday, mon, year, wday, yday, isdst; } vb_tm;

static void to_vb(const struct tm *s, vb_tm *d)
{
    d->sec = s->tm_sec; d->min = s->tm_min; d->hour = s->tm_hour;
    d->mday = s->tm_mday; d->mon = s->tm_mon; d->year = s->tm_year;
    d->wday = s->tm_wday; d->yday = s->tm_yday; d->isdst = s->tm_isdst;
}

static void from_vb(const vb_tm *s, struct tm *d)
{
    memset(d, 0, sizeof *d);
    d->tm_sec = s->sec; d->tm_min = s->min; d->tm_hour = s->hour;
    d->tm_mday = s->mday; d->tm_mon = s->mon; d->tm_year = s->year;
    d->tm_wday = s->wday; d->tm_yday = s->yday; d->tm_isdst = s->isdst;
}

double time_libc(void) { return (double)time(NULL); }

int floor_libc(double d) { return (int)floor(d); }

int gmtime_libc(int t, vb_tm *out)
{
    time_t tt = t;
    struct tm tm;
    if (!gmtime_r(&tt, &tm)) return -1;
    to_vb(&tm, out);
    return 0;
}

int localtime_libc(int t, vb_tm *out)
{
    time_t tt = t;
    struct tm tm;
    if (!localtime_r(&tt, &tm)) return -1;
    to_vb(&tm, out);
    return 0;
}

/* local broken-down time to seconds since 1970 */
int mktime_libc(vb_tm *in)
{
    struct tm tm;
    time_t t;
    from_vb(in, &tm);
    t = mktime(&tm);
    to_vb(&tm, in);
    return (int)t;
}

/* UTC broken-down time to seconds since 1970 */
int mkgmtime_libc(vb_tm *in)
{
    struct tm tm;
    time_t t;
    from_vb(in, &tm);
    tm.tm_isdst = 0;
    t = timegm(&tm);
    to_vb(&tm, in);
    return (int)t;
}

/* this machine's offset from UTC now, in seconds east */
int localtime_offset(void)
{
    time_t now = time(NULL);
    struct tm tm;
    localtime_r(&now, &tm);
    return (int)tm.tm_gmtoff;
}

int ctime_libc(int t, char *s, int n)
{
    time_t tt = t;
    char buf[64];
    if (n <= 0 || !ctime_r(&tt, buf)) return 0;
    strncpy(s, buf, (size_t)n - 1);
    s[n - 1] = 0;
    return (int)strlen(s);
}

int strftime_libc(char *dest, int n, const char *fmt, vb_tm *in)
{
    struct tm tm;
    if (n <= 0) return 0;
    from_vb(in, &tm);
    return (int)strftime(dest, (size_t)n, fmt, &tm);
}
