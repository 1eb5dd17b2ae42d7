/*
 * Stand-in for SvSender_c.dll, the native IEC 61850-9-2 sampled-value sender (a network device
 * driver that can't be had). It keeps the sender's state as the wrapper drives it (mode,
 * frequency, channel values, samples loaded from a COMTRADE file, status and progress), reads
 * the channel list of COMTRADE cfg files and lists this machine's adapters, but sends no frames:
 * starting a file mode hands all samples over at once (progress 1).
 */
#include <ctype.h>
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAX_CHANNELS 64

enum { MODE_MANUAL, MODE_FILE_FOLLOWED_BY_ZERO, MODE_FILE_CYCLICALLY, MODE_FILE_ONCE };
enum { STATUS_NOT_INITIALIZED = 0, STATUS_SEND_ERROR = 1, STATUS_IDLE = 2, STATUS_SENDING_GENERATED = 3,
       STATUS_LOADING_FILE = 4, STATUS_SENDING_FILE = 5, STATUS_SENDING_INIT = 6 };

static int initialized;
static int mode = MODE_MANUAL;
static double frequency = 50.0;
static double amplitudes[MAX_CHANNELS];
static double phases[MAX_CHANNELS];
static unsigned short status = STATUS_NOT_INITIALIZED;
static double progress;
static int samplesLoaded;
static char lastError[512];

static unsigned char fail(const char *message)
{
    snprintf(lastError, sizeof lastError, "%s", message);
    return 0;
}

static void copy_out(const char *text, char *buffer, unsigned int size)
{
    if (buffer && size > 0)
    {
        snprintf(buffer, size, "%s", text);
    }
}

/* Reads the analog channel names of a COMTRADE cfg as "name [unit]" joined by ';'. */
static int read_channels(const char *fileName, char *out, size_t size)
{
    FILE *file = fopen(fileName, "r");
    char line[1024];
    int analog = 0, i;
    if (!file)
    {
        return fail("COMTRADE cfg file cannot be opened"), -1;
    }

    out[0] = '\0';
    if (!fgets(line, sizeof line, file) || !fgets(line, sizeof line, file))
    {
        fclose(file);
        return fail("COMTRADE cfg file has no channel count"), -1;
    }

    {
        char *a = strchr(line, ',');
        analog = a ? atoi(a + 1) : 0;
    }

    for (i = 0; i < analog && fgets(line, sizeof line, file); i++)
    {
        /* An,ch_id,ph,ccbm,uu,... */
        char *fields[6] = { 0 };
        char *p = line;
        int f;
        for (f = 0; f < 6 && p; f++)
        {
            fields[f] = p;
            p = strchr(p, ',');
            if (p)
            {
                *p++ = '\0';
            }
        }

        if (!fields[1] || !fields[4])
        {
            fclose(file);
            return fail("COMTRADE cfg channel line is incomplete"), -1;
        }

        if (out[0])
        {
            strncat(out, ";", size - strlen(out) - 1);
        }

        strncat(out, fields[1], size - strlen(out) - 1);
        strncat(out, " [", size - strlen(out) - 1);
        strncat(out, fields[4], size - strlen(out) - 1);
        strncat(out, "]", size - strlen(out) - 1);
    }

    fclose(file);
    return i == analog ? analog : (fail("COMTRADE cfg has fewer channels than it names"), -1);
}

unsigned char SV_Init(const unsigned char *mac, const char *interfaceName)
{
    initialized = 1;
    status = STATUS_IDLE;
    progress = 0;
    return 1;
}

unsigned char SV_Start(void)
{
    if (!initialized)
    {
        return fail("Sender is not initialized");
    }

    if (mode == MODE_MANUAL)
    {
        status = STATUS_SENDING_GENERATED;
        return 1;
    }

    if (!samplesLoaded)
    {
        return fail("No samples loaded from a COMTRADE file");
    }

    status = STATUS_SENDING_FILE;
    progress = 1.0;
    return 1;
}

unsigned char SV_Stop(void)
{
    if (!initialized)
    {
        return fail("Sender is not initialized");
    }

    status = STATUS_IDLE;
    progress = 0;
    return 1;
}

unsigned char SV_UpdateFrequency(double value)
{
    if (value <= 0)
    {
        return fail("Frequency must be positive");
    }

    frequency = value;
    return 1;
}

unsigned char SV_UpdateSignal(unsigned char channel, double amplitude, double phase)
{
    if (channel >= MAX_CHANNELS)
    {
        return fail("Channel index out of range");
    }

    amplitudes[channel] = amplitude;
    phases[channel] = phase;
    return 1;
}

/* Every non-empty name of channelsOrder must be a channel of the file. */
unsigned char SV_PutSamplesFromComtradeFile(const char *fileName, const char *channelsOrder, const char *primariesOrder,
                                            const char *secondariesOrder, const char *psIdentifiers)
{
    static char channels[8192];
    char order[8192];
    char *name;
    if (read_channels(fileName, channels, sizeof channels) < 0)
    {
        return 0;
    }

    status = STATUS_LOADING_FILE;
    snprintf(order, sizeof order, "%s", channelsOrder ? channelsOrder : "");
    for (name = strtok(order, ";"); name; name = strtok(NULL, ";"))
    {
        char *found = strstr(channels, name);
        size_t length = strlen(name);
        if (!found || (found != channels && found[-1] != ';') || (found[length] != ';' && found[length] != '\0'))
        {
            status = STATUS_IDLE;
            snprintf(lastError, sizeof lastError, "Channel %s is not in the COMTRADE file", name);
            return 0;
        }
    }

    samplesLoaded = 1;
    status = STATUS_IDLE;
    return 1;
}

unsigned char SV_GetChannelsFromComtradeFile(const char *fileName, char *buffer, unsigned int bufferSize)
{
    char channels[8192];
    if (read_channels(fileName, channels, sizeof channels) < 0)
    {
        return 0;
    }

    copy_out(channels, buffer, bufferSize);
    return 1;
}

unsigned char SV_SetMode(int value)
{
    if (value < MODE_MANUAL || value > MODE_FILE_ONCE)
    {
        return fail("Unknown mode");
    }

    mode = value;
    return 1;
}

double SV_GetSamplesProgress(void)
{
    return progress;
}

unsigned short SV_GetStatus(void)
{
    return status;
}

unsigned char SV_GetLastError(char *buffer, unsigned int bufferSize)
{
    copy_out(lastError, buffer, bufferSize);
    return 1;
}

/* The MAC addresses of this machine's adapters (upper case, ':'-separated), joined by ';'. */
unsigned char SV_GetInterfaces(char *buffer, unsigned int bufferSize)
{
    char list[2048] = "";
    DIR *directory = opendir("/sys/class/net");
    struct dirent *entry;
    if (!directory)
    {
        return fail("No network adapters found");
    }

    while ((entry = readdir(directory)) != NULL)
    {
        char path[512], mac[64];
        FILE *file;
        int i;
        if (entry->d_name[0] == '.')
        {
            continue;
        }

        snprintf(path, sizeof path, "/sys/class/net/%s/address", entry->d_name);
        file = fopen(path, "r");
        if (!file)
        {
            continue;
        }

        if (fgets(mac, sizeof mac, file) && strncmp(mac, "00:00:00:00:00:00", 17) != 0)
        {
            mac[strcspn(mac, "\r\n")] = '\0';
            for (i = 0; mac[i]; i++)
            {
                mac[i] = (char)toupper((unsigned char)mac[i]);
            }

            if (list[0])
            {
                strncat(list, ";", sizeof list - strlen(list) - 1);
            }

            strncat(list, mac, sizeof list - strlen(list) - 1);
        }

        fclose(file);
    }

    closedir(directory);
    if (!list[0])
    {
        return fail("No network adapters found");
    }

    copy_out(list, buffer, bufferSize);
    return 1;
}
