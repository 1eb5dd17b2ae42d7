/*
 * Wraps a DNP file that lives in a native bridge and is identified by an integer handle, where -1
 * or any negative value means no file is open. Create validates the bridge and its inputs, frees
 * any earlier handle, asks the bridge for a new handle, saves through Write, then frees the handle
 * again. Header comments and data model lookups run under one static lock shared by all instances.
 * The match checks copy strings into unmanaged memory and treat a native 0 as a match. DoCompare
 * opens the file on demand, maps native comparison codes onto Error, and closes only a file it
 * opened itself. Defining DEBUG keeps the Debug calls compiled in this file in every build.
 */
#define DEBUG
using System;
using System.Text;
using System.Diagnostics;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.IO;

using Melrovex.Globalization;

using Studio.Data.Driver.File;
using Studio.Data.Model.Configuration;
using Studio.Data.Driver;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Class represents file file format according Courier standard
    /// </summary>
    public partial class ACourierDNPFile : AFileHeadered
    {
        /// <summary>
        /// A parameterless notification with no payload, matching the one in the binary file base.
        /// </summary>
        public delegate void AuthenticationCancelled();

        protected AuthenticationCancelled authCancelledCallback;

        /// <summary>
        /// The members take consecutive values: OK 0, OperationFailed 1, InvalidParams 2,
        /// LibraryNotInitialized 3, and so on up to WritingComparisonResultFileFailed 8. The
        /// overrides return these as int, and DoCompare casts Read's int result back to Error, so
        /// the numbering must stay stable.
        /// </summary>
        public enum Error
        {
            OK = 0,
            OperationFailed,

            InvalidParams,
            LibraryNotInitialized,
            OperationNotSupported,

            ReadingHeaderFailed,
            ModelsNotMatch,

            CreatingComparisonResultFileFailed,
            WritingComparisonResultFileFailed,
        }

        /// <summary>
        /// This is the handle value for "no file". IsOpened tests FileId &gt;= 0, so any negative
        /// handle returned by the native bridge also counts as closed.
        /// </summary>
        public static int IdxInitValue = -1;

        /// <summary>
        /// Static, so a single lock serializes header comment reads and data model path lookups
        /// across every instance and the static GetDataModelFullName.
        /// </summary>
        private static object m_oMonitoredObject = new Object();

        /// <summary>
        /// Holds the handle set by Create from CourierDnpNewFileEx and reset to IdxInitValue by
        /// ReleaseDescriptor. FileId exposes it read-only.
        /// </summary>
        private int m_lFileId;

        /// <summary>
        /// Created once in the constructor, returned by SettingsCollection, and cleared and
        /// disposed by ReleaseBuffers during disposal.
        /// </summary>
        private ASettingsGroup mSettings;
        //---------------Construction-------------------

        /// <summary>
        /// Default constructor
        /// </summary>
        public ACourierDNPFile ()
		{
            // bSuccess becomes true only after every step finishes. If creating the settings group
            // throws, the finally block disposes the base before the exception propagates.
            bool bSuccess = false;
            try
            {
                // initialize private members and services
                m_lFileId = IdxInitValue;

                mSettings = new ACourierDNPSettingsGroup();

                // if we arrived here, the constructor was a success
                bSuccess = true;
            }
            finally
            {
                if (!bSuccess)
                {
                    base.Dispose(true);
                }
            }
        }

        // This method releases (deallocates) all resources allocated by current object.
        private void ReleaseBuffers()
        {
            // Clears the group's contents before disposing it. A null group, which only happens if
            // construction failed, is skipped.
            if(mSettings != null)
            {
                mSettings.Clear();
                if (mSettings is IDisposable)
                    mSettings.Dispose();
            }
        }

        #region File operations

        /// <summary>
        /// Returns -1 when no handle is open, -3 if the native call or the marshaling throws, and 0
        /// otherwise. The lock keeps concurrent native header reads apart.
        /// </summary>
        protected override unsafe int FileHeaderDescriptionLoad()
        {
            string strInfo = null;
            IntPtr pNativeInfo;

            lock (m_oMonitoredObject)
            {
                // test if driver opened file
                if (!IsOpened())
                {
                    Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile"
                        + "::FileHeaderDescriptionLoad(): "
                        + "ACourierDNPFile::FileHeaderDescriptionLoad()" + ": File is not opened.");
                    return -1;
                }

                strInfo = String.Empty;

                try
                {
                    // The bridge returns a pointer to a null-terminated ANSI string.
                    // PtrToStringAnsi copies it into a managed string up to the terminator.
                    pNativeInfo = (IntPtr)ACourierDNPDll.CourierDnpGetFileComments(FileId);
                    if (pNativeInfo != IntPtr.Zero)
                    {
                        // Direct marshaling from ASCII string to managed string
                        strInfo = Marshal.PtrToStringAnsi(pNativeInfo);
                    }
                    // A null native pointer leaves strInfo as String.Empty, so the header
                    // description is cleared rather than kept from a previous load.
                    UserHeaderDescription = strInfo;
                }
                catch (Exception ex)
                {
                    Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile"
                        + "::FileHeaderDescriptionLoad(): "
                        + "ACourierDNPFile::FileHeaderDescriptionLoad()" + ": Error: " + ex.Message);

                    return -3;
                }
            }
            return (int)Error.OK;
        }

        public override string GetLanguageFromFile()
        {
            return String.Empty;
        }

        /// <summary>
        /// This is a plain ordinal substring test: any device model string that contains this
        /// file's Type anywhere counts as a match. Type must not be null, because string.Contains
        /// throws on a null argument.
        /// </summary>
        public override bool CheckModelMatch(DataDevice device)
        {
            if (device.Model.Contains(Type))
                return true;
            return false;
        }

        /// <summary>
        /// Despite the name, this compares this file's Model, not its Type, with the device model.
        /// Both are copied to unmanaged UTF-16 memory for the native check, where a return of 0
        /// means a match.
        /// </summary>
        public override bool IsTypeMatch(DataDevice device)
        {
            IntPtr pModel1, pModel2;

            pModel1 = Marshal.StringToHGlobalUni(Model);
            pModel2 = Marshal.StringToHGlobalUni(device.Model);

            int iRes = ACourierFileDll.CFWIsTypeMatch(pModel1, pModel2);

            Marshal.FreeHGlobal(pModel1);
            Marshal.FreeHGlobal(pModel2);

            if (iRes == 0) return true;

            return false;
        }

        /// <summary>
        /// Uses the same marshaling as IsTypeMatch but calls the native model check; only a 0
        /// result is a match.
        /// </summary>
        public override bool IsModelMatch(DataDevice device)
        {
            IntPtr pModel1, pModel2;

            pModel1 = Marshal.StringToHGlobalUni( Model );
            pModel2 = Marshal.StringToHGlobalUni( device.Model );

            int iRes = ACourierFileDll.CFWIsModelMatch(pModel1, pModel2);
  
            Marshal.FreeHGlobal(pModel1);
            Marshal.FreeHGlobal(pModel2);

            if (iRes == 0 ) return true;
            return false;
        }

        /// <summary>
        /// Passes four strings in a fixed order: file model, file issue, device model, device
        /// issue. The native call therefore compares model and issue pairs together, and 0 again
        /// means a match.
        /// </summary>
        public override bool IsIssueMatch(DataDevice device)
        {
            IntPtr pFileIssue, pFileModel, pDevIssue, pDevModel;

            pFileModel = Marshal.StringToHGlobalUni(Model);
            pFileIssue = Marshal.StringToHGlobalUni(Issue);
            pDevModel = Marshal.StringToHGlobalUni(device.Model);
            pDevIssue = Marshal.StringToHGlobalUni(device.ModelIssue);

            int iRes = ACourierFileDll.CFWIsIssueMatch(pFileModel, pFileIssue, pDevModel, pDevIssue);

            Marshal.FreeHGlobal(pFileModel);
            Marshal.FreeHGlobal(pFileIssue);
            Marshal.FreeHGlobal(pDevModel);
            Marshal.FreeHGlobal(pDevIssue);

            if (iRes == 0) return true;

            return false;
        }

        /// <summary>
        /// Checks in this order: bridge initialized, otherwise LibraryNotInitialized (3). It then
        /// builds the path, stores the header description and settings descriptions into the native
        /// data, and asks the bridge to save. Any nonzero native result or exception returns
        /// OperationFailed (1); success returns 0.
        /// </summary>
        public override int Write()
        {
            string strFileComplete;

            int iRes;

            uint byExistsEnd;

            int iDoneValue;

            IntPtr pNativeStr;

            if (!DriverManager.GetInstance().DNPBridgeInitialized)
            {
                Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Write(): "
                    + "CourierDNPBridge library is not initialized.");
                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Courier::ACourierDNPFile::Write" + "() end.");
                Debug.Flush();

                return (int)Error.LibraryNotInitialized;
            }

            // Path.Combine throws if FilePath or FileName is null. For example, FilePath C:\Data
            // and FileName a.dnp give C:\Data\a.dnp.
            strFileComplete = Path.Combine(FilePath, FileName);

            // The combined path is empty only when both parts are empty; the assertion flags that
            // case in debug output.
            byExistsEnd = (!String.IsNullOrEmpty(strFileComplete)) ? (uint)1 : (uint)0;

            Debug.Assert(byExistsEnd != 0);

            Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Write(): "
                + strFileComplete);

            // Starting at -1 means an exception in CourierDnpStoreData leaves a nonzero code, so
            // the method still returns OperationFailed.
            iRes = -1;
            // These run before the native store so the header text and settings descriptions are
            // written into the bridge's data, and so into the saved file.
            FileHeaderDescriptionStore();
            SettingsDescriptionsBuild();

            // An empty path is passed as a zero pointer, and Marshal.FreeHGlobal ignores
            // IntPtr.Zero, so the finally block needs no extra check.
            if(String.IsNullOrEmpty(strFileComplete))
            {
                pNativeStr = (IntPtr)0;
            }
            else
            {
                pNativeStr = Marshal.StringToHGlobalAnsi(strFileComplete);
            }

            try
            {
                iRes = ACourierDNPDll.CourierDnpStoreData(FileId, pNativeStr);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Write(): "
                    + ex.Message);
            }
            finally
            {
                Marshal.FreeHGlobal(pNativeStr);
            }

            if (0 != iRes)
            {
                iDoneValue = iRes;
                Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Write(): "
                    + "CourierDnpStoreData() failed [" + iDoneValue.ToString() + "].");

                return (int)Error.OperationFailed;
            }

            Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Write(): "
                + "Operation success.");

            return (int)Error.OK;
        }

        /// <summary>
        /// Routes through DownloadFast, so an override of DownloadFast changes both entry points.
        /// </summary>
        public override int Download()
        {
            return DownloadFast();
        }

        /// <summary>
        /// Function releases bridge's file descriptor
        /// </summary>
        public override void ReleaseDescriptor()
        {
            int iRet;

            Exception ex = null;

            if (IsOpened())
            {
                iRet = -1;
                try
                {
                    iRet = ACourierDNPDll.CourierDnpReleaseData(FileId);
                }
                catch (Exception e)
                {
                    ex = e;
                    Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::ReleaseDescriptor(): "
                        + ex.Message);
                }

                if (0 != iRet)
                {
                    int iDone = iRet;
                    Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::ReleaseDescriptor(): "
                        + "CourierDnpReleaseData() failed [" + iDone.ToString() + "]. "
                        + "Can't release file descriptor.");
                }
                else
                {
                    Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::ReleaseDescriptor(): "
                        + "CourierDnpReleaseData() suceess. File descriptor released.");
                }
                m_lFileId = ACourierDNPFile.IdxInitValue;
            }
        }

        /// <summary>
        /// Function returns true if file is already open
        /// </summary>
        /// <returns>boolean</returns>
        public override bool IsOpened()
        {
            // Any non-negative handle counts as open, including 0.
            return (FileId >= 0);
        }

        /// <summary>
        /// Function creates new file with latest header compatible with requested
        /// device type and device model
        /// </summary>
        /// <returns>error code</returns>
        public override int Create()
        {
            IntPtr pType, pModel, pLanguage;

            int iDoneValue;
            int iRes;

            int rtc;
            Error eRetCode = Error.OK;

            if (!DriverManager.GetInstance().DNPBridgeInitialized)
            {
                Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Create(): "
                    + "CourierDNPBridge library is not initialized.");
                Debug.Unindent();
                Debug.Write(DateTime.Now.ToLongTimeString());
                Debug.WriteLine(" " + "Studio::Data::Driver::Courier::ACourierDNPFile::Create" + "() end.");
                Debug.Flush();

                return (int)Error.LibraryNotInitialized;
            }

            if (!String.IsNullOrEmpty(Type) && !String.IsNullOrEmpty(Model) && !String.IsNullOrEmpty(Language))
            {
                if (!String.IsNullOrEmpty(FilePath) && !String.IsNullOrEmpty(FileName))
                {
                    if (!DriverManager.IsDNP3Protocol(Model))
                    {
                        // test if driver finds template for specified model number
                        Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Create(): "
                            + "Cannot find template for specified model number: "
                            + Model);

                        iDoneValue = FileId;
                        Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Create(): "
                        + "Create() failed [" + iDoneValue.ToString() + "].");
                        return (int)Error.OperationFailed;
                    }

                    // Frees any handle this instance already holds, so the new handle does not
                    // overwrite it without a release.
                    ReleaseDescriptor();

                    pType = Marshal.StringToHGlobalAnsi(Type);
                    pModel = Marshal.StringToHGlobalAnsi(Model);
                    pLanguage = Marshal.StringToHGlobalAnsi(Language);

                    try
                    {
                        // If the native call throws, m_lFileId stays at IdxInitValue from the
                        // release above, so the IsOpened check that follows reports the failure.
                        m_lFileId = ACourierDNPDll.CourierDnpNewFileEx(pType, pModel, pLanguage);
                    }
                    catch (Exception ex)
                    {
                        Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Create(): "
                            + ex.Message);
                        Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Create(): "
                            + "CourierDnpNewFile() failed - exception occured.");
                    }
                    finally
                    {
                        Marshal.FreeHGlobal(pType);
                        Marshal.FreeHGlobal(pModel);
                        Marshal.FreeHGlobal(pLanguage);
                    }

                    if (!IsOpened())
                    {
                        iDoneValue = FileId;
                        Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Create(): "
                            + "CourierDnpNewFile() failed [" + iDoneValue.ToString() + "].");
                        return (int)Error.OperationFailed;
                    }

                    // Write saves the freshly created native data to FilePath/FileName using the
                    // new handle. The handle is then released at the end whether Write succeeded
                    // or not.
                    rtc = Write();
                    if (0 != rtc)
                    {
                        iRes = rtc;
                        Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Create(): "
                            + "Write(): failed [" + iRes.ToString() + "].");
                        eRetCode = Error.OperationFailed;
                    }

                    ReleaseDescriptor();
                    return (int)eRetCode;
                }
                else
                {
                    Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Create(): "
                            + "File path or name null or empty.");
                }
                return (int)Error.InvalidParams;
            }
            Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::Create(): "
                            + "Type, Model or Language null or empty.");
            return (int)Error.InvalidParams;
        }


        /// <summary>
        /// The model and language must be non-empty, but the issue may be empty as long as it is
        /// not null; dataModel is not checked. Returns the native UTF-16 path, or an empty string
        /// when the inputs are rejected, the native pointer is null or an exception occurs.
        /// </summary>
        public static string GetDataModelFullName(string model, string issue, string language, string dataModel)
        {
            string fileDataModelName = null;
            IntPtr pNativeStrModel;
            IntPtr pNativeStrIssue;
            IntPtr pNativeStrLanguage;
            IntPtr pNativeStrDataModel;
            IntPtr pNativeStr;
            Exception e = null;

            fileDataModelName = String.Empty;

            // validate parameters
            if (String.IsNullOrEmpty(model) || (issue==null) || String.IsNullOrEmpty(language))
            {
                Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::GetDataModelFullName(): "
                            + "Empty Model or Issue or Language parameter.");
                return String.Empty;
            }

            pNativeStrModel = Marshal.StringToHGlobalUni(model);
            pNativeStrIssue = Marshal.StringToHGlobalUni(issue);
            pNativeStrLanguage = Marshal.StringToHGlobalUni(language);
            pNativeStrDataModel = Marshal.StringToHGlobalUni(dataModel);
            try
            {
                // enter critical section
                lock (m_oMonitoredObject)
                {
                    // The lookup runs under the shared static lock, which keeps it apart from
                    // header comment reads by any instance.
                    pNativeStr = ACourierFileDll.CFWGetDeviceDataModelFullPathByModelName(pNativeStrModel,
                                                                                          pNativeStrIssue,
                                                                                          pNativeStrLanguage,
                                                                                          pNativeStrDataModel,
                                                                                          CFWFileType.eCFWDataModelFile);
                    if (pNativeStr != IntPtr.Zero)
                    {
                        fileDataModelName = Marshal.PtrToStringUni(pNativeStr);
                    }
                    // leave critical section
                }
            }
            catch (Exception ex)
            {
                e = ex;
                Debug.WriteLine(e.ToString());
            }
            finally
            {
                Marshal.FreeHGlobal(pNativeStrModel);
                Marshal.FreeHGlobal(pNativeStrIssue);
                Marshal.FreeHGlobal(pNativeStrLanguage);
                Marshal.FreeHGlobal(pNativeStrDataModel);
            }

            return fileDataModelName;
        }

        /// <summary>
        /// Does not inspect the path. A null or empty path gives an empty string; any other value
        /// gives the localized "InformationNotAvailable" text.
        /// </summary>
        public static string GetDataModelSupplierName(string dataModelFullPath)
        {
            string supplierName = String.Empty;

            if (!String.IsNullOrEmpty(dataModelFullPath))
            {
                supplierName = LanguageResources.GetString("InformationNotAvailable");
            }

            return supplierName;
        }
        #endregion

        #region Accessing methods

        /// <summary>
        /// Read-only to callers; only Create and ReleaseDescriptor change the handle.
        /// </summary>
        public int FileId
        {
            get
            {
                return m_lFileId;
            }
        }

        public virtual void SetAuthenticationCancelledCallback(AuthenticationCancelled callback)
        {
            authCancelledCallback = callback;
        }
        #endregion

        /// <summary>
        /// A native result of 0 or more is the number of differences. For example, 5 returns OK
        /// with diffsCount set to 5. A negative result maps to an Error and leaves diffsCount
        /// unchanged. The compared file and the report are passed as Unicode paths, and the
        /// compared file is read from disk rather than from an open instance.
        /// </summary>
        public Error DoCompare(ACourierDNPFile fileToCompare, ref int diffsCount, string reportFilePath)
        {
            Error red;
            int rtc;
            IntPtr pNativeStr1;
            IntPtr pNativeStr2;
            // the next flag shows that the active model (on which the comparison is performed should be closed after the operation
            // The flag prevents this operation if this object is opened when this function is invoked
            bool closeActiveAfterCompare = false;

            // test if active DNP file is already open
            if (!this.IsOpened())
            {
                // Read's int result is cast directly to Error, so any non-zero value is returned
                // to the caller as the failure.
                red = (ACourierDNPFile.Error)Read();
                if (red != ACourierDNPFile.Error.OK)
                {
                    return red;
                }
                // Set only when this call opened the file, so a file the caller had already opened
                // stays open after the comparison.
                closeActiveAfterCompare = true;
            }

            if (String.IsNullOrEmpty(fileToCompare.FilePath) || String.IsNullOrEmpty(fileToCompare.FileName) || String.IsNullOrEmpty(reportFilePath))
            {
                Debug.WriteLine("Studio::Data::Driver::Courier::ACourierDNPFile::DoCompare(): "
                            + "DNP File to compare contains invalid parameters.");
            }

            pNativeStr1 = Marshal.StringToHGlobalUni( Path.Combine(fileToCompare.FilePath, fileToCompare.FileName) );
            pNativeStr2 = Marshal.StringToHGlobalUni(reportFilePath);
            rtc = ACourierDNPDll.CourierDnpPerformComparison(this.FileId, pNativeStr1, pNativeStr2);

            if (rtc >= 0)
            {
                red = Error.OK;
                diffsCount = rtc;
            }
            else
            {
                // Only the five listed native codes have their own Error value; any other negative
                // code becomes OperationFailed.
                switch ((eBridgeCompareError)rtc)
                {
                    case eBridgeCompareError.NativeWriteComparisonReportFailed:
                        red = Error.WritingComparisonResultFileFailed;
                        break;
                    case eBridgeCompareError.NativeCreateComparisonReportFailed:
                        red = Error.CreatingComparisonResultFileFailed;
                        break;
                    case eBridgeCompareError.NativeModelsDontMatch:
                        red = Error.ModelsNotMatch;
                        break;
                    case eBridgeCompareError.NativeReadHeaderFail:
                        red = Error.ReadingHeaderFailed;
                        break;
                    case eBridgeCompareError.NativeInvalidParams:
                        red = Error.InvalidParams;
                        break;
                    default:
                        red = Error.OperationFailed;
                        break;
                }
            }

            Marshal.FreeHGlobal(pNativeStr1);
            Marshal.FreeHGlobal(pNativeStr2);

            // release active DNP file
            if (closeActiveAfterCompare)
            {
                // Closes only the handle this method opened through Read, and only after the
                // native strings are freed.
                ReleaseDescriptor();
            }

            return red;
        }

        #region Properties

        /// <summary>
        /// Returns the settings group created in the constructor. The group is never replaced, so
        /// callers keep seeing the same object until the instance is disposed.
        /// </summary>
        public override ISettingsCollection SettingsCollection
        {
            get
            {
                return mSettings;
            }
        }

        /// <summary>
        /// Invokes the stored callback synchronously, and skips it when none has been set.
        /// </summary>
        protected virtual void CallAuthenticationCancelledCallback()
        {
            if (authCancelledCallback != null)
            {
                authCancelledCallback();
            }
        }
        #endregion

        /// <summary>
        /// When disposing, the settings group is released first, and base.Dispose still runs from
        /// the finally block if that step throws. On the finalizer path the settings object is not
        /// touched and only the base is called.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Managed resources will be released automacticaly :-)
                // release all allocated managed objects and unmanaged resources
                // done by the object itself
                try
                {
                    ReleaseBuffers();
                }
                finally
                {
                    base.Dispose(disposing);
                }
            }
            else
            {
                // Unmanaged resources only :-)
                base.Dispose(disposing); 
            }
        }
    }
}
