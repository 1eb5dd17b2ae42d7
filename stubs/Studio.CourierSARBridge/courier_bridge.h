/* What the stand-ins of the Courier bridge libraries share (Studio.CourierSARBridge.dll,
   CourierDNP.dll, CourierMTE.dll, Studio.CourierPSLBridge.dll; included by each): the UTF-16 text
   of the calls (C# char is 2 bytes), the global values a caller sets, the last error and the error
   list the callers read after a failed call. With no relay attached, a call that needs the relay
   fails with the relay's "no reply": the Courier engine's code 8 (as the C32CS stand-in answers it),
   negated like every error of these libraries. A file in one of the libraries' own formats (settings,
   events, records, data models, DNP3 points, menu texts) is answered as a file they can't read. */
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

typedef uint16_t char16;

enum
{
    BRIDGE_OK = 0,
    BRIDGE_ERR_NOT_OPEN = -1,     /* no file, item or record with that identifier */
    BRIDGE_ERR_UNREADABLE = -2,   /* a file of the libraries' own formats can't be read or written */
    BRIDGE_ERR_NO_DATA_MODEL = -3,/* no data model can be read for the device */
    BRIDGE_ERR_NO_REPLY = -8,     /* the relay doesn't reply */
    BRIDGE_ERR_PORT = -9          /* the serial port can't be opened */
};

static const char *bridge_error_text(int code)
{
    switch (code)
    {
    case BRIDGE_OK: return "No error.";
    case BRIDGE_ERR_NOT_OPEN: return "No such file or item is open.";
    case BRIDGE_ERR_UNREADABLE: return "The file cannot be read: its format is not known.";
    case BRIDGE_ERR_NO_DATA_MODEL: return "No data model is installed for this device.";
    case BRIDGE_ERR_NO_REPLY: return "No reply from the relay.";
    case BRIDGE_ERR_PORT: return "The communication port cannot be opened.";
    default: return "Unknown error.";
    }
}

/* A malloc'ed UTF-8 copy of a UTF-16 text (NULL gives NULL). */
static char *to_utf8(const char16 *w)
{
    size_t n = 0, i, o = 0;
    char *s;
    if (w == NULL)
        return NULL;
    while (w[n] != 0)
        n++;
    if ((s = malloc(3 * n + 1)) == NULL)
        return NULL;
    for (i = 0; i < n; i++)
    {
        uint32_t c = w[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < n && w[i + 1] >= 0xDC00 && w[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (w[++i] - 0xDC00);
        if (c < 0x80)
            s[o++] = (char)c;
        else if (c < 0x800)
        {
            s[o++] = (char)(0xC0 | c >> 6);
            s[o++] = (char)(0x80 | (c & 0x3F));
        }
        else if (c < 0x10000)
        {
            s[o++] = (char)(0xE0 | c >> 12);
            s[o++] = (char)(0x80 | (c >> 6 & 0x3F));
            s[o++] = (char)(0x80 | (c & 0x3F));
        }
        else
        {
            s[o++] = (char)(0xF0 | c >> 18);
            s[o++] = (char)(0x80 | (c >> 12 & 0x3F));
            s[o++] = (char)(0x80 | (c >> 6 & 0x3F));
            s[o++] = (char)(0x80 | (c & 0x3F));
        }
    }
    s[o] = '\0';
    return s;
}

/* A malloc'ed UTF-16 copy of a UTF-8 text (NULL gives NULL). */
static char16 *to_utf16(const char *s)
{
    size_t n, i = 0, o = 0;
    char16 *w;
    if (s == NULL)
        return NULL;
    n = strlen(s);
    if ((w = malloc(2 * (n + 1))) == NULL)
        return NULL;
    while (i < n)
    {
        uint32_t c = (unsigned char)s[i++];
        int more = c >= 0xF0 ? 3 : c >= 0xE0 ? 2 : c >= 0xC0 ? 1 : 0;
        if (more > 0)
            c &= 0x3F >> more;
        while (more-- > 0 && i < n)
            c = c << 6 | ((unsigned char)s[i++] & 0x3F);
        if (c >= 0x10000)
        {
            c -= 0x10000;
            w[o++] = (char16)(0xD800 + (c >> 10));
            w[o++] = (char16)(0xDC00 + (c & 0x3FF));
        }
        else
            w[o++] = (char16)c;
    }
    w[o] = 0;
    return w;
}

/* A wide text the library keeps; valid until the same slot is asked again. */
static const char16 *kept_utf16(char16 **slot, const char *s)
{
    free(*slot);
    *slot = to_utf16(s);
    return *slot;
}

/* The global values the callers set (port, address, timings, paths, callbacks). */
struct bridge_value
{
    char *name;
    char *value;
    struct bridge_value *next;
};

static struct bridge_value *bridge_values;

static int set_value(const char *name, const char *value)
{
    struct bridge_value *v;
    if (name == NULL)
        return BRIDGE_ERR_NOT_OPEN;
    for (v = bridge_values; v != NULL && strcmp(v->name, name) != 0; v = v->next)
        ;
    if (v == NULL)
    {
        if ((v = calloc(1, sizeof(*v))) == NULL)
            return BRIDGE_ERR_NOT_OPEN;
        v->name = strdup(name);
        v->next = bridge_values;
        bridge_values = v;
    }
    free(v->value);
    v->value = strdup(value != NULL ? value : "");
    return BRIDGE_OK;
}

static const char *get_value(const char *name)
{
    struct bridge_value *v;
    for (v = bridge_values; v != NULL; v = v->next)
        if (strcmp(v->name, name) == 0)
            return v->value;
    return "";
}

static int set_value_utf16(const char16 *name, const char16 *value)
{
    char *n = to_utf8(name), *v = to_utf8(value);
    int result = set_value(n, v);
    free(n);
    free(v);
    return result;
}

static void clear_values(void)
{
    while (bridge_values != NULL)
    {
        struct bridge_value *next = bridge_values->next;
        free(bridge_values->name);
        free(bridge_values->value);
        free(bridge_values);
        bridge_values = next;
    }
}

/* The error list: the messages of the failed calls since it was last cleared, oldest first. */
typedef struct globalErrorListItem
{
    char16 *text;
} globalErrorListItem;

typedef struct globalErrorListItemPos
{
    int next;
} globalErrorListItemPos;

static char **error_list;
static int error_count;
static char last_error[512] = "No error.";

static void clear_errors(void)
{
    while (error_count > 0)
        free(error_list[--error_count]);
}

static int fail(int code, const char *detail)
{
    char **grown;
    if (detail != NULL)
        snprintf(last_error, sizeof(last_error), "%s %s", bridge_error_text(code), detail);
    else
        snprintf(last_error, sizeof(last_error), "%s", bridge_error_text(code));
    if ((grown = realloc(error_list, sizeof(char *) * (error_count + 1))) != NULL)
    {
        error_list = grown;
        error_list[error_count++] = strdup(last_error);
    }
    return code;
}

/* The error list's exports, for the libraries whose callers read it (BRIDGE_ERROR_LIST). */
#ifdef BRIDGE_ERROR_LIST
void CourierErrorListClear(void)
{
    clear_errors();
}

int CourierErrorListGetCount(void)
{
    return error_count;
}

globalErrorListItemPos *CourierErrorListGetHeadPos(void)
{
    return calloc(1, sizeof(globalErrorListItemPos));
}

void CourierErrorListReleaseItemPos(globalErrorListItemPos *itemPos)
{
    free(itemPos);
}

globalErrorListItem *CourierErrorListGetNextItem(globalErrorListItemPos *itemPos)
{
    globalErrorListItem *item;
    if (itemPos == NULL || itemPos->next >= error_count || (item = malloc(sizeof(*item))) == NULL)
        return NULL;
    item->text = to_utf16(error_list[itemPos->next++]);
    return item;
}

void CourierErrorListReleaseItem(globalErrorListItem *item)
{
    if (item != NULL)
    {
        free(item->text);
        free(item);
    }
}

char16 *CourierErrorListGetItemText(globalErrorListItem *item)
{
    return item != NULL ? item->text : NULL;
}
#endif

static int no_file(void)
{
    return fail(BRIDGE_ERR_NOT_OPEN, NULL);
}

/* A file that exists but is in one of the libraries' own formats: it can't be read. A missing file
   can't be read either. */
static int unreadable_file(const char *path)
{
    char detail[300];
    snprintf(detail, sizeof(detail), "(%s)", path != NULL ? path : "");
    return fail(BRIDGE_ERR_UNREADABLE, detail);
}

/* The data-model lists of the settings and PSL bridges (BRIDGE_DATA_MODEL_LISTS): no data model
   can be read, so no device type, model or language is listed. */
#ifdef BRIDGE_DATA_MODEL_LISTS
int CFWGetDeviceTypesCount(int eFileType) { return 0; }
int CFWGetDeviceTypeNameLength(int iId, int eFileType) { return no_file(); }
int CFWGetDeviceModelsCount(char16 *wRelayType, int eFileType) { return 0; }
int CFWGetDeviceModelNameLength(int iId, int eFileType) { return no_file(); }
int CFWGetDeviceModelName(char16 *dst, int iId, int eFileType) { return no_file(); }
int CFWGetDeviceLanguagesCount(char16 *wRelayType, int nModelIndex, int eFileType) { return 0; }
char16 *CFWGetDeviceLanguageName(int nModelIndex, int nLanguageIndex, int eFileType) { return NULL; }
char16 *CFWGetDeviceDataModelDescription(int nModelIndex, int nLanguageIndex, int eFileType) { return NULL; }
#endif
