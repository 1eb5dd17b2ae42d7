/*
 * Wraps a native settings-file library behind the base headered-file contract: an integer
 * descriptor from the library identifies the open file, and a negative value means nothing is
 * open. Static helpers turn managed strings into native wide-character buffers, call the library
 * (most of them under one static lock), copy any returned text into managed strings and free the
 * buffers they made. Cell reading and sending first make sure a file is open, creating one for the
 * online device's model when none is set. They then map each cell address (column shifted left 8,
 * ORed with row) to a group, column and row position before one block call. Both disposal paths
 * end in ReleaseDescriptor, which frees the descriptor and resets it to -1, and separate progress
 * helpers turn a load percentage into a named step.
 */
using Studio.Data.Driver.File;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Threading;

#pragma warning disable 1591

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Studio generic connector with cell location implementation.
    /// </summary>
    public partial class ACourierFile : AFileHeadered
    {
        /// <summary>
        /// Flag indicating if our model has access to itself.
        /// </summary>
        private bool m_bMissingRDF;

        /// <summary>
        /// Flag indicating if our model has access to database file.
        /// </summary>
        private bool m_bMissingDBF;

        /// <summary>
        /// Flag indicating if our model has .set file associated.
        /// </summary>
        private bool m_bMissingSET;

        /// <summary>
        /// Monitor protecting our global data.
        /// </summary>
        private static object m_oMonitoredObject = new object();

        /// <summary>
        /// Id of our file handling in native dll.
        /// </summary>
        private int m_lFileId; // CF file descriptor.

        /// <summary>
        /// Backing value for DataModel; the constructor leaves it null and only that property's
        /// setter changes it.
        /// </summary>
        private string m_strDataModel;

        /// <summary>
        /// Original language representation.
        /// </summary>
        private string m_strLanguageOriginal;

        /// <summary>
        /// Text of the last failure from the open, read and send paths, either copied from the
        /// library's last error or set directly. It starts empty and is not cleared on success, so
        /// it can describe an earlier call.
        /// </summary>
        private string m_lastError;

        #region CONSTRUCTORS
        /// <summary>
        /// Default constructor.
        /// Sets default settings.
        /// </summary>
        public ACourierFile()
        {
            // Stays false until every field is set, so the finally block can tell whether
            // construction threw part way.
            bool bOk = false;

            try
            {
                // -1 is the closed marker that IsOpened tests (any negative id reads as closed);
                // ReleaseDescriptor puts it back after freeing.
                m_lFileId = -1;

                //Settings loaded in derived class.
                m_pSettings = new ACourierSettingsGroup();

                // Empty rather than null; ReStoreOriginalLanguage treats null as nothing to
                // restore and sets this back to empty after a successful restore.
                m_strLanguageOriginal = string.Empty;

                m_lastError = string.Empty;

                m_bMissingRDF = false;   // Model has access to itself.
                m_bMissingDBF = false;   // Model has access to database file.
                m_bMissingSET = false;   // Model has .set file associated.

                bOk = true;
            }
            finally {
                // When any assignment above threw, the base part is disposed here before the
                // exception leaves the constructor, because the caller never receives an object it
                // could dispose.
                if(false == bOk) {
                    base.Dispose(true);
                }
            }
        }
        #endregion

        #region DESTRUCTION
        /// <summary>
        /// Reached from Dispose(true); it has no managed-only work of its own and forwards to the
        /// same release the finalizer path uses.
        /// </summary>
        private void DisposeManaged()
        {
            ReleaseUnmanaged();
        }

        private void ReleaseUnmanaged()
        {
            ReleaseDescriptor();
        }

        /// <summary>
        /// Holds the static lock so the release and the reset of the descriptor cannot interleave
        /// with other locked native calls. On a closed file it does nothing, so disposing twice
        /// releases the descriptor only once.
        /// </summary>
        public override void ReleaseDescriptor()
        {
            try {
                Monitor.Enter(m_oMonitoredObject);

                // Release file.
                if(IsOpened() != false) {
                    // Starts as a failure so that, when the native call throws, the check below
                    // logs the release as failed.
                    Error eResult = Error.OperationFailed;

                    try {
                        // The native int is cast straight to the private Error enum, so the enum
                        // values must match the library's return codes.
                        eResult = (Error)ACourierFileDll.CFWReleaseData(FileId);
                    }
                    catch(Exception e) {
                        Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(ReleaseDescriptor) + "(): " + e.Message);
                    }

                    // Whatever the outcome, the descriptor is reset afterwards, so after a failed
                    // release this object still reports itself closed and will not try the release
                    // again.
                    if(Error.OK != eResult) {
                        Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(ReleaseDescriptor) + "(): " +
                            "ACourierFileDll" + "::" + "CFWReleaseData() failed. Can't release file descriptor.");
                    }
                    else {
                        Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(ReleaseDescriptor) + "(): " +
                            "ACourierFileDll" + "::" + "CFWReleaseData() suceess. File descriptor released.");
                    }

                    // Reset m_lFileId after releasing CF file.
                    m_lFileId = -1;
                }
            }
            finally {
                Monitor.Exit(m_oMonitoredObject);
            }
        }
        #endregion

        #region EXTERNAL INTERFACE
        /// <summary>
        /// Maps a load step to its display caption; NoStep and any value outside the listed cases
        /// give an empty string.
        /// </summary>
        public static string GetProgressName(LoadProgressEnums eProgressNameId)
        {
            switch(eProgressNameId) {
                case LoadProgressEnums.NoStep:
                    return string.Empty;
                case LoadProgressEnums.ReadHeader:
                    return "Read Header";
                case LoadProgressEnums.SetSettingsFile:
                    return "Set Application Settings File";
                case LoadProgressEnums.SetDefSettingsFile:
                    return "Set Default Settings File";
                case LoadProgressEnums.SetDepFile:
                    return "Set Dependency File";
                case LoadProgressEnums.LoadSettings:
                    return "Load Settings";
                case LoadProgressEnums.LoadDependencies:
                    return "Load Dependencies";
                case LoadProgressEnums.MergedFaceplate:
                    return "Merge Default Settings File";
                case LoadProgressEnums.CompareRatings:
                    return "Compare Ratings";
                case LoadProgressEnums.ValidateOnChange:
                    return "Do Validate On Changes";
                case LoadProgressEnums.VisibilityOnChange:
                    return "Do Visibility On Changes";
                case LoadProgressEnums.GeneratesGroupHeadings:
                    return "Get All Grouped Headings";
            }
            return string.Empty;
        }

        /// <summary>
        /// Finds the load step a raw progress value falls in by rescaling it at each level. Level 0
        /// sends 0..95 on to level 1, level 1 sends values above 1 to level 2 over 2..100, and
        /// level 2 sends values above 40 to level 3 over 40..100. Example: start 0, stop 100,
        /// progress 50 at level 0 stays 50, becomes 52.63 at level 1, 51.66 at level 2 and 19.44 at
        /// level 3, which is at most 40, so MergedFaceplate.
        /// </summary>
        public static LoadProgressEnums GetNameIdForProgress(int iStart, int iStop, float fProgress, int iLevel)
        {
            // Equal bounds would make the span zero, so the value is then used unchanged instead
            // of being rescaled.
            if(iStop != iStart) {
                fProgress = (float)(((double)fProgress - iStart) / (float)(iStop - iStart) * 100);
            }

            // Levels outside 0..3 fall through to NoStep.
            switch(iLevel) {
                case 0:
                    // Level 0.
                    if(fProgress <= 95) {
                        return GetNameIdForProgress(0, 95, fProgress, 1);
                    }

                    // Scaled values above 95, such as a raw 97 over 0..100, are the final headings
                    // step.
                    return LoadProgressEnums.GeneratesGroupHeadings;

                case 1:
                    // Level 1.
                    if(fProgress <= 1) {
                        // The first percent of the level-1 scale is header reading; a raw 0.5 over
                        // 0..100 becomes 0.53 and lands here.
                        return LoadProgressEnums.ReadHeader;
                    }

                    // Values between 1 and 2 scale to slightly below zero here (1.5 becomes -0.51)
                    // and still land on SetSettingsFile at level 2.
                    return GetNameIdForProgress(2, 100, fProgress, 2);

                case 2:
                    // Level 2.
                    if(fProgress <= 1) {
                        // The level-2 bounds are cumulative upper limits checked in order, so each
                        // step covers the range just above the previous bound.
                        return LoadProgressEnums.SetSettingsFile;
                    }

                    if(fProgress <= 2) {
                        return LoadProgressEnums.SetDefSettingsFile;
                    }

                    if(fProgress <= 3) {
                        return LoadProgressEnums.SetDepFile;
                    }

                    if(fProgress <= 35) {
                        return LoadProgressEnums.LoadSettings;
                    }

                    if(fProgress <= 40) {
                        return LoadProgressEnums.LoadDependencies;
                    }

                    // Above 40 the value is rescaled over 40..100, so level 3 works on a fresh
                    // 0..100 scale and its own 40 bound is unrelated to this one; 70 here becomes
                    // 50 and reads as ValidateOnChange.
                    return GetNameIdForProgress(40, 100, fProgress, 3);

                case 3:
                    if(fProgress <= 40) {
                        return LoadProgressEnums.MergedFaceplate;
                    }

                    if(fProgress <= 42) {
                        return LoadProgressEnums.CompareRatings;
                    }

                    if(fProgress <= 90) {
                        return LoadProgressEnums.ValidateOnChange;
                    }

                    // Only values above 90 on the level-3 scale reach this step.
                    return LoadProgressEnums.VisibilityOnChange;
            }

            return LoadProgressEnums.NoStep;
        }

        /// <summary>
        /// Passes the caller's raw wide-character pointers straight through under the static lock;
        /// the caller keeps both buffers and they must stay valid for the call.
        /// </summary>
        public unsafe void SetGlobalOnline(char* pName, char* pValue)
        {
            try {  // Mutex Tracking
                Monitor.Enter(m_oMonitoredObject);
                ACourierFileDll.CFWSetGlobalOnline(pName, pValue);
            }
            finally {  // Mutex Tracking
                Monitor.Exit(m_oMonitoredObject);
            }
        }

        /// <summary>
        /// Forwards to the library like SetGlobalOnline, with the same pointer ownership, but does
        /// not take the static lock.
        /// </summary>
        public unsafe void SetGlobalOffline(char* pName, char* pValue)
        {
            ACourierFileDll.CFWSetGlobalOffline(pName, pValue);
        }

        /// <summary>
        /// Asks the library for the full path of an RDF-type data-model file matching a model,
        /// issue, language and data model. Model and language must be non-empty and issue non-null
        /// (an empty issue is accepted); otherwise nothing is called. A missing path or an
        /// exception from the lookup also gives an empty string, never null.
        /// </summary>
        public static unsafe string GetDataModelFullName(string model, string issue, string language, string dataModel)
        {
            string strDataModel = null;

            if(false == string.IsNullOrEmpty(model) && null != issue && false == string.IsNullOrEmpty(language)) {
                // The four buffers are made before the lock is entered and freed in the finally
                // block after it is released, so the lookup's success or exception does not change
                // whether they are freed.
                char* pModel = ACourierFileDll.StringToWchar(model);
                char* pIssue = ACourierFileDll.StringToWchar(issue);
                char* pLanguage = ACourierFileDll.StringToWchar(language);
                char* pDataModel = ACourierFileDll.StringToWchar(dataModel);

                try {
                    Monitor.Enter(m_oMonitoredObject);

                    char* pPathName = ACourierFileDll.CFWGetDeviceDataModelFullPathByModelName(pModel, pIssue, pLanguage, pDataModel, CFWFileType.CF_RDF_EXT);

                    if(null != pPathName) {
                        // The native text is copied into a managed string while the lock is still
                        // held.
                        strDataModel = new string(pPathName);
                    }
                }
                catch(Exception nException) {
                    Debug.WriteLine(nException.ToString());
                }
                finally {
                    Monitor.Exit(m_oMonitoredObject);

                    // Free interop memory.
                    ACourierFileDll.FreeWchar(pModel);
                    ACourierFileDll.FreeWchar(pIssue);
                    ACourierFileDll.FreeWchar(pLanguage);
                    ACourierFileDll.FreeWchar(pDataModel);
                }
            }
            else {
                Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(GetDataModelFullName) + "(): " +
                    "Empty Model or Issue or Language parameter.");
            }

            // A null path becomes an empty string so callers test one value.
            return string.IsNullOrEmpty(strDataModel) ? string.Empty : strDataModel;
        }

        #region GetDataModelSupplierName
        /// <summary>
        /// Returns device model supplier name.
        /// </summary>
        /// <param name="dataModelFullPath">Datamodel full path.</param>
        /// <returns>
        /// If we have valid path, return the 'information not available' text.
        /// If we have invalid path, return empty string.
        /// </returns>
        /// <remarks>
        /// Datamodel supplier name functinality is abandoned!!!
        /// </remarks>
        public static string GetDataModelSupplierName(string dataModelFullPath)
        {
            // Null or empty paths keep this empty value; any other path gets the localized
            // resource text.
            string datamodelSupplierName = string.Empty;

            // If valid data model path.
            if(string.IsNullOrEmpty(dataModelFullPath)==false) {
                // Provide information that we do not have supplier name in model.
                datamodelSupplierName = Melrovex.Globalization.LanguageResources.GetString("InformationNotAvailable");
            }

            return datamodelSupplierName;
        }
        #endregion

        /// <summary>
        /// Looks up a data model's full path from the model name alone. An empty model name returns
        /// an empty string without calling the library, and unlike GetDataModelFullName this lookup
        /// does not take the static lock.
        /// </summary>
        public static unsafe string GetDataModelFullNameWithoutScan(string model)
        {
            string strDataModel = null;

            if(string.IsNullOrEmpty(model) != false) {
                Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(GetDataModelFullNameWithoutScan) + "(): " +
                    "Empty Model parameter.");
                return string.Empty;
            }

            char* pModel = ACourierFileDll.StringToWchar(model);
            // Declared outside the try so the finally block can free it; it starts null, so the
            // finally block sees null when the lookup throws before returning a pointer.
            char* pPathName = null;

            try {
                pPathName = ACourierFileDll.CFWGetDeviceDataModelFullPathByModelNameWithoutScan(pModel);

                if(null != pPathName) {
                    strDataModel = new string(pPathName);
                }
            }
            catch(Exception e) {
                Debug.WriteLine(e.ToString());
            }
            finally {
                // Free interop memory.
                ACourierFileDll.FreeWchar(pModel);
                // Unlike GetDataModelFullName, the returned path buffer is freed as well, after
                // its text has been copied out.
                ACourierFileDll.FreeWchar(pPathName);
            }

            // A null or empty native result becomes an empty string.
            return !string.IsNullOrEmpty(strDataModel) ? strDataModel : string.Empty;
        }
        #endregion

        #region DATA MEMBERS ACCESS
        /// <summary>
        /// The constructor sets all three flags false; AllowSettingsSendAndExtract reads the RDF
        /// and DBF ones.
        /// </summary>
        public bool MissingRDF
            => m_bMissingRDF;

        public bool MissingDBF
            => m_bMissingDBF;

        public bool MissingSET
            => m_bMissingSET;

        /// <summary>
        /// Native descriptor; a negative value means no file is open.
        /// </summary>
        public int FileId
            => m_lFileId;

        /// <summary>
        /// ReadOnlyAttribute only affects designers such as property grids; code can still assign
        /// through the setter.
        /// </summary>
        [ReadOnly(true)]
        public string DataModel {
            get {
                return m_strDataModel;
            }
            set {
                m_strDataModel = value;
            }
        }
        #endregion

        #region CONDITIONS
        /// <summary>
        /// Open means a non-negative descriptor, so 0 counts as open; the return marshals as a
        /// one-byte boolean across interop.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        public override bool IsOpened()
        {
            return (FileId < 0) ? false : true;
        }

        /// <summary>
        /// Builds the full path from the file's folder and name and reads the language through the
        /// static overload.
        /// </summary>
        public override string GetLanguageFromFile()
            => GetLanguageFromFile(System.IO.Path.Combine(FilePath, FileName));

        /// <summary>
        /// Returns null when the conversion or library call throws or when the library gives no
        /// language; otherwise it returns a managed copy of the language. Everything runs under the
        /// static lock, and the early returns still release it through the outer finally.
        /// </summary>
        public static unsafe string GetLanguageFromFile(string strFileFullPath)
        {
            char* pChar = null;
            char* pLanguage = null;
            string strLanguage = string.Empty;

            try {
                Monitor.Enter(m_oMonitoredObject);

                try {
                    pChar = ACourierFileDll.StringToWchar(strFileFullPath);

                    // Get Language from File
                    pLanguage = ACourierFileDll.CFWGetLanguageFromFile(pChar);

                    // The path buffer is freed as soon as the library call returns, before the
                    // result is examined.
                    ACourierFileDll.FreeWchar(pChar);
                    pChar = null;
                }
                catch(Exception e) {
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(GetLanguageFromFile) + "(): " +
                        "CFWGetLanguageFromFile() or StringToWchar() failed.");
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(GetLanguageFromFile) + "(): " + e.Message);

                    return null;
                }

                if(null == pLanguage) {
                    return null;
                }

                strLanguage = new string(pLanguage);
                // Only the managed copy leaves the method; the native pointer is not used after
                // this.
                pLanguage = null;
            }
            finally {
                Monitor.Exit(m_oMonitoredObject);
            }

            return strLanguage;
        }

        /// <summary>
        /// Reads the model name stored in a settings file in two native steps: CFWReadOfflineInfo
        /// loads the file's offline information, then CFWGetOfflineRelayModelName, which takes no
        /// arguments, reports from it. Both run inside one lock, so another locked caller cannot
        /// load different offline information between them. Returns null for an empty path, a
        /// negative read result or a failing name query.
        /// </summary>
        public static unsafe string GetModelFromFile(string strFileFullPath)
        {
            char* pFile = null;
            string strModelName = null;
            // Starts negative so an exception from the read is handled the same way as a failed
            // read.
            int iResult = -1;
            Exception moveOLException = null;

            try {
                Monitor.Enter(m_oMonitoredObject);

                // Checked inside the lock; the early return still releases it through finally, and
                // debug builds also stop at the assertion.
                if(string.IsNullOrEmpty(strFileFullPath) == true) {
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(GetModelFromFile) + "(): " +
                        "Parameter (sFullFileName) is null or empty.");
                    Debug.Assert(false);
                    return null;
                }

                pFile = ACourierFileDll.StringToWchar(strFileFullPath);

                try {
                    iResult = ACourierFileDll.CFWReadOfflineInfo(pFile);
                }
                catch(Exception e) {
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(GetModelFromFile) + "(): " + e.Message);
                }

                // We finished calling ACourierFileDll.CFWReadOfflineInfo(), our file is not needed.
                ACourierFileDll.FreeWchar(pFile);
                // The path buffer is released right after the read and before its result is
                // tested, so no path below needs to free it.
                pFile = null;

                if(iResult < 0) {
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(GetModelFromFile) + "(): " +
                        "CFWReadOfflineInfo() failed: " + iResult.ToString());
                    // On failure the library's last-error text is logged next to the numeric code.
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(GetModelFromFile) + "(): " + new string(ACourierFileDll.CFWGetLastError()));
                    return null;
                }

                // Try to get model from offline info.
                try {
                    // If this query throws, the exception is kept only for logging and the method
                    // returns null.
                    strModelName = new string(ACourierFileDll.CFWGetOfflineRelayModelName());
                }
                catch(Exception e) {
                    moveOLException = e;
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(GetModelFromFile) + "(): " + moveOLException.Message);
                }
            }
            finally {
                Monitor.Exit(m_oMonitoredObject);
            }

            // Logged outside the lock; strModelName may be null here.
            Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(GetModelFromFile) + "(): " +
                "Model name of a '" + strFileFullPath + "' file is: " + strModelName);
            return strModelName;
        }

        /// <summary>
        /// A case-sensitive substring test of this file's Type inside the device's model, with no
        /// library call and no lock.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        public override bool CheckModelMatch(Studio.Data.Model.Configuration.DataDevice device)
            => device.Model.Contains(Type);

        /// <summary>
        /// The library returns 0 for a match; any other value, error codes included, means no
        /// match. IsModelMatch and IsIssueMatch use the same convert-call-free pattern, and none of
        /// the three takes the static lock.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        public override unsafe bool IsTypeMatch(Studio.Data.Model.Configuration.DataDevice device)
        {
            char* pModel = ACourierFileDll.StringToWchar(Model);
            char* pDevModel = ACourierFileDll.StringToWchar(device.Model);

            int iResult = ACourierFileDll.CFWIsTypeMatch(pModel, pDevModel);

            ACourierFileDll.FreeWchar(pModel);
            ACourierFileDll.FreeWchar(pDevModel);

            return (0 == iResult) ? true : false;
        }

        /// <summary>
        /// Same shape as IsTypeMatch but uses the library's model comparison.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        public override unsafe bool IsModelMatch(Studio.Data.Model.Configuration.DataDevice device)
        {
            char* pModel = ACourierFileDll.StringToWchar(Model);
            char* pDevModel = ACourierFileDll.StringToWchar(device.Model);

            int iResult = ACourierFileDll.CFWIsModelMatch(pModel, pDevModel);

            ACourierFileDll.FreeWchar(pModel);
            ACourierFileDll.FreeWchar(pDevModel);

            return (0 == iResult) ? true : false;
        }

        /// <summary>
        /// Compares this file's model and issue with the device's Model and ModelIssue; 0 from the
        /// library means they match.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        public override unsafe bool IsIssueMatch(Studio.Data.Model.Configuration.DataDevice device)
        {
            char* pModel = ACourierFileDll.StringToWchar(Model);
            char* pIssue = ACourierFileDll.StringToWchar(Issue);
            char* pDevModel = ACourierFileDll.StringToWchar(device.Model);
            char* pDevIssue = ACourierFileDll.StringToWchar(device.ModelIssue);

            int iResult = ACourierFileDll.CFWIsIssueMatch(pModel, pIssue, pDevModel, pDevIssue);

            ACourierFileDll.FreeWchar(pModel);
            ACourierFileDll.FreeWchar(pIssue);
            ACourierFileDll.FreeWchar(pDevModel);
            ACourierFileDll.FreeWchar(pDevIssue);

            return (0 == iResult) ? true : false;
        }

        /// <summary>
        /// Send and extract share one check, so both are refused when the model or its database
        /// file is marked missing.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        public override bool AllowSettingsSend(ASettingElement[] elements)
            => AllowSettingsSendAndExtract(elements);

        [return: MarshalAs(UnmanagedType.I1)]
        public override bool AllowSettingsExtract(ASettingElement[] elements)
            => AllowSettingsSendAndExtract(elements);

        /// <summary>
        /// Returns the text last stored by the open, read and send paths; empty until one of them
        /// fails.
        /// </summary>
        public override string GetLastError()
        {
            return m_lastError;
        }

        /// <summary>
        /// Set Class UI language.
        /// </summary>
        /// <param name="cultureName">Language name we need to set.</param>
        /// <returns>0 (zero) if operation succeeded.</returns>
        /// <remarks>
        /// Reloads the file through CFWReloadFile() and returns its result.
        /// </remarks>
        public override int SetUILanguage(string cultureName)
        {
            // The result comes straight from reloading the current descriptor, so on a closed file
            // the library receives -1.
            return ACourierFileDll.CFWReloadFile(m_lFileId);
        }
        #endregion

        #region PROTECTED
        /// <summary>
        /// Return codes: -1 when no file is open, -2 when the library reports an error other than
        /// the accepted missing-database status, -3 when a call throws, and 0 on success.
        /// UserHeaderDescription changes only on success, so the old text survives any failure.
        /// </summary>
        protected override unsafe int FileHeaderDescriptionLoad()
        {
            string strStatus = null;
            int iResult = -1;
            string tempUserHeaderDescription = null;

            try {
                // Monitor.Enter me
                Monitor.Enter(m_oMonitoredObject);

                if(false == IsOpened()) {
                    Debug.WriteLine(nameof(ACourierFile) + "::" + "FullHeaderDescriptionLoad(): " + "File is not opened.");
                    return iResult;
                }

                tempUserHeaderDescription = string.Empty;

                // Try to load header description
                try {
                    Debug.Assert(IsOpened());
                    tempUserHeaderDescription = new string(ACourierFileDll.CFWGetHeaderDescription(FileId));

                    // Check if error occured.
                    strStatus = new string(ACourierFileDll.CFWGetLastError());

                    // The last-error text is read right after the description call; an empty
                    // status, or one equal to IDS_DATABASE_MISSING, still counts as success.
                    if(false == string.IsNullOrEmpty(strStatus) && 0 != strStatus.CompareTo("IDS_DATABASE_MISSING")) {
                        // Call didn't go well.So, what ever error we have, go away.
                        // This is tested enough in CFWLoadData().
                        Debug.WriteLine(nameof(ACourierFile) + "::" + "FullHeaderDescriptionLoad(): " +
                            "CFWGetHeaderDescription() failed.");
                        Debug.WriteLine(strStatus);
                        // The header text already read is discarded on this path.
                        return -2;
                    }

                    UserHeaderDescription = tempUserHeaderDescription;
                    iResult = 0;
                }
                catch(Exception e) {
                    Debug.WriteLine(e.Message);
                    iResult = -3;
                }
            }
            finally {
                // Monitor.Exit me
                Monitor.Exit(m_oMonitoredObject);
            }

            return iResult;
        }

        /// <summary>
        /// Pushes UserHeaderDescription into the open file under the static lock. Codes: -1 when no
        /// file is open or the library refuses, -2 when the description is null (empty text is
        /// allowed), -3 when conversion to a native buffer throws, and 0 on success. Every early
        /// return still releases the lock through the outer finally.
        /// </summary>
        protected override unsafe int FileHeaderDescriptionStore()
        {
            Exception banner = null;
            Exception eException = null;

            // Monitor Mutex track
            try {
                Monitor.Enter(m_oMonitoredObject);

                // Store what is passed by user (so, allready stored in UserHeaderDescription) into
                // Courier DLL.
                string strBanner = UserHeaderDescription;

                if(false == IsOpened()) {
                    int iFileId = FileId;
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(FileHeaderDescriptionStore) + "(): " +
                        "File is not opened. FileId = " + iFileId.ToString());
                    return -1;
                }

                if(null == strBanner) {
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(FileHeaderDescriptionStore) + "(): " +
                        "Description (param) is null.");
                    return -2;
                }

                // Stays -1 when the library call throws, so that case ends in the non-zero branch
                // below.
                int iResult = -1;
                char* pStatus = null;

                try {
                    pStatus = ACourierFileDll.StringToWchar(strBanner);
                }
                catch(Exception e) {
                    banner = e;
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(FileHeaderDescriptionStore) + "(): " +
                        "MelrovexUtils::StringConverter::StringToChar() failed.");
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(FileHeaderDescriptionStore) + "(): " + banner.Message);
                    return -3;
                }

                // Try to call
                try {
                    iResult = ACourierFileDll.CFWSetHeaderDescription(FileId, pStatus);
                }
                catch(Exception e) {
                    eException = e;
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(FileHeaderDescriptionStore) + "(): " +
                        "ACourierFileDll::CFWSetHeaderDescription() failed. Error: " + iResult.ToString());
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(FileHeaderDescriptionStore) + "(): " + eException.Message);
                }
                finally {
                    // Free interop memory.
                    ACourierFileDll.FreeWchar(pStatus);
                    // Freed in finally so the buffer is released even when the library call
                    // throws.
                    pStatus = null;
                }

                // Any non-zero library code, or the -1 left by an exception, is reported to the
                // caller as -1.
                if(0 != iResult) {
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(FileHeaderDescriptionStore) + "(): " +
                        "");
                    return -1;
                }
            }
            finally {
                Monitor.Exit(m_oMonitoredObject);
            }
            return 0;
        }
        #endregion

        #region PROPERTIES
        /// <summary>
        /// Holds the language that ReStoreOriginalLanguage puts back; that method clears it to
        /// empty once the language is restored.
        /// </summary>
        protected string LanguageOriginal {
            get {
                return m_strLanguageOriginal;
            }
            set {
                m_strLanguageOriginal = value;
            }
        }
        #endregion

        #region CONDITIONS
        /// <summary>
        /// Only a missing RDF or DBF flag blocks the operation; the SET flag is not consulted.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        protected bool AllowSettingsSendAndExtract(ASettingElement[] elements)
        {
            // Check current data.
            if(m_bMissingRDF) {
                return false;
            }

            if(m_bMissingDBF) {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Reads the native bridge flag from the driver manager singleton and logs when it is off;
        /// derived classes can override it.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        protected virtual bool IsIntInit()
        {
            //use DriverManager IsCourierInitialized methode for Courier's dll status (initialized status).
            bool bRet = DriverManager.GetInstance().CourierBridgeInitialized;

            if(false == bRet) {
                Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(IsIntInit) + "(): " +
                    "CourierBridge library is not initialized.");
            }

            return bRet;
        }
        #endregion

        /// <summary>
        /// Adds setting columns after reading tmpltate file.
        /// </summary>
        /// <param name="settingGroup">Holder for singular column.</param>
        /// <param name="settingGroupId">Id of our group/setting/column.</param>
        /// <returns>Always 0.</returns>
        private int AddColumns(ASettingsGroup settingGroup, int settingGroupId)
        {
            // The library gives the column count for this group of the open file; a count of 0
            // adds nothing and the method still returns 0.
            int count = ACourierFileDll.CFWGetColumnsCount(m_lFileId, settingGroupId);

            for(int settingColumnId = 0; settingColumnId < count; settingColumnId++) {
                // Columns 'Settings' and 'Description' are not descendants
                // of ASettingsGroup. They are descendants of ASettingsCell ....
                AddColumn(settingGroup, settingGroupId, settingColumnId);
            }

            return 0;
        }

        /// <summary>
        /// Puts LanguageOriginal back through SetLanguageGlobal under the static lock. Returns
        /// false when it is null or the set fails, leaving it unchanged so a later call can retry;
        /// on success it is cleared to empty. An empty value passes the null test, so only the
        /// debug assertion flags it.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        private bool ReStoreOriginalLanguage()
        {
            try {
                Monitor.Enter(m_oMonitoredObject);

                Debug.Assert(false == string.IsNullOrEmpty(LanguageOriginal));

                // No need to restore.
                if(null == LanguageOriginal) {
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(ReStoreOriginalLanguage) + "(): " +
                        "LanguageOriginal is null.");
                    return false;
                }
                else {
                    // Restore LanguageOriginal code.
                    Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(ReStoreOriginalLanguage) + "(): " +
                        "Language restored value '" + LanguageOriginal + "'.");
                    if(SetLanguageGlobal(LanguageOriginal) == false) {
                        Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(ReStoreOriginalLanguage) + "(): " +
                            "SetLanguageGlobal() failed.");
                        return false;
                    }

                    LanguageOriginal = string.Empty;
                }
            }
            finally {
                Monitor.Exit(m_oMonitoredObject);
            }

            return true;
        }

        /// <summary>
        /// Both branches end in ReleaseDescriptor, through DisposeManaged on an explicit dispose
        /// and through ReleaseUnmanaged from a finalizer. Both call the base in finally so its
        /// cleanup runs even when the release throws.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.I1)] bool disposing)
        {
            if(disposing == true) {
                try {
                    // Dispose managed resources.
                    DisposeManaged();
                }
                finally {
                    // Call base class implementation.
                    base.Dispose(disposing);
                }
            }
            else {  // Dispose Finalizer
                try {
                    // Release unmanaged resources.
                    ReleaseUnmanaged();
                }
                finally {
                    // Call base class implementation.
                    base.Dispose(disposing);
                }
            }
        }

        #region CELL LOCATIONS
        /// <summary>
        /// Reads the given cells (address: column &lt;&lt; 8 | row) from the device. The cells
        /// the model does not hold are left out of the list (the caller tells them); null when the
        /// device cannot be read.
        /// </summary>
        public List<ASettingCell> ExtractSettingCells(List<ASettingCell> cells, bool ignoreNotExistingCells)
        {
            // Cells the lookup cannot place are dropped, so the result can be shorter than the
            // input; null means the file could not be opened or the device read failed. Example: a
            // cell at column 5, row 3 has address 5 << 8 | 3 = 1283.
            List<ASettingCellEx> read = ExtractSettingCellsWithLimits(cells, ignoreNotExistingCells);
            return read == null ? null : read.ConvertAll(x => (ASettingCell)x);
        }

        /// <summary>
        /// Reads the given cells from the device with their type, limits, unit and index strings.
        /// CheckLimitations is false where the model gives no range for the cell.
        /// </summary>
        public unsafe List<ASettingCellEx> ExtractSettingCellsWithLimits(List<ASettingCell> cells, bool ignoreNotExistingCells)
        {
            // Creates a file for the stored or online model on first use; when that fails,
            // m_lastError already holds the reason.
            if (!OpenOnlineModel()) {
                return null;
            }
            // Locations follow the cells' order, one per cell found; cells the file does not hold
            // do not appear.
            CourierMenuCellLocation[] locations = FindCellLocations(cells).ToArray();
            int iResult = 0;
            // With no cells found the native read is skipped, iResult stays 0, and the method
            // returns an empty list rather than null.
            if (locations.Length > 0) {
                // fixed pins the location array and the two counter fields so their addresses stay
                // valid while the native read runs; the pins end when the block closes.
                fixed (CourierMenuCellLocation* pCells = locations)
                fixed (int* pProgress = &m_iProgress)
                fixed (int* pCancel = &m_iCancel) {
                    iResult = ACourierFileDll.CFWExtractMenuCells(m_lFileId, pCells, locations.Length, pProgress, pCancel);
                }
            }
            if (iResult != 0) {
                m_lastError = new string(ACourierFileDll.CFWGetLastError());
                return null;
            }
            List<ASettingCellEx> result = new List<ASettingCellEx>();
            foreach (CourierMenuCellLocation location in locations) {
                // A setting object is built from the descriptor and the found position, and its
                // fields are copied into a new extended cell that takes its column and row from
                // the setting.
                ACourierSetting setting = new ACourierSetting(m_lFileId, location.groupId, location.columnId, location.rowId);
                ASettingCellEx cell = new ASettingCellEx(setting.Column, setting.Row);
                cell.Name = setting.Name;
                cell.Value = setting.Value;
                cell.MinValue = setting.MinValue;
                cell.MaxValue = setting.MaxValue;
                cell.StepSize = setting.StepSize;
                cell.Unit = setting.Unit;
                cell.Type = setting.Type;
                cell.Enabled = setting.Enabled;
                // A new array is made from the index strings so the cell does not share the
                // setting's collection; null stays null.
                cell.IndexStrings = setting.IndexStrings == null ? null : new List<string>(setting.IndexStrings).ToArray();
                // Limits are checked when either bound is present: MinValue 0 with an empty
                // MaxValue gives true, both empty gives false.
                cell.CheckLimitations = !string.IsNullOrEmpty(cell.MinValue) || !string.IsNullOrEmpty(cell.MaxValue);
                result.Add(cell);
            }
            return result;
        }

        /// <summary>
        /// Sends the values of the given cells to the device: the settings together as one block,
        /// each control input cell (a command) on its own. False when a cell is missing and
        /// missing cells are not ignored, or when the device refuses.
        /// </summary>
        public unsafe bool SendSettingCells(List<ASettingCell> cells, bool ignoreNotExistingCells, List<int> controlInputAddresses)
        {
            // Same opening step as the read path; false leaves the reason in m_lastError.
            if (!OpenOnlineModel()) {
                return false;
            }
            List<CourierMenuCellLocation> locations = FindCellLocations(cells);
            // Each found cell yields one location, so a shorter list means at least one address is
            // missing: 3 cells with one unknown give 2 locations and the call fails unless missing
            // cells are ignored.
            if (locations.Count < cells.Count && !ignoreNotExistingCells) {
                m_lastError = "Some cells do not exist.";
                return false;
            }
            List<CourierMenuCellLocation> settings = new List<CourierMenuCellLocation>();
            foreach (CourierMenuCellLocation location in locations) {
                ACourierSetting setting = new ACourierSetting(m_lFileId, location.groupId, location.columnId, location.rowId);
                // Finds the input cell whose address equals the position's column << 8 | row; when
                // addresses repeat, the first match supplies the value.
                ASettingCell cell = cells.Find(x => Convert.ToInt32(x.Address) == (setting.Column << 8 | setting.Row));
                setting.Value = cell.Value;
                if (controlInputAddresses != null && controlInputAddresses.Contains(Convert.ToInt32(cell.Address))) {
                    // Control inputs are written one at a time as they are met; the first failure
                    // returns false, and any control inputs written before it stay written.
                    if (ACourierFileDll.CFWWriteOnlineValue(m_lFileId, location.groupId, location.columnId, location.rowId) != 0) {
                        m_lastError = new string(ACourierFileDll.CFWGetLastError());
                        return false;
                    }
                }
                else {
                    // Other cells are collected for one block send after the loop.
                    settings.Add(location);
                }
            }
            // When every found cell was a control input, or none was found while missing cells are
            // ignored, nothing more is sent and the call succeeds.
            if (settings.Count == 0) {
                return true;
            }
            CourierMenuCellLocation[] array = settings.ToArray();
            int iResult;
            // The block struct lives on the stack and points into the pinned array, so it is only
            // valid inside these fixed statements, which enclose the native call.
            fixed (CourierMenuCellLocation* pCells = array)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel) {
                CourierLocations block = new CourierLocations();
                block.cells = pCells;
                block.cellsCount = array.Length;
                iResult = ACourierFileDll.CFWSendLocations(m_lFileId, &block, pProgress, pCancel);
            }
            if (iResult != 0) {
                m_lastError = new string(ACourierFileDll.CFWGetLastError());
                return false;
            }
            return true;
        }

        /// <summary>
        /// Makes the file for the model of the file or, when none is set, for the model online.
        /// </summary>
        private unsafe bool OpenOnlineModel()
        {
            // Any open descriptor is reused without checking which model it was made for.
            if (IsOpened()) {
                return true;
            }
            // With no model set, the library reads the online device first; its model name, and
            // the issue derived from that name, become this file's Model and Issue before
            // creation.
            if (string.IsNullOrEmpty(Model)) {
                if (ACourierFileDll.CFWReadOnlineInfo() != 0) {
                    m_lastError = new string(ACourierFileDll.CFWGetLastError());
                    return false;
                }
                Model = new string(ACourierFileDll.CFWGetOnlineRelayModelName());
                // fixed pins the new Model string and passes a pointer to its characters for the
                // issue lookup.
                fixed (char* pModel = Model) {
                    Issue = new string(ACourierFileDll.CFWModelIssueFromModelNumber(pModel));
                }
            }
            // A non-zero result from Create means failure, and the library's last error is
            // recorded.
            if (Create() != 0) {
                m_lastError = new string(ACourierFileDll.CFWGetLastError());
                return false;
            }
            return true;
        }

        /// <summary>
        /// Where each cell stands in the file (the first group that holds it), in the cells' order;
        /// cells the file does not hold are left out.
        /// </summary>
        private List<CourierMenuCellLocation> FindCellLocations(List<ASettingCell> cells)
        {
            // Linear search: for each cell it walks every group, column and row until the first
            // position whose column << 8 | row equals the cell's address, so the cost grows with
            // the number of cells times the number of positions. Column 5, row 3 matches address
            // 1283.
            List<CourierMenuCellLocation> locations = new List<CourierMenuCellLocation>();
            foreach (ASettingCell cell in cells) {
                // Convert.ToInt32 accepts any convertible address value; one that cannot be
                // converted throws out of this method.
                int address = Convert.ToInt32(cell.Address);
                bool found = false;
                // The group count is read again for every cell.
                int groups = ACourierFileDll.CFWGetGroupsCount(m_lFileId);
                for (int g = 0; g < groups && !found; g++) {
                    int columns = ACourierFileDll.CFWGetColumnsCount(m_lFileId, g);
                    for (int c = 0; c < columns && !found; c++) {
                        int rows = ACourierFileDll.CFWGetColumnCellsCount(m_lFileId, g, c);
                        for (int r = 0; r < rows && !found; r++) {
                            // The first match in group, column, row order wins, and the flag stops
                            // all three loops.
                            if ((ACourierFileDll.CFWGetSettingColumn(m_lFileId, g, c, r) << 8 | ACourierFileDll.CFWGetSettingRow(m_lFileId, g, c, r)) == address) {
                                CourierMenuCellLocation location = new CourierMenuCellLocation();
                                location.groupId = g;
                                location.columnId = c;
                                location.rowId = r;
                                locations.Add(location);
                                found = true;
                            }
                        }
                    }
                }
            }
            return locations;
        }
        #endregion

        /// <summary>
        /// Values are cast directly from CFWReleaseData's int result, so they must keep these
        /// numbers.
        /// </summary>
        private enum Error {
            OK = 0,
            LibraryNotInitialized = 1,
            OperationFailed = 2,
        }

        /// <summary>
        /// Copies its three indices into a native location the caller provides and returns the same
        /// pointer, so the caller owns that memory.
        /// </summary>
        private struct MenuCellLocationWrapper
        {
            private int groupId;
            private int columnId;
            private int rowId;

            public unsafe CourierMenuCellLocation* ConvertToNative(CourierMenuCellLocation* pWrapper)
            {
                pWrapper->columnId = columnId;
                pWrapper->groupId = groupId;
                pWrapper->rowId = rowId;
                return pWrapper;
            }
        }

        /// <summary>
        /// Two-field counterpart of MenuCellLocationWrapper for column locations, with the same
        /// pointer contract.
        /// </summary>
        private struct ColumnLocationWrapper
        {
            int groupId;
            int columnId;

            public unsafe CourierColumnLocation* ConvertToNative(CourierColumnLocation* pWrapper)
            {
                pWrapper->columnId = columnId;
                pWrapper->groupId = groupId;
                return pWrapper;
            }
        }
    }

#pragma warning restore 1591
}
