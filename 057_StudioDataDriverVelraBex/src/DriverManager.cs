using System;
using System.Collections.Generic;
using System.Diagnostics;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Library.Device.Command;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using System.Collections.ObjectModel;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.VelraBex
{
    public class DriverManager : IDriverManager
    {
        #region Fields

        /// <summary>
        /// Lazily created by GetInstance; the check-then-assign there has no lock, so two threads
        /// racing on first use could each build an instance.
        /// </summary>
        private static DriverManager mDriverInstance = null;

        /// <summary>
        /// List of features that this proxy supports.
        /// </summary>
        private readonly List<int> mFeaturesList;

        #endregion

        #region Methods

        /// <summary>
        /// Returns the one shared manager, creating it on first call; later calls always return
        /// that same object.
        /// </summary>
        public static DriverManager GetInstance()
        {
            if (mDriverInstance == null)
            {
                mDriverInstance = new DriverManager();
            }
            return mDriverInstance;
        }

        /// <summary>
        /// List of protocol types that this manager supports.
        /// </summary>
        private readonly int[] mProtocols = { (int)(ProtocolTypeEnum.M_Socket) };

        /// <summary>
        /// List of proxies that this manager offers.
        /// </summary>
        private readonly List<IElementProxyFactory> mProxiesList;

        /// <summary>
        /// Constructor.
        /// </summary>
        public DriverManager()
        {
            mProxiesList = new List<IElementProxyFactory>();
            // The Ethernet and serial factories are both offered; the studio picks whichever
            // matches the connection element it has.
            mProxiesList.Add(new VelraBexEthernetConnectionProxyFactory());
            mProxiesList.Add(new VelraBexSerialConnectionProxyFactory());
            // Reported unchanged by GetSupportedFeatures for any protocol argument; the order here
            // is the order callers receive.
            mFeaturesList = new List<int>{1,
                                          14,
                                          2,
                                          21 };
        }

        /// <summary>
        /// Gets a bool value to signal whether the driver is working under General or TAS driver.
        /// </summary>
        public bool GeneralDriver
        {
            get { return true; }
        }

        /// <summary>
        /// Gets a bool value to signal whether the driver is initialized or not.
        /// </summary>
        public bool IsBridgeInitialized
        {
            get { return true; }
        }

        /// <summary>
        /// Gets the folder where the data models are located.
        /// Returns an empty string, because the protocol doesn't have ICD support.
        /// </summary>
        public string DataModelDirectory
        {
            get { return string.Empty; }
        }

        /// <summary>
        /// Sets the directory where the driver will work.
        /// </summary>
        public string StorageDirectory
        {
            // Accepted and discarded because the driver keeps no working storage of its own.
            set { }
        }

        /// <summary>
        /// Sets the UI language string for those errors that come from lower levels.
        /// </summary>
        public string UILanguage
        {
            set { }
        }

        /// <summary>
        /// Sets the format for the date reported in event logs.
        /// </summary>
        public string DateFormatInEventLogs
        {
            set { }
        }

        /// <summary>
        /// Gets a bool value to signal whether the driver supports DNP3 protocol or not.
        /// Always false, since this driver
        /// doesn't support DNP3.
        /// </summary>
        public bool IsDNP3Supported
        {
            get { return false; }
        }

        /// <summary>
        /// Gets whether communication with the device should be locked or not.
        /// Due to the nature of the protocol, there is no need to lock the communication.
        /// </summary>
        public bool CommunicationLock
        {
            get { return false; }
            // Ignored, so the getter always reports false whatever a caller sets.
            set {  }
        }

        public int[] ProtocolTypes
        {
            get { return mProtocols; }
        }

        public ReadOnlyCollection<IElementProxyFactory> ProxyFactories
        {
            get { return mProxiesList.AsReadOnly(); }
        }

        public void AnalyzeDeviceFeatures(DataDevice device)
        {
            // Not necessary for this driver because it doesn't scan memory.
        }

        public object CreateFile(string path, DataDevice device, FileFolderEnum type)
        {
            // CreateFile dereferences the device only for the SLD configuration type, so a null
            // device also fails there at run time through the catch.
            Debug.Assert(device != null);

            try
            {
                // Only SLD configuration files can be created; every other folder type falls
                // through and yields null.
                if (type == FileFolderEnum.SldConfiguration)
                {
                    // File.Copy without overwrite throws if the path already exists, so an
                    // existing file is left untouched and null is returned.
                    System.IO.File.Copy(new EProDeviceProxy(device).EProTemplateFilePath, path);

                    return new EProFile();
                }
            }
            catch (Exception)
            {
                // Do not notify the use in case there is an exception, because
                // it has no mean. It would be displayed when you press OK to any dialog
                // that you use to add new file.
            }

            // Null tells the caller no file was created, both for unsupported types and for a
            // failed copy.
            return null;
        }

        public object CreateFile(string path, DataDevice device, FileFolderEnum type, string icdFile)
        {
            // The ICD file is ignored because this driver has no data model support.
            return CreateFile(path, device, type);
        }

        public string[] GetIcdFiles(string path, DataDevice device, FileFolderEnum type)
        {
            return new string[0];
        }

        public AbstractCommandControl GetCommandControl(IConnectionProxy conn)
        {
            return null;
        }

        public string GetDataModelFullName(DataDevice device)
        {
            return string.Empty;
        }

        public string GetDataModelFullNameWithoutScan(DataDevice device)
        {
            return string.Empty;
        }

        public string GetDataModelSupplierName(DataDevice device)
        {
            return string.Empty;
        }

        public AErrorListWrapper GetErrorListWrapper(AErrorListWrapper.ErrorListSource eSource)
        {
            return null;
        }

        public string GetExpectedDataModelFilename(string devicename)
        {
            return string.Empty;
        }

        public object GetFileWrapper(string path, DataDevice device, FileFolderEnum type, bool fileExits)
        {
            // Always wraps the path in an inert EProFile whether or not the file exists; the
            // arguments are not inspected.
            return new EProFile();
        }

        public string GetProtocolName()
        {
            return GetProtocolName((int)ProtocolTypeEnum.M_Socket);
        }

        public string GetProtocolName(int protocol)
        {
            if (protocol == (int)ProtocolTypeEnum.M_Socket)
            {
                // The name is the enum member's own identifier text, not a display label.
                return ProtocolTypeEnum.M_Socket.ToString();
            }
            
            return string.Empty;
        }

        public Data.Driver.File.ARelayTypeCollection GetRelayTypes(int feature)
        {
            // This method is called from the ScanParametersControl just to
            // retrieve the Relay Types Collection. But this protocol doesn't scan
            // the parameters, so this implementation should never be called.
            Debug.Assert(false);
            // Reached only if a scan is attempted; release builds skip the assertion and return
            // null.
            return null;
        }

        /// <summary>
        /// No specific extensions are provided by this driver.
        /// </summary>
        public string[] GetSpecificExtensions(DataDevice device, FileFolderEnum type)
        {
            return null;
        }

        public int[] GetSupportedFeatures(int protocol)
        {
            // Returns a fresh copy each call, so callers cannot alter the stored feature list.
            return mFeaturesList.ToArray();
        }

        public void Initialize(ValueType windowHandle)
        {
            // Nothing needs to be done here.
        }

        public bool IsFeatureSupported(DataFileFolder folder,
                                       bool isTypeSupported,
                                       bool isModelSupported)
        {
            return false;
        }

        public bool IsFileSupported(DataFile file, string filePath)
        {
            return false;
        }

        /// <summary>
        /// Returns only the folders the port still lacks; the port itself is never modified.
        /// </summary>
        public ReadOnlyCollection<DataFileFolder> PrepareDevicePortFolders(DataDevicePort port)
        {
            // This list of file folders must be used if the port doesn't
            // have folders yet.
            DataDevice dataDevice = port.Parent as DataDevice;
            List<int> folderTypes = new List<int>();

            // Null entries are skipped, so a missing folder at that position still counts as
            // absent and is offered again.
            if (port.Elements != null)
            {
                foreach (DataFileFolder dataFolder in port.Elements)
                {
                    if (dataFolder != null)
                    {
                        folderTypes.Add(dataFolder.FolderTypeId);
                    }
                }

            }

            // We shouldn't update port fileFolders because this function can be called from the FormFileAlreadyExists
            // as well and in this case we do not want to generate files automatically.
            List<DataFileFolder> fileFolders = new List<DataFileFolder>();

            if (!folderTypes.Contains((int)FileFolderEnum.SldConfiguration))
            {
                // Id -1 marks a folder not yet stored; the pattern sets which file extension
                // belongs to the folder.
                fileFolders.Add(new DataFileFolder(-1, (int)FileFolderEnum.SldConfiguration, string.Empty, string.Empty, string.Empty, "*.epz", port));
            }

            if (!folderTypes.Contains((int)FileFolderEnum.ComtradeFiles))
            {
                fileFolders.Add(new DataFileFolder(-1, (int)FileFolderEnum.ComtradeFiles, string.Empty, string.Empty, string.Empty, "*.cid", port));
            }

            // Template devices get no General folder; a port without a DataDevice parent is
            // treated as a non-template device.
            if (dataDevice == null || !dataDevice.IsTemplate)
            {
                if (!folderTypes.Contains((int)FileFolderEnum.General))
                {
                    fileFolders.Add(new DataFileFolder(-1, (int)FileFolderEnum.General, string.Empty, string.Empty, string.Empty, "*.cfg", port));
                }
            }

            // TCE folder is not needed for this driver
            return fileFolders.AsReadOnly();
        }

        public void ReInitialize()
        {
            // Nothing needed here.
        }

        public bool SetupConnection(IConnectionParameters connParameters, IntPtr connTunnelHandle)
        {
            // Not needed by this driver.
            return false;
        }

        public void Shutdown()
        {
            // There is nothing that has to be done to shut down this driver properly.
        }

        public ReadOnlyCollection<DataFileFolder> UpdateDevicePortFolders(DataDevicePort port)
        {
            // not needed
            return null;
        }

        #endregion

        #region IDriverManager Members


        void IDriverManager.Initialize(ValueType windowHandle)
        {
            // Explicit interface implementation simply forwards to the public method so both call
            // paths behave alike.
            Initialize(windowHandle);
        }
        #endregion
    }
}
