/* Stand-in for the native IEC 60870-5-103 bridge studio.iec103bridge.dll (042's AIec103FileDll),
   as it answers with no relay attached: set-up, path and shut-down calls keep what they are given
   and succeed; every call that talks to the relay (connection, online reads and writes, logs,
   disturbance records, data models, S30 stations, cyber security) reports "no connection"
   (IEC103_ERR_NO_CONNECTION) and puts its reason into the global error list. A settings file is
   held by its path (the shadow of the .NET driver: selection and record handles), but its
   contents, the data models and the print, ICD, MCL, SFD and COMTRADE files are formats of the
   maker that the code base doesn't describe: calls that read or write them answer as for a file
   the library can't read (IEC103_ERR_INVALID_FILE). The data model file of a series and model is
   found by its name in the data model folder, as 103's managed bridge finds it. The error codes
   are those of 103's Parameters (IEC103_ERR_*). */
#include <dirent.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <ctype.h>
#include <unistd.h>

#define IEC103_OK 0
#define IEC103_ERR_NOT_INITIALIZED -1
#define IEC103_ERR_INVALID_FILE_ID -2
#define IEC103_ERR_INVALID_PARAMETER -3
#define IEC103_ERR_NOT_AVAILABLE -9
#define IEC103_ERR_INVALID_FILE -11
#define IEC103_ERR_NO_CONNECTION -13
#define IEC103_ERR_DM_DOES_NOT_EXIST -201

#define DMODREV 2
#define MAX_FILES 64
#define MAX_ERRORS 32
#define PATHLEN 1024

typedef int BOOL32;            /* a C# bool argument or result: 4 bytes */
typedef unsigned char BOOL8;   /* what a C# bool* points at: 1 byte */

/* A record of a file, addressed by its record number (Iec103SettingId). */
typedef struct SettingId
{
    int fileId;
    int recNum;
    struct SettingId *next;
} SettingId;

/* A settings file the bridge holds: its path (or the data model of a new file), the selection
   the .NET driver copies into it and the user comment set on it. */
typedef struct
{
    int used;
    char path[PATHLEN];
    char *comment;
    int *selectedRecs;
    int selectedRecCount;
    SettingId *ids;
} File;

/* The disturbance records of a file as read from the device (none: no relay). */
typedef struct
{
    int fileId;
    int listRead;
} EventSurvey;

static int g_initialized;
static char g_dmDir[PATHLEN], g_logDir[PATHLEN], g_workDir[PATHLEN], g_externalDm[PATHLEN];
static char g_serialPort[64], g_ipAddress[64];
static unsigned g_iedPort;
static int g_commType;   /* 0 serial, 1 Ethernet, 2 modem, 3 S30 serial, 4 S30 modem */
static File g_files[MAX_FILES + 1];
static char *g_errors[MAX_ERRORS];
static int g_errorCount;
static char g_modelFileName[PATHLEN], g_expectedName[64];

static void copy_path(char *dst, const char *src)
{
    int i;
    if (src == NULL)
    {
        dst[0] = '\0';
        return;
    }
    for (i = 0; src[i] != '\0' && i < PATHLEN - 1; i++)
        dst[i] = (src[i] == '\\') ? '/' : src[i];
    dst[i] = '\0';
}

static void add_error(const char *format, ...)
{
    char text[512];
    va_list args;
    if (g_errorCount == MAX_ERRORS) return;
    va_start(args, format);
    vsnprintf(text, sizeof(text), format, args);
    va_end(args);
    g_errors[g_errorCount++] = strdup(text);
}

/* A call that needs the relay: with none attached the link can't be made. */
static int no_relay(const char *call)
{
    const char *how[] = { "serial port %s", "Ethernet address %s", "modem", "S30 serial port %s", "S30 modem" };
    char where[128];
    snprintf(where, sizeof(where), how[g_commType], g_commType == 1 ? g_ipAddress : g_serialPort);
    if (g_commType == 1)
        snprintf(where + strlen(where), sizeof(where) - strlen(where), ":%u", g_iedPort);
    add_error("%s: no device answers on the %s.", call, where);
    return IEC103_ERR_NO_CONNECTION;
}

static int cant_read(const char *call, const char *path)
{
    add_error("%s: the file '%s' can't be read.", call, path ? path : "");
    return IEC103_ERR_INVALID_FILE;
}

static File *file_of(int id)
{
    return (id > 0 && id <= MAX_FILES && g_files[id].used) ? &g_files[id] : NULL;
}

static int open_file(const char *path)
{
    int id;
    for (id = 1; id <= MAX_FILES; id++)
    {
        if (!g_files[id].used)
        {
            memset(&g_files[id], 0, sizeof(File));
            g_files[id].used = 1;
            copy_path(g_files[id].path, path);
            return id;
        }
    }
    return IEC103_ERR_NOT_AVAILABLE;
}

static void release_file(File *f)
{
    while (f->ids != NULL)
    {
        SettingId *next = f->ids->next;
        free(f->ids);
        f->ids = next;
    }
    free(f->comment);
    free(f->selectedRecs);
    f->used = 0;
}

/* ---- set-up, paths and shut-down ---- */

int Iec103Init(const char *strDMsDir, const char *strProgDir, const char *strLogDir, const char *strDataDir, const char *strDocDir,
               const char *strWorkDir, const char *strResLanguage, const char *strDmLanguage, void *mainWindowHandle)
{
    copy_path(g_dmDir, strDMsDir);
    copy_path(g_logDir, strLogDir);
    copy_path(g_workDir, strWorkDir);
    g_initialized = 1;
    return IEC103_OK;
}

int Iec103InitCSFacade(void) { return g_initialized ? IEC103_OK : IEC103_ERR_NOT_INITIALIZED; }

int Iec103ShutBridge(void)
{
    int id;
    for (id = 1; id <= MAX_FILES; id++)
        if (g_files[id].used) release_file(&g_files[id]);
    g_initialized = 0;
    return IEC103_OK;
}

int Iec103SetUILanguage(int langId) { return IEC103_OK; }
int Iec103SetLanguage(int language) { return IEC103_OK; }
void Iec103SetSilentMode(BOOL32 silentMode) { }
void Iec103SetMessageBoxCallback_P6MSG_M_BOOTLADER(void *callback) { }
void Iec103SetMessageBoxCallback_P6MSG_Q_ANLAUF(void *callback) { }
void Iec103SetIndicateActiveModemConnDisconnectedCallback(void *callback) { }
void Iec103SetExternalDatamodelPath(const char *path) { copy_path(g_externalDm, path); }
int Iec103SetTelegramDirectory(const char *dir) { return IEC103_OK; }
int Iec103SetIEDTelegramDirectory(const char *dir) { return IEC103_OK; }
void Iec103S30SetProgressPtr(int *progressPtr) { }
void Iec103S30SetCancelPtr(int *cancelPtr) { }

/* The library's own message texts are not in the code base: each asked-for text is left empty. */
int Iec103GetTranslations(unsigned *requiredIds, char **translationsTable, int size, int maxStringSize)
{
    int i;
    for (i = 0; i < size; i++)
        if (translationsTable[i] != NULL && maxStringSize > 0) translationsTable[i][0] = '\0';
    return IEC103_OK;
}

static int get_string(char *buff, int length, const char *value)
{
    if (buff == NULL || length <= 0) return IEC103_ERR_INVALID_PARAMETER;
    strncpy(buff, value, length - 1);
    buff[length - 1] = '\0';
    return IEC103_OK;
}

int Iec103GetDataModelDir(char *buff, int length) { return get_string(buff, length, g_dmDir); }
int Iec103GetLogDir(char *buff, int length) { return get_string(buff, length, g_logDir); }
/* No telegrams are exchanged, so no log file is written. */
int Iec103GetLogFileName(char *buff, int length) { return get_string(buff, length, ""); }

int Iec103GetGlobalErrorListCount(void) { return g_errorCount; }

void Iec103ClearGlobalErrorList(void)
{
    while (g_errorCount > 0) free(g_errors[--g_errorCount]);
}

const char *Iec103GetGlobalErrorListItemText(int idx)
{
    return (idx >= 0 && idx < g_errorCount) ? g_errors[idx] : NULL;
}

/* ---- connection parameters ---- */

int Iec103SetGlobalSerialPortPc(const char *port) { snprintf(g_serialPort, sizeof(g_serialPort), "%s", port ? port : ""); return IEC103_OK; }
int Iec103SetGlobalIPAddress(const char *address) { snprintf(g_ipAddress, sizeof(g_ipAddress), "%s", address ? address : ""); return IEC103_OK; }
int Iec103SetGlobalIEDPort(unsigned port) { g_iedPort = port; return IEC103_OK; }
int Iec103SetGlobalBaudRate(unsigned baudRate) { return IEC103_OK; }
int Iec103SetGlobalParity(const char *parity) { return IEC103_OK; }
int Iec103SetActivateRTS(BOOL32 value) { return IEC103_OK; }
int Iec103SetActivateDTR(BOOL32 value) { return IEC103_OK; }
int Iec103SetGlobalDataBits(unsigned dataBits) { return IEC103_OK; }
int Iec103SetGlobalStationAddress(unsigned address) { return IEC103_OK; }
int Iec103SetGlobalDeviceAddress(unsigned address) { return IEC103_OK; }
int Iec103SetGlobalResponseTime(unsigned responseTime) { return IEC103_OK; }
int Iec103SetGlobalIEDAddress(unsigned address) { return IEC103_OK; }
int Iec103SetGlobalModem(unsigned modemIndex) { return IEC103_OK; }
int Iec103SetGlobalCountryCode(unsigned countryCode) { return IEC103_OK; }
int Iec103SetGlobalAreaCode(unsigned areaCode) { return IEC103_OK; }
int Iec103SetGlobalPhoneNumber(const char *phoneNumber) { return IEC103_OK; }
int Iec103SetGlobalUseCountryAndAreaCode(BOOL32 value) { return IEC103_OK; }
int Iec103SetKeepConnection(BOOL32 keep) { return IEC103_OK; }
int Iec103SetS30Username(const char *name) { return IEC103_OK; }
int Iec103SetS30Password(const char *password) { return IEC103_OK; }
int Iec103SetSerialComm(void) { g_commType = 0; return IEC103_OK; }
int Iec103SetEthernetComm(void) { g_commType = 1; return IEC103_OK; }
int Iec103SetSerialCommViaModem(void) { g_commType = 2; return IEC103_OK; }
int Iec103SetS30SerialComm(void) { g_commType = 3; return IEC103_OK; }
int Iec103SetS30ModemComm(void) { g_commType = 4; return IEC103_OK; }

/* No TAPI modem is installed here. */
int Iec103GetTAPIDevicesCount(void) { return 0; }
const char *Iec103ModemGetName(int devIndex) { return NULL; }
int Iec103ModemGetBaudRate(void) { return 0; }
BOOL32 Iec103ModemIsConnectionEstablished(void) { return 0; }
int Iec103ModemHangUp(void) { return IEC103_OK; }
int Iec103CloseConnection(void) { return IEC103_OK; }
void Iec103S30Disconnect(void) { }
BOOL32 Iec103CheckIfLastPortOpenedUsingSecureComm(void) { return 0; }
void *Iec103GetConnectionTunnelHandle(void) { return NULL; }

/* ---- calls that need the relay ---- */

int Iec103OpenConnection(void) { return no_relay("Open connection"); }
int Iec103ModemDial(void) { return no_relay("Dial"); }
int Iec103S30Connect(void) { return no_relay("S30 connect"); }
int Iec103S30CheckConnection(void) { return no_relay("S30 check connection"); }

int Iec103CheckConnection(int *deviceConnectedPtr, BOOL8 *canceled)
{
    if (deviceConnectedPtr != NULL) *deviceConnectedPtr = 0;
    return no_relay("Check connection");
}

int Iec103ReadOnlineModel(const char *outFolder, int *pProgress, int *pCancel) { return no_relay("Read data model"); }
int Iec103WriteOnlineModel(int eForceSend, int *pProgress) { return no_relay("Send data model"); }
int Iec103WriteOnlineModelC(int eForceSend, const char *filePath, int *pProgress) { return no_relay("Send data model"); }
int Iec103ReadOnlineFullC(int lFileId, int *pProgress, int *pCancel) { return no_relay("Extract settings"); }
int Iec103ReadOnlineGroup(int lFileId, unsigned uGroupId, int *pProgress) { return no_relay("Extract settings group"); }
int Iec103ReadOnlineSelectedSettingsC(int lFileId, int *pProgress, int *pCancel) { return no_relay("Extract settings"); }
int Iec103WriteOnlineC(int lFileId, int *pProgress, int *pCancel, BOOL32 transmitAllSettings) { return no_relay("Send settings"); }
int Iec103WriteOnlineGroup(int lFileId, unsigned uGroupId, int *pProgress) { return no_relay("Send settings group"); }
int Iec103WriteOnlineSelectedSettingsC(int lFileId, int *pProgress, int *pCancel) { return no_relay("Send settings"); }
int Iec103CyclicReadout(int lFileId) { return no_relay("Cyclic readout"); }
int Iec103StartTransmision(int lFileId) { return no_relay("Start transmission"); }
int Iec103StopTransmision(int lFileId) { return IEC103_OK; }
int Iec103ReadoutSetting(int lFileId, SettingId *settingId) { return no_relay("Readout"); }
int Iec103SendBtcFile(const char *strFileName, int dataType, int *pProgress) { return no_relay("Send BTC file"); }
int Iec103GetDeviceDModDate(char *pValue) { return no_relay("Read data model date"); }
int Iec103SetDeviceDate(int dateLong) { return no_relay("Set device date"); }
int Iec103SetDeviceTime(int timeLong) { return no_relay("Set device time"); }
int Iec103UpdateOnlineDVInformation(int *pProgress, int *pCancel) { return no_relay("Update design version"); }
int Iec103LogOnlineDVInformation(int *pProgress, int *pCancel, const char *out, const char *version) { return no_relay("Log design version"); }

int Iec103GetOnlineCellValueOptimal(int iIdx, char **pValue)
{
    if (pValue != NULL) *pValue = NULL;
    return no_relay("Read cell");
}

int Iec103GetOnlineCellValueDeviceLocation(char **ppStrLocation)
{
    if (ppStrLocation != NULL) *ppStrLocation = NULL;
    return no_relay("Read device location");
}

static int no_relay_flag(const char *call, BOOL8 *flag)
{
    if (flag != NULL) *flag = 0;
    return no_relay(call);
}

static int no_relay_value(const char *call, int *value)
{
    if (value != NULL) *value = 0;
    return no_relay(call);
}

int Iec103ReadOnlineCSVersion(int *refCSVersion) { return no_relay_value("Read security version", refCSVersion); }
int Iec103ReadAuthenticationMode(int *mode) { return no_relay_value("Read authentication mode", mode); }
int Iec103SendOnlineLogoutCSDevice(void) { return no_relay("Log off"); }
int Iec103DetermineCSSATSupported(BOOL8 *isSATSupported) { return no_relay_flag("Read security support", isSATSupported); }
int Iec103CSChangePassword(const char *newPassword, BOOL32 defaultPasswordAllowed) { return no_relay("Change password"); }
BOOL32 Iec103CheckOnlineWhetherMCLIsSupported(void) { no_relay("Read MCL support"); return 0; }
int Iec103CheckIfGeneralEnableUserIsEnabled(BOOL8 *enabled) { return no_relay_flag("Read user settings", enabled); }
int Iec103CheckIfIecFunctionGroupIsEnabled(BOOL8 *enabled) { return no_relay_flag("Read function group", enabled); }

/* Logs and records kept in the device. */
int Iec103CheckOperatingDataLogAvailability(int lFileId, int *pAvailable) { return no_relay_value("Operating data log", pAvailable); }
int Iec103CheckMonitoringSignalLogAvailability(int lFileId, int *pAvailable) { return no_relay_value("Monitoring signal log", pAvailable); }
int Iec103CheckDiagnosticLogAvailability(int lFileId, int *pAvailable) { return no_relay_value("Diagnostic log", pAvailable); }
int Iec103CheckOverloadRecordingAvailability(int lFileId, int *pAvailable) { return no_relay_value("Overload recording", pAvailable); }
int Iec103CheckGroundFaultRecordingAvailability(int lFileId, int *pAvailable) { return no_relay_value("Ground fault recording", pAvailable); }
int Iec103SaveOperatingDataLogsC(int lFileId, const char *f, const char *c, int *pProgress, int *pCancel, const char *serial) { return no_relay("Operating data log"); }
int Iec103SaveMonitoringSignalLogsC(int lFileId, const char *f, const char *c, int *pProgress, int *pCancel, const char *serial) { return no_relay("Monitoring signal log"); }
int Iec103SaveDiagnosticLogsC(int lFileId, const char *f, const char *c, int *pProgress, int *pCancel, const char *serial) { return no_relay("Diagnostic log"); }
int Iec103StartOverloadRecordingGui(int lFileId, const char *strOutputFile) { return no_relay("Overload recording"); }
int Iec103StartGroundFaultRecordingGui(int lFileId, const char *strOutputFile) { return no_relay("Ground fault recording"); }

static int listen_transfer(const char *call, void **pRet)
{
    if (pRet != NULL) *pRet = NULL;
    return no_relay(call);
}

int Iec103CreateOverloadListenTransfer(int lFileId, void **pRet, int *pProgress, int *pCancel) { return listen_transfer("Overload recording", pRet); }
int Iec103CreateGroundFaultListenTransfer(int lFileId, void **pRet, int *pProgress, int *pCancel) { return listen_transfer("Ground fault recording", pRet); }
void Iec103DestroyListenTransfer(void *pListenTransfer) { }
int Iec103GetLogsCount(void *pListenTransfer) { return 0; }
int Iec103GetLogInfo(void *pListenTransfer, int idx, int *iNr, char *szInfo, int maxInfo) { return IEC103_ERR_NOT_AVAILABLE; }

/* Disturbance records: the survey belongs to a file; its list comes from the device. */
int Iec103CreateEventSurvey(int lFileId, void **pRef)
{
    EventSurvey *survey;
    if (pRef == NULL) return IEC103_ERR_INVALID_PARAMETER;
    *pRef = NULL;
    if (file_of(lFileId) == NULL) return IEC103_ERR_INVALID_FILE_ID;
    survey = calloc(1, sizeof(EventSurvey));
    survey->fileId = lFileId;
    *pRef = survey;
    return IEC103_OK;
}

void Iec103DestroyEventSurvey(void *pEventSurvey) { free(pEventSurvey); }
int Iec103GetDisturbancesList(void *pEventSurvey) { return no_relay("Read disturbance records"); }
int Iec103GetDisturbancesCount(void *pEventSurvey) { return 0; }

int Iec103GetDisturbancInfo(void *pEventSurvey, int idx, int *iNr, char *szInfo, int maxInfo, unsigned short *usStatus)
{
    return IEC103_ERR_NOT_AVAILABLE;
}

int Iec103WriteSingleDR(void *pEventSurvey, int idx, const char *fName, int format, const char *userComment, int *pProgress, int *pCancel)
{
    return no_relay("Extract disturbance record");
}

/* S30 stations: their directory and file lists come from the station. */
int Iec103S30RetrieveDirStructFile(void) { return no_relay("S30 read stations"); }
int Iec103S30RetrieveFilesStructFile(const char *folder, const char *name, const char *date, BOOL32 onlyDistRecs) { return no_relay("S30 read files"); }
int Iec103S30ParseStationsFromDirStructFile(void) { return IEC103_ERR_NOT_AVAILABLE; }
int Iec103S30ParseFilesFromDataStructFile(BOOL32 onlyDistRecs) { return IEC103_ERR_NOT_AVAILABLE; }
int Iec103S30GetStationsCount(void) { return 0; }
const char *Iec103S30GetStationName(int index) { return NULL; }
const char *Iec103S30GetStationFeldName(int index) { return NULL; }
int Iec103S30GetFilesCount(void) { return 0; }
const char *Iec103S30GetFileName(int index) { return NULL; }
const char *Iec103S30GetFileStfNr(int index) { return NULL; }
const char *Iec103S30GetFileDate(int index) { return NULL; }
const char *Iec103S30GetFileTime(int index) { return NULL; }
int Iec103S30CreateProt(BOOL32 bFormatExcel) { return IEC103_ERR_NOT_AVAILABLE; }
int Iec103S30ChangeDir(const char *strPath) { return no_relay("S30 change folder"); }
int Iec103S30DeleteFile(const char *strRemoteFilePath) { return no_relay("S30 delete file"); }
int Iec103S30ExtractFile(const char *remote, const char *target, BOOL32 toComtrade, const char *date, const char *time) { return no_relay("S30 extract file"); }

/* The library's own dialogs (data model text replacement) are not here. */
int Iec103StartReplaceTextGui(const char *strDataModelFile) { return IEC103_ERR_NOT_AVAILABLE; }
int Iec103IsReplaceTextGuiStarted(void) { return 0; }

/* ---- data model names ---- */

static int char_to_number(char ch)
{
    if (!isalnum((unsigned char)ch)) return -1;
    ch = tolower((unsigned char)ch);
    return ch > 96 ? ch - 87 : ch - 48;
}

/* The device name of a data model file name ("gabcde1r.012" is "AB CDE - 012", "gaxcde1r.012" is
   "ACDE - 012"), as 103's CP6SettingsDoc.makeDModToDeviceName gives it; 0 or -1. */
static int dmod_to_device_name(const char *fileName, char *name)
{
    char d[13];
    int i, number;
    if (strlen(fileName) != 12) return -1;
    for (i = 0; i < 12; i++) d[i] = tolower((unsigned char)fileName[i]);
    d[12] = '\0';
    if (d[0] != 'g' || char_to_number(d[7]) != DMODREV || d[8] != '.') return -1;
    if (!isdigit((unsigned char)d[9]) || !isdigit((unsigned char)d[10]) || !isdigit((unsigned char)d[11])) return -1;
    number = atoi(d + 9);
    if (number < 1 || number > 999) return -1;
    if (d[2] != 'x')
        sprintf(name, "%c%c %c%c%c - %s", d[1], d[2], d[3], d[4], d[5], d + 9);
    else
        sprintf(name, "%c%c%c%c - %s", d[1], d[3], d[4], d[5], d + 9);
    for (i = 0; name[i] != '\0'; i++) name[i] = toupper((unsigned char)name[i]);
    return 0;
}

/* The data model file of a series and model in the data model folder: the first such file, in
   name order. (A file is chosen by its language through the library's own language names, which
   are not in the code base; as in 103's lookup, the first file of the model is taken then.) */
const char *Iec103GetModelFileName(const char *strSeriesName, const char *strModelName, const char *strLanguageName)
{
    struct dirent **entries;
    char wanted[128], name[32];
    int i, count;
    const char *found = NULL;
    if (strSeriesName == NULL || strModelName == NULL) return NULL;
    snprintf(wanted, sizeof(wanted), "%s - %s", strSeriesName, strModelName);
    count = scandir(g_dmDir, &entries, NULL, alphasort);
    for (i = 0; i < count; i++)
    {
        if (found == NULL && tolower((unsigned char)entries[i]->d_name[0]) == 'g'
            && dmod_to_device_name(entries[i]->d_name, name) == 0 && strcmp(name, wanted) == 0)
        {
            snprintf(g_modelFileName, sizeof(g_modelFileName), "%s", entries[i]->d_name);
            found = g_modelFileName;
        }
        free(entries[i]);
    }
    if (count >= 0) free(entries);
    return found;
}

/* The data model file name a device name ("P139 - 656") expects, the reverse of the naming
   above; the language letter (index 6) is left '0' (the callers match any). */
const char *Iec103ExpectedDataModelFilename(const char *szDeviceName)
{
    const char *dash;
    char series[16];
    size_t n;
    int i;
    if (szDeviceName == NULL || (dash = strstr(szDeviceName, " - ")) == NULL) return NULL;
    n = dash - szDeviceName;
    if (strlen(dash + 3) != 3 || n >= sizeof(series)) return NULL;
    memcpy(series, szDeviceName, n);
    series[n] = '\0';
    if (n == 4)
        snprintf(g_expectedName, sizeof(g_expectedName), "g%cx%c%c%c0%d.%s", series[0], series[1], series[2], series[3], DMODREV, dash + 3);
    else if (n == 6 && series[2] == ' ')
        snprintf(g_expectedName, sizeof(g_expectedName), "g%c%c%c%c%c0%d.%s", series[0], series[1], series[3], series[4], series[5], DMODREV, dash + 3);
    else
        return NULL;
    for (i = 0; g_expectedName[i] != '\0'; i++) g_expectedName[i] = tolower((unsigned char)g_expectedName[i]);
    return g_expectedName;
}

/* ---- settings files ---- */

static int load(const char *call, const char *strFileName)
{
    char path[PATHLEN];
    if (!g_initialized) return IEC103_ERR_NOT_INITIALIZED;
    copy_path(path, strFileName);
    if (path[0] == '\0' || access(path, R_OK) != 0) return cant_read(call, path);
    return open_file(path);
}

int Iec103LoadFile(const char *strFileName, int *pProgress) { return load("Load file", strFileName); }
int Iec103LoadFileC(const char *strFileName, int *pProgress, int *pCancel) { return load("Load file", strFileName); }
int Iec103LoadFileCForceLang(const char *strFileName, int *pProgress, int *pCancel, int countryCode) { return load("Load file", strFileName); }
int Iec103LoadFileCForceDM(const char *strFileName, int *pProgress, int *pCancel, const char *dataModelPath) { return load("Load file", strFileName); }

/* A new file of a data model: the external data model when one is set, else the model's file in
   the data model folder. */
int Iec103NewFile2C(const char *strSeriesName, const char *strModelName, const char *strLanguageName, int *pProgress, int *pCancel)
{
    char model[PATHLEN + 64];
    const char *name;
    if (!g_initialized) return IEC103_ERR_NOT_INITIALIZED;
    if (g_externalDm[0] != '\0')
        snprintf(model, sizeof(model), "%s", g_externalDm);
    else if ((name = Iec103GetModelFileName(strSeriesName, strModelName, strLanguageName)) != NULL)
        snprintf(model, sizeof(model), "%s/%s", g_dmDir, name);
    else
        model[0] = '\0';
    if (model[0] == '\0' || access(model, R_OK) != 0)
    {
        add_error("New file: no data model for %s - %s.", strSeriesName ? strSeriesName : "", strModelName ? strModelName : "");
        return IEC103_ERR_DM_DOES_NOT_EXIST;
    }
    return open_file(model);
}

int Iec103ReleaseData(int lFileId)
{
    File *f = file_of(lFileId);
    if (f == NULL) return IEC103_ERR_INVALID_FILE_ID;
    release_file(f);
    return IEC103_OK;
}

int Iec103GetGroups(int lFileId, void **descListPtr)
{
    File *f = file_of(lFileId);
    if (descListPtr != NULL) *descListPtr = NULL;
    if (f == NULL) return IEC103_ERR_INVALID_FILE_ID;
    return cant_read("Settings groups", f->path);
}

int Iec103GetSettingId(int lFileId, unsigned uGroupId, unsigned uSettingIdx, SettingId **settingIdPtr)
{
    File *f = file_of(lFileId);
    if (settingIdPtr != NULL) *settingIdPtr = NULL;
    if (f == NULL) return IEC103_ERR_INVALID_FILE_ID;
    return cant_read("Settings group", f->path);
}

/* A record of the file, by its number. */
int Iec103GetSettingIdByRecNum(int lFileId, int mp, SettingId **settingIdPtr)
{
    File *f = file_of(lFileId);
    SettingId *id;
    if (settingIdPtr == NULL) return IEC103_ERR_INVALID_PARAMETER;
    *settingIdPtr = NULL;
    if (f == NULL) return IEC103_ERR_INVALID_FILE_ID;
    for (id = f->ids; id != NULL; id = id->next)
        if (id->recNum == mp) break;
    if (id == NULL)
    {
        id = calloc(1, sizeof(SettingId));
        id->fileId = lFileId;
        id->recNum = mp;
        id->next = f->ids;
        f->ids = id;
    }
    *settingIdPtr = id;
    return IEC103_OK;
}

int Iec103ClearSettingsSelection(int lFileId)
{
    File *f = file_of(lFileId);
    if (f == NULL) return IEC103_ERR_INVALID_FILE_ID;
    f->selectedRecCount = 0;
    return IEC103_OK;
}

int Iec103SetSelectedSetting(int lFileId, SettingId *settingId)
{
    File *f = file_of(lFileId);
    if (f == NULL) return IEC103_ERR_INVALID_FILE_ID;
    if (settingId == NULL || settingId->fileId != lFileId) return IEC103_ERR_INVALID_PARAMETER;
    f->selectedRecs = realloc(f->selectedRecs, (f->selectedRecCount + 1) * sizeof(int));
    f->selectedRecs[f->selectedRecCount++] = settingId->recNum;
    return IEC103_OK;
}

/* The records of a group come from the data model. */
int Iec103SetSelectedSettingGroup(int lFileId, unsigned uGroupId, BOOL32 bClearBefore)
{
    File *f = file_of(lFileId);
    if (f == NULL) return IEC103_ERR_INVALID_FILE_ID;
    return cant_read("Select group", f->path);
}

/* A value the library reads from the file's contents. (The managed side hands a managed object
   here, which native code can't read or fill either.) */
int Iec103GetSettingValueStruct(SettingId *settingId, void **valueSink)
{
    if (valueSink != NULL) *valueSink = NULL;
    if (settingId == NULL || file_of(settingId->fileId) == NULL) return IEC103_ERR_INVALID_PARAMETER;
    return cant_read("Setting value", file_of(settingId->fileId)->path);
}

int Iec103SetSettingValueStruct(SettingId *settingId, void *value, BOOL32 forceSet)
{
    if (settingId == NULL || file_of(settingId->fileId) == NULL) return IEC103_ERR_INVALID_PARAMETER;
    return IEC103_OK;
}

void Iec103FreeSettingValueStruct(void *valueSink) { }

BOOL32 Iec103IsValueDef(int lFileId, int recNum) { return 0; }
int Iec103WasKommprotLogGenerated(int lFileId, BOOL8 *generated)
{
    if (generated != NULL) *generated = 0;
    return file_of(lFileId) != NULL ? IEC103_OK : IEC103_ERR_INVALID_FILE_ID;
}

int Iec103SetUserComment(int lFileId, const char *strComment)
{
    File *f = file_of(lFileId);
    if (f == NULL) return IEC103_ERR_INVALID_FILE_ID;
    free(f->comment);
    f->comment = strdup(strComment ? strComment : "");
    return IEC103_OK;
}

int Iec103GetUserComment(int lFileId, char **strCommentPtr)
{
    File *f = file_of(lFileId);
    if (strCommentPtr != NULL) *strCommentPtr = NULL;
    if (f == NULL) return IEC103_ERR_INVALID_FILE_ID;
    if (f->comment == NULL) return cant_read("User comment", f->path);
    *strCommentPtr = f->comment;
    return IEC103_OK;
}

static int file_cant_read(const char *call, int lFileId)
{
    File *f = file_of(lFileId);
    if (f == NULL) return IEC103_ERR_INVALID_FILE_ID;
    return cant_read(call, f->path);
}

int Iec103SaveFileC(int lFileId, const char *strFileName, int *pProgress, int *pCancel) { return file_cant_read("Save file", lFileId); }
int Iec103Dump(int lFileId, const char *strFileName, const char *userNotes) { return file_cant_read("Print file", lFileId); }
int Iec103SubSetCopy(int lFileId, int wSource, int wTarget) { return file_cant_read("Copy subset", lFileId); }
int Iec103MCLImportFile(int lFileId, const char *strFileName, int *pProgress) { return file_cant_read("Import MCL", lFileId); }
int Iec103ICDExportFile(int lFileId, const char *modelFileName, const char *strFileName, int *pProgress, BOOL32 bConf) { return file_cant_read("Export ICD", lFileId); }

int Iec103ICDExportGetModelTemplateList(int lFileId, void *templSink) { return file_cant_read("ICD templates", lFileId); }
void Iec103ICDExportDestroyTemplateList(void *templs) { }

int Iec103ConvertSettings(const char *inFile, const char *outFile, const char *outDataModelFile)
{
    char path[PATHLEN];
    copy_path(path, inFile);
    return cant_read("Convert settings file", path);
}

int Iec103Convert2Comtrade(const char *sfd, const char *cfg, const char *dmodDir, int datType, int comtradeType, int language)
{
    char path[PATHLEN];
    copy_path(path, sfd);
    return cant_read("Convert to COMTRADE", path);
}

int Iec103GetModelIdFromFileHeader(const char *filePath, char *buffer)
{
    char path[PATHLEN];
    if (buffer != NULL) buffer[0] = '\0';
    copy_path(path, filePath);
    return cant_read("File header", path);
}

int Iec103GetDataModelDate(const char *strExternalDModPath, const char *strDataModelName, char *pValue)
{
    if (pValue != NULL) pValue[0] = '\0';
    return cant_read("Data model date", strDataModelName);
}

/* ---- design version: read from the device into a file's data; none here ---- */

int Iec103LoadDVInformation(int lFileId) { return file_cant_read("Design version", lFileId); }
BOOL32 Iec103IsDVSupported(int lFileId) { return 0; }
int Iec103DeleteDVInformation(void) { return IEC103_OK; }
int Iec103GetDVMPIndexVecEntriesCount(void) { return 0; }
int Iec103GetDVMPIndexVecEntry(int index) { return IEC103_ERR_NOT_AVAILABLE; }
int Iec103GetDVEntriesCount(void) { return 0; }
const char *Iec103GetDVEntryDescription(int iIndex) { return NULL; }
const char *Iec103GetDVEntryCompsFitted(int iIndex) { return NULL; }
int Iec103GetDVDefEntriesCount(void) { return 0; }
const char *Iec103GetDVDefEntryText(int iIndex) { return NULL; }
int Iec103GetDVDefEntryRecNum(int iIndex) { return IEC103_ERR_NOT_AVAILABLE; }
BOOL32 Iec103IsDVDefEntryChecked(int iIndex) { return 0; }
void Iec103SetDVDefEntryChecked(int iIndex, BOOL32 bNewValue) { }
void Iec103LoadDVEntryDialogEditData(int iIndex) { }
int Iec103GetDVEditEntryIndex(void) { return IEC103_ERR_NOT_AVAILABLE; }
int Iec103GetDVEditEntryType(void) { return IEC103_ERR_NOT_AVAILABLE; }
const char *Iec103GetDVEditEntryName(void) { return NULL; }
const char *Iec103GetDVEditEntryActiveValue(void) { return NULL; }
const char *Iec103GetDVEditEntryMinimum(void) { return NULL; }
const char *Iec103GetDVEditEntryMaximum(void) { return NULL; }
const char *Iec103GetDVEditEntryIncrement(void) { return NULL; }
const char *Iec103GetDVEditEntryUnit(void) { return NULL; }
const char *Iec103GetDVEditEntryMasterTE(void) { return NULL; }
BOOL32 Iec103IsDVEditEntryMasterTEAvailable(void) { return 0; }
BOOL32 Iec103IsDVEditEntryBlockingPossible(void) { return 0; }
BOOL32 Iec103IsDVEditEntryBlocked(void) { return 0; }
BOOL32 Iec103IsDVEditEntryReadonly(void) { return 1; }
double Iec103GetDVEditEntryEditableValue(void) { return 0.0; }
int Iec103GetDVEditEntryValueSelectionActiveIndex(void) { return IEC103_ERR_NOT_AVAILABLE; }
int Iec103GetDVEditEntryValueSelectionElementsCount(void) { return 0; }
int Iec103GetDVEditEntryValueSelectionKey(int iValueIndex) { return IEC103_ERR_NOT_AVAILABLE; }
const char *Iec103GetDVEditEntryValueSelectionText(int iValueIndex) { return NULL; }
void Iec103SetDVAnalogEntryBlocked(int iIndex) { }
void Iec103SetDVAnalogEntryValue(int iIndex, double value) { }
void Iec103SetDVListEntryValue(int iIndex, int value) { }
int Iec103ConvertDVEntryIndexToRecNum(int iDVEntryIndex) { return IEC103_ERR_NOT_AVAILABLE; }
