using System;
using System.Diagnostics;
using System.IO;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.File.Iec103
{
    /// <summary>
    /// The settings file work of AIec103File through the native IEC 103 bridge: create, read and
    /// write the file, read it from and send it to the device, and build its settings tree. The
    /// ...ByBridge members are the steps AIec103FileByDotNet replaces for offline files.
    /// </summary>
    public partial class AIec103File
    {
        private const int MaxPathLength = 260;

        /// <summary>
        /// A settings group as the bridge describes it (Iec103GroupDesc).
        /// </summary>
        private unsafe struct GroupDesc
        {
            public uint id;
            public uint parentId;
            public fixed sbyte name[21];
            public uint settingCount;
        }

        /// <summary>
        /// The groups of a file as the bridge lists them (Iec103GroupDescList).
        /// </summary>
        private unsafe struct GroupDescList
        {
            public uint count;
            public GroupDesc** groups;
        }

        /// <summary>
        /// The data model directory the bridge was initialized with; empty when it cannot be read.
        /// </summary>
        public static unsafe string GetDataModelDir()
        {
            sbyte* buffer = stackalloc sbyte[MaxPathLength + 1];
            buffer[0] = 0;
            try
            {
                AIec103FileDll.Iec103GetDataModelDir(buffer, MaxPathLength);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::GetDataModelDir(): " + ex.Message);
            }
            return new string(buffer);
        }

        /// <summary>
        /// The log file of the bridge; empty when it cannot be read.
        /// </summary>
        public static unsafe string GetLogFileName()
        {
            sbyte* buffer = stackalloc sbyte[MaxPathLength + 1];
            buffer[0] = 0;
            try
            {
                AIec103FileDll.Iec103GetLogFileName(buffer, MaxPathLength);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::GetLogFileName(): " + ex.Message);
            }
            return new string(buffer);
        }

        /// <summary>
        /// The log directory of the bridge; empty when it cannot be read.
        /// </summary>
        public static unsafe string GetLogDir()
        {
            sbyte* buffer = stackalloc sbyte[MaxPathLength + 1];
            buffer[0] = 0;
            try
            {
                AIec103FileDll.Iec103GetLogDir(buffer, MaxPathLength);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::GetLogDir(): " + ex.Message);
            }
            return new string(buffer);
        }

        /// <summary>
        /// The model id a settings file names in its header; empty when it names none.
        /// </summary>
        public static unsafe string GetModelIdFromFileHeader(string filePath)
        {
            sbyte* buffer = stackalloc sbyte[MaxPathLength + 1];
            buffer[0] = 0;
            sbyte* pcFilePath = Module1.ToAnsiString(filePath);
            try
            {
                AIec103FileDll.Iec103GetModelIdFromFileHeader(pcFilePath, buffer);
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::GetModelIdFromFileHeader(): " + ex.Message);
            }
            finally
            {
                Module1.FreeAnsiString(pcFilePath);
            }
            return new string(buffer);
        }

        /// <summary>
        /// A new file of the data model of Type, Model and Language, with its settings tree. The
        /// external data model path, when set, is handed to the bridge first.
        /// </summary>
        public override unsafe int Create()
        {
            ReleaseDescriptor();

            sbyte* pcType = Module1.ToAnsiString(Type);
            sbyte* pcModel = Module1.ToAnsiString(Model);
            sbyte* pcLanguage = Module1.ToAnsiString(Language);
            sbyte* pcDataModel = string.IsNullOrEmpty(externalDatamodelPath) ? null : Module1.ToAnsiString(externalDatamodelPath);
            int iFileId = -1;
            try
            {
                AIec103FileDll.Iec103SetExternalDatamodelPath(pcDataModel);
                fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
                {
                    iFileId = AIec103FileDll.Iec103NewFile2C(pcType, pcModel, pcLanguage, pProgress, pCancel);
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Create(): " + ex.Message);
                return (int)AIec103File.Error.LibraryNotInitialized;
            }
            finally
            {
                Module1.FreeAnsiString(pcType);
                Module1.FreeAnsiString(pcModel);
                Module1.FreeAnsiString(pcLanguage);
                Module1.FreeAnsiString(pcDataModel);
            }

            if (iFileId <= 0)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Create(): Iec103NewFile2C() failed [" + iFileId + "].");
                return (int)AIec103File.Error.InitializationFailed;
            }

            FileId = iFileId;
            return (0 == CreateStructure()) ? 0 : (int)AIec103File.Error.OperationFailed;
        }

        /// <summary>
        /// Loads the file FilePath\FileName: with the external data model when one is set, else
        /// in the language chosen by SetLanguage when it names a country, else as saved.
        /// </summary>
        public override unsafe int Read()
        {
            ReleaseDescriptor();

            string strFile = Path.Combine(FilePath, FileName);
            IEC103DotNetDriver.Bridge.ProgressPtr progress = new IEC103DotNetDriver.Bridge.ProgressPtr();
            IEC103DotNetDriver.Bridge.CancelPtr cancel = new IEC103DotNetDriver.Bridge.CancelPtr();
            sbyte* pcFileName = Module1.ToAnsiString(strFile);
            sbyte* pcDataModel = string.IsNullOrEmpty(externalDatamodelPath) ? null : Module1.ToAnsiString(externalDatamodelPath);
            int iFileId = -1;
            try
            {
                if (pcDataModel != null)
                {
                    iFileId = LoadFileCByBridgeForceDM(pcFileName, progress, cancel, pcDataModel);
                }
                else if (m_iFileCountryCode > 0)
                {
                    iFileId = LoadFileCByBridgeForceLang(pcFileName, progress, cancel, m_iFileCountryCode);
                }
                else
                {
                    iFileId = LoadFileByBridge(pcFileName, progress, cancel);
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Read(): " + ex.Message);
                return (int)AIec103File.Error.LibraryNotInitialized;
            }
            finally
            {
                Module1.FreeAnsiString(pcFileName);
                Module1.FreeAnsiString(pcDataModel);
            }

            if (iFileId <= 0)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Read(): loading '" + strFile + "' failed [" + iFileId + "].");
                return (int)AIec103File.Error.OperationFailed;
            }

            FileId = iFileId;
            if (m_iFileLanguage >= 0)
            {
                Iec103SetLanguageByBridge(m_iFileLanguage);
            }
            return (0 == CreateStructure()) ? 0 : (int)AIec103File.Error.OperationFailed;
        }

        /// <summary>
        /// Stores the header description, saves the file to FilePath\FileName and writes the
        /// settings descriptions beside it.
        /// </summary>
        public override unsafe int Write()
        {
            if (!IsOpened())
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Write(): File is not opened.");
                return (int)AIec103File.Error.FileNotOpened;
            }

            int iResult = FileHeaderDescriptionStore();
            if (0 != iResult)
            {
                return iResult;
            }

            sbyte* pcFileName = Module1.ToAnsiString(Path.Combine(FilePath, FileName));
            try
            {
                iResult = SaveFileByBridge(FileId, pcFileName, new IEC103DotNetDriver.Bridge.ProgressPtr(), new IEC103DotNetDriver.Bridge.CancelPtr());
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Write(): " + ex.Message);
                return (int)AIec103File.Error.OperationFailed;
            }
            finally
            {
                Module1.FreeAnsiString(pcFileName);
            }

            if (0 != iResult)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Write(): saving failed [" + iResult + "].");
                return (int)AIec103File.Error.OperationFailed;
            }
            return SettingsDescriptionsBuild();
        }

        /// <summary>
        /// Reads all settings from the device into the file (a new file of the model when none is
        /// open) and warns when the device's data model is dated otherwise than the file's.
        /// </summary>
        public override unsafe int Download()
        {
            if (!IsOpened())
            {
                int iCreated = Create();
                if (0 != iCreated)
                {
                    return iCreated;
                }
            }

            SetTelegramDirectory();
            int iResult = -1;
            try
            {
                fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
                {
                    iResult = AIec103FileDll.Iec103ReadOnlineFullC(FileId, pProgress, pCancel);
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Download(): " + ex.Message);
            }
            if (0 != iResult)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Download(): Iec103ReadOnlineFullC() failed [" + iResult + "].");
                return (int)AIec103File.Error.OperationFailed;
            }

            CheckDataModelDate();
            return 0;
        }

        /// <summary>
        /// Sends the settings of the file to the device (all of them when TransmitAllSetting is
        /// set); a file not opened yet is read from disk first.
        /// </summary>
        public override unsafe int Upload()
        {
            if (!IsOpened())
            {
                int iRead = Read();
                if (0 != iRead)
                {
                    return iRead;
                }
            }

            SetTelegramDirectory();
            int iResult = -1;
            try
            {
                fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
                {
                    iResult = AIec103FileDll.Iec103WriteOnlineC(FileId, pProgress, pCancel, m_bTransmitAllSettings);
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Upload(): " + ex.Message);
            }
            if (0 != iResult)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::Upload(): Iec103WriteOnlineC() failed [" + iResult + "].");
                return (int)AIec103File.Error.OperationFailed;
            }
            return 0;
        }

        /// <summary>
        /// Reads the user comment of the file into the header description.
        /// </summary>
        protected override unsafe int FileHeaderDescriptionLoad()
        {
            if (!IsOpened())
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::FileHeaderDescriptionLoad(): File is not opened.");
                return -1;
            }

            sbyte* pcComment = null;
            int iResult = GetUserComment(FileId, &pcComment);
            if (0 != iResult)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::FileHeaderDescriptionLoad(): Iec103GetUserComment() failed [" + iResult + "].");
                return -2;
            }
            UserHeaderDescription = (pcComment == null) ? string.Empty : new string(pcComment);
            return 0;
        }

        /// <summary>
        /// Refreshes the design version information from the device.
        /// </summary>
        public virtual unsafe int UpdateOnlineDVInformation()
        {
            fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
            {
                return AIec103FileDll.Iec103UpdateOnlineDVInformation(pProgress, pCancel);
            }
        }

        /// <summary>
        /// Reads the design version information from the device and logs it to the output path.
        /// </summary>
        public virtual unsafe int LogOnlineDVInformation(string strOutputPath, string strStudioVersion)
        {
            sbyte* pcOutputPath = Module1.ToAnsiString(strOutputPath);
            sbyte* pcStudioVersion = Module1.ToAnsiString(strStudioVersion);
            try
            {
                fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
                {
                    return AIec103FileDll.Iec103LogOnlineDVInformation(pProgress, pCancel, pcOutputPath, pcStudioVersion);
                }
            }
            finally
            {
                Module1.FreeAnsiString(pcOutputPath);
                Module1.FreeAnsiString(pcStudioVersion);
            }
        }

        protected virtual unsafe int SaveFileByBridge(int fileId, sbyte* filePath, IEC103DotNetDriver.Bridge.ProgressPtr progress, IEC103DotNetDriver.Bridge.CancelPtr cancel)
        {
            fixed (int* pProgress = &progress.m_iProgress, pCancel = &cancel.m_iCancel)
            {
                return AIec103FileDll.Iec103SaveFileC(fileId, filePath, pProgress, pCancel);
            }
        }

        protected virtual unsafe int LoadFileByBridge(sbyte* pFileName, IEC103DotNetDriver.Bridge.ProgressPtr progress, IEC103DotNetDriver.Bridge.CancelPtr cancel)
        {
            fixed (int* pProgress = &progress.m_iProgress, pCancel = &cancel.m_iCancel)
            {
                return AIec103FileDll.Iec103LoadFileC(pFileName, pProgress, pCancel);
            }
        }

        protected virtual unsafe int LoadFileCByBridgeForceDM(sbyte* pFileName, IEC103DotNetDriver.Bridge.ProgressPtr progress, IEC103DotNetDriver.Bridge.CancelPtr cancel, sbyte* pDataModelPath)
        {
            fixed (int* pProgress = &progress.m_iProgress, pCancel = &cancel.m_iCancel)
            {
                return AIec103FileDll.Iec103LoadFileCForceDM(pFileName, pProgress, pCancel, pDataModelPath);
            }
        }

        protected virtual unsafe int LoadFileCByBridgeForceLang(sbyte* pFileName, IEC103DotNetDriver.Bridge.ProgressPtr progress, IEC103DotNetDriver.Bridge.CancelPtr cancel, int countryCode)
        {
            fixed (int* pProgress = &progress.m_iProgress, pCancel = &cancel.m_iCancel)
            {
                return AIec103FileDll.Iec103LoadFileCForceLang(pFileName, pProgress, pCancel, countryCode);
            }
        }

        /// <summary>
        /// Builds the settings tree from the bridge's groups: a group that is its own parent is
        /// the root, every other group hangs under its parent, listed before it.
        /// </summary>
        protected virtual unsafe int CreateStructureByBridge()
        {
            GroupDescList* pGroups = null;
            int iResult = AIec103FileDll.Iec103GetGroups(FileId, (Iec103GroupDescList**)&pGroups);
            if (0 != iResult || pGroups == null)
            {
                Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::CreateStructureByBridge(): Iec103GetGroups() failed. Error: " + iResult);
                return -1;
            }

            AIec103GroupsLined groupsLined = new AIec103GroupsLined();
            for (uint i = 0; i < pGroups->count; i++)
            {
                GroupDesc* pGroup = pGroups->groups[i];
                AIec103SettingsGroup group = new AIec103SettingsGroup(new string(pGroup->name), FileId, (int)pGroup->id, 0);
                for (uint j = 0; j < pGroup->settingCount; j++)
                {
                    Iec103SettingId* pSettingId = null;
                    iResult = AIec103FileDll.Iec103GetSettingId(FileId, pGroup->id, j, &pSettingId);
                    if (0 == iResult)
                    {
                        AIec103Setting setting = new AIec103Setting(FileId, (int)pGroup->id, 0, (int)j, pSettingId);
                        setting.Parent = group;
                        group.AddChild(setting);
                    }
                    else
                    {
                        Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103File::CreateStructureByBridge(): Iec103GetSettingId() failed: " + iResult);
                    }
                }

                if (pGroup->id == pGroup->parentId)
                {
                    m_pSettings = group;
                }
                else
                {
                    AIec103SettingsGroup parent = groupsLined[(int)pGroup->parentId] as AIec103SettingsGroup;
                    group.Parent = parent;
                    parent.AddChild(group);
                }
                groupsLined.Add(group);
            }
            groupsLined.Clear();

            int generatedId = 0;
            GenerateIdForStructure(m_pSettings, ref generatedId);
            FileHeaderDescriptionLoad();
            SettingsDescriptionsParse();
            return 0;
        }

        /// <summary>
        /// Reads the selected settings of the file from the device.
        /// </summary>
        protected virtual unsafe int ReadOnlineSelectedSettings()
        {
            fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
            {
                return AIec103FileDll.Iec103ReadOnlineSelectedSettingsC(FileId, pProgress, pCancel);
            }
        }

        private unsafe void SetTelegramDirectory()
        {
            if (string.IsNullOrEmpty(m_telegramDirectory))
            {
                return;
            }
            sbyte* pcDirectory = Module1.ToAnsiString(m_telegramDirectory);
            try
            {
                AIec103FileDll.Iec103SetTelegramDirectory(pcDirectory);
            }
            finally
            {
                Module1.FreeAnsiString(pcDirectory);
            }
        }

        /// <summary>
        /// Compares the data model date the device reports with the one of the file's data model
        /// and tells the user when they differ.
        /// </summary>
        private unsafe void CheckDataModelDate()
        {
            sbyte* pcDeviceDate = stackalloc sbyte[MaxPathLength + 1];
            sbyte* pcFileDate = stackalloc sbyte[MaxPathLength + 1];
            pcDeviceDate[0] = 0;
            pcFileDate[0] = 0;
            string strDataModel = GetDataModelFullName(Type, Model, Language);
            sbyte* pcDataModel = Module1.ToAnsiString(Path.GetFileName(strDataModel));
            sbyte* pcExternalPath = string.IsNullOrEmpty(externalDatamodelPath) ? null : Module1.ToAnsiString(externalDatamodelPath);
            try
            {
                if (0 != AIec103FileDll.Iec103GetDeviceDModDate(pcDeviceDate)
                    || 0 != AIec103FileDll.Iec103GetDataModelDate(pcExternalPath, pcDataModel, pcFileDate))
                {
                    return;
                }
            }
            finally
            {
                Module1.FreeAnsiString(pcDataModel);
                Module1.FreeAnsiString(pcExternalPath);
            }

            string strDeviceDate = new string(pcDeviceDate);
            string strFileDate = new string(pcFileDate);
            if (!string.IsNullOrEmpty(strDeviceDate) && !string.IsNullOrEmpty(strFileDate) && strDeviceDate != strFileDate)
            {
                Studio.Logger.EventLogger.Instance.WriteWarning(PrepareMessage(strDeviceDate, strFileDate, false));
            }
        }
    }
}
