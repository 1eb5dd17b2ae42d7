/* Stand-in for the native Modbus bridge Studio.ModbusBridge.dll (067's AModbusDll), as it answers
   with no relay attached: start, language, connection parameters, model id and shut-down calls
   keep what they are given and succeed; every call that talks to the relay reports "device not
   connected" (CONN_DEVICE_NOT_CONNECTED, -9). The device and model descriptions in the
   configuration folder, the settings (.set), event and disturbance record files are formats of
   the maker that the code base doesn't describe: the bridge lists no device, and calls that read
   or write those files fail as for a file it can't read (MODBUS_FAILED, -1). The struct layouts
   are those of 067's NativeTypes.cs. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MODBUS_OK 0
#define MODBUS_FAILED -1
#define CONN_DEVICE_NOT_CONNECTED -9

typedef struct
{
    int mConnDescr;
    char mPort[32];
    int mBaudRate;
    int mParity;
    int mDataBits;
    int mStopBits;
    int mAddress;
    int mTransmitDelay;
} ModbusConnParameters;

typedef struct
{
    int Progress;
    int Cancel;
} ModbusProgressDesc;

/* A position in the list of devices (or models) the configuration describes. */
typedef struct
{
    int index;
    int count;
} Iterator;

static ModbusConnParameters g_conn;
static int g_nextConnDescr = 1;
static int g_modelId = -1;

/* ---- start, language, shut-down ---- */

int ModbusInit(const char *strBaseConfigDir, const char *strResLanguage, void *mainWindow, const char *strLibrariesDir) { return MODBUS_OK; }
int ModbusShut(void) { return MODBUS_OK; }
int ModbusSetReleaseModbusDlls(int value) { return MODBUS_OK; }
int ModbusLoadLibraries(ModbusProgressDesc *progDesc) { return MODBUS_OK; }
int ModbusUnLoadLibraries(ModbusProgressDesc *progDesc) { return MODBUS_OK; }
int ModbusInitModelId(int modelId) { g_modelId = modelId; return MODBUS_OK; }
int ModbusResetModelId(void) { g_modelId = -1; return MODBUS_OK; }

/* ---- devices and models of the configuration: none can be read ---- */

static int iter_create(Iterator **sink)
{
    if (sink == NULL) return MODBUS_FAILED;
    *sink = calloc(1, sizeof(Iterator));
    return MODBUS_OK;
}

static int iter_copy(Iterator *iter, Iterator **sink)
{
    if (iter == NULL || sink == NULL) return MODBUS_FAILED;
    *sink = malloc(sizeof(Iterator));
    **sink = *iter;
    return MODBUS_OK;
}

int ModbusDeviceIterCreate(Iterator **iterSink) { return iter_create(iterSink); }
int ModbusDeviceIterToFirst(Iterator *iter) { if (iter) iter->index = 0; return MODBUS_OK; }
int ModbusDeviceIterNext(Iterator *iter) { if (iter && iter->index < iter->count) iter->index++; return MODBUS_OK; }
int ModbusDeviceIterAtEnd(Iterator *iter) { return iter == NULL || iter->index >= iter->count; }
int ModbusDeviceIterDestroy(Iterator *iter) { free(iter); return MODBUS_OK; }
int ModbusDeviceIterCopy(Iterator *iter, Iterator **copySink) { return iter_copy(iter, copySink); }
const char *ModbusDeviceIterGetName(Iterator *iter) { return NULL; }
const char *ModbusDeviceIterGetDesc(Iterator *iter) { return NULL; }
int ModbusModelIterCreate(Iterator *devIter, Iterator **iterSink) { return devIter == NULL ? MODBUS_FAILED : iter_create(iterSink); }
int ModbusModelIterToFirst(Iterator *iter) { if (iter) iter->index = 0; return MODBUS_OK; }
int ModbusModelIterNext(Iterator *iter) { if (iter && iter->index < iter->count) iter->index++; return MODBUS_OK; }
int ModbusModelIterAtEnd(Iterator *iter) { return iter == NULL || iter->index >= iter->count; }
int ModbusModelIterDestroy(Iterator *iter) { free(iter); return MODBUS_OK; }
int ModbusModelIterCopy(Iterator *iter, Iterator **copySink) { return iter_copy(iter, copySink); }
const char *ModbusModelIterGetName(Iterator *iter) { return NULL; }

/* The settings template, the languages and the features of a model are in its description. */
const char *ModbusGetSettingsTemplateFile(const char *deviceName, const char *modelName) { return NULL; }
int ModbusEquipmentLanguagesLoad(const char *devName, const char *modName) { return MODBUS_FAILED; }
const char *ModbusEquipmentLanguagesGet(int idx) { return NULL; }
int ModbusCheckEventsSupport(int modelId) { return MODBUS_FAILED; }
int ModbusCheckDRsSupport(int modelId) { return MODBUS_FAILED; }

/* ---- settings, events and disturbance record files ---- */

int ModbusSettingsLoad(const char *strFileName, int *dataId, const char *langName) { if (dataId) *dataId = 0; return MODBUS_FAILED; }
int ModbusSettingsCreate(const char *deviceName, const char *modelName, int *dataId) { if (dataId) *dataId = 0; return MODBUS_FAILED; }
int ModbusSettingsDestroy(int dataId) { return MODBUS_FAILED; }
int ModbusEventsLoad(const char *strFileName, int *eventId) { if (eventId) *eventId = 0; return MODBUS_FAILED; }
int ModbusEventsDestroy(int eventId) { return MODBUS_FAILED; }
int ModbusDRListLoad(const char *strFileName, int *drLstId) { if (drLstId) *drLstId = 0; return MODBUS_FAILED; }
int ModbusDRListDestroy(int drLstId) { return MODBUS_FAILED; }

/* ---- connection ---- */

int ModbusConnSetParams(ModbusConnParameters *connParams)
{
    if (connParams == NULL) return MODBUS_FAILED;
    if (connParams->mConnDescr == 0) connParams->mConnDescr = g_nextConnDescr++;
    g_conn = *connParams;
    return MODBUS_OK;
}

int ModbusConnDestroy(int connDescr)
{
    if (connDescr == g_conn.mConnDescr) memset(&g_conn, 0, sizeof(g_conn));
    return MODBUS_OK;
}

int ModbusDeviceDisconnectFromEquipment(void) { return MODBUS_OK; }

/* ---- calls that need the relay ---- */

int ModbusDeviceConnectToEquipment(ModbusProgressDesc *progDesc) { return CONN_DEVICE_NOT_CONNECTED; }

int ModbusDeviceGetNamesCombine(char **devNameSink, char **modelNameSink, int *modelId, ModbusProgressDesc *progDesc)
{
    if (devNameSink) *devNameSink = NULL;
    if (modelNameSink) *modelNameSink = NULL;
    if (modelId) *modelId = -1;
    return CONN_DEVICE_NOT_CONNECTED;
}

int ModbusDeviceExtractSettingsCell(int *dataId, int cellAddress, void *aValueSink) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusDeviceExtractSettings(int *dataId, ModbusProgressDesc *progDesc, int exchangeBlockOfSettings) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusDeviceExtractSettings_FromOpened(int *dataId, ModbusProgressDesc *progDesc, int extractBlockOfSettings) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusDeviceExportSettings(int dataId, ModbusProgressDesc *progDesc, int exchangeBlockOfSettings) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusDeviceExtractEvents(const char *strFileName, ModbusProgressDesc *progDesc) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusDeviceExtractDRList(const char *strFileName, ModbusProgressDesc *progDesc) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusDeviceExtractDRecordAt(unsigned recordIndex, const char *intoFileName, ModbusProgressDesc *progDesc) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusDeviceSetDateTime(void *devTime, ModbusProgressDesc *progDesc) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusDeviceSetPassword(const char *passwd, ModbusProgressDesc *progDesc) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusDeviceSetAddress(unsigned devAddr, ModbusProgressDesc *progDesc) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusCommandExecute(int commandId, ModbusProgressDesc *progDesc) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusReadMeasures(void) { return CONN_DEVICE_NOT_CONNECTED; }
int ModbusGetFirstOrNextMeasureCell(void **ppCell, int mbFirst) { if (ppCell) *ppCell = NULL; return CONN_DEVICE_NOT_CONNECTED; }
