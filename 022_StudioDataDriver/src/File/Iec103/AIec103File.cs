/*
 * Wraps a native IEC 103 settings-file library behind the AFileHeadered file abstraction. Most
 * methods turn .NET strings into ANSI HGlobal buffers, call AIec103FileDll with the current
 * FileId, free the buffers in a finally block, and turn the native status (0 means success) into
 * an Error value or a negative int. The object counts as open while FileId is 0 or more. FileId
 * reads and writes one of two id fields, chosen by IsOnline. ReleaseDescriptor, which Dispose
 * reaches on both of its paths, sets FileId back to -1. Static helpers resolve data-model file
 * names and map a load percentage to a named loading step.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using Melrovex.Globalization;
using Studio.Data.Driver.Iec103;
using Studio.Data.Model;
using Studio.Infrastructure;
using Studio.Globalization;
using Studio.Logger;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;


namespace Studio.Data.Driver.File.Iec103
{
    public partial class AIec103File : AFileHeadered
    {
        /// <summary>
        /// Result codes for the transmission, readout and print-file methods; SaveInPrintFile
        /// returns them cast to int. ClearSelection does not use them and returns raw -1 or -2
        /// instead, which a caller comparing against these members must handle separately.
        /// </summary>
        public enum Error
        {
            OK = 0,
            LibraryNotInitialized = 1,
            InitializationFailed = 2,
            OperationFailed = 3,
            FileNotOpened = 4,
            InvalidParameters = 5,
            // Names the ICD export and MCL import workers compare with
            Success = OK,
            NoError = OK,
        }

        /// <summary>
        /// Both id fields start at -1, so IsOpened is false until an id of 0 or more is stored.
        /// Language and country code start at -1, meaning not set.
        /// </summary>
        public AIec103File() : base()
        {
            m_lFileId = -1;
            m_lFileIdByOld = -1;
            m_iFileLanguage = -1;
            m_iFileCountryCode = -1;
            // Create set of settings
            m_pSettings = new AIec103SettingsGroup();
            m_bTransmitAllSettings = false;
        }

        /// <summary>
        /// Takes the same path as the finalizer path in Dispose: both end in ReleaseDescriptor,
        /// which frees the native file data for the active id.
        /// </summary>
        private void DisposeManagedResources()
        {
            ReleaseUnmanagedResources();
        }

        private void ReleaseUnmanagedResources()
        {
            ReleaseDescriptor();
        }

        /// <summary>
        /// Asks the native library for the model file name that matches type, model and language,
        /// then prefixes it with the data-model directory. Returns an empty string if the library
        /// returns null or if the call throws.
        /// </summary>
        public static unsafe string GetDataModelFullName(string type, string model, string language)
        {
            string strModelFullName = string.Empty;

            // A null argument is passed to the native side as a null pointer rather than an empty
            // string. Marshal.FreeHGlobal accepts IntPtr.Zero, so the finally block can free all
            // three pointers without checks.
            IntPtr pcType = type == null ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(type);
            IntPtr pcModel = model == null ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(model);
            IntPtr pcLanguage = language == null ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(language);

            try
            {
                // The returned pointer is only read, never freed here. A null return leaves
                // strModelFullName empty, and callers such as GetDataModelSupplierName rely on
                // that to mean "no model found".
                sbyte* pcModelFileName = AIec103FileDll.Iec103GetModelFileName((sbyte*)pcType, (sbyte*)pcModel, (sbyte*)pcLanguage);
                if (pcModelFileName != null)
                {
                    strModelFullName = new string(pcModelFileName);
                    // Append directory for DataModels
                    strModelFullName = Path.Combine(GetDataModelDir(), strModelFullName);
                }
            }
            catch (Exception ex)
            {
                // The exception is only written to debug output. The caller gets the empty string
                // and cannot tell a failure from "not found".
                Debug.WriteLine(ex.ToString());
            }
            finally
            {
                Marshal.FreeHGlobal(pcType);
                Marshal.FreeHGlobal(pcModel);
                Marshal.FreeHGlobal(pcLanguage);
            }

            return (strModelFullName);
        }

        /// <summary>
        /// Works like GetDataModelFullName but returns the bare native file name, with no directory
        /// added. On an exception it also writes an error to the event log, and the result stays
        /// empty.
        /// </summary>
        public static unsafe string GetExpectedDataModelFilename(string devicename)
        {
            IntPtr pName = devicename == null ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(devicename);

            // return value
            string exDataModelFilename = string.Empty;
            try
            {
                sbyte* pDMFileName = AIec103FileDll.Iec103ExpectedDataModelFilename((sbyte*)pName);
                if (pDMFileName != null)
                {
                    exDataModelFilename = new string(pDMFileName);
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine(ex.ToString());
                EventLogger.Instance.WriteError("Iec103ExpectedDataModelFilename failed.");
            }
            finally
            {
                Marshal.FreeHGlobal(pName);
            }

            return exDataModelFilename;
        }

        /// <summary>
        /// Makes a native lookup only to check that a model exists. It returns the localized
        /// "InformationNotAvailable" text when one is found, and an empty string when none is.
        /// </summary>
        public static string GetDataModelSupplierName(string type, string model, string language)
        {
            string strSupplierName = string.Empty;

            if (!string.IsNullOrEmpty(GetDataModelFullName(type, model, language)))
            {
                strSupplierName = LanguageResources.GetString("InformationNotAvailable");
            }

            return (strSupplierName);
        }

        /// <summary>
        /// Skips the native lookup and combines the directory with the given name as it stands.
        /// Path.Combine throws ArgumentNullException for a null model.
        /// </summary>
        public static string GetDataModelFullNameWithoutScan(string model)
        {
            return Path.Combine(GetDataModelDir(), model);
        }

        /// <summary>
        /// Returns 0 on success, -2 if the native call throws, and -3 if it returns a nonzero
        /// status. The native status itself is not passed back.
        /// </summary>
        public static unsafe int ConvertSettingsFile(string inFile, string outFile, string outDataModelFile)
        {
            // Unlike GetDataModelFullName, an empty string is sent here as a null pointer, the
            // same as null.
            IntPtr pcInFile = string.IsNullOrEmpty(inFile) ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(inFile);
            IntPtr pcOutFile = string.IsNullOrEmpty(outFile) ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(outFile);
            IntPtr pcOutDataModelFile = string.IsNullOrEmpty(outDataModelFile) ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(outDataModelFile);
            
            int iStatus = -1;

            try
            {
                iStatus = AIec103FileDll.Iec103ConvertSettings((sbyte*)pcInFile, (sbyte*)pcOutFile, (sbyte*)pcOutDataModelFile);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ConvertSettingsFile(): " + ex.Message);
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ConvertSettingsFile(): " + "AIec103FileDll::Iec103ConvertSettings() failed.");

                // Returning from the catch block still runs the finally block, so the three
                // buffers are freed on this path too.
                return (-2);
            }
            finally
            {
                Marshal.FreeHGlobal(pcInFile);
                Marshal.FreeHGlobal(pcOutFile);
                Marshal.FreeHGlobal(pcOutDataModelFile);
            }

            // iStatus is still -1 only if the call threw, and that case has already returned, so
            // reaching here with a nonzero value means the native call reported failure.
            if (0 != iStatus)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ConvertSettingsFile(): " + "AIec103FileDll::Iec103SaveFileC() failed.");
                return (-3);
            }

            return (0);
        }

        static int m_iEnglishCountryCode = 44;

        /// <summary>
        /// Steps of loading a settings file, as the progress percentage tells them.
        /// </summary>
        public enum LoadProgressEnums
        {
            LOAD_NONE,
            LOAD_READ_HEADER,
            LOAD_APPLICATION_SETTINGS,
            LOAD_DEFAULT_SETTINGS,
            LOAD_DEPENDENCY_SETTINGS,
            LOAD_SETTINGS,
            LOAD_DEPENDENCY,
            LOAD_MERGE,
            LOAD_RATING,
            LOAD_VALIDATE,
            LOAD_VISIBILITY,
            LOAD_HEADINGS
        }

        /// <summary>
        /// Gives the fixed English label shown for a loading step. LOAD_NONE and any value outside
        /// the enum give an empty string.
        /// </summary>
        public static string GetProgressName(LoadProgressEnums eProgressNameId)
        {
            switch (eProgressNameId)
            {
                case LoadProgressEnums.LOAD_NONE:
                {
                    return (string.Empty);
                }

                case LoadProgressEnums.LOAD_READ_HEADER:
                {
                    return ("Read Header");
                }

                case LoadProgressEnums.LOAD_APPLICATION_SETTINGS:
                {
                    return ("Set Application Settings File");
                }

                case LoadProgressEnums.LOAD_DEFAULT_SETTINGS:
                {
                    return ("Set Default Settings File");
                }

                case LoadProgressEnums.LOAD_DEPENDENCY_SETTINGS:
                {
                    return ("Set Dependency File");
                }

                case LoadProgressEnums.LOAD_SETTINGS:
                {
                    return ("Load Settings");
                }

                case LoadProgressEnums.LOAD_DEPENDENCY:
                {
                    return ("Load Dependencies");
                }

                case LoadProgressEnums.LOAD_MERGE:
                {
                    return ("Merge Default Settings File");
                }

                case LoadProgressEnums.LOAD_RATING:
                {
                    return ("Compare Ratings");
                }

                case LoadProgressEnums.LOAD_VALIDATE:
                {
                    return ("Do Validate On Changes");
                }

                case LoadProgressEnums.LOAD_VISIBILITY:
                {
                    return ("Do Visibility On Changes");
                }

                case LoadProgressEnums.LOAD_HEADINGS:
                {
                    return ("Get All Grouped Headings");
                }

                default:
                {
                    return (string.Empty);
                }
            }
        }

        /// <summary>
        /// Rescales fProgress from the iStart..iStop range to 0..100, then walks nested levels.
        /// Each level either names a step or rescales again and passes the rest down. Example with
        /// (0, 100, 50, 0): 50 ≤ 95 goes to level 1 with 0..95, giving 52.63. Above 1, level 2
        /// rescales from 2..100 to 51.66. Above 40, level 3 rescales from 40..100 to 19.43. That is
        /// ≤ 40, so the result is LOAD_MERGE.
        /// </summary>
        public static AIec103File.LoadProgressEnums GetNameIdForProgress(int iStart, int iStop, float fProgress, int iLevel)
        {
            // When iStart equals iStop the value is used as it stands, which avoids dividing by
            // zero.
            if (iStop != iStart)
            {
                fProgress = (float)(((fProgress - (float)iStart) / (float)(iStop - iStart)) * 100.0d);
            }

            switch (iLevel)
            {
                // Combined progress
                case 0:
                {
                    // The last 5 percent of the combined range belongs to the headings step; 97 at
                    // level 0 gives LOAD_HEADINGS.
                    if (fProgress <= 95f)
                    {
                        return (GetNameIdForProgress(0, 95, fProgress, 1));
                    }
                    return (AIec103File.LoadProgressEnums.LOAD_HEADINGS);
                }

                // 1. Settings header
                case 1:
                {
                    if (fProgress <= 1f)
                    {
                        return (AIec103File.LoadProgressEnums.LOAD_READ_HEADER);
                    }
                    // Values between 1 and 2 rescale below zero in level 2. For example, 1.5
                    // becomes (1.5 - 2) / 98 * 100 = -0.51, which falls into
                    // LOAD_APPLICATION_SETTINGS.
                    return (GetNameIdForProgress(2, 100, fProgress, 2));
                }

                // 2. Settings
                case 2:
                {
                    if (fProgress <= 1f)
                    {
                        return (AIec103File.LoadProgressEnums.LOAD_APPLICATION_SETTINGS);
                    }
                    if (fProgress <= 2f)
                    {
                        return (AIec103File.LoadProgressEnums.LOAD_DEFAULT_SETTINGS);
                    }
                    if (fProgress <= 3f)
                    {
                        return (AIec103File.LoadProgressEnums.LOAD_DEPENDENCY_SETTINGS);
                    }
                    if (fProgress <= 35f)
                    {
                        return (AIec103File.LoadProgressEnums.LOAD_SETTINGS);
                    }
                    if (fProgress <= 40f)
                    {
                        return (AIec103File.LoadProgressEnums.LOAD_DEPENDENCY);
                    }
                    // Level 3 rescales from 40..100. Its first threshold of 40 therefore covers
                    // level-2 values from 40 up to 64.
                    return (GetNameIdForProgress(40, 100, fProgress, 3));
                }    

                // 3. Merge, rating, validation and visibility
                case 3:
                {
                    if (fProgress <= 40f)
                    {
                        return (AIec103File.LoadProgressEnums.LOAD_MERGE);
                    }
                    if (fProgress <= 42f)
                    {
                        return (AIec103File.LoadProgressEnums.LOAD_RATING);
                    }
                    if (fProgress <= 90f)
                    {
                        return (AIec103File.LoadProgressEnums.LOAD_VALIDATE);
                    }
                    return (AIec103File.LoadProgressEnums.LOAD_VISIBILITY);
                }        

            }

            // Reached only for a level other than 0 to 3, since each case returns.
            return (AIec103File.LoadProgressEnums.LOAD_NONE);
        }

        public override string GetLogFile()
        {
            return (GetLogFileName());
        }

        /// <summary>
        /// Order matters here. The method checks that the file is open, clears any earlier
        /// selection, selects the given elements, and then dumps the file to the text file with the
        /// user notes. It stops at the first step that does not return OK and passes that code on.
        /// </summary>
        public override unsafe int SaveInPrintFile(ASettingElement[] elements, string strTxtFileName, string userNotes)
        {
            if (!IsOpened())
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::SaveInPrintFile(): " + "File is not opened.");
                return ((int)Error.FileNotOpened);
            }
            // Clearing first means that only the elements passed in this call stay selected when
            // the dump runs.
            int iResult = ClearSelection();
            if (iResult != (int)Error.OK)
            {
                return (iResult);
            }
            iResult = Select(elements);
            if (iResult != (int)Error.OK)
            {
                return (iResult);
            }

            // An empty file name or empty notes are passed as null pointers.
            IntPtr pcTxtFileName = string.IsNullOrEmpty(strTxtFileName) ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(strTxtFileName);
            IntPtr pcUserNotes = string.IsNullOrEmpty(userNotes) ? IntPtr.Zero : Marshal.StringToHGlobalAnsi(userNotes);

            // -1 is the starting value, so a dump that throws is reported as failure like a nonzero result.
            iResult = -1;
            try
            {
                iResult = AIec103FileDll.Iec103Dump(FileId, (sbyte*)pcTxtFileName, (sbyte*)pcUserNotes);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::SaveInPrintFile(): " + ex.Message);
            }
            finally
            {
                Marshal.FreeHGlobal(pcTxtFileName);
                Marshal.FreeHGlobal(pcUserNotes);
            }

            // A nonzero native result, or -1 left in place by an exception, is reported as
            // OperationFailed rather than as the native code.
            if (0 != iResult)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::SaveInPrintFile(): " + "Iec103SaveInPrintFile() failed.");
                return ((int)Error.OperationFailed);
            }

            return ((int)Error.OK);
        }

        /// <summary>
        /// Returns -1 when the file is not open, -2 when the bridge call throws, and otherwise the
        /// bridge's status unchanged (0 means OK).
        /// </summary>
        public int ClearSelection()
        {
            int iOperationStatus = -1;

            // Check state
            if (!IsOpened())
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ClearSelection(): " + "File descriptor invalid (file is not opened).");
                return (-1);
            }

            // Execute function
            try
            {
                 iOperationStatus = ClearSelectionByBridge();
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ClearSelection(): " + ex.Message);
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ClearSelection(): " + "AIec103FileDll::ClearSelection() failed.");
                return (-2);
            }

            return (iOperationStatus);
        }

        /// <summary>
        /// Does not check IsOpened; a null array is accepted and selects nothing.
        /// </summary>
        public int Select(ASettingElement[] elements)
        {
            return SelectByBridge(elements);
        }

        /// <summary>
        /// Currently the same as a normal Download.
        /// </summary>
        public override int DownloadFast()
        {
            Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::DownloadFast(): " + "Do not implement yet.");
            return (Download());
        }

        /// <summary>
        /// Does nothing for a closed file. For an open one it asks the native library to release
        /// the data. FileId is reset to -1 even if the release failed or threw, so the object
        /// counts as closed afterwards. Only the id slot chosen by IsOnline is reset.
        /// </summary>
        public override void ReleaseDescriptor()
        {
            int iOperationStatus = -1;

            if (IsOpened())
            {
                // Execute function
                try
                {
                    iOperationStatus = AIec103FileDll.Iec103ReleaseData(FileId);
                }
                catch (Exception ex)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ReleaseDescriptor(): " + ex.Message);
                }
                if (0 != iOperationStatus)
                {
                    Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ReleaseDescriptor(): " + "Iec103ReleaseData() failed. Can't release file descriptor.");
                }

                FileId = -1;
            }
        }

        /// <summary>
        /// Keeps two ids side by side: the setter writes only the slot that IsOnline selects.
        /// Changing IsOnline therefore switches which id IsOpened, ReleaseDescriptor and the native
        /// calls see, and the other id is left untouched.
        /// </summary>
        public virtual int FileId 
        { 
            get
            {
                if (IsOnline) 
                    return m_lFileIdByOld; 
                return m_lFileId; 
            }
            set
            {
                if (IsOnline) 
                    m_lFileIdByOld = value; 
                else 
                    m_lFileId = value; 
           }
        }

        /// <summary>
        /// The open state is derived from the active id alone; there is no separate flag.
        /// </summary>
        public override bool IsOpened()
        {
            return (FileId >= 0);
        }

        public override string GetLanguageFromFile()
        {
            return GetLanguageFromFile(Path.Combine(this.FilePath, this.FileName));
        }

        /// <summary>
        /// Returns null for any path, so the instance overload returns null as well.
        /// </summary>
        public static string GetLanguageFromFile(string strFileFullPath)
        {
            return(null);
        }

		/// <summary>
		/// Permits sending for any elements, including null.
		/// </summary>
		public override bool AllowSettingsSend(ASettingElement[] elements)
		{
			return true;
		}

		public override bool AllowSettingsExtract(ASettingElement[] elements)
		{
			return true;
		}

        public override bool AllowSaveInPrintFileSingleSetting
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// False means this file type needs a data model before operations run.
        /// </summary>
        public override bool AllowOperationWithoutModel
        {
            get
            {
                return false;
            }
        }

        public int CreateStructure()
        {
            return CreateStructureByBridge();
        }

        /// <summary>
        /// Returns FileNotOpened without calling native code when the file is closed. A nonzero
        /// native status is written to debug output with its code and reported as OperationFailed.
        /// </summary>
        public AIec103File.Error StartTransmision()
        {
            if (!IsOpened())
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::StartTransmision(): " + "File is not opened.");
                return (AIec103File.Error.FileNotOpened);
            }

            int iResult = 0;
            try
            {
                iResult = AIec103FileDll.Iec103StartTransmision(FileId);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::StartTransmision(): " + ex.Message);
            }

            if (0 != iResult)
            {
                int iErrorCode = iResult;
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::StartTransmision(): " + "Iec103StartTransmision failed [" + iErrorCode.ToString() + "];");
                return (AIec103File.Error.OperationFailed);
            }

            return (AIec103File.Error.OK);
        }

        /// <summary>
        /// Same checks and result mapping as StartTransmision, but calls Iec103StopTransmision.
        /// </summary>
        public AIec103File.Error StopTransmision()
        {
            if (!IsOpened())
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::StopTransmision(): " + "File is not opened.");
                return (AIec103File.Error.FileNotOpened);
            }

            int iResult = 0;
            try
            {
                iResult = AIec103FileDll.Iec103StopTransmision(FileId);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::StopTransmision(): " + ex.Message);
            }

            if (0 != iResult)
            {
                int iErrorCode = iResult;
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::StopTransmision(): " + "Iec103StartTransmision failed [" + iErrorCode.ToString() + "];");
                return (AIec103File.Error.OperationFailed);
            }

            return (AIec103File.Error.OK);
        }

        /// <summary>
        /// The argument is checked in this order: null, then file open, then whether it is an
        /// AIec103Setting. The native call needs that type's SettingId, so any other setting type
        /// is rejected with InvalidParameters.
        /// </summary>
        public unsafe AIec103File.Error ReadoutSetting(ASettingElement pSetting)
        {
            if (pSetting == null)
            {
                return AIec103File.Error.InvalidParameters;
            }
            if (!IsOpened())
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ReadoutSetting(): " + "File is not opened.");
                return (AIec103File.Error.FileNotOpened);
            }

            int iResult = 0;
            AIec103Setting pIec103Setting = pSetting as AIec103Setting;
            if (pIec103Setting == null)
            {
                return AIec103File.Error.InvalidParameters;
            }
            try
            {
                iResult = AIec103FileDll.Iec103ReadoutSetting(FileId, pIec103Setting.SettingId);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ReadoutSetting(): " + ex.Message);
            }

            if (0 != iResult)
            {
                int iErrorCode = iResult;
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::ReadoutSetting(): " + "Iec103ReadoutSetting failed [" + iErrorCode.ToString() + "];");
                return (AIec103File.Error.OperationFailed);
            }

            return (AIec103File.Error.OK);
        }

        /// <summary>
        /// Every call first resets the language to -1. Null or empty input therefore leaves it at
        /// -1 and keeps the last country code. "REF" and "REG" are matched case-sensitively and do
        /// not change the country code.
        /// </summary>
        public void SetLanguage(string lang)
        {
            m_iFileLanguage = -1; // Reset language

            if (!string.IsNullOrEmpty(lang))
            {
                if (lang == "REF") // Reference
                {
                    m_iFileLanguage = 1;
                }
                else if (lang == "REG") // Regional
                {
                    m_iFileLanguage = 0;
                }
                else
                {
                    // A name lookup sets the language to 1 only when it gives 44. An unknown name
                    // stores -1 as the country code and 0 as the language.
                    int iCountryCode = GetCountryCodeBasedOnLanguage(lang); // Get country code for language
                    m_iFileCountryCode = iCountryCode; // Set coutry code
                    if (iCountryCode == 44)
                        m_iFileLanguage = 1;
                    else
                        m_iFileLanguage = 0;
                }
            }
        }

        /// <summary>
        /// A flag that is only stored here. The constructor sets it to false.
        /// </summary>
        public bool TransmitAllSetting
        {
            get
            {
                return m_bTransmitAllSettings;
            }
            set
            {
                m_bTransmitAllSettings = value;
            }
        }

        /// <summary>
        /// Stored as given, with no check on the path.
        /// </summary>
        public string TelegramDirectory
        {
            get
            {
                return m_telegramDirectory;
            }
            set
            {
                m_telegramDirectory = value;
            }
        }

        public void SetExternalDatamodelPath(string datamodelPath)
        {
            this.externalDatamodelPath = datamodelPath;
        }

        /// <summary>
        /// Loads the file with the given external data model.
        /// </summary>
        public int Read(string path)
        {
            // The path stays in the field after this call, so any later Read() without arguments
            // uses it as well.
            SetExternalDatamodelPath(path);
            return Read();
        }

        /// <summary>
        /// Writes the whole file (no element selected) into a print file.
        /// </summary>
        public int SaveInPrintFile(string path, string userNote)
        {
            // Passing null elements still clears the selection first, and SelectByBridge treats
            // null as "select nothing" and returns OK.
            return SaveInPrintFile(null, path, userNote);
        }

        /// <summary>
        /// Builds the lookup table on every call. The language name is matched case-insensitively,
        /// so "english" becomes ENGLISH and gives 44. A name that is not in the table gives -1. A
        /// null lang would throw on ToUpper, but SetLanguage never passes null.
        /// </summary>
        private int GetCountryCodeBasedOnLanguage(string lang)
        {
            Dictionary<string, int> dictionary = new Dictionary<string, int>();
            dictionary.Add("ENGLISH", 44);
            dictionary.Add("GERMAN", 49);
            dictionary.Add("POLISH", 48);
            dictionary.Add("CHINESE", 86);
            dictionary.Add("SPANISH", 34);
            dictionary.Add("FRENCH", 33);
            dictionary.Add("RUSSIAN", 7);

            if (dictionary.ContainsKey(lang.ToUpper()))
                return dictionary[lang.ToUpper()];

            return -1;
        }
        /// <summary>
        /// Builds a multi-line warning. The first sentence fills the mismatch text with dModDate as
        /// {0} and deviceDModDate as {1}. It is followed by the out-of-sync sentence, a line break,
        /// the incorrect-values sentence, another line break, and a hint in parentheses.
        /// isExtendedPlatform chooses which hint text is used.
        /// </summary>
        private string PrepareMessage(string deviceDModDate, string dModDate, bool isExtendedPlatform)
        {
            return string.Format("{0}. {1}.{2}{3}.{4}({5}.)",
                                 string.Format(LanguageResources.GetString("DateMismatchBetweenTheDataModelFileAndIEDDataModel"), dModDate, deviceDModDate),
                                 LanguageResources.GetString("DataModelFileUsedByTortenorStudioIsOutOfSync"),
                                 Environment.NewLine,
                                 LanguageResources.GetString("AsAResultYouMayObserveIncorrectValues"),
                                 Environment.NewLine,
                                 isExtendedPlatform
                                     ? LanguageResources.GetString("YouCanReplaceDataModelUsingExtractDefaultFiles")
                                     : LanguageResources.GetString("YouCanReplaceDataModelUsingReadDataModel"));

        }
        /// <summary>
        /// Writes UserHeaderDescription into the open native file as the user comment. Each failure
        /// has its own code: -1 not open, -2 null description, -3 the string could not be
        /// marshalled, -4 the native call failed or threw. An empty description returns 0 without
        /// any native call.
        /// </summary>
        protected override unsafe int FileHeaderDescriptionStore()
        {
            IntPtr pcString;
            int iResult;
            string strUserHeaderDescr;

            // Check state
            if (!IsOpened())
            {
                int iFileId = FileId;
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::FileHeaderDescriptionStore(): " + "File is not opened. FileId = " + iFileId.ToString());
                return (-1);
            }

            // Check update
            strUserHeaderDescr = UserHeaderDescription;
            if (null == strUserHeaderDescr)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::FileHeaderDescriptionStore(): " + "UserHeaderDescription is null.");
                return (-2);
            }
            if (string.IsNullOrEmpty(strUserHeaderDescr))
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::FileHeaderDescriptionStore(): " + "Header description empty.");
                return (0);
            }

            // Set before the call so that an exception from SetUserComment ends as -4, like a
            // nonzero native status.
            iResult = -1;
            try
            {
                pcString = Marshal.StringToHGlobalAnsi(strUserHeaderDescr);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::FileHeaderDescriptionStore(): " + "MelrovexUtils::StringConverter::StringToChar() failed.");
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::FileHeaderDescriptionStore(): " + ex.Message);
                return (-3);
            }

            // pcString is definitely assigned here, because a failed allocation has already
            // returned. The finally block frees it whether or not the call throws.
            try
            {
                iResult = SetUserComment(FileId, (sbyte*)pcString);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::FileHeaderDescriptionStore(): " + ex.Message);
            }
            finally
            {
                Marshal.FreeHGlobal(pcString);
            }

            if (0 != iResult)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::FileHeaderDescriptionStore(): " + "Iec103SetUserComment() failed. " + "Error: " + iResult.ToString());
                return (-4);
            }

            return (0);
        }

        /// <summary>
        /// These protected virtual wrappers are the only route by which the methods below reach
        /// these native calls, so an override replaces the native call for them.
        /// </summary>
        protected virtual void Iec103SetLanguageByBridge(int language)
        {
            AIec103FileDll.Iec103SetLanguage(language);
        }

        protected virtual unsafe int SetUserComment(int lFileId, sbyte* strComment)
        {
            return AIec103FileDll.Iec103SetUserComment(lFileId, strComment);
        }

        /// <summary>
        /// The native side writes a string pointer into strComment; the caller owns reading it.
        /// </summary>
        protected virtual unsafe int GetUserComment(int lFileId, sbyte** strComment)
        {
            return AIec103FileDll.Iec103GetUserComment(lFileId, strComment);
        }

        /// <summary>
        /// Strings of the same length are compared exactly. Otherwise spaces and uppercase 'X' are
        /// skipped in both strings, and the remaining characters must match one for one. Example:
        /// "AB X1" and "AB1" match, because ' ' and 'X' are skipped and then '1' equals '1'. "A X"
        /// and "AX " are not matched, since equal lengths skip the wildcard rule. Null input gives
        /// false.
        /// </summary>
        protected bool CompareDeviceType(string type1, string type2)
        {
              if (type1 != null && type2 != null)
              {
                    if (type1.Length == type2.Length)
                        return type1.Equals(type2);

                    int iIdxType1 = 0;
                    int iIdxType2 = 0;
                    // type1's skippable character is handled first; type2 is only checked for
                    // skipping when type1's current character is a real one.
                    while ((iIdxType1 < type1.Length) && (iIdxType2 < type2.Length))
                    {
                        if ((type1[iIdxType1] == ' ')
                            || (type1[iIdxType1] == 'X'))
                        {
                            iIdxType1++;
                            continue;
                        }
                        else if ((type2[iIdxType2] == ' ')
                            || (type2[iIdxType2] == 'X'))
                        {
                            iIdxType2++;
                            continue;
                        }

                        if (type1[iIdxType1] != type2[iIdxType2])
                            break;

                        iIdxType1++;
                        iIdxType2++;
                    }

                    // Spaces or 'X' left over in one string after the other has ended are skipped.
                    while ((iIdxType1 < type1.Length) && ((type1[iIdxType1] == ' ') || (type1[iIdxType1] == 'X')))
                        iIdxType1++;
                    while ((iIdxType2 < type2.Length) && ((type2[iIdxType2] == ' ') || (type2[iIdxType2] == 'X')))
                        iIdxType2++;

                    // Both strings must be used up.
                    if ((iIdxType1 == type1.Length) && (iIdxType2 == type2.Length))
                        return (true);
              }

              // Reached on null input or on the first character that differs.
              return (false);
        }

        protected virtual int ClearSelectionByBridge()
        {
            return AIec103FileDll.Iec103ClearSettingsSelection(FileId);
        }

        /// <summary>
        /// Marks each element through its own Select method: settings first, then groups. A null
        /// entry, or an element of any other type, fails both casts and is skipped. The result is
        /// OK in every case, including a null array.
        /// </summary>
        protected virtual int SelectByBridge(ASettingElement[] elements)
        {
            if (elements == null)
            {
                return ((int)Error.OK);
            }

            int        iElementIdx;
            AIec103SettingsGroup pGroup;
            AIec103Setting pSetting;
            ASettingElement pElement;

            int iElementsCount = elements.Length;
            for (iElementIdx = 0; iElementIdx < iElementsCount; iElementIdx++)
            {
                pElement = elements[iElementIdx];
                pSetting  = pElement as AIec103Setting;
                if (pSetting != null)
                {
                    pSetting.Select();
                }
                else
                {
                    pGroup = pElement as AIec103SettingsGroup;
                    if (pGroup != null)
                    {
                        pGroup.Select();
                    }
                }
            }

            return ((int)AIec103File.Error.OK);
        }

        /// <summary>
        /// Write-only, and always sets the offline id whatever IsOnline is, unlike the FileId
        /// setter.
        /// </summary>
        protected int FileId_Protected
        {
            set
            {
                m_lFileId = value;
            }
        }

        /// <summary>
        /// True only when the native copy returns 0. An exception gives false. The file is not
        /// checked for being open first.
        /// </summary>
        public bool CopySubset(int sourceSubSet, int targetSubSet)
        {
            try
            {
                return (0 == AIec103FileDll.Iec103SubSetCopy(FileId, sourceSubSet, targetSubSet));
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::CopySubset(): " + ex.Message);
            }
            return (false);
        }

        /// <summary>
        /// Same check and mapping as StartTransmision, for a cyclic readout of the open file.
        /// </summary>
        public AIec103File.Error CyclicReadout()
        {
            if (!IsOpened())
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::CyclicReadout(): " + "File is not opened.");
                return (AIec103File.Error.FileNotOpened);
            }

            int iResult = 0;
            try
            {
                iResult = AIec103FileDll.Iec103CyclicReadout(FileId);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::CyclicReadout(): " + ex.Message);
            }

            if (0 != iResult)
            {
                int iErrorCode = iResult;
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::CyclicReadout(): " + "Iec103CyclicReadout() failed [" + iErrorCode.ToString() + "];");
                return (AIec103File.Error.OperationFailed);
            }

            return (AIec103File.Error.OK);
        }

        /// <summary>
        /// Uses the offline id field directly, not FileId, so IsOnline has no effect here.
        /// </summary>
        public virtual void LoadDVInformation()
        {
            AIec103FileDll.Iec103LoadDVInformation(m_lFileId);
        }

        public void DeleteDVInformation()
        {
            AIec103FileDll.Iec103DeleteDVInformation();
        }

        /// <summary>
        /// These getters pass only an index and no file id, so the entries they return come from
        /// native state set elsewhere, such as by LoadDVInformation. The count is read once, before
        /// the loop starts.
        /// </summary>
        public unsafe List<Model.DVEntry> GetDVEntries()
        {
            List<Model.DVEntry> dvEntries = new List<Model.DVEntry>();
            int iDVEntriesCount = AIec103FileDll.Iec103GetDVEntriesCount();
            for (int iDVEntryIndex = 0; iDVEntryIndex < iDVEntriesCount; iDVEntryIndex++)
            {
                Model.DVEntry dvEntry = new Model.DVEntry(); 
                dvEntry.Description = new string(AIec103FileDll.Iec103GetDVEntryDescription(iDVEntryIndex));
                dvEntry.ComponentsFitted = new string(AIec103FileDll.Iec103GetDVEntryCompsFitted(iDVEntryIndex));
                dvEntries.Add(dvEntry);
            }
            return dvEntries;
        }

        /// <summary>
        /// Builds one DVDefEntry per native index, with its text and checked state.
        /// </summary>
        public unsafe List<Model.DVDefEntry> GetDVDefEntries()
        {
            List<Model.DVDefEntry> dvDefEntries = new List<Model.DVDefEntry>();
            int iDVDefEntriesCount = AIec103FileDll.Iec103GetDVDefEntriesCount();
            for (int iDVDefEntryIndex = 0; iDVDefEntryIndex < iDVDefEntriesCount; iDVDefEntryIndex++)
            {
                Model.DVDefEntry dvDefEntry = new Model.DVDefEntry();
                dvDefEntry.Text = new string(AIec103FileDll.Iec103GetDVDefEntryText(iDVDefEntryIndex));
                dvDefEntry.Checked = AIec103FileDll.Iec103IsDVDefEntryChecked(iDVDefEntryIndex);
                dvDefEntries.Add(dvDefEntry);
            }
            return dvDefEntries;
        }

        public virtual void SetDVDefEntryChecked(int iIndex, bool bNewValue)
        {
            AIec103FileDll.Iec103SetDVDefEntryChecked(iIndex, bNewValue);
        }

        /// <summary>
        /// An index outside 0..count-1 is ignored without any error. With 3 entries, index 3 or -1
        /// does nothing.
        /// </summary>
        public void LoadDVEntryEditData(int iIndex)
        {
            int iDVEntries = AIec103FileDll.Iec103GetDVEntriesCount();
            if ((iDVEntries > 0) && (iIndex >= 0) && (iDVEntries > iIndex))
            {
                AIec103FileDll.Iec103LoadDVEntryDialogEditData(iIndex);
            }
        }

        /// <summary>
        /// Copies the native edit state into one object field by field. The value selections are
        /// read by index from 0 to the native count.
        /// </summary>
        public unsafe DVEntryEditData GetDVEntryEditData()
        {
            DVEntryEditData dveEditData = new DVEntryEditData();
            dveEditData.Index = AIec103FileDll.Iec103GetDVEditEntryIndex();
            dveEditData.Type = AIec103FileDll.Iec103GetDVEditEntryType();
            dveEditData.Name = new string(AIec103FileDll.Iec103GetDVEditEntryName());
            dveEditData.ActiveValue = new string(AIec103FileDll.Iec103GetDVEditEntryActiveValue());
            dveEditData.Minimum = new string(AIec103FileDll.Iec103GetDVEditEntryMinimum());
            dveEditData.Maximum = new string(AIec103FileDll.Iec103GetDVEditEntryMaximum());
            dveEditData.Increment = new string(AIec103FileDll.Iec103GetDVEditEntryIncrement());
            dveEditData.Unit = new string(AIec103FileDll.Iec103GetDVEditEntryUnit());
            dveEditData.MasterTE = new string(AIec103FileDll.Iec103GetDVEditEntryMasterTE());
            dveEditData.MasterTEAvailable = AIec103FileDll.Iec103IsDVEditEntryMasterTEAvailable();
            dveEditData.BlockingPossible = AIec103FileDll.Iec103IsDVEditEntryBlockingPossible ();
            dveEditData.Blocked = AIec103FileDll.Iec103IsDVEditEntryBlocked ();
            dveEditData.Readonly = AIec103FileDll.Iec103IsDVEditEntryReadonly ();
            dveEditData.EditableValue = AIec103FileDll.Iec103GetDVEditEntryEditableValue();            
            dveEditData.ValueSelectionActiveIndex = AIec103FileDll.Iec103GetDVEditEntryValueSelectionActiveIndex();
            dveEditData.ValueSelection = new Dictionary<int, string>();
            int iValueSelectionElementsCount = AIec103FileDll.Iec103GetDVEditEntryValueSelectionElementsCount();
            for (int iValueSelectionElementIndex = 0; iValueSelectionElementIndex < iValueSelectionElementsCount; 
                ++iValueSelectionElementIndex)
            {
                // The indexer is used rather than Add, so a repeated native key overwrites the
                // earlier text instead of throwing.
                int key = AIec103FileDll.Iec103GetDVEditEntryValueSelectionKey(iValueSelectionElementIndex);
                string value = new string(AIec103FileDll.Iec103GetDVEditEntryValueSelectionText(iValueSelectionElementIndex));
                dveEditData.ValueSelection[key] = value;
            }
            return dveEditData;
        }

        public virtual void SetDVAnalogEntryBlocked(int iIndex)
        {
            AIec103FileDll.Iec103SetDVAnalogEntryBlocked(iIndex);
        }

        public virtual void SetDVAnalogEntryValue(int iIndex, double dNewValue)
        {
            AIec103FileDll.Iec103SetDVAnalogEntryValue(iIndex, dNewValue);
        }

        /// <summary>
        /// The double is cast to int, which drops the fractional part toward zero: 2.9 becomes 2
        /// and -2.9 becomes -2.
        /// </summary>
        public virtual void SetDVListEntryValue(int iIndex, double lNewValue)
        {
            AIec103FileDll.Iec103SetDVListEntryValue(iIndex, (int)lNewValue);
        }

        /// <summary>
        /// Passes the active FileId, so the answer follows IsOnline.
        /// </summary>
        public virtual bool IsValueDef(int recNum)
        {
            return AIec103FileDll.Iec103IsValueDef(FileId, recNum);
        }

        public virtual bool IsDVSupported()
        {
            return AIec103FileDll.Iec103IsDVSupported(FileId);             
        }

        /// <summary>
        /// Id of the file opened offline; -1 means not opened.
        /// </summary>
        private int m_lFileId;
        /// <summary>
        /// Id used instead of m_lFileId while IsOnline is true.
        /// </summary>
        private int m_lFileIdByOld;
        /// <summary>
        /// -1 means not set. SetLanguage sets it to 1 for "REF" or for a language that maps to 44,
        /// and to 0 otherwise.
        /// </summary>
        private int m_iFileLanguage;
        private int m_iFileCountryCode;
        /// <summary>
        /// Set by SetExternalDatamodelPath and by Read(string), and kept until it is set again.
        /// </summary>
        private string externalDatamodelPath;
        private bool m_bTransmitAllSettings;
        private string m_telegramDirectory;
        /// <summary>
        /// Chooses which of the two id fields FileId uses.
        /// </summary>
        protected bool IsOnline;

        /// <summary>
        /// Both branches release the native descriptor before calling the base class. The base
        /// Dispose is inside finally, so it still runs if the release throws.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Dispose managed resources.
                try
                {
                    DisposeManagedResources();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    ReleaseUnmanagedResources();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
    }
}
