/*
 * Serves as the driver manager for third-party (user-protocol) devices, answering most
 * IDriverManager calls with fixed values: null, empty strings or arrays, false, or an empty body.
 * Only one instance is built, lazily through GetInstance under a lock. Its private constructor
 * registers a NonMelrovexDeviceProxyFactory in a static list, which ProxyFactories exposes
 * read-only. Protocol naming recognises only the user protocol, which it calls "Third Party".
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using Model = Studio.Data.Model;

using Studio.Data.Library;
using Studio.Data.Driver.File;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library.Device.Command;
using Melrovex.Globalization;


namespace Studio.Data.Driver.NonMelrovex
{
    public class DriverManager : IDriverManager
    {
        private DriverManager()
        {

            // The list is static, so every construction appends another factory; because the
            // constructor is private and only GetInstance calls it, the list ends up holding
            // exactly one factory.
            mProxiesList.Add(new NonMelrovexDeviceProxyFactory());
        }

        /// <summary>
        /// A one-element array left at its default zero value, which no code here writes;
        /// ProtocolTypes hands out this same array instance, not a copy.
        /// </summary>
        private static int[] mProtocols = new int[1];
        private static List<IElementProxyFactory> mProxiesList = new List<IElementProxyFactory>();
        private static DriverManager mDriverInstance = null;
        private static Object mSyncLock = new Object();


        #region IDriverManager Members

        /// <summary>
        /// Double-checked creation: the outer test skips the lock once the instance exists, and the
        /// inner test stops a second thread that passed the outer test from building another
        /// instance.
        /// </summary>
        public static DriverManager GetInstance()
        {
            if (mDriverInstance == null)
            {
                // Enter and Exit sit in try/finally, so the lock is released even if the
                // constructor throws, which leaves the field null for a later retry.
                System.Threading.Monitor.Enter(mSyncLock);
                try
                {
                    if (mDriverInstance == null)
                    {
                        mDriverInstance = new DriverManager();
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(mSyncLock);
                }
            }
            return mDriverInstance;
        }

        /// <summary>
        /// Reads always give false, and the setter discards any assigned value.
        /// </summary>
        public bool CommunicationLock
        {
            get
            {
                return false;
            }
            set
            {
            }
        }


        public string DataModelDirectory
        {
            get { return String.Empty; }
        }

        public bool IsBridgeInitialized
        {
            get { return true; }
        }

        public Boolean GeneralDriver
        {
            get { return true; }
        }

        public Boolean IsDNP3Supported
        {
            get { return false; }
        }

        public Int32[] ProtocolTypes
        {
            get { return mProtocols; }
        }

        /// <summary>
        /// AsReadOnly wraps the live static list, so callers see the registered factories but
        /// cannot add or remove any.
        /// </summary>
        public ReadOnlyCollection<IElementProxyFactory> ProxyFactories
        {
            get { return mProxiesList.AsReadOnly(); }
        }

        /// <summary>
        /// This and the next two setters are write-only and ignore their input, so assigning them
        /// has no effect.
        /// </summary>
        public string UILanguage
        {
            set
            {
            }
        }

        public string DateFormatInEventLogs
        {
            set
            {
            }
        }

        public String StorageDirectory
        {
            set
            {

            }
        }

        public void AnalyzeDeviceFeatures(Model.Configuration.DataDevice device)
        {
        }

        public object CreateFile(string path, Model.Configuration.DataDevice device, Model.Configuration.FileFolderEnum type)
        {
            return null;
        }

        public object CreateFile(string path, Model.Configuration.DataDevice device, Model.Configuration.FileFolderEnum type, string cidFile)
        {
            return null;
        }

        public string[] GetIcdFiles(string path, Model.Configuration.DataDevice device, Model.Configuration.FileFolderEnum type)
        {
            return new string[] { };
        }

        public object GetFileWrapper(string path, Model.Configuration.DataDevice device, Model.Configuration.FileFolderEnum type, bool fileExits)
        {
            return null;
        }

        public AbstractCommandControl GetCommandControl(IConnectionProxy conn)
        {
            return null;
        }

        public AErrorListWrapper GetErrorListWrapper(AErrorListWrapper.ErrorListSource eSource)
        {
            return null;
        }

        /// <summary>
        /// Casts the enum for comparison: passing (int)ProtocolTypeEnum.UserProtocol returns "Third
        /// Party", and any other value returns an empty string.
        /// </summary>
        public string GetProtocolName(int protocol)
        {
            if (protocol == (int)Model.ProtocolTypeEnum.UserProtocol)
            {
                return "Third Party";
            }
            return String.Empty;
        }

        /// <summary>
        /// Get generic protocol name for device
        /// </summary>
        public string GetProtocolName()
        {
            // Delegates to the int overload with the user protocol, so it always returns "Third
            // Party".
            return GetProtocolName((int)Model.ProtocolTypeEnum.UserProtocol);
        }

        public string GetDataModelFullName(Model.Configuration.DataDevice device)
        {
            return String.Empty;
        }

        public string GetDataModelSupplierName(Model.Configuration.DataDevice device)
        {
            return String.Empty;
        }

        public string GetDataModelFullNameWithoutScan(Model.Configuration.DataDevice device)
        {
            return String.Empty;
        }

        public ARelayTypeCollection GetRelayTypes(int feature)
        {
            return null;
        }

        /// <summary>
        /// Returns null rather than an empty array, so callers must check for null before
        /// iterating.
        /// </summary>
        public int[] GetSupportedFeatures(int protocol)
        {
            return null;
        }

        public void Initialize(ValueType windowHandle)
        {
        }

        public bool IsFeatureSupported(Studio.Data.Model.Configuration.DataFileFolder folder, bool isTypeSupported, bool isModelSupported)
        {
            return false;
        }

        public bool IsFileSupported(Studio.Data.Model.Configuration.DataFile file, String filePath)
        {
            return false;
        }

        public string[] GetSpecificExtensions(Model.Configuration.DataDevice device, Model.Configuration.FileFolderEnum type)
        {
            return null;
        }

        public ReadOnlyCollection<Studio.Data.Model.Configuration.DataFileFolder> PrepareDevicePortFolders(Studio.Data.Model.Configuration.DataDevicePort port)
        {
            return null;
        }

        public ReadOnlyCollection<Studio.Data.Model.Configuration.DataFileFolder> UpdateDevicePortFolders(Studio.Data.Model.Configuration.DataDevicePort port)
        {
            return null;
        }

        public void ReInitialize()
        {
        }

        public Boolean SetupConnection(Model.IConnectionParameters connParameters, System.IntPtr connTunnelHandle)
        {
            return false;
        }

        public void Shutdown()
        {
        }

        public string GetExpectedDataModelFilename(string devicename)
        {
            return String.Empty;
        }
        /// <summary>
        /// The explicit interface member just forwards to the public Initialize, which does
        /// nothing.
        /// </summary>
        void IDriverManager.Initialize(ValueType windowHandle)
        {
            Initialize(windowHandle);
        }
        #endregion
    }
}
