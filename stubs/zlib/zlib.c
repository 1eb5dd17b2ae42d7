/* Stand-in for the Windows zlib.DLL / zlib_x64.DLL of CIDLib (034): the functions it calls, with the
   Windows widths (zlib's uLong is 32 bits there, 64 on Linux x64), handed on to this machine's zlib
   (libz.so.1) with lengths of its own width, so zlib never writes past the caller's 32-bit length. */
#include <dlfcn.h>
#include <stddef.h>
#include <stdint.h>

typedef int (*zcall)(unsigned char *dest, unsigned long *destLen, const unsigned char *source, unsigned long sourceLen);

/* The function of the system's zlib with that name. */
static void *zlib_function(const char *name)
{
    static void *zlib;
    if (zlib == NULL) zlib = dlopen("libz.so.1", RTLD_NOW | RTLD_LOCAL);
    return zlib == NULL ? NULL : dlsym(zlib, name);
}

/* Calls compress or uncompress; destLen holds the room in dest and comes back as the bytes written. */
static int call(const char *name, unsigned char *dest, uint32_t *destLen, const unsigned char *source, uint32_t sourceLen)
{
    zcall function = (zcall)zlib_function(name);
    unsigned long length = *destLen;
    int result;
    if (function == NULL) return -6; /* Z_VERSION_ERROR: no zlib */
    result = function(dest, &length, source, sourceLen);
    *destLen = (uint32_t)length;
    return result;
}

int compress(unsigned char *dest, uint32_t *destLen, const unsigned char *source, uint32_t sourceLen)
{
    return call("compress", dest, destLen, source, sourceLen);
}

int uncompress(unsigned char *dest, uint32_t *destLen, const unsigned char *source, uint32_t sourceLen)
{
    return call("uncompress", dest, destLen, source, sourceLen);
}

/* The largest compressed size of sourceLen bytes. */
uint32_t compressBound(uint32_t sourceLen)
{
    unsigned long (*function)(unsigned long) = (unsigned long (*)(unsigned long))zlib_function("compressBound");
    return function == NULL ? 0 : (uint32_t)function(sourceLen);
}
