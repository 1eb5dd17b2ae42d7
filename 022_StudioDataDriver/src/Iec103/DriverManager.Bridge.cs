using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using Studio.Data.Driver.File.Iec103;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.Data.Driver.IEC103DllWrapper;

namespace Studio.Data.Driver.Iec103
{
    /// <summary>
    /// The start of the two IEC 103 bridges (the .NET one for offline files, the native one for
    /// the device), the data model directory and the folders of a regular device port.
    /// </summary>
    public partial class DriverManager
    {
        /// <summary>
        /// The main window handle Initialize was given; ReInitialize starts the bridges with it
        /// again.
        /// </summary>
        private ValueType m_windowHandle;

        /// <summary>
        /// Starts the .NET bridge, which finds the data model and log directories in the
        /// registry, then the native bridge on the same directories.
        /// </summary>
        private unsafe bool InitIEC103Bridge(ValueType windowHandle)
        {
            m_windowHandle = windowHandle;
            int result;
            try
            {
                result = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.SetDataModelsPath(windowHandle);
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                return false;
            }
            if (result != 0)
            {
                EventLogger.Instance.WriteError("Iec103 .NET bridge initialization failed [" + result + "].");
                return false;
            }

            string strDMDir = IEC103DotNetDriver.Bridge.AIec103DotNetFileDll.Iec103GetDataModelDir();
            object objLogDir = null;
            new IEC103DotNetDriver.Utils.SeRegistry().GetValueExt(@"PSL Editor (Px30)\Directories", "LogDir", string.Empty, ref objLogDir);
            string strLogDir = Environment.ExpandEnvironmentVariables((objLogDir as string) ?? string.Empty);
            string strProgDir = AppDomain.CurrentDomain.BaseDirectory;
            string strWorkDir = Path.GetTempPath();

            sbyte* pcDMDir = Module1.ToAnsiString(strDMDir);
            sbyte* pcProgDir = Module1.ToAnsiString(strProgDir);
            sbyte* pcLogDir = Module1.ToAnsiString(strLogDir);
            sbyte* pcDataDir = Module1.ToAnsiString(Path.GetDirectoryName(strDMDir.TrimEnd('\\', '/')));
            sbyte* pcWorkDir = Module1.ToAnsiString(strWorkDir);
            sbyte* pcLanguage = Module1.ToAnsiString("English");
            void* pWindow = (windowHandle is IntPtr) ? ((IntPtr)windowHandle).ToPointer() : null;
            try
            {
                result = AIec103FileDll.Iec103Init(pcDMDir, pcProgDir, pcLogDir, pcDataDir, pcProgDir, pcWorkDir, pcLanguage, pcLanguage, pWindow);
                if (result == 0)
                {
                    result = AIec103FileDll.Iec103InitCSFacade();
                }
            }
            catch (Exception ex)
            {
                EventLogger.Instance.WriteException(ex);
                return false;
            }
            finally
            {
                Module1.FreeAnsiString(pcDMDir);
                Module1.FreeAnsiString(pcProgDir);
                Module1.FreeAnsiString(pcLogDir);
                Module1.FreeAnsiString(pcDataDir);
                Module1.FreeAnsiString(pcWorkDir);
                Module1.FreeAnsiString(pcLanguage);
            }
            if (result != 0)
            {
                EventLogger.Instance.WriteError("Iec103Bridge initialization failed [" + result + "].");
                return false;
            }

            m_bIec103BridgeState = true;
            SetUILanguage();
            return true;
        }

        /// <summary>
        /// Starts the bridges again (after the storage directory changed), when they run.
        /// </summary>
        public virtual void ReInitialize()
        {
            if (m_bIec103BridgeState)
            {
                ShutDownIEC103Bridge();
                InitIEC103Bridge(m_windowHandle);
            }
        }

        /// <summary>
        /// IEC 103 files take no ICD template.
        /// </summary>
        public virtual object CreateFile(string path, DataDevice device, FileFolderEnum type, string icdTemplatePath)
        {
            return CreateFile(path, device, type);
        }

        private string GetDMDir()
        {
            return AIec103File.GetDataModelDir();
        }

        /// <summary>
        /// Settings (the device type's own extension and *.xml) on every port; BTC, menu,
        /// disturbance record, log and readout folders on the ports of real devices. Folder
        /// types the port already holds are not added again.
        /// </summary>
        private ReadOnlyCollection<DataFileFolder> PrepareDevicePortFoldersForRegularDevice(DataDevicePort port)
        {
            DataDevice device = port.Parent as DataDevice;
            List<int> existingTypes = new List<int>();
            if (null != port.Elements)
            {
                foreach (IElement e in port.Elements)
                {
                    DataFileFolder existingFolder = e as DataFileFolder;
                    if (null != existingFolder)
                    {
                        existingTypes.Add(existingFolder.FolderTypeId);
                    }
                }
            }

            List<DataFileFolder> folders = new List<DataFileFolder>();
            if (false == existingTypes.Contains((int)FileFolderEnum.Setting))
            {
                string filter = "*.xml";
                string file = GetSpecyficSettingsExtension(device.Type);
                if (false == String.IsNullOrEmpty(file))
                {
                    filter = String.Format("{0};{1}", file, filter);
                }
                folders.Add(new DataFileFolder(-1L, (int)FileFolderEnum.Setting, String.Empty, String.Empty, String.Empty, filter, port));
            }

            if (device.IsTemplate)
            {
                return folders.AsReadOnly();
            }

            AddFolder(folders, existingTypes, FileFolderEnum.BTC, "*.btc", port);
            AddFolder(folders, existingTypes, FileFolderEnum.Menu, "*.*", port);
            AddFolder(folders, existingTypes, FileFolderEnum.DisturbanceRecord, "*.cfg", port);
            AddFolder(folders, existingTypes, FileFolderEnum.Log, "*.txt", port);
            AddFolder(folders, existingTypes, FileFolderEnum.Readout, "*.*", port);
            return folders.AsReadOnly();
        }

        private static void AddFolder(List<DataFileFolder> folders, List<int> existingTypes, FileFolderEnum type, string filter, DataDevicePort port)
        {
            if (false == existingTypes.Contains((int)type))
            {
                folders.Add(new DataFileFolder(-1L, (int)type, String.Empty, String.Empty, String.Empty, filter, port));
            }
        }
    }
}
