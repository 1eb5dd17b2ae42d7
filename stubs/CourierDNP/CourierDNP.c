/* Stand-in for CourierDNP.dll, the vendor's native DNP3 bridge of the Courier driver (079
   ACourierDNPDll), which can't be had here. It answers as the library does with no relay attached
   and no data model it can read: the data-model path, the link parameters and the UI language are
   taken; the DNP3 points files of the vendor's format can't be read, and none can be made, so no
   type, model, file or item is listed; a block transfer to or from the relay answers "no reply".
   Which models speak DNP3 is read from their data models: none is read here. */
#define BRIDGE_ERROR_LIST
#include "../Studio.CourierSARBridge/courier_bridge.h"

int CourierDnpSetUILanguage(char *szCultureName) { return set_value("UILanguage", szCultureName); }
int CourierDnpSetGlobalOnline(char *pName, char *pValue) { return set_value(pName, pValue); }

int CourierDnpGetTypeCount(void) { return 0; }
int CourierDnpGetTypeName(int typeIdx, char **pStrName) { return no_file(); }
int CourierDnpGetModelCount(int typeIdx) { return 0; }
int CourierDnpGetModelName(int typeIdx, int modelIdx, char **pStrName) { return no_file(); }
int CourierDnpGetLanguageCount(int typeIdx, int modelIdx) { return 0; }
int CourierDnpGetLanguageName(int typeIdx, int modelIdx, int languageIdx, char **pStrName) { return no_file(); }
int CourierDnpGetFileDescription(int typeIdx, int modelIdx, int languageIdx, char **pStrDescription) { return no_file(); }
int CourierDnpNewFileEx(char *typeName, char *modelName, char *language) { return fail(BRIDGE_ERR_NO_DATA_MODEL, NULL); }
int CourierDnpOpenFile(char *fileName) { return unreadable_file(fileName); }
int CourierIsDNP3Protocol(char16 *modelNumber) { return 0; }

/* No points file is ever open, so every file identifier is unknown. */
int CourierDnpReleaseData(int lFileId) { return no_file(); }
int CourierDnpStoreData(int lFileId, char *pFullFilePath) { return no_file(); }
int CourierDnpGetFileInfo(int lFileId, void *infoSink) { return no_file(); }
char *CourierDnpGetFileComments(int lFileId) { return NULL; }
int CourierDnpSetFileComments(int lFileId, char *pFileComments) { return no_file(); }
int CourierDnpExtractData(int lFileId) { return no_file(); }
int CourierDnpSendData(int lFileId) { return no_file(); }
int CourierDnpGetItemChildId(int ix, int lItemId, int lFileId) { return no_file(); }
int CourierDnpGetItemDesc(int lItemId, int lFileId, void *descSink) { return no_file(); }
int CourierDnpIsItemVisible(int lItemId, int lFileId) { return no_file(); }
char *CourierDnpGetItemValue(int lItemId, int lFileId) { return NULL; }
int CourierDnpGetMasterChildrenCount(int parentId, int lFileId) { return no_file(); }
char *CourierDnpGetMasterChildAtDesc(int childIx, int lItemId, int lFileId) { return NULL; }
int CourierDnpGetMasterChildIndex(int childIx, int lItemId, int lFileId) { return no_file(); }
int CourierDnpGetMasterIndex(int lItemId, int lFileId) { return no_file(); }
int CourierDnpGetItemValueStr(int lItemId, int lFileId, void *valueSink) { return no_file(); }
int CourierDnpSetItemValueStr(int lItemId, int lFileId, void *valueStr) { return no_file(); }
int CourierDnpInsertMasterItemAt(int lMasterIdx, int lParentId, int lBeforeItemId, int lFileId) { return no_file(); }
int CourierDnpRemoveItem(int lItemId, int lFileId) { return no_file(); }
int CourierDnpRemoveAllChildren(int lParentId, int lFileId) { return no_file(); }
int CourierDnpMoveItemDown(int lItemId, int lFileId) { return no_file(); }
int CourierDnpMoveItemUp(int lItemId, int lFileId) { return no_file(); }
int CourierDnpHasUnfittedChildren(int lParentId, int lFileId, void *respSink) { return no_file(); }
int CourierDnpIsMasterChildUnfitted(int lMasterIx, int lParentId, int lFileId, void *respSink) { return no_file(); }

/* A configured point's value as the bridge hands it out: its text is the bridge's to free. */
typedef struct CourierDnpItemValue
{
    int masterIndex;
    int classId;
    float deadband;
    int displayId;
    int frozen;
    char *text;
} CourierDnpItemValue;

void CourierDnpDestroyValueStr(CourierDnpItemValue *valueStr)
{
    if (valueStr != NULL)
    {
        free(valueStr->text);
        valueStr->text = NULL;
    }
}

/* -1: the file to compare against isn't open (eBridgeCompareError.NativeInvalidParams). */
int CourierDnpPerformComparison(int lFileId, char16 *pathToTheComparedFile, char16 *reportFilePath) { return no_file(); }

int CourierDnpSendFileUsingBlockTransfer(char *domain, char *subdomain, char *fileName, int *progress)
{
    return fail(BRIDGE_ERR_NO_REPLY, NULL);
}

int CourierDnpExtractFileUsingBlockTransfer(char *domain, char *subdomain, char *fileName, int *progress)
{
    return fail(BRIDGE_ERR_NO_REPLY, NULL);
}
