using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Threading;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Loading, saving, creating and transferring the settings file through the settings bridge,
    /// and the tree of groups, columns and cells built from the loaded file.
    /// </summary>
    public partial class ACourierFile
    {
        public override unsafe int Read()
        {
            if (!IsIntInit())
            {
                return -1;
            }
            ReleaseDescriptor();
            int lFileId;
            try {
                Monitor.Enter(m_oMonitoredObject);
                fixed (char* pFileName = FullFileName)
                fixed (char* pDataModel = m_strDataModel)
                fixed (int* pProgress = &m_iProgress) {
                    lFileId = ACourierFileDll.CFWLoadData(pFileName, pDataModel, pProgress);
                }
            }
            finally {
                Monitor.Exit(m_oMonitoredObject);
            }
            if (lFileId < 0) {
                m_lastError = new string(ACourierFileDll.CFWGetErrorText(lFileId));
                Debug.WriteLine("Studio::Data::Driver::Courier::" + nameof(ACourierFile) + "::" + nameof(Read) + "(): " +
                    "CFWLoadData() failed: " + m_lastError);
                return -1;
            }
            m_lFileId = lFileId;
            CreateStructure();
            FileHeaderDescriptionLoad();
            return 0;
        }

        public override unsafe int Write()
        {
            if (!IsOpened()) {
                return -1;
            }
            FileHeaderDescriptionStore();
            fixed (char* pFileName = FullFileName)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel) {
                return ACourierFileDll.CFWSaveFile(m_lFileId, pFileName, pProgress, pCancel) == 0 ? 0 : -1;
            }
        }

        /// <summary>
        /// A new settings file of the file's model, issue, language and data model.
        /// </summary>
        public override unsafe int Create()
        {
            if (!IsIntInit())
            {
                return -1;
            }
            ReleaseDescriptor();
            int lFileId;
            fixed (char* pModel = Model)
            fixed (char* pIssue = Issue)
            fixed (char* pLanguage = Language)
            fixed (char* pDataModel = m_strDataModel)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel) {
                lFileId = ACourierFileDll.CFWNewData(pModel, pIssue, pLanguage, pDataModel, pProgress, pCancel);
            }
            if (lFileId < 0) {
                return -1;
            }
            m_lFileId = lFileId;
            CreateStructure();
            return 0;
        }

        /// <summary>
        /// Extracts all the settings of the device into the file, then loads it.
        /// </summary>
        public override unsafe int Download()
        {
            int iResult;
            fixed (char* pFileName = FullFileName)
            fixed (char* pDataModel = m_strDataModel)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel) {
                iResult = ACourierFileDll.CFWExtractFullSettings(pFileName, pDataModel, pProgress, pCancel);
            }
            return iResult == 0 ? Read() : -1;
        }

        /// <summary>
        /// Extracts the settings of the file's model from the device into the file, then loads it.
        /// </summary>
        public override unsafe int DownloadFast()
        {
            int iResult;
            fixed (char* pFileName = FullFileName)
            fixed (char* pModel = Model)
            fixed (char* pIssue = Issue)
            fixed (char* pLanguage = Language)
            fixed (char* pDataModel = m_strDataModel)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel) {
                iResult = ACourierFileDll.CFWExtractSettings(pFileName, pModel, pIssue, pLanguage, pDataModel, pProgress, pCancel);
            }
            return iResult == 0 ? Read() : -1;
        }

        /// <summary>
        /// Sends the settings of the file to the device.
        /// </summary>
        public override unsafe int Upload()
        {
            fixed (char* pFileName = FullFileName)
            fixed (char* pDataModel = m_strDataModel)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel) {
                return ACourierFileDll.CFWSendSettings(pFileName, pDataModel, pProgress, pCancel) == 0 ? 0 : -1;
            }
        }

        /// <summary>
        /// Builds the settings tree of the loaded file: its groups, their columns and the cells.
        /// </summary>
        private unsafe void CreateStructure()
        {
            m_pSettings.Clear();
            int count = ACourierFileDll.CFWGetGroupsCount(m_lFileId);
            for (int settingGroupId = 0; settingGroupId < count; settingGroupId++) {
                int nLength = ACourierFileDll.CFWGetGroupNameLen(m_lFileId, settingGroupId);
                char* pName = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * ((uint)Math.Max(nLength, 0) + 1));
                pName[0] = '\0';
                ACourierFileDll.CFWGetGroupName(pName, m_lFileId, settingGroupId);
                ACourierSettingsGroup settingGroup = new ACourierSettingsGroup(new string(pName), m_lFileId, settingGroupId, -1);
                ACourierDll.CourierMemFree(pName);
                AddColumns(settingGroup, settingGroupId);
                m_pSettings.AddChild(settingGroup);
            }
        }

        /// <summary>
        /// Adds one column of a group, with its cells.
        /// </summary>
        private unsafe void AddColumn(ASettingsGroup settingGroup, int settingGroupId, int settingColumnId)
        {
            int nLength = ACourierFileDll.CFWGetColumnNameLen(m_lFileId, settingGroupId, settingColumnId);
            char* pName = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * ((uint)Math.Max(nLength, 0) + 1));
            pName[0] = '\0';
            ACourierFileDll.CFWGetColumnName(pName, m_lFileId, settingGroupId, settingColumnId);
            ACourierSettingsGroup column = new ACourierSettingsGroup(new string(pName), m_lFileId, settingGroupId, settingColumnId);
            ACourierDll.CourierMemFree(pName);
            int cells = ACourierFileDll.CFWGetColumnCellsCount(m_lFileId, settingGroupId, settingColumnId);
            for (int settingCellId = 0; settingCellId < cells; settingCellId++) {
                column.AddChild(new ACourierSetting(m_lFileId, settingGroupId, settingColumnId, settingCellId));
            }
            settingGroup.AddChild(column);
        }

        /// <summary>
        /// Sets the language the bridge shows the settings texts in.
        /// </summary>
        [return: MarshalAs(UnmanagedType.I1)]
        private unsafe bool SetLanguageGlobal(string language)
        {
            char* pName = ACourierFileDll.StringToWchar("Language");
            char* pValue = ACourierFileDll.StringToWchar(language);
            int iResult = ACourierFileDll.CFWSetGlobalOffline(pName, pValue);
            ACourierFileDll.FreeWchar(pName);
            ACourierFileDll.FreeWchar(pValue);
            return iResult == 0;
        }
    }
}
