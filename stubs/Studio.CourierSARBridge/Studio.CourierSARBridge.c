/* Stand-in for Studio.CourierSARBridge.dll, the vendor's native settings-and-records bridge of the
   Courier driver (079 ACourierFileDll, called from 079 and from the transfer manager of 043),
   which can't be had here. It answers as the library does with no relay attached and no data
   model it can read: setting the paths, the link parameters and the callbacks, opening the link to
   a serial port and shutting down succeed; every call that asks the relay answers "no reply"
   (an Ethernet link too: the C32CS engine gets no reply there); the settings, event, record, PSL
   and measurement files of the vendor's formats can't be read or written, so no data model, file,
   event or record is listed. The model-number checks the code base describes are worked out
   (a Px40 model is "P?4...": 'P' first and '4' third; its issue is the two characters at index 11
   of a number longer than 14). */
#define BRIDGE_ERROR_LIST
#define BRIDGE_DATA_MODEL_LISTS
#include "courier_bridge.h"

static char16 *text_slot, *error_slot;
static int port_fd = -1;

static int no_reply(void)
{
    return fail(BRIDGE_ERR_NO_REPLY, NULL);
}

static int unreadable_utf16(const char16 *path)
{
    char *p = to_utf8(path);
    int code = unreadable_file(p);
    free(p);
    return code;
}

static char16 empty_text[1];

/* ---- set-up, errors and shut-down ---- */

char16 *CFWGetLastError(void)
{
    return (char16 *)kept_utf16(&error_slot, last_error);
}

char16 *CFWGetErrorText(int iError)
{
    return (char16 *)kept_utf16(&error_slot, bridge_error_text(iError));
}

int CFWSetGlobalOffline(char16 *pName, char16 *pValue)
{
    return set_value_utf16(pName, pValue);
}

int CFWSetGlobalOnline(char16 *pName, char16 *pValue)
{
    return set_value_utf16(pName, pValue);
}

int CFWSetUILanguage(char16 *wCultureName)
{
    return set_value_utf16((char16 *)u"UILanguage", wCultureName);
}

int CFWCheckC32CS(void)
{
    return BRIDGE_OK;
}

int CourierRequestDisconnect(void)
{
    if (port_fd >= 0)
        close(port_fd);
    port_fd = -1;
    return BRIDGE_OK;
}

int CFWShut(void)
{
    CourierRequestDisconnect();
    clear_values();
    clear_errors();
    return BRIDGE_OK;
}

char16 *CourierErrorListGetItemLogText(globalErrorListItem *item)
{
    return CourierErrorListGetItemText(item);
}

/* ---- the link to the relay ---- */

/* An Ethernet link or a modem gets no reply; a serial link opens its port, as the C32CS engine
   does, and the relay's silence shows at the first transaction. */
int CourierRequestConnect(void)
{
    char detail[300];
    CourierRequestDisconnect();
    if (strcmp(get_value("UseEthernet"), "1") == 0)
    {
        snprintf(detail, sizeof(detail), "(%s)", get_value("IPAddress"));
        return fail(BRIDGE_ERR_NO_REPLY, detail);
    }
    if (strcmp(get_value("UseModem"), "1") == 0)
        return no_reply();
    port_fd = open(get_value("COMPort"), O_RDWR | O_NOCTTY | O_NONBLOCK);
    if (port_fd < 0)
    {
        snprintf(detail, sizeof(detail), "(%s)", get_value("COMPort"));
        return fail(BRIDGE_ERR_PORT, detail);
    }
    return BRIDGE_OK;
}

uint8_t CourierCheckIfLastPortOpenedUsingSecureComm(void)
{
    return 0;
}

int CFWReadOnlineInfo(void) { return no_reply(); }
int CFWGetReadOnlyMode(void) { return no_reply(); }
int CFWExtractCSVersion(int *csVersion) { return no_reply(); }
int CFWFetchPasswordLevels(int *pLevels, int *pCurrentLevel) { return no_reply(); }
int CFWSetPasswordControl(int iLevel) { return no_reply(); }
int CFWSetPassword(int iLevel, char16 *wNewPassword) { return no_reply(); }
int CFWSetPasswordCyberSecurityBrickIntegrated(char16 *wNewPassword) { return no_reply(); }
int CFWSetPasswordForCSEd3(char16 *username, char16 *wNewPassword, int passwordDisabled) { return no_reply(); }
int CourierRequestResetPassword(void) { return no_reply(); }
int CourierRequestResetCyberSecurityBrickIntegratedPassword(void) { return no_reply(); }
int CFWSetDateTime(uint8_t uYear, uint8_t uMonth, uint8_t uDayOfMonth, uint8_t uHours, uint8_t uMinutes, uint8_t uSeconds, uint32_t uMilliseconds) { return no_reply(); }
int CFWSetSetAddress(uint8_t bNewAddress) { return no_reply(); }
int CFWReadActiveGroup(int *pGroupId) { return no_reply(); }
int CFWActivateGroup(int iGroupId) { return no_reply(); }
int CFWReadOnlineResetCells(char16 *wModelName, char16 *wDataModel) { return no_reply(); }
int CFWResetCell(int iRealCol, int iRealRow) { return no_reply(); }
int CourierGetBreakersStatus(int load) { return no_reply(); }
int CourierOpenBreakerByID(int breakerID, int *pProgress) { return no_reply(); }
int CourierCloseBreakerByID(int breakerID, int *pProgress) { return no_reply(); }
int CourierRequestGetMeasurementValues(int lFileId, int *pProgress, int *pCancel) { return no_reply(); }
int CFWExtractFullSettings(char16 *wFileName, char16 *wDataModel, int *pProgress, int *pCancel) { return no_reply(); }
int CFWExtractSettings(char16 *wFileName, char16 *wModelName, char16 *wModelIssue, char16 *wLanguage, char16 *wDataModel, int *pProgress, int *pCancel) { return no_reply(); }
int CFWSendSettings(char16 *wFileName, char16 *wDataModel, int *pProgress, int *pCancel) { return no_reply(); }
int CFWDownloadPSL(int iGroupNr, char16 *strReferenceID, char16 *wFileName, int *pProgress, int *pCancel) { return no_reply(); }
int CFWUploadPSL(char16 *wFileName, int nGroup, char16 *wReferenceId, int nCRC, int *pProgress, int *pCancel) { return no_reply(); }
int CFWDownloadDisturbances(int *pProgress, int *pCancel) { return no_reply(); }

/* A cell read leaves the value empty. */
typedef struct CourierValue
{
    int type;
    int size;
    uint8_t *data;
    char16 *text;
} CourierValue;

int CFWGetOnlineValue(int cellAddress, CourierValue *value, int reportErrors)
{
    if (value != NULL)
        memset(value, 0, sizeof(*value));
    return no_reply();
}

int CFWSetOnlineValue(int cellAddress, CourierValue *value, int reportErrors)
{
    return no_reply();
}

int CFWFreeValueStruct(CourierValue *value)
{
    if (value != NULL)
    {
        free(value->data);
        free(value->text);
        value->data = NULL;
        value->text = NULL;
        value->size = 0;
    }
    return BRIDGE_OK;
}

typedef struct CourierBreakerList
{
    int count;
    int *ids;
} CourierBreakerList;

int CourierGetBreakerList(CourierBreakerList *structBreakerList)
{
    if (structBreakerList != NULL)
    {
        structBreakerList->count = 0;
        structBreakerList->ids = NULL;
    }
    return no_reply();
}

void CourierReleaseBreakerListItems(CourierBreakerList *pBreakerList)
{
    if (pBreakerList != NULL)
    {
        free(pBreakerList->ids);
        pBreakerList->ids = NULL;
        pBreakerList->count = 0;
    }
}

char16 *CourierBreakerTextByID(int breakerID)
{
    no_file();
    return NULL;
}

/* The relay's details stay empty: nothing was read. */
char16 *CFWGetOnlineRelayDescription(void) { return empty_text; }
char16 *CFWGetOnlineRelayPlant(void) { return empty_text; }
char16 *CFWGetOnlineRelayModelName(void) { return empty_text; }
char16 *CFWGetOnlineRelayFirmware(void) { return empty_text; }
char16 *CFWGetOnlineRelaySerialNumber(void) { return empty_text; }
int CFWOnlineGroupsCount(void) { return 0; }
int CFWOnlineGroupId(int iIndex) { return no_file(); }
int CFWOnlineGroupName(char16 *dst, int iIndex) { return no_file(); }
int CFWGetResetableCellsCount(void) { return 0; }
int CFWGetResetableCell(int iResetableCellId, int *pRealCol, int *pRealRow, char16 *wCellName, char16 *wCellValue) { return no_file(); }

/* No modem is installed here. */
int CFWGetTAPIDevicesCount(void) { return 0; }
char *CFWModemGetName(int devIndex) { return NULL; }
uint8_t CFWModemIsConnectionEstablished(void) { return 0; }

/* ---- data models: none can be read ---- */

int CFWGetDeviceTypeName(char16 *dst, int dstSize, int iId, int eFileType) { return no_file(); }
char16 *CFWGetDeviceDataModelFullPath(int nModelIndex, int nLanguageIndex, int eFileType) { return NULL; }
char16 *CFWGetDeviceDataModelFullPathByModelName(char16 *wModelName, char16 *wModelIssue, char16 *wLanguage, char16 *wDataModel, int eFileType) { return NULL; }
char16 *CFWGetDeviceDataModelFullPathByModelNameWithoutScan(char16 *wModelName) { return NULL; }
char16 *CFWModelIssue(int iId, int eFileType) { return NULL; }

int CFWReadMeasurementCellsDatabase(void)
{
    return unreadable_file(get_value("CelDataModelsPath"));
}

/* ---- model numbers ---- */

static int is_px40(const char16 *m)
{
    return m != NULL && m[0] == 'P' && m[1] != 0 && m[2] == '4';
}

uint8_t CFWIsPx40Device(char16 *modelNumber)
{
    return (uint8_t)is_px40(modelNumber);
}

/* Which protocols and cards a model has is read from its data model: none is read here. */
uint8_t CFWIsIEC61850Protocol(char16 *modelNumber) { return 0; }
uint8_t CFWIsEthernetCALVITECCard(char16 *modelNumber) { return 0; }

char16 *CFWModelIssueFromModelNumber(char16 *wModelNumber)
{
    char issue[3] = "";
    size_t n = 0;
    while (wModelNumber != NULL && wModelNumber[n] != 0)
        n++;
    if (is_px40(wModelNumber) && n > 14 && wModelNumber[11] < 128 && wModelNumber[12] < 128)
    {
        issue[0] = (char)wModelNumber[11];
        issue[1] = (char)wModelNumber[12];
    }
    return (char16 *)kept_utf16(&text_slot, issue);
}

static int same_text(const char16 *a, const char16 *b)
{
    size_t i = 0;
    if (a == NULL || b == NULL)
        return a == b;
    for (; a[i] != 0 && a[i] == b[i]; i++)
        ;
    return a[i] == b[i];
}

/* 0 when the offline and online model (and issue) are the same. */
int CFWIsTypeMatch(char16 *wOfflineModel, char16 *wOnlineModel)
{
    return same_text(wOfflineModel, wOnlineModel) ? 0 : 1;
}

int CFWIsModelMatch(char16 *wOfflineModel, char16 *wOnlineModel)
{
    return same_text(wOfflineModel, wOnlineModel) ? 0 : 1;
}

int CFWIsIssueMatch(char16 *wOfflineModel, char16 *wOfflineIssue, char16 *wOnlineModel, char16 *wOnlineIssue)
{
    return same_text(wOfflineModel, wOnlineModel) && same_text(wOfflineIssue, wOnlineIssue) ? 0 : 1;
}

/* ---- settings files: none can be read or made, so no file identifier is ever open ---- */

int CFWLoadData(char16 *wFileName, char16 *wDataModel, int *pProgress) { return unreadable_utf16(wFileName); }
int CFWNewData(char16 *wModelName, char16 *wModelIssue, char16 *wLanguage, char16 *wDataModel, int *pProgress, int *pCancel) { return fail(BRIDGE_ERR_NO_DATA_MODEL, NULL); }
int CFWReadOfflineInfo(char16 *wFileName) { return unreadable_utf16(wFileName); }
char16 *CFWGetOfflineRelayModelName(void) { return empty_text; }
char16 *CFWGetLanguageFromFile(char16 *wFileName) { unreadable_utf16(wFileName); return NULL; }
int CFWCreatePslFile(char16 *wFilePath, char16 *wModelNumber, char16 *wDefaultFilePath) { return unreadable_utf16(wDefaultFilePath); }
int CFWReleaseData(int lFileId) { return no_file(); }
int CFWSaveFile(int lFileId, char16 *wNewFileName, int *pProgress, int *pCancel) { return no_file(); }
int CFWReloadFile(int lFileId) { return no_file(); }
int CFWCopyGroupTo(int lFileId, int iGroupId, int iDstGroupId) { return no_file(); }
char16 *CFWGetHeaderDescription(int lFileId) { no_file(); return NULL; }
int CFWSetHeaderDescription(int lFileId, char16 *wHeaderDescription) { return no_file(); }
int CFWGetGroupsCount(int lFileId) { return no_file(); }
int CFWGetColumnsCount(int lFileId, int iGroupId) { return no_file(); }
int CFWGetColumnCellsCount(int lFileId, int iGroupId, int iColumnId) { return no_file(); }
int CFWGetGroupNameLen(int lFileId, int iGroupId) { return no_file(); }
int CFWGetGroupName(char16 *dst, int lFileId, int iGroupId) { return no_file(); }
int CFWGetGroupFlag(int lFileId, int iGroupId, int iColumnId, int eFlagId) { return no_file(); }
int CFWGetColumnNameLen(int lFileId, int iGroupId, int iColumnId) { return no_file(); }
int CFWGetColumnName(char16 *dst, int lFileId, int iGroupId, int iColumnId) { return no_file(); }
int CFWGetSettingType(int lFileId, int iGroupId, int iColumnId, int iRowId) { return no_file(); }
int CFWGetSettingColumn(int lFileId, int iGroupId, int iColumnId, int iRowId) { return no_file(); }
int CFWGetSettingRow(int lFileId, int iGroupId, int iColumnId, int iRowId) { return no_file(); }
int CFWGetSettingNameLen(int lFileId, int iGroupId, int iColumnId, int iRowId) { return no_file(); }
int CFWGetSettingName(char16 *dst, int lFileId, int iGroupId, int iColumnId, int iRowId) { return no_file(); }
int CFWGetSettingValueLen(int lFileId, int iGroupId, int iColumnId, int iRowId, int valueId) { return no_file(); }
int CFWGetSettingValue(char16 *dst, int lFileId, int iGroupId, int iColumnId, int iRowId, int valueId) { return no_file(); }
int CFWGetSettingUnitLen(int lFileId, int iGroupId, int iColumnId, int iRowId, int valueId) { return no_file(); }
int CFWGetSettingUnit(char16 *dst, int lFileId, int iGroupId, int iColumnId, int iRowId, int valueId) { return no_file(); }
int CFWGetSettingFlag(int lFileId, int iGroupId, int iColumnId, int iRowId, int eFlagId) { return no_file(); }
int CFWGetSettingIdxStrsCount(int lFileId, int iGroupId, int iColumnId, int iRowId) { return no_file(); }
int CFWGetSettingIdxStringLen(int lFileId, int iGroupId, int iColumnId, int iRowId, int iStringId) { return no_file(); }
int CFWGetSettingIdxString(char16 *dst, int lFileId, int iGroupId, int iColumnId, int iRowId, int iStringId) { return no_file(); }
int CFWIsSettingExcluded(int lFileId, int iGroupId, int iColumnId, int iRowId) { return no_file(); }
int CFWSetSettingValue(char16 *value, int lFileId, int iGroupId, int iColumnId, int iRowId, int reloadRequired) { return no_file(); }
int CFWWriteOnlineValue(int lFileId, int iGroupId, int iColumnId, int iRowId) { return no_file(); }
int CFWSendLocations(int lFileId, void *locations, int *pProgress, int *pCancel) { return no_file(); }
int CFWExtractMenuCells(int lFileId, void *menuCells, int numberOfCells, int *pProgress, int *pCancel) { return no_file(); }

/* ---- events and disturbance records: none is held ---- */

int CFWLoadEvents(char16 *wFileName, int *pProgress, int *pCancel) { return unreadable_utf16(wFileName); }
int CFWSaveEvents(char16 *wFileName, int *pProgress) { return unreadable_utf16(wFileName); }
int CFWGetEventsCount(void) { return 0; }
int CFWGetEventNext(void) { return no_file(); }
int CFWGetEventStrLen(int iStrType) { return 0; }
int CFWGetEvent(int *pAddress, int *pColumn, int *pRow, int *pExtendendId, int *pExtensionType, char16 *wType, char16 *wTimeStamp, char16 *wDetails, char16 *wHeaderText, char16 *wModel, char16 *wPlantReference, char16 *wSystemDescription, int64_t *pUnixTime) { return no_file(); }
int CFWLoadDisturbances(char16 *wFileName, int *pProgress, int *pCancel) { return unreadable_utf16(wFileName); }
int CFWSaveDisturbances(char16 *wFileName, int *pProgress, int *pCancel) { return unreadable_utf16(wFileName); }
int CFWGetDisturbancesCount(void) { return 0; }
int CFWGetDisturbanceNext(void) { return no_file(); }
int CFWGetDisturbanceStrLen(int iStrType) { return 0; }
int CFWGetDisturbance(int *pID, char16 *wTimeStamp, int *isCompressed) { return no_file(); }

int CFWSaveOneDisturbance(int iIndex, int iComTradeFormat, char16 *wFileName, int *pProgress, int *pCancel, int iExtract)
{
    return iExtract ? no_reply() : no_file();
}

/* ---- measurement files ---- */

int CFWCloseMeasurementFile(int lFileId) { return BRIDGE_OK; }
int CFWGetMeasurementCellsCount(int lFileId) { return no_file(); }
int CFWGetMeasurementCellColumn(int lFileId, int nIndex) { return no_file(); }
int CFWGetMeasurementCellRow(int lFileId, int nIndex) { return no_file(); }
char *CFWGetMeasurementCellName(int lFileId, int nIndex) { return NULL; }
char *CFWGetMeasurementCellValue(int lFileId, int nIndex) { return NULL; }
