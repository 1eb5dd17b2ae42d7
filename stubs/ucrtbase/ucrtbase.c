/* Stand-in for the Windows C runtime ucrtbase.dll of TeldiagKlassen (081), mapped in place of the C
   library: it holds the runtime entries this machine's C library lacks or gives another meaning,
   with their Windows widths and behaviour; every other name the callers ask of it (fopen, atoi,
   strncpy...) is found in the C library it links to. */
#include <time.h>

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
