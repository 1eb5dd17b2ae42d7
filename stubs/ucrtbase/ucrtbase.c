/* Stand-in for the Windows C runtime ucrtbase.dll of TeldiagKlassen (081), mapped in place of the C
   library: it holds the runtime entries this machine's C library lacks or gives another meaning,
   with their Windows widths and behaviour; every other name the callers ask of it (fopen, atoi,
   strncpy...) is found in the C library it links to. */
#include <stdio.h>
#include <stdint.h>
#include <time.h>
#include <unistd.h>

/* The value as text in the radix (2-36); only base 10 writes a negative value with a sign, other
   bases write its two's complement, as the Windows runtime does. */
char *_itoa(int value, char *buffer, int radix)
{
    char digits[33];
    unsigned int rest = (radix == 10 && value < 0) ? 0u - (unsigned int)value : (unsigned int)value;
    int n = 0, i = 0;
    do
    {
        int digit = (int)(rest % (unsigned int)radix);
        digits[n++] = (char)(digit < 10 ? '0' + digit : 'a' + digit - 10);
        rest /= (unsigned int)radix;
    } while (rest != 0);
    if (radix == 10 && value < 0) buffer[i++] = '-';
    while (n > 0) buffer[i++] = digits[--n];
    buffer[i] = '\0';
    return buffer;
}

/* Seconds since 1970 as a 64-bit value, also stored where the pointer points. */
int64_t _time64(int64_t *timer)
{
    int64_t now = (int64_t)time(NULL);
    if (timer != NULL) *timer = now;
    return now;
}

/* The local time of a 64-bit time value; the first nine fields are the Windows struct tm. */
struct tm *_localtime64(const int64_t *timer)
{
    time_t t = (time_t)*timer;
    return localtime(&t);
}

/* Whether the file exists (mode 0) or may be written (2), read (4) or both (6): 0, else -1. */
int _access(const char *path, int mode)
{
    return access(path, mode);
}

/* The runtime's clean-up without ending the process: every open stream is flushed. */
void _cexit(void)
{
    fflush(NULL);
}

static struct timespec loaded;

__attribute__((constructor)) static void start_clock(void)
{
    clock_gettime(CLOCK_MONOTONIC, &loaded);
}

/* Milliseconds of wall-clock time since the runtime was loaded (CLOCKS_PER_SEC is 1000 on
   Windows), not the processor time of the C library's clock; the callers read it as 32 bits. */
clock_t clock(void)
{
    struct timespec now;
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (clock_t)((now.tv_sec - loaded.tv_sec) * 1000 + (now.tv_nsec - loaded.tv_nsec) / 1000000);
}
