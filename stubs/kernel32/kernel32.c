/* Stand-in for the Windows kernel32.dll functions the programs call that Mono does not provide:
   WritePrivateProfileString writes a key of an INI file as Windows does; Sleep waits milliseconds. */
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
