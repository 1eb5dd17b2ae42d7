/*
 * Declares the managed entry points into the native CourierDNP.dll library, all using the cdecl
 * calling convention, plus two small wrappers with managed bodies. Strings go to the native side
 * as null-terminated ANSI sbyte pointers. Results come back as int codes, through caller-supplied
 * struct pointers, or through sbyte** out slots. Most file and item calls are keyed by an int file
 * id, and item calls also take an int item id. Every import with pointer parameters needs an
 * unsafe context, with fixed or unmanaged memory supplied by the caller. The struct is partial,
 * and the string overload of SetDataModelsPath called below belongs to the same type.
 */
using System;
using System.Runtime.InteropServices;

namespace Studio.Data.Driver.Courier
{
    public partial struct ACourierDNPDll
    {
        /// <summary>
        /// Looks up a value with ADll.GetValueFromRegistry, using
        /// ACourierDll.CourierDataModelsRegistryKey and ACourierDll.StudioInstallDirRegistryName,
        /// with string.Empty as the last argument. It passes that value to the string overload of
        /// SetDataModelsPath and returns that overload's int result unchanged.
        /// </summary>
        public static int SetDataModelsPath()
        {
            return SetDataModelsPath(Studio.Data.Driver.File.ADll.GetValueFromRegistry(ACourierDll.CourierDataModelsRegistryKey, 
                                                                                       ACourierDll.StudioInstallDirRegistryName, 
                                                                                       string.Empty));
        }
        /// <summary>
        /// Copies the culture name into unmanaged ANSI memory, passes it to CourierDnpSetUILanguage
        /// and returns the native result unchanged. A null or empty name reaches the native side as
        /// a null pointer, not as an empty string, so SetUILanguage("") and SetUILanguage(null)
        /// make the same native call.
        /// </summary>
        public static unsafe int SetUILanguage(string sCultureName)
        {
            int num = 0;
            sbyte* pSzCultureName;
            
            if (!string.IsNullOrEmpty(sCultureName))
            {
                // StringToHGlobalAnsi allocates a null-terminated copy on the unmanaged heap. The
                // native side must not keep this pointer, because it is freed right after the call
                // returns.
                pSzCultureName = (sbyte*)(void*)Marshal.StringToHGlobalAnsi(sCultureName);
            }
            else
            {
                pSzCultureName = null;
            }
            
            num = CourierDnpSetUILanguage(pSzCultureName);
            // This free runs in both cases. When the name was null or empty it receives
            // IntPtr.Zero, which FreeHGlobal ignores, so no separate null check is needed.
            Marshal.FreeHGlobal((IntPtr)((void*)pSzCultureName));

            return num;
        }

        /// <summary>
        /// Each import binds by name to CourierDNP.dll with cdecl. Parameter order and pointer
        /// types must match the native declarations exactly, because a mismatch corrupts the stack
        /// or memory instead of raising a managed exception.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpSetUILanguage(sbyte* szCultureName);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpGetTypeCount();
        /// <summary>
        /// The sbyte** parameter is an out slot: the caller passes the address of an sbyte*
        /// variable, and the native side writes a string pointer into it.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpGetTypeName(int typeIdx, sbyte** pStrName);
        /// <summary>
        /// The indexes nest: model counts depend on typeIdx, and language counts depend on typeIdx
        /// and modelIdx. A caller therefore walks types first, then the models of each type, then
        /// the languages of each model.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpGetModelCount(int typeIdx);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpGetModelName(int typeIdx, int modelIdx, sbyte** pStrName);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpGetLanguageCount(int typeIdx, int modelIdx);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpGetLanguageName(int typeIdx, int modelIdx, int languageIdx, sbyte** pStrName);
        /// <summary>
        /// Takes the same type, model and language index triple as the counting calls above, so
        /// each index must come from those enumerations.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpGetDataModelFullPath(int typeIdx, int modelIdx, int languageIdx, sbyte** pStrName);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpGetFileDescription(int typeIdx, int modelIdx, int languageIdx, sbyte** pStrDescription);
        /// <summary>
        /// Selects the file kind by index triple plus commIdx, while CourierDnpNewFileEx below
        /// selects it by ANSI name strings instead.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpNewFile(int typeIdx, int modelIdx, int languageIdx, int commIdx);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpNewFileEx(sbyte* typeName, sbyte* modelName, sbyte* language);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpOpenFile(sbyte* fileName);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpReleaseData(int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpStoreData(int lFileId, sbyte* pFullFilePath);
        /// <summary>
        /// Writes into a caller-owned CourierDnpFileInfo, so infoSink must point at live memory
        /// such as the address of a local struct.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpGetFileInfo(int lFileId, CourierDnpFileInfo* infoSink);
        /// <summary>
        /// Returns a raw sbyte* rather than a string; the caller must convert it, for example with
        /// Marshal.PtrToStringAnsi.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern sbyte* CourierDnpGetFileComments(int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpSetFileComments(int lFileId, sbyte* pFileComments);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpSetGlobalOnline(sbyte* pName, sbyte* pValue);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpExtractData(int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpSendData(int lFileId);
        /// <summary>
        /// The child index comes first, then the parent item id, then the file id. The other item
        /// calls in this file also put lItemId before lFileId.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpGetItemChildId(int ix, int lItemId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpGetItemDesc(int lItemId, int lFileId, CourierDnpItemDesc* descSink);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpIsItemVisible(int lItemId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpIsItemEnabled(int lItemId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern sbyte* CourierDnpGetItemValue(int lItemId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpGetMasterChildrenCount(int parentId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern sbyte* CourierDnpGetMasterChildAtDesc(int childIx, int lItemId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpGetMasterChildIndex(int childIx, int lItemId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpGetMasterIndex(int lItemId, int lFileId);
        /// <summary>
        /// Fills the caller's CourierDnpItemValue. CourierDnpDestroyValueStr below takes the same
        /// struct pointer type.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpGetItemValueStr(int lItemId, int lFileId, CourierDnpItemValue* valueSink);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpSetItemValueStr(int lItemId, int lFileId, CourierDnpItemValue* valueStr);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern void CourierDnpDestroyValueStr(CourierDnpItemValue* valueStr);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpInsertMasterItemAt(int lMasterIdx, int lParentId, int lBeforeItemId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpRemoveItem(int lItemId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpRemoveAllChildren(int lParentId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpMoveItemDown(int lItemId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpMoveItemUp(int lItemId, int lFileId);
        /// <summary>
        /// The answer is written into respSink rather than returned. The int return is kept
        /// separate from the boolean response.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpHasUnfittedChildren(int lParentId, int lFileId, CourierDnpBool* respSink);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpIsMasterChildUnfitted(int lMasterIx, int lParentId, int lFileId, CourierDnpBool* respSink);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierDnpRemoveAllUnfitted(int lParentId, int lFileId);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void CourierErrorListClear();
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierErrorListGetCount();
        /// <summary>
        /// The error list is read through a position handle. GetHeadPos returns the handle,
        /// GetNextItem takes it and returns an item, and ReleaseItemPos and ReleaseItem each take
        /// back the pointer type that the matching getter hands out.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern globalErrorListItemPos* CourierErrorListGetHeadPos();
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern void CourierErrorListReleaseItemPos(globalErrorListItemPos* itemPos);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern globalErrorListItem* CourierErrorListGetNextItem(globalErrorListItemPos* itemPos);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern void CourierErrorListReleaseItem(globalErrorListItem* item);
        /// <summary>
        /// Returns char*, which in C# points to 16-bit UTF-16 text, unlike the sbyte* ANSI strings
        /// used elsewhere. Read it as a wide string, for example with new string(char*).
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CourierErrorListGetItemText(globalErrorListItem* item);
        /// <summary>
        /// The CFW calls address a value by an int cellAddress and exchange it through a
        /// CourierValue pointer. CFWFreeValueStruct takes that same pointer type.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention=System.Runtime.InteropServices.CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetOnlineValue(int cellAddress, CourierValue* value);
        [DllImport("CourierDNP.dll", CallingConvention=System.Runtime.InteropServices.CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetOnlineValueWithoutLimits(int cellAddress, CourierValue* value);
        [DllImport("CourierDNP.dll", CallingConvention=System.Runtime.InteropServices.CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetOnlineValue(int cellAddress, CourierValue* value);
        [DllImport("CourierDNP.dll", CallingConvention=System.Runtime.InteropServices.CallingConvention.Cdecl)]
        public unsafe static extern int CFWFreeValueStruct(CourierValue* value);

        /// <summary>
        /// The callback delegate types pass buffers as sbyte** together with their capacity in the
        /// size parameters. Some also take an int* through which a length is written, plus option
        /// and attempt counters. Being unsafe delegates, their targets must run in an unsafe
        /// context.
        /// </summary>
        public unsafe delegate int GetPasswordDelegate(DeviceInfo* deviceInfo, sbyte** password, int passwordSize, int* passwordLength, int option, int attempt);
        public unsafe delegate int GetUsernameAndPasswordDelegate(DeviceInfo* deviceInfo, sbyte** userName, int userNameSize, sbyte** password, int* passwordLength, int passwordSize, int option, int attempt);
        public unsafe delegate int GetUsernameAndPasswordCSEd3Delegate(DeviceInfo* deviceInfo, sbyte** userName, int userNameSize, sbyte** password, int passwordSize, sbyte** extraValue, int extraValueSize, int option, int attempt);
        public delegate void AuthorizationCancelledDelegate();
        public unsafe delegate int LogSecurityEventDelegate(sbyte* source, ushort eventId, sbyte* message, byte* firstData, byte* secondData);
        public unsafe delegate int PasswordAcceptedDelegate(sbyte* info);
        public unsafe delegate int UsernameAndPasswordAcceptedDelegate(sbyte* info);

        // ADDED FUNCTIONS TO SUPPORT BLOCK TRANSFER
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpSendFileUsingBlockTransfer(sbyte* domain, sbyte* subdomain, sbyte* fileName, int* progress);
        /// <summary>
        /// The payload is a raw byte buffer whose size is given by dataLength. The version and
        /// reference pointers are passed alongside the useVersion and useReference values, and
        /// progress is an int the caller owns that the native side receives by address.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpSendDataUsingBlockTransfer(sbyte* domain, sbyte* subdomain, ushort useVersion, ushort* version, ushort useReference, sbyte* reference, int dataLength, byte* data, int* progress);
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpExtractFileUsingBlockTransfer(sbyte* domain, sbyte* subdomain, sbyte* fileName, int* progress);
        /// <summary>
        /// The data buffer's capacity is given by maxDataLength, and the count of bytes actually
        /// received is written through dataLength. The buffer must hold at least maxDataLength
        /// bytes.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.Ansi)]
        public unsafe static extern int CourierDnpExtractDataUsingBlockTransfer(sbyte* domain, sbyte* subdomain, ushort* version, int maxDataLength, int* dataLength, byte* data, int* progress);

        /// <summary>
        /// With default marshaling, the bool return is read as a 4-byte Win32 BOOL. The model
        /// number is passed as a UTF-16 char pointer, not as ANSI.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern bool CourierIsDNP3Protocol(char* modelNumber);
        /// <summary>
        /// Both paths are passed as UTF-16 char pointers, unlike CourierDnpOpenFile and
        /// CourierDnpStoreData, which take ANSI sbyte pointers.
        /// </summary>
        [DllImport("CourierDNP.dll", CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierDnpPerformComparison(int lFileId, char* pathToTheComparedFile, char* reportFilePath);
    }
}
