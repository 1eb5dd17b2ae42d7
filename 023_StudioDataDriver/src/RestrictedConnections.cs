namespace Studio.Data.Driver
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Studio.Data.Library;

    /// <summary>
    /// Class that will help to distribute the open connections between the devices and the personal computer
    /// </summary>
    [SuppressMessage("Microsoft.DoNotDeclareReadOnlyMutableReferenceTypes", "CA2104:DoNotDeclareReadOnlyMutableReferenceTypes", Justification = "False positive, there is no read only")]
    [SuppressMessage("Microsoft.MSInternal", "CA903:InternalNamespaceShouldNotContainPublicTypes", Justification = "The namespace is used only internally from this class")]
    public class RestrictedConnections
    {
        /// <summary>
        /// Member to hold a single instance of the Restricted copennection object
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1805:DoNotInitializeUnnecessarily", Justification = "Only for better readability")]
        [SuppressMessage("Microsoft.Performance", "CA1810:InitializeReferenceTypeStaticFieldsInline", Justification = "Warning due to the explicit static constructor is coded")]
        private static readonly RestrictedConnections m_Instance = new RestrictedConnections();

        #region Fields

        /// <summary>
        /// The currently active modem connection
        /// </summary>
        private ModemConnectionProxy m_activeModemConnection;

        /// <summary>
        /// The currently active ethernet connection
        /// </summary>
        private EthernetConnectionProxy m_activeEthernetConnection;

        /// <summary>
        /// The currently active serial connection
        /// </summary>
        private SerialConnectionProxy m_activeSerialConnection;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Hidden Constructor of the Data Model
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1811: Avoid uncalled constructors.", Justification="To ensure only one instance.")]
        private RestrictedConnections()
        {
        }

        #endregion Constructors


        #region Methods

        /// <summary>
        /// Public method to add new Modem connection to the store
        /// </summary>
        /// <param name="pConnection">The connection instance to be added</param>
        /// <returns>Number that describes the success or failure of the operation</returns>
        public int AddNewActiveModemConnection(ModemConnectionProxy pConnection)
        {
            // Only one modem connection can be registered at a time. A second add is refused until
            // the first is removed. A null argument is accepted but leaves the slot free.
            if (null == this.m_activeModemConnection)
            {
                this.m_activeModemConnection = pConnection;
                // Success is 1, not 0; None (0) is never returned by these methods.
                return (int)RestrictedConnectionsEnum.OK;
            }
            else
            {
                return (int)RestrictedConnectionsEnum.ErrorOpenConnectionExist;
            }
        }

        /// <summary>
        /// Public method to remove modem connection
        /// </summary>
        /// <param name="pConnection">The connection instance to be removed</param>
        /// <returns>Number that describes the success or failure of the operation</returns>
        public int RemoveActiveModemConnection(ModemConnectionProxy pConnection)
        {
            if (null != this.m_activeModemConnection)
            {
                // Removal uses Equals on the stored instance, so only the same connection, or one
                // equal to it, can clear the slot.
                if (this.m_activeModemConnection.Equals(pConnection))
                {
                    this.m_activeModemConnection = null;
                    return (int)RestrictedConnectionsEnum.OK;
                }
                else
                {
                    // The active connection stays registered when another instance asks to remove
                    // it.
                    return (int)RestrictedConnectionsEnum.ErrorRemoveDifferentConnection;
                }
            }
            else
            {
                // Removing when nothing is registered reports an error instead of succeeding
                // silently.
                return (int)RestrictedConnectionsEnum.ErrorRemoveConnectionNoExist;
            }
        }

        /// <summary>
        /// Public method to get active modem connection
        /// </summary>
        /// <returns>Returns the modem connection instance</returns>
        public ModemConnectionProxy GetActiveModemConnection()
        {
            // Returns null when no modem connection is active.
            return this.m_activeModemConnection;
        }

        /// <summary>
        /// Public method to add new Ethernet connection to the store
        /// </summary>
        /// <param name="pConnection">The connection instance to be added</param>
        /// <returns>Number that describes the success or failure of the operation</returns>
        public int AddNewActiveEthernetConnection(EthernetConnectionProxy pConnection)
        {
            // The same single-slot rule as for modem connections, with a separate slot for
            // Ethernet.
            if (null == this.m_activeEthernetConnection)
            {
                this.m_activeEthernetConnection = pConnection;
                return (int)RestrictedConnectionsEnum.OK;
            }
            else
            {
                return (int)RestrictedConnectionsEnum.ErrorOpenConnectionExist;
            }
        }

        /// <summary>
        /// Public method to remove ethernet connection
        /// </summary>
        /// <param name="pConnection">The connection instance to be removed</param>
        /// <returns>Number that describes the success or failure of the operation</returns>
        public int RemoveActiveEthernetConnection(EthernetConnectionProxy pConnection)
        {
            if (null != this.m_activeEthernetConnection)
            {
                // Only an equal instance can release the Ethernet slot.
                if (this.m_activeEthernetConnection.Equals(pConnection))
                {
                    this.m_activeEthernetConnection = null;
                    return (int)RestrictedConnectionsEnum.OK;
                }
                else
                {
                    return (int)RestrictedConnectionsEnum.ErrorRemoveDifferentConnection;
                }
            }
            else
            {
                return (int)RestrictedConnectionsEnum.ErrorRemoveConnectionNoExist;
            }
        }

        /// <summary>
        /// Public method to get active ethernet connection
        /// </summary>
        /// <returns>Returns the ethernet connection instance</returns>
        public EthernetConnectionProxy GetActiveEthernetConnection()
        {
            // Returns null when no Ethernet connection is active.
            return this.m_activeEthernetConnection;
        }

        /// <summary>
        /// Public method to add new Serial connection to the store
        /// </summary>
        /// <param name="pConnection">The connection instance to be added</param>
        /// <returns>Number that describes the success or failure of the operation</returns>
        public int AddNewActiveSerialConnection(SerialConnectionProxy pConnection)
        {
            // The same single-slot rule, with a separate slot for serial links. Modem, Ethernet
            // and serial can each hold one connection at the same time.
            if (null == this.m_activeSerialConnection)
            {
                this.m_activeSerialConnection = pConnection;
                return (int)RestrictedConnectionsEnum.OK;
            }
            else
            {
                return (int)RestrictedConnectionsEnum.ErrorOpenConnectionExist;
            }
        }

        /// <summary>
        /// Public method to remove serial connection
        /// </summary>
        /// <param name="pConnection">The connection instance to be removed</param>
        /// <returns>Number that describes the success or failure of the operation</returns>
        public int RemoveActiveSerialConnection(SerialConnectionProxy pConnection)
        {
            if (null != this.m_activeSerialConnection)
            {
                // Only an equal instance can release the serial slot.
                if (this.m_activeSerialConnection.Equals(pConnection))
                {
                    this.m_activeSerialConnection = null;
                    return (int)RestrictedConnectionsEnum.OK;
                }
                else
                {
                    return (int)RestrictedConnectionsEnum.ErrorRemoveDifferentConnection;
                }
            }
            else
            {
                return (int)RestrictedConnectionsEnum.ErrorRemoveConnectionNoExist;
            }
        }

        /// <summary>
        /// Public method to get active serial connection
        /// </summary>
        /// <returns>Returns the serial connection instance</returns>
        public SerialConnectionProxy GetActiveSerialConnection()
        {
            // Returns null when no serial connection is active.
            return this.m_activeSerialConnection;
        }

        #endregion Methods

        #region Properties

        /// <summary>
        /// Public Access property to the single instance of the restricted connections
        /// </summary>
        public static RestrictedConnections Instance
        {
            get
            {
                // A single shared instance, created in the static initializer. The three slots are
                // therefore shared by every caller in the process, and no locking guards them.
                return RestrictedConnections.m_Instance;
            }
        }
     
        #endregion Properties

        #region Enum

        /// <summary>
        /// Results of the connection operations
        /// </summary>
        public enum RestrictedConnectionsEnum : int
        {
            /// <summary>
            /// None
            /// </summary>
            None = 0,

            /// <summary>
            /// An OK from the operation
            /// </summary>
            OK = 1,

            /// <summary>
            /// Cannot add a connection, because there is already an active connection
            /// </summary>
            ErrorOpenConnectionExist = 2,

            /// <summary>
            /// Cannot remove a connection. The specified connection is different from the active one
            /// </summary>
            ErrorRemoveDifferentConnection = 3,

            /// <summary>
            /// Cannot remove a connection. There is no active connection
            /// </summary>
            ErrorRemoveConnectionNoExist = 4
        }

        #endregion Enum
    }
}
