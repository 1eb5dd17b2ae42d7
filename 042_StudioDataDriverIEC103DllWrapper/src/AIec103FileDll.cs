/*
 * Declares the managed entry points into the native library studio.iec103bridge.dll as static
 * extern methods, plus a few wrappers that turn managed strings into unmanaged ANSI buffers for
 * the calls that take file names. Every import uses the Cdecl convention, and its pointer
 * parameters are raw, so no marshaler copies strings, structs or buffers: the caller supplies the
 * memory, keeps it valid and fixed in place for the call, and reads returned pointers itself. The
 * string wrappers share one pattern: they convert each non-empty string with
 * Marshal.StringToHGlobalAnsi, call the import inside try, free each allocation in finally and
 * return the native integer result. Many exports come in pairs where a C-suffixed variant adds an
 * int* cancel argument next to the int* progress argument. Several groups write an opaque void*
 * through a void** argument, and the rest of the group takes a void*.
 */
using System;
using System.Runtime.InteropServices;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.IEC103DllWrapper
{
    public partial class AIec103FileDll
    {
        /// <summary>
        /// Backed by int, so a RecordingMode argument crosses to Iec103SetLoggingOn as a plain
        /// 32-bit integer. The explicit values 0, 1 and 2 are what the native side receives, so
        /// renumbering or reordering the members changes the meaning of existing calls. A cast such
        /// as (RecordingMode)5 compiles and is passed through without any check on the managed
        /// side.
        /// </summary>
        public enum RecordingMode : int
        {
            disabled = 0,
            recordToSingleLocation = 1,
            recordToIEDLogDirectory = 2
        }

        /// <summary>
        /// Takes nine pointers, eight of them sbyte* arguments that the caller must convert (for
        /// example with Marshal.StringToHGlobalAnsi) and free after the call, because the import
        /// itself does no string marshaling. The window handle travels as void*, so a managed
        /// IntPtr handle is passed as its ToPointer() value.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103Init(sbyte* strDMsDir, sbyte* strProgDir, sbyte* strLogDir, sbyte* strDataDir, sbyte* strDocDir, sbyte* strWorkDir, sbyte* strResLanguage,
                                                   sbyte* strDmLanguage, void* mainWindowHandle);

        /// <summary>
        /// Both arguments are raw pointers; the single-argument Iec103LoadFileWrap reaches this
        /// export with null for pProgress. A non-null pProgress must point at an int that stays at
        /// a fixed address for the whole call, such as an unsafe local or a field inside a fixed
        /// block.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103LoadFile(sbyte* strFileName, int* pProgress);
        
        /// <summary>
        /// The setting file name is a raw byte pointer, so the caller allocates the terminated ANSI
        /// copy, as Marshal.StringToHGlobalAnsi produces, and frees it afterwards; the integer
        /// result is returned unchanged.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetCountryCodeOfCompatibleDM(sbyte* settingFileName);

        /// <summary>
        /// Loads a file under a given country code by routing to Iec103LoadFileCForceLang with null
        /// for both the progress and the cancel pointer, so no managed int receives progress and no
        /// cancel flag is offered. The method owns the unmanaged copy of the path only for the
        /// duration of the call.
        /// </summary>
        public static unsafe int Iec103LoadFileWrap(string fileName, int countryCode)
        {
            // A null or empty fileName yields a null pointer instead of an allocation, so "" and
            // null both reach the native side as null. Otherwise StringToHGlobalAnsi allocates an
            // unmanaged, zero-terminated copy in the system ANSI code page; for example, "a.cfg"
            // becomes those five characters followed by a zero byte. Characters the code page
            // cannot represent are replaced during conversion, so the native side then receives a
            // different path.
            sbyte* szFileName = !string.IsNullOrEmpty(fileName) ? (sbyte*)Marshal.StringToHGlobalAnsi(fileName) : null;
            // -11 is only a starting value that the native return replaces. If the import throws,
            // for example because the DLL or entry point cannot be found, the exception leaves the
            // method after the finally block runs, so callers get either the native result or the
            // exception.
            int ret = -11;
            try
            {
                // countryCode goes through unchanged as a 32-bit int; the two nulls stand in the
                // progress and cancel positions of the C-suffixed export.
                ret = Iec103LoadFileCForceLang(szFileName, null, null, countryCode);
            }
            finally
            {
                // Runs in finally so the ANSI copy is released even when the import throws.
                // FreeHGlobal is the matching release for StringToHGlobalAnsi memory, and the
                // check frees only what was actually allocated.
                if (szFileName != null)
                    Marshal.FreeHGlobal((IntPtr)szFileName);
            }
            return ret;
        }

        /// <summary>
        /// The C-suffixed export adds pCancel beside pProgress, and both must reference ints that
        /// stay at a fixed address for the whole call. countryCode is the only by-value argument
        /// and is passed as a 32-bit integer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103LoadFileCForceLang(sbyte* strFileName, int* pProgress, int* pCancel, int countryCode);

        /// <summary>
        /// Loads a file against an explicit data model path through Iec103LoadFileCForceDM. This
        /// overload differs from the country-code overload only in the type of its second
        /// parameter, so a call such as Iec103LoadFileWrap(path, null) binds here, because null
        /// converts to string but not to int. The native call then receives a null data model
        /// pointer.
        /// </summary>
        public static unsafe int Iec103LoadFileWrap(string fileName, string datamodelPath)
        {
            // Each string is converted independently, so one may be null or empty while the other
            // is allocated. For example, fileName "x.cfg" with datamodelPath "" allocates only the
            // file name copy and passes null for the path.
            sbyte* szFileName = !string.IsNullOrEmpty(fileName) ? (sbyte*)Marshal.StringToHGlobalAnsi(fileName) : null;
            sbyte* szDatamodelPath = !string.IsNullOrEmpty(datamodelPath) ? (sbyte*)Marshal.StringToHGlobalAnsi(datamodelPath) : null;
            int ret = -11;
            try
            {
                // Progress and cancel are again null; the data model path pointer takes the last
                // position, where the other forced-load export takes the country code.
                ret = Iec103LoadFileCForceDM(szFileName, null, null, szDatamodelPath);
            }
            finally
            {
                // The two checks are independent because either pointer can be null while the
                // other holds an allocation. Both sit in finally, so a throw from the import leaks
                // neither copy.
                if (szFileName != null)
                    Marshal.FreeHGlobal((IntPtr)szFileName);
                if (szDatamodelPath != null)
                    Marshal.FreeHGlobal((IntPtr)szDatamodelPath);
            }
            return ret;
        }

        /// <summary>
        /// Has the same shape as Iec103LoadFileCForceLang except that the last argument is a byte
        /// pointer to a data model path, which the caller owns and frees after the call.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103LoadFileCForceDM(sbyte* strFileName, int* pProgress, int* pCancel, sbyte* dataModelPath);

        /// <summary>
        /// This plain load path converts the name and calls the two-argument Iec103LoadFile with a
        /// null progress pointer. It does not go through Iec103LoadFileC, so no cancel pointer is
        /// involved.
        /// </summary>
        public static unsafe int Iec103LoadFileWrap(string fileName)
        {
            sbyte* szFileName = !string.IsNullOrEmpty(fileName) ? (sbyte*)Marshal.StringToHGlobalAnsi(fileName) : null;
            int ret = -11;
            try
            {
                ret = Iec103LoadFile(szFileName, null);
            }
            finally
            {
                // Releases the single ANSI copy in finally, with the same null check as the other
                // wrappers.
                if (szFileName != null)
                    Marshal.FreeHGlobal((IntPtr)szFileName);
            }
            return ret;
        }

        /// <summary>
        /// The three-pointer form carries a cancel argument. A caller who wants cancellation here
        /// converts the file name itself and keeps both progress and cancel ints fixed until the
        /// call returns.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103LoadFileC(sbyte* strFileName, int* pProgress, int* pCancel);

        /// <summary>
        /// Both Iec103NewFile overloads bind the same exported symbol, because EntryPoint defaults
        /// to the method name. They differ only in whether a third pointer argument is pushed, and
        /// under Cdecl the caller removes its own arguments from the stack, so the declared
        /// parameter list decides what each call pushes.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103NewFile(sbyte* strModelName, int* pProgress, int* pCancel);

        /// <summary>
        /// This overload omits the cancel pointer but resolves to the same export name as the
        /// three-argument declaration.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103NewFile(sbyte* strModelName, int* pProgress);

        /// <summary>
        /// The C-suffixed name is a separate export from Iec103NewFile, with the same three pointer
        /// parameters.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103NewFileC(sbyte* strModelName, int* pProgress, int* pCancel);

        /// <summary>
        /// Series, model and language names travel as separate byte pointers. Each must be a
        /// terminated buffer that the caller keeps alive until the call returns.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103NewFile2(sbyte* strSeriesName, sbyte* strModelName, sbyte* strLanguageName, int* pProgress);

        /// <summary>
        /// Adds pCancel after pProgress; the cancel int must stay fixed in memory, like the
        /// progress int, for the whole call.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103NewFile2C(sbyte* strSeriesName, sbyte* strModelName, sbyte* strLanguageName, int* pProgress, int* pCancel);

        /// <summary>
        /// Takes only the integer file id, so there is no managed memory to pin or free around this
        /// call.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103ReleaseData(int lFileId);

        /// <summary>
        /// Takes the file id and a caller-owned byte string for the target path, converted the same
        /// way the load wrappers convert theirs; pProgress may be null or must point at a fixed
        /// int.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SaveFile(int lFileId, sbyte* strFileName, int* pProgress);

        /// <summary>
        /// Receives a pointer to a caller-provided Iec103ICDExportTemplateList from the File
        /// namespace. The struct is passed without marshaling, so its managed layout must match the
        /// native one field for field. Iec103ICDExportDestroyTemplateList takes the same pointer
        /// type.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ICDExportGetModelTemplateList(int lFileId, Iec103ICDExportTemplateList* templSink);

        /// <summary>
        /// Returns void, so no status code comes back; it takes the same
        /// Iec103ICDExportTemplateList* type as the template list query.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103ICDExportDestroyTemplateList(Iec103ICDExportTemplateList* templs);

        /// <summary>
        /// bConf is a by-value bool, which P/Invoke marshals by default as a four-byte Win32 BOOL
        /// with nonzero meaning true; only the pointer arguments bypass marshaling.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ICDExportFile(int lFileId, sbyte* modelFileName, sbyte* strFileName, int* pProgress, bool bConf);

        /// <summary>
        /// Has the same shape as Iec103SaveFile: a file id, a caller-owned byte-string path and an
        /// optional progress pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103MCLImportFile(int lFileId, sbyte* strFileName, int* pProgress);

        /// <summary>
        /// This save variant adds pCancel after pProgress; both must point at ints that stay fixed
        /// for the call.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SaveFileC(int lFileId, sbyte* strFileName, int* pProgress, int* pCancel);

        /// <summary>
        /// This is the raw form that Iec103DumpWrap calls. A direct caller must supply its own
        /// terminated buffers for both strings and free them afterwards.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103Dump(int lFileId, sbyte* strFileName, sbyte* userNotes);

        /// <summary>
        /// Converts both strings, calls Iec103Dump with the file id and returns the native result.
        /// No progress pointer is involved because this export takes none.
        /// </summary>
        public static unsafe int Iec103DumpWrap(int fileId, string fileName, string userNotes)
        {
            // Either string may be null or empty independently and is then sent as a null pointer.
            // For example, userNotes "" with fileName "d.txt" sends one allocated buffer and one
            // null.
            sbyte* szFileName = !string.IsNullOrEmpty(fileName) ? (sbyte*)Marshal.StringToHGlobalAnsi(fileName) : null;
            sbyte* szUserNotes = !string.IsNullOrEmpty(userNotes) ? (sbyte*)Marshal.StringToHGlobalAnsi(userNotes) : null;
            // The starting value is replaced by the native result. If the import throws, the
            // exception propagates after the finally block frees the buffers.
            int ret = -11;
            try
            {
                ret = Iec103Dump(fileId, szFileName, szUserNotes);
            }
            finally
            {
                // Each allocation is freed separately in finally, so a throw from the import leaks
                // neither copy.
                if (szFileName != null)
                    Marshal.FreeHGlobal((IntPtr)szFileName);
                if (szUserNotes != null)
                    Marshal.FreeHGlobal((IntPtr)szUserNotes);
            }
            return ret;
        }

        /// <summary>
        /// Takes no file id; all three arguments are caller-owned byte strings that must stay
        /// allocated until the call returns.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ConvertSettings(sbyte* inFile, sbyte* outFile, sbyte* outDataModelFile);

        /// <summary>
        /// outFolder is a caller-owned byte string, and the progress and cancel pointers must
        /// reference ints that stay fixed until the call returns.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadOnlineModel(sbyte* outFolder, int* pProgress, int* pCancel);

        /// <summary>
        /// Takes only the file id and an optional progress pointer; the C-suffixed form that
        /// follows adds a cancel pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadOnlineFull(int lFileId, int* pProgress);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadOnlineFullC(int lFileId, int* pProgress, int* pCancel);

        /// <summary>
        /// Iec103SettingId is passed by pointer without marshaling, so the managed struct layout
        /// must match the native one. A pointer written by Iec103GetSettingId or its siblings,
        /// which take an Iec103SettingId** out argument, already has this type.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadOnlineSetting(int lFileId, Iec103SettingId* settingId, int* pProgress);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadOnlineSettingC(int lFileId, Iec103SettingId* settingId, int* pProgress, int* pCancel);

        /// <summary>
        /// uGroupId is unsigned and passed by value, so every bit pattern crosses unchanged; for
        /// example, 0x80000000 arrives as that value rather than as a negative number.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadOnlineGroup(int lFileId, uint uGroupId, int* pProgress);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadOnlineGroupC(int lFileId, uint uGroupId, int* pProgress, int* pCancel);

        /// <summary>
        /// eForceSend is the nested Iec103Bool_tEnum and is passed by value as an enum, not through
        /// bool marshaling, so its underlying numeric value crosses unchanged. filePath is a
        /// caller-owned byte string.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteOnlineModelC(Iec103Bool_t.Iec103Bool_tEnum eForceSend, sbyte* filePath, int* pProgress);

        /// <summary>
        /// Takes the same enum argument with no path, and only a progress pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteOnlineModel(Iec103Bool_t.Iec103Bool_tEnum eForceSend, int* pProgress);

        /// <summary>
        /// transmitAllSettings is a by-value bool, marshaled as a four-byte BOOL; in this signature
        /// it follows the progress pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteOnline(int lFileId, int* pProgress, bool transmitAllSettings);

        /// <summary>
        /// In the cancelable form the bool comes after pCancel, so the argument order differs from
        /// the plain form and must be kept as declared.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteOnlineC(int lFileId, int* pProgress, int* pCancel, bool transmitAllSettings);

        /// <summary>
        /// Takes a per-setting write with an Iec103SettingId* whose layout must match the native
        /// struct, like the per-setting read.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteOnlineSetting(int lFileId, Iec103SettingId* settingId, int* pProgress);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteOnlineSettingC(int lFileId, Iec103SettingId* settingId, int* pProgress, int* pCancel);

        /// <summary>
        /// Has the same group-based shape as the read calls, with an unsigned group id passed by
        /// value.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteOnlineGroup(int lFileId, uint uGroupId, int* pProgress);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteOnlineGroupC(int lFileId, uint uGroupId, int* pProgress, int* pCancel);

        /// <summary>
        /// The serial port name is a byte string that the caller converts and frees; the numeric
        /// connection setters that follow take values by value.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetGlobalSerialPortPc(sbyte* strSerialPortPc);

        /// <summary>
        /// baudRate is a uint passed as-is; a value such as 115200 reaches the native side with no
        /// managed validation.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalBaudRate(uint baudRate);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetGlobalParity(sbyte* strParity);

        /// <summary>
        /// The single argument of this RTS setter is a by-value bool, marshaled as a four-byte BOOL
        /// like every by-value bool in this class.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetActivateRTS(bool activateDTR);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetActivateDTR(bool activateDTR);

        /// <summary>
        /// The data bits and stop bits setters take unsigned ints with no managed range check, so
        /// the caller keeps values within what the native side accepts.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalDataBits(uint dataBits);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalStopBits(uint stopBits);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalStationAddress(uint address);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalDeviceAddress(uint address);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalResponseTime(uint responseTime);

        /// <summary>
        /// Takes the RecordingMode enum declared at the top of the class, so
        /// RecordingMode.recordToIEDLogDirectory reaches the native side as the integer 2.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetLoggingOn(RecordingMode loggerOn);

        /// <summary>
        /// This telegram file naming switch and the one that follows each take one bool, marshaled
        /// as a four-byte BOOL, and return an int status.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103AddTelegramFileSuffix(bool val);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103AddTelegramFilePrefix(bool val);

        /// <summary>
        /// Returns void, so there is no status code to check, unlike the neighbouring setters that
        /// return int.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103SetSilentMode(bool silentMode);

        /// <summary>
        /// The log file name is a caller-owned byte string that must remain allocated until the
        /// call returns.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetLogFileName(sbyte* strLogFileName);

        /// <summary>
        /// The two directory setters have the same shape: each takes one caller-owned byte-string
        /// pointer and returns an int.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetTelegramDirectory(sbyte* dir);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetIEDTelegramDirectory(sbyte* dir);

        /// <summary>
        /// Takes a byte-string pointer, so the caller converts the address text into an ANSI buffer
        /// and frees it afterwards.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetGlobalIPAddress(sbyte* strLogFileName);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalIEDAddress(uint address);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalIEDPort(uint port);

        /// <summary>
        /// modemIndex is a uint index; Iec103GetTAPIDevicesCount and Iec103ModemGetName further
        /// down use int indices for modem devices.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalModem(uint modemIndex);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalCountryCode(uint countryCode);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalAreaCode(uint areaCode);

        /// <summary>
        /// The phone number travels as a byte string rather than as a number, so leading zeros and
        /// separators in the caller's text are kept in the buffer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetGlobalPhoneNumber(sbyte* phoneNumber);

        /// <summary>
        /// Passes a single bool as a four-byte BOOL.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetGlobalUseCountryAndAreaCode(bool useCountryAndAreaCode);

        /// <summary>
        /// These communication mode selectors take no arguments, so they carry no configuration of
        /// their own in the call and return only an int status.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetEthernetComm();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetSerialComm();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetSerialCommViaModem();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetS30SerialComm();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetS30ModemComm();

        /// <summary>
        /// The caller supplies buff and its capacity in length. For example, with stackalloc
        /// sbyte[260] the caller passes 260 so the native side is told how much it may write. new
        /// string(buff) then reads up to the first zero byte.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetLogFileName(sbyte* buff, int length);

        /// <summary>
        /// Follows the same buffer-and-capacity pattern: length must not exceed the real size of
        /// the buffer behind buff.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetLogDir(sbyte* buff, int length);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetDataModelDir(sbyte* buff, int length);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int mktest(int lFileId);

        /// <summary>
        /// Writes a pointer through descListPtr. The caller passes the address of a local
        /// Iec103GroupDescList* and dereferences that local after the call returns.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetGroups(int lFileId, Iec103GroupDescList** descListPtr);

        /// <summary>
        /// Has the same out-pointer pattern for a single group: the caller passes the address of a
        /// local Iec103GroupDesc* that the call sets.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetGroupDesc(int lFileId, uint uGroupId, Iec103GroupDesc** descPtr);

        /// <summary>
        /// Identifies a setting by group id and index and writes the resulting Iec103SettingId*
        /// through settingIdPtr. That pointer type is what the per-setting getters and setters
        /// below take.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSettingId(int lFileId, uint uGroupId, uint uSettingIdx, Iec103SettingId** settingIdPtr);

        /// <summary>
        /// This lookup takes signed int coordinates, which are the same type that Iec103GetSettingX
        /// and Iec103GetSettingY return for a setting id.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSettingIdByCoordinates(int lFileId, int x, int y, Iec103SettingId** settingIdPtr);

        /// <summary>
        /// Returned as a raw sbyte*, so the marshaler neither copies nor frees it; declaring the
        /// return as string would make the runtime copy it and release the native memory with
        /// CoTaskMemFree. Convert it with Marshal.PtrToStringAnsi((IntPtr)ptr), which yields null
        /// for a null pointer, or with new string(ptr), which yields an empty string for null.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetSettingName(Iec103SettingId* settingId);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSettingValue(Iec103SettingId* settingId);

        /// <summary>
        /// The new value is a by-value int; the matching getter returns a plain int, so no struct
        /// is involved in this pair.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetSettingValue(Iec103SettingId* settingId, int lNewValue);

        /// <summary>
        /// Returns a raw byte-string pointer, which is read with PtrToStringAnsi or new string and
        /// not freed on the managed side.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetSettingValueStr(Iec103SettingId* settingId);

        /// <summary>
        /// This is a second string form of the value with the same raw-pointer handling as
        /// Iec103GetSettingValueStr.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetSettingPresentationValueStr(Iec103SettingId* settingId);

        /// <summary>
        /// Writes an Iec103SettingValueStruct* through valueSink, so the caller passes the address
        /// of a local pointer. Iec103FreeSettingValueStruct takes that same pointer type.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSettingValueStruct(Iec103SettingId* settingId, Iec103SettingValueStruct** valueSink);

        /// <summary>
        /// Here value is a single pointer, so the caller supplies the struct itself; forceSet is
        /// marshaled as a four-byte BOOL.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetSettingValueStruct(Iec103SettingId* settingId, Iec103SettingValueStruct* value, bool forceSet);

        /// <summary>
        /// Returns void and takes the single-pointer Iec103SettingValueStruct*, the type that
        /// Iec103GetSettingValueStruct writes.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103FreeSettingValueStruct(Iec103SettingValueStruct* valueSink);

        /// <summary>
        /// The native integer result is reinterpreted directly as the nested Iec103MPAType_tEnum,
        /// so a value that the enum does not name still arrives as that enum type.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe Iec103MPAType_t.Iec103MPAType_tEnum Iec103GetSettingMPAType(Iec103SettingId* settingId);

        /// <summary>
        /// These setting predicates return int rather than bool, so no bool conversion happens in
        /// the marshaler and the caller decides how to test the integer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103IsSettingEnabled(Iec103SettingId* settingId);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103IsSettingEnabledFPC(Iec103SettingId* settingId);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103IsSettingVisible(Iec103SettingId* settingId);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103IsSettingProtection(Iec103SettingId* settingId);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103IsSettingControl(Iec103SettingId* settingId);

        /// <summary>
        /// Takes only the setting pointer and returns an int status; no file id is involved.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103EditSetting(Iec103SettingId* settingId);

        /// <summary>
        /// The X and Y getters return ints of the same type that Iec103GetSettingIdByCoordinates
        /// takes, so their results can be passed back into that lookup.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSettingX(Iec103SettingId* settingId);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSettingY(Iec103SettingId* settingId);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103IsSettingEdited(Iec103SettingId* settingId);

        /// <summary>
        /// Takes both the file id and a setting pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetSelectedSetting(int lFileId, Iec103SettingId* settingId);

        /// <summary>
        /// Writes an Iec103SeriesMap* through a double pointer and takes no file id; the caller
        /// passes the address of a local pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSeriesMap(Iec103SeriesMap** seriesMapPtr);

        /// <summary>
        /// The comment text is a caller-owned byte string; the matching getter instead writes a
        /// pointer through sbyte**.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetUserComment(int lFileId, sbyte* strComment);

        /// <summary>
        /// The caller passes the address of a local sbyte* and converts the pointer that it holds
        /// after the call with PtrToStringAnsi.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetUserComment(int lFileId, sbyte** strCommentPtr);

        /// <summary>
        /// pValue is a caller buffer with no length argument, so the caller must supply a buffer
        /// large enough for whatever the export writes.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetDeviceDModDate(sbyte* pValue);

        /// <summary>
        /// The first two byte pointers are caller-owned inputs, and pValue is a buffer with no
        /// accompanying length, the same as in the device date query.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetDataModelDate(sbyte* strExternalDModPath, sbyte* strDataModelName, sbyte* pValue);

        /// <summary>
        /// deviceConnectedPtr points to an int and canceled to a managed bool, which occupies one
        /// byte. Pointer arguments are not marshaled, so the pointee sizes on both sides must
        /// agree.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CheckConnection(int* deviceConnectedPtr, bool* canceled);

        /// <summary>
        /// The bool return is marshaled from a four-byte BOOL, so any nonzero native value becomes
        /// true.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103CheckIfLastPortOpenedUsingSecureComm();

        /// <summary>
        /// iIdx is passed by value, and the result pointer arrives through strValuePtr; the caller
        /// passes the address of a local sbyte*.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetOnlineCellValue(int iIdx, sbyte** strValuePtr);

        /// <summary>
        /// Has the same index-and-out-pointer shape as Iec103GetOnlineCellValue.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetOnlineCellValueOptimal(int iIdx, sbyte** pValue);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103CyclicReadout(int lFileId);

        /// <summary>
        /// Takes five arguments: the file id, two byte strings, a progress pointer and a device
        /// serial number byte string last.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SaveOperatingDataLogs(int lFileId, sbyte* strFileName, sbyte* strUserComment, int* pProgress, sbyte* deviceSerialNumber);

        /// <summary>
        /// The C-suffixed form inserts pCancel before the serial number, so the pointer order
        /// differs from the plain form and must match exactly.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SaveOperatingDataLogsC(int lFileId, sbyte* strFileName, sbyte* strUserComment, int* pProgress, int* pCancel, sbyte* deviceSerialNumber);

        /// <summary>
        /// pAvailable points at a caller int, and the status comes back separately as the return
        /// value.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CheckOperatingDataLogAvailability(int lFileId, int* pAvailable);

        /// <summary>
        /// The monitoring signal log pair mirrors the operating data log pair, including the
        /// position of pCancel before the serial number in the C form.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SaveMonitoringSignalLogs(int lFileId, sbyte* strFileName, sbyte* strUserComment, int* pProgress, sbyte* deviceSerialNumber);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SaveMonitoringSignalLogsC(int lFileId, sbyte* strFileName, sbyte* strUserComment, int* pProgress, int* pCancel, sbyte* deviceSerialNumber);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CheckMonitoringSignalLogAvailability(int lFileId, int* pAvailable);

        /// <summary>
        /// The diagnostic log pair follows the same argument order as the operating data log pair.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SaveDiagnosticLogs(int lFileId, sbyte* strFileName, sbyte* strUserComment, int* pProgress, sbyte* deviceSerialNumber);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SaveDiagnosticLogsC(int lFileId, sbyte* strFileName, sbyte* strUserComment, int* pProgress, int* pCancel, sbyte* deviceSerialNumber);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CheckDiagnosticLogAvailability(int lFileId, int* pAvailable);

        /// <summary>
        /// Takes the file id and an output path byte string and returns an int status, with no
        /// progress or cancel pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103StartFaultLogGui(int lFileId, sbyte* strOutputFile);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103StartOverloadRecordingGui(int lFileId, sbyte* strOutputFile);

        /// <summary>
        /// This availability check writes through an int pointer, as the log availability checks
        /// do.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CheckOverloadRecordingAvailability(int lFileId, int* pAvailable);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103StartGroundFaultRecordingGui(int lFileId, sbyte* strOutputFile);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CheckGroundFaultRecordingAvailability(int lFileId, int* pAvailable);

        /// <summary>
        /// Three caller-owned byte strings go in and a raw byte-string pointer comes out; the
        /// managed side frees only the inputs it allocated.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetModelFileName(sbyte* strSeriesName, sbyte* strModelName, sbyte* strLanguageName);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103ExpectedDataModelFilename(sbyte* szDeviceName);

        /// <summary>
        /// pLanguageId points at a caller int. That int has the type that Iec103GetLanguageName
        /// takes.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetFileLanguageId(int lFileId, int* pLanguageId);

        /// <summary>
        /// Returns a raw byte-string pointer for an int id; the marshaler does not copy or free it.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetLanguageName(int languageId);

        /// <summary>
        /// Takes four sbyte** out arguments. The caller passes the addresses of four local sbyte*
        /// variables and converts each one after the call.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetFileDeviceInformation(int lFileId,
                                                                       sbyte** pStrDataModelVersion,
                                                                       sbyte** pStrDataModelRevision,
                                                                       sbyte** pStrDeviceType,
                                                                       sbyte** pStrManufacturer);

        /// <summary>
        /// dataType is a plain int passed by value next to the byte-string file name.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SendBtcFile(sbyte* strFileName, int dataType, int* pProgress);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetLanguage(int language);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103StartCopyParameterSubsetGui(int lFileId);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103StartDesignVersionGui(int lFileId);

        /// <summary>
        /// The event survey calls take the handle as an untyped void*, so the compiler accepts any
        /// pointer here; mixing it up with a listen-transfer handle would still compile.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetDisturbancesCount(void* pEventSurvey);

        /// <summary>
        /// Returns void and takes the same untyped void* survey handle.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103DestroyEventSurvey(void* pEventSurvey);

        /// <summary>
        /// Writes an opaque void* through pRef, so the caller passes the address of a local void*.
        /// The functions with a pEventSurvey parameter take a void* of this kind.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CreateEventSurvey(int lFileId, void** pRef);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetDisturbancesList(void* pEventSurvey);

        /// <summary>
        /// szInfo is a caller buffer of maxInfo bytes, for example stackalloc sbyte[256] with
        /// maxInfo 256. iNr receives an int and usStatus an unsigned 16-bit value.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetDisturbancInfo(void* pEventSurvey, int idx, int* iNr, sbyte* szInfo, int maxInfo, ushort* usStatus);

        /// <summary>
        /// format is a by-value int, and the output name and user comment are caller-owned byte
        /// strings; pProgress and pCancel must stay fixed for the call.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteSingleDR(void* pEventSurvey, int idx, sbyte* fName, int format, sbyte* userComment, int* pProgress, int* pCancel);

        /// <summary>
        /// The data model file name is a caller-owned byte string.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103StartReplaceTextGui(sbyte* strDataModelFile);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103IsReplaceTextGuiStarted();

        /// <summary>
        /// bClearBefore is a by-value bool marshaled as a four-byte BOOL, and uGroupId is unsigned.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetSelectedSettingGroup(int lFileId, uint uGroupId, bool bClearBefore);

        /// <summary>
        /// Has the same pointer contract as the other C-suffixed reads: both ints stay fixed until
        /// the call returns.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadOnlineSelectedSettingsC(int lFileId, int* pProgress, int* pCancel);

        /// <summary>
        /// Passes the caller's progress and cancel pointers to the native export as they are,
        /// adding no conversion or cleanup. The caller must therefore keep both ints pinned until
        /// this method returns.
        /// </summary>
        public static unsafe int Iec103WriteOnlineSelectedSettingsWrap(int fileId, int* progress, int* cancel)
        {
            return Iec103WriteOnlineSelectedSettingsC(fileId, progress, cancel);
        }

        /// <summary>
        /// Has the same pass-through shape as the write wrapper: the pointers are handed on
        /// unchanged to Iec103ReadOnlineSelectedSettingsC.
        /// </summary>
        public static unsafe int Iec103ReadOnlineSelectedSettingsWrap(int fileId, int* progress, int* cancel)
        {
            return Iec103ReadOnlineSelectedSettingsC(fileId, progress, cancel);
        }

        /// <summary>
        /// This import is declared after the wrapper that calls it; member order does not matter in
        /// C#.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteOnlineSelectedSettingsC(int lFileId, int* pProgress, int* pCancel);

        /// <summary>
        /// Takes only the file id; no memory crosses the boundary.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103ClearSettingsSelection(int lFileId);

        /// <summary>
        /// EntryPoint defaults to the method name, so the spelling of this and the stop import must
        /// match the exported symbols exactly, and renaming either method breaks the binding.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103StartTransmision(int lFileId);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103StopTransmision(int lFileId);

        /// <summary>
        /// Takes the file id and a setting pointer and returns an int status.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadoutSetting(int lFileId, Iec103SettingId* settingId);

        /// <summary>
        /// Both arguments are single pointers, so the caller provides the Iec103SettingValueStruct
        /// storage itself, unlike Iec103GetSettingValueStruct, which writes a pointer out.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetBlockedRecord(Iec103SettingId* settingId, Iec103SettingValueStruct* value);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103RestoreEthernet();

        /// <summary>
        /// Takes no arguments and returns an int status.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103ShutBridge();

        /// <summary>
        /// The callback is a raw function pointer, typically from
        /// Marshal.GetFunctionPointerForDelegate. The delegate behind it must stay referenced, for
        /// example in a static field, for as long as native code may call it, or the garbage
        /// collector can reclaim it and leave the pointer dangling.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103SetMessageBoxCallback_P6MSG_M_BOOTLADER(IntPtr callback);

        /// <summary>
        /// This registration follows the same rule as the other callback setter: the source
        /// delegate must be kept alive beyond this call.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103SetMessageBoxCallback_P6MSG_Q_ANLAUF(IntPtr callback);

        /// <summary>
        /// The modem disconnect callback is also passed as an IntPtr, with the same lifetime
        /// requirement for its delegate.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103SetIndicateActiveModemConnDisconnectedCallback(IntPtr callback);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetGlobalErrorListCount();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103ClearGlobalErrorList();

        /// <summary>
        /// idx is a by-value int; the returned byte-string pointer is converted without being freed
        /// on the managed side.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetGlobalErrorListItemText(int idx);

        /// <summary>
        /// Passes a by-value bool as a four-byte BOOL.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetKeepConnection(bool bKeepConnection);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103OpenConnection();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103CloseConnection();

        /// <summary>
        /// Writes an opaque void* through pRet; the caller passes the address of a local void* and
        /// keeps the progress and cancel ints fixed during the call.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CreateOverloadListenTransfer(int lFileId, void** pRet, int* pProgress, int* pCancel);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CreateGroundFaultListenTransfer(int lFileId, void** pRet, int* pProgress, int* pCancel);

        /// <summary>
        /// The generic form adds iSpeicherTyp as a trailing by-value int after the cancel pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CreateListenTransfer(int lFileId, void** pRet, int* pProgress, int* pCancel, int iSpeicherTyp);

        /// <summary>
        /// Returns void and takes the untyped void* handle, so any pointer compiles here.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103DestroyListenTransfer(void* pListenTransfer);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetLogsCount(void* pListenTransfer);

        /// <summary>
        /// szInfo is a caller buffer of maxInfo bytes and iNr receives an int; unlike the
        /// disturbance info call, there is no status output.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetLogInfo(void* pListenTransfer, int idx, int* iNr, sbyte* szInfo, int maxInfo);

        /// <summary>
        /// The user comment is the last argument, after pCancel, which differs from the disturbance
        /// writer, where the comment comes before the progress pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WriteSingleLog(void* pListenTransfer, int idx, sbyte* strOutputFile, int* pProgress, int* pCancel, sbyte* strUserComment);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetUILanguage(int langId);

        /// <summary>
        /// subSetsNum points at a caller int.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSubSetsNum(int lFileId, int* subSetsNum);

        /// <summary>
        /// Takes an index and an int out pointer, but no file id.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSubSet(int idx, int* subSet);

        /// <summary>
        /// The source and target are plain ints, and the call returns an int status.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SubSetCopy(int lFileId, int wSource, int wTarget);

        /// <summary>
        /// Takes three caller-owned byte strings and three by-value ints, with no file id and no
        /// progress pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103Convert2Comtrade(sbyte* inputSfdFilename, sbyte* outputComtradeFilename, sbyte* dmodDirectoryPath, int iDATfileType, int iCOMTRADEtype,
                                                               int iLanguage);

        /// <summary>
        /// Takes seven short* outputs, so the caller passes the addresses of seven 16-bit locals;
        /// each one holds values from -32768 to 32767.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadDateTimeFromSfdFile(sbyte* szSfdFileName, short* wDay, short* wMonth, short* wYear, short* wHour, short* wMin, short* wSec, short* wMSec);

        /// <summary>
        /// mp is a by-value int, and the result arrives through an Iec103SettingId** like the other
        /// setting lookups.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSettingIdByRecNum(int lFileId, int mp, Iec103SettingId** settingIdPtr);

        /// <summary>
        /// The caller allocates both arrays, the unsigned ids and the byte-string pointers, and the
        /// native side receives only their addresses. Both arrays must therefore be at least as
        /// long as the size value passed and stay fixed during the call; maxStringSize is a plain
        /// int passed alongside.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetTranslations(uint* requiredIds, sbyte** translationsTable, int size, int maxStringSize);

        /// <summary>
        /// Returns an int count and takes no arguments.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetTAPIDevicesCount();

        /// <summary>
        /// Returns a raw byte-string pointer for a device index; the marshaler does not free it.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103ModemGetName(int devIndex);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103ModemDial();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103ModemHangUp();

        /// <summary>
        /// The bool return is marshaled from a four-byte BOOL.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103ModemIsConnectionEstablished();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103ModemGetBaudRate();

        /// <summary>
        /// Returns void, so there is no status to check.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103ConstructCanonicalPhoneNumber();

        /// <summary>
        /// Returns void; the path is a caller-owned byte string that must remain allocated until
        /// the call returns.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103SetExternalDatamodelPath(sbyte* externalDatamodelPath);

        /// <summary>
        /// Takes the file id; the DV calls that follow take indices or nothing at all, so they pass
        /// no file id.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103LoadDVInformation(int lFileId);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103DeleteDVInformation();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetDVMPIndexVecEntriesCount();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetDVMPIndexVecEntry(int index);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetDVEntriesCount();

        /// <summary>
        /// These DV entry getters return raw byte-string pointers that are converted on the managed
        /// side and not freed there.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVEntryDescription(int iIndex);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVEntryCompsFitted(int iIndex);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetDVDefEntriesCount();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVDefEntryText(int iIndex);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetDVDefEntryRecNum(int iIndex);

        /// <summary>
        /// The bool return and the bool argument of the setter that follows both cross as four-byte
        /// BOOL values.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103IsDVDefEntryChecked(int iIndex);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103SetDVDefEntryChecked(int iIndex, bool bNewValue);

        /// <summary>
        /// Takes an index and returns void. The Iec103GetDVEditEntry… and Iec103IsDVEditEntry…
        /// calls below take no index, so the entry they describe is fixed by state held on the
        /// native side rather than by their arguments.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103LoadDVEntryDialogEditData(int iIndex);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetDVEditEntryIndex();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetDVEditEntryType();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVEditEntryName();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVEditEntryActiveValue();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVEditEntryMinimum();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVEditEntryMaximum();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVEditEntryIncrement();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVEditEntryUnit();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVEditEntryMasterTE();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103IsDVEditEntryMasterTEAvailable();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103IsDVEditEntryBlockingPossible();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103IsDVEditEntryBlocked();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103IsDVEditEntryReadonly();

        /// <summary>
        /// Returns a double, which the Cdecl convention hands back directly without any managed
        /// conversion.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern double Iec103GetDVEditEntryEditableValue();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetDVEditEntryValueSelectionActiveIndex();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetDVEditEntryValueSelectionElementsCount();

        /// <summary>
        /// iValueIndex is a by-value int; the key and the text getter both index into the same
        /// value selection.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103GetDVEditEntryValueSelectionKey(int iValueIndex);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetDVEditEntryValueSelectionText(int iValueIndex);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103SetDVAnalogEntryBlocked(int iIndex);

        /// <summary>
        /// The new value is a double despite its name, so fractional values pass through unchanged.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103SetDVAnalogEntryValue(int iIndex, double lNewValue);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103SetDVListEntryValue(int iIndex, int lNewValue);

        /// <summary>
        /// Takes only progress and cancel pointers, with no file id.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103UpdateOnlineDVInformation(int* pProgress, int* pCancel);

        /// <summary>
        /// The two trailing byte strings are caller-owned and must remain allocated until the call
        /// returns.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103LogOnlineDVInformation(int* pProgress, int* pCancel, sbyte* strOutputFilePath, sbyte* strStudioVersion);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103ConvertDVEntryIndexToRecNum(int iDVEntryIndex);

        /// <summary>
        /// The bool return crosses as a four-byte BOOL; recNum is a by-value int.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103IsValueDef(int lFileId, int recNum);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103IsDVSupported(int lFileId);

        /// <summary>
        /// The out argument is a managed bool, which occupies one byte, and the status comes back
        /// separately as an int.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103WasKommprotLogGenerated(int lFileId, bool* wasKommprotLogGenerated);

        /// <summary>
        /// The username and password setters each take one caller-owned byte string.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetS30Username(sbyte* strUsername);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103SetS30Password(sbyte* strPassword);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103S30DeleteFile(sbyte* strRemoteFilePath);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103S30RetrieveDirStructFile();

        /// <summary>
        /// Takes three byte strings and a bool, marshaled as a four-byte BOOL, in that order.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103S30RetrieveFilesStructFile(sbyte* strFolderPath, sbyte* strFilterName, sbyte* strFilterDate, bool bOnlyDistRecs);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103S30ParseStationsFromDirStructFile();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103S30ParseFilesFromDataStructFile(bool bOnlyDistRecs);

        /// <summary>
        /// Returns void; the path is a caller-owned byte string.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103S30SetDirStructFilePath(sbyte* strPath);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103S30SetDataStructFilePath(sbyte* strPath);

        /// <summary>
        /// The station and file list getters take a by-value int index and return raw byte-string
        /// pointers that are not freed on the managed side.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103S30GetStationsCount();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103S30GetStationName(int index);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103S30GetStationFeldName(int index);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103S30GetFilesCount();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103S30GetFileName(int index);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103S30GetFileStfNr(int index);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103S30GetFileDate(int index);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103S30GetFileTime(int index);

        /// <summary>
        /// bFormatExcel is marshaled as a four-byte BOOL.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103S30CreateProt(bool bFormatExcel);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103S30CheckConnection();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103S30Connect();

        /// <summary>
        /// Returns void and takes no arguments.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void Iec103S30Disconnect();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103S30ChangeDir(sbyte* strPath);

        /// <summary>
        /// Takes four byte strings and one bool (bConvertSFDtoComtrade), which is marshaled as a
        /// four-byte BOOL; the two trailing strings come after the bool.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103S30ExtractFile(sbyte* szRemoteFilePath, sbyte* szTargetFilePath, bool bConvertSFDtoComtrade, sbyte* szStfDate, sbyte* szStfTime);

        /// <summary>
        /// The progress pointer is handed over outside of any single operation call, so the int
        /// must remain at a fixed address for as long as the native side may use it. A pointer from
        /// a fixed block or stackalloc stops being valid when that block or method ends, whereas
        /// Marshal.AllocHGlobal or a pinned GCHandle keeps it valid.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103S30SetProgressPtr(int* progressPtr);

        /// <summary>
        /// The cancel pointer follows the same lifetime rule as the progress pointer.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103S30SetCancelPtr(int* cancelPtr);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103InitCSFacade();

        /// <summary>
        /// These CS reads each write one int through a caller pointer and return the status
        /// separately.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadOnlineCSVersion(int* refCSVersion);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadTimeoutValue(int* refTimeout);

        /// <summary>
        /// iIndex is a by-value int; the result pointer arrives through sbyte**.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetOnlineCSUsernameOptimal(int iIndex, sbyte** pValue);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103ExtractOnlineCSListOfUsernamesAndStore();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SendOnlineLogoutCSDevice();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103CSExecutePasswordAuthorization();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadCSLoginAttemptsLeft(int* refCSLoginAttemptsLeft);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadCSMaxLoginAttempts(int* refOutValue);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadCSBlockTimeLeft(int* refOutValue);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103ReadCSAccessRoleAndStore();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetStoredAccessRoleOptimal();

        /// <summary>
        /// These CS send calls each take one caller-owned byte string.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CSSendPasswordHash(sbyte* strPasswordHash);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CSSendSalt(sbyte* strSalt);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CSSendUsername(sbyte* strUsername);

        /// <summary>
        /// isSATSupported points at a one-byte managed bool.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103DetermineCSSATSupported(bool* isSATSupported);

        /// <summary>
        /// Takes a byte-string password and a bool marshaled as a four-byte BOOL.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CSChangePassword(sbyte* newPassword, bool defaultPasswordAllowed);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CSSendNewPasswordHash(sbyte* strNewPasswordHash);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103CSExecutePasswordSetting();

        /// <summary>
        /// outUsername is a caller buffer with no length argument, and the bool crosses as a
        /// four-byte BOOL.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CSExtractCurrentlyLoggedUsername(sbyte* outUsername, bool defaultPasswordAllowed);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CSDeterminePasswordSettingResult(int* outResult);

        /// <summary>
        /// Takes three by-value ints and no file id.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SendOnlineSingleCell_Experimental(int MPAHigh, int MPALow, int sendValue);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103Iec61850SwitchBanks();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103CheckWhetherDeviceIsRejuvenated();

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern bool Iec103CheckOnlineWhetherMCLIsSupported();

        /// <summary>
        /// isActive crosses as a four-byte BOOL, and the result pointer is written through sbyte**.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103Iec61850ExtractBankIECName(bool isActive, sbyte** iecName);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103Iec61850ExtractBankVersion(bool isActive, sbyte** version);

        /// <summary>
        /// Each of these checks writes through a pointer to a one-byte managed bool.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103Iec61850ExtractCommLinkFaulty(bool* isValid);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CheckIfGeneralEnableUserIsEnabled(bool* generalEnableUserEnabled);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103CheckIfIecFunctionGroupIsEnabled(bool* isGroupEnabled);

        /// <summary>
        /// Returns an untyped void*; the caller can wrap it as (IntPtr)ptr to store it outside
        /// unsafe code.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void* Iec103GetConnectionTunnelHandle();

        /// <summary>
        /// buffer has no length argument, so the caller must supply enough room for what the export
        /// writes.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetModelIdFromFileHeader(sbyte* filePath, sbyte* buffer);

        /// <summary>
        /// The date and time setters take plain ints, and the getters write through int pointers.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetDeviceDate(int dateLong);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern int Iec103SetDeviceTime(int timeLong);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetDeviceDate(int* dateLong);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetDeviceTime(int* timeLong);

        /// <summary>
        /// Returns void; both byte strings are caller-owned.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103SetStudioVersionAndBuildNumber(sbyte* version, sbyte* buildNumber);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe void Iec103SetDateFormatInEventLogs(sbyte* strDateFormat);

        /// <summary>
        /// Returns a raw byte-string pointer that is not freed on the managed side.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe sbyte* Iec103GetTelegramFilePath();

        /// <summary>
        /// The mode and counter reads write one int each through caller pointers.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadAuthenticationMode(int* mode);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadUnsuccessfulLoginCounter(int* cnt);

        /// <summary>
        /// The four login time and date reads take a caller buffer with no length argument.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadLastSuccessfulLoginTime(sbyte* pReceivedValue);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadLastSuccessfulLoginDate(sbyte* pReceivedValue);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadLastUnsuccessfulLoginTime(sbyte* pReceivedValue);

        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103ReadLastUnsuccessfulLoginDate(sbyte* pReceivedValue);

        /// <summary>
        /// Writes one int through the pointer v.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetSignatureKeysSupport(int* v);

        /// <summary>
        /// The caller passes the address of a local sbyte*, which holds the location string pointer
        /// after the call.
        /// </summary>
        [DllImport("studio.iec103bridge.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern unsafe int Iec103GetOnlineCellValueDeviceLocation(sbyte** ppStrLocation);
    }
}
