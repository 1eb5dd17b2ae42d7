/* Stand-in for Studio.CourierPSLBridge.dll, the vendor's native PSL bridge of the Courier driver
   (079 ACourierPSLDll), which can't be had here. It answers as the library does with no data model
   it can read: the data-model and RDF paths are taken, and no device type, model or language of the
   PSL data models is listed. An error text is handed out in memory the caller frees. */
#define BRIDGE_DATA_MODEL_LISTS
#include "../Studio.CourierSARBridge/courier_bridge.h"

int CFWSetGlobalOffline(char16 *pName, char16 *pValue) { return set_value_utf16(pName, pValue); }

char16 *CFWGetErrorText(int iError) { return to_utf16(bridge_error_text(iError)); }

int CFWGetDeviceTypeName(char16 *dst, int iId, int eFileType) { return no_file(); }
