/*
 * Generic base for every connection proxy: it binds a typed connection business object to the
 * property grid and implements the IConnectionProxy lifecycle. Open and Reopen set an opened flag.
 * Close clears that flag and resets the security device context; before that, if a test result has
 * been stored, it records the port type and timeout on the nearest parent device. Cancel and
 * ResetCancel toggle a flag that subclass Test methods check before doing any work. Static helpers
 * turn a port-type code into a front-port flag, a description and a title for the display
 * properties.
 */
using System;
using System.Text;
using Studio.Data.Model.Configuration;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Security;

namespace Studio.Data.Library
{
    /// <summary>
    /// Abstract implementation of GenericElementProxy<T> defines application specific functionalities on any type of connection.
    /// </summary>
    /// <typeparam name="T">Type of connecion.</typeparam>
    public abstract class GenericConnectionProxy<T> : GenericElementProxy<T>, IConnectionProxy where T : DataConnection
    {
        /// <summary>
        /// Flag set of test outcomes. It starts at None, is read and written through
        /// TestConnectionResult and is checked bit by bit by IsFlagSet. Close records the device's
        /// last connection only when this value differs from None.
        /// </summary>
        protected TestConnectionResultEnum mTestConnectionResult = TestConnectionResultEnum.None; //< Test connection result value.
        /// <summary>
        /// Set by Cancel and cleared by ResetCancel. It stays set until reset, so every later Test
        /// that checks Canceled fails at once.
        /// </summary>
        protected Boolean mCanceled = false; //< Whether the owner is canceled
        /// <summary>
        /// Passed as the timeout to the parent device when Close saves the last connection
        /// parameters. It is not assigned in this class, so it stays 0 unless a subclass sets it.
        /// </summary>
        protected Int32 mSettingTimeoutValue; //< Settings face this value as timeout of a rapid subscription.
        /// <summary>
        /// True from Open or Reopen until Close; read by IsConnectionOpened and shown as Yes/No in
        /// the property grid.
        /// </summary>
        protected Boolean mIsConnectionOpened;

        
        /// <summary>
        /// Initializes a new instance of the GenericConnectionProxy class.
        /// </summary>
        /// <param name="element">Business object.</param>
        internal GenericConnectionProxy(T element)
            : base(element) 
        {

        }

        #region Public properties

        /// <summary>
        /// Gets the element type name.
        /// </summary>
        public override string TypeName
        {
            get { return LanguageResources.GetString("Connection"); }
        }

        #endregion Public properties

        #region Properties in property grid

        /// <summary>
        /// Path
        /// </summary>
        [Browsable(false)]
        public override string Path
        {
            get { return base.Path; }
        }


        /// <summary>
        /// Gets if this connection interface is the default instance.
        /// </summary>
       [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("IsDefault"), GlobalizedDescription("IsDefault")]
        public String IsDefault
        {
            get { return LanguageResources.GetString(TypedData.IsDefault ? "Yes" : "No"); }
        }
        /// <summary>
        /// Gets whether the connection is established on a front port.
        /// </summary>
        [Browsable(false)]
        public Boolean IsPortFront
        {
            get
            {
                // Casts the port-type enum to int so the static lookup can also serve callers that
                // hold only the raw code.
                return GetIsFrontPort((int)TypedData.PortType);
            }
        }

       [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("PortType"), GlobalizedDescription("PortType")]
        public String PortTypeName
        {
            get
            {
                // The title comes from GetPortTitle; an unlisted port type shows as an empty
                // string.
                return GetPortTitle((int)TypedData.PortType);
            }
        }

        /// <summary>
        /// Returns false only for rear serial, modem, rear LAN and plain LAN ports. Every other
        /// listed type and any unlisted code, such as PT_FILE_TRANSFER_SER or PT_SSERIAL, keeps the
        /// initial true, so unknown ports count as front ports.
        /// </summary>
        public static bool GetIsFrontPort(int portType)
        {
            Boolean rc = true;
            switch (portType)
            {
                case (int)IConnection.PortType.PT_SERIAL_FRONT:
                    rc = true;
                    break;

                case (int)IConnection.PortType.PT_SERIAL_BACK:
                    rc = false;
                    break;

                case (int)IConnection.PortType.PT_USB_FRONT:
                    rc = true;
                    break;

                case (int)IConnection.PortType.PT_GENERIC:
                    rc = true;
                    break;

                case (int)IConnection.PortType.PT_MODEM:
                    rc = false;
                    break;

                case (int)IConnection.PortType.PT_LAN_FRONT:
                    rc = true;
                    break;

                case (int)IConnection.PortType.PT_LAN_BACK:
                    rc = false;
                    break;

                case (int)IConnection.PortType.PT_LAN:
                    rc = false;
                    break;

                case (int)IConnection.PortType.PT_RSB:
                    rc = true;
                    break;

                default:
                    break;
            }
            return rc;
        }

        /// <summary>
        /// Maps a port-type code to a localized description of where the port sits or what it is.
        /// Several codes share one text; for example, serial front, USB front, LAN front and RSB
        /// all give the front-panel description. An unlisted code returns an empty string.
        /// </summary>
        public static string GetPortDescription(int portType)
        {
            String rc = String.Empty;
            switch (portType)
            {
                case (int)IConnection.PortType.PT_SERIAL_FRONT:
                    rc = LanguageResources.GetString("PortAtTheDeviceFrontPanel");
                    break;

                case (int)IConnection.PortType.PT_SERIAL_BACK:
                    rc = LanguageResources.GetString("PortAtTheDeviceBackSide");
                    break;

                case (int)IConnection.PortType.PT_USB_FRONT:
                    rc = LanguageResources.GetString("PortAtTheDeviceFrontPanel");
                    break;

                case (int)IConnection.PortType.PT_GENERIC:
                    rc = LanguageResources.GetString("SerialPort");
                    break;

                case (int)IConnection.PortType.PT_MODEM:
                    rc = LanguageResources.GetString("ModemConnection");
                    break;

                case (int)IConnection.PortType.PT_LAN_FRONT:
                    rc = LanguageResources.GetString("PortAtTheDeviceFrontPanel");
                    break;

                case (int)IConnection.PortType.PT_LAN_BACK:
                    rc = LanguageResources.GetString("PortAtTheDeviceBackSide");
                    break;

                case (int)IConnection.PortType.PT_LAN:
                    rc = LanguageResources.GetString("EthernetPort");
                    break;

                case (int)IConnection.PortType.PT_RSB:
                    rc = LanguageResources.GetString("PortAtTheDeviceFrontPanel");
                    break;

                case (int)IConnection.PortType.PT_FILE_TRANSFER_SER:
                    rc = LanguageResources.GetString("FileTransferModeViaSerialPort");
                    break;

                case (int)IConnection.PortType.PT_FILE_TRANSFER_ETH:
                    rc = LanguageResources.GetString("FileTransferModeEthernetPort");
                    break;

                case (int)IConnection.PortType.PT_SSERIAL:
                    rc = LanguageResources.GetString("SerialPort");
                    break;

                case (int)IConnection.PortType.PT_SMODEM:
                    rc = LanguageResources.GetString("ModemConnection");
                    break;

                default:
                    break;
            }
            return rc;
        }

        /// <summary>
        /// Like GetPortDescription, but returns a short localized title for each port type,
        /// different for most codes; an unlisted code returns an empty string.
        /// </summary>
        public static string GetPortTitle(int portType)
        {
            String rc = String.Empty;
            switch (portType)
            {
                case (int)IConnection.PortType.PT_SERIAL_FRONT:
                    rc = LanguageResources.GetString("FrontSerialPort");
                    break;

                case (int)IConnection.PortType.PT_SERIAL_BACK:
                    rc = LanguageResources.GetString("RearSerialPort");
                    break;

                case (int)IConnection.PortType.PT_USB_FRONT:
                    rc = LanguageResources.GetString("P740FrontPort");
                    break;

                case (int)IConnection.PortType.PT_GENERIC:
                    rc = LanguageResources.GetString("SerialPort");
                    break;

                case (int)IConnection.PortType.PT_MODEM:
                    rc = LanguageResources.GetString("ModemConnection");
                    break;

                case (int)IConnection.PortType.PT_LAN_FRONT:
                    rc = LanguageResources.GetString("FrontEthernetPort");
                    break;

                case (int)IConnection.PortType.PT_LAN_BACK:
                    rc = LanguageResources.GetString("RearEthernetPort");
                    break;

                case (int)IConnection.PortType.PT_LAN:
                    rc = LanguageResources.GetString("EthernetPort");
                    break;

                case (int)IConnection.PortType.PT_RSB:
                    rc = LanguageResources.GetString("FrontUsbPort");
                    break;

                case (int)IConnection.PortType.PT_FILE_TRANSFER_SER:
                    rc = LanguageResources.GetString("FileTransferModeViaSerialPort");
                    break;

                case (int)IConnection.PortType.PT_FILE_TRANSFER_ETH:
                    rc = LanguageResources.GetString("FileTransferModeEthernetPort");
                    break;

                case (int)IConnection.PortType.PT_SSERIAL:
                    rc = LanguageResources.GetString("S30SerialPort");
                    break;

                case (int)IConnection.PortType.PT_SMODEM:
                    rc = LanguageResources.GetString("S30ModemConnection");
                    break;

                default:
                    break;
            }
            return rc;
        }

        /// <summary>
        /// The default only marks the connection opened and reports success; subclasses that open a
        /// real channel override it.
        /// </summary>
        public virtual Boolean Open()
        {
            mIsConnectionOpened = true;
            return true;
        }

        public virtual Boolean Reopen()
        {
            mIsConnectionOpened = true;
            return true;
        }

        /// <summary>
        /// First saves the last connection parameters to the parent device, but only when a test
        /// result other than None was stored. It then clears the opened flag and sets
        /// SecurityContext.DeviceContext to null. Always returns true.
        /// </summary>
        public virtual Boolean Close()
        {
            SaveLastConnectionToDevice();

            mIsConnectionOpened = false;
            SecurityContext.DeviceContext = null;
            return true;
        }

        /// <summary>
        /// By default the connection allows writing; subclasses may report it read-only.
        /// </summary>
        public virtual bool IsReadOnly()
        {
            return false;
        }

        /// <summary>
        /// Only sets the flag; it takes effect where code checks Canceled, such as the Test
        /// overrides.
        /// </summary>
        public void Cancel()
        {
            mCanceled = true;
        }

        public void ResetCancel()
        {
            mCanceled = false;
        }

        #endregion Properties in property grid

        #region IConnectionProxy Members

        /// <summary>
        /// Implemented by each concrete connection, which also defines what the returned int means.
        /// </summary>
        public abstract int Setup();

        /// <summary>
        /// Test connection.
        /// </summary>
        /// <returns>True in case of success. False otherwise.</returns>
        public abstract bool Test();

        /// <summary>
        /// Returns the communication stack used for this connection :
        /// - EtherBay
        /// - S2B protocol
        /// - T-Protocol
        /// </summary>
        [Browsable(false)]
        public abstract Int32 ProtocolType
        {
            get;
        }

        [Browsable(false)]
        public virtual TestConnectionResultEnum TestConnectionResult
        {
            get { return mTestConnectionResult; }
            set { mTestConnectionResult = value; }
        }

        /// <summary>
        /// The base value is Error; the serial and ext-platform serial proxies override it with
        /// their stored test outcome.
        /// </summary>
        [Browsable(false)]
        public virtual OpenConnectionResultEnum OpenConnectionResult
        {
            get { return OpenConnectionResultEnum.Error; }
        }

        [Browsable(false)]
        public virtual bool Canceled
        {
            get { return mCanceled; }
        }

        /// <summary>
        /// True only when every bit of flag is set in the stored result. For example, with a result
        /// that holds A and B, asking for A gives true, while asking for A combined with C gives
        /// false.
        /// </summary>
        public bool IsFlagSet(TestConnectionResultEnum flag)
        {
            if ((mTestConnectionResult & flag) != flag)
            {
                return false;
            }
            return true;
        }

        #endregion

        #region IConnectionProxy Members

        [Browsable(false)]
        public IAssociationHelper AssociationHelper { get; set; }

        [Browsable(false)]
        public virtual bool IsModemConnection 
        {
            get { return false; }        
        }

        [Browsable(false)]
        public virtual bool IsExtPlatformConnection 
        {
            get { return false;}
        }

        /// <summary>
        /// Null unless a subclass overrides it.
        /// </summary>
        [Browsable(false)]
        public virtual Connection.ExtPlatformConnectionProxyCommonTasks ExtPlatformConnProxyCommonTasks
        {
            get { return null; }
        }

        [Browsable(false)]
        public virtual bool IsConnectionOpened
        {
            get { return mIsConnectionOpened; }
        }

        [GlobalizedCategory("GeneralInformation"), GlobalizedDisplayName("PropertiesConnectionOpened"), GlobalizedDescription("PropertiesConnectionOpened")]
        public String PropertiesConnectionOpened
        {
            get { return LanguageResources.GetString(mIsConnectionOpened ? "Yes" : "No"); }
        }
        #endregion

        #region IConnectionProxy Members


        /// <summary>
        /// By default there is no tunnel, which IntPtr.Zero signals.
        /// </summary>
        public virtual IntPtr GetConnectionTunnelHandle()
        {
            return IntPtr.Zero;
        }

        #endregion

        /// <summary>
        /// Runs only when a test result other than None was stored. It walks up the element's
        /// parents to the first DataDevice and stores there this connection's port type and
        /// mSettingTimeoutValue. Without such a parent nothing is saved.
        /// </summary>
        private void SaveLastConnectionToDevice()
        {
            if (TestConnectionResult != TestConnectionResultEnum.None)
            {
                DataDevice dataDevice = Data.GetFirstParentByType<DataDevice>();

                if (dataDevice != null && dataDevice != null)
                {
                    dataDevice.SetLastConnectionParameters(TypedData.PortType, mSettingTimeoutValue);
                }
            }
        }
    }
}
