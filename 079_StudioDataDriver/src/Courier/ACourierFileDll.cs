/*
 * Declares the managed entry points into a native bridge library and a few helpers that wrap the
 * calls needing string conversion or error handling. Each native function is imported by exact
 * name with the cdecl convention, so every C# signature has to match its native export in argument
 * order, width and pointer depth. The path helpers set the library up: the parameterless overload
 * reads an install directory from the registry, and the other builds the data-model subdirectories
 * from it, passes each one to the library as a global offline value, then asks the library to read
 * its measurement-cell database. String arguments travel as null-terminated UTF-16 buffers from
 * ACourierDll.StrToPsz and are freed with ACourierDll.CourierMemFree right after the native call.
 * Returned text is copied into managed strings before its buffer is released.
 */
namespace Studio.Data.Driver.Courier
{
    using System;
    using System.Data;
    using System.Diagnostics;
    using System.IO;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Text;
    using Studio.Data.Driver.File;
    using Studio.Logger;

    public partial struct ACourierFileDll
    {
        /// <summary>
        /// Static and writable, so there is one value for the whole process and an assignment
        /// anywhere is seen by every reader.
        /// </summary>
        public static int m_iMaxDataLen = 81;

        /// <summary>
        /// Every import here uses the same library name. ExactSpelling makes the runtime look up
        /// exactly this entry-point name without trying A or W suffixed variants. Cdecl means the
        /// caller pops the arguments. A signature that disagrees with the export does not fail
        /// cleanly; it reads wrong values or unbalances the stack. The first call into the library
        /// loads it, and a missing library surfaces as DllNotFoundException at that call.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierRequestResetPassword();
        /// <summary>
        /// Takes no arguments. The int result is the native status, and no wrapper in this struct
        /// inspects it.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierRequestResetCyberSecurityBrickIntegratedPassword();
        /// <summary>
        /// Returns a raw pointer to UTF-16 text (a C# char is two bytes). A caller turns it into a
        /// string with new string(ptr), which copies up to the first null character. No matching
        /// free call is declared for this pointer.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetLastError();
        /// <summary>
        /// Maps an error code to text, returned as a UTF-16 pointer in the same way as
        /// CFWGetLastError.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetErrorText( int iError );
        /// <summary>
        /// Takes no arguments and returns only a status code.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWShut();
        /// <summary>
        /// Name and value both go in as null-terminated UTF-16 pointers. SetDataModelsPath below
        /// uses this setter with keys from ACourierDll and frees each value buffer as soon as the
        /// call returns.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetGlobalOffline( char* pName, char* pValue );
        /// <summary>
        /// Getter counterpart of the offline setter. It takes the name pointer and returns a UTF-16
        /// pointer.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetGlobalOffline( char* pName );
        /// <summary>
        /// Online counterpart of CFWSetGlobalOffline, with the same two UTF-16 pointer arguments.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetGlobalOnline( char* pName, char* pValue );
        /// <summary>
        /// The file name and data model are passed as UTF-16 pointers. pProgress is an int pointer
        /// the native side can write to during the call, so the int behind it must stay at a fixed
        /// address (pinned or unmanaged memory) until the call returns.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWLoadData( char* wFileName, char* wDataModel, int* pProgress );
        /// <summary>
        /// Takes the same lFileId that every per-file query below uses to identify the loaded data.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWReleaseData( int lFileId );
        /// <summary>
        /// The cancel pointer is paired with the progress pointer. Both are plain int addresses, so
        /// they must stay valid and fixed for the whole call.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSaveFile( int lFileId, char* wNewFileName, int* pProgress, int* pCancel );
        /// <summary>
        /// The group, column and cell counts below give the bounds for loops over the ids that the
        /// per-setting calls take.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetGroupsCount( int lFileId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetColumnsCount( int lFileId, int iGroupId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetColumnCellsCount( int lFileId, int iGroupId, int iColumnId );
        /// <summary>
        /// This starts the length-then-fetch pattern. Each *Len call reports a string length, and
        /// the matching getter copies into a caller-supplied dst buffer without being told its
        /// size. The buffer must therefore hold the length plus one char for the terminator, which
        /// is how CFWGetIndexString sizes its buffer.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetGroupNameLen( int lFileId, int iGroupId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetGroupName( char* dst, int lFileId, int iGroupId );
        /// <summary>
        /// Enum parameters are explicitly marshaled as 4-byte ints (I4), so the native side
        /// receives a plain 32-bit int.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetGroupFlag( int lFileId, int iGroupId, int iColumnId, [MarshalAs(UnmanagedType.I4)] CFWFlagId eFlagId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetColumnNameLen( int lFileId, int iGroupId, int iColumnId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetColumnName( char* dst, int lFileId, int iGroupId, int iColumnId );
        /// <summary>
        /// The return type is the enum itself, with no MarshalAs, so the result is marshaled as the
        /// enum's underlying integer type.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern CFWDataType CFWGetSettingType( int lFileId, int iGroupId, int iColumnId, int iRowId );
        /// <summary>
        /// Returns the column and row for a setting addressed by group, column and row ids, as
        /// plain ints.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetSettingColumn( int lFileId, int iGroupId, int iColumnId, int iRowId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetSettingRow( int lFileId, int iGroupId, int iColumnId, int iRowId );
        /// <summary>
        /// Setting names follow the length-then-fetch pattern: size the buffer from this length
        /// plus one, then call CFWGetSettingName.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetSettingNameLen( int lFileId, int iGroupId, int iColumnId, int iRowId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetSettingName( char* dst, int lFileId, int iGroupId, int iColumnId, int iRowId );
        /// <summary>
        /// Value length and value fetch both take a CFWValueId selector. Pass the same selector to
        /// both, or the buffer is sized for a different value than the one copied into it.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetSettingValueLen( int lFileId, int iGroupId, int iColumnId, int iRowId, [MarshalAs(UnmanagedType.I4)] CFWValueId valueId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetSettingValue( char* dst, int lFileId, int iGroupId, int iColumnId, int iRowId, [MarshalAs(UnmanagedType.I4)] CFWValueId valueId );
        /// <summary>
        /// Units follow the same pattern as values, with the same selector on both calls.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetSettingUnitLen( int lFileId, int iGroupId, int iColumnId, int iRowId, [MarshalAs(UnmanagedType.I4)] CFWValueId valueId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetSettingUnit( char* dst, int lFileId, int iGroupId, int iColumnId, int iRowId, [MarshalAs(UnmanagedType.I4)] CFWValueId valueId );
        /// <summary>
        /// Setting flags take a CFWFlagId, marshaled as a 4-byte int like the group flag above.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetSettingFlag( int lFileId, int iGroupId, int iColumnId, int iRowId, [MarshalAs(UnmanagedType.I4)] CFWFlagId eFlagId );
        /// <summary>
        /// Index strings are fetched in three steps: a count per setting, a length per string id,
        /// then the string itself. CFWGetIndexString below wraps the last two steps.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetSettingIdxStrsCount( int lFileId, int iGroupId, int iColumnId, int iRowId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetSettingIdxStringLen( int lFileId, int iGroupId, int iColumnId, int iRowId, int iStringId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetSettingIdxString( char* dst, int lFileId, int iGroupId, int iColumnId, int iRowId, int iStringId );
        /// <summary>
        /// Returns an int flag rather than a bool, so callers compare it with zero.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWIsSettingExcluded( int lFileId, int iGroupId, int iColumnId, int iRowId );
        /// <summary>
        /// Excluded cells are addressed by an index below CFWGetExcludedCellsCount.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetExcludedCellsCount( int lFileId );
        /// <summary>
        /// The column and row come back through two int out-pointers, which must point to writable
        /// ints.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetExcludedCell( int lFileId, int nCellIdx, int* pCellCol, int* pCellRow );
        /// <summary>
        /// The bool here has no MarshalAs, so it is marshaled as a 4-byte Win32 BOOL. The native
        /// parameter must be 4 bytes wide to match.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetSettingValue( char* value, int lFileId, int iGroupId, int iColumnId, int iRowId, bool reloadRequired );
        /// <summary>
        /// Takes the file id together with the progress and cancel pointers.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWWriteOnline( int lFileId, int* pProgress, int* pCancel );
        /// <summary>
        /// Reads a single value; the selector is marshaled as I4.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWReadOnlineValue( int lFileId, int iGroupId, int iColumnId, int iRowId, [MarshalAs(UnmanagedType.I4)] CFWValueId valueId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWWriteOnlineValue( int lFileId, int iGroupId, int iColumnId, int iRowId );
        /// <summary>
        /// Reads a whole column. It takes only a cancel pointer and no progress pointer.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWReadOnlineColumn( int lFileId, int iGroupId, int iColumnId, int* pCancel );
        /// <summary>
        /// The device catalogue lookups all carry a CFWFileType. Counts, lengths and names have to
        /// be queried with the same file type so their indices line up.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetDeviceTypesCount( [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetDeviceTypeNameLength( int iId, [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        /// <summary>
        /// Unlike the other name getters, this one takes dstSize, the capacity of dst, as well as
        /// dst itself.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetDeviceTypeName( char* dst, int dstSize, int iId, [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        /// <summary>
        /// The relay type goes in as a UTF-16 string, and the result is a count for that type.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetDeviceModelsCount( char* wRelayType, [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetDeviceModelNameLength( int iId, [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetDeviceModelName( char* dst, int iId, [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetDeviceLanguagesCount( char* wRelayType, int nModelIndex, [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        /// <summary>
        /// Language names, descriptions and full paths come back as UTF-16 pointers, keyed by a
        /// model index and a language index.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetDeviceLanguageName( int nModelIndex, int nLanguageIndex, [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetDeviceDataModelDescription( int nModelIndex, int nLanguageIndex, [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetDeviceDataModelFullPath( int nModelIndex, int nLanguageIndex, [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        /// <summary>
        /// Looks up a path by model name, issue, language and data model strings instead of by
        /// index.
        /// </summary>
        [DllImport( @"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl )]
        public unsafe static extern char* CFWGetDeviceDataModelFullPathByModelName( char* wModelName, char* wModelIssue, char* wLanguage, char* wDataModel, [MarshalAs( UnmanagedType.I4 )] CFWFileType eFileType );
        /// <summary>
        /// Takes only the model name and returns a UTF-16 pointer.
        /// </summary>
        [DllImport( @"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl )]
        public unsafe static extern char* CFWGetDeviceDataModelFullPathByModelNameWithoutScan( char* wModelName );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWModelIssue( int iId, [MarshalAs(UnmanagedType.I4)] CFWFileType eFileType );
        /// <summary>
        /// Maps a model number string to an issue string. Both are UTF-16.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWModelIssueFromModelNumber( char* wModelNumber );
        /// <summary>
        /// Takes model name, issue, language and data model as UTF-16 strings, plus progress and
        /// cancel pointers.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWNewData( char* wModelName, char* wModelIssue, char* wLanguage, char* wDataModel, int* pProgress, int* pCancel );
        /// <summary>
        /// The extract and send calls that follow mix UTF-16 path and model strings with the shared
        /// progress and cancel int pointers.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWExtractFullSettings( char* wFileName, char* wDataModel, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWExtractSettings( char* wFileName, char* wModelName, char* wModelIssue, char* wLanguage, char* wDataModel, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSendSettings( char* wFileName, char* wDataModel, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSendGroup( char* wFilePath, char* wDataModel, int nGroupId, int* pProgress, int* pCancel );
        /// <summary>
        /// Locations cross the boundary by address, as a pointer to a CourierLocations struct. The
        /// managed struct layout must match the native definition field for field.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSendLocations( int lFileId, CourierLocations* locations, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWExtractGroup( int lFileId, int nGroupId, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWExtractLocations( int lFileId, CourierLocations* locations, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWExtractColumn( int lFileId, int nGroupId, int nColumnId, int* pProgress, int* pCancel );
        /// <summary>
        /// menuCells must point at numberOfCells consecutive CourierMenuCellLocation entries. The
        /// count must not exceed what that memory holds.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWExtractMenuCells( int lFileId, CourierMenuCellLocation* menuCells, int numberOfCells, int* pProgress, int* pCancel );
        /// <summary>
        /// Takes a group number, a reference id and a file name. The two strings are UTF-16.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDownloadPSL( int iGroupNr, char* strReferenceID, char* wFileName, int* pProgress, int* pCancel );
        /// <summary>
        /// nCRC is passed by value as an int alongside the file, group and reference id.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWUploadPSL( char* wFileName, int nGroup, char* wReferenceId, int nCRC, int* pProgress, int* pCancel );
        /// <summary>
        /// Unlike most string parameters here, the date bounds are sbyte*, which are 8-bit
        /// character strings. They need a single-byte conversion, not the UTF-16 buffers that
        /// StrToPsz produces. The bool is marshaled as a 4-byte BOOL.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDownloadEvents( int iNumberOfEvents, bool bStartWithLatest, sbyte* strDateFrom, sbyte* strDateTo, int* pProgress, int* pCancel );
        /// <summary>
        /// This variant takes a file name and its date bounds as UTF-16 (char*), unlike
        /// CFWDownloadEvents.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDownloadEvsExe( char* wFileName, int iNumberOfEvents, bool bStartWithLatest, char* wGetFromDate, char* wGetToDate, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWLoadEvents( char* wFileName, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSaveEvents( char* wFileName, int* pProgress );
        /// <summary>
        /// Event retrieval goes through a count, a next call and a per-string-type length, each
        /// returning an int.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetEventsCount();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetEventNext();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetEventStrLen( int iStrType );
        /// <summary>
        /// Fills one event through thirteen pointers: five int outputs, seven UTF-16 text buffers
        /// and a 64-bit time value. Each text buffer must be large enough for its string.
        /// CFWGetEventStrLen takes a string-type selector and returns a length, which can be used
        /// to size the buffers before this call.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetEvent( int* pAddress, int* pColumn, int* pRow, int* pExtendendId, int* pExtensionType, char* wType, char* wTimeStamp, char* wDetails, char* wHeaderText, char* wModel, char* wPlantReference, char* wSystemDescription, long* pUnixTime );
        /// <summary>
        /// Reports a count through eventsCount and writes two timestamps into caller-supplied
        /// UTF-16 buffers.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWReadEventsCountAndBorderTimestamps( int* pProgress, int* pCancel, int* eventsCount, char* wOldestTimestamp, char* wLatestTimestamp );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDownloadDisturbances( int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDownloadDisturbsExe( char* wFileName, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWLoadDisturbances( char* wFileName, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSaveDisturbances( char* wFileName, int* pProgress, int* pCancel );
        /// <summary>
        /// Disturbance retrieval mirrors the event calls: a count, a next call and a length per
        /// string type.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetDisturbancesCount();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetDisturbanceNext();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetDisturbanceStrLen( int iStrType );
        /// <summary>
        /// The compressed indicator comes back as an int through a pointer, not as a bool.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetDisturbance( int* pID, char* wTimeStamp, int* isCompressed );
        /// <summary>
        /// The format and extract arguments are plain ints passed by value. The file name is
        /// UTF-16.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSaveOneDisturbance( int iIndex, int iComTradeFormat, char* wFileName, int* pProgress, int* pCancel, int iExtract );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSaveOneDisturbExe( int iIndex, int iComTradeFormat, char* wFileName, int* pProgress, int* pCancel, int iExtract );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDownloadGroups( int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDownloadGrpsExe( int* pProgress, int* pCancel );
        /// <summary>
        /// Returns a count with no arguments.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWDownloadGroupsCount();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSaveGroups( char* wFileName );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWLoadGroups( char* wFileName );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWOnlineGroupsCount();
        /// <summary>
        /// Online groups are addressed by an index below CFWOnlineGroupsCount. The id and the name
        /// are fetched separately.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWOnlineGroupId( int iIndex );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWOnlineGroupName( char* dst, int iIndex );
        /// <summary>
        /// The active group id is written through pGroupId, which must point to a writable int.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWReadActiveGroup( int* pGroupId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWActivateGroup( int iGroupId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWReadOnlineResetCells( char* wModelName, char* wDataModel );
        /// <summary>
        /// Takes model name, issue and data model strings together with progress and cancel
        /// pointers.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDownloadResetCellsExe( char* wModelName, char* wModelIssue, char* wDataModel, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSaveResetCells( char* wFileName );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWLoadResetCells( char* wFileName );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetResetableCellsCount();
        /// <summary>
        /// Resetable cells are addressed by an index below CFWGetResetableCellsCount. The real
        /// column and row come back as ints, and the name and value are written into caller
        /// buffers.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetResetableCell( int iResetableCellId, int* pRealCol, int* pRealRow, char* wCellName, char* wCellValue );
        /// <summary>
        /// Takes the real column and row that CFWGetResetableCell reports.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWResetCell( int iRealCol, int iRealRow );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWReadOnlineInfo();
        /// <summary>
        /// Each online relay getter returns either a UTF-16 pointer or an int and takes no
        /// arguments.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetOnlineRelayDescription();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetOnlineRelayPlant();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetOnlineRelayModelType();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetOnlineRelayModelName();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetOnlineRelayFirmware();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetOnlineRelaySerialNumber();
        /// <summary>
        /// These capability queries return int flags rather than bools.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetOnlineRelayCanExtractDSF();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetOnlineRelaySupportsDNPxfer();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetOnlineRelayCalvitecPx40Edition();
        /// <summary>
        /// The offline counterpart takes the file name as UTF-16. Its getters follow the same
        /// pointer-returning shape as the online ones.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWReadOfflineInfo( char* wFileName );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetOfflineRelayDescription();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetOfflineRelayModelType();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetOfflineRelayModelName();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetOfflineRelayModelIssue();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetLanguageFromFile( char* wFileName );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CFWGetHeaderDescription( int lFileId );
        /// <summary>
        /// The header description is set from a UTF-16 string for the given file id.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetHeaderDescription( int lFileId, char* wHeaderDescription );
        /// <summary>
        /// Each date and time part is a single byte, so the year must already be reduced to the
        /// range 0 to 255 before the call. Milliseconds get a full uint.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWSetDateTime( byte uYear, byte uMonth, byte uDayOfMonth, byte uHours, byte uMinutes, byte uSeconds, uint uMilliseconds );
        /// <summary>
        /// The address is one byte, so values range from 0 to 255.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWSetSetAddress( byte bNewAddress );
        /// <summary>
        /// Takes the level as an int and the new password as UTF-16.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetPassword( int iLevel, char* wNewPassword );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetPasswordCyberSecurityBrickIntegrated( char* wNewPassword );
        /// <summary>
        /// The bool here is marshaled as a 4-byte BOOL because it has no MarshalAs.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetPasswordForCSEd3( char* username, char* wNewPassword, bool passwordDisabled );
        /// <summary>
        /// Two int out-pointers receive the levels and the current level.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWFetchPasswordLevels( int* pLevels, int* pCurrentLevel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWSetPasswordControl( int iLevel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierGetBreakersStatus( int load );
        /// <summary>
        /// Takes a pointer to a caller-supplied CourierBreakerList. CourierReleaseBreakerListItems
        /// is declared with the same pointer type for releasing its items.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierGetBreakerList( CourierBreakerList* structBreakerList );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern void CourierReleaseBreakerListItems( CourierBreakerList* pBreakerList );
        /// <summary>
        /// Opening and closing address a breaker by id and report progress through an int pointer.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierOpenBreakerByID( int breakerID, int* pProgress );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierCloseBreakerByID( int breakerID, int* pProgress );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CourierBreakerTextByID( int breakerID );
        /// <summary>
        /// The error list is walked with opaque position and item pointers. Each getter that
        /// returns a pointer has a Release call of matching type declared beside it.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern void CourierErrorListClear();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierErrorListGetCount();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern globalErrorListItemPos* CourierErrorListGetHeadPos();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern void CourierErrorListReleaseItemPos( globalErrorListItemPos* A_0 );
        /// <summary>
        /// Takes the position pointer from CourierErrorListGetHeadPos and returns an item pointer.
        /// Item text and log text are read from that item.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern globalErrorListItem* CourierErrorListGetNextItem( globalErrorListItemPos* itemPos );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern void CourierErrorListReleaseItem( globalErrorListItem* item );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CourierErrorListGetItemText( globalErrorListItem* item );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern char* CourierErrorListGetItemLogText( globalErrorListItem* item );
        /// <summary>
        /// Connect and disconnect requests take no arguments and return a status.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierRequestConnect();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CourierRequestDisconnect();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWReadMeasurementCellsDatabase();
        /// <summary>
        /// The measurement file path is an 8-bit string (sbyte*), not UTF-16.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWOpenMeasurementFile( sbyte* szPath );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWCloseMeasurementFile( int lFileId );
        /// <summary>
        /// The model goes in as UTF-16, and progress and cancel go in as int pointers.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierRequestGetMeasurementCells( int lFileId, char* szModel, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CourierRequestGetMeasurementValues( int lFileId, int* pProgress, int* pCancel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetMeasurementCellsCount( int lFileId );
        /// <summary>
        /// Measurement cells are addressed by an index below CFWGetMeasurementCellsCount.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetMeasurementCellColumn( int lFileId, int nIndex );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetMeasurementCellRow( int lFileId, int nIndex );
        /// <summary>
        /// Names and values come back as 8-bit string pointers (sbyte*), unlike the UTF-16 getters
        /// above.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern sbyte* CFWGetMeasurementCellName( int lFileId, int nIndex );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern sbyte* CFWGetMeasurementCellValue( int lFileId, int nIndex );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWLoadPSLFile( char* wFileName, int* pProgress, int* pCancel );
        /// <summary>
        /// Takes a file name and a model as UTF-16 and returns a status.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWCheckPSLFile( char* wFileName, char* wModel );
        [DllImport( @"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl )]
        public unsafe static extern int CFWCreatePslFile( char* wFilePath, char* wModelNumber, char* wDefaultFilePath );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWCheckC32CS();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetReadOnlyMode();
        /// <summary>
        /// The value crosses the boundary by address, as a CourierValue struct. reportErrors is an
        /// int, not a bool.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetOnlineValue( int cellAddress, CourierValue* value, int reportErrors );
        /// <summary>
        /// This variant also takes a pointer to a CourierValueLimits struct.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetOnlineValueExt( int cellAddress, CourierValue* value, CourierValueLimits* limits, int reportErrors );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWGetOnlineValueWithoutLimits( int cellAddress, CourierValue* value, int reportErrors );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetOnlineValue( int cellAddress, CourierValue* value, int reportErrors );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetOnlineValue_BF03( int cellAddress, CourierValue* value, int reportErrors );
        /// <summary>
        /// Takes the same CourierValue pointer type that the online getters fill.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWFreeValueStruct( CourierValue* value );
        /// <summary>
        /// The three match predicates take offline and online model strings, plus issue strings in
        /// the last one, and return int results.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWIsTypeMatch( char* wOfflineModel, char* wOnlineModel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWIsModelMatch( char* wOfflineModel, char* wOnlineModel );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWIsIssueMatch( char* wOfflineModel, char* wOfflineIssue, char* wOnlineModel, char* wOnlineIssue );
        /// <summary>
        /// SetUILanguage below wraps this call.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWSetUILanguage( char* wCultureName );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWReloadFile( int lFileId );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWCopyGroupTo( int lFileId, int iGroupId, int iDstGroupId );
        /// <summary>
        /// The device count and per-index name go together; the name comes back as an 8-bit string.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWGetTAPIDevicesCount();
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern sbyte* CFWModemGetName( int devIndex );
        /// <summary>
        /// The I1 return marshaling reads the result as a one-byte bool. Without it the runtime
        /// would expect a 4-byte BOOL and take the upper bytes into account.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        [return: MarshalAs( UnmanagedType.I1 )]
        public static extern bool CFWModemIsConnectionEstablished();
        /// <summary>
        /// This and the next two predicates also return one-byte bools and take a UTF-16 model
        /// number.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        [return: MarshalAs( UnmanagedType.I1 )]
        public unsafe static extern bool CFWIsEthernetCALVITECCard( char* modelNumber );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        [return: MarshalAs( UnmanagedType.I1 )]
        public unsafe static extern bool CFWIsIEC61850Protocol( char* modelNumber );
        [DllImport( @"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl )]
        [return: MarshalAs( UnmanagedType.I1 )]
        public unsafe static extern bool CFWIsPx40Device( char* modelNumber );
        /// <summary>
        /// Returns a length as an int with no arguments.
        /// </summary>
        [DllImport( @"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl )]
        public static extern int CFWGetPx40ModelNumberLength();
        /// <summary>
        /// Maximum lengths and counts come back through int out-pointers, and the return value is a
        /// status.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDetermineCSPasswordMaxLength( int* passwordLength );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDetermineCSUsernameMaxLength( int* usernameLength );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWExtractCSUsernamesCount( int* countUsernames );
        /// <summary>
        /// sbyte*** is the address of a pointer to an array of 8-bit string pointers, which the
        /// call writes through.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWExtractCSAvailableUsernames( sbyte*** availableUsers );
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWExtractCSVersion( int* csVersion );
        /// <summary>
        /// Through a bool* the native side writes a single byte, since an unmanaged C# bool
        /// occupies one byte.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public unsafe static extern int CFWDetermineCSSATSupported( bool* isSATSupported );
        /// <summary>
        /// Takes a cell address as an int and returns a status.
        /// </summary>
        [DllImport(@"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl)]
        public static extern int CFWCheckWhetherDeviceIsReadyForTransmission( int cellAddress );
        /// <summary>
        /// Returns a one-byte bool, marshaled as I1 like the predicates above.
        /// </summary>
        [DllImport( @"Studio.CourierSARBridge.dll", ExactSpelling = true, CallingConvention = CallingConvention.Cdecl )]
        [return: MarshalAs( UnmanagedType.I1 )]
        public static extern bool CourierCheckIfLastPortOpenedUsingSecureComm();

        /// <summary>
        /// Turns the native check into 0 for success and -1 for any failure. A native result of 3,
        /// for example, is logged and becomes -1. A missing library or entry point throws on the
        /// call and also yields -1, so callers cannot tell the two cases apart.
        /// </summary>
        public static int CheckC32CS()
        {
            int iRetVal;
            try
            {
                // This call sits inside try because any exception raised by the call, such as a
                // missing library or entry point, is caught below and turned into -1.
                iRetVal = ACourierFileDll.CFWCheckC32CS();
                if( (int)iRetVal != 0 )
                {
                    // Debug.WriteLine only produces output in builds where DEBUG is defined. In
                    // other builds the -1 is the only trace of the failure.
                    Debug.WriteLine( "Studio::Data::Driver::Courier::ACourierFileDll::CheckC32CS(): " +
                        "ACourierFileDll::CFWCheckC32CS() failed: " + iRetVal );
                    return -1;
                }
            }
            catch( Exception e )
            {
                // Only e.Message is logged, not the stack trace.
                Debug.WriteLine( "Studio::Data::Driver::Courier::ACourierFileDll::CheckC32CS(): " +
                    "ACourierFileDll::CFWCheckC32CS() exception occured: " + e.Message );
                return -1;
            }

            return 0;
        }

        /// <summary>
        /// Returns -1 for a null path and -2 if the first native call throws. Otherwise it returns
        /// 0, even when the later setters or the measurement database read report failure, because
        /// their results are not checked.
        /// </summary>
        public unsafe static int SetDataModelsPath( string sInstallDirPath )
        {
            if( sInstallDirPath == null )
            {
                return -1;
            }

            // Path.Combine returns the second part alone when it is rooted. Any of these directory
            // constants that is an absolute path would therefore ignore sInstallDirPath.
            string sCourierRootPath = Path.Combine( sInstallDirPath, ACourierDll.CourierSnRDir );
            string sPslPath = Path.Combine( sInstallDirPath, ACourierDll.CourierSnRSetDataModelsDir );
            string sDnpPath = Path.Combine( sInstallDirPath, ACourierDll.CourierSnRDnpDataModelsDir );
            string sPxsetPath = Path.Combine( sInstallDirPath, ACourierDll.CourierPslDataModelsDir );
            string sLngPath = Path.Combine( sInstallDirPath, ACourierDll.CourierMenuLngDataModelsDir );
            string sCelPath = Path.Combine( sInstallDirPath, ACourierDll.CourierMonitorCelDataModelsDir );
            string sGslPath = Path.Combine( sInstallDirPath, ACourierDll.CourierGooseGslDataModelsDir );
            string sRdfPath = Path.Combine( sInstallDirPath, ACourierDll.CourierSnRRdfDir );

            // The install directory and all eight subdirectories go through CheckDirectory before
            // any path is passed to the library.
            ADll.CheckDirectory( sInstallDirPath );
            ADll.CheckDirectory( sCourierRootPath );
            ADll.CheckDirectory( sPslPath );
            ADll.CheckDirectory( sDnpPath );
            ADll.CheckDirectory( sPxsetPath );
            ADll.CheckDirectory( sLngPath );
            ADll.CheckDirectory( sCelPath );
            ADll.CheckDirectory( sGslPath );
            ADll.CheckDirectory( sRdfPath );

            // The native UTF-16 copy is freed in the finally block whether the native call returns
            // or throws.
            char* pFullPath = ACourierDll.StrToPsz( sPslPath );
            try
            {
                // This is the first native call in the method and the only guarded one. A missing
                // library shows up here, and the method returns -2 before any other key is set.
                // The value stored under CfwSetDataModelsPathKey is sPslPath, which is built from
                // CourierSnRSetDataModelsDir.
                CFWSetGlobalOffline( ACourierDll.CfwSetDataModelsPathKey, pFullPath );
            }
            catch( DllNotFoundException e )
            {
                // DllNotFoundException gets its own catch, but it ends the same way as the general
                // catch: the message goes to the event log and the method returns -2.
                Debug.WriteLine( "Studio::Data::Driver::Courier::ACourierFileDll::SetDataModelsPath(): " + e.Message );
                EventLogger.Instance.WriteError( e.Message );
                return -2;
            }
            catch( Exception e )
            {
                // The general catch writes the full ToString, stack trace included, to Debug, but
                // only the message to the event log.
                Debug.WriteLine( "Studio::Data::Driver::Courier::ACourierFileDll::SetDataModelsPath(): " + e.ToString() );
                EventLogger.Instance.WriteError( e.Message );
                return -2;
            }
            finally
            {
                if( pFullPath != null )
                {
                    ACourierDll.CourierMemFree( pFullPath );
                }
            }

            // The remaining keys are set outside any try, so exceptions from these calls propagate
            // to the caller. Each native return value is ignored, and each buffer is freed right
            // after its call.
            char* pFullPathDnp = ACourierDll.StrToPsz( sDnpPath );
            CFWSetGlobalOffline( ACourierDll.CfwDnpDataModelsPathKey, pFullPathDnp );
            ACourierDll.CourierMemFree( pFullPathDnp );

            // sPxsetPath, built from CourierPslDataModelsDir, is the value stored under
            // CfwPslDataModelsPathKey.
            char* pFullPathPsl = ACourierDll.StrToPsz( sPxsetPath );
            CFWSetGlobalOffline( ACourierDll.CfwPslDataModelsPathKey, pFullPathPsl );
            ACourierDll.CourierMemFree( pFullPathPsl );

            char* pFullPathLng = ACourierDll.StrToPsz( sLngPath );
            CFWSetGlobalOffline( ACourierDll.CfwLngDataModelsPathKey, pFullPathLng );
            ACourierDll.CourierMemFree( pFullPathLng );

            char* pFullPathCel = ACourierDll.StrToPsz( sCelPath );
            CFWSetGlobalOffline( ACourierDll.CfwCelDataModelsPathKey, pFullPathCel );
            ACourierDll.CourierMemFree( pFullPathCel );

            char* pFullPathGsl = ACourierDll.StrToPsz( sGslPath );
            CFWSetGlobalOffline( ACourierDll.CfwGslDataModelsPathKey, pFullPathGsl );
            ACourierDll.CourierMemFree( pFullPathGsl );

            char* pFullPathRdf = ACourierDll.StrToPsz( sRdfPath );
            CFWSetGlobalOffline( ACourierDll.CfwRdfPathKey, pFullPathRdf );
            ACourierDll.CourierMemFree( pFullPathRdf );

            // The Courier root and the install directory themselves are set after all the
            // data-model directories.
            char* pFullPathCourier = ACourierDll.StrToPsz( sCourierRootPath );
            CFWSetGlobalOffline( ACourierDll.CfwSnRCourierPathKey, pFullPathCourier );
            ACourierDll.CourierMemFree( pFullPathCourier );

            char* pFullPathRoot = ACourierDll.StrToPsz( sInstallDirPath );
            CFWSetGlobalOffline( ACourierDll.CfwInstallPathKey, pFullPathRoot );
            ACourierDll.CourierMemFree( pFullPathRoot );

            // This runs only after every path key has been set. A nonzero result is written to
            // Debug and nothing else happens; the method still returns 0.
            if( CFWReadMeasurementCellsDatabase() != 0 )
            {
                Debug.WriteLine( "Studio::Data::Driver::Courier::ACourierFileDll::SetDataModelsPath(): " +
                    "Cannot read measurement cells database" );
            }

            return 0;
        }

        /// <summary>
        /// Reads the install directory from the registry, passing an empty string as the default,
        /// and forwards it to the overload above. Only a null result returns -1 here; every other
        /// value, the return codes included, is decided by that overload.
        /// </summary>
        public static int SetDataModelsPath()
        {
            string sKey = ACourierDll.CourierDataModelsRegistryKey;
            string sName = ACourierDll.StudioInstallDirRegistryName;
            string sDefaultValue = string.Empty;
            string sInstallDirPath = ADll.GetValueFromRegistry( sKey, sName, sDefaultValue );

            if( sInstallDirPath == null )
            {
                return -1;
            }

            return SetDataModelsPath( sInstallDirPath );
        }

        /// <summary>
        /// Returns the native status unchanged. The culture-name buffer is freed right after the
        /// call, so the pointer is valid only for the duration of the call.
        /// </summary>
        public unsafe static int SetUILanguage( string sCultureName )
        {
            char* pCultureName = ACourierDll.StrToPsz( sCultureName );
            int iRetVal = ACourierFileDll.CFWSetUILanguage( pCultureName );
            ACourierDll.CourierMemFree( pCultureName );
            return iRetVal;
        }

        /// <summary>
        /// Fetches in two steps: ask for the length, allocate length plus one chars, copy the
        /// string in, then free the buffer. Returns null when the length is negative or the fetch
        /// returns nonzero. Otherwise the text is re-decoded through code page 1252 by
        /// SetStringEncoding.
        /// </summary>
        public unsafe static string CFWGetIndexString( int lFileId, int iGroupId, int iColumnId, int iCellId, int iStringId )
        {
            char* pBuffer;
            int nLength = CFWGetSettingIdxStringLen( lFileId, iGroupId, iColumnId, iCellId, iStringId );

            // A zero length is accepted and still gets a one-char buffer, so only a negative
            // length skips the fetch.
            if( nLength >= 0 )
            {
                // sizeof(char) is 2, so the byte count is 2 * (nLength + 1). For nLength = 5 that
                // is 12 bytes: five UTF-16 chars plus a null terminator.
                pBuffer = (char*)ACourierDll.CourierMemAlloc( (uint)sizeof( char ) * ( (uint)nLength + 1 ) );
                string strValue = null;

                // new string(char*) copies up to the first null char, so the result relies on the
                // getter terminating the buffer. The copy is made before the buffer is freed.
                if( CFWGetSettingIdxString( pBuffer, lFileId, iGroupId, iColumnId, iCellId, iStringId ) == 0 )
                    strValue = new string( pBuffer );
                // Runs on both the success and the failure path, before either return.
                ACourierDll.CourierMemFree( pBuffer );

                if( strValue == null )
                    return null;

                // In the event that the 'strValue' string contains extended ASCII, the proper encoding must be specified.
                return SetStringEncoding( strValue, 1252 );
            }

            return null;
        }

        /// <summary>
        /// Re-decodes a string by taking its bytes from Encoding.Default and reading them back as
        /// the given code page. The result depends on the machine's default encoding. If
        /// Encoding.Default is UTF-8, for example, 'é' becomes the bytes C3 A9, which code page
        /// 1252 reads as the two characters 'Ã' and '©'. If the default is itself code page 1252,
        /// the text comes back unchanged.
        /// </summary>
        public static String SetStringEncoding( String strValue, int codepage )
        {
            byte[] convBytes = Encoding.Default.GetBytes( strValue );

            // Encoding.GetEncoding throws for a code page the runtime does not provide, and this
            // method does not catch that exception.
            return Encoding.GetEncoding( codepage ).GetString( convBytes );
        }

        /// <summary>
        /// These are callback shapes with raw pointer parameters. No UnmanagedFunctionPointer
        /// attribute is applied, so when marshaled to a function pointer they use the platform
        /// default calling convention, not the Cdecl of the imports. An instance handed to native
        /// code must stay referenced from managed code for as long as native code may call it, or
        /// the garbage collector can reclaim it.
        /// </summary>
        public unsafe delegate int GetPasswordDelegate( DeviceInfo* A_0, sbyte** A_1, int A_2, int* A_3, int A_4, int A_5 );

        /// <summary>
        /// The sbyte** parameters are addresses of 8-bit string pointers. The int parameters are
        /// passed by value next to them.
        /// </summary>
        public unsafe delegate int GetUsernameAndPasswordCSEd3Delegate( DeviceInfo* A_0, sbyte** A_1, int A_2, sbyte** A_3, int A_4, sbyte** A_5, int A_6, int A_7, int A_8 );

        /// <summary>
        /// This shape mixes sbyte** string slots with one int* out-parameter and plain ints.
        /// </summary>
        public unsafe delegate int GetUsernameAndPasswordDelegate( DeviceInfo* A_0, sbyte** A_1, int A_2, sbyte** A_3, int* A_4, int A_5, int A_6, int A_7 );

        /// <summary>
        /// Takes 8-bit string pointers, a ushort and two byte pointers.
        /// </summary>
        public unsafe delegate int LogSecurityEventDelegate( sbyte* A_0, ushort A_1, sbyte* A_2, byte* A_3, byte* A_4 );

        public unsafe delegate int PasswordAcceptedDelegate( sbyte* A_0 );

        /// <summary>
        /// This is the only delegate here with no parameters and a void return, so it needs no
        /// unsafe context.
        /// </summary>
        public delegate void AuthorizationCancelledDelegate();

        /// <summary>
        /// Takes one 8-bit string pointer, the same shape as PasswordAcceptedDelegate.
        /// </summary>
        public unsafe delegate int UsernameAndPasswordAcceptedDelegate( sbyte* A_0 );
    }
}
