using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Threading;
using System.Text;

using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library.Device.Command;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.Data.Driver.Iec61850
{
    /// <summary>
    /// Driver manager for Iec61850 driver
    /// </summary>
    public class DriverManager : IDriverManager
    {
        /// <summary>
        /// Protocol identifiers reported through ProtocolTypes and matched in GetSupportedFeatures
        /// and GetProtocolName; they must stay in step with the values callers pass in.
        /// </summary>
        private const int ProtocolCourier = 1;
        private const int ProtocolIec870_5_103 = 3;
        private const int ProtocolIec61850 = 4;
        /// <summary>
        /// Feature identifiers added to both feature lists only once the bridge has initialized.
        /// </summary>
        private const int FeatureBayControl = 9;
        private const int FeatureIecTestMode = 14;

        /// <summary>
        /// Guards creation of the singleton in GetInstance.
        /// </summary>
        private static readonly object mSyncLock = new Object();
        private static DriverManager mDriverInstance = null;
        /// <summary>
        /// These lists are static while the instance is a singleton, so a second constructor call
        /// would add duplicate entries; GetInstance is the only path to the constructor.
        /// </summary>
        private static readonly List<IElementProxyFactory> mProxiesList = new List<IElementProxyFactory>();
        private static readonly List<int> mIec103FeaturesList = new List<int>();
        private static readonly List<int> mCourierFeaturesList = new List<int>();
        private static readonly List<int> mProtocolsList = new List<int>();
        private static string mDateFormatInEventLogs;
        /// <summary>
        /// Driver communication lock
        /// </summary>
        private bool m_bCommunicationLock;
        /// <summary>
        /// True only after SetDataModelsPath has returned 0; every bridge-dependent query checks
        /// this flag first.
        /// </summary>
        private bool m_bIec61850BridgeState;

        /// <summary>
        /// Constructor
        /// </summary>
        private DriverManager()
        {
            // Only filled once per process, because the constructor is private and reached through
            // GetInstance alone.
            m_bCommunicationLock = false;

            // Add proxies
            mProxiesList.Add(new Iec61850DeviceProxyFactory());

            // Add supported protocols
            mProtocolsList.Add(ProtocolCourier);
            // ProtocolIec61850 is not in this list, so ProtocolTypes never reports it even though
            // GetProtocolName has a name for it.
            mProtocolsList.Add(ProtocolIec870_5_103);
        }

        /// <summary>
        /// Initialize the IEC61850 bridge
        /// </summary>
        /// <returns>True if successfully initialized, False otherwise</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        private bool InitIec61850Bridge()
        {
            // Idempotent: once the bridge is up, repeated calls skip SetDataModelsPath.
            if (true == m_bIec61850BridgeState)
            {
                return true;
            }

            int res;
            res = AIec61850Dll.SetDataModelsPath();
            // Any nonzero result counts as failure; the flag stays false, so a later Initialize
            // call will try again.
            if (0 != res)
            {
                Debug.WriteLine("Studio::Data::Driver::Iec61850::DriverManager::InitIec61850Bridge(): AIec61850Dll::SetDataModelsPath() failed: " + res);

                EventLogger.Instance.WriteError("Iec61850Bridge initialization failed.");
                return false;
            }
            m_bIec61850BridgeState = true;

            return true;
        }

        /// <summary>
        /// Shutdown the IEC61850 bridge
        /// </summary>
        private void ShutDownIec61850Bridge()
        {
            if (true == m_bIec61850BridgeState)
            {
                m_bIec61850BridgeState = false;
            }
        }

        /// <summary>
        /// Setup a new Iec61850 connection with the specified parameters
        /// </summary>
        /// <param name="connParameters">The connection parameters</param>
        /// <param name="connTunnelHandle"></param>
        /// <returns>True if successfully setup, False otherwise</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool SetupConnection(IConnectionParameters connParameters, IntPtr connTunnelHandle)
        {
            // Both wrappers must accept the parameters; if the first call fails, the second is not
            // made because && short-circuits.
            if (true == m_bIec61850BridgeState)
            {
                if ((0 == AIec61850Dll.MclWrapper.SetConnectionParameters(connParameters, connTunnelHandle))
                 && (0 == AIec61850Dll.CidWrapper.SetConnectionParameters(connParameters, connTunnelHandle)))
                    return true;
                else
                    return false;
            }

            // Without an initialized bridge, no connection can be set up.
            return false;
        }

        /// <summary>
        /// Returns an instance of the driver
        /// </summary>
        /// <returns></returns>
        public static DriverManager GetInstance()
        {
            // Double-checked locking: the outer test avoids taking the lock once the instance
            // exists, and the inner test stops two threads that both saw null from building two
            // instances.
            if (null == mDriverInstance)
            {
                Monitor.Enter(mSyncLock);
                try
                {
                    if (null == mDriverInstance)
                    {
                        mDriverInstance = new DriverManager();
                    }

                }
                finally
                {
                    // Released in finally so that an exception in the constructor does not leave
                    // the lock held.
                    Monitor.Exit(mSyncLock);
                }
            }
            return mDriverInstance;
        }

        /// <summary>
        /// Initialize the driver with windowHandle
        /// </summary>
        /// <param name="windowHandle"></param>
        public virtual void Initialize(ValueType windowHandle)
        {

            // The PATH change is process-wide and appends on every call, so calling Initialize
            // repeatedly adds the same folder again each time.
            var path = new StringBuilder(Environment.GetEnvironmentVariable("path"));
            if (path.Length > 0 && path[path.Length - 1] != ';')
                path.Append(';');
            // When the variable is unset, the format yields just "\IED Configurator;".
            path.AppendFormat("{0}\\IED Configurator;", Environment.GetEnvironmentVariable("JaldeMexMiCOMS1StudioPath"));
            Environment.SetEnvironmentVariable("path", path.ToString());

            // Cleared before refilling so that repeated Initialize calls do not pile up duplicate
            // features, and so that a failed bridge start leaves both lists empty.
            mIec103FeaturesList.Clear();
            mCourierFeaturesList.Clear();

            // The bridge must start after PATH is extended, because the native calls it makes may
            // depend on the appended folder.
            if (InitIec61850Bridge())
            {
                // The DataModelFile must be installed
                mIec103FeaturesList.Add(FeatureBayControl);
                mIec103FeaturesList.Add(FeatureIecTestMode);

                // The DataModelFile must be installed
                mCourierFeaturesList.Add(FeatureBayControl);
                mCourierFeaturesList.Add(FeatureIecTestMode);
            }
        }

        /// <summary>
        /// Driver Re-initialization
        /// </summary>
        public virtual void ReInitialize()
        {
        }

        /// <summary>
        /// Shutdown the IEC850 bridge
        /// </summary>
        public virtual void Shutdown()
        {
            // Only clears the flag; nothing else is released, so a later Initialize starts the
            // bridge again.
            if (true == m_bIec61850BridgeState)
            {
                m_bIec61850BridgeState = false;
            }
        }

        /// <summary>
        /// Driver initialization is completed or not
        /// </summary>
        public virtual bool IsBridgeInitialized
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return m_bIec61850BridgeState;
            }
        }

        /// <summary>
        /// Driver type
        /// </summary>
        public virtual bool GeneralDriver
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Returns if the Iec61850 bridge is installed on set-up
        /// </summary>
        public bool Iec61850BridgeInitialized
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return m_bIec61850BridgeState;
            }
        }

        /// <summary>
        /// Returns the driver supported proxies
        /// </summary>
        public virtual ReadOnlyCollection<IElementProxyFactory> ProxyFactories
        {
            // A read-only view over the live static list, not a copy.
            get { return mProxiesList.AsReadOnly(); }
        }

        public virtual ARelayTypeCollection GetRelayTypes(int feature)
        {
            return null;
        }

        /// <summary>
        /// Returns the data model directory full path
        /// </summary>
        public virtual string DataModelDirectory
        {
            get { return String.Empty; }
        }

        /// <summary>
        /// Set new storage folder path
        /// </summary>
        public virtual string StorageDirectory
        {
            set { }
        }

        /// <summary>
        /// Set the UI language
        /// </summary>
        public virtual string UILanguage
        {
            set { }
        }

        /// <summary>
        /// Set/Get the Communication lock flag
        /// </summary>
        public virtual bool CommunicationLock
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return m_bCommunicationLock; }
            [param: MarshalAs(UnmanagedType.U1)]
            set { m_bCommunicationLock = value; }
        }

        /// <summary>
        /// Return if DNP3 protcol is supported
        /// </summary>
        public virtual bool IsDNP3Supported
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return false; }
        }

        /// <summary>
        /// Does nothing beyond checking for null and an empty model.
        /// </summary>
        public virtual void AnalyzeDeviceFeatures(DataDevice device)
        {
            if (device != null)
            {
                string strDeviceType = device.Model;

                if (!String.IsNullOrEmpty(strDeviceType))
                {
                }
            }
        }

        /// <summary>
        /// Prepare the user folders for the device port base on driver supported features
        /// </summary>
        /// <param name="port">The parent port</param>
        /// <returns>An array that contains the new device user folders</returns>
        public virtual ReadOnlyCollection<DataFileFolder> PrepareDevicePortFolders(DataDevicePort port)
        {
            List<DataFileFolder> newFolders = new List<DataFileFolder>();
            return newFolders.AsReadOnly();
        }

        /// <summary>
        /// Update the user folders for the device port
        /// </summary>
        /// <param name="port">The parent port</param>
        /// <returns>An array that contains the new device user folders</returns>
        public virtual ReadOnlyCollection<DataFileFolder> UpdateDevicePortFolders(DataDevicePort port)
        {
            return null;
        }

        /// <summary>
        /// Create a new file wrapper
        /// </summary>
        /// <param name="path">The file full path string</param>
        /// <param name="device">The parent device of the file</param>
        /// <param name="type">The type of file wrapper we need to instanciate (common, iec61850, dnp3, ...)</param>
        /// <param name="icdTemplatePath">Create a "to do configuration" file from the specified ICD file path</param>
        /// <returns>The new file wrapper instance</returns>
        public virtual object CreateFile(String path, DataDevice device, FileFolderEnum type, String icdTemplatePath)
        {
            // A null device returns null before icdTemplatePath is read; a null icdTemplatePath,
            // however, throws on the Length access.
            if (device == null)
                return null;

            String strIcdTemplatePath = String.Empty;
            if (icdTemplatePath.Length > 0)
                strIcdTemplatePath = icdTemplatePath;

            // Only MCL and CID types are handled; every other type returns null.
            switch (type)
            {
                case FileFolderEnum.Iec61850Mcl:
                    AIec61850MclFile FileWrapper;
                    // fileExits is false because the file is about to be created and may not exist
                    // yet.
                    FileWrapper = (AIec61850MclFile)this.GetFileWrapper(path, device, FileFolderEnum.Iec61850Mcl, false);
                    if (FileWrapper == null)
                        break;
                    // With no explicit template, one is looked up from the device model; the
                    // software version is only used when a serial is present. When no template is
                    // found, null is returned.
                    if (strIcdTemplatePath == String.Empty)
                    {
                        // Look for a xml template
                        if (String.IsNullOrEmpty(device.Serial))
                            strIcdTemplatePath = FileWrapper.FindTemplateByModel(device.Type, device.Model);
                        else
                            strIcdTemplatePath = FileWrapper.FindTemplateByModel(device.Type, device.Model, device.DeviceMinorSoftwareVersion);

                        if (String.IsNullOrEmpty(strIcdTemplatePath))
                            break;
                    }
                    // A return of 0 means success; on any other value the wrapper is dropped and
                    // null is returned.
                    if (0 == FileWrapper.CreateNewMclFile(strIcdTemplatePath))
                    {
                        return FileWrapper;
                    }
                    break;
                case FileFolderEnum.Iec61850Cid:
                    AIec61850CidFile CidFileWrapper;
                    CidFileWrapper = (AIec61850CidFile)this.GetFileWrapper(path, device, FileFolderEnum.Iec61850Cid, false);
                    if (CidFileWrapper == null)
                        break;
                    if (strIcdTemplatePath == String.Empty)
                    {
                        // Look for a xml template
                        if (String.IsNullOrEmpty(device.Serial))
                            strIcdTemplatePath = CidFileWrapper.FindTemplateByModel(device.Type, device.Model);
                        else
                            strIcdTemplatePath = CidFileWrapper.FindTemplateByModel(device.Type, device.Model, device.DeviceMinorSoftwareVersion);

                        if (String.IsNullOrEmpty(strIcdTemplatePath))
                            break;
                    }
                    // Unlike the MCL case, CID creation also takes the device type.
                    if (0 == CidFileWrapper.CreateNewCidFile(strIcdTemplatePath, device.Type))
                    { 
                        return CidFileWrapper;
                    }
                    break;
                default:
                    break;
            }

            return null;
        }

        /// <summary>
        /// Create a new file wrapper from an existing one (e.g. template for default devices)
        /// </summary>
        /// <param name="path">The file full path string</param>
        /// <param name="device">The parent device of the file</param>
        /// <param name="type">The type of file wrapper we need to instanciate (common, iec61850, dnp3, ...)</param>
        /// <returns>The new file wrapper instance</returns>
        public virtual object CreateFile(String path, DataDevice device, FileFolderEnum type)
        {
            return this.CreateFile(path, device, type, "");
        }

        /// <summary>
        /// Return ICD / IID file list according device model
        /// </summary>
        /// <param name="path">The file full path string</param>
        /// <param name="device">The parent device of the file</param>
        /// <param name="type">The type of file folder</param>
        /// <returns>file list</returns>
        public virtual string[] GetIcdFiles(string path, DataDevice device, FileFolderEnum type)
        {
            // Returns null for a null device or an unhandled type, never an empty array.
            if (device == null)
                return null;

            switch (type)
            {
                case FileFolderEnum.Iec61850Mcl:
                    AIec61850MclFile FileWrapper;
                    FileWrapper = (AIec61850MclFile)this.GetFileWrapper(path, device, FileFolderEnum.Iec61850Mcl, false);
                    if (FileWrapper != null)
                    {
                        return FileWrapper.GetIcdFiles(device.Type, device.Model);
                    }
                    break;
                case FileFolderEnum.Iec61850Cid:
                    AIec61850CidFile CidFileWrapper;
                    CidFileWrapper = (AIec61850CidFile)this.GetFileWrapper(path, device, FileFolderEnum.Iec61850Cid, false);
                    if (CidFileWrapper != null)
                    {
                        return CidFileWrapper.GetIcdFiles(device.Type, device.Model);
                    }
                    break;
                default:
                    break;
            }

            return null;
        }

        /// <summary>
        /// Return a wrapper linked to the specified file
        /// </summary>
        /// <param name="path">The file full path string</param>
        /// <param name="device">The parent device of the file</param>
        /// <param name="type">The type of file wrapper we need to instanciate (common, iec61850, dnp3, ...)</param>
        /// <param name="fileExits">Return an error if the file doesn't exist</param>
        /// <returns>A wrapper linked to the specified file</returns>
        public virtual object GetFileWrapper(String path, DataDevice device, FileFolderEnum type, [MarshalAs(UnmanagedType.U1)] bool fileExits)
        {
            // When fileExits is true, a missing file gives null rather than a wrapper.
            if (fileExits)
            {
                if (System.IO.File.Exists(path) == false) return null;
            }

            switch (type)
            {
                case FileFolderEnum.Iec61850Mcl:
                    AIec61850MclFile ML = new AIec61850MclFile();
                    // The path is split into directory and name; a bare file name gives an empty
                    // directory.
                    ML.FilePath = Path.GetDirectoryName(path);
                    ML.FileName = Path.GetFileName(path);
                    return ML;
                case FileFolderEnum.Iec61850Cid:
                    AIec61850CidFile CID = new AIec61850CidFile();
                    CID.FilePath = Path.GetDirectoryName(path);
                    CID.FileName = Path.GetFileName(path);
                    return CID;
            }
            return null;
        }

        /// <summary>
        /// Return a instance of error list wrapper
        /// </summary>
        /// <returns></returns>
        public virtual AErrorListWrapper GetErrorListWrapper(AErrorListWrapper.ErrorListSource eSource)
        {
            return new AIec61850ErrorListWrapper(eSource);
        }

        /// <summary>
        /// Return a command control instance
        /// </summary>
        /// <param name="conn"></param>
        /// <returns></returns>
        public virtual AbstractCommandControl GetCommandControl(IConnectionProxy conn)
        {
            return null;
        }

        /// <summary>
        /// Set the date format in the eventlogs
        /// </summary>
        public virtual string DateFormatInEventLogs
        {
            set
            {
                mDateFormatInEventLogs = value;
            }
        }

        /// <summary>
        /// Returns the driver supported protocol types
        /// </summary>
        public virtual int[] ProtocolTypes
        {
            get
            {
                return mProtocolsList.ToArray();
            }
        }

        /// <summary>
        /// Returns the supported features according given protocol
        /// </summary>
        /// <param name="protocol">The protocol</param>
        /// <returns>List of supported features</returns>
        public virtual int[] GetSupportedFeatures(int protocol)
        {
            // Returns empty arrays until Initialize succeeds, and null for any protocol other than
            // 103 or Courier, including IEC61850.
            if (protocol == ProtocolIec870_5_103)
                return mIec103FeaturesList.ToArray();
            if (protocol == ProtocolCourier)
                return mCourierFeaturesList.ToArray();
            return null;
        }

        /// <summary>
        /// Returns the driver supported protocol name
        /// </summary>
        /// <returns>The protocol name String</returns>
        public virtual string GetProtocolName()
        {
            return GetProtocolName(ProtocolIec61850);
        }

        /// <summary>
        /// Returns the driver supported protocol name
        /// </summary>
        /// <param name="protocol">The protocol</param>
        /// <returns>The protocol name String</returns>
        public virtual string GetProtocolName(int protocol)
        {
            if (protocol == ProtocolIec870_5_103)
                return "IEC870-5-103";
            if (protocol == ProtocolCourier)
                return "Courier";
            if (protocol == ProtocolIec61850)
                return "IEC61850";

            return String.Empty;
        }

        /// <summary>
        /// Returns the full betw model designator
        /// </summary>
        /// <param name="device">Data device</param>
        /// <returns></returns>
        public virtual string GetDataModelFullName(DataDevice device)
        {
            return String.Empty;
        }


        /// <summary>
        /// Returns the the data model supplier name (OMICRON, BETAWAVE)
        /// </summary>
        /// <param name="device">Data device</param>
        /// <returns></returns>
        public virtual string GetDataModelSupplierName(DataDevice device)
        {
            return String.Empty;
        }

        /// <summary>
        /// Returns the full betw model designator without scanning the network
        /// </summary>
        /// <param name="device">Data device</param>
        /// <returns></returns>
        public virtual string GetDataModelFullNameWithoutScan(DataDevice device)
        {
            return String.Empty;
        }

        /// <summary>
        /// Return if given feature type is supported by driver
        /// </summary>
        /// <param name="folder">Data file folder</param>
        /// <param name="isTypeSupported">true if device type is supported</param>
        /// <param name="isModelSupported">true if drvice model is supported</param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool IsFeatureSupported(DataFileFolder folder, [MarshalAs(UnmanagedType.U1)] bool isTypeSupported,
                                                [MarshalAs(UnmanagedType.U1)] bool isModelSupported)
        {
            // Must be initialized
            if (m_bIec61850BridgeState == false)
                return false;

            // folder is dereferenced unchecked, so a null folder throws once the bridge is up.
            if (folder.FolderTypeId == (int)FileFolderEnum.Iec61850Mcl || folder.FolderTypeId == (int)FileFolderEnum.Iec61850Cid)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Return if the given file is a verified IEC61850 file for its parent device
        /// </summary>
        /// <param name="file">file</param>
        /// <returns></returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool IsFileSupported(DataFile file, string filePath)
        {
            // The device is looked up but never checked for null; a file with no device ancestor
            // throws at the Type access.
            DataDevice parentDevice = file.GetFirstParentByType<DataDevice>() as DataDevice;

            // Must be verified
            bool isFileSupported = false;

            // Also assumes the file has a parent folder; if it has none, this dereference throws.
            switch ((FileFolderEnum)file.GetFirstParentByType<DataFileFolder>().FolderTypeId)
            {
                case FileFolderEnum.Iec61850Mcl:
                    AIec61850MclFile ML;
                    // true is passed so that a missing file counts as not supported instead of
                    // being wrapped.
                    ML = (AIec61850MclFile)this.GetFileWrapper(filePath,
                                         parentDevice, FileFolderEnum.Iec61850Mcl, true);
                    if (ML != null)
                    {
                        isFileSupported = ML.IsTemplateVerified(parentDevice.Type, parentDevice.Model, parentDevice.DeviceMinorSoftwareVersion);
                    }
                    break;
                case FileFolderEnum.Iec61850Cid:
                    AIec61850CidFile CID;
                    CID = (AIec61850CidFile)this.GetFileWrapper(filePath,
                                         parentDevice, FileFolderEnum.Iec61850Cid, true);
                    if (CID != null)
                    {
                        isFileSupported = CID.IsVerified(parentDevice.Type, parentDevice.Model, parentDevice.DeviceMinorSoftwareVersion);
                    }
                    break;
                default:
                    break;
            }

            return isFileSupported;
        }

        /// <summary>
        /// Get specific extensions list if any
        /// </summary>
        /// <param name="device">selected device</param>
        /// <param name="type">The type of file folder</param>
        /// <returns></returns>
        public virtual string[] GetSpecificExtensions(DataDevice device, FileFolderEnum type)
        {
            return null;
        }

        /// <summary>
        /// Gets the expected name for the data model file
        /// </summary>
        /// <param name="devicename">The device name</param>
        /// <returns>The expected data model file name</returns>
        public virtual string GetExpectedDataModelFilename(string devicename)
        {
            return string.Empty;
        }
    }
}
