using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Xml.Serialization;

using Melrovex.Common;
using Melrovex.Globalization;

using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.Data.Facade.Connection
{
    /// <summary>
    /// Keeps the default, scan-network and predefined connection parameters in the user's
    /// application data folder, and answers questions about ports and devices.
    /// </summary>
    public class ConnectionsManager : IConnectionsManager
    {
        #region Fields

        private const string DefaultConnectionsFileName = "studio_default_connections.xml";
        private const string ScanNetworkConnectionsFileName = "studio_scan_network_connections.xml";
        private const string PredefinedConnectionsFileName = "studio_predefined_connections.xml";

        private List<ConnectionParameters> mDefaultConnections = new List<ConnectionParameters>();
        private List<ConnectionParameters> mScanNetworkConnections = new List<ConnectionParameters>();
        private List<ConnectionParameters> mPredefinedConnections = new List<ConnectionParameters>();
        private string mFolder;

        #endregion

        #region Events

        public event EventHandler Initialized;

        #endregion

        #region Properties

        public List<ConnectionParameters> DefaultConnections
        {
            get { return this.mDefaultConnections; }
        }

        public List<ConnectionParameters> PredefinedConnections
        {
            get { return this.mPredefinedConnections; }
        }

        #endregion

        #region Methods

        public void Initialize(string appVersion)
        {
            this.mFolder = AppData.UserAppDataPath(System.Windows.Forms.Application.CompanyName,
                System.Windows.Forms.Application.ProductName, appVersion);
            this.mDefaultConnections = Load(DefaultConnectionsFileName);
            this.mScanNetworkConnections = Load(ScanNetworkConnectionsFileName);
            this.mPredefinedConnections = Load(PredefinedConnectionsFileName);

            if (this.Initialized != null)
            {
                this.Initialized(this, EventArgs.Empty);
            }
        }

        public void SaveDefaultConnections()
        {
            Save(DefaultConnectionsFileName, this.mDefaultConnections);
        }

        public void SaveScanNetworkDefaultConnections()
        {
            Save(ScanNetworkConnectionsFileName, this.mScanNetworkConnections);
        }

        public void SavePredefinedConnections()
        {
            Save(PredefinedConnectionsFileName, this.mPredefinedConnections);
        }

        /// <summary>
        /// Drops the saved connections (default or predefined) and saves the empty list.
        /// </summary>
        public void RepairConnection(bool repairDefault)
        {
            if (repairDefault)
            {
                this.mDefaultConnections.Clear();
                this.SaveDefaultConnections();
            }
            else
            {
                this.mPredefinedConnections.Clear();
                this.SavePredefinedConnections();
            }
        }

        public List<ConnectionParameters> FindDefaultConnections(int[] protocolTypes, int deviceType, int[] portTypes)
        {
            return Find(this.mDefaultConnections, protocolTypes, deviceType, portTypes);
        }

        public List<ConnectionParameters> FindScanNetworkDefaultConnections(int[] protocolTypes, int deviceType, int[] portTypes)
        {
            return Find(this.mScanNetworkConnections, protocolTypes, deviceType, portTypes);
        }

        public string GetPortDescription(int portType)
        {
            return LanguageResources.GetString(((PortTypeEnum)portType).ToString() + "Description");
        }

        public string GetPortTitle(int portType)
        {
            return LanguageResources.GetString(((PortTypeEnum)portType).ToString());
        }

        public bool IsPortFront(int portType)
        {
            PortTypeEnum port = (PortTypeEnum)portType;
            return port == PortTypeEnum.FrontSerial || port == PortTypeEnum.P740Front
                || port == PortTypeEnum.FrontEthernet || port == PortTypeEnum.FrontUsb;
        }

        public bool IsEthernetPort(int portType)
        {
            PortTypeEnum port = (PortTypeEnum)portType;
            return port == PortTypeEnum.FrontEthernet || port == PortTypeEnum.RearEthernet
                || port == PortTypeEnum.Ethernet || port == PortTypeEnum.SFTPExtPlatform;
        }

        public bool IsModemPort(int portType)
        {
            PortTypeEnum port = (PortTypeEnum)portType;
            return port == PortTypeEnum.SerialViaModem || port == PortTypeEnum.S30Modem;
        }

        public string[] GetComPortNames()
        {
            string[] names = SerialPort.GetPortNames();
            Array.Sort(names, new ComComparer());
            return names;
        }

        /// <summary>
        /// Modems are reached through the operating system's telephony service, which this
        /// machine does not offer, so no modem is listed.
        /// </summary>
        public Dictionary<int, string> GetAvailableModems(int deviceType)
        {
            return new Dictionary<int, string>();
        }

        /// <summary>
        /// True when a device with this serial number is in the storage.
        /// </summary>
        public static bool FindDevice(IElement storage, string serial)
        {
            return FindDeviceElement(storage, serial) != null;
        }

        /// <summary>
        /// The device with this serial number in the storage, or null.
        /// </summary>
        public static IElement FindDeviceElement(IElement storage, string serial)
        {
            if (storage == null || string.IsNullOrEmpty(serial))
            {
                return null;
            }
            return storage.GetAllChildrenByType<DataDevice>()
                .FirstOrDefault(device => string.Equals(device.Serial, serial, StringComparison.OrdinalIgnoreCase));
        }

        // A connection fits when its protocol and port are among those asked for (an empty or
        // missing list takes any) and its device type is the one asked for.
        private static List<ConnectionParameters> Find(List<ConnectionParameters> connections, int[] protocolTypes, int deviceType, int[] portTypes)
        {
            return connections.Where(c =>
                (protocolTypes == null || protocolTypes.Length == 0 || protocolTypes.Contains(c.ProtocolType))
                && c.DeviceType == deviceType
                && (portTypes == null || portTypes.Length == 0 || portTypes.Contains(c.PortType))).ToList();
        }

        // A user who has saved none reads the list shipped beside the program.
        private List<ConnectionParameters> Load(string fileName)
        {
            string path = Path.Combine(this.mFolder, fileName);
            if (!System.IO.File.Exists(path))
            {
                path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName);
            }
            if (!System.IO.File.Exists(path))
            {
                return new List<ConnectionParameters>();
            }
            try
            {
                using (FileStream stream = System.IO.File.OpenRead(path))
                {
                    return (List<ConnectionParameters>)new XmlSerializer(typeof(List<ConnectionParameters>)).Deserialize(stream);
                }
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException(exception);
                return new List<ConnectionParameters>();
            }
        }

        private void Save(string fileName, List<ConnectionParameters> connections)
        {
            if (this.mFolder == null)
            {
                return;
            }
            try
            {
                using (FileStream stream = System.IO.File.Create(Path.Combine(this.mFolder, fileName)))
                {
                    new XmlSerializer(typeof(List<ConnectionParameters>)).Serialize(stream, connections);
                }
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException(exception);
            }
        }

        #endregion
    }
}
