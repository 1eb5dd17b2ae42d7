using System;
using System.Linq;
using VelraBex.Common.Common.Utils;

namespace DataModel
{
    /// <summary>
    /// Base class for all communication-protocol specific device implementations.
    /// </summary>
    public abstract partial class Device
    {
        /// <summary>
        /// The initializer is overwritten by the constructor, so UniqueId holds whatever Guid the
        /// subclass passes, including Guid.Empty.
        /// </summary>
        public readonly Guid UniqueId=Guid.Empty;

        public Device(Guid guid)
        {
            UniqueId = guid;
        }
        /// <summary>
        /// The various connection types supported by the device
        /// </summary>
        public enum ConnectionType : int
        {
            None = 0,
            /// <summary>
            /// The numeric values are explicit, so existing members keep their numbers when entries
            /// are added.
            /// </summary>
            SerialPlainGetSet = 1,  // Normal G-serie set
            EthernetPlainGetSet = 2,
        };
        protected ConnectionType m_ConType = ConnectionType.None;
        public ConnectionType ConnType { get { return m_ConType; } }

        /// <summary>
        /// The state the device my be in when using a connection.
        /// </summary>
        public enum ConnectionState : int
        {
            None = 0,
            Offline = 1,
            Virtual = 2,
            Connecting = 3,
            Connected = 4,
            Disconnecting = 5,
            Rebooting = 6
        };
        /// <summary>
        /// Starts at None, which IsConnected treats as not connected.
        /// </summary>
        protected ConnectionState m_ConnectionState = ConnectionState.None;

        /// <summary>
        /// The reason given for connection events
        /// </summary>
        public enum EventCause : int
        {
            Unknown = 0,
            UserRequest = 1,
            UserRequestIndirect = 2,
            Reboot = 3,
            GeneralError = 4
        };
        /// <summary>
        /// Connection state change listeners
        /// </summary>
        public event Action<Device, EventCause> OnOpened;
        public event Action<Device, EventCause> OnClosed;

        /// <summary>
        /// Returns the connection state
        /// </summary>
        /// <returns>The connection state</returns>
        public ConnectionState GetConnectionState()
        {
            return m_ConnectionState;
        }
        /// <summary>
        /// Raises events only on a real change of state. Entering Rebooting raises nothing, and
        /// Rebooting to Connected does not raise OnOpened, so a reboot looks like an unbroken
        /// connection. Connected to Rebooting raises no OnClosed either; leaving Rebooting for any
        /// other state raises it.
        /// </summary>
        public void UpdateConnectionStatus(ConnectionState state, EventCause cause)
        {
            if(m_ConnectionState!=state)
            {
                // The previous state must be captured before the assignment, since both event
                // checks depend on it.
                var prev=m_ConnectionState;
                m_ConnectionState=state;
                if(m_ConnectionState!=ConnectionState.Rebooting)
                {
                    if (m_ConnectionState == ConnectionState.Connected && prev != ConnectionState.Rebooting)
                    {
                        // Handlers run synchronously on the caller's thread after the new state is
                        // stored, so a handler sees the updated state.
                        if (OnOpened != null)
                            OnOpened(this, cause);
                    }
                    else if (prev == ConnectionState.Connected || (prev == ConnectionState.Rebooting && m_ConnectionState != ConnectionState.Connected))
                    {
                        if (OnClosed != null)
                            OnClosed(this, cause);
                    }
                }
            }
        }

        /// <summary>
        /// This flag is separate from ConnectionState.Rebooting and is not changed by
        /// UpdateConnectionStatus.
        /// </summary>
        protected bool m_Rebooting = false;
        public bool Rebooting { get { return m_Rebooting; } set { m_Rebooting = value; } }
        /// <summary>
        /// Connecting, Disconnecting and Rebooting count as connected, so callers treat a link in
        /// transition as still in use.
        /// </summary>
        public bool IsConnected()
        {
            switch (m_ConnectionState)
            {
                case Device.ConnectionState.None:
                case Device.ConnectionState.Offline:
                case Device.ConnectionState.Virtual:
                    return false;
                case Device.ConnectionState.Connecting:
                case Device.ConnectionState.Connected:
                case Device.ConnectionState.Disconnecting:
                case Device.ConnectionState.Rebooting:
                    return true;
            }
            // Reached only for values outside the enum, which C# allows by casting.
            return false;
        }

        /// <summary>
        /// Possible values sent back by the device from ethernet handshake
        /// </summary>
        public enum HandshakeResponse
        {
            /// <summary>
            /// OK and the later members take implicit values, so OK is 1, Locked is 2 and so on;
            /// reordering changes their numbers.
            /// </summary>
            None = 0,
            OK,
            Locked,
            Denied,
            AppDenied,
            Timeout,
            Counter
        };
    }
}
