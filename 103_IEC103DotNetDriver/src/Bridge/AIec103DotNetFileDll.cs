/*
 * Exposes a static, handle-based API over IEC 103 parameter files. Iec103Init, usually reached
 * through SetDataModelsPath, configures the shared theApp and sets the initialized flag that most
 * entry points check first. Load and new-file calls open a document, build its group list and
 * register it in theMapper; the integer id that comes back is how every later call finds the file.
 * Settings are addressed by group id and index, turned into record numbers, and then read into or
 * written from typed value structs by type-specific helpers, which mark changed records in the
 * document. The subset calls share the m_bSubSet flags, so Iec103GetSubSetsNum must run before
 * Iec103GetSubSet.
 */
using System;
using System.Collections.Generic;
using System.IO;
using IEC103DotNetDriver.File;
using IEC103DotNetDriver.Module;
using IEC103DotNetDriver.SR;
using IEC103DotNetDriver.Utils;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;
using Studio.Logger;
using Resources = IEC103DotNetDriver.SR.Resources;

namespace IEC103DotNetDriver.Bridge
{
    /// <summary>
    /// All state lives in static fields, so every caller in the process shares one application
    /// config, one file registry, one series cache and one set of subset flags.
    /// </summary>
    public class AIec103DotNetFileDll
    {
        /// <summary>
        /// Cache of series, then model, then language, then data model file name. It is filled on
        /// the first Iec103GetSeriesMap call that finds it empty and reused while it has entries,
        /// so data model files added to the directory later are not picked up.
        /// </summary>
        private static Iec103SeriesMap seriesMap = new Iec103SeriesMap();
        /// <summary>
        /// Shared application object. It carries the data model directory, the log directory and
        /// the languages set by Iec103Init and Iec103SetLanguage, and it is handed to each file
        /// descriptor that is loaded.
        /// </summary>
        public static CP6App theApp = new CP6App();

        /// <summary>
        /// Registry of open files. addValue returns the integer file id taken by the public calls,
        /// getValue returns null for an id it does not hold, and RemoveValue drops an id in
        /// Iec103ReleaseData.
        /// </summary>
        public static ValueMapper<Iec103FileDesc> theMapper = new ValueMapper<Iec103FileDesc>();

        /// <summary>
        /// Set only by an Iec103Init call that gets past both language checks. Most entry points
        /// return an error code, null, false or an empty string while it is false.
        /// </summary>
        private static bool iec103_initialized = false;

        /// <summary>
        /// One flag per parameter subset number, where flag i stands for subset i + 1.
        /// Iec103GetSubSetsNum fills the flags, Iec103SubSetCopy clears them and Iec103GetSubSet
        /// reads them.
        /// </summary>
        public static bool[] m_bSubSet = new bool[Parameters.MAXPARSUBSETS];

        /// <summary>
        /// Returns 0 on success and -3 when either language is neither "English" nor "Deutsch".
        /// Both directories are stored before any check, so a rejected call still changes them
        /// while the initialized flag keeps its previous value.
        /// </summary>
        public static int Iec103Init(string strDMsDir, string strLogDir, string strResLanguage, string strDmLanguage, object mainWindowHandle)
        {
            theApp.Config.strDMDir = strDMsDir;
            theApp.Config.strLogDir = strLogDir;

            // Only the resource language is checked here. The data model language is checked below
            // and mapped to its DMTEXT constant.
            if ((NativeMethods.strcmp(strResLanguage, "English") != 0)
            && (NativeMethods.strcmp(strResLanguage, "Deutsch") != 0))
            {
                /* incorrect resources format */
                return (-3);
            }

            if (NativeMethods.strcmp(strDmLanguage, "English") == 0)
            {
                theApp.Config.wDMLanguage = Parameters.DMTEXT_ENGLISCH;
            }
            else if (NativeMethods.strcmp(strDmLanguage, "Deutsch") == 0)
            {
                theApp.Config.wDMLanguage = Parameters.DMTEXT_DEUTSCH;
            }
            else
            {
                /* incorrect resources format */
                return (-3);
            }

            theApp.Config.strResLanguage = strResLanguage;
            // The maximum response time is stored as a fixed character array in the config.
            theApp.Config.szMaxResponseTime = "1000".ToCharArray();
            // InitInstance runs only after every config field above is set, and the initialized
            // flag is raised only after InitInstance returns.
            theApp.InitInstance();
            // The main window is optional; a null handle leaves it unset.
            if (null != mainWindowHandle)
            {
                theApp.SetMainWindow(mainWindowHandle);
            }
            iec103_initialized = true;
            return 0;
        }

        /// <summary>
        /// Same as SetDataModelsPath(null): no main window is passed on to Iec103Init.
        /// </summary>
        public static int SetDataModelsPath()
        {
            return SetDataModelsPath(null);
        }

        /// <summary>
        /// Reads the data model install directory and the log directory from the registry, then
        /// calls Iec103Init with both languages set to English. Returns 0 on success and -1 when a
        /// registry value is missing or empty or when Iec103Init returns a nonzero code. Returns -3
        /// on DllNotFoundException and -2 on any other exception. Each failure is written to the
        /// event log.
        /// </summary>
        public static int SetDataModelsPath(object pWindow)
        {
            int iReturn = 0;
            string strDMsDir;
            var regHandler = new SeRegistry();
            string sKey = @"IEC103 Data Models";
            string sValue = @"InstallDir";
            // Reused for both registry reads. The install directory is copied into strDMsDir
            // before the second read overwrites this value.
            object objReturn = null;

            string strLogDir = null;
            if (regHandler.GetHKLMValue(sKey, sValue, ref objReturn) && !string.IsNullOrEmpty((string) objReturn))
            {
                strDMsDir = (string)objReturn;

                string szLogBasePath = @"PSL Editor (Px30)\Directories";
                string szLogValueName = "LogDir";
                // The stored log directory may hold environment variable references; they are
                // expanded before use.
                if (regHandler.GetValueExt(szLogBasePath, szLogValueName, string.Empty, ref objReturn)
                    && !String.IsNullOrEmpty((string) objReturn))
                {
                    strLogDir = Environment.ExpandEnvironmentVariables((string) objReturn);
                }
                else
                {
                    EventLogger.Instance.WriteError("IEC-103: log dir is unknown");
                    iReturn = -1;
                }

                // Initialization is attempted only when both directories were found.
                if (iReturn != -1)
                {
                    try
                    {
                        // The data model path is the SR103 subfolder of the install directory,
                        // with "\DMOD" appended as a plain string.
                        var strDataModelPath = Path.Combine(strDMsDir, DataModelFolders.SR103) + "\\DMOD";
                        iReturn = AIec103DotNetFileDll.Iec103Init(strDataModelPath, strLogDir, "English",
                            "English", pWindow);
                        // Any nonzero code from Iec103Init, including -3 for a rejected language,
                        // is passed to the caller as -1.
                        if (iReturn != 0)
                        {
                            __wl__("Iec103Init() failed. Error: " + iReturn);
                            EventLogger.Instance.WriteError("IEC-103 library initialization failed.");
                            iReturn = -1;
                        }
                    }
                    catch (DllNotFoundException e)
                    {
                        __wl__("dll with AIec103FileDll.Iec103Init() not loaded.");
                        __wl__(e.Message);
                        EventLogger.Instance.WriteException(e);
                        iReturn = -3;
                    }
                    catch (Exception e)
                    {
                        __wl__("AFileIEC103.SetDataModelsPath(): Iec103Init() failed.");
                        __wl__(e.Message);
                        EventLogger.Instance.WriteException(e);
                        iReturn = -2;
                    }
                }
            }
            else
            {
                EventLogger.Instance.WriteError("IEC-103: install dir of data models is unknown.");
                iReturn = -1;
            }
            return iReturn;
        }

        /// <summary>
        /// Returns 0 when the shutdown result is 0, -1 for any other result and -3 when the library
        /// cannot be loaded.
        /// </summary>
        public static int ShutBridge()
        {
            int iReturn = 0;
            try
            {
                iReturn = AIec103DotNetFileDll.Iec103ShutBridge();
            }
            catch (DllNotFoundException e)
            {
                __wl__("dll with AIec103FileDll::Iec103Init() not loaded.");
                __wl__(e.Message);
                EventLogger.Instance.WriteException(e);
                return ((int) -3);
            }

            if (iReturn != 0)
            {
                return (int) -1;
            }

            return 0;
        }

        private static int Iec103ShutBridge()
        {
            return 0;
        }

        private static void __wl__(string msg)
        {
        }

        /// <summary>
        /// Switches the resource and data model text languages at runtime. A value of 0 selects
        /// German texts and any other value selects English. Always returns 0 and does not check
        /// the initialized flag.
        /// </summary>
        public static int Iec103SetLanguage(int language)
        {
            if (language == 0)
            {
                theApp.Config.strResLanguage = "Deutsch";
                theApp.Config.wDMLanguage = Parameters.DMTEXT_DEUTSCH;
            }
            else
            {
                theApp.Config.strResLanguage = "English";
                theApp.Config.wDMLanguage = Parameters.DMTEXT_ENGLISCH;
            }
            return 0;
        }

        /// <summary>
        /// Loads a file with no progress reporting and no cancel hook.
        /// </summary>
        public static int Iec103LoadFileC(string strFileName)
        {
            return Iec103LoadFileC(strFileName, null, null);
        }

        /// <summary>
        /// Opens a parameter file and registers it. Returns -1 before Iec103Init. On success, the
        /// group list is built, progress is set to 100 and the new id from theMapper is returned.
        /// On a failed open whose descriptor holds UNKNOWN_META_VERSION in shadowFileId, that code
        /// is returned, which separates a metadata version problem from other failures.
        /// </summary>
        public static int Iec103LoadFileC(string strFileName, ProgressPtr pProgress, CancelPtr pCancel)
        {
            if (!iec103_initialized)
            {
                return (int) -1;
            }

            var oFile = new Iec103FileDesc(theApp);
            // The progress and cancel hooks are attached to the document before OpenDocument runs,
            // so the open itself can report progress and check for cancellation.
            oFile.doc.SetProgressPtr(pProgress);
            oFile.doc.SetCancelPtr(pCancel);
            bool retValue = oFile.OpenDocument(strFileName);

            if (!retValue)
            {
                // shadowFileId doubles as a carrier for this error code after a failed open.
                if (oFile.shadowFileId == (int)Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_META_VERSION)
                {
                    return ((int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_META_VERSION);
                }
                else
                {
                    oFile = null;
                    return (Convert.ToInt32(retValue));
                }
            }

            if (retValue)
            {
                // The group list is built before the id is handed out, because Iec103GetGroups and
                // Iec103GetSettingId read it through that id.
                oFile.fillGroupList();

                oFile.doc.SetProgress(100);

                // The id returned here is the handle for every later call on this file, up to
                // Iec103ReleaseData.
                return theMapper.addValue(oFile);
            }
            else
            {
                oFile = null;
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FAILURE;
            }
        }

        /// <summary>
        /// Same flow and return codes as Iec103LoadFileC, but the document is opened through
        /// OnOpenDocumentForceDM with the data model path the caller passes in.
        /// </summary>
        public static int Iec103LoadFileCForceDM(string strFileName, ProgressPtr pProgress, CancelPtr pCancel,
            string strDataModelPath)
        {
            if (!iec103_initialized)
            {
                return (int) -1;
            }

            var oFile = new Iec103FileDesc(theApp);
            oFile.doc.SetProgressPtr(pProgress);
            oFile.doc.SetCancelPtr(pCancel);
            bool retValue = oFile.OnOpenDocumentForceDM(strFileName, strDataModelPath);

            if (!retValue)
            {
                if (oFile.shadowFileId == (int)Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_META_VERSION)
                {
                    return ((int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_META_VERSION);
                }
                else
                {
                    oFile = null;
                    return (Convert.ToInt32(retValue));
                }
            }

            if (retValue)
            {
                oFile.fillGroupList();

                oFile.doc.SetProgress(100);
                return theMapper.addValue(oFile);
            }
            else
            {
                oFile = null;
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FAILURE;
            }
        }

        /// <summary>
        /// Same flow and return codes as Iec103LoadFileC, but the document is opened through
        /// OnOpenDocumentForceLang with the given country code.
        /// </summary>
        public static int Iec103LoadFileCForceLang(string strFileName, ProgressPtr pProgress, CancelPtr pCancel,
            int countryCode)
        {
            if (!iec103_initialized)
            {
                return (int) -1;
            }

            var oFile = new Iec103FileDesc(theApp);
            oFile.doc.SetProgressPtr(pProgress);
            oFile.doc.SetCancelPtr(pCancel);
            bool retValue = oFile.OnOpenDocumentForceLang(strFileName, countryCode);

            if (!retValue)
            {
                if (oFile.shadowFileId == (int)Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_META_VERSION)
                {
                    return (int)Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_META_VERSION;
                }
                else
                {
                    oFile = null;
                    return (Convert.ToInt32(retValue));
                }
            }

            if (retValue)
            {
                oFile.fillGroupList();

                oFile.doc.SetProgress(100);
                return theMapper.addValue(oFile);
            }
            else
            {
                oFile = null;
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FAILURE;
            }
        }

        /// <summary>
        /// descList stays null unless SUCCESS is returned. The list handed out is the descriptor's
        /// groupList field, which the load functions filled through fillGroupList.
        /// </summary>
        public static int Iec103GetGroups(int lFileId, out Iec103GroupDescListByDotNet descList)
        {
            descList = null;

            if (!iec103_initialized)
            {
                return (int)Iec103ReturnType_t.Iec103RETURNTYPE_LIB_NOT_INITIALIZED;
            }

            Iec103FileDesc desc = theMapper.getValue(lFileId);
            if (null == desc)
            {
                return (int)Iec103ReturnType_t.Iec103RETURNTYPE_FILEID_UNKNOWN;
            }

            descList = desc.groupList;
            return (int)Iec103ReturnType_t.Iec103RETURNTYPE_SUCCESS;
        }

        /// <summary>
        /// Saves an open file under strFileName. Returns -1 before Iec103Init, -2 for an unknown
        /// id, and otherwise 0 or UNKNOWN_FAILURE depending on saveParamFile. The path is set on
        /// the document before the save call, and the progress and cancel hooks are replaced for
        /// this call.
        /// </summary>
        public static int Iec103SaveFileC(int lFileId, string strFileName, ProgressPtr pProgress, CancelPtr pCancel)
        {
            if (!iec103_initialized)
            {
                return (int) -1;
            }

            Iec103FileDesc f = theMapper.getValue(lFileId);
            if (null == f)
            {
                return (int) -2;
            }

            f.doc.SetProgressPtr(pProgress);
            f.doc.SetCancelPtr(pCancel);
            f.doc.SetPathName(strFileName);
            return errorIfFalse(f.doc.saveParamFile());
        }

        /// <summary>
        /// Returns 0 when the document accepts the comment and -3 when it rejects it. Returns -1
        /// before init and -2 for an unknown id.
        /// </summary>
        public static int Iec103SetUserComment(int iFileId, string comment)
        {
            if (!iec103_initialized)
            {
                return (int) -1;
            }

            Iec103FileDesc desc = theMapper.getValue(iFileId);
            if (desc == null)
            {
                return (int) -2;
            }

            if (desc.doc.SetUserComment(comment))
            {
                return 0;
            }
            else
            {
                return ((int) -3);
            }
        }

        /// <summary>
        /// The comment is cleared first, so it is empty on every error return. The document's
        /// character buffer becomes the string as it is, with no trimming.
        /// </summary>
        public static int Iec103GetUserComment(int iFileId, ref string comment)
        {
            comment = string.Empty;
            if (!iec103_initialized)
            {
                return (int) -1;
            }

            Iec103FileDesc desc = theMapper.getValue(iFileId);
            if (desc == null)
            {
                return (int) -2;
            }

            string strComment = new string(desc.doc.GetUserComment());
            comment = strComment;
            return 0;
        }

        /// <summary>
        /// Reads version, revision, device type and manufacturer from the file's data model, each
        /// with trailing null characters removed. The ref strings keep their incoming values on -1
        /// or -2.
        /// </summary>
        public static int Iec103GetFileDeviceInformation(int lFileId, ref string strDataModelVersion,
            ref string strDataModelRevision, ref string strDeviceType, ref string strManufacturer)
        {
            if (!iec103_initialized)
            {
                return (int) -1;
            }

            Iec103FileDesc dev = theMapper.getValue(lFileId);
            if (dev == null)
            {
                return (int) -2;
            }

            var model = dev.doc.GetDataModel();
            var dmVersion = model.getDModVersion();
            var dmRevision = model.getDModRev();
            var deviceType = model.getGeraeteTyp();
            var deviceProducer = model.getHersteller();

            strDataModelVersion = NativeMethods.TrimEndNullChar(dmVersion);
            strDataModelRevision = NativeMethods.TrimEndNullChar(dmRevision);
            strDeviceType = NativeMethods.TrimEndNullChar(deviceType);
            strManufacturer = NativeMethods.TrimEndNullChar(deviceProducer);
            return 0;
        }

        /// <summary>
        /// Maps a success flag to 0 and a failure to UNKNOWN_FAILURE.
        /// </summary>
        private static int errorIfFalse(bool value)
        {
            if (value)
            {
                return 0;
            }

            return ((int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FAILURE);
        }

        /// <summary>
        /// Creates a new file from the data model file found for the series, model and language
        /// names. Returns -3 when no model file matches. pProgress and pCancel are passed on by
        /// reference.
        /// </summary>
        public static int Iec103NewFile2C(string strSeriesName, string strModelName, string strLanguageName,
            ref int pProgress, ref int pCancel)
        {
            string modelFileName = Iec103GetModelFileName(strSeriesName, strModelName, strLanguageName);
            if (null == modelFileName)
            {
                return (int) -3;
            }

            return Iec103NewFileC(modelFileName, ref pProgress, ref pCancel);
        }

        /// <summary>
        /// Stages the new-file task and the full model path in theApp.m_tempInfo, then creates the
        /// document with OnNewDocument. The path is the data model directory, "\" and the model
        /// file name; for example, D:\DM and g12.x give D:\DM\g12.x. On success the document is
        /// registered the same way a loaded file is, and its id is returned.
        /// </summary>
        private static int Iec103NewFileC(string strModelName, ref int pProgress, ref int pCancel)
        {
            var pDoc = new Iec103FileDesc();

            theApp.m_tempInfo.task = ApplicationConst.TEMP_INFO_TASK_NEW_FILE;
            theApp.m_tempInfo.str = theApp.Config.strDMDir + "\\" + strModelName;

            if (pDoc.doc.OnNewDocument())
            {
                pDoc.fillGroupList();

                pDoc.doc.SetProgress(100);

                return theMapper.addValue(pDoc);
            }
            else
            {
                pDoc = null;
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FAILURE;
            }
        }

        /// <summary>
        /// Resolves the data model file name through the series map. An unknown series or model
        /// gives null. An exact language match is used when present; otherwise the first entry the
        /// language map enumerates is taken, so a model that has at least one language never gives
        /// null here.
        /// </summary>
        public static string Iec103GetModelFileName(string strSeriesName, string strModelName, string strLanguageName)
        {
            Iec103SeriesMap pSeriesMap = null;
            // Builds the cache on first use; a nonzero result gives null.
            if (Iec103GetSeriesMap(out pSeriesMap) != 0)
            {
                return null;
            }

            Iec103ModelMap seriesMap = null;
            if (!pSeriesMap.TryGetValue(strSeriesName, out seriesMap))
            {
                return null;
            }

            Iec103LanguageMap modelMap = null;
            if(!seriesMap.TryGetValue(strModelName, out modelMap))
            {
                return null;
            }

            if(modelMap.ContainsKey(strLanguageName))
            {
                return modelMap[strLanguageName];
            }

            if(modelMap.Count > 0)
            {
                foreach(var pair in modelMap)
                {
                    return pair.Value;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the cached map when it already has entries; otherwise it scans the data model
        /// directory and fills the map. Each file matching "g*.*" whose name converts to a device
        /// name "&lt;series&gt; - &lt;model&gt;" and that has a non-negative language code adds an
        /// entry: series, then model, then language, then file name. Both return paths give 0,
        /// including when no file matched.
        /// </summary>
        public static int Iec103GetSeriesMap(out Iec103SeriesMap seriesMapPtr)
        {
            if (seriesMap.Count > 0)
            {
                seriesMapPtr = seriesMap;
                return 0;
            }

            var dir = new DirectoryInfo(theApp.Config.strDMDir);
            var matchingFiles = dir.GetFiles("g*.*");
            foreach(var sfi in matchingFiles)
            {
                string fileName = sfi.Name;
                // Buffer of SHORTBUFLEN characters; as an out argument it is replaced by whatever
                // makeDModToDeviceName assigns.
                char[] deviceNameBuffer = new char[Parameters.SHORTBUFLEN];

                int result = CP6SettingsDoc.makeDModToDeviceName(fileName, out deviceNameBuffer);
                // Trailing null characters are cut so that the delimiter search and the substrings
                // see only the name text.
                string deviceName = NativeMethods.TrimEndNullChar(deviceNameBuffer);

                // Only files whose names convert with result 0 are mapped.
                if (result == 0)
                {
                    // A negative language code skips the file.
                    int lang = CP6SettingsDoc.getDModNameLanguage(fileName);
                    if (lang >= 0)
                    {
                        string languageStr;
                        // If the lookup fails, languageStr stays empty and the empty string is
                        // used as the language key.
                        GetLangCodeString(lang, out languageStr);

                        // The split needs " - " after at least one character. For example, "Alpha
                        // - 12" gives series "Alpha" and model "12". A name without the delimiter,
                        // or one that starts with it, is skipped.
                        var delimiter = deviceName.IndexOf(" - ");
                        if (delimiter > 0)
                        {
                            var series = deviceName.Substring(0, delimiter);
                            var model = deviceName.Substring(delimiter + 3);

                            if (seriesMap.ContainsKey(series))
                            {
                                if (seriesMap[series].ContainsKey(model))
                                {
                                    // The first file seen for a series, model and language is
                                    // kept; later files with the same three keys are ignored.
                                    if (!seriesMap[series][model].ContainsKey(languageStr))
                                    {
                                        seriesMap[series][model].Add(languageStr, fileName);
                                    }
                                }
                                else
                                {
                                    Iec103LanguageMap langMap = new Iec103LanguageMap();
                                    langMap.Add(languageStr, fileName);
                                    seriesMap[series].Add(model, langMap);
                                }
                            }
                            else
                            {
                                Iec103LanguageMap langMap = new Iec103LanguageMap();
                                langMap.Add(languageStr, fileName);
                                Iec103ModelMap modelMap = new Iec103ModelMap();
                                modelMap.Add(model, langMap);

                                seriesMap.Add(series, modelMap);
                            }
                        }
                    }
                }

            }

            seriesMapPtr = seriesMap;
            return 0;
        }

        /// <summary>
        /// Builds the language key from the P6TEXT_LANGUAGE_ENGLISH text, then "/", then the text
        /// stored at P6TEXT_LANGUAGE_OFFSET + nLangCode. Returns -100 and leaves the string empty
        /// when either resource cannot be loaded.
        /// </summary>
        private static int GetLangCodeString(int nLangCode, out string str)
        {
            str = string.Empty;
            string name;
            string sourceRef;
            if (Resources.LoadString(out name, (uint)Resources.P6TEXT_LANGUAGE_OFFSET + (uint)nLangCode) &&
                Resources.LoadString(out sourceRef, Resources.P6TEXT_LANGUAGE_ENGLISH))
            {
                str = sourceRef + "/" + name;
                return 0;
            }

            return -100;
        }

        /// <summary>
        /// Convenience form that returns the setting id, or null on failure, and reports the status
        /// code through returnCode.
        /// </summary>
        public static Iec103SettingIdByDotNet Iec103GetSettingIdX(int lFileId, uint uGroupId, uint uSettingIdx, ref int returnCode)
        {
            Iec103SettingIdByDotNet setting = null;
            returnCode = Iec103GetSettingId(lFileId, uGroupId, uSettingIdx, out setting);

            return setting;
        }

        /// <summary>
        /// Resolves a group id and an index within that group to the file's setting id. Checks run
        /// in this order: initialized, known file id, known group, index below the group's
        /// settingCount. Each check has its own return code, and settingIdPtr stays null on all of
        /// them.
        /// </summary>
        public static int Iec103GetSettingId(int lFileId, uint uGroupId, uint uSettingIdx, out Iec103SettingIdByDotNet settingIdPtr)
        {
            settingIdPtr = null;

            if (!iec103_initialized)
            {
                return (int)Iec103ReturnType_t.Iec103RETURNTYPE_LIB_NOT_INITIALIZED;
            }

            Iec103FileDesc desc = theMapper.getValue(lFileId);
            if (desc == null)
            {
                return (int)Iec103ReturnType_t.Iec103RETURNTYPE_FILEID_UNKNOWN;
            }

            Iec103GroupDescByDotNet tgGroup = desc.getGroup(uGroupId);
            if (null == tgGroup)
            {
                return (int)Iec103ReturnType_t.Iec103RETURNTYPE_GROUPID_UNKNOWN;
            }

            if (uSettingIdx >= tgGroup.settingCount)
            {
                return (int)Iec103ReturnType_t.Iec103RETURNTYPE_SETTINGIDX_OUTOFBOUND;
            }

            // The record number comes from the group id and the index; see getMp.
            int id = getMp(tgGroup, uSettingIdx);
            settingIdPtr = desc.getSettingId((uint)id);
            return 0;
        }

        /// <summary>
        /// Record number of a setting: the group id minus 100000, plus the index. For example,
        /// group id 100250 and index 3 give 253. The index is not checked here; Iec103GetSettingId
        /// checks it against settingCount first.
        /// </summary>
        internal static int getMp(Iec103GroupDescByDotNet groupDesc, uint uSettingIdx)
        {
            return ((int) (groupDesc.id) - 100000) + (int) uSettingIdx;
        }

        /// <summary>
        /// Releases a value struct built by Iec103GetSettingValueStruct. Type-specific parts are
        /// disposed and cleared, then the struct itself is disposed and the caller's reference is
        /// set to null. For DP_RESET, both dpAnalog and dpReset are checked for null first, because
        /// the reset builder fills dpAnalog.
        /// </summary>
        internal static void Iec103FreeSettingValueStruct(ref Iec103SettingValueStruct valueSink)
        {
            switch (valueSink.type)
            {
                case Iec103Value_t.Iec103VALUE_MP_DATE:
                    valueSink.mpDate.Dispose();
                    valueSink.mpDate = null;
                    break;

                case Iec103Value_t.Iec103VALUE_MP_TIME:
                    valueSink.mpTime.Dispose();
                    valueSink.mpTime = null;
                    break;

                case Iec103Value_t.Iec103VALUE_MP_IPADDR:
                    valueSink.mpIPAddr.Dispose();
                    valueSink.mpIPAddr = null;
                    break;

                case Iec103Value_t.Iec103VALUE_DP_ANALOG:
                    valueSink.dpAnalog.unit = null;
                    valueSink.dpAnalog.Dispose();
                    valueSink.dpAnalog = null;
                    break;

                case Iec103Value_t.Iec103VALUE_DP_SELECTIONTAB:
                    valueSink.Dispose();
                    valueSink.dpSelectionTab = null;
                    break;

                case Iec103Value_t.Iec103VALUE_DP_CONFIGTAB:
                    valueSink.dpConfigTab.Dispose();
                    break;

                case Iec103Value_t.Iec103VALUE_DP_LOGIC:

                    // Term entries are cleared before the table reference is dropped.
                    Array.Clear(valueSink.dpLogic.termTab, 0, valueSink.dpLogic.termTab.Length);
                    valueSink.dpLogic.termTab = null;
                    valueSink.dpLogic.Dispose();
                    valueSink.dpLogic = null;
                    break;

                case Iec103Value_t.Iec103VALUE_DP_LOGIC_OR:
                    valueSink.dpLogicOred.termTab = null;
                    valueSink.dpLogicOred.Dispose();
                    valueSink.dpLogicOred = null;
                    break;

                case Iec103Value_t.Iec103VALUE_DP_LOGIC_DNP:
                    Array.Clear(valueSink.dpLogicDnp.termTab, 0, valueSink.dpLogicDnp.termTab.Length);
                    valueSink.dpLogicDnp.termTab = null;
                    valueSink.dpLogicDnp.Dispose();
                    valueSink.dpLogicDnp = null;
                    break;

                case Iec103Value_t.Iec103VALUE_DP_RESET:
                    if (null != valueSink.dpAnalog)
                    {
                        valueSink.dpAnalog.Dispose();
                        valueSink.dpAnalog = null;
                    }

                    if (null != valueSink.dpReset)
                    {
                        valueSink.Dispose();
                        valueSink.dpReset = null;
                    }

                    break;

                case Iec103Value_t.Iec103VALUE_DP_BITSTREAM:
                    Array.Clear(valueSink.dpBitStream.bits, 0, valueSink.dpBitStream.bits.Length);
                    valueSink.dpBitStream.Dispose();
                    valueSink.dpBitStream = null;
                    break;

                case Iec103Value_t.Iec103VALUE_DP_TEXT:
                    Array.Clear(valueSink.dpText.text, 0, valueSink.dpText.text.Length);
                    valueSink.dpText.Dispose();
                    valueSink.dpText = null;
                    break;

                case Iec103Value_t.Iec103VALUE_UNKNOWN:
                    break;
            }

            valueSink.Dispose();
            valueSink = null;
        }

        /// <summary>
        /// Builds a typed value struct for one setting. The raw value goes to orgValue, and ro is
        /// set when the record is read-only or read-only for FPC. Date, time and special number 700
        /// are tested before the data type, so such a record takes that path whatever getDPTyp
        /// reports. Otherwise the data type selects the builder, and an unknown data type returns
        /// INCONSISTENT_DATAMODEL with the type still UNKNOWN.
        /// </summary>
        internal static int Iec103GetSettingValueStruct(Iec103SettingIdByDotNet settingId, ref Iec103SettingValueStruct valueSink)
        {
            // A new struct replaces whatever the caller passed in, and its type stays UNKNOWN
            // until a builder sets it.
            valueSink = new Iec103SettingValueStruct();
            valueSink.type = Iec103Value_t.Iec103VALUE_UNKNOWN;

            SR.P6DMOD model = settingId.model;
            uint recNum = settingId.recNum;
            // orgValue is read before dispatch because the analog, event, time and date builders
            // derive their fields from it.
            valueSink.orgValue = Iec103GetSettingValue(settingId);

            if (model.isMPReadOnly((int)recNum) || model.isMPReadOnlyFPC((int)recNum))
            {
                valueSink.ro = Iec103Bool_t.Iec103BOOL_TRUE;
            }
            else
            {
                valueSink.ro = Iec103Bool_t.Iec103BOOL_FALSE;
            }

            if (model.isMPDate(recNum))
            {
                return _Iec103GetSettingValueStruct_MPDate(model, (int)recNum, ref valueSink);
            }
            else if (model.isMPTime(recNum))
            {
                return _Iec103GetSettingValueStruct_MPTime(model, (int)recNum, ref valueSink);
            }
            else if (700 == model.getSondNr((int)recNum)) /* BSANr */
            {
                return _Iec103GetSettingValueStruct_MPIpAddr(model, (int)recNum, ref valueSink);
            }

            // MP-Datentyp
            switch (model.getDPTyp((int)recNum))
            {
                case DTYP.ANALOG:
                    return _Iec103GetSettingValueStruct_DPAnalog(model, (int)recNum, valueSink);
                case DTYP.ANALOGEVENT:
                    return _Iec103GetSettingValueStruct_DPAnalogEvent(model, (int)recNum, valueSink);
                case DTYP.AUSWAHLTAB:
                case DTYP.AUSWAHLTAB_EVENT:
                    return _Iec103GetSettingValueStruct_DPSelectionTab(model, (int)recNum, valueSink);
                case DTYP.KONFIGTAB:
                    return _Iec103GetSettingValueStruct_DPConfigTab(model, (int)recNum, valueSink);
                case DTYP.LOGIKTAB:
                    return _Iec103GetSettingValueStruct_DPLogic(model, (int)recNum, valueSink);
                case DTYP.LOGIKTAB_ODER:
                    return _Iec103GetSettingValueStruct_DPLogicOred(model, (int)recNum, valueSink);
                case DTYP.LOGIKTAB_MAUSN:
                    return _Iec103GetSettingValueStruct_DPLogicDNP(model, (int)recNum, valueSink);
                case DTYP.RESET:
                    return _Iec103GetSettingValueStruct_DPReset(model, (int)recNum, valueSink);
                case DTYP.BIT_STREAM:
                    return _Iec103GetSettingValueStruct_DPBitStream(model, (int)recNum, valueSink);
                case DTYP.TEXT:
                    return _Iec103GetSettingValueStruct_DPText(model, (int)recNum, valueSink);
                default:
                    return (int)Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
            }
        }

        /// <summary>
        /// Display text of the current value in the file's language, from getMPWertTextUndef with
        /// null placeholders for its two ref arguments and trailing nulls removed.
        /// </summary>
        public static string Iec103GetSettingValueStr(Iec103SettingIdByDotNet settingId)
        {
            TParamWert dummy = null;
            TLogikTab dummy2 = null;

            return NativeMethods.TrimEndNullChar(settingId.model.getMPWertTextUndef((int)settingId.recNum,
                ref dummy, ref dummy2, settingId.fileDesc.language));
        }

        /// <summary>
        /// Uses the default value as a selection table index and returns the table text at that
        /// index.
        /// </summary>
        public static string Iec103GetDefaultSettingsValueStr(Iec103SettingIdByDotNet settingId)
        {
            int intValue = settingId.model.getDefaultValue((int)settingId.recNum);
            return settingId.model.getAuswahlTabText(intValue);
        }

        public static string Iec103GetDefaultSettingsValue(Iec103SettingIdByDotNet settingId)
        {
            int intValue = settingId.model.getDefaultValue((int)settingId.recNum);

            if (700 == settingId.model.getSondNr((int)settingId.recNum))
            {
                ushort ipPart2 = 0;
                ushort ipPart3 = 0;
                ushort ipPart4 = 0;

                if (701 == settingId.model.getSondNr((int)settingId.recNum + 1))
                {
                    ipPart2 = NativeMethods.LOWORD(settingId.model.getDefaultValue((int)settingId.recNum + 1));
                }

                if (702 == settingId.model.getSondNr((int)settingId.recNum + 2))
                {
                    ipPart3 = NativeMethods.LOWORD(settingId.model.getDefaultValue((int)settingId.recNum + 2));
                }

                if (703 == settingId.model.getSondNr((int)settingId.recNum + 3))
                {
                    ipPart4 = NativeMethods.LOWORD(settingId.model.getDefaultValue((int)settingId.recNum + 3));
                }

                return string.Format("{0}.{1}.{2}.{3}", intValue, ipPart2, ipPart3, ipPart4);
            }

            return GetValue(settingId, intValue);
        }

        /// <summary>
        /// Same dotted layout as the default for special number 700, using getMax. Other records
        /// are formatted by GetValue with trailing nulls removed.
        /// </summary>
        public static string Iec103GetSettingsMaxValue(Iec103SettingIdByDotNet settingId)
        {
            int intValue = settingId.model.getMax((int)settingId.recNum);
            if (700 == settingId.model.getSondNr((int)settingId.recNum))
            {
                ushort ipPart2 = 0;
                ushort ipPart3 = 0;
                ushort ipPart4 = 0;

                if (701 == settingId.model.getSondNr((int)settingId.recNum + 1))
                {
                    ipPart2 = NativeMethods.LOWORD(settingId.model.getMax((int)settingId.recNum + 1));
                }

                if (702 == settingId.model.getSondNr((int)settingId.recNum + 2))
                {
                    ipPart3 = NativeMethods.LOWORD(settingId.model.getMax((int)settingId.recNum + 2));
                }

                if (703 == settingId.model.getSondNr((int)settingId.recNum + 3))
                {
                    ipPart4 = NativeMethods.LOWORD(settingId.model.getMax((int)settingId.recNum + 3));
                }

                return string.Format("{0}.{1}.{2}.{3}", intValue, ipPart2, ipPart3, ipPart4);
            }

            return NativeMethods.TrimEndNullChar(GetValue(settingId, intValue).ToCharArray());
        }

        /// <summary>
        /// Same as the maximum, using getMin.
        /// </summary>
        public static string Iec103GetSettingsMinValue(Iec103SettingIdByDotNet settingId)
        {
            int intValue = settingId.model.getMin((int)settingId.recNum);
            if (700 == settingId.model.getSondNr((int)settingId.recNum))
            {
                ushort ipPart2 = 0;
                ushort ipPart3 = 0;
                ushort ipPart4 = 0;

                if (701 == settingId.model.getSondNr((int)settingId.recNum + 1))
                {
                    ipPart2 = NativeMethods.LOWORD(settingId.model.getMin((int)settingId.recNum + 1));
                }

                if (702 == settingId.model.getSondNr((int)settingId.recNum + 2))
                {
                    ipPart3 = NativeMethods.LOWORD(settingId.model.getMin((int)settingId.recNum + 2));
                }

                if (703 == settingId.model.getSondNr((int)settingId.recNum + 3))
                {
                    ipPart4 = NativeMethods.LOWORD(settingId.model.getMin((int)settingId.recNum + 3));
                }

                return string.Format("{0}.{1}.{2}.{3}", intValue, ipPart2, ipPart3, ipPart4);
            }

            return NativeMethods.TrimEndNullChar(GetValue(settingId, intValue).ToCharArray());
        }

        /// <summary>
        /// The model's increment value, returned as text.
        /// </summary>
        public static string Iec103GetSettingsStepSizeValue(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getInkrement((int)settingId.recNum).ToString();
        }

        public static string Iec103GetUnitValue(Iec103SettingIdByDotNet settingId)
        {
            return NativeMethods.TrimEndNullChar(settingId.model.getEinheit((int)settingId.recNum).ToCharArray());
        }

        public static int Iec103GetSettingPrecision(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getNachkomma((int)settingId.recNum);
        }

        /// <summary>
        /// The maximum number of logic terms, as text. The same getMaxMausN value sizes termTab in
        /// the logic value structs built below.
        /// </summary>
        public static string Iec103GetMaxMausNValue(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getMaxMausN((int)settingId.recNum).ToString();
        }

        /// <summary>
        /// Formats a raw value for display. The value is converted with internToVob and printed
        /// with getNachkomma decimals. A raw value equal to MPA_OVERFLOW, MPA_NOTMEASURED or
        /// MPA_BLOCKED is replaced by the model's matching MMI text, but only when the record
        /// allows that state; otherwise the number is kept.
        /// </summary>
        private static string GetValue(Iec103SettingIdByDotNet settingId, int value)
        {
            int precision = settingId.model.getNachkomma((int)settingId.recNum);

            // The inner Format doubles the braces to build the format string. For example,
            // precision 2 gives "{0:F2}", and a converted value of 12.5 is printed as "12.50".
            string result = string.Format(string.Format("{{0:F{0}}}", precision),
                settingId.model.internToVob((int)settingId.recNum, value));

            switch (value)
            {
                case Parameters.MPA_OVERFLOW:
                    if (settingId.model.isAllowedMPOverflow((int)settingId.recNum))
                    {
                        result = new string(settingId.model.getMMIText(Parameters.MMITEXT_OVERFLOW));
                    }
                    break;

                case Parameters.MPA_NOTMEASURED:
                    if (settingId.model.isAllowedMPNotMeasured((int)settingId.recNum))
                    {
                        result = new string(settingId.model.getMMIText(Parameters.MMITEXT_NOTMEASURED));
                    }
                    break;

                case Parameters.MPA_BLOCKED:
                    if (settingId.model.isAllowedMPBlocked((int)settingId.recNum))
                    {
                        result = new string(settingId.model.getMMIText(Parameters.MMITEXT_BLOCKED));
                    }
                    break;

                default:
                    break;
            }

            return result;
        }

        /// <summary>
        /// Returns the descriptor's shadow file id, the id that the shadow-side calls take in
        /// CopySettingValueStructFromShadowToDotNet. Returns LIB_NOT_INITIALIZED or FILEID_UNKNOWN
        /// when the id cannot be resolved.
        /// </summary>
        public static int GetShadowFileId(int lFileId)
        {
            if (!iec103_initialized)
            {
                return (int) Iec103ReturnType_t.Iec103RETURNTYPE_LIB_NOT_INITIALIZED;
            }

            Iec103FileDesc desc = theMapper.getValue(lFileId);
            if (desc == null)
            {
                return (int) Iec103ReturnType_t.Iec103RETURNTYPE_FILEID_UNKNOWN;
            }

            return desc.shadowFileId;
        }

        /// <summary>
        /// The model writes the record's text into the text array of a newly created DPText part.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_DPText(P6DMOD model, int recNum, Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_DP_TEXT;
            valueSink.dpText = new Iec103SettingValueStruct_DPText();

            model.getTextMPValue(recNum, valueSink.dpText.text);
            return 0;
        }

        /// <summary>
        /// Builds one item per selection table entry from tabStart to tabEnd. Item i is on when bit
        /// i of the value's low word is set, and its text is the table text at tabStart + i. For
        /// example, tabStart 20, tabEnd 22 and low word 5 (binary 101) give three items, with items
        /// 0 and 2 on.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_DPBitStream(P6DMOD model, int recNum,
            Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_DP_BITSTREAM;
            valueSink.dpBitStream = new Iec103SettingValueStruct_DPBitStream();

            int tabStart = model.getTabStart(recNum);
            int tabEnd = model.getTabEnd(recNum);
            valueSink.dpBitStream.bitCnt = tabEnd - tabStart + 1;
            valueSink.dpBitStream.bits = new DPBitStreamItem[valueSink.dpBitStream.bitCnt];
            // Only the low 16 bits of the stored value carry the bit flags.
            ushort bitValue = NativeMethods.LOWORD(model.getValue(recNum));

            for (int i = 0; i < valueSink.dpBitStream.bitCnt; i++)
            {
                DPBitStreamItem item = valueSink.dpBitStream.bits[i];
                item.desc = NativeMethods.strdup(model.getAuswahlTabText(tabStart + i));
                if (0 != (bitValue & (1 << i)))
                {
                    item.on = Iec103Bool_t.Iec103BOOL_TRUE;
                }
                else
                {
                    item.on = Iec103Bool_t.Iec103BOOL_FALSE;
                }

                valueSink.dpBitStream.bits[i] = item;
            }

            return 0;
        }

        /// <summary>
        /// Builds the value as analog, then relabels the type as DP_RESET. dpAnalog stays filled,
        /// and the free path and the reset write path both rely on that.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_DPReset(P6DMOD model, int recNum,
            Iec103SettingValueStruct valueSink)
        {
            int retValue = _Iec103GetSettingValueStruct_DPAnalog(model, recNum, valueSink);

            valueSink.type = Iec103Value_t.Iec103VALUE_DP_RESET;
            return retValue;
        }

        /// <summary>
        /// Fills getAnzLogikVkn terms into a table sized by getMaxMausN. Each index is made
        /// relative to tabStart, and each operator is mapped from the model byte. For example,
        /// tabStart 300 and a stored term 305 give index 5.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_DPLogicDNP(P6DMOD model, int recNum,
            Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_DP_LOGIC_DNP;
            valueSink.dpLogicDnp = new Iec103SettingValueStruct_DPLogicDNP();

            valueSink.dpLogicDnp.termMaxCnt = model.getMaxMausN(recNum);
            valueSink.dpLogicDnp.termTab = new DPLogicDNPTerm[valueSink.dpLogicDnp.termMaxCnt];

            valueSink.dpLogicDnp.termCnt = model.getAnzLogikVkn(recNum);
            DPLogicDNPTerm[] pTermTab = valueSink.dpLogicDnp.termTab;

            int tabStart = model.getTabStart(recNum);
            for (int i = 0; i < valueSink.dpLogicDnp.termCnt; i++)
            {
                // Indices handed out are positions within the record's table; the setters add
                // tabStart back before storing.
                pTermTab[i].index = model.getLogikVkn(recNum, i) - tabStart;

                switch (model.getLogikOp(recNum, i))
                {
                    case BLogOp.LOP_NUL:
                        pTermTab[i].oper = DPLogicDNPOper.Iec103DPLOGICDNP_OPER_NUL;
                        break;
                    case BLogOp.LOP_EIN:
                        pTermTab[i].oper = DPLogicDNPOper.Iec103DPLOGICDNP_OPER_EIN;
                        break;
                    case BLogOp.LOP_ODR:
                        pTermTab[i].oper = DPLogicDNPOper.Iec103DPLOGICDNP_OPER_ODR;
                        break;
                    // The literal 64 is the byte that this code pairs with NOT in both directions;
                    // see _Iec103DPLogicDNPOper2BYTE.
                    case 64:
                        pTermTab[i].oper = DPLogicDNPOper.Iec103DPLOGICDNP_OPER_NOT;
                        break;
                    case BLogOp.LOP_UND:
                        pTermTab[i].oper = DPLogicDNPOper.Iec103DPLOGICDNP_OPER_UND;
                        break;
                    // Any byte not listed is reported as NUL.
                    default:
                        pTermTab[i].oper = DPLogicDNPOper.Iec103DPLOGICDNP_OPER_NUL;
                        break;
                }
            }

            return 0;
        }

        /// <summary>
        /// Same item list as for configuration tables; see _Iec103GatherConfigSelectionItems.
        /// </summary>
        public static DPConfigSelectTabItem[] Iec103GetSettingValueStruct_DPLogicDNPTabDetails(
            P6DMOD model, int recNum)
        {
            return _Iec103GatherConfigSelectionItems(model, recNum);
        }

        /// <summary>
        /// Operator texts indexed by the DPLogicDNPOper value, so a term's oper can index the
        /// result directly. Each text comes from getLogikOpText with 9 as the second argument.
        /// </summary>
        public static char[][] Iec103GetSettingValueStruct_DPLogicDNPOperDescTab(P6DMOD model)
        {
            char[][] operDescTab = new char[(int) DPLogicDNPOper.Iec103DPLOGICDNP_OPER_SIZE][];
            operDescTab[(int) DPLogicDNPOper.Iec103DPLOGICDNP_OPER_NUL] =
                NativeMethods.strdup(model.getLogikOpText(BLogOp.LOP_NUL, 9));
            operDescTab[(int) DPLogicDNPOper.Iec103DPLOGICDNP_OPER_EIN] =
                NativeMethods.strdup(model.getLogikOpText(BLogOp.LOP_EIN, 9));
            operDescTab[(int) DPLogicDNPOper.Iec103DPLOGICDNP_OPER_ODR] =
                NativeMethods.strdup(model.getLogikOpText(BLogOp.LOP_ODR, 9));
            operDescTab[(int) DPLogicDNPOper.Iec103DPLOGICDNP_OPER_UND] =
                NativeMethods.strdup(model.getLogikOpText(BLogOp.LOP_UND, 9));
            operDescTab[(int) DPLogicDNPOper.Iec103DPLOGICDNP_OPER_NOT] =
                NativeMethods.strdup(model.getLogikOpText(64, 9));
            return operDescTab;
        }

        /// <summary>
        /// OR-only logic: only the term indices are kept, each relative to tabStart. The operator
        /// is implied, and the setter rewrites every term as LOP_ODR.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_DPLogicOred(P6DMOD model, int recNum,
            Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_DP_LOGIC_OR;
            valueSink.dpLogicOred = new Iec103SettingValueStruct_DPLogicOred();

            valueSink.dpLogicOred.termMaxCnt = model.getMaxMausN(recNum);
            valueSink.dpLogicOred.termTab = new int[valueSink.dpLogicOred.termMaxCnt];
            valueSink.dpLogicOred.termCnt = model.getAnzLogikVkn(recNum);
            int[] pTermTab = valueSink.dpLogicOred.termTab;

            int tabStart = model.getTabStart(recNum);
            for (int i = 0; i < valueSink.dpLogicOred.termCnt; i++)
            {
                pTermTab[i] = model.getLogikVkn(recNum, i) - tabStart;
            }

            return 0;
        }

        /// <summary>
        /// Same item list as for configuration tables; see _Iec103GatherConfigSelectionItems.
        /// </summary>
        public static DPConfigSelectTabItem[] Iec103GetSettingValueStruct_DPLogicOredDetails(P6DMOD model, int recNum)
        {
            return _Iec103GatherConfigSelectionItems(model, recNum);
        }

        /// <summary>
        /// Works like the DNP builder but uses the AND, OR, NOT, AND-NOT and OR-NOT operators. The
        /// literal 32 maps to NOT, and any unlisted byte maps to UND.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_DPLogic(P6DMOD model, int recNum,
            Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_DP_LOGIC;
            valueSink.dpLogic = new Iec103SettingValueStruct_DPLogic();

            valueSink.dpLogic.termMaxCnt = model.getMaxMausN(recNum);
            valueSink.dpLogic.termTab = new DPLogicTerm[valueSink.dpLogic.termMaxCnt];

            valueSink.dpLogic.termCnt = model.getAnzLogikVkn(recNum);
            DPLogicTerm[] pTermTab = valueSink.dpLogic.termTab;

            int tabStart = model.getTabStart(recNum);
            for (int i = 0; i < valueSink.dpLogic.termCnt; i++)
            {
                pTermTab[i].index = model.getLogikVkn(recNum, i) - tabStart;

                switch (model.getLogikOp(recNum, i))
                {
                    case BLogOp.LOP_AND:
                        pTermTab[i].oper = DPLogicOper.Iec103DPLOGIC_OPER_UND;
                        break;
                    case BLogOp.LOP_OR:
                        pTermTab[i].oper = DPLogicOper.Iec103DPLOGIC_OPER_ODR;
                        break;
                    case 32:
                        pTermTab[i].oper = DPLogicOper.Iec103DPLOGIC_OPER_NOT;
                        break;
                    case BLogOp.LOP_ANDNOT:
                        pTermTab[i].oper = DPLogicOper.Iec103DPLOGIC_OPER_UND_NICHT;
                        break;
                    case BLogOp.LOP_ORNOT:
                        pTermTab[i].oper = DPLogicOper.Iec103DPLOGIC_OPER_ODR_NICHT;
                        break;
                    default:
                        pTermTab[i].oper = DPLogicOper.Iec103DPLOGIC_OPER_UND;
                        break;
                }
            }

            return 0;
        }

        /// <summary>
        /// Same item list as for configuration tables; see _Iec103GatherConfigSelectionItems.
        /// </summary>
        public static DPConfigSelectTabItem[] Iec103GetSettingValueStruct_DPLogicTabDetails(
            P6DMOD model, int recNum)
        {
            return _Iec103GatherConfigSelectionItems(model, recNum);
        }

        /// <summary>
        /// Operator texts indexed by the DPLogicOper value, each taken from getLogikOpText with 5
        /// as the second argument.
        /// </summary>
        public static char[][] Iec103GetSettingValueStruct_DPLogicOperDescTab(P6DMOD model)
        {
            char[][] operDescTab = new char[(int) DPLogicOper.Iec103DPLOGIC_OPER_SIZE][];
            operDescTab[(int) DPLogicOper.Iec103DPLOGIC_OPER_UND] =
                NativeMethods.strdup(model.getLogikOpText(BLogOp.LOP_AND, 5));
            operDescTab[(int) DPLogicOper.Iec103DPLOGIC_OPER_ODR] =
                NativeMethods.strdup(model.getLogikOpText(BLogOp.LOP_OR, 5));
            operDescTab[(int) DPLogicOper.Iec103DPLOGIC_OPER_NOT] =
                NativeMethods.strdup(model.getLogikOpText(32, 5));
            operDescTab[(int) DPLogicOper.Iec103DPLOGIC_OPER_UND_NICHT] =
                NativeMethods.strdup(model.getLogikOpText(BLogOp.LOP_ANDNOT, 5));
            operDescTab[(int) DPLogicOper.Iec103DPLOGIC_OPER_ODR_NICHT] =
                NativeMethods.strdup(model.getLogikOpText(BLogOp.LOP_ORNOT, 5));
            return operDescTab;
        }

        /// <summary>
        /// Stores positions relative to tabStart. noValueIndex is the position of the first entry
        /// whose configuration index equals getIndexMPA_60_00 or getIndexMPA_61_00. currIndex is
        /// the value's low word minus tabStart. For example, tabStart 40, a match at 43 and low
        /// word 45 give noValueIndex 3 and currIndex 5.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_DPConfigTab(P6DMOD model, int recNum,
            Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_DP_CONFIGTAB;
            valueSink.dpConfigTab = new Iec103SettingValueStruct_DPConfigTab();

            int noValueIndex = -1;
            int tabStart = model.getTabStart(recNum);
            int tabEnd = model.getTabEnd(recNum);
            ushort wLocalMPA_60_00 = (ushort) model.getIndexMPA_60_00();
            ushort wLocalMPA_61_00 = (ushort) model.getIndexMPA_61_00();

            int wLocalLineFunction = -1;
            // The loop stops at the first match, because wLocalLineFunction then leaves -1.
            for (int i = tabStart; i <= tabEnd && -1 == wLocalLineFunction; i++)
            {
                int wSettingFunction = model.getKonfigTabIndex(i);
                if ((wSettingFunction == wLocalMPA_60_00) ||
                    (wSettingFunction == wLocalMPA_61_00))
                {
                    wLocalLineFunction = wSettingFunction;
                    noValueIndex = i;
                }
            }

            valueSink.dpConfigTab.noValueIndex = noValueIndex - tabStart;

            ushort currentValue = NativeMethods.LOWORD(model.getValue(recNum));
            valueSink.dpConfigTab.currIndex = currentValue - tabStart;

            return 0;
        }

        /// <summary>
        /// Same item list as for logic tables; see _Iec103GatherConfigSelectionItems.
        /// </summary>
        public static DPConfigSelectTabItem[] Iec103GetSettingValueStruct_DPConfigTabDetails(
            P6DMOD model, int recNum)
        {
            return _Iec103GatherConfigSelectionItems(model, recNum);
        }

        /// <summary>
        /// Returns the record's table end position minus its table start position.
        /// </summary>
        public static int Iec103GetSettingPossibleValuesCount(P6DMOD model, int recNum)
        {
            int tabStart = model.getTabStart(recNum);
            int tabEnd = model.getTabEnd(recNum);

            return tabEnd - tabStart;
        }

        /// <summary>
        /// Describes every entry from tabStart to tabEnd with its description, function group text
        /// and MPA group text. Here noValueIndex holds the matching configuration index value
        /// itself, not a position. An entry is hidden when its parameter number equals that value
        /// or when isMPToDisplay is false for it.
        /// </summary>
        private static DPConfigSelectTabItem[] _Iec103GatherConfigSelectionItems(P6DMOD model, int recNum)
        {
            int tabStart = model.getTabStart(recNum);
            int tabEnd = model.getTabEnd(recNum);

            int noValueIndex = -1;
            ushort wLocalMPA_60_00 = (ushort) model.getIndexMPA_60_00();
            ushort wLocalMPA_61_00 = (ushort) model.getIndexMPA_61_00();
            // The loop ends at the first entry that matches either special index.
            for (int i = tabStart; i <= tabEnd && -1 == noValueIndex; i++)
            {
                ushort index = model.getKonfigTabIndex(i);
                if ((index == wLocalMPA_60_00) ||
                    (index == wLocalMPA_61_00))
                {
                    noValueIndex = index;
                }
            }

            int arraySize = tabEnd - tabStart + 1;
            DPConfigSelectTabItem[] pTab = new DPConfigSelectTabItem[arraySize];

            for (int i = 0; i < arraySize; i++)
            {
                ushort param_nr = model.getKonfigTabIndex(tabStart + i);

                if ((param_nr != noValueIndex) && (model.isMPToDisplay(param_nr) == true))
                {
                    pTab[i].visible = Iec103Bool_t.Iec103BOOL_TRUE;
                }
                else
                {
                    pTab[i].visible = Iec103Bool_t.Iec103BOOL_FALSE;
                }

                pTab[i].DescrText = NativeMethods.strdup(model.getDescrText(param_nr));
                pTab[i].FktGrpText = NativeMethods.strdup(model.getFktGrpText(param_nr));
                pTab[i].MPAGrpText = NativeMethods.strdup(model.getMPAGrpText(param_nr));
            }

            return pTab;
        }

        /// <summary>
        /// currIndex is the current table index relative to tabStart. An index outside
        /// tabStart..tabEnd is reported as 0. For example, with tabStart 10 and tabEnd 14, getIndex
        /// 12 gives 2 and getIndex 20 gives 0.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_DPSelectionTab(P6DMOD model, int recNum,
            Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_DP_SELECTIONTAB;
            valueSink.dpSelectionTab = new Iec103SettingValueStruct_DPSelectionTab();

            int tabStart = model.getTabStart(recNum);
            int tabEnd = model.getTabEnd(recNum);
            int currIndex = model.getIndex(recNum);

            if ((tabStart <= currIndex) && (currIndex <= tabEnd))
            {
                valueSink.dpSelectionTab.currIndex = currIndex - tabStart;
            }
            else
            {
                valueSink.dpSelectionTab.currIndex = 0;
            }

            return 0;
        }

        /// <summary>
        /// Returns the text of each table entry, trimmed. For product ranges PRODUCTRANGE_PG89 and
        /// PRODUCTRANGE_PG89_8BIT, the entry's MP text, with trailing nulls removed, is placed in
        /// front of it.
        /// </summary>
        public static char[][] Iec103GetSettingValueStruct_DPSelectionTabDetails(P6DMOD model,
            int recNum)
        {
            int tabStart = model.getTabStart(recNum);
            int arraySize = (model.getTabEnd(recNum) - tabStart) + 1;
            char[][] selTabTextTab = new char[arraySize][];

            for (int i = 0; i < arraySize; i++)
            {
                string strValueText = model.getAuswahlTabText(tabStart + i);

                // Evaluated for every entry, although the result depends only on the model.
                bool isT4016BitsOrLess = (model.getProductRange() == Parameters.PRODUCTRANGE_PG89_8BIT)
                                         || (model.getProductRange() == Parameters.PRODUCTRANGE_PG89);

                if (isT4016BitsOrLess)
                {
                    strValueText = NativeMethods.TrimEndNullChar(model.getAuswahlTabMPText(tabStart + i))
                                   + strValueText;
                }


                strValueText = strValueText.Trim();
                selTabTextTab[i] = NativeMethods.strdup(strValueText);
            }

            return selTabTextTab;
        }

        /// <summary>
        /// Fills range, increment, precision and unit, with min and max converted by internToVob.
        /// When the record can be blocked and the low word of orgValue equals MPA_BLOCKED, blocked
        /// is set and dValue shows the converted maximum. In every other case dValue is orgValue
        /// converted.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_DPAnalog(P6DMOD model, int recNum,
            Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_DP_ANALOG;
            valueSink.dpAnalog = new Iec103SettingValueStruct_DPAnalog();

            valueSink.dpAnalog.dMin = model.internToVob(recNum, model.getMin(recNum));
            valueSink.dpAnalog.dMax = model.internToVob(recNum, model.getMax(recNum));
            valueSink.dpAnalog.dInc = model.getInkrement(recNum);
            valueSink.dpAnalog.prec = model.getNachkomma(recNum);
            valueSink.dpAnalog.unit = NativeMethods.strdup(model.getEinheit(recNum));
            if (model.isAllowedMPBlocked(recNum))
            {
                valueSink.dpAnalog.canBlock = Iec103Bool_t.Iec103BOOL_TRUE;

                if (NativeMethods.LOWORD(valueSink.orgValue) == Parameters.MPA_BLOCKED)
                {
                    valueSink.dpAnalog.dValue = model.internToVob(recNum, model.getMax(recNum));
                    valueSink.dpAnalog.blocked = Iec103Bool_t.Iec103BOOL_TRUE;
                }
                else
                {
                    valueSink.dpAnalog.dValue = model.internToVob(recNum, valueSink.orgValue);
                    valueSink.dpAnalog.blocked = Iec103Bool_t.Iec103BOOL_FALSE;
                }
            }
            else
            {
                valueSink.dpAnalog.canBlock = Iec103Bool_t.Iec103BOOL_FALSE;
                valueSink.dpAnalog.blocked = Iec103Bool_t.Iec103BOOL_FALSE;

                valueSink.dpAnalog.dValue = model.internToVob(recNum, valueSink.orgValue);
            }

            return 0;
        }

        /// <summary>
        /// Event variant of the analog builder. The range fields are filled the same way, but the
        /// stored value holds a float's bit pattern, which memcpy copies into x. A raw value of
        /// 49153 on a record that allows not-measured is reported as MPA_NOTMEASURED instead.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_DPAnalogEvent(P6DMOD model, int recNum,
            Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_DP_ANALOG;
            valueSink.dpAnalog = new Iec103SettingValueStruct_DPAnalog();

            valueSink.dpAnalog.dMin = model.internToVob(recNum, model.getMin(recNum));
            valueSink.dpAnalog.dMax = model.internToVob(recNum, model.getMax(recNum));
            valueSink.dpAnalog.dInc = model.getInkrement(recNum);
            valueSink.dpAnalog.prec = model.getNachkomma(recNum);
            valueSink.dpAnalog.unit = NativeMethods.strdup(model.getEinheit(recNum));

            if (model.isAllowedMPBlocked(recNum))
            {
                valueSink.dpAnalog.canBlock = Iec103Bool_t.Iec103BOOL_TRUE;

                if (NativeMethods.LOWORD(valueSink.orgValue) == Parameters.MPA_BLOCKED)
                {
                    valueSink.dpAnalog.dValue = model.internToVob(recNum, model.getMax(recNum));
                    valueSink.dpAnalog.blocked = Iec103Bool_t.Iec103BOOL_TRUE;
                }
                else
                {
                    valueSink.dpAnalog.blocked = Iec103Bool_t.Iec103BOOL_FALSE;

                    if (model.isAllowedMPNotMeasured(recNum) && 49153 == valueSink.orgValue)
                    {
                        valueSink.dpAnalog.dValue = Parameters.MPA_NOTMEASURED;
                    }
                    else
                    {
                        float x;
                        // The int's bits are reinterpreted as a float, not converted numerically;
                        // the event setter stores values the same way.
                        NativeMethods.memcpy(out x, valueSink.orgValue, sizeof (float));
                        valueSink.dpAnalog.dValue = x;
                    }
                }
            }
            else
            {
                valueSink.dpAnalog.canBlock = Iec103Bool_t.Iec103BOOL_FALSE;
                valueSink.dpAnalog.blocked = Iec103Bool_t.Iec103BOOL_FALSE;

                if (model.isAllowedMPNotMeasured(recNum) && 49153 == valueSink.orgValue)
                {
                    valueSink.dpAnalog.dValue = Parameters.MPA_NOTMEASURED;
                }
                else
                {
                    float x;
                    NativeMethods.memcpy(out x, valueSink.orgValue, sizeof (float));
                    valueSink.dpAnalog.dValue = x;
                }
            }

            return 0;
        }

        /// <summary>
        /// Reads FIELD_CNT consecutive records starting at recNum, one per address field. The byte
        /// cast keeps only the low 8 bits of each value.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_MPIpAddr(P6DMOD model, int recNum,
            ref Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_MP_IPADDR;
            valueSink.mpIPAddr = new Iec103SettingValueStruct_MPIpAddr();

            for (int i = 0; i < MPIpAddr.FIELD_CNT; i++)
            {
                valueSink.mpIPAddr.fields[i] = (byte) model.getValue(recNum + i);
            }
            return 0;
        }

        /// <summary>
        /// The raw value counts minutes: hour is the value divided by 60 and minute is the
        /// remainder. For example, 605 gives 10:05. GetMPTimeValue reverses this.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_MPTime(P6DMOD model, int recNum,
            ref Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_MP_TIME;
            valueSink.mpTime = new Iec103SettingValueStruct_MPTime();

            int days = valueSink.orgValue;
            valueSink.mpTime.hour = days/60;
            valueSink.mpTime.minute = days%60;

            return 0;
        }

        /// <summary>
        /// Converts a day count using 31 days per month and 372 per year, with years counted from
        /// 1997. For example, 1149 gives year offset 3 (3 × 372 = 1116, remainder 33), so year
        /// 2000; then month 2 (33 / 31 = 1, remainder 2) and day 3. GetMPDateValue reverses this.
        /// </summary>
        private static int _Iec103GetSettingValueStruct_MPDate(P6DMOD model, int recNum,
            ref Iec103SettingValueStruct valueSink)
        {
            valueSink.type = Iec103Value_t.Iec103VALUE_MP_DATE;
            valueSink.mpDate = new Iec103SettingValueStruct_MPDate();

            int days = valueSink.orgValue;

            valueSink.mpDate.year = days/372 + 1997;
            days = days%372;

            valueSink.mpDate.month = (days/31) + 1;
            days = days%31;

            valueSink.mpDate.day = days + 1;

            return 0;
        }

        /// <summary>
        /// Raw stored value; see GetValue for display formatting.
        /// </summary>
        public static int Iec103GetSettingValue(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getValue((int)settingId.recNum);
        }

        public static string Iec103GetSettingName(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getDescrText((int) settingId.recNum, settingId.fileDesc.language);
        }

        public static int Iec103GetSettingX(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getVobX((int) settingId.recNum);
        }

        public static int Iec103GetSettingY(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getVobY((int) settingId.recNum);
        }

        /// <summary>
        /// Returns 1 when the record is not read-only and 0 otherwise. The FPC read-only flag is
        /// not considered here; see Iec103IsSettingEnabledFPC.
        /// </summary>
        public static int Iec103IsSettingEnabled(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt32(!settingId.model.isMPReadOnly((int) settingId.recNum));
        }

        public static int Iec103IsSettingReadOnly(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt32(settingId.model.isMPReadOnly((int) settingId.recNum));
        }

        public static int Iec103IsSettingReadOnlyFPC(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt32(settingId.model.isMPReadOnlyFPC((int) settingId.recNum));
        }

        public static int Iec103IsSettingWriteOnly(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt32(settingId.model.isMPWriteOnly((int) settingId.recNum));
        }

        public static bool Iec103IsSettingSingleSend(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.isMPEinzelsendbar((int) settingId.recNum);
        }

        /// <summary>
        /// Returns 1 when the record is not read-only and isMPOnline is false for it, otherwise 0.
        /// </summary>
        public static int Iec103IsOfflineOnlyChanged(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt32(!settingId.model.isMPReadOnly((int) settingId.recNum) &&
                                   !settingId.model.isMPOnline((int) settingId.recNum));
        }

        public static int Iec103IsSettingHasPassword(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt32(settingId.model.isMPPasswd((int) settingId.recNum));
        }

        public static int Iec103IsSettingEnabledFPC(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt32(!settingId.model.isMPReadOnlyFPC((int) settingId.recNum));
        }

        public static int Iec103IsSettingVisible(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt32(settingId.model.isMPToDisplay((int) settingId.recNum));
        }

        /// <summary>
        /// Maps the model's MPA type to the public enum; any unlisted type gives MPAType_Undef.
        /// </summary>
        public static Iec103MPAType_t Iec103GetSettingMPAType(Iec103SettingIdByDotNet settingId)
        {
            Iec103MPAType_t result = Iec103MPAType_t.Iec103MPAType_Undef;

            switch (settingId.model.getMPATyp((int) settingId.recNum))
            {
                case MPATYPE.MPAT_UW:
                    return Iec103MPAType_t.Iec103MPAType_UInt16;
                case MPATYPE.MPAT_W:
                    return Iec103MPAType_t.Iec103MPAType_Int16;
                case MPATYPE.MPAT_UL:
                    return Iec103MPAType_t.Iec103MPAType_UInt32;
                case MPATYPE.MPAT_EIN_KONFIG:
                    return Iec103MPAType_t.Iec103MPAType_Config;
                case MPATYPE.MPAT_EIN_LOGIK:
                    return Iec103MPAType_t.Iec103MPAType_Logic;
                case MPATYPE.MPAT_EIN_MAUSN:
                    return Iec103MPAType_t.Iec103MPAType_MausN;
                case MPATYPE.MPAT_EIN_MAUSNDNP:
                    return Iec103MPAType_t.Iec103MPAType_DNP;
                case MPATYPE.MPAT_EIN_TEXT:
                    return Iec103MPAType_t.Iec103MPAType_Text;
                default:
                    break;
            }

            return result;
        }

        /// <summary>
        /// Returns the record that blocks the chosen table entry, or -1. For a soft-config record
        /// whose chosen entry has getAuswahlTabTlgrSend value 1, the function group is checked with
        /// isGrpUsed. If that returns -1, the record from getEinschaltMP is returned instead, but
        /// only when its current entry has getAuswahlTabTlgrSend value 2. For an isMPMasterInv
        /// record whose chosen entry has value 1, isFuncUsed replaces any earlier result.
        /// </summary>
        internal static int Iec103GetBlockedRecord(Iec103SettingIdByDotNet settingId, Iec103SettingValueStruct value)
        {
            int iReturn = -1;
            P6DMOD pModel = settingId.model;
            uint recNum = settingId.recNum;

            // A negative index is treated as entry 0.
            int selTabIndex = value.dpSelectionTab.currIndex;
            if (selTabIndex < 0)
            {
                selTabIndex = 0;
            }

            long newIndex = pModel.getTabStart((int) recNum) + selTabIndex;
            if (pModel.isMPSoftKonfig((int) recNum)
                && (1 == pModel.getAuswahlTabTlgrSend((ushort) newIndex)))
            {
                // The group text is copied into a buffer one longer than FKTGRPTEXTLEN, the form
                // that isGrpUsed and getEinschaltMP take.
                char[] szText = new char[Parameters.FKTGRPTEXTLEN + 1];

                NativeMethods.strcpy(szText, pModel.getFktGrpText((int) recNum));
                iReturn = pModel.isGrpUsed(szText);

                if (-1 == iReturn)
                {
                    int iRecNum = pModel.getEinschaltMP(szText);
                    if (-1 != iRecNum)
                    {
                        ushort wIndex = NativeMethods.LOWORD(pModel.getValue(iRecNum));
                        if (2 == pModel.getAuswahlTabTlgrSend(wIndex))
                        {
                            iReturn = iRecNum;
                        }
                    }
                }
            }

            if (pModel.isMPMasterInv((int) recNum)
                && (1 == pModel.getAuswahlTabTlgrSend((ushort) newIndex)))
            {
                iReturn = pModel.isFuncUsed((int) recNum);
            }

            return iReturn;
        }

        /// <summary>
        /// Presentation text from getMPWertText in the file's language, with trailing nulls
        /// removed.
        /// </summary>
        internal static string Iec103GetSettingPresentationValueStr(Iec103SettingIdByDotNet settingId)
        {
            return NativeMethods.TrimEndNullChar(settingId.model.getMPWertText((int) settingId.recNum, null, null,
                settingId.fileDesc.language));
        }

        internal static int Iec103IsSettingControl(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt16(settingId.model.isMPControl((int) settingId.recNum));
        }

        /// <summary>
        /// Returns 1 when the document marks the record CHANGED, the state the setters below write
        /// through setMPState after a successful write.
        /// </summary>
        internal static int Iec103IsSettingEdited(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt16((settingId.fileDesc.doc.getMPState((int) settingId.recNum) ==
                                    (int) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED));
        }

        internal static int Iec103IsSettingProtection(Iec103SettingIdByDotNet settingId)
        {
            return Convert.ToInt16(settingId.model.isMPProtection((int) settingId.recNum));
        }

        /// <summary>
        /// Entry point for writes. It computes "value not yet defined" and passes it in the
        /// forceSet position; the next overload then passes forceValueDef as true. For example, an
        /// undefined record gives forceSet true and forceValueDef true, and a defined record gives
        /// forceSet false and forceValueDef true.
        /// </summary>
        internal static int Iec103SetSettingValueStruct(Iec103SettingIdByDotNet settingId,
            Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            bool forceValueDef = false;
            if (!settingId.model.isValueDef((int) settingId.recNum))
            {
                forceValueDef = true;
            }

            return Iec103SetSettingValueStruct(settingId, value, orgValue, forceValueDef);
        }

        /// <summary>
        /// Same as the full overload, with forceValueDef set to true.
        /// </summary>
        internal static int Iec103SetSettingValueStruct(Iec103SettingIdByDotNet settingId,
            Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue, bool forceSet)
        {
            return Iec103SetSettingValueStruct(settingId, value, orgValue, forceSet, true);
        }

        /// <summary>
        /// Writes a value struct into the model after checking that its type matches the record's
        /// data type; a mismatch returns INCONSISTENT_DATAMODEL without writing. With forceValueDef
        /// set, the record is first marked defined. For table and logic types the value is then
        /// also written to the shadow file before the model, and a shadow error stops the write.
        /// Logic types return 0 early when value and orgValue hold the same terms.
        /// </summary>
        internal static int Iec103SetSettingValueStruct(Iec103SettingIdByDotNet settingId,
            Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue, bool forceSet, bool forceValueDef)
        {
            int setMpRetVal;
            P6DMOD pModel = settingId.model;
            int recNum = (int) settingId.recNum;

            // The record is marked defined before the type check, so a rejected value still leaves
            // it defined.
            if (forceValueDef && !pModel.isValueDef(recNum))
            {
                pModel.setValueDef(recNum);
            }

            ushort setType = pModel.getDPTyp(recNum);

            switch (value.type)
            {
                case Iec103Value_t.Iec103VALUE_MP_DATE:
                    if (!pModel.isMPDate(recNum))
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    return _Iec105SetSettingValueStruct_MPDate(pModel, recNum, value, orgValue, forceSet, forceValueDef,
                        settingId);

                case Iec103Value_t.Iec103VALUE_MP_TIME:
                    if (!pModel.isMPTime(recNum))
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    return _Iec105SetSettingValueStruct_MPTime(pModel, recNum, value, orgValue, forceSet, forceValueDef,
                        settingId);

                case Iec103Value_t.Iec103VALUE_MP_IPADDR:
                    if (700 != pModel.getSondNr(recNum))
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    return _Iec105SetSettingValueStruct_MPIpAddr(pModel, recNum, value, orgValue, forceSet, forceValueDef,
                        settingId);

                // DP_ANALOG covers both ANALOG and ANALOGEVENT records; the record's own type
                // selects the encoding.
                case Iec103Value_t.Iec103VALUE_DP_ANALOG:
                    if (DTYP.ANALOG == setType)
                    {
                        return _Iec105SetSettingValueStruct_DPAnalog(pModel, recNum, value, orgValue, forceSet,
                            forceValueDef, settingId);
                    }
                    else if (DTYP.ANALOGEVENT == setType)
                    {
                        return _Iec105SetSettingValueStruct_DPAnalogEvent(pModel, recNum, value, orgValue, forceSet,
                            forceValueDef, settingId);
                    }
                    else
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }
                case Iec103Value_t.Iec103VALUE_DP_SELECTIONTAB:
                    if (DTYP.AUSWAHLTAB != setType && DTYP.AUSWAHLTAB_EVENT != setType)
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    // The shadow copy is written first, and the model is updated only when the
                    // shadow write returns 0.
                    if (forceValueDef)
                    {
                        setMpRetVal = SetSettingValueStruct_DPSelectionTab_InShadow(pModel, recNum, value, forceSet,
                            settingId);
                        if (0 != setMpRetVal)
                        {
                            return setMpRetVal;
                        }
                    }

                    return _Iec105SetSettingValueStruct_DPSelectionTab(pModel, recNum, value, orgValue, forceSet,
                        forceValueDef, settingId);

                case Iec103Value_t.Iec103VALUE_DP_CONFIGTAB:
                    if (DTYP.KONFIGTAB != setType)
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    if (forceValueDef)
                    {
                        setMpRetVal = SetSettingValueStruct_DPConfigTab_InShadow(pModel, recNum, value, forceSet,
                            settingId);
                        if (0 != setMpRetVal)
                        {
                            return setMpRetVal;
                        }
                    }

                    return _Iec105SetSettingValueStruct_DPConfigTab(pModel, recNum, value, orgValue, forceSet,
                        forceValueDef, settingId);

                case Iec103Value_t.Iec103VALUE_DP_LOGIC:
                    if (DTYP.LOGIKTAB != setType)
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    // An unchanged term list returns 0 before anything is marked changed or
                    // written to the shadow file.
                    if (!ISDPLogicDiff(value, orgValue))
                    {
                        return 0;
                    }

                    if (forceValueDef)
                    {
                        setMpRetVal = SetSettingValueStruct_DPLogic_InShadow(pModel, recNum, value, forceSet, settingId);
                        if (0 != setMpRetVal)
                        {
                            return setMpRetVal;
                        }
                    }

                    return _Iec105SetSettingValueStruct_DPLogic(pModel, recNum, value, forceSet, forceValueDef,
                        settingId);

                case Iec103Value_t.Iec103VALUE_DP_LOGIC_OR:
                    if (DTYP.LOGIKTAB_ODER != setType)
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    if (!ISDPLogicOredDiff(value, orgValue))
                    {
                        return 0;
                    }

                    if (forceValueDef)
                    {
                        setMpRetVal = SetSettingValueStruct_DPLogicOred_InShadow(pModel, recNum, value, forceSet,
                            settingId);
                        if (0 != setMpRetVal)
                        {
                            return setMpRetVal;
                        }
                    }

                    return _Iec105SetSettingValueStruct_DPLogicOred(pModel, recNum, value, forceSet, forceValueDef,
                        settingId);

                case Iec103Value_t.Iec103VALUE_DP_LOGIC_DNP:
                    if (DTYP.LOGIKTAB_MAUSN != setType)
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    if (!ISDPLogicDNPDiff(value, orgValue))
                    {
                        return 0;
                    }

                    if (forceValueDef)
                    {
                        setMpRetVal = SetSettingValueStruct_DPLogicDNP_InShadow(pModel, recNum, value, forceSet,
                            settingId);
                        if (0 != setMpRetVal)
                        {
                            return setMpRetVal;
                        }
                    }

                    return _Iec105SetSettingValueStruct_DPLogicDNP(pModel, recNum, value, forceSet, forceValueDef,
                        settingId);

                // DP_RESET values go through the analog write path, matching the builder that
                // fills dpAnalog for reset records.
                case Iec103Value_t.Iec103VALUE_DP_RESET:
                    if (DTYP.RESET != setType)
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    return _Iec103SetSettingValueStruct_DPReset(pModel, recNum, value, orgValue, forceSet, forceValueDef,
                        settingId);

                case Iec103Value_t.Iec103VALUE_DP_BITSTREAM:
                    if (DTYP.BIT_STREAM != setType)
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    return _Iec105SetSettingValueStruct_DPBitStream(pModel, recNum, value, orgValue, forceSet,
                        forceValueDef,
                        settingId);

                case Iec103Value_t.Iec103VALUE_DP_TEXT:
                    if (DTYP.TEXT != setType)
                    {
                        return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
                    }

                    return _Iec105SetSettingValueStruct_DPText(pModel, recNum, value, orgValue, forceSet, forceValueDef,
                        settingId);

                default:
                    return (int) Iec103ReturnType_t.Iec103RETURNTYPE_INCONSISTENT_DATAMODEL;
            }
        }

        /// <summary>
        /// This shadow helper and the four below it only resolve the setting's file descriptor and
        /// delegate to it. They return UNKNOWN_FILEID when the setting has no descriptor.
        /// </summary>
        private static int SetSettingValueStruct_DPLogicDNP_InShadow(P6DMOD pModel, int recNum,
            Iec103SettingValueStruct value, bool forceSet,
            Iec103SettingIdByDotNet settingId)
        {
            Iec103FileDesc f = settingId.fileDesc;
            if (null == f)
            {
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FILEID;
            }

            return f.SetSettingValueStruct_DPLogicDNP_InShadow(recNum, value, forceSet);
        }

        private static int SetSettingValueStruct_DPLogicOred_InShadow(P6DMOD pModel, int recNum,
            Iec103SettingValueStruct value, bool forceSet,
            Iec103SettingIdByDotNet settingId)
        {
            Iec103FileDesc f = settingId.fileDesc;
            if (null == f)
            {
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FILEID;
            }

            return f.SetSettingValueStruct_DPLogicOred_InShadow(recNum, value, forceSet);
        }

        private static int SetSettingValueStruct_DPLogic_InShadow(P6DMOD pModel, int recNum,
            Iec103SettingValueStruct value, bool forceSet,
            Iec103SettingIdByDotNet settingId)
        {
            Iec103FileDesc f = settingId.fileDesc;
            if (null == f)
            {
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FILEID;
            }

            return f.SetSettingValueStruct_DPLogic_InShadow(recNum, value, forceSet);
        }

        private static int SetSettingValueStruct_DPConfigTab_InShadow(P6DMOD pModel, int recNum,
            Iec103SettingValueStruct value,
            bool forceSet, Iec103SettingIdByDotNet settingId)
        {
            Iec103FileDesc f = settingId.fileDesc;
            if (null == f)
            {
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FILEID;
            }

            return f.SetSettingValueStruct_DPConfigTab_InShadow(recNum, value, forceSet);
        }

        private static int SetSettingValueStruct_DPSelectionTab_InShadow(P6DMOD model, int recNum,
            Iec103SettingValueStruct value, bool pForceSet,
            Iec103SettingIdByDotNet settingId)
        {
            Iec103FileDesc f = settingId.fileDesc;
            if (null == f)
            {
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FILEID;
            }

            return f.SetSettingValueStruct_DPSelectionTab_InShadow(recNum, value, pForceSet);
        }

        /// <summary>
        /// Writes the text only when it differs from orgValue, and marks the record changed when
        /// setTextMPValue returns 0. forceSet plays no part in this path.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_DPText(P6DMOD model, int recNum,
            Iec103SettingValueStruct value,
            Iec103SettingValueStruct orgValue, bool pForceSet, bool pForceValueDef, Iec103SettingIdByDotNet settingId)
        {
            if (IsDPTextDiff(value, orgValue))
            {
                if (0 == model.setTextMPValue(recNum, value.dpText.text, pForceValueDef))
                {
                    settingId.fileDesc.doc.setMPState(settingId.recNum, (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);
                }
            }

            return 0;
        }

        /// <summary>
        /// Compares at most TEXTMPLEN characters. A null value, orgValue or text part counts as
        /// different, so the write goes ahead.
        /// </summary>
        private static bool IsDPTextDiff(Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            if (null == value || null == value.dpText || null == orgValue || null == orgValue.dpText)
            {
                return true;
            }

            string txt1 = new string(value.dpText.text);
            string txt2 = new string(orgValue.dpText.text);

            return string.Compare(txt1, 0, txt2, 0, Parameters.TEXTMPLEN) != 0;
        }

        /// <summary>
        /// Writes the bit value built from the items when it differs from orgValue or when forceSet
        /// is true.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_DPBitStream(P6DMOD model, int recNum,
            Iec103SettingValueStruct value,
            Iec103SettingValueStruct orgValue, bool forceSet, bool forceValueDef, Iec103SettingIdByDotNet settingId)
        {
            if (IsDPBitStreamDiff(value, orgValue) || forceSet)
            {
                if (0 == model.setValue(recNum, CalulateDPBitStreamValue(value.dpBitStream), forceValueDef))
                {
                    settingId.fileDesc.doc.setMPState(settingId.recNum,
                        (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);
                }
            }

            return 0;
        }

        private static bool IsDPBitStreamDiff(Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            if (null == value || null == value.dpBitStream ||
                null == orgValue || null == orgValue.dpBitStream)
            {
                return true;
            }

            return CalulateDPBitStreamValue(value.dpBitStream) != CalulateDPBitStreamValue(orgValue.dpBitStream);
        }

        /// <summary>
        /// Sets bit i for each item i that is on. For example, items 0 and 2 on give 5. This is the
        /// inverse of the bit reading in the bitstream builder.
        /// </summary>
        private static int CalulateDPBitStreamValue(Iec103SettingValueStruct_DPBitStream bitStream)
        {
            int value = 0;

            for (int i = 0; i < bitStream.bitCnt; i++)
            {
                if (Iec103Bool_t.Iec103BOOL_TRUE == bitStream.bits[i].on)
                {
                    value |= (1 << i);
                }
            }

            return value;
        }

        /// <summary>
        /// Rebuilds the logic table with termCnt entries, storing each index plus tabStart. For
        /// example, tabStart 300 and index 5 are stored as 305. Without forceSet, it first compares
        /// the term count and each operator and index pair with the model, and returns without
        /// rebuilding when all of them match.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_DPLogicDNP(P6DMOD model, int recNum,
            Iec103SettingValueStruct value,
            bool forceSet, bool forceValueDef, Iec103SettingIdByDotNet settingId)
        {
            // The record is marked changed before the comparison with the model, so it stays
            // marked even when the rebuild is skipped.
            settingId.fileDesc.doc.setMPState(settingId.recNum, (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);
            if ((value.dpLogicDnp.termCnt == model.getAnzLogikVkn(recNum)) && !forceSet)
            {
                int idx = 0;
                for (; idx < value.dpLogicDnp.termCnt; idx++)
                {
                    if ((_Iec103DPLogicDNPOper2BYTE(value.dpLogicDnp.termTab[idx].oper) !=
                         model.getLogikOp(recNum, idx)) ||
                        (model.getLogikVkn(recNum, idx) != value.dpLogicDnp.termTab[idx].index))
                    {
                        break;
                    }
                }

                if (idx == value.dpLogicDnp.termCnt)
                {
                    return 0;
                }
            }

            int tabStart = model.getTabStart(recNum);
            // createLogikTab runs before the term writes, so setLogikTab fills a table sized for
            // exactly termCnt entries.
            model.createLogikTab(recNum, (ushort) value.dpLogicDnp.termCnt);
            for (int i = 0; i < value.dpLogicDnp.termCnt; i++)
            {
                byte bOp = _Iec103DPLogicDNPOper2BYTE(value.dpLogicDnp.termTab[i].oper);
                int offsettedMCLNumber = value.dpLogicDnp.termTab[i].index + tabStart;
                model.setLogikTab(recNum, i, offsettedMCLNumber, bOp);
            }

            return 0;
        }

        /// <summary>
        /// Reports a difference when either side or its DNP part is null, when the counts differ,
        /// or when any of the first termCnt entries differs in index or operator.
        /// </summary>
        private static bool ISDPLogicDNPDiff(Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            if (null == value || null == value.dpLogicDnp ||
                null == orgValue || null == orgValue.dpLogicDnp ||
                value.dpLogicDnp.termCnt != orgValue.dpLogicDnp.termCnt)
            {
                return true;
            }

            for (int i = 0; i < value.dpLogicDnp.termCnt; i++)
            {
                if (value.dpLogicDnp.termTab[i].index != orgValue.dpLogicDnp.termTab[i].index ||
                    value.dpLogicDnp.termTab[i].oper != orgValue.dpLogicDnp.termTab[i].oper)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Reset records use the analog write path.
        /// </summary>
        private static int _Iec103SetSettingValueStruct_DPReset(P6DMOD model, int recNum,
            Iec103SettingValueStruct value,
            Iec103SettingValueStruct orgValue, bool pForceSet, bool pForceValueDef, Iec103SettingIdByDotNet settingId)
        {
            return _Iec105SetSettingValueStruct_DPAnalog(model, recNum, value, orgValue, pForceSet, pForceValueDef,
                settingId);
        }

        /// <summary>
        /// Inverse of the builder's byte mapping: NOT is written as the literal 64, and NUL or any
        /// unlisted value as LOP_NUL.
        /// </summary>
        private static byte _Iec103DPLogicDNPOper2BYTE(DPLogicDNPOper op)
        {
            switch (op)
            {
                case DPLogicDNPOper.Iec103DPLOGICDNP_OPER_EIN:
                    return BLogOp.LOP_EIN;
                case DPLogicDNPOper.Iec103DPLOGICDNP_OPER_ODR:
                    return BLogOp.LOP_ODR;
                case DPLogicDNPOper.Iec103DPLOGICDNP_OPER_NOT:
                    return 64;
                case DPLogicDNPOper.Iec103DPLOGICDNP_OPER_UND:
                    return BLogOp.LOP_UND;
                case DPLogicDNPOper.Iec103DPLOGICDNP_OPER_NUL:
                default:
                    return BLogOp.LOP_NUL;
            }
        }

        /// <summary>
        /// Marks the record changed, then skips the rebuild when, without forceSet, the counts
        /// match and every model term is LOP_ODR with a stored index equal to the relative index
        /// plus tabStart. Otherwise it recreates the table and writes every term as LOP_ODR.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_DPLogicOred(P6DMOD model, int recNum,
            Iec103SettingValueStruct value,
            bool forceSet, bool forceValueDef, Iec103SettingIdByDotNet settingId)
        {
            settingId.fileDesc.doc.setMPState(settingId.recNum, (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);

            int tabStart = model.getTabStart(recNum);
            if ((value.dpLogicOred.termCnt == model.getAnzLogikVkn(recNum)) && !forceSet)
            {
                int idx = 0;
                for (; idx < value.dpLogicOred.termCnt; idx++)
                {
                    if ((BLogOp.LOP_ODR != model.getLogikOp(recNum, idx)) ||
                        (model.getLogikVkn(recNum, idx) != (value.dpLogicOred.termTab[idx] + tabStart)))
                    {
                        break;
                    }
                }

                if (idx == value.dpLogicOred.termCnt)
                {
                    return 0;
                }
            }

            model.createLogikTab(recNum, (ushort) value.dpLogicOred.termCnt);
            for (int i = 0; i < value.dpLogicOred.termCnt; i++)
            {
                int offsetedMCLNumber = value.dpLogicOred.termTab[i] + tabStart;
                model.setLogikTab(recNum, i, offsetedMCLNumber, BLogOp.LOP_ODR);
            }

            return 0;
        }

        /// <summary>
        /// Reports a difference on a null side or part, a different count, or any differing index
        /// among the first termCnt entries.
        /// </summary>
        private static bool ISDPLogicOredDiff(Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            if (null == value ||
                null == value.dpLogicOred ||
                null == orgValue ||
                null == orgValue.dpLogicOred ||
                (value.dpLogicOred.termCnt != orgValue.dpLogicOred.termCnt))
            {
                return true;
            }

            for (int i = 0; i < (int) value.dpLogicOred.termCnt; i++)
            {
                if (value.dpLogicOred.termTab[i] != orgValue.dpLogicOred.termTab[i])
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Marks the record changed, then rewrites the first term's operator in the caller's
        /// struct. UND and NOT stay as they are, UND_NICHT and ODR_NICHT become NOT, and anything
        /// else, such as ODR, becomes UND. For example, a first term ODR_NICHT is stored as NOT.
        /// The terms are then compared with the model and the table is rebuilt in the same way as
        /// in the DNP setter.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_DPLogic(P6DMOD model, int recNum,
            Iec103SettingValueStruct value, bool forceSet,
            bool forceValueDef, Iec103SettingIdByDotNet settingId)
        {
            settingId.fileDesc.doc.setMPState(settingId.recNum, (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);

            if (0 < value.dpLogic.termCnt)
            {
                if (value.dpLogic.termTab[0].oper != DPLogicOper.Iec103DPLOGIC_OPER_UND &&
                    value.dpLogic.termTab[0].oper != DPLogicOper.Iec103DPLOGIC_OPER_NOT)
                {
                    if ((value.dpLogic.termTab[0].oper == DPLogicOper.Iec103DPLOGIC_OPER_UND_NICHT ||
                         value.dpLogic.termTab[0].oper == DPLogicOper.Iec103DPLOGIC_OPER_ODR_NICHT))
                    {
                        value.dpLogic.termTab[0].oper = DPLogicOper.Iec103DPLOGIC_OPER_NOT;
                    }
                    else
                    {
                        value.dpLogic.termTab[0].oper = DPLogicOper.Iec103DPLOGIC_OPER_UND;
                    }
                }
            }

            // The comparison uses the first operator after the rewrite above, so a rewritten first
            // term can still match the model.
            if ((value.dpLogic.termCnt == model.getAnzLogikVkn(recNum)) && !forceSet)
            {
                int idx = 0;
                for (; idx < value.dpLogic.termCnt; idx++)
                {
                    if ((_Iec103DPLogicOper2BYTE(value.dpLogic.termTab[idx].oper) !=
                         model.getLogikOp(recNum, idx)) ||
                        (model.getLogikVkn(recNum, idx) != value.dpLogic.termTab[idx].index))
                    {
                        break;
                    }
                }

                if (idx == value.dpLogic.termCnt)
                {
                    return 0;
                }
            }

            int tabStart = model.getTabStart(recNum);
            model.createLogikTab(recNum, (ushort) value.dpLogic.termCnt);
            for (int i = 0; i < value.dpLogic.termCnt; i++)
            {
                byte bOp = _Iec103DPLogicOper2BYTE(value.dpLogic.termTab[i].oper);
                int offsettedMCLNumber = value.dpLogic.termTab[i].index + tabStart;

                model.setLogikTab(recNum, i, offsettedMCLNumber, bOp);
            }

            return 0;
        }

        /// <summary>
        /// Reports a difference on a null side or part, a different count, or any differing index
        /// or operator among the first termCnt entries.
        /// </summary>
        private static bool ISDPLogicDiff(Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            if (null == value || null == value.dpLogic ||
                null == orgValue || null == orgValue.dpLogic ||
                value.dpLogic.termCnt != orgValue.dpLogic.termCnt)
            {
                return true;
            }

            for (int i = 0; i < value.dpLogic.termCnt; i++)
            {
                if (value.dpLogic.termTab[i].index != orgValue.dpLogic.termTab[i].index ||
                    value.dpLogic.termTab[i].oper != orgValue.dpLogic.termTab[i].oper)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Maps the public operator to the model byte. NOT is the literal 32, and any unlisted
        /// value falls back to LOP_AND.
        /// </summary>
        private static byte _Iec103DPLogicOper2BYTE(DPLogicOper op)
        {
            switch (op)
            {
                case DPLogicOper.Iec103DPLOGIC_OPER_UND:
                    return BLogOp.LOP_AND;
                case DPLogicOper.Iec103DPLOGIC_OPER_ODR:
                    return BLogOp.LOP_OR;
                case DPLogicOper.Iec103DPLOGIC_OPER_NOT:
                    return 32;
                case DPLogicOper.Iec103DPLOGIC_OPER_UND_NICHT:
                    return BLogOp.LOP_ANDNOT;
                case DPLogicOper.Iec103DPLOGIC_OPER_ODR_NICHT:
                    return BLogOp.LOP_ORNOT;
                default:
                    return BLogOp.LOP_AND;
            }
        }

        /// <summary>
        /// When the choice differs from orgValue or forceSet is true, writes tabStart plus the
        /// current index; noValueIndex is used when currIndex is negative. For example, tabStart 40
        /// and currIndex 5 store 45.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_DPConfigTab(P6DMOD model, int recNum,
            Iec103SettingValueStruct value,
            Iec103SettingValueStruct orgValue, bool forceSet, bool forceValueDef, Iec103SettingIdByDotNet settingId)
        {
            if (IsDPConfigTabDiff(value, orgValue) || forceSet)
            {
                int offSettedIndex = model.getTabStart(recNum) + GetDPConfigTabCurrIndex(value.dpConfigTab);
                if (0 == model.setValue(recNum, offSettedIndex, forceValueDef))
                {
                    settingId.fileDesc.doc.setMPState(settingId.recNum,
                        (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);
                }
            }

            return 0;
        }

        private static bool IsDPConfigTabDiff(Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            if (null == value || null == value.dpConfigTab ||
                null == orgValue || null == orgValue.dpConfigTab)
            {
                return true;
            }

            return GetDPConfigTabCurrIndex(value.dpConfigTab) !=
                   GetDPConfigTabCurrIndex(orgValue.dpConfigTab);
        }

        /// <summary>
        /// A negative currIndex selects the no-value entry.
        /// </summary>
        private static int GetDPConfigTabCurrIndex(Iec103SettingValueStruct_DPConfigTab configTab)
        {
            if (configTab.currIndex >= 0)
            {
                return configTab.currIndex;
            }

            return configTab.noValueIndex;
        }

        /// <summary>
        /// Writes tabStart plus the chosen index when it differs from orgValue. Without forceSet,
        /// it returns DEPEND_MP_USED when a soft-config record's chosen entry has
        /// getAuswahlTabTlgrSend value 1 and isGrpUsed reports the function group in use. RESET
        /// records return 0 after these checks without writing.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_DPSelectionTab(P6DMOD model, int recNum,
            Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue,
            bool forceSet, bool forceValueDef, Iec103SettingIdByDotNet settingId)
        {
            if (IsDPSelectionTabDiff(value, orgValue))
            {
                int offSettedIndex = model.getTabStart(recNum) + GetDPSelectionTabCurrIndex(value.dpSelectionTab);

                if (model.isMPSoftKonfig(recNum) && 1 == model.getAuswahlTabTlgrSend((ushort) offSettedIndex))
                {
                    char[] grpTxt = new char[Parameters.FKTGRPTEXTLEN + 1];
                    NativeMethods.strcpy(grpTxt, model.getFktGrpText(recNum));

                    if (model.isGrpUsed(grpTxt) != -1 && !forceSet)
                    {
                        return ((int) Iec103FileReturn_t.Iec103FILERETURN_DEPEND_MP_USED);
                    }
                }

                if (DTYP.RESET == model.getDPTyp(recNum))
                {
                    return 0;
                }

                if (0 == model.setValue(recNum, offSettedIndex, forceValueDef))
                {
                    settingId.fileDesc.doc.setMPState(settingId.recNum,
                        (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);
                }
            }

            return 0;
        }

        private static bool IsDPSelectionTabDiff(Iec103SettingValueStruct value,
            Iec103SettingValueStruct orgValue)
        {
            if (null == value || null == value.dpSelectionTab ||
                null == orgValue || null == orgValue.dpSelectionTab)
            {
                return true;
            }

            return GetDPSelectionTabCurrIndex(value.dpSelectionTab) !=
                   GetDPSelectionTabCurrIndex(orgValue.dpSelectionTab);
        }

        /// <summary>
        /// A negative index is written as entry 0.
        /// </summary>
        private static int GetDPSelectionTabCurrIndex(Iec103SettingValueStruct_DPSelectionTab selectionTab)
        {
            if (selectionTab.currIndex >= 0)
            {
                return selectionTab.currIndex;
            }

            return 0;
        }

        /// <summary>
        /// Writes only when IsDPAnalogDiff reports a change. A blocked value on a record that can
        /// be blocked stores MPA_BLOCKED. Otherwise dValue goes through vobToIntern and must pass
        /// checkDoubleValue against min, max, increment and precision, or the call returns -100.
        /// Two cases skip that check: orgValue holding MPA_NOTMEASURED on a record that allows it
        /// stores MPA_NOTMEASURED, and dValue equal to MPA_OVERFLOW on a record that allows
        /// overflow keeps the converted value.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_DPAnalog(P6DMOD model, int recNum,
            Iec103SettingValueStruct value,
            Iec103SettingValueStruct orgValue, bool forceSet, bool forceValueDef, 
            Iec103SettingIdByDotNet settingId)
        {
            if (IsDPAnalogDiff(value, orgValue))
            {
                // MPA_BLOCKED is the starting value, kept only when both blocked and canBlock are
                // TRUE.
                int setValue = (int)(Parameters.MPA_BLOCKED);

                if (value.dpAnalog.blocked != Iec103Bool_t.Iec103BOOL_TRUE ||
                    value.dpAnalog.canBlock != Iec103Bool_t.Iec103BOOL_TRUE)
                {
                    setValue = model.vobToIntern(recNum, value.dpAnalog.dValue);

                    if (model.isAllowedMPNotMeasured(recNum) &&
                        (Parameters.MPA_NOTMEASURED == (int) value.orgValue))
                    {
                        setValue = Parameters.MPA_NOTMEASURED;
                    }
                    else if (model.isAllowedMPOverflow(recNum) &&
                             (Parameters.MPA_OVERFLOW == value.dpAnalog.dValue))
                    {
                        ;
                    }
                    else
                    {
                        if (0 != model.checkDoubleValue(value.dpAnalog.dValue,
                            value.dpAnalog.dMin,
                            value.dpAnalog.dMax,
                            value.dpAnalog.dInc,
                            value.dpAnalog.prec))
                        {
                            return -100;
                        }
                    }
                }

                if (0 == model.setValue(recNum, setValue, forceValueDef))
                {
                    settingId.fileDesc.doc.setMPState(settingId.recNum,
                        (short)Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);
                }
            }

            return ((int)0);
        }

        /// <summary>
        /// Null parts count as a change, and so does a change in blocked. Two blocked values count
        /// as equal whatever their numbers. Otherwise any differing field, including the unit text,
        /// counts as a change.
        /// </summary>
        private static bool IsDPAnalogDiff(Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            if (null == value || null == value.dpAnalog ||
                null == orgValue || null == orgValue.dpAnalog)
            {
                return true;
            }

            if (value.dpAnalog.blocked != orgValue.dpAnalog.blocked)
            {
                return true;
            }

            if (value.dpAnalog.blocked == Iec103Bool_t.Iec103BOOL_TRUE &&
                orgValue.dpAnalog.blocked == Iec103Bool_t.Iec103BOOL_TRUE)
            {
                return false;
            }

            return ((value.dpAnalog.canBlock != orgValue.dpAnalog.canBlock) ||
                    (value.dpAnalog.dInc != orgValue.dpAnalog.dInc)
                    || (value.dpAnalog.dMax != orgValue.dpAnalog.dMax)
                    || (value.dpAnalog.dMin != orgValue.dpAnalog.dMin)
                    || (value.dpAnalog.dValue != orgValue.dpAnalog.dValue)
                    || (value.dpAnalog.prec != orgValue.dpAnalog.prec)
                    || (string.Compare(new string(value.dpAnalog.unit), new string(orgValue.dpAnalog.unit)) != 0));
        }

        /// <summary>
        /// Event variant of the analog write. A valid value is stored as the bit pattern of its
        /// float, copied into setValue with memcpy to match the event builder. Not-measured and
        /// blocked values follow the analog rules, and there is no overflow case.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_DPAnalogEvent(P6DMOD model, int recNum,
            Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue,
            bool forceSet, bool forceValueDef, 
            Iec103SettingIdByDotNet settingId)
        {
            if (IsDPAnalogDiff(value, orgValue))
            {
                int setValue = (int) Parameters.MPA_BLOCKED;

                if (value.dpAnalog.blocked != Iec103Bool_t.Iec103BOOL_TRUE ||
                    value.dpAnalog.canBlock != Iec103Bool_t.Iec103BOOL_TRUE)
                {
                    if (model.isAllowedMPNotMeasured(recNum) &&
                        (Parameters.MPA_NOTMEASURED == (int) value.orgValue))
                    {
                        setValue = Parameters.MPA_NOTMEASURED;
                    }
                    else
                    {
                        int result = model.checkDoubleValue(value.dpAnalog.dValue,
                            value.dpAnalog.dMin,
                            value.dpAnalog.dMax,
                            value.dpAnalog.dInc,
                            value.dpAnalog.prec);

                        if (result != 0)
                        {
                            return -100;
                        }

                        NativeMethods.memcpy(out setValue,
                            (float) value.dpAnalog.dValue, sizeof (float));
                    }
                }

                if (model.setValue(recNum, setValue, forceValueDef) == 0)
                {
                    settingId.fileDesc.doc.setMPState(settingId.recNum,
                        (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);
                }
            }

            return 0;
        }

        /// <summary>
        /// Writes each field to its own consecutive record and marks the setting changed for each
        /// write that succeeds. Without forceSet, a value that equals the model field by field
        /// returns 0 without writing.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_MPIpAddr(P6DMOD model, int recNum,
            Iec103SettingValueStruct value,
            Iec103SettingValueStruct orgValue, bool forceSet, bool forceValueDef, Iec103SettingIdByDotNet settingId)
        {
            if (IsMPIpAddrDiff(value, orgValue))
            {
                if (!forceSet)
                {
                    int idx = 0;
                    for (; idx < MPIpAddr.FIELD_CNT &&
                           model.getValue(recNum + idx) == value.mpIPAddr.fields[idx]; idx++)
                    {
                        ;
                    }

                    if (MPIpAddr.FIELD_CNT == idx)
                    {
                        return 0;
                    }
                }

                for (int i = 0; i < MPIpAddr.FIELD_CNT; i++)
                {
                    if (0 == model.setValue(recNum + i, value.mpIPAddr.fields[i], forceValueDef))
                    {
                        settingId.fileDesc.doc.setMPState(settingId.recNum,
                            (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);
                    }
                }
            }

            return 0;
        }

        private static bool IsMPIpAddrDiff(Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            if (null == value || null == value.mpIPAddr ||
                null == orgValue || null == orgValue.mpIPAddr)
            {
                return true;
            }

            return !value.mpIPAddr.fields.Equals(orgValue.mpIPAddr.fields);
        }

        /// <summary>
        /// Writes the minutes as 60 × hour + minute when the value changed or forceSet is true. For
        /// example, 10:05 is stored as 605.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_MPTime(P6DMOD model, int recNum,
            Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue,
            bool forceSet, bool forceValueDef, Iec103SettingIdByDotNet settingId)
        {
            if (IsMPTimeDiff(value, orgValue) || forceSet)
            {
                if (0 == model.setValue(recNum, GetMPTimeValue(value.mpTime), forceValueDef))
                {
                    settingId.fileDesc.doc.setMPState(settingId.recNum,
                        (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);
                }
            }

            return 0;
        }

        private static bool IsMPTimeDiff(Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            if (null == value || null == value.mpTime ||
                null == orgValue || null == orgValue.mpTime)
            {
                return true;
            }

            return GetMPTimeValue(value.mpTime) != GetMPTimeValue(orgValue.mpTime);
        }

        private static int GetMPTimeValue(Iec103SettingValueStruct_MPTime timeStruct)
        {
            return (timeStruct.minute + (60*timeStruct.hour));
        }

        /// <summary>
        /// Writes the day count from GetMPDateValue when the value changed or forceSet is true, and
        /// marks the record changed when setValue returns 0.
        /// </summary>
        private static int _Iec105SetSettingValueStruct_MPDate(P6DMOD model, int recNum,
            Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue,
            bool forceSet, bool forceValueDef, Iec103SettingIdByDotNet settingId)
        {
            if (IsMPDateDiff(value, orgValue) || forceSet)
            {
                if (0 == model.setValue(recNum, GetMPDateValue(value.mpDate), forceValueDef) && settingId != null)
                {
                    settingId.fileDesc.doc.setMPState(settingId.recNum,
                        (short) Iec103EditedState_t.Iec103EDITEDSTATE_CHANGED);
                }
            }

            return 0;
        }

        private static bool IsMPDateDiff(Iec103SettingValueStruct value, Iec103SettingValueStruct orgValue)
        {
            if (null == value || null == value.mpDate ||
                null == orgValue || null == orgValue.mpDate)
            {
                return true;
            }

            return GetMPDateValue(value.mpDate) != GetMPDateValue(orgValue.mpDate);
        }

        /// <summary>
        /// Inverse of the date builder. For example, year 2000, month 2, day 3 gives 2 + 31 + 1116
        /// = 1149.
        /// </summary>
        private static int GetMPDateValue(Iec103SettingValueStruct_MPDate dateStruct)
        {
            return ((dateStruct.day - 1) + (31*(dateStruct.month - 1)) + (372*(dateStruct.year - 1997)));
        }

        /// <summary>
        /// Adds the record to the document's selected set; only the initialized flag is checked,
        /// not the file id.
        /// </summary>
        internal static int Iec103SetSelectedSetting(Iec103SettingIdByDotNet settingId)
        {
            if (!iec103_initialized)
            {
                return (int) Iec103ReturnType_t.Iec103RETURNTYPE_LIB_NOT_INITIALIZED;
            }

            settingId.fileDesc.doc.AddSelectedMP((int) settingId.recNum);
            return 0;
        }

        /// <summary>
        /// Returns -2 for an unknown file id, otherwise the descriptor's own result.
        /// </summary>
        public static int Iec103ClearSelection(int lFileId)
        {
            Iec103FileDesc f = theMapper.getValue(lFileId);
            if (null == f)
            {
                return (int) -2;
            }

            return f.ClearSelection();
        }

        public static int Iec103SelectSettingGroup(int lFileId, uint lGroupId)
        {
            Iec103FileDesc f = theMapper.getValue(lFileId);
            if (null == f)
            {
                return (int) -2;
            }

            // An unknown group id, or an id that getGroup maps to a different group, returns -4.
            if (null == f.getGroup(lGroupId) || f.getGroup(lGroupId).id != lGroupId)
            {
                return (int) -4;
            }

            f.doc.AddSelectedGroup(lGroupId);
            return 0;
        }

        /// <summary>
        /// The online write is delegated to the descriptor; only the file id is checked here, and
        /// cancel is passed on as a raw pointer.
        /// </summary>
        public static unsafe int Iec103WriteOnlineSelectedSettings(int lFileId, ProgressPtr progress, int* cancel)
        {
            Iec103FileDesc f = theMapper.getValue(lFileId);
            if (null == f)
            {
                return (int) -2;
            }

            return f.WriteOnlineSelectedSettings(progress, cancel);
        }

        /// <summary>
        /// The online read is delegated to the descriptor; only the file id is checked here.
        /// </summary>
        public static int Iec103ReadOnlineSelectedSettings(int lFileId, ProgressPtr progress, CancelPtr cancel)
        {
            Iec103FileDesc f = theMapper.getValue(lFileId);
            if (null == f)
            {
                return (int) -2;
            }

            return f.ReadOnlineSelectedSettings(progress, cancel);
        }

        public static unsafe int WasKommprotLogGenerated(int lFileId, bool* wasKommprotLogGenerated)
        {
            Iec103FileDesc iec103FileDesc = theMapper.getValue(lFileId);
            if (null == iec103FileDesc)
            {
                return (int) -2;
            }

            return iec103FileDesc.WasKommprotLogGenerated(wasKommprotLogGenerated);
        }

        /// <summary>
        /// Imports an MCL file into the open document. Setup binds the CMclFile to the document,
        /// then ReadMclFile reads the file. A new CancelPtr replaces any cancel hook the document
        /// held. Returns 0 once ReadMclFile has returned.
        /// </summary>
        public static int Iec103MCLImportFile(int lFileId, string strFileName, ProgressPtr pProgress)
        {
            CancelPtr pCancel = new CancelPtr();
            if (!iec103_initialized)
            {
                return (int) -1;
            }

            Iec103FileDesc f = theMapper.getValue(lFileId);
            if (null == f)
            {
                return (int) -2;
            }

            f.doc.SetProgressPtr(pProgress);
            f.doc.SetCancelPtr(pCancel);

            CP6SettingsDoc doc = f.doc;
            CMclFile mclFile = new CMclFile(theApp);

            mclFile.Setup(doc);
            mclFile.ReadMclFile(strFileName);

            return 0;
        }

        /// <summary>
        /// Translation ids and the translation table pass straight through to Resources.
        /// </summary>
        public static uint[] GetIdsForRequiredTranslations()
        {

            return Resources.RequriedTranslationsIds();
        }

        public static void SetTranslations(Dictionary<UInt32, string> translationsDictionary)
        {
            Resources.SetTranslationTable(translationsDictionary);
        }

        public static string Iec103GetDataModelDir()
        {
            return theApp.Config.strDMDir;
        }

        public static bool Iec103IsSettingDefined(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.isValueDef(settingId.recNum);
        }

        public static bool Iec103IsSettingOverflowed(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.isValueOverflowed(settingId.recNum, null);
        }

        public static bool Iec103IsSettingNotMeasured(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.isValueNotMeasured(settingId.recNum, null);
        }

        public static bool Iec103IsSettingAnalogueEvent(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getDPTyp((int) settingId.recNum) == DTYP.ANALOGEVENT;
        }

        public static bool Iec103IsSettingTableEvent(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getDPTyp((int) settingId.recNum) == DTYP.AUSWAHLTAB_EVENT;
        }

        public static bool Iec103IsSettingFNumber(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getSondNr((int) settingId.recNum) == BMapNummer.MBA_98_11_FNUMMER;
        }

        public static bool Iec103IsSettingSoftwareVersion(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getSondNr((int) settingId.recNum) == BMapNummer.MBA_806_11_VERS_DMOD;
        }

        public static bool Iec103IsSettingOrderNumber(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getSondNr((int) settingId.recNum) == BMapNummer.MBA_97_5_BESTELL_NR;
        }

        public static uint Iec103GetDPType(Iec103SettingIdByDotNet settingId)
        {
            return settingId.model.getDPTyp((int) settingId.recNum);
        }

        /// <summary>
        /// Writes a data model to fileName with P6binerz. Returns 0 when BinDaterz returns 0, -1
        /// for any other result and UNKNOWN_FAILURE when an exception is thrown.
        /// </summary>
        public static int Iec103WriteDataModel(string fileName, P6DMOD dMod, string countryCode)
        {
            try
            {
                P6binerz binerz = new P6binerz();
                return binerz.BinDaterz(fileName, dMod, countryCode) == 0
                    ? 0
                    : -1;
            }
            catch (Exception e)
            {
                __wl__("Iec103WriteDataModel() failed.");
                __wl__(e.Message);
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FAILURE;
            }
        }

        /// <summary>
        /// Copies one record from the shadow file into this file. The shadow value struct and its
        /// defined flag are read through AIec103FileDll, and the defined flag is copied first. The
        /// value is then written with orgValue null, so every difference check reports a change,
        /// with forceSet true and forceValueDef false. As a result the dispatcher neither marks the
        /// record defined itself nor writes back to the shadow file.
        /// </summary>
        public static int CopySettingValueStructFromShadowToDotNet(int recNum, int shadowFileId, int lFileId)
        {
            Iec103FileDesc f = theMapper.getValue(lFileId);

            Iec103SettingIdByDotNet setting = f.getSettingId((uint) recNum);
            Iec103SettingValueStruct value = AIec103FileDll.Iec103GetSettingValueStructWrap(shadowFileId, recNum);
            bool valIsDef = AIec103FileDll.Iec103IsValueDef(shadowFileId, recNum);
            Iec103SetValueDef(lFileId, recNum, valIsDef);
            return Iec103SetSettingValueStruct(setting, value, null, true, false);
        }

        /// <summary>
        /// Returns false for an unknown file id as well as for an undefined value.
        /// </summary>
        public static bool Iec103IsValueDef(int lFileId, int recNum)
        {
            Iec103FileDesc f = theMapper.getValue(lFileId);
            if (null == f)
            {
                return false;
            }

            return f.doc.GetDataModel().isValueDef(recNum);
        }

        /// <summary>
        /// An unknown file id is ignored.
        /// </summary>
        public static void Iec103SetValueDef(int lFileId, int recNum, bool IsValueDef)
        {
            Iec103FileDesc f = theMapper.getValue(lFileId);
            if (null == f)
            {
                return;
            }

            if (IsValueDef)
            {
                f.doc.GetDataModel().setValueDef(recNum);
            }
            else
            {
                f.doc.GetDataModel().setValueUndef(recNum);
            }
        }

        /// <summary>
        /// Counts the distinct special numbers in 1..MAXPARSUBSETS across all records and sets
        /// their flags in m_bSubSet, which Iec103GetSubSet reads. For example, records numbered 0,
        /// 2, 2 and 3 give a count of 2, with flags 1 and 2 set.
        /// </summary>
        public static unsafe int Iec103GetSubSetsNum(int fileId, int* ptrSubSetsNum)
        {
            ushort wCurrSubsetNr; /* BSANr */
            int nSubSetsNum = 0;

            if (!iec103_initialized)
            {
                return (int)Iec103ReturnType_t.Iec103RETURNTYPE_LIB_NOT_INITIALIZED;
            }

            Iec103FileDesc f = theMapper.getValue(fileId);
            if (null == f)
            {
                return (int) Iec103ReturnType_t.Iec103RETURNTYPE_FILEID_UNKNOWN;
            }

            // All flags are cleared first, so only subsets of this file remain flagged.
            for (int i = 0; i < Parameters.MAXPARSUBSETS; i++)
            {
                m_bSubSet[i] = false; /* no subsets found yet */
            }

            P6DMOD pDefaultMod = f.doc.GetDataModel();

            for (int i = 0; i < pDefaultMod.getAnzMP(); i++) /* schleife ueber alle mp */
            {
                wCurrSubsetNr = pDefaultMod.getSondNr(i);
                // Numbers outside 1..MAXPARSUBSETS, such as 0, do not count as subsets.
                if (wCurrSubsetNr >= 1 && wCurrSubsetNr <= Parameters.MAXPARSUBSETS)
                {
                    if (!m_bSubSet[wCurrSubsetNr - 1])
                    {
                        /* subset already counted? */
                        nSubSetsNum++;
                    }

                    m_bSubSet[wCurrSubsetNr - 1] = true; /* subset counted */
                }
            }

            *ptrSubSetsNum = nSubSetsNum;
            return 0;
        }


        /// <summary>
        /// Returns true when getSWKonfigMP for the record at (col, row) equals the index of the
        /// logic group record at BSANR_LOGIKEDITOR / MBANR_LOGIK. Returns false before init, for an
        /// unknown file, or when the position maps to no record.
        /// </summary>
        public static bool Iec103BelongsToLogicGroup(int fileId, int col, int row)
        {
            if (!iec103_initialized)
            {
                return false;
            }

            Iec103FileDesc f = theMapper.getValue(fileId);
            if (null == f)
            {
                return false;
            }

            P6DMOD pDefaultMod = f.doc.GetDataModel();
            int nLgIdx = pDefaultMod.getMPIndex(BSANummer.BSANR_LOGIKEDITOR,
                BSANummer.MBANR_LOGIK); /* get index of logic group BSA-Nr / MBA-Nr */
            int nMpIdx = pDefaultMod.getMPIndex((byte)col, (byte)row); /* get index of variable */
            int nMpTotCnt = pDefaultMod.getAnzMP();

            // A negative or too large index means the position maps to no record.
            if ((nMpIdx < 0) || (nMpIdx >= nMpTotCnt))
            {
                return false;
            }

            return (pDefaultMod.getSWKonfigMP(nMpIdx) == nLgIdx);
        }

        /// <summary>
        /// English function group text of the record at (col, row). Returns an empty string when
        /// not initialized, when the file is unknown or when the position maps to no record.
        /// </summary>
        public static string Iec103GetGroupNameInReferenceLanguage(int fileId, int col, int row)
        {
            string name = string.Empty;
            if (iec103_initialized)
            {
                Iec103FileDesc f = theMapper.getValue(fileId);
                if (null != f)
                {
                    P6DMOD pDefaultMod = f.doc.GetDataModel();
                    int nMpIdx = pDefaultMod.getMPIndex((byte)col, (byte)row); /* get index of variable */
                    if (nMpIdx >= 0 && nMpIdx < pDefaultMod.getAnzMP())
                    {
                        name = pDefaultMod.getFktGrpText(nMpIdx, (int) Parameters.DMTEXT_ENGLISCH);
                    }
                }
            }

            return name;
        }

        /// <summary>
        /// English description text of the record at (col, row), with the same empty-string cases
        /// as the group name.
        /// </summary>
        public static string Iec103GetSettingNameInReferenceLanguage(int fileId, int col, int row)
        {
            string name = string.Empty;
            if (iec103_initialized)
            {
                Iec103FileDesc f = theMapper.getValue(fileId);
                if (null != f)
                {
                    P6DMOD pDefaultMod = f.doc.GetDataModel();
                    int nMpIdx = pDefaultMod.getMPIndex((byte)col, (byte)row); /* get index of variable */
                    if (nMpIdx >= 0 && nMpIdx < pDefaultMod.getAnzMP())
                    {
                        name = pDefaultMod.getDescrText(nMpIdx, (int) Parameters.DMTEXT_ENGLISCH);
                    }
                }
            }

            return name;
        }

        /// <summary>
        /// Returns the subset number at position idx among the flags last set by
        /// Iec103GetSubSetsNum, counting only set flags. For example, with flags 1 and 2 set, idx 0
        /// gives subset 2 and idx 1 gives subset 3. idx 2 sets -1 and returns -3.
        /// </summary>
        public static unsafe int Iec103GetSubSet(int idx, int* subSet)
        {
            if ((idx < 0) || (idx >= Parameters.MAXPARSUBSETS))
            {
                *subSet = -1;
                return (int) -3; /* invalid argument */
            }

            int nSubSetIdx;
            int nPos = 0;
            for (nSubSetIdx = 0; nSubSetIdx < Parameters.MAXPARSUBSETS; nSubSetIdx++)
            {
                if (m_bSubSet[nSubSetIdx])
                {
                    if (nPos == idx)
                    {
                        *subSet = nSubSetIdx + 1; /* subset idx found */
                        return 0;
                    }

                    nPos++;
                }
            }

            *subSet = -1; /* indicate error */
            return (int) -3; /* invalid index was given */
        }

        /// <summary>
        /// Copies every record of subset wSource to the record of subset wTarget that has the same
        /// getParameterSubsetIndex. Logic tables are copied with copyLogicSettingValues and other
        /// records by raw value. Returns -3 when either number is outside 1..MAXPARSUBSETS or when
        /// any source record has no target; copies already made stay in place.
        /// </summary>
        public static int Iec103SubSetCopy(int fileId, int wSource, int wTarget)
        {
            int i, d, nTargetIdx, nOccuredErrors, tmp;

            if (!iec103_initialized)
            {
                return (int)Iec103ReturnType_t.Iec103RETURNTYPE_LIB_NOT_INITIALIZED;
            }

            Iec103FileDesc f = theMapper.getValue(fileId);
            if (null == f)
            {
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FILEID;
            }

            // Clears the flags shared with Iec103GetSubSet, so Iec103GetSubSetsNum must run again
            // before Iec103GetSubSet finds any subset.
            for (i = 0; i < Parameters.MAXPARSUBSETS; i++)
            {
                m_bSubSet[i] = false; /* no subsets found yet */
            }

            P6DMOD pDefaultMod = f.doc.GetDataModel();

            if ((wSource < 1) || (wSource > Parameters.MAXPARSUBSETS) ||
                (wTarget < 1) || (wTarget > Parameters.MAXPARSUBSETS))
            {
                return (int) -3; /* invalid argument */
            }

            d = -1;
            nOccuredErrors = 0;
            for (i = 0; i < pDefaultMod.getAnzMP(); i++)
            {
                if (pDefaultMod.getSondNr(i) == wSource)
                {
                    // Each search starts just after the previous hit. After a miss, d is -1, so
                    // the next search starts at 0.
                    d = FindTargetMP(pDefaultMod, wTarget, //Parameter in Sonderklasse finden
                        pDefaultMod.getParameterSubsetIndex(i), d + 1);
                    if (d >= 0) //Zielspeicherplatz einsetzen
                    {
                        if (pDefaultMod.getDPTyp(i) == DTYP.LOGIKTAB ||
                            pDefaultMod.getDPTyp(i) == DTYP.LOGIKTAB_ODER ||
                            pDefaultMod.getDPTyp(i) == DTYP.LOGIKTAB_MAUSN)
                        {
                            pDefaultMod.copyLogicSettingValues(i, d);
                        }
                        else
                        {
                            tmp = pDefaultMod.getValue(i);
                            pDefaultMod.setValue(d, tmp);
                        }
                    }
                    else
                    {
                        nOccuredErrors++;
                    }
                }
            }

            return nOccuredErrors != 0 
                ? -3 
                : ((int)0);
        }

        /// <summary>
        /// Finds the first record from nStartIndex onward with the given subset number and subset
        /// index, then wraps to the records before nStartIndex; returns -1 when none matches. For
        /// example, start 10 with the only match at 4 scans 10 to the end, then 0 to 4.
        /// </summary>
        public static int FindTargetMP(P6DMOD pDMod, int wSubsetNr, ushort wSubsetIndex, int nStartIndex)
        {
            int nIndex;
            /* Durchsuche Parameterspeicher nach der Sonderklasse und Parameter in der Sonderklasse */
            if (nStartIndex < 0)
            {
                nStartIndex = 0;
            }

            for (nIndex = nStartIndex; nIndex < pDMod.getAnzMP(); nIndex++)
            {
                if (wSubsetNr == pDMod.getSondNr(nIndex) &&
                    wSubsetIndex == pDMod.getParameterSubsetIndex(nIndex))
                {
                    return nIndex;
                }
            }

            for (nIndex = 0; nIndex < nStartIndex; nIndex++)
            {
                if (wSubsetNr == pDMod.getSondNr(nIndex) &&
                    wSubsetIndex == pDMod.getParameterSubsetIndex(nIndex))
                {
                    return nIndex;
                }
            }

            return -1;
        }

        /// <summary>
        /// Runs the same tests in the same order as Iec103GetSettingValueStruct, so the reported
        /// type matches the struct that call builds. ANALOGEVENT is reported as DP_ANALOG.
        /// </summary>
        public static Iec103Value_t Iec103GetSettingType(Iec103SettingIdByDotNet settingId)
        {
            SR.P6DMOD model = settingId.model;
            uint recNum = settingId.recNum;
            if (model.isMPDate(recNum))
            {
                return Iec103Value_t.Iec103VALUE_MP_DATE;
            }
            else if (model.isMPTime(recNum))
            {
                return Iec103Value_t.Iec103VALUE_MP_TIME;
            }
            else if (700 == model.getSondNr((int) recNum))
            {
                return Iec103Value_t.Iec103VALUE_MP_IPADDR;
            }

            // MP-Datentyp
            switch (model.getDPTyp((int) recNum))
            {
                case DTYP.ANALOG:
                case DTYP.ANALOGEVENT:
                    return Iec103Value_t.Iec103VALUE_DP_ANALOG;
                case DTYP.AUSWAHLTAB:
                case DTYP.AUSWAHLTAB_EVENT:
                    return Iec103Value_t.Iec103VALUE_DP_SELECTIONTAB;
                case DTYP.KONFIGTAB:
                    return Iec103Value_t.Iec103VALUE_DP_CONFIGTAB;
                case DTYP.LOGIKTAB:
                    return Iec103Value_t.Iec103VALUE_DP_LOGIC;
                case DTYP.LOGIKTAB_ODER:
                    return Iec103Value_t.Iec103VALUE_DP_LOGIC_OR;
                case DTYP.LOGIKTAB_MAUSN:
                    return Iec103Value_t.Iec103VALUE_DP_LOGIC_DNP;
                case DTYP.RESET:
                    return Iec103Value_t.Iec103VALUE_DP_RESET;
                case DTYP.BIT_STREAM:
                    return Iec103Value_t.Iec103VALUE_DP_BITSTREAM;
                case DTYP.TEXT:
                    return Iec103Value_t.Iec103VALUE_DP_TEXT;
                default:
                    return Iec103Value_t.Iec103VALUE_UNKNOWN;
            }
        }

        /// <summary>
        /// Removes the id from the registry before releasing the descriptor, so every later call
        /// treats the id as unknown.
        /// </summary>
        public static int Iec103ReleaseData(int lFileId)
        {
            if (!iec103_initialized)
            {
                return (int) Iec103FileReturn_t.Iec103FILERETURN_LIB_NOT_INITIALIZED;
            }

            Iec103FileDesc f = theMapper.getValue(lFileId);
            if (null == f)
            {
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FILEID;
            }

            theMapper.RemoveValue(lFileId);

            f.ReleaseResources();
            f = null;

            return ((int) Iec103FileReturn_t.Iec103FILERETURN_SUCCESS);
        }

        /// <summary>
        /// Delegates the settings dump to the descriptor. Returns -1 before init and UNKNOWN_FILEID
        /// for an unknown id.
        /// </summary>
        public static int Iec103Dump(int lFileId, string strFileName, string userNotes)
        {
            if (!iec103_initialized)
            {
                return (int) -1;
            }

            Iec103FileDesc f = theMapper.getValue(lFileId);
            if (null == f)
            {
                return (int) Iec103FileReturn_t.Iec103FILERETURN_UNKNOWN_FILEID;
            }

            return f.DumpSettings(lFileId, strFileName, userNotes);
        }

        /// <summary>
        /// Returns the document's PSL bytes, or null before init or for an unknown id.
        /// </summary>
        public static byte[] Iec103LoadPSL(int fileId)
        {
            if (!iec103_initialized)
            {
                return null;
            }

            Iec103FileDesc oFile = theMapper.getValue(fileId);
            if (null == oFile)
            {
                return null;
            }

            return oFile.doc.LoadPSL();
        }

        /// <summary>
        /// Stores PSL bytes in the document. Returns false before init, for an unknown id, or when
        /// the document's SavePSL returns false.
        /// </summary>
        public static bool Iec103SavePSL(int fileId, byte[] arr)
        {
            if (!iec103_initialized)
            {
                return false;
            }

            Iec103FileDesc oFile = theMapper.getValue(fileId);
            if (null == oFile)
            {
                return false;
            }

            return oFile.doc.SavePSL(arr);
        }
    }
}
