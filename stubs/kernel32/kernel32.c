/* Stand-in for the Windows kernel32.dll functions the programs call that Mono does not provide:
   WritePrivateProfileString writes a key of an INI file as Windows does; Sleep waits milliseconds;
   GetUserDefaultLCID/GetUserDefaultLocaleName give the user's locale from LC_ALL or LANG, and
   GetUserGeoID/GetGeoInfo its country; LoadLibrary(A)/GetProcAddress/FreeLibrary load a native
   library by its path, find its functions and release it; CloseHandle knows no kernel handle. */
#include <dlfcn.h>
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <unistd.h>

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s)) s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1])) *--end = '\0';
    return s;
}

/* The section name of a "[name]" line, or NULL for any other line (the line is changed). */
static char *section_of(char *line)
{
    char *s = trim(line), *close;
    if (*s != '[' || (close = strchr(s, ']')) == NULL) return NULL;
    *close = '\0';
    return trim(s + 1);
}

/* Whether a "key=value" line holds the key. */
static int is_key(const char *line, const char *key)
{
    char buf[1024], *eq;
    strncpy(buf, line, sizeof(buf) - 1);
    buf[sizeof(buf) - 1] = '\0';
    if ((eq = strchr(buf, '=')) == NULL) return 0;
    *eq = '\0';
    return strcasecmp(trim(buf), key) == 0;
}

/* A null key removes the whole section, a null string removes the key; otherwise the key is set,
   added at the end of its section, or in a new section at the end of the file. */
int WritePrivateProfileString(const char *app, const char *key, const char *str, const char *file)
{
    FILE *in, *out;
    char line[1024], copy[1024], tmp[4096], *name;
    int inSection = 0, done = 0;

    if (app == NULL || file == NULL) return 0;
    snprintf(tmp, sizeof(tmp), "%s.tmp", file);
    if ((out = fopen(tmp, "w")) == NULL) return 0;
    in = fopen(file, "r");
    while (in != NULL && fgets(line, sizeof(line), in) != NULL)
    {
        line[strcspn(line, "\r\n")] = '\0';
        strcpy(copy, line);
        name = section_of(copy);
        if (name != NULL)
        {
            if (inSection && !done && key != NULL && str != NULL)
            {
                fprintf(out, "%s=%s\r\n", key, str);
                done = 1;
            }
            inSection = strcasecmp(name, app) == 0;
        }
        if (inSection && key == NULL) continue;
        if (inSection && name == NULL && is_key(line, key))
        {
            if (str != NULL && !done) fprintf(out, "%s=%s\r\n", key, str);
            done = 1;
            continue;
        }
        fprintf(out, "%s\r\n", line);
    }
    if (inSection && !done && key != NULL && str != NULL)
    {
        fprintf(out, "%s=%s\r\n", key, str);
        done = 1;
    }
    if (!done && key != NULL && str != NULL) fprintf(out, "[%s]\r\n%s=%s\r\n", app, key, str);
    if (in != NULL) fclose(in);
    if (fclose(out) != 0 || rename(tmp, file) != 0)
    {
        remove(tmp);
        return 0;
    }
    return 1;
}

void Sleep(unsigned int ms)
{
    usleep(ms * 1000u);
}

void *LoadLibrary(const char *file)
{
    return dlopen(file, RTLD_NOW);
}

void *LoadLibraryA(const char *file)
{
    return dlopen(file, RTLD_NOW);
}

void *GetProcAddress(void *module, const char *name)
{
    return dlsym(module, name);
}

int FreeLibrary(void *module)
{
    return module != NULL && dlclose(module) == 0;
}

/* No kernel object is made here, so any handle (a window handle, say) is not one: FALSE with
   ERROR_INVALID_HANDLE, which Mono's Marshal.GetLastWin32Error reads from errno. */
int CloseHandle(void *handle)
{
    errno = 6;
    return 0;
}

/* The user's locale as Windows names it ("en-GB"), from LC_ALL or LANG; the C/POSIX locale is en-US. */
static void user_locale(char *name, size_t size)
{
    const char *env = getenv("LC_ALL");
    size_t i;
    if (env == NULL || *env == '\0') env = getenv("LANG");
    if (env == NULL || *env == '\0' || strcmp(env, "C") == 0 || strncmp(env, "C.", 2) == 0 || strcmp(env, "POSIX") == 0)
        env = "en_US";
    for (i = 0; i + 1 < size && env[i] != '\0' && env[i] != '.' && env[i] != '@'; i++)
        name[i] = env[i] == '_' ? '-' : env[i];
    name[i] = '\0';
}

/* Writes the locale name as UTF-16 and returns its length with the terminator, or 0 when it doesn't fit. */
int GetUserDefaultLocaleName(unsigned short *buffer, int size)
{
    char name[86];
    int i, n;
    user_locale(name, sizeof name);
    n = (int)strlen(name);
    if (buffer == NULL || size <= n) return 0;
    for (i = 0; i <= n; i++) buffer[i] = (unsigned char)name[i];
    return n + 1;
}

/* The locale identifier of the user's locale; locales without one give LOCALE_CUSTOM_UNSPECIFIED, as on Windows. */
int GetUserDefaultLCID(void)
{
    static const struct { const char *name; int lcid; } known[] = {
        { "en-US", 0x0409 }, { "en-GB", 0x0809 }, { "en-AU", 0x0C09 }, { "en-CA", 0x1009 }, { "en-IN", 0x4009 },
        { "de-DE", 0x0407 }, { "de-AT", 0x0C07 }, { "de-CH", 0x0807 }, { "fr-FR", 0x040C }, { "fr-CA", 0x0C0C },
        { "es-ES", 0x0C0A }, { "es-MX", 0x080A }, { "it-IT", 0x0410 }, { "pt-BR", 0x0416 }, { "pt-PT", 0x0816 },
        { "ru-RU", 0x0419 }, { "pl-PL", 0x0415 }, { "nl-NL", 0x0413 }, { "zh-CN", 0x0804 }, { "ja-JP", 0x0411 },
    };
    char name[86];
    size_t i;
    user_locale(name, sizeof name);
    for (i = 0; i < sizeof known / sizeof known[0]; i++)
        if (strcasecmp(name, known[i].name) == 0) return known[i].lcid;
    return 0x1000;
}

/* The countries of the locales above: their Windows geographical location id and ISO codes. */
static const struct { const char *iso2, *iso3; int geoId; } countries[] = {
    { "US", "USA", 244 }, { "GB", "GBR", 242 }, { "AU", "AUS", 12 }, { "CA", "CAN", 39 }, { "IN", "IND", 113 },
    { "DE", "DEU", 94 }, { "AT", "AUT", 14 }, { "CH", "CHE", 223 }, { "FR", "FRA", 84 }, { "ES", "ESP", 217 },
    { "MX", "MEX", 166 }, { "IT", "ITA", 118 }, { "BR", "BRA", 32 }, { "PT", "PRT", 193 }, { "RU", "RUS", 203 },
    { "PL", "POL", 191 }, { "NL", "NLD", 176 }, { "CN", "CHN", 45 }, { "JP", "JPN", 122 },
};

/* The user's country (GEOCLASS_NATION, 16) from the territory of the user's locale; GEOID_NOT_AVAILABLE
   (-1) for another class or a country not known here. */
int GetUserGeoID(int geoClass)
{
    char name[86];
    const char *territory;
    size_t i;
    user_locale(name, sizeof name);
    territory = strchr(name, '-');
    if (geoClass != 16 || territory == NULL) return -1;
    for (i = 0; i < sizeof countries / sizeof countries[0]; i++)
        if (strcasecmp(territory + 1, countries[i].iso2) == 0) return countries[i].geoId;
    return -1;
}

/* The two- (GEO_ISO2, 4) or three-letter (GEO_ISO3, 5) code of a location as UTF-16; returns the
   characters written with the terminator, the size needed when length is 0, or 0 on failure. */
int GetGeoInfo(int location, int geoType, unsigned short *data, int length, int langId)
{
    const char *code = NULL;
    int i, n;
    for (i = 0; i < (int)(sizeof countries / sizeof countries[0]); i++)
        if (countries[i].geoId == location) code = geoType == 4 ? countries[i].iso2 : geoType == 5 ? countries[i].iso3 : NULL;
    if (code == NULL) return 0;
    n = (int)strlen(code) + 1;
    if (length == 0) return n;
    if (data == NULL || length < n) return 0;
    for (i = 0; i < n; i++) data[i] = (unsigned char)code[i];
    return n;
}
