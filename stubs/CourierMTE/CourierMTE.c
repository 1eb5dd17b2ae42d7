/* Stand-in for CourierMTE.dll, the vendor's native menu-text bridge of the Courier driver (079
   ACourierMTEDll), which can't be had here. It answers as the library does with no relay attached
   and no data model it can read: the paths, the parallel-port parameters and the UI language are
   taken; the menu-text files of the vendor's format can't be read or made, so no type, model,
   language, reference file or string is listed; sending a menu-text file to the relay answers
   "no reply" (a file that isn't there can't be read). */
#include "../Studio.CourierSARBridge/courier_bridge.h"

int CourierMTEInit(char *courierDirectory, char *textLoadersDirectory)
{
    set_value("CourierDirectory", courierDirectory);
    return set_value("TextLoadersDirectory", textLoadersDirectory);
}

int CourierMTEShut(void)
{
    clear_values();
    clear_errors();
    return BRIDGE_OK;
}

int CourierMTESetUILanguage(char *szCultureName) { return set_value("UILanguage", szCultureName); }
int CourierMTESetGlobalOnline(char *szName, char *szValue) { return set_value(szName, szValue); }

int CourierMTEGetTypeCount(void) { return 0; }
int CourierMTEGetTypeName(int typeIdx, char **pStrName) { return no_file(); }
int CourierMTEGetModelCount(int typeIdx) { return 0; }
int CourierMTEGetModelName(int typeIdx, int modelIdx, char **pStrName) { return no_file(); }
int CourierMTEGetLanguageCount(int typeIdx, int modelIdx) { return 0; }
int CourierMTEGetLanguageName(int typeIdx, int modelIdx, int languageIdx, char **pStrName) { return no_file(); }
int CourierMTEGetComment(int typeIdx, int modelIdx, int languageIdx, char **pStrName) { return no_file(); }
int CourierMTEGetDefFileName(char *typeName, char *modelName, char *modelIssue, char *language, char **defFileName) { return fail(BRIDGE_ERR_NO_DATA_MODEL, NULL); }
int CourierMTENewFileEx(char *typeName, char *modelName, char *modelIssue, char *language) { return fail(BRIDGE_ERR_NO_DATA_MODEL, NULL); }
int CourierMTELoadFile(char *sFileName) { return unreadable_file(sFileName); }

/* No menu-text file is ever open, so every file identifier is unknown. */
int CourierMTEStoreData(int lFileId, char *sFileName) { return no_file(); }
int CourierMTEReleaseData(int lFileId) { return no_file(); }
int CourierMTESetFileComment(int lFileId, char *sComment) { return no_file(); }
int CourierMTEGetStringNumber(int lFileId) { return no_file(); }
int CourierMTEGetStringAt(int stringIdx, int lFileId, char **str) { return no_file(); }
int CourierMTESetStringAt(int stringIdx, int lFileId, char *sValue) { return no_file(); }
int CourierMTEGetMaximumStringLength(void) { return 0; }

int CourierMTESendToDevice(char *szFileName, int block)
{
    if (szFileName == NULL || access(szFileName, R_OK) != 0)
        return unreadable_file(szFileName);
    return fail(BRIDGE_ERR_NO_REPLY, NULL);
}
