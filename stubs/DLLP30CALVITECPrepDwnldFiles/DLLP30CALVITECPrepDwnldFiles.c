/* Stand-in for the native DLLP30CALVITECPrepDwnldFiles.dll (060's Iec103ExtPlatformCALVITECPrepFilesDll),
   which prepares the extended platform's download files from .hex files. Opening, closing and
   clearing the message list succeed; the prepared download file is a format of the maker that
   the code base doesn't describe, so a conversion fails as for a file the library can't read:
   no destination is given and the message list tells why. */
#include <stdio.h>
#include <string.h>

#define MAX_MESSAGES 16

static char g_messages[MAX_MESSAGES][1024];
static int g_messageCount, g_nextMessage;

int iDLLP30CALVITECPrepDwnldFiles_open(void) { g_messageCount = g_nextMessage = 0; return 0; }
int iDLLP30CALVITECPrepDwnldFiles_close(void) { g_messageCount = g_nextMessage = 0; return 0; }
int iDLLP30CALVITECPrepDwnldFiles_clearMsgList(void) { g_messageCount = g_nextMessage = 0; return 0; }

int iDLLP30CALVITECPrepDwnldFiles_convert(const char *sourcePath, char *destinationPath, int destinationLength)
{
    if (destinationPath != NULL && destinationLength > 0) destinationPath[0] = '\0';
    if (g_messageCount < MAX_MESSAGES)
        snprintf(g_messages[g_messageCount++], sizeof(g_messages[0]), "The file '%s' can't be read.", sourcePath ? sourcePath : "");
    return -1;
}

/* 0 and the next message while there is one, else 1. */
static int get_message(char *message, int messageLength)
{
    if (message == NULL || messageLength <= 0 || g_nextMessage >= g_messageCount) return 1;
    strncpy(message, g_messages[g_nextMessage++], messageLength - 1);
    message[messageLength - 1] = '\0';
    return 0;
}

int iDLLP30CALVITECPrepDwnldFiles_getFirstMsg(char *message, int messageLength)
{
    g_nextMessage = 0;
    return get_message(message, messageLength);
}

int iDLLP30CALVITECPrepDwnldFiles_getNextMsg(char *message, int messageLength)
{
    return get_message(message, messageLength);
}
