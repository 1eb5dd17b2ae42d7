using System;
using System.Collections.Generic;

namespace Studio.Data.Facade.Connection
{
	/// <summary>
	/// Interace for the connection manager
	/// </summary>
    public interface IConnectionsManager
    {
        #region Events

        /// <summary>
        /// Occurs when the connections manager has been initialized.
        /// </summary>
        event EventHandler Initialized;

        #endregion

        #region Properties

        /// <summary>
        /// Contains all default connection parameters list.
        /// </summary>
        List<ConnectionParameters> DefaultConnections { get; }

        /// <summary>
        /// Contains all predefined connection parameters list.
        /// </summary>
        List<ConnectionParameters> PredefinedConnections { get; }

        #endregion

        #region Methods

        /// <summary>
        /// Initialize the connections manager.
        /// </summary>
        /// <param name="appVersion">Software application version</param>
        void Initialize(string appVersion);

        /// <summary>
        /// Save default connections.
        /// </summary>
        void SaveDefaultConnections();

		/// <summary>
		/// Save Scan Networks default connections.
		/// </summary>
		void SaveScanNetworkDefaultConnections();

        /// <summary>
        /// Save predefined connections.
        /// </summary>
        void SavePredefinedConnections();

        /// <summary>
        /// Repair default / predefined connections file.
        /// </summary>
        /// <param name="repairDefault">Indicates if default connection file or predefined connections file should be repaired.</param>
        void RepairConnection(bool repairDefault);

        /// <summary>
        /// Find default connection parameters for specified protocols and port.
		/// Note: this method may produce returned list count >= ProtocolTypes.Length.
        /// </summary>
        /// <param name="protocolTypes">Protocol enum values.</param>
		/// <param name="deviceType">Device enum value</param>
        /// <param name="portTypes">Port enum values</param>
        /// <returns>List with default connections parameter for specified protocols and port.</returns>
        List<ConnectionParameters> FindDefaultConnections(int[] protocolTypes, int deviceType, int[] portTypes);

		/// <summary>
		/// Find Scan Networks default connection parameters for specified protocols.
		/// Note: this method may produce returned list count >= ProtocolTypes.Length.
		/// </summary>
		/// <param name="protocolTypes">Protocol enum values.</param>
		/// <param name="deviceType">Device enum value</param>
		/// <param name="portTypes">Port enum values</param>
		/// <returns>List with default Scan Networks connections parameter for specified protocols and port.</returns>
		List<ConnectionParameters> FindScanNetworkDefaultConnections(int[] protocolTypes, int deviceType, int[] portTypes);

        /// <summary>
        /// Display the text that corresponds to an input port type.
        /// </summary>
        /// <param name="portType">Value corresponding to a port type.</param>
        /// <returns>Text representing the port type.</returns>
        string GetPortDescription(int portType);

        /// <summary>
        /// Display title for the input port.
        /// </summary>
        /// <param name="portType">Port type enum value</param>
        /// <returns>Port title</returns>
        string GetPortTitle(int portType);

        /// <summary>
        /// Check if the port is front port
        /// </summary>
        /// <param name="portType">Port type enum value</param>
        /// <returns>true if is front port.</returns>
        bool IsPortFront(int portType);

        /// <summary>
        /// Check if the port is Ethernet port
        /// </summary>
        /// <param name="portType">Port type enum value</param>
        /// <returns>true if is Ethernet port.</returns>
        bool IsEthernetPort(int portType);

        /// <summary>
        /// Check if the port is modem port
        /// </summary>
        /// <param name="portType">Port type enum value</param>
        /// <returns>true if is modem port.</returns>
        bool IsModemPort(int portType);

        /// <summary>
        /// Returns the names of the serial ports available on this machine.
        /// </summary>
        string[] GetComPortNames();

        /// <summary>
        /// Keys are modem identifiers and values are display names, for modems usable with the
        /// given device type.
        /// </summary>
        Dictionary<int, string> GetAvailableModems(int deviceType);

        #endregion
	}
}
