using System;
using System.Globalization;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// The string side of the settings bridge: wide buffers for the calls, and the text of a
    /// setting cell read by the bridge's length-then-copy calls.
    /// </summary>
    public partial struct ACourierFileDll
    {
        /// <summary>
        /// A null-terminated wide copy of the string, or null for null; freed by FreeWchar.
        /// </summary>
        public static unsafe char* StringToWchar(string text)
        {
            if (text == null)
            {
                return null;
            }
            return (char*)Marshal.StringToHGlobalUni(text);
        }

        public static unsafe void FreeWchar(char* buffer)
        {
            if (buffer != null)
            {
                Marshal.FreeHGlobal((IntPtr)buffer);
            }
        }

        public static unsafe int CFWIsTypeMatch(IntPtr wOfflineModel, IntPtr wOnlineModel)
        {
            return CFWIsTypeMatch((char*)wOfflineModel, (char*)wOnlineModel);
        }

        public static unsafe int CFWIsModelMatch(IntPtr wOfflineModel, IntPtr wOnlineModel)
        {
            return CFWIsModelMatch((char*)wOfflineModel, (char*)wOnlineModel);
        }

        public static unsafe int CFWIsIssueMatch(IntPtr wOfflineModel, IntPtr wOfflineIssue, IntPtr wOnlineModel, IntPtr wOnlineIssue)
        {
            return CFWIsIssueMatch((char*)wOfflineModel, (char*)wOfflineIssue, (char*)wOnlineModel, (char*)wOnlineIssue);
        }

        public static unsafe IntPtr CFWGetDeviceDataModelFullPathByModelName(IntPtr wModelName, IntPtr wModelIssue, IntPtr wLanguage, IntPtr wDataModel, CFWFileType eFileType)
        {
            return (IntPtr)CFWGetDeviceDataModelFullPathByModelName((char*)wModelName, (char*)wModelIssue, (char*)wLanguage, (char*)wDataModel, eFileType);
        }

        public static unsafe int CFWGetDeviceLanguagesCount(IntPtr wRelayType, int nModelIndex, CFWFileType eFileType)
        {
            return CFWGetDeviceLanguagesCount((char*)wRelayType, nModelIndex, eFileType);
        }

        public static unsafe bool CFWIsIEC61850Protocol(string modelNumber)
        {
            fixed (char* pModel = modelNumber)
            {
                return CFWIsIEC61850Protocol(pModel);
            }
        }

        public static unsafe bool CFWIsEthernetCALVITECCard(string modelNumber)
        {
            fixed (char* pModel = modelNumber)
            {
                return CFWIsEthernetCALVITECCard(pModel);
            }
        }

        public static unsafe bool CFWIsPx40Device(string modelNumber)
        {
            fixed (char* pModel = modelNumber)
            {
                return CFWIsPx40Device(pModel);
            }
        }

        /// <summary>
        /// Name of a setting cell; empty when the bridge has none.
        /// </summary>
        public static unsafe string CFWGetName(int lFileId, int iGroupId, int iColumnId, int iRowId)
        {
            int nLength = CFWGetSettingNameLen(lFileId, iGroupId, iColumnId, iRowId);
            if (nLength < 0)
            {
                return string.Empty;
            }
            char* pBuffer = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * ((uint)nLength + 1));
            string strName = string.Empty;
            if (CFWGetSettingName(pBuffer, lFileId, iGroupId, iColumnId, iRowId) == 0)
            {
                strName = SetStringEncoding(new string(pBuffer), 1252);
            }
            ACourierDll.CourierMemFree(pBuffer);
            return strName;
        }

        /// <summary>
        /// Value, minimum, maximum or step of a setting cell as text; empty when the bridge has
        /// none.
        /// </summary>
        public static unsafe string CFWGetValue(int lFileId, int iGroupId, int iColumnId, int iRowId, CFWValueId valueId)
        {
            int nLength = CFWGetSettingValueLen(lFileId, iGroupId, iColumnId, iRowId, valueId);
            if (nLength < 0)
            {
                return string.Empty;
            }
            char* pBuffer = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * ((uint)nLength + 1));
            string strValue = string.Empty;
            if (CFWGetSettingValue(pBuffer, lFileId, iGroupId, iColumnId, iRowId, valueId) == 0)
            {
                strValue = SetStringEncoding(new string(pBuffer), 1252);
            }
            ACourierDll.CourierMemFree(pBuffer);
            return strValue;
        }

        /// <summary>
        /// Unit of a value of a setting cell; empty when the bridge has none.
        /// </summary>
        public static unsafe string CFWGetUnit(int lFileId, int iGroupId, int iColumnId, int iRowId, CFWValueId valueId)
        {
            int nLength = CFWGetSettingUnitLen(lFileId, iGroupId, iColumnId, iRowId, valueId);
            if (nLength < 0)
            {
                return string.Empty;
            }
            char* pBuffer = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * ((uint)nLength + 1));
            string strUnit = string.Empty;
            if (CFWGetSettingUnit(pBuffer, lFileId, iGroupId, iColumnId, iRowId, valueId) == 0)
            {
                strUnit = SetStringEncoding(new string(pBuffer), 1252);
            }
            ACourierDll.CourierMemFree(pBuffer);
            return strUnit;
        }

        /// <summary>
        /// Builds the password and event callbacks once and hands each entry point to the bridge
        /// as a global offline value named after its kind. Returns 0, or the bridge's error.
        /// </summary>
        public static unsafe int InitCallbacks()
        {
            ACourierCallbackProvider provider = ACourierCallbackProvider.Instance;
            foreach (ACourierCallbackType type in Enum.GetValues(typeof(ACourierCallbackType)))
            {
                char* pName = StringToWchar("Callback" + type.ToString());
                char* pValue = StringToWchar(((long)provider[type]).ToString(CultureInfo.InvariantCulture));
                int iResult = CFWSetGlobalOffline(pName, pValue);
                FreeWchar(pName);
                FreeWchar(pValue);
                if (iResult != 0)
                {
                    return iResult;
                }
            }
            return 0;
        }
    }
}
