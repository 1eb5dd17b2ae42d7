using System.Collections.Generic;
using Melrovex.Globalization;
using Studio.Data.Facade.Connection;
using Studio.View.Controls.Wizard;

namespace Studio.View.Module.Connection.ConnectionWizard2
{
    /// <summary>
    /// New connection wizard: the first page offers the port types of the predefined parameter
    /// sets (title and description keys in the same order as the sets), the second takes the name
    /// and password. The connection values are those of the chosen set.
    /// </summary>
    public class ConnectionWizardDialog2 : WizardFormBase
    {
        private readonly List<ConnectionParameters> mConnectionParameters;
        private readonly IConnectionsManager mConnectionsManager;
        private readonly PagePortType mPagePortType;
        private readonly PageName mPageName;

        public ConnectionWizardDialog2(List<ConnectionParameters> connectionParameters, List<string> portTitles,
            List<string> portDescriptions, IConnectionsManager connectionsManager)
        {
            mConnectionParameters = connectionParameters;
            mConnectionsManager = connectionsManager;

            this.Text = LanguageResources.GetString("NewConnection");
            this.TabText = this.Text;

            mPagePortType = new PagePortType(this);
            mPagePortType.SetProtocolsNumber(connectionParameters.Count);
            for (int i = 0; i < connectionParameters.Count; i++)
            {
                mPagePortType.SetProtocolItem(i, portTitles[i], portDescriptions[i]);
            }

            ConnectionParameters first = connectionParameters[0];
            mPageName = new PageName(this, first.DeviceType, first.ProtocolType);

            this.PageAdd(mPagePortType);
            this.PageAdd(mPageName);
            this.PagesInitialize();
            this.ChangeLanguage(LanguageResources.Manager);
        }

        /// <summary>
        /// The parameter set of the chosen port type (the first one until a choice is made).
        /// </summary>
        private ConnectionParameters Selected
        {
            get
            {
                int selection = mPagePortType.Selection;
                if (selection < 0 || selection >= mConnectionParameters.Count)
                    selection = 0;
                return mConnectionParameters[selection];
            }
        }

        public int PortType { get { return Selected.PortType; } }

        public string ConnectionName { get { return mPageName.ConnectionName; } }

        public string ConnectionPassword { get { return mPageName.ConnectionPassword; } }

        public bool OpenToEdit { get { return mPageName.OpenToEdit; } }

        public string ConnectionUsername { get { return Selected.Username; } }

        public string ConnectionS30Username { get { return Selected.Username; } }

        public string ConnectionS30Password { get { return Selected.Password; } }

        public string ConnectionIPAddress { get { return Selected.IPAddress; } }

        public bool ConnectionUseFixedIncomingTCPPort { get { return Selected.UseFixedIncomingTCPPort; } }

        public int ConnectionFixedIncomingPort { get { return Selected.FixedIncomingPort; } }

        public bool ConnectionDeviceAttachedToBay { get { return Selected.DeviceAttachedToBay; } }

        public int ConnectionBayAddres { get { return Selected.BayAddres; } }

        public int ConnectionDeviceAddress { get { return Selected.DeviceAddress; } }

        public int ConnectionBusyCount { get { return Selected.BusyCount; } }

        public int ConnectionBussHoldOff { get { return Selected.BusyHoldOff; } }

        public int ConnectionGlobalTransmitTime { get { return Selected.GlobalTransmitTime; } }

        public int ConnectionResetResponse { get { return Selected.ResetResponse; } }

        public int ConnectionResponseTime { get { return Selected.ResponseTime; } }

        public int ConnectionTransmitDelayTime { get { return Selected.TransmitDelayTime; } }

        public int ConnectionTryCount { get { return Selected.TryCount; } }

        public string ConnectionComPort { get { return Selected.ComPort; } }

        public int ConnectionBaudRate { get { return Selected.BaudRate; } }

        public int ConnectionDataBits { get { return Selected.DataBits; } }

        public int ConnectionFraming { get { return Selected.Framing; } }

        public int ConnectionParity { get { return Selected.Parity; } }

        public int ConnectionStopBits { get { return Selected.StopBits; } }

        public bool ConnectionActiveRTS { get { return Selected.ActiveRTS; } }

        public bool ConnectionActiveRTSOnSend { get { return Selected.ActiveRTSOnSend; } }

        public bool ConnectionActiveDTR { get { return Selected.ActiveDTR; } }

        public string ConnectionPhoneNumber { get { return Selected.PhoneNumber; } }

        public string ConnectionAreaCode { get { return Selected.AreaCode; } }

        public string ConnectionCountryCode { get { return Selected.CountryCode; } }

        public bool ConnectionUseAreaAndCountryCode { get { return Selected.UseCountryAndAreaCode; } }

        /// <summary>
        /// The modem of the parameter set, else the first modem available for the device type.
        /// </summary>
        public string ConnectionModem
        {
            get
            {
                ConnectionParameters selected = Selected;
                if (!string.IsNullOrEmpty(selected.AvailableModem) || mConnectionsManager == null)
                    return selected.AvailableModem;
                foreach (KeyValuePair<int, string> modem in mConnectionsManager.GetAvailableModems(selected.DeviceType))
                    return modem.Value;
                return selected.AvailableModem;
            }
        }
    }
}
