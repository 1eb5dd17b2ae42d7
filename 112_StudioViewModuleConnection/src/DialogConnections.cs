/*
 * Backs a modal dialog that edits one communication connection by exposing each control as a typed
 * property and copying those properties to and from ConnectionParameters or Data*Connection model
 * objects. The constructor fills the lists from the presenter's ConnectionsManager and localizes
 * the texts. It then runs PrepareComponents, which shows, enables and range-limits controls from
 * the default parameters, and only after that loads values through SetConnection, which also picks
 * the visible tab pages. boxRelayAddress is fed by the Ethernet and modem address boxes, and
 * checkRTS follows checkRTSOnSend through mOldActivateRTSState. On OK, OnFormClosing keeps the
 * dialog open until the name and the transaction-value boxes validate, and callers then read the
 * values back with a GetConnection overload.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Studio.View.Library;
using Studio.Data.Facade.Connection;
using Studio.Data.Model.Configuration;
using Studio.Data.Model;
using Studio.Data.Model.Configuration.Connection;
using Melrovex.Globalization;
using Melrovex.Common;
using Melrovex.Win32.Interop;

namespace Studio.View.Module.Connection
{
    /// <summary>
    /// Defines the form for editing connections.
    /// </summary>
    public partial class DialogConnections : Form, IView
    {
        #region Fields

        /// <summary>
        /// Upper bound on the connection name length that CheckName enforces. It equals the
        /// designer MaxLength of boxConnectionName, which limits typing but not text assigned in
        /// code. A 60-character name loaded through ConnectionName is therefore cut to 50 by
        /// CheckName.
        /// </summary>
        private const int boxConnectionNameLength = 50;
        /// <summary>
        /// Default text the constructor puts into the fixed incoming port box before any connection
        /// is loaded. A loaded connection overwrites it through FixedIncomingTCPPort.
        /// </summary>
        public const int FixedPortNumber = 49152;
        /// <summary>
        /// Win32 edit-control style that restricts typing to digits. For device type 1 the
        /// constructor ORs it into the window style of boxPassword.
        /// </summary>
        private const int ES_NUMBER = 0x2000;
        /// <summary>
        /// Index passed to GetWindowLong and SetWindowLong so that they read and write the window
        /// style.
        /// </summary>
        private const int GWL_STYLE = -16;

        /// <summary>
        /// These flag values are the second argument of
        /// ConnectionParameters.TestOrConnectionParameterType and TestConnectionParameterType,
        /// paired with a per-parameter Type* value from mDefaultConn. AvailableForDevice drives
        /// Visible and AvailableForConnection drives Enabled. AvailableForState and
        /// AvailableForDeviceConnectionState gate the checkbox-driven updates in UpdateIPControls.
        /// </summary>
        private const int AvailableForState = 1;
        private const int AvailableForDeviceConnectionState = 3;
        private const int AvailableForConnection = 4;
        private const int AvailableForDevice = 12;

        /// <summary>
        /// Ethernet port stored by the EthernetPort setter. The getter returns it unless
        /// mCBFixedPort is checked, in which case the typed fixed port is returned instead.
        /// </summary>
        private int mPortNumberTmp;
        /// <summary>
        /// When true, PrepareComponents makes every control visible and enabled instead of
        /// consulting the per-parameter flags of mDefaultConn.
        /// </summary>
        private bool mShowAll;
        /// <summary>
        /// Element whose siblings CheckName searches for duplicate names.
        /// SetConnection(DataConnection) replaces it with the connection being loaded.
        /// </summary>
        private IElement mConnectionElement;
        /// <summary>
        /// Last RTS choice the user made while checkRTS was enabled. ActivateRTS reports it while
        /// RTS-on-send keeps checkRTS disabled and unchecked. UpdateActivateRTSSignals puts it back
        /// into the box when RTS-on-send is cleared.
        /// </summary>
        private bool mOldActivateRTSState;
        /// <summary>
        /// Device type given to the constructor, or -1 from the parameterless constructor. It
        /// selects the password key filter and the numeric password style. It also decides which
        /// password GetSerialConnection and GetModemConnection write.
        /// </summary>
        private int mDeviceType = -1;

        /// <summary>
        /// Connection parameters given to the constructor. Their per-parameter type flags, PortType
        /// and DeviceType shape PrepareComponents, UpdateIPControls, BayAddress and the Ethernet
        /// and SFTP getters. When null, PrepareComponents, UpdateIPControls and
        /// UpdateModemConnectionControls return at once.
        /// </summary>
        private ConnectionParameters mDefaultConn;
        /// <summary>
        /// Presenter created with this view. Its ConnectionsManager supplies the COM port names and
        /// the available modems in the constructor.
        /// </summary>
        private DialogConnectionPresenter mPresenter;

        #endregion Fields

        #region Properties

        /// <summary>
        /// Gets/sets the name.
        /// </summary>
        public string ConnectionName
        {
            // Returned as typed, without trimming; CheckName trims only for the duplicate
            // comparison.
            get { return boxConnectionName.Text; }
            set { boxConnectionName.Text = value; }
        }

        /// <summary>
        /// Gets/sets the password
        /// </summary>
        public string Password
        {
            // Both directions upper-case the text, so a stored password abc shows as ABC and is
            // written back as ABC. A null value leaves the box unchanged.
            get { return boxPassword.Text.ToUpper(); }
            set { if (value != null) boxPassword.Text = value.ToUpper(); }
        }

        /// <summary>
        /// Gets/sets the Series 30 username
        /// </summary>
        public string S30Username
        {
            // Backed by the Credentials tab; a null value leaves the box as it was.
            get { return mTbCredentialsUsername.Text; }
            set { if (value != null) mTbCredentialsUsername.Text = value; }
        }

        /// <summary>
        /// Gets/sets the Series 30 password
        /// </summary>  
        public string S30Password
        {
            // Read by GetSerialConnection and GetModemConnection instead of Password when the
            // device type is 12. Unlike Password, the case is kept.
            get { return mTbCredentialsPassword.Text; }
            set { if (value != null) mTbCredentialsPassword.Text = value; }
        }

        /// <summary>
        /// Gets/sets the com port.
        /// </summary>
        public string COMPort
        {
            get { return boxComPort.Text; }
            set
            {
                // Only names already in the list are accepted. A port missing from GetComPortNames
                // therefore keeps the current selection, which is the first port chosen in the
                // constructor.
                foreach (var item in boxComPort.Items)
                {
                    if (item.ToString().Equals(value))
                        boxComPort.Text = value;
                }
            }
        }

        /// <summary>
        /// Gets/sets the baud rate.
        /// </summary>
        public int BaudRate
        {
            // Parses the selected text. With nothing selected the text is empty and
            // Convert.ToInt32 throws a FormatException.
            get { return Convert.ToInt32(boxBaudRate.Text); }
            set
            {
                // Compares the number as text against the fixed list from 115200 down to 300. 9600
                // selects that entry, while an unlisted rate such as 14400 keeps the current
                // selection.
                foreach (var item in boxBaudRate.Items)
                {
                    if (item.ToString().Equals(value.ToString()))
                        boxBaudRate.Text = value.ToString();
                }
            }
        }

        /// <summary>
        /// Gets/sets the framing.
        /// </summary>
        public int Framing
        {
            get
            {
                // Maps the selection back to a bit count: index 0 gives 10 and index 1 gives 11.
                // The added <discrete> entry and an empty selection both give 0.
                switch (boxFraming.SelectedIndex)
                {
                    case 0:
                        return 10;
                    case 1:
                        return 11;
                    default:
                        return 0;
                }
            }
            set
            {
                // A new index raises boxFraming_SelectedIndexChanged, which rewrites parity, data
                // bits and stop bits for indexes 0 and 1.
                switch (value)
                {
                    case 10:
                        boxFraming.SelectedIndex = 0;
                        break;

                    case 11:
                        boxFraming.SelectedIndex = 1;
                        break;

                    default:
                        // Any other count, such as 9, selects a third <discrete> entry. The entry
                        // is added once and reused on later calls, and that index reads back as 0
                        // and leaves the framing-related boxes untouched.
                        if (boxFraming.Items.Count < 3)
                            boxFraming.Items.Add("<discrete>");
                        boxFraming.SelectedIndex = 2;
                        break;
                }
            }
        }

        /// <summary>
        /// Checks if data in the box are valid.
        /// </summary>
        /// <param name="dataBox">The data box.</param>
        /// <returns>True if valid.</returns>
        public bool IsDataValidate(TextBox dataBox)
        {
            // A null box, such as a sender that is not a TextBox, counts as invalid and no error
            // icon is shown.
            if (dataBox == null)
                return false;

            if (string.IsNullOrEmpty(dataBox.Text))
            {
                errorProvider.SetError(dataBox, LanguageResources.GetString("ThisFieldCannotBeEmpty"));
                return false;
            }

            int value;
            // Only text that parses as Int32 is range-checked, so 70000 is rejected and 65535
            // passes.
            if (Int32.TryParse(dataBox.Text, out value) && value > 65535)
            {
                errorProvider.SetError(dataBox, LanguageResources.GetString("WrongValue"));
                return false;
            }

            // Passing checks clear any earlier error icon on the box, so the latest call decides
            // what the user sees.
            errorProvider.SetError(dataBox, string.Empty);
            return true;
        }

        /// <summary>
        /// Gets/sets RTS signal state.
        /// </summary>
        public bool ActivateRTS
        {
            get
            {
                // While RTS-on-send is active, checkRTS is disabled and forced off, so the
                // remembered state is reported instead of the unchecked box.
                if (checkRTS.Enabled)
                {
                    return checkRTS.Checked;
                }
                else
                {
                    return mOldActivateRTSState;
                }
            }
            set
            {
                // Stores the value in both places so that switching RTS-on-send off later restores
                // it.
                checkRTS.Checked = value;
                mOldActivateRTSState = value;
            }
        }

        /// <summary>
        /// Gets/sets RTS on send signal state.
        /// </summary>
        public bool ActivateRTSOnSend
        {
            get { return checkRTSOnSend.Checked; }
            set
            {
                // Checking raises checkRTSOnSend_CheckedChanged only when the value changes; the
                // explicit call below brings checkRTS in line even when it does not change.
                checkRTSOnSend.Checked = value;
                UpdateActivateRTSSignals();
            }
        }

        /// <summary>
        /// Gets/sets DTR signal state.
        /// </summary>
        public bool ActivateDTR
        {
            get { return checkDTR.Checked; }
            set { checkDTR.Checked = value; }
        }

        /// <summary>
        /// Gets/sets the parity.
        /// </summary>
        public int Parity
        {
            // Uses the index directly: 0 is None, 1 is Odd and 2 is Even. ChangeLanguage renames
            // these entries but keeps their order. Like any ComboBox index, a value outside -1..2
            // throws.
            get { return boxParity.SelectedIndex; }
            set { boxParity.SelectedIndex = value; }
        }

        /// <summary>
        /// Gets/sets the data bits.
        /// </summary>
        public int DataBits
        {
            get
            {
                // Index 0 is "7 bits" and index 1 is "8 bits", so adding 7 yields the bit count.
                // An empty selection reads as 8.
                if (boxDataBits.SelectedItem != null)
                    return boxDataBits.SelectedIndex + 7;
                return 8;
            }
            set
            {
                // Builds the entry text, so 8 becomes "8 bits". A value with no entry, such as 9,
                // leaves the selection unchanged.
                var item = value.ToString() + " bits";
                foreach (var bits in boxDataBits.Items)
                {
                    if (bits.ToString().Equals(item))
                    {
                        boxDataBits.SelectedItem = item;
                    }
                }
            }
        }

        /// <summary>
        /// Gets/sets the stop bits.
        /// </summary>
        public int StopBits
        {
            get
            {
                // Index 0 is "1 bit" and index 1 is "2 bits", so adding 1 gives the count. An
                // empty selection reads as 1.
                if (boxStopBits.SelectedItem != null)
                    return boxStopBits.SelectedIndex + 1;
                return 1;
            }
            set
            {
                // Tries the singular form first because the one-stop-bit entry is "1 bit", and
                // returns on a match. A value of 2 then matches "2 bits" in the second loop.
                var item = value.ToString() + " bit";
                foreach (var bits in boxStopBits.Items)
                {
                    if (bits.ToString().Equals(item))
                    {
                        boxStopBits.SelectedItem = item;
                        return;
                    }
                }

                item = value.ToString() + " bits";
                foreach (var bits in boxStopBits.Items)
                {
                    if (bits.ToString().Equals(item))
                    {
                        boxStopBits.SelectedItem = item;
                    }
                }
            }
        }

        /// <summary>
        /// Gets/sets the relay address.
        /// </summary>
        public int RelayAddress
        {
            // Reads the serial box. That box also receives every change of the Ethernet and modem
            // address boxes through their ValueChanged handlers.
            get { return (int)boxRelayAddress.Value; }
            set
            {
                // The range is that of boxRelayAddress, which PrepareComponents narrows for some
                // port and device types. With 6..34, setting 40 puts 6 into both boxes.
                if (value <= boxRelayAddress.Maximum &&
                    value >= boxRelayAddress.Minimum)
                {
                    // Writes the Ethernet and modem boxes. Their ValueChanged handlers copy the
                    // number into boxRelayAddress, which is what the getter returns.
                    boxRelayAddressEth.Value = value;
                    mDeviceAddressModem.Value = value;
                }
                else
                {
                    boxRelayAddressEth.Value = boxRelayAddress.Minimum;
                    mDeviceAddressModem.Value = boxRelayAddress.Minimum;
                }
            }
        }

        /// <summary>
        /// Gets/sets the connect using.
        /// </summary>
        public string ConnectUsing
        {
            get { return mConnectUsing.Text; }
            set
            {
                // Same rule as COMPort: only a name present in the modem list is selected.
                foreach (var item in mConnectUsing.Items)
                {
                    if (item.ToString().Equals(value))
                        mConnectUsing.Text = value;
                }
            }
        }

        /// <summary>
        /// Gets/sets the line address.
        /// </summary>
        public string LineAddress
        {
            get { return mLineAddress.Text; }
            set
            {
                // The constructor fills this list with a single "0" entry.
                foreach (var item in mLineAddress.Items)
                {
                    if (item.ToString().Equals(value))
                        mLineAddress.Text = value;
                }

                // With no match, such as a stored line address of 3, the first entry is selected,
                // so the value read back is not empty while the list has entries.
                if (mLineAddress.SelectedIndex == -1 && mLineAddress.Items.Count > 0)
                {
                    mLineAddress.SelectedIndex = 0;
                }
            }
        }

        /// <summary>
        /// Gets/sets the connect to.
        /// </summary>
        public string ConnectTo
        {
            get { return boxConnectTo.Text; }
            set
            {
                foreach (var item in boxConnectTo.Items)
                {
                    if (item.ToString().Equals(value))
                        boxConnectTo.Text = value;
                }
            }
        }

        /// <summary>
        /// Gets/sets the busy holdoff time for commandline connection.
        /// </summary>
        public int BusyHoldoffTime
        {
            // Like the other transaction-value getters, this parses the box text with
            // Convert.ToInt32. OnFormClosing refuses OK while any of these boxes is empty, and
            // OnNumberKeyPressed admits only digits and control keys, at most 5 characters.
            get { return Convert.ToInt32(boxBusyHoldoffTime.Text); }
            set { boxBusyHoldoffTime.Text = value.ToString(); }
        }

        /// <summary>
        /// Gets/sets the busy count for commandline connection.
        /// </summary>
        public int BusyCount
        {
            get { return Convert.ToInt32(boxBusyCount.Text); }
            set { boxBusyCount.Text = value.ToString(); }
        }

        /// <summary>
        /// Gets/sets the reset response time for commandline connection.
        /// </summary>
        public int ResetResponseTime
        {
            get { return Convert.ToInt32(boxResetResponseTime.Text); }
            set { boxResetResponseTime.Text = value.ToString(); }
        }

        /// <summary>
        /// Gets/sets the response time for commandline connection.
        /// </summary>
        public int ResponseTime
        {
            get
            {
                return Convert.ToInt32(boxResponseTime.Text);
            }
            set { boxResponseTime.Text = value.ToString(); }
        }

        /// <summary>
        /// Gets/sets the try count for commandline connection.
        /// </summary>
        public int TryCount
        {
            get { return Convert.ToInt32(boxTryCount.Text); }
            set { boxTryCount.Text = value.ToString(); }
        }

        /// <summary>
        /// Gets/sets the transmit delay for commandline connection.
        /// </summary>
        public int TransmitDelay
        {
            get { return Convert.ToInt32(boxTransmitDelay.Text); }
            set { boxTransmitDelay.Text = value.ToString(); }
        }

        /// <summary>
        /// Gets/sets the global transmit time for commandline connection.
        /// </summary>
        public int GlobalTransmitTime
        {
            get { return Convert.ToInt32(boxGlobalTransmitTime.Text); }
            set { boxGlobalTransmitTime.Text = value.ToString(); }
        }

        /// <summary>
        /// Gets/sets whether to use a fixed incoming TCP port.
        /// </summary>
        public bool UseFixedIncomingTCPPort
        {
            // Toggling raises checkBoxFixedPort_CheckedChanged, which enables or disables the port
            // box through UpdateIPControls.
            get { return mCBFixedPort.Checked; }
            set { mCBFixedPort.Checked = value; }
        }

        /// <summary>
        /// Gets or sets the fixed incoming TCP port.
        /// </summary>
        public int FixedIncomingTCPPort
        {
            get
            {
                // An empty box reads as 0; otherwise the digits are parsed, so the default text
                // 49152 gives 49152.
                if (mFixedPort.TextLength > 0)
                {
                    return Convert.ToInt32(mFixedPort.Text);
                }

                return 0;
            }
            set
            {
                // Assigning the text raises boxesTransactionValues_TextChanged, which validates
                // the value and can disable OK.
                mFixedPort.Text = value.ToString();
            }
        }

        /// <summary>
        /// Gets or sets whether to use bay value.
        /// </summary>
        public bool DeviceAttachedToBayUnit
        {
            get { return mCBDeviceAttached.Checked; }
            // Toggling relabels the IP address and enables or disables the bay address, through
            // mCBDeviceAttached_CheckedChanged and UpdateIPControls.
            set { mCBDeviceAttached.Checked = value; }
        }

        /// <summary>
        /// Gets or sets the bay unit value.
        /// </summary>
        public int BayAddress
        {
            get
            {
                // Port type 11 uses the numeric boxBayAddress, and every other port type uses the
                // mBayAddress list of 0..254 filled by PrepareComponents. Both branches read
                // mDefaultConn, so this property relies on the dialog having been built with
                // connection parameters.
                if (mDefaultConn.PortType != 11)
                {
                    if (mBayAddress.SelectedItem == null)
                    {
                        // Falls back to the first entry, "0", when nothing is selected. This
                        // selection change happens even when the value is then discarded below.
                        mBayAddress.SelectedIndex = 0;
                    }

                    // An unattached device reports bay 0 whatever the list shows.
                    if (!mCBDeviceAttached.Checked)
                    {
                        return 0;
                    }

                    // Entries are numeric strings whose index equals their number, so index 12
                    // holds "12" and reads back as 12.
                    return Convert.ToInt32(mBayAddress.SelectedItem);
                }

                return Convert.ToInt32(boxBayAddress.Value);
            }
            set
            {
                if (mDefaultConn.PortType != 11)
                {
                    // Values outside 1..254, including 0 and 255, are ignored and leave the
                    // current selection as it was.
                    if (value >= 1 && value < 255)
                    {
                        // Selecting by text matches the string entries. The null check picks the
                        // first entry when no entry matches.
                        mBayAddress.SelectedItem = value.ToString();

                        if (mBayAddress.SelectedItem == null)
                        {
                            mBayAddress.SelectedIndex = 0;
                        }
                    }
                }
                else
                {
                    if (value >= 1 && value < 255)
                    {
                        // The 1..254 check lies inside every range PrepareComponents gives
                        // boxBayAddress, whether the designer 1..254 or 0..254 for device type 3.
                        boxBayAddress.Value = value;
                    }
                }
            }
        }

        /// <summary>
        /// Gets/sets the Ethernet address.
        /// </summary>
        public string IPAddress
        {
            get { return mIPAddress.Text; }
            set
            {
                if ((value == null) || (value.Trim().Length == 0))
                    mIPAddress.Text = "0.0.0.0";
                else
                    mIPAddress.Text = value;
            }
        }

        /// <summary>
        /// Gets/sets the TCP port.
        /// </summary>
        public int TcpPort
        {
            // The designer limits mTBPort to 0..65535, so the cast to int stays in range.
            get { return (int)mTBPort.Value; }
            set { mTBPort.Value = value; }
        }

        /// <summary>
        /// Gets serial tab page.
        /// </summary>
        public TabPage SerialPage
        {
            // These page getters let SetTabsVisibility re-add pages after TabPages.Clear, when the
            // removed pages are no longer reachable through the tab control.
            get { return tabPageSerial; }
        }

        /// <summary>
        /// Gets modem tab page.
        /// </summary>
        public TabPage ModemPage
        {
            get { return tabPageModem; }
        }

        /// <summary>
        /// Gets Ethernet tab page.
        /// </summary>
        public TabPage EthernetPage
        {
            get { return tabPageEthernet; }
        }

        /// <summary>
        /// Gets Transaction values tab page.
        /// </summary>
        public TabPage TransactionValuesPage
        {
            get { return tabPageTransactionValues; }
        }

        /// <summary>
        /// Gets Credentials tab page.
        /// </summary>
        public TabPage CredentialsPage
        {
            get { return tabPageCredentials; }
        }

        /// <summary>
        /// Gets/sets the Ethernet port.
        /// </summary>
        public int EthernetPort
        {
            get
            {
                // With a fixed incoming port checked, the typed number is returned; otherwise the
                // value stored by the setter is returned. An empty fixed-port box makes
                // Convert.ToInt32 throw here, whereas FixedIncomingTCPPort returns 0 for it.
                if (mCBFixedPort.Checked)
                    return Convert.ToInt32(mFixedPort.Text);

                return mPortNumberTmp;
            }
            set
            {
                if (value > int.MaxValue)
                    return;

                // The value is only stored; no control on the dialog shows it.
                mPortNumberTmp = value;
            }
        }

        /// <summary>
        /// Gets/sets the modem.
        /// </summary>
        public string Modem
        {
            get { return mConnectUsing.Text; }
            set
            {
                // Skips the search when the list is empty. The constructor puts a single empty
                // entry in the list when no modem is available.
                if (mConnectUsing.Items.Count > 0)
                {
                    foreach (var item in mConnectUsing.Items)
                    {
                        if (item.ToString().Equals(value))

                            mConnectUsing.Text = value;
                    }
                }
            }
        }

        /// <summary>
        /// Gets/sets the country code.
        /// </summary>
        public string CountryCode
        {
            get { return mTbCountryCode.Text; }
            // The designer limits mTbCountryCode to 0..2147483647. The text is passed through
            // without conversion, as with AreaCode.
            set { mTbCountryCode.Text = value; }
        }

        /// <summary>
        /// Gets/sets the area code.
        /// </summary>
        public string AreaCode
        {
            get { return mTbAreaCode.Text; }
            set { mTbAreaCode.Text = value; }
        }

        /// <summary>
        /// Gets/sets the phone number.
        /// </summary>
        public string PhoneNumber
        {
            get { return mTbPhoneNumber.Text; }
            set { mTbPhoneNumber.Text = value; }
        }

        /// <summary>
        /// Gets/set wether to use country and area code or not. To use the country and area code only modem is not enough.
        /// </summary>
        public bool UseCountryAndAreaCode
        {
            get { return mCBUseCountryAndAreaCode.Checked; }
            // Toggling raises mCBUseCountryAndAreaCode_CheckedChanged, which enables or disables
            // the country and area code boxes.
            set { mCBUseCountryAndAreaCode.Checked = value; }
        }

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the DialogConnections class.
        /// </summary>
        /// <param name="connParams">Connection parameters.</param>
        /// <param name="deviceType">Device type.</param>
        /// <param name="protocolType">Protocol type.</param>
        /// <param name="showAll">to show all.</param>
        public DialogConnections(ConnectionParameters connParams, int deviceType, int protocolType, bool showAll)
            : this(connParams, deviceType, protocolType, showAll, null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the DialogConnections class.
        /// </summary>
        /// <param name="connParams">Connection parameters.</param>
        /// <param name="deviceType">Device type.</param>
        /// <param name="protocolType">Protocol type.</param>
        /// <param name="showAll">to show all.</param>
        /// <param name="connElement">The connection element.</param>
        public DialogConnections(ConnectionParameters connParams, int deviceType, int protocolType, bool showAll, IElement connElement)
        {
            // The device type, show-all flag and element are stored first because the modem
            // lookup, PrepareComponents and the password handling below read them.
            this.mDeviceType = deviceType;
            mShowAll = showAll;
            mConnectionElement = connElement;

            // Creates every control, so no control may be touched before this call.
            InitializeComponent();

            // The presenter must exist before the lists below, which come from its
            // ConnectionsManager.
            mPresenter = new DialogConnectionPresenter(this);

            mDefaultConn = connParams;
            // Drops the designer's COM1 and COM2 entries so only the names reported by
            // GetComPortNames remain.
            boxComPort.Items.Clear();

            var comPorts = mPresenter.ConnectionsManager.GetComPortNames();

            mConnectUsing.Items.Clear();
            // Modems are looked up by device type. With none, a single empty entry keeps the list
            // non-empty for Modem, ConnectUsing and setmConnectUsingWidth.
            if (mPresenter.ConnectionsManager.GetAvailableModems(this.mDeviceType).Count != 0)
            {
                foreach (KeyValuePair<int, string> element in mPresenter.ConnectionsManager.GetAvailableModems(this.mDeviceType))
                {
                    mConnectUsing.Items.Add(element.Value);
                }
            }
            else
            {
                mConnectUsing.Items.Add(string.Empty);
            }

            boxComPort.Items.AddRange(comPorts);
            // Selects the first port so COMPort reads a real name even if no connection is loaded
            // later.
            if (boxComPort.Items.Count > 0)
            {
                boxComPort.SelectedIndex = 0;
            }

            mLineAddress.Items.Clear();
            mLineAddress.Items.Add("0");                 // Standard choice

            // Localizes the texts before the layout is prepared. ChangeLanguage ends with
            // UpdateIPControls, which reads mDefaultConn assigned above.
            ChangeLanguage(LanguageResources.Manager);

            // Default fixed incoming port, overwritten when a loaded connection carries its own
            // port.
            mFixedPort.Text = FixedPortNumber.ToString();

            ToolTip toolTip1 = new ToolTip();
            // Keeps the fixed-port tooltip on screen for 15 seconds.
            toolTip1.AutoPopDelay = 15000;
            toolTip1.SetToolTip(mCBFixedPort, LanguageResources.GetString("ThisOptionWorksFullyOnlyForTLS"));

            // Must run before SetConnection. It sets the address ranges that RelayAddress checks
            // against and fills the bay address list that BayAddress selects from.
            PrepareComponents();

            // An element that is not a DataConnection, or null, arrives here as null and loading
            // is skipped, leaving the designer defaults and all tab pages.
            SetConnection(connElement as DataConnection);

            // For device type 1 the password box takes at most 4 characters and, through the
            // ES_NUMBER style, only digits. OnPasswordKeyPressed skips its letter filter for this
            // type.
            if (deviceType == 1)
            {
                boxPassword.MaxLength = 4;
                int style = User32.GetWindowLong(boxPassword.Handle, GWL_STYLE);
                User32.SetWindowLong(boxPassword.Handle, GWL_STYLE, style | ES_NUMBER);
            }

            // The password row is hidden for protocol types 1, 3 and 6, for device type 12, and
            // for port types 10 and 11 when parameters are given.
            if (protocolType == 1 ||
                deviceType == 12 ||
                (connParams != null && (connParams.PortType == 10 ||
                connParams.PortType == 11)) ||
                protocolType == 3 ||
                protocolType == 6)
            {
                labelPassword.Visible = false;
                boxPassword.Visible = false;
            }
        }

        /// <summary>
        /// Initializes a new instance of the DialogConnections class.
        /// </summary>
        /// <param name="connParams">Connection parameters.</param>
        /// <param name="deviceType">Device type.</param>
        /// <param name="protocolType">Protocol type.</param>
        public DialogConnections(ConnectionParameters connParams, int deviceType, int protocolType)
            : this(connParams, deviceType, protocolType, false, null)
        {
        }

        /// <summary>
        /// Sets the visibility of the tabs based on the port type of the selected connection type.
        /// </summary>
        /// <param name="portType">Port type.</param>
        /// <param name="deviceType">Device type.</param>
        public void SetTabsVisibility(int portType, int deviceType)
        {
            bool serialTabVisible = false;
            bool modemTabVisible = false;
            bool ethernetTabVisible = false;
            bool valuesTabVisible = false;
            bool credentialsPageVisible = false;

            // Maps the port type to pages. Port type 5 shows Modem and Transaction Values. Port
            // type 2 with device type 13 shows only Serial, because port types 1-4 and 6-9 drop
            // Transaction Values for device types 13 and 14.
            switch (portType)
            {
                case 6:
                case 7:
                case 8:
                    valuesTabVisible = deviceType != 13 && deviceType != 14;
                    ethernetTabVisible = true;
                    break;

                case 1:
                case 2:
                case 3:
                case 4:
                case 9:
                    serialTabVisible = true;
                    valuesTabVisible = deviceType != 13 && deviceType != 14;
                    break;

                case 5:
                    valuesTabVisible = true;
                    modemTabVisible = true;
                    break;

                // Port type 10 shows only Serial and 11 only Ethernet; 12 and 13 each add
                // Credentials to their pages.
                case 10:
                    serialTabVisible = true;
                    break;

                case 11:
                    ethernetTabVisible = true;
                    break;

                case 12:
                    serialTabVisible = true;
                    valuesTabVisible = true;
                    credentialsPageVisible = true;
                    break;

                case 13:
                    valuesTabVisible = true;
                    modemTabVisible = true;
                    credentialsPageVisible = true;
                    break;

                // Any other port type, such as 0, shows Serial, Ethernet and Transaction Values.
                default:
                    serialTabVisible = true;
                    valuesTabVisible = true;
                    ethernetTabVisible = true;
                    break;
            }

            // Finds the tab control by name inside the form's first child, the outer table layout.
            // The cast yields null if that structure changes.
            var tabCtrl = this.Controls[0].Controls["tabControl"] as TabControl;

            // Removing every page and re-adding the chosen ones gives a fixed order: Serial,
            // Modem, Ethernet, Transaction Values, Credentials. This differs from the designer
            // order.
            tabCtrl.TabPages.Clear();

            if (serialTabVisible)
                tabCtrl.TabPages.Add(SerialPage);

            if (modemTabVisible)
                tabCtrl.TabPages.Add(ModemPage);

            if (ethernetTabVisible)
                tabCtrl.TabPages.Add(EthernetPage);

            if (valuesTabVisible)
                tabCtrl.TabPages.Add(TransactionValuesPage);

            if (credentialsPageVisible)
                tabCtrl.TabPages.Add(CredentialsPage);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DialogConnections"/> class.
        /// </summary>
        public DialogConnections()
            : this(null, -1, -1, false, null)
        {
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        /// Prepared components.
        /// </summary>
        private void PrepareComponents()
        {
            // Without default parameters the designer states are kept, and the bay address list
            // stays unfilled.
            if (mDefaultConn == null)
                return;

            // Show-all mode makes every serial, transaction, Ethernet and modem control visible
            // and enabled, ignoring the per-parameter flags.
            if (mShowAll)
            {
                #region ShowAll

                boxRelayAddress.Visible = true;
                boxRelayAddressEth.Visible = true;
                labelRelayAddress.Visible = true;
                labelRelayAddressEth.Visible = true;

                boxRelayAddress.Enabled = true;
                boxRelayAddressEth.Enabled = true;
                labelRelayAddress.Enabled = true;
                labelRelayAddressEth.Enabled = true;

                //should have the ability to change comport
                boxComPort.Visible = true;
                labelComPort.Visible = true;
                // A single "---" entry from GetComPortNames leaves the COM port list disabled even
                // in show-all mode.
                if (boxComPort.Items.Count == 1 && (boxComPort.Items[0] as String).Equals("---"))
                {
                    boxComPort.Enabled = false;
                }
                else
                {
                    boxComPort.Enabled = true;
                }

                labelComPort.Enabled = true;

                boxBaudRate.Visible = true;
                labelBaudRate.Visible = true;

                boxBaudRate.Enabled = true;
                labelBaudRate.Enabled = true;

                labelFraming.Visible = true;
                boxFraming.Visible = true;

                labelFraming.Enabled = true;
                boxFraming.Enabled = true;

                // and transactions values
                labelBusyHoldoffTime.Visible = true;
                boxBusyHoldoffTime.Visible = true;

                labelBusyHoldoffTime.Enabled = true;
                boxBusyHoldoffTime.Enabled = true;

                labelBusyCount.Visible = true;
                boxBusyCount.Visible = true;

                labelBusyCount.Enabled = true;
                boxBusyCount.Enabled = true;

                labelResetResponseTime.Visible = true;
                boxResetResponseTime.Visible = true;

                labelResetResponseTime.Enabled = true;
                boxResetResponseTime.Enabled = true;

                boxResponseTime.Visible = true;
                labelResponseTime.Visible = true;

                boxResponseTime.Enabled = true;
                labelResponseTime.Enabled = true;

                boxTryCount.Visible = true;
                labelTryCount.Visible = true;

                boxTryCount.Enabled = true;
                labelTryCount.Enabled = true;

                labelTransmitDelay.Visible = true;
                boxTransmitDelay.Visible = true;

                labelTransmitDelay.Enabled = true;
                boxTransmitDelay.Enabled = true;

                boxGlobalTransmitTime.Visible = true;
                labelGlobalTransmitTime.Visible = true;

                boxGlobalTransmitTime.Enabled = true;
                labelGlobalTransmitTime.Enabled = true;

                boxParity.Visible = true;
                labelParity.Visible = true;

                boxParity.Enabled = true;
                labelParity.Enabled = true;

                checkRTS.Visible = true;
                checkRTSOnSend.Visible = true;
                checkDTR.Visible = true;
                checkRTS.Enabled = true;
                checkRTSOnSend.Enabled = true;
                checkDTR.Enabled = true;

                boxStopBits.Visible = true;
                labelStopBits.Visible = true;

                boxStopBits.Enabled = true;
                labelStopBits.Enabled = true;

                boxDataBits.Visible = true;
                labelDataBits.Visible = true;

                boxDataBits.Enabled = true;
                labelDataBits.Enabled = true;
                // Only the framing group is made visible here; the main settings group keeps its
                // designer state.
                groupBoxFraming.Visible = true;

                // Public Ethernet Settings
                mLblBayAddress.Visible = true;
                // This branch does not touch mCBDeviceAttached, boxBayAddress or
                // mLblBayAddressSFTP, so they keep their designer states. mLblIPAddress is made
                // visible but not enabled here.
                mLblIPAddress.Visible = true;
                mLblPort.Visible = true;
                mLblFixedPort.Visible = true;

                mLblBayAddress.Enabled = true;
                mLblPort.Enabled = true;
                mLblFixedPort.Enabled = true;

                mIPAddress.Visible = true;
                mTBPort.Visible = true;
                mBayAddress.Visible = true;
                mFixedPort.Visible = true;

                mIPAddress.Enabled = true;
                mTBPort.Enabled = true;
                mBayAddress.Enabled = true;
                mFixedPort.Enabled = true;

                //public modem settings

                mLblConnectUsing.Visible = true;
                mLblConnectUsing.Enabled = true;
                mConnectUsing.Visible = true;
                mConnectUsing.Enabled = true;

                mLblCountryCode.Visible = true;
                mLblCountryCode.Enabled = true;
                mTbCountryCode.Visible = true;
                mTbCountryCode.Enabled = true;

                mLblAreaCode.Visible = true;
                mLblAreaCode.Enabled = true;
                mTbAreaCode.Visible = true;
                mTbAreaCode.Enabled = true;

                mLblPhoneNumber.Visible = true;
                mLblPhoneNumber.Enabled = true;
                mTbPhoneNumber.Visible = true;
                mTbPhoneNumber.Enabled = true;

                mLblDeviceAddress.Visible = true;
                mLblDeviceAddress.Enabled = true;

                mDeviceAddressModem.Visible = true;
                mDeviceAddressModem.Enabled = true;

                mLblLineAddress.Visible = true;
                mLblLineAddress.Enabled = true;
                mLineAddress.Visible = true;
                mLineAddress.Enabled = true;

                mCBUseCountryAndAreaCode.Visible = true;
                mCBUseCountryAndAreaCode.Enabled = true;

                #endregion ShowAll
            }
            else
            {
                #region NotShowAll

                // Each parameter type gives two answers. The Or-test with AvailableForDevice
                // decides whether a row is shown, and the plain test with AvailableForConnection
                // decides whether it can be edited.
                boxRelayAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForDevice);
                labelRelayAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForDevice);

                boxRelayAddress.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForConnection);
                labelRelayAddress.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForConnection);

                boxRelayAddressEth.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForDevice);
                labelRelayAddressEth.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForDevice);

                boxRelayAddressEth.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForConnection);
                labelRelayAddressEth.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForConnection);

                //should have the ability to change comport
                boxComPort.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeComPort, AvailableForDevice);
                labelComPort.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeComPort, AvailableForDevice);
                // A lone "---" entry disables the COM port list whatever the flags say, while its
                // label still follows the flag.
                if (boxComPort.Items.Count == 1 && (boxComPort.Items[0] as String).Equals("---"))
                {
                    boxComPort.Enabled = false;
                }
                else
                {
                    boxComPort.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeComPort, AvailableForConnection);
                }

                labelComPort.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeComPort, AvailableForConnection);

                boxBaudRate.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBaudRate, AvailableForDevice);
                labelBaudRate.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBaudRate, AvailableForDevice);

                boxBaudRate.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBaudRate, AvailableForConnection);
                labelBaudRate.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBaudRate, AvailableForConnection);

                labelFraming.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFraming, AvailableForDevice);
                boxFraming.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFraming, AvailableForDevice);

                labelFraming.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeFraming, AvailableForConnection);
                boxFraming.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeFraming, AvailableForConnection);

                // and transactions values
                labelBusyHoldoffTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBusyHoldOff, AvailableForDevice);
                boxBusyHoldoffTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBusyHoldOff, AvailableForDevice);

                labelBusyHoldoffTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBusyHoldOff, AvailableForConnection);
                boxBusyHoldoffTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBusyHoldOff, AvailableForConnection);

                labelBusyCount.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBusyCount, AvailableForDevice);
                boxBusyCount.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBusyCount, AvailableForDevice);

                labelBusyCount.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBusyCount, AvailableForConnection);
                boxBusyCount.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBusyCount, AvailableForConnection);

                labelResetResponseTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeResetResponse, AvailableForDevice);
                boxResetResponseTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeResetResponse, AvailableForDevice);

                labelResetResponseTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeResetResponse, AvailableForConnection);
                boxResetResponseTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeResetResponse, AvailableForConnection);

                boxResponseTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeResponseTime, AvailableForDevice);
                labelResponseTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeResponseTime, AvailableForDevice);

                boxResponseTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeResponseTime, AvailableForConnection);
                labelResponseTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeResponseTime, AvailableForConnection);

                boxTryCount.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeTryCount, AvailableForDevice);
                labelTryCount.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeTryCount, AvailableForDevice);

                boxTryCount.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeTryCount, AvailableForConnection);
                labelTryCount.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeTryCount, AvailableForConnection);

                labelTransmitDelay.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeTransmitDelayTime, AvailableForDevice);
                boxTransmitDelay.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeTransmitDelayTime, AvailableForDevice);

                labelTransmitDelay.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeTransmitDelayTime, AvailableForConnection);
                boxTransmitDelay.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeTransmitDelayTime, AvailableForConnection);

                boxGlobalTransmitTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeGlobalTransmitTime, AvailableForDevice);
                labelGlobalTransmitTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeGlobalTransmitTime, AvailableForDevice);

                boxGlobalTransmitTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeGlobalTransmitTime, AvailableForConnection);
                labelGlobalTransmitTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeGlobalTransmitTime, AvailableForConnection);

                boxParity.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeParity, AvailableForDevice);
                labelParity.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeParity, AvailableForDevice);

                boxParity.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeParity, AvailableForConnection);
                labelParity.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeParity, AvailableForConnection);

                checkRTS.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeActiveRTS, AvailableForDevice);
                checkRTSOnSend.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeActiveRTSOnSend, AvailableForDevice);
                checkDTR.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeActiveDTR, AvailableForDevice);

                checkRTS.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeActiveRTS, AvailableForConnection);
                checkRTSOnSend.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeActiveRTSOnSend, AvailableForConnection);
                checkDTR.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeActiveDTR, AvailableForConnection);

                boxStopBits.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeStopBits, AvailableForDevice);
                labelStopBits.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeStopBits, AvailableForDevice);

                boxStopBits.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeStopBits, AvailableForConnection);
                labelStopBits.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeStopBits, AvailableForConnection);

                boxDataBits.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDataBits, AvailableForDevice);
                labelDataBits.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDataBits, AvailableForDevice);

                boxDataBits.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDataBits, AvailableForConnection);
                labelDataBits.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDataBits, AvailableForConnection);

                // Public Ethernet Settings
                mLblBayAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, AvailableForDevice);
                mLblIPAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeIPAddress, AvailableForDevice);
                mLblPort.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, AvailableForDevice);
                mLblFixedPort.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, AvailableForDevice);

                // From here on, Enabled for the Ethernet, modem and bay controls uses the Or-test
                // with AvailableForConnection rather than the plain test used for the serial and
                // transaction controls.
                mLblBayAddress.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, AvailableForConnection);
                mLblPort.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, AvailableForConnection);
                mLblFixedPort.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, AvailableForConnection);

                mIPAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeIPAddress, AvailableForDevice);
                mTBPort.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, AvailableForDevice);
                mBayAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, AvailableForDevice);
                mFixedPort.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, AvailableForDevice);

                mIPAddress.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeIPAddress, AvailableForConnection);
                mTBPort.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, AvailableForConnection);
                mBayAddress.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, AvailableForConnection);
                mFixedPort.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, AvailableForConnection);

                mCBDeviceAttached.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAttachedToBay, AvailableForDevice);
                mCBDeviceAttached.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAttachedToBay, AvailableForConnection);

                //public modem settings
                mLblConnectUsing.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeAvailableModem, AvailableForDevice);
                mConnectUsing.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeAvailableModem, AvailableForDevice);

                mConnectUsing.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeAvailableModem, AvailableForConnection);

                mLblCountryCode.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeCountryCode, AvailableForDevice);
                mTbCountryCode.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeCountryCode, AvailableForDevice);

                mTbCountryCode.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeCountryCode, AvailableForConnection);

                mLblAreaCode.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeAreaCode, AvailableForDevice);
                mTbAreaCode.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeAreaCode, AvailableForDevice);

                mTbAreaCode.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeAreaCode, AvailableForConnection);

                mLblPhoneNumber.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypePhoneNumber, AvailableForDevice);
                mTbPhoneNumber.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypePhoneNumber, AvailableForDevice);

                mTbPhoneNumber.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypePhoneNumber, AvailableForConnection);

                mLblDeviceAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForDevice);
                mDeviceAddressModem.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForDevice);

                mDeviceAddressModem.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, AvailableForConnection);

                mLblLineAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeLineAddress, AvailableForDevice);
                mLineAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeLineAddress, AvailableForDevice);

                mLineAddress.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeLineAddress, AvailableForConnection);

                mCBUseCountryAndAreaCode.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeUseCountryAndAreaCode, AvailableForDevice);
                mCBUseCountryAndAreaCode.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeUseCountryAndAreaCode, AvailableForConnection);

                // BAY Address box

                boxBayAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, AvailableForDevice);
                boxBayAddress.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, AvailableForConnection);
                mLblBayAddressSFTP.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, AvailableForDevice);
                mLblBayAddressSFTP.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, AvailableForConnection);

                // The framing group is shown when at least one of its four rows is shown;
                // otherwise it is hidden as a whole.
                bool groupBoxVisible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFraming, AvailableForDevice) ||
                                       ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeParity, AvailableForDevice) ||
                                       ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDataBits, AvailableForDevice) ||
                                       ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeStopBits, AvailableForDevice);

                groupBoxFraming.Visible = groupBoxVisible;

                // Port type 3 or constructor device type 9 narrows all three address boxes to
                // 6..34. Port type 2 with device type 1 caps the serial and modem boxes at 247. A
                // NumericUpDown whose Minimum rises above its Value moves the Value up to the new
                // minimum.
                if (mDefaultConn.PortType == 3 || mDeviceType == 9)
                {
                    boxRelayAddress.Minimum = 6;
                    boxRelayAddress.Maximum = 34;

                    boxRelayAddressEth.Minimum = 6;
                    boxRelayAddressEth.Maximum = 34;

                    mDeviceAddressModem.Minimum = 6;
                    mDeviceAddressModem.Maximum = 34;

                }
                else if (mDefaultConn.PortType == 2 && mDefaultConn.DeviceType == 1)
                {
                    boxRelayAddress.Maximum = 247;

                    mDeviceAddressModem.Minimum = 1;
                    mDeviceAddressModem.Maximum = 247;
                }

                // Device type 3 widens every address box, bay box included, to 0..254. Because it
                // runs after the checks above, it takes precedence: port type 3 with device type 3
                // ends with 0..254.
                if (mDefaultConn.DeviceType == 3)
                {
                    boxRelayAddress.Minimum = 0;
                    boxRelayAddress.Maximum = 254;

                    boxRelayAddressEth.Minimum = 0;
                    boxRelayAddressEth.Maximum = 254;

                    mDeviceAddressModem.Minimum = 0;
                    mDeviceAddressModem.Maximum = 254;

                    boxBayAddress.Minimum = 0;
                    boxBayAddress.Maximum = 254;
                }

                // Device types 13 and 14 use the plain Port box, mTBPort, instead of the fixed
                // incoming port controls. Every other device type hides the Port row.
                if (mDefaultConn.DeviceType == 13 ||
                    mDefaultConn.DeviceType == 14)
                {
                    mCBFixedPort.Visible = false;
                    mFixedPort.Visible = false;
                    mLblFixedPort.Visible = false;
                }
                else
                {
                    mLblPort.Visible = false;
                    mTBPort.Visible = false;
                }

                // SFTP ports
                if (mDefaultConn.PortType == 11)
                {
                    // Port type 11 swaps the bay address list and its label for the numeric box
                    // and its own label, and hides the fixed-port checkbox. BayAddress uses the
                    // same port type test to choose which control to read.
                    boxBayAddress.Visible = true;
                    mBayAddress.Visible = false;
                    mLblBayAddressSFTP.Visible = true;
                    mLblBayAddress.Visible = false;
                    mCBFixedPort.Visible = false;
                }
                else
                {
                    // Other port types hide the numeric bay box and its label, overriding the
                    // flag-based visibility set above.
                    boxBayAddress.Visible = false;
                    mLblBayAddressSFTP.Visible = false;
                }

                #endregion NotShowAll
            }

            // Fills the bay list with "0" to "254", 255 entries, in both modes, so each index
            // equals its number.
            for (int i = 0; i < 255; ++i)
            {
                mBayAddress.Items.Add(i.ToString());
            }

            // Index 1 selects "1", the bay shown before SetConnection loads a connection.
            mBayAddress.SelectedIndex = 1;

            // Brings the dependent states in line with the checkboxes: RTS against RTS-on-send,
            // bay and fixed-port enabling, the modem list width and the country and area boxes.
            // This overrides the Enabled values set above for those controls.
            UpdateActivateRTSSignals();
            UpdateIPControls();
            UpdateModemConnectionControls();
        }

        /// <summary>
        /// Gets connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void GetConnection(DataConnection conn)
        {
            // Dispatches on the runtime type, testing serial first, then modem, then Ethernet; any
            // other type is left untouched.
            var serialConn = conn as DataSerialConnection;

            if (serialConn != null)
            {
                // Returns after the first match, so the values are copied into one shape only.
                GetSerialConnection(serialConn);
                return;
            }

            if (conn is DataModemConnection)
            {
                var serModemConn = conn as DataModemConnection;
                GetModemConnection(serModemConn);
                return;
            }

            var eth = conn as DataEthernetConnection;
            if (eth != null)
            {
                GetEthernetConnection(eth);
            }
        }

        /// <summary>
        /// Sets connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void SetConnection(DataConnection conn)
        {
            // A null connection leaves everything as it is, including mConnectionElement and the
            // tab pages.
            if (conn == null)
                return;
            // From now on, duplicate-name checks compare against this connection's siblings.
            mConnectionElement = conn;
            var serialConn = conn as DataSerialConnection;
            if (serialConn != null)
                SetSerialConnection(serialConn);
            else if (conn is DataModemConnection)
            {
                var serModemConn = conn as DataModemConnection;
                SetModemConnection(serModemConn);
            }
            else
            {
                var eth = conn as DataEthernetConnection;
                if (eth != null)
                    SetEthernetConnection(eth);
            }

            // Tabs follow the connection's port type and the device type of the nearest DataDevice
            // ancestor. Without such an ancestor the device type is 0, which keeps Transaction
            // Values for the port types that hide it only for device types 13 and 14.
            var dev = conn.GetFirstParentByType<DataDevice>();
            SetTabsVisibility((int)conn.PortType, dev == null ? 0 : dev.DeviceType);
        }

        /// <summary>
        /// Sets connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void SetConnection(ConnectionParameters conn)
        {
            if (conn == null)
                return;
            // Copies every field whatever the port type; controls on hidden pages simply hold the
            // values.
            this.ConnectionName = conn.Name;
            this.Password = conn.Password;
            this.IPAddress = conn.IPAddress;
            // Both port controls receive FixedIncomingPort, and GetConnection decides which one is
            // read back.
            this.TcpPort = conn.FixedIncomingPort;

            this.UseFixedIncomingTCPPort = conn.UseFixedIncomingTCPPort;
            this.FixedIncomingTCPPort = conn.FixedIncomingPort;
            this.DeviceAttachedToBayUnit = conn.DeviceAttachedToBay;

            // BayAddress ignores values outside 1..254, so a stored 0 keeps the current selection.
            this.BayAddress = conn.BayAddres;

            this.COMPort = conn.ComPort;
            // RelayAddress falls back to the box minimum for an out-of-range address.
            this.RelayAddress = conn.DeviceAddress;
            this.BaudRate = conn.BaudRate;
            this.Parity = conn.Parity;
            this.DataBits = conn.DataBits;
            this.StopBits = conn.StopBits;
            this.BusyCount = conn.BusyCount;
            this.BusyHoldoffTime = conn.BusyHoldOff;
            this.TryCount = conn.TryCount;
            this.ResetResponseTime = conn.ResetResponse;
            this.ResponseTime = conn.ResponseTime;
            this.TransmitDelay = conn.TransmitDelayTime;
            this.GlobalTransmitTime = conn.GlobalTransmitTime;
            // ActivateRTS must come before ActivateRTSOnSend. Turning RTS-on-send on saves the
            // current RTS box as the remembered state before disabling it.
            this.ActivateRTS = conn.ActiveRTS;
            this.ActivateRTSOnSend = conn.ActiveRTSOnSend;
            this.ActivateDTR = conn.ActiveDTR;
            // Framing is set after parity, data bits and stop bits. A 10- or 11-bit framing that
            // changes the selection rewrites those three: Framing 10 with Parity 2 ends with
            // parity None, 8 data bits and 1 stop bit. Only <discrete> keeps the loaded values.
            this.Framing = conn.Framing;
            this.ConnectUsing = conn.AvailableModem;
            this.CountryCode = conn.CountryCode;
            this.AreaCode = conn.AreaCode;
            this.PhoneNumber = conn.PhoneNumber;
            this.LineAddress = conn.LineAddress;
            this.UseCountryAndAreaCode = conn.UseCountryAndAreaCode;

            // The visible pages follow the loaded port and device type.
            SetTabsVisibility(conn.PortType, conn.DeviceType);
        }

        /// <summary>
        /// Gets connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void GetConnection(ConnectionParameters conn)
        {
            // Reads every property back. The int getters parse box texts, and BayAddress may
            // change the bay selection while it is read.
            if (conn == null)
                return;
            conn.Name = this.ConnectionName;
            conn.Password = this.Password;
            conn.IPAddress = this.IPAddress;
            // FixedIncomingPort is assigned twice. The value left is FixedIncomingTCPPort from the
            // fixed-port box, or 0 when that box is empty.
            conn.FixedIncomingPort = this.TcpPort;
            conn.UseFixedIncomingTCPPort = this.UseFixedIncomingTCPPort;
            conn.FixedIncomingPort = this.FixedIncomingTCPPort;
            conn.DeviceAttachedToBay = this.DeviceAttachedToBayUnit;
            conn.BayAddres = this.BayAddress;
            conn.ComPort = this.COMPort;
            conn.DeviceAddress = this.RelayAddress;
            conn.BaudRate = this.BaudRate;
            conn.Parity = this.Parity;
            conn.DataBits = this.DataBits;
            conn.StopBits = this.StopBits;
            conn.BusyCount = this.BusyCount;
            conn.BusyHoldOff = this.BusyHoldoffTime;
            conn.TryCount = this.TryCount;
            conn.ResetResponse = this.ResetResponseTime;
            conn.ResponseTime = this.ResponseTime;
            conn.TransmitDelayTime = this.TransmitDelay;
            conn.GlobalTransmitTime = this.GlobalTransmitTime;
            conn.ActiveRTS = this.ActivateRTS;
            conn.ActiveRTSOnSend = this.ActivateRTSOnSend;
            conn.ActiveDTR = this.ActivateDTR;
            conn.Framing = this.Framing;
            conn.AvailableModem = this.ConnectUsing;
            conn.CountryCode = this.CountryCode;
            conn.AreaCode = this.AreaCode;
            conn.PhoneNumber = this.PhoneNumber;
            conn.LineAddress = this.LineAddress;
            conn.UseCountryAndAreaCode = this.UseCountryAndAreaCode;
        }

        /// <summary>
        /// Sets Ethernet connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void SetEthernetConnection(DataEthernetConnection conn)
        {
            if (conn == null)
                return;

            ConnectionName = conn.Name;
            Password = conn.Password;

            IPAddress = conn.EthernetAddress;
            // The device port goes into both mTBPort and the fixed-port box. GetEthernetConnection
            // reads mTBPort for device types 13 and 14 and the fixed-port box otherwise.
            TcpPort = conn.EthernetPort;

            this.UseFixedIncomingTCPPort = conn.UseFixedIncomingPort;
            this.FixedIncomingTCPPort = conn.EthernetPort;

            this.DeviceAttachedToBayUnit = conn.DeviceAttachedToBay;

            // The bus number is shown as the bay address, and BayAddress picks the numeric box or
            // the list by port type.
            this.BayAddress = conn.Bus;

            this.RelayAddress = conn.DeviceAddress;
            this.BusyCount = conn.BusyCount;
            this.BusyHoldoffTime = conn.BusyHoldoff;
            this.TryCount = conn.TryCount;
            this.ResetResponseTime = conn.ResetResponse;
            this.ResponseTime = conn.Response;
            this.TransmitDelay = conn.TransmitDelay;
            this.GlobalTransmitTime = conn.GlobalTransmit;
        }

        /// <summary>
        /// Sets SFTP (SSH File Transfer) connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void SetSFTPConnection(DataSFTPExtPlatformConnection conn)
        {
            // Fills the same controls, field for field, as SetEthernetConnection, taking the
            // values from the SFTP connection type.
            if (conn == null)
            {
                return;
            }

            ConnectionName = conn.Name;
            Password = conn.Password;

            IPAddress = conn.EthernetAddress;
            TcpPort = conn.EthernetPort;

            UseFixedIncomingTCPPort = conn.UseFixedIncomingPort;
            FixedIncomingTCPPort = conn.EthernetPort;

            DeviceAttachedToBayUnit = conn.DeviceAttachedToBay;

            BayAddress = conn.Bus;

            RelayAddress = conn.DeviceAddress;
            BusyCount = conn.BusyCount;
            BusyHoldoffTime = conn.BusyHoldoff;
            TryCount = conn.TryCount;
            ResetResponseTime = conn.ResetResponse;
            ResponseTime = conn.Response;
            TransmitDelay = conn.TransmitDelay;
            GlobalTransmitTime = conn.GlobalTransmit;
        }

        /// <summary>
        /// Sets Serial connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void SetSerialConnection(DataSerialConnection conn)
        {
            if (conn == null)
                return;

            //General
            ConnectionName = conn.Name;
            // Password is upper-cased by its setter, while the same stored password also goes
            // unchanged into the credentials box below.
            Password = conn.Password;

            //references board used
            COMPort = conn.Port;
            RelayAddress = conn.Address;
            BaudRate = conn.BaudRate;

            //references frame used
            Parity = conn.Parity;
            DataBits = conn.DataLen;
            StopBits = conn.StopBits;

            //Transaction values
            BusyCount = conn.BusyCount;
            BusyHoldoffTime = conn.BusyHoldoff;
            TryCount = conn.TryCount;
            ResetResponseTime = conn.ResetResponse;
            ResponseTime = conn.Response;
            TransmitDelay = conn.TransmitDelay;
            GlobalTransmitTime = conn.GlobalTransmit;

            //handshake
            ActivateRTS = conn.ActivateRTS;
            // RTS is set before RTS-on-send, so the loaded RTS state is the one remembered while
            // RTS-on-send disables checkRTS.
            ActivateRTSOnSend = conn.ActivateRTSOnSend;
            ActivateDTR = conn.ActivateDTR;

            // Set last, so a framing of 10 or 11 that changes the selection replaces the parity,
            // data bits and stop bits loaded above.
            Framing = conn.Framing;

            S30Username = conn.Username;
            // The credentials password box receives the stored password without case conversion.
            S30Password = conn.Password;
        }

        /// <summary>
        /// Sets Modem connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void SetModemConnection(DataModemConnection conn)
        {
            if (conn == null)
                return;

            //General
            ConnectionName = conn.Name;
            Password = conn.Password;

            // Modem selects only names that are already in the modem list.
            Modem = conn.AvailableModem; // modem used
            CountryCode = conn.CountryCode;
            AreaCode = conn.AreaCode;
            PhoneNumber = conn.PhoneNumber;

            RelayAddress = conn.Address;

            UseCountryAndAreaCode = conn.UseCountryAndAreaCode;
            // LineAddress falls back to the first entry, "0", when the stored address is not
            // listed.
            LineAddress = conn.LineAddress;

            //Transaction values
            BusyCount = conn.BusyCount;
            BusyHoldoffTime = conn.BusyHoldoff;
            TryCount = conn.TryCount;
            ResetResponseTime = conn.ResetResponse;
            ResponseTime = conn.Response;
            TransmitDelay = conn.TransmitDelay;
            GlobalTransmitTime = conn.GlobalTransmit;

            S30Username = conn.Username;
            S30Password = conn.Password;
        }

        /// <summary>
        /// Gets Ethernet connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void GetEthernetConnection(DataEthernetConnection conn)
        {
            if (conn == null)
                return;

            // General
            conn.Name = ConnectionName;
            conn.Password = Password;

            //transaction values
            conn.EthernetAddress = IPAddress;
            conn.UseFixedIncomingPort = UseFixedIncomingTCPPort;

            // Device types 13 and 14 take the port from mTBPort. Others take FixedIncomingTCPPort,
            // which is 0 when its box is empty. Device type 13 with Port 502 stores 502 whatever
            // the fixed-port box holds.
            if (mDefaultConn.DeviceType == 13 ||
                mDefaultConn.DeviceType == 14)
            {
                conn.EthernetPort = TcpPort;
            }
            else
            {
                conn.EthernetPort = FixedIncomingTCPPort;
            }

            conn.DeviceAttachedToBay = DeviceAttachedToBayUnit;

            // For port types other than 11, a device not attached to a bay gives 0.
            conn.Bus = BayAddress;

            conn.DeviceAddress = RelayAddress;
            conn.BusyCount = BusyCount;
            conn.BusyHoldoff = BusyHoldoffTime;
            conn.TryCount = TryCount;
            conn.ResetResponse = ResetResponseTime;
            conn.Response = ResponseTime;
            conn.TransmitDelay = TransmitDelay;
            conn.GlobalTransmit = GlobalTransmitTime;
        }

        /// <summary>
        /// Gets SFTP (SSH File Transfer) connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void GetSFTPConnection(DataSFTPExtPlatformConnection conn)
        {
            if (conn == null)
            {
                return;
            }

            // General
            conn.Name = ConnectionName;
            conn.Password = Password;

            //transaction values
            conn.EthernetAddress = IPAddress;
            conn.UseFixedIncomingPort = UseFixedIncomingTCPPort;

            // Same port rule as GetEthernetConnection: mTBPort for device types 13 and 14, the
            // fixed-port box otherwise.
            if (mDefaultConn.DeviceType == 13 ||
                mDefaultConn.DeviceType == 14)
            {
                conn.EthernetPort = TcpPort;
            }
            else
            {
                conn.EthernetPort = FixedIncomingTCPPort;
            }

            conn.DeviceAttachedToBay = DeviceAttachedToBayUnit;

            conn.Bus = BayAddress;

            conn.DeviceAddress = RelayAddress;
            conn.BusyCount = BusyCount;
            conn.BusyHoldoff = BusyHoldoffTime;
            conn.TryCount = TryCount;
            conn.ResetResponse = ResetResponseTime;
            conn.Response = ResponseTime;
            conn.TransmitDelay = TransmitDelay;
            conn.GlobalTransmit = GlobalTransmitTime;
        }

        /// <summary>
        /// Gets Serial connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void GetSerialConnection(DataSerialConnection conn)
        {
            if (conn == null)
                return;

            // General
            conn.Name = ConnectionName;
            // Device type 12 takes the password from the Credentials tab with its case kept. Other
            // device types use the upper-cased Password box.
            conn.Password = mDeviceType != 12 ? Password : S30Password;

            //references board used
            conn.Port = COMPort;
            conn.Address = RelayAddress;
            conn.BaudRate = BaudRate;

            //references frame used
            conn.Parity = Parity;
            conn.DataLen = DataBits;
            conn.StopBits = StopBits;

            //transaction values
            conn.BusyCount = BusyCount;
            conn.BusyHoldoff = BusyHoldoffTime;
            conn.TryCount = TryCount;
            conn.ResetResponse = ResetResponseTime;
            conn.Response = ResponseTime;
            conn.TransmitDelay = TransmitDelay;
            conn.GlobalTransmit = GlobalTransmitTime;

            //handshake
            conn.ActivateRTS = ActivateRTS;
            conn.ActivateRTSOnSend = ActivateRTSOnSend;
            conn.ActivateDTR = ActivateDTR;

            conn.Framing = Framing;
            // The username is written for every device type, although only the Credentials tab
            // edits it.
            conn.Username = S30Username;
        }

        /// <summary>
        /// Gets Modem connection.
        /// </summary>
        /// <param name="conn">connection.</param>
        public void GetModemConnection(DataModemConnection conn)
        {
            if (conn == null)
                return;

            // General
            conn.Name = ConnectionName;
            // Same password rule as GetSerialConnection: Credentials tab for device type 12,
            // upper-cased Password box otherwise.
            conn.Password = mDeviceType != 12 ? Password : S30Password;
            conn.AvailableModem = Modem;                //modem used
            conn.CountryCode = CountryCode;
            conn.AreaCode = AreaCode;
            conn.PhoneNumber = PhoneNumber;

            conn.Address = RelayAddress;

            conn.UseCountryAndAreaCode = UseCountryAndAreaCode;
            conn.LineAddress = LineAddress;

            //transaction values
            conn.BusyCount = BusyCount;
            conn.BusyHoldoff = BusyHoldoffTime;
            conn.TryCount = TryCount;
            conn.ResetResponse = ResetResponseTime;
            conn.Response = ResponseTime;
            conn.TransmitDelay = TransmitDelay;
            conn.GlobalTransmit = GlobalTransmitTime;

            conn.Username = S30Username;
        }

        /// <summary>
        /// Handles the click event of the checkBoxUseModem control.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void boxUseModem_CheckedChanged(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Handles the click event of the buttonOK control.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void buttonOK_Click(object sender, EventArgs e)
        {
            // Setting DialogResult on the modal form starts closing it, which runs the validation
            // in OnFormClosing.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// On Form closing.
        /// </summary>
        /// <param name="e">Event data.</param>
        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            // Validation runs only for an OK result; any other result closes without checks.
            if (DialogResult == DialogResult.OK)
            {
                // Every check below runs even after one fails, so every faulty field gets its
                // error icon at once.
                if (!CheckName())
                {
                    e.Cancel = true;
                }

                // Any empty TextBox in the transaction-value table blocks closing, including
                // hidden or disabled boxes, because Visible and Enabled are not consulted.
                foreach (var item in tableLayoutPanel8.Controls)
                {
                    var box = item as TextBox;
                    if (box != null && string.IsNullOrEmpty(box.Text))
                    {
                        e.Cancel = true;
                        break;
                    }
                }

                // Each call also sets or clears the error icon of its box.
                if (!IsDataValidate(boxGlobalTransmitTime))
                {
                    e.Cancel = true;
                }

                if (!IsDataValidate(boxTransmitDelay))
                {
                    e.Cancel = true;
                }

                if (!IsDataValidate(boxBusyHoldoffTime))
                {
                    e.Cancel = true;
                }

                if (!IsDataValidate(boxResetResponseTime))
                {
                    e.Cancel = true;
                }

                if (!IsDataValidate(boxBusyCount))
                {
                    e.Cancel = true;
                }

                if (!IsDataValidate(boxResponseTime))
                {
                    e.Cancel = true;
                }

                if (!IsDataValidate(boxTryCount))
                {
                    e.Cancel = true;
                }
            }

            // The base call raises FormClosing for other subscribers with the Cancel decision made
            // here.
            base.OnFormClosing(e);
        }

        /// <summary>
        /// Checks if entered in boxes values are valid.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param> 
        private void boxesTransactionValues_TextChanged(object sender, EventArgs e)
        {
            // Shared by the seven transaction-value boxes and mFixedPort.
            var box = sender as TextBox;

            // Valid text enables OK and invalid text, meaning empty or above 65535, disables it,
            // so the state of OK follows the box edited last.
            if (IsDataValidate(box))
            {
                var text = box.Text;
                // A non-digit, such as one from a context-menu paste, replaces the text with
                // backUpText saved by OnMouseDown. That assignment raises this handler again for
                // the restored text.
                for (int i = 0; i < text.Length; ++i)
                {
                    if (!char.IsDigit(text[i]))
                        box.Text = backUpText;
                }

                buttonOK.Enabled = true;
            }
            else
            {
                buttonOK.Enabled = false;
            }
        }

        /// <summary>
        /// Checks if data in this dialog are valid.
        /// </summary>
        /// <returns>True if data are valid.</returns>
        private bool CheckName()
        {
            bool isValid = true;

            // A name that is too long is cut to 50 characters with the caret placed at the end.
            // Assigning Text raises boxConnectionName_TextChanged and a nested CheckName, after
            // which this call sets the too-long error.
            if (boxConnectionName.Text.Length > boxConnectionNameLength)
            {
                boxConnectionName.Text = boxConnectionName.Text.Substring(0, boxConnectionNameLength);

                errorProvider.SetError(boxConnectionName, LanguageResources.GetString("ThisFieldCannotBeSoLong"));
                boxConnectionName.SelectionStart = boxConnectionNameLength;
                boxConnectionName.SelectionLength = 0;

                isValid = false;
            }
            else
            {
                errorProvider.SetError(boxConnectionName, string.Empty);
            }

            // An empty name is reported only if the length check passed.
            if (isValid)
                if (string.IsNullOrEmpty(ConnectionName))
                {
                    errorProvider.SetError(boxConnectionName, LanguageResources.GetString("ThisFieldCannotBeEmpty"));
                    isValid = false;
                }

            // Duplicates are searched among the siblings of mConnectionElement, skipping the
            // element itself. Names are compared trimmed and without regard to case, so " Line A"
            // clashes with "line a".
            if (isValid && mConnectionElement != null && mConnectionElement.Parent != null && mConnectionElement.Parent != null && mConnectionElement.Parent.Elements != null)
            {
                foreach (IElement element in mConnectionElement.Parent.Elements)
                {
                    if (element != mConnectionElement && element.Name.Trim().Equals(boxConnectionName.Text.Trim(), StringComparison.OrdinalIgnoreCase))
                    {
                        errorProvider.SetError(boxConnectionName, LanguageResources.GetString("ElementWithSpecifiedNameAlreadyExist"));
                        isValid = false;
                        break;
                    }
                }
            }

            return isValid;
        }

        /// <summary>
        /// Handles the TextChanged event of the boxConnectionName control.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void boxConnectionName_TextChanged(object sender, EventArgs e)
        {
            // Validates on every text change so the error icon follows the text; the result itself
            // is used only by OnFormClosing.
            CheckName();
        }

        /// <summary>
        /// Changes language.
        /// </summary>
        /// <param name="rm">The resource manager.</param>
        public void ChangeLanguage(IResourceManager rm)
        {
            // A null manager leaves the designer texts in place.
            if (rm == null)
                return;

            this.Text = rm.GetString("EditConnection");

            labelConnectionName.Text = rm.GetString("ConnectionName") + ":";
            labelPassword.Text = rm.GetString("Password") + ":";

            labelHint1.Text = rm.GetString("ToModifyTheConnectionSetAll");

            buttonOK.Text = rm.GetString("OK");

            mLblDeviceAddress.Text = rm.GetString("DeviceAddress") + ":";

            tabPageSerial.Text = rm.GetString("Serial");

            // -- serial tab page

            //Main settings
            groupBoxMainSettings.Text = " " + rm.GetString("MainSettings") + " ";
            labelComPort.Text = rm.GetString("COMPort") + ":";
            labelRelayAddress.Text = rm.GetString("DeviceAddress") + ":";
            labelBaudRate.Text = rm.GetString("BaudRate") + ":";
            checkRTS.Text = rm.GetString("ActivateRTSSignal");
            checkDTR.Text = rm.GetString("ActivateDTRSignal");

            //Framing
            groupBoxFraming.Text = String.Format(" {0} ", rm.GetString("Framing_DialogConnections_GroupBox"));
            labelFraming.Text = rm.GetString("Framing");

            // Renames the three parity entries in place, so the selected index and the index-based
            // Parity property are unchanged.
            if (boxParity.Items.Count == 3)
            {
                boxParity.Items[0] = rm.GetString("ParityNone");
                boxParity.Items[1] = rm.GetString("ParityOdd");
                boxParity.Items[2] = rm.GetString("ParityEven");
            }

            labelParity.Text = rm.GetString("Parity") + ":";
            labelDataBits.Text = rm.GetString("DataBits") + ":";
            labelStopBits.Text = rm.GetString("StopBits") + ":";

            // -- modem tab page

            buttonConfigure.Text = rm.GetString("Configure") + "...";
            buttonModems.Text = rm.GetString("Modems") + "...";
            labelConnectTo.Text = rm.GetString("ConnectTo") + ":";
            mLblConnectUsing.Text = rm.GetString("ConnectUsing") + ":";
            mLblCountryCode.Text = rm.GetString("CountryCode") + ":";
            mLblAreaCode.Text = rm.GetString("AreaCode") + ":";
            mLblPhoneNumber.Text = rm.GetString("PhoneNumber") + ":";
            mLblLineAddress.Text = rm.GetString("LineAddress") + ":";
            mCBUseCountryAndAreaCode.Text = rm.GetString("UseCountryAndAreaCode");

            // -- Transaction values tab page
            tabPageTransactionValues.Text = rm.GetString("TransactionValues");
            // The millisecond unit text comes from LanguageResources, not from rm.
            labelBusyHoldoffTime.Text = rm.GetString("Bu&syHoldoffTime") + " (" + LanguageResources.GetString("UnitMS") + "):";
            labelBusyCount.Text = rm.GetString("&BusyCount") + ":";
            labelTryCount.Text = rm.GetString("&TryCount") + ":";
            labelResetResponseTime.Text = rm.GetString("ResetResponseTime") + " (" + LanguageResources.GetString("UnitMS") + "):";
            labelResponseTime.Text = rm.GetString("ResponseTime") + " (" + LanguageResources.GetString("UnitMS") + "):";
            labelTransmitDelay.Text = rm.GetString("Transmit&Delay") + " (" + LanguageResources.GetString("UnitMS") + "):";
            labelGlobalTransmitTime.Text = rm.GetString("GlobalTransmitTime") + " (" + LanguageResources.GetString("UnitMS") + "):";
            labelRelayAddressEth.Text = rm.GetString("DeviceAddress") + ":";

            // -- ethernet tab page
            tabPageEthernet.Text = rm.GetString("Ethernet");
            mCBFixedPort.Text = rm.GetString("UseFixedIncomingTCPport_DialogConnections_EthernetPage");
            mLblFixedPort.Text = rm.GetString("FixedIncomingPortNumber");
            mLblPort.Text = rm.GetString("Port");
            mLblBayAddress.Text = rm.GetString("BayAddress");
            mCBDeviceAttached.Text = rm.GetString("DeviceIsAttachedToABayUnit");
            // --

            //--Credentials Page
            mLblCredentialsUsername.Text = rm.GetString("UserName") + ":";
            mLblCredentialsPassword.Text = rm.GetString("Password") + ":";
            tabPageCredentials.Text = rm.GetString("Credentials");
            //--

            buttonHelp.Text = rm.GetString("&Help");
            buttonCancel.Text = rm.GetString("Cancel");

            //SFTP
            mLblBayAddressSFTP.Text = rm.GetString("BayAddressData") + ":";
            checkRTSOnSend.Text = rm.GetString("ActivateRTSOnSendSignal");

            // The IP address label gets no text here; UpdateIPControls sets it from
            // LanguageResources according to the bay checkbox.
            UpdateIPControls();
        }

        /// <summary>
        /// Handles the click event of the checkBoxFixedPort control.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void checkBoxFixedPort_CheckedChanged(object sender, EventArgs e)
        {
            // Re-evaluates the IP controls, which enables or disables the fixed-port box to match
            // the checkbox.
            UpdateIPControls();
        }

        /// <summary>
        ///  The boxFraming_SelectedIndexChanged returns true communication configuration.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void boxFraming_SelectedIndexChanged(object sender, EventArgs e)
        {
            // One start bit, 8 data bits and 1 stop bit make 10; adding an even parity bit gives
            // 11. Index 2, <discrete>, keeps the current parity, data bits and stop bits.
            switch (boxFraming.SelectedIndex)
            {
                case 0:         //10 bits
                    {
                        boxParity.SelectedIndex = 0;
                        boxDataBits.SelectedIndex = 1;
                        boxStopBits.SelectedIndex = 0;
                    }
                    break;

                case 1:          //11 bits
                    {
                        boxParity.SelectedIndex = 2;
                        boxDataBits.SelectedIndex = 1;
                        boxStopBits.SelectedIndex = 0;
                    }
                    break;
            }
        }

        /// <summary>
        /// Handles the click event of the checkRTSOnSend control.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void checkRTSOnSend_CheckedChanged(object sender, EventArgs e)
        {
            // Recomputes the RTS box whenever RTS-on-send is toggled.
            UpdateActivateRTSSignals();
        }

        /// <summary>
        /// Update RTS signal controls state.
        /// </summary>
        private void UpdateActivateRTSSignals()
        {
            // Marshals the call to the thread that owns checkRTS when invoked from another thread.
            if (checkRTS.InvokeRequired)
            {
                checkRTS.Invoke(new MethodInvoker(UpdateActivateRTSSignals));
                return;
            }

            if (checkRTSOnSend.Checked)
            {
                // Remembers the user's choice only while checkRTS is still enabled, so repeated
                // calls with RTS-on-send on do not overwrite it with the forced false.
                if (checkRTS.Enabled)
                    mOldActivateRTSState = checkRTS.Checked;
                checkRTS.Enabled = false;
                checkRTS.Checked = false;
            }
            else
            {
                // Turning RTS-on-send off restores the remembered state. Checking RTS, then
                // turning RTS-on-send on and off again, leaves RTS checked.
                checkRTS.Checked = mOldActivateRTSState;
                checkRTS.Enabled = true;
            }
        }

        /// <summary>
        /// OnKeyDown sets this to false when Ctrl+V would paste non-digits, and OnNumberKeyPressed
        /// consumes it on the next key press.
        /// </summary>
        private bool mKeyValid = true;

        /// <summary>
        /// Allows only digit keys.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void OnNumberKeyPressed(object sender, KeyPressEventArgs e)
        {
            // Digits and control keys pass; every other character is marked handled.
            e.Handled = !char.IsDigit(e.KeyChar) && !char.IsControl(e.KeyChar);
            // After a rejected Ctrl+V the key press is marked handled, and the flag is then reset
            // so only that one key press is affected.
            if (!mKeyValid)
                e.Handled = !mKeyValid;
            mKeyValid = true;
        }

        /// <summary>
        /// Allows only letter keys.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void OnPasswordKeyPressed(object sender, KeyPressEventArgs e)
        {
            // Except for device type 1, only letters and control keys reach the box. Device type 1
            // relies on the ES_NUMBER style set by the constructor.
            if (mDeviceType != 1)
                e.Handled = !char.IsLetter(e.KeyChar) && !char.IsControl(e.KeyChar);
        }

        /// <summary>
        /// Disable paste operator
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void OnKeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Ctrl+V with clipboard text containing any non-digit sets mKeyValid to false; an
            // empty clipboard counts as valid.
            if (e.Control && (e.KeyCode == Keys.V))
            {
                string text = ClipboardWrapper.GetText();
                if (string.IsNullOrEmpty(text))
                {
                    text = string.Empty;
                }

                string inputText = text;
                for (int i = 0; i < inputText.Length; ++i)
                {
                    if (!char.IsDigit(inputText[i]))
                    {
                        mKeyValid = false;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Back up text
        /// </summary>   
        private string backUpText = string.Empty;
        /// <summary>
        /// Backs up the text when the right mouse button is pressed.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void OnMouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // On a right click, saves the clipboard text if it is all digits, and the box's
            // current text otherwise. An empty clipboard saves an empty string.
            // boxesTransactionValues_TextChanged restores this text when a non-digit appears.
            if (e.Button == MouseButtons.Right)
            {
                backUpText = ClipboardWrapper.GetText();
                if (string.IsNullOrEmpty(backUpText))
                {
                    backUpText = string.Empty;
                }

                string inputText = backUpText;
                for (int i = 0; i < inputText.Length; ++i)
                {
                    if (!char.IsDigit(inputText[i]))
                    {
                        backUpText = ((TextBox)sender).Text;
                        return;
                    }
                }
            }
        }

        /// <summary>
        /// Limit the input number
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void BoxLeave(object sender, EventArgs e)
        {
            // When the focus leaves a box, a number above 65535 is clamped, so 70000 becomes
            // 65535. Empty or non-numeric text makes int.Parse throw, and the catch leaves the
            // text as it is.
            var box = sender as TextBox;

            string text = null;
            if (box != null)
                text = box.Text;
            try
            {
                if (int.Parse(text) > 65535)
                    box.Text = ((ushort)65535).ToString();
            }
            catch (Exception)
            {
                // No Operation Require
            }
        }

        private void textBoxFixedPort_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            // Accepts digits and control keys for the fixed-port box.
            bool f = false;
            if (!char.IsDigit(e.KeyChar) && !char.IsControl(e.KeyChar))
            {
                f = true;
            }

            // Refuses 0 as the first character, so typing 0 into an empty box has no effect.
            if (e.KeyChar == '0')
            {
                if (mFixedPort.TextLength <= 0)
                {
                    f = true;
                }
            }

            e.Handled = f;
        }

        /// <summary>
        /// Update ip control state.
        /// </summary>
        private void UpdateIPControls()
        {
            // Does nothing without default parameters.
            if (mDefaultConn == null)
                return;

            // The IP label names the bay unit when the device is attached to one, and the device
            // otherwise.
            if (ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeIPAddress, AvailableForDeviceConnectionState))
            {
                if (mCBDeviceAttached.Checked)
                {
                    mLblIPAddress.Text = LanguageResources.GetString("BayUnitIPAddress");
                }
                else
                {
                    mLblIPAddress.Text = LanguageResources.GetString("DeviceIPAddress");
                }
            }

            // The bay address list and its label are enabled only while the attached checkbox is
            // checked.
            if (ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, AvailableForState))
            {
                mBayAddress.Enabled = mCBDeviceAttached.Checked;
                mLblBayAddress.Enabled = mCBDeviceAttached.Checked;
            }

            // The fixed-port box and its label are enabled only while the fixed-port checkbox is
            // checked.
            if (ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, AvailableForState))
            {
                mFixedPort.Enabled = mCBFixedPort.Checked;
                mLblFixedPort.Enabled = mCBFixedPort.Checked;
            }
        }

        /// <summary>
        /// Update ip controls.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void mCBDeviceAttached_CheckedChanged(object sender, EventArgs e)
        {
            // Re-evaluates the IP label and the bay address controls for the new checkbox state.
            UpdateIPControls();
        }

        /// <summary>
        /// Actions after change relay address.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void boxRelayAddressEth_ValueChanged(object sender, EventArgs e)
        {
            // Copies the Ethernet address into the serial box, which is the box RelayAddress
            // reads.
            boxRelayAddress.Value = boxRelayAddressEth.Value;
        }

        /// <summary>
        /// Actions after change modem relay address.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data.</param>
        private void mDeviceAddressModem_ValueChanged(object sender, EventArgs e)
        {
            // Copies the modem address into the serial box, which is the box RelayAddress reads.
            boxRelayAddress.Value = mDeviceAddressModem.Value;
        }

        private void mCBUseCountryAndAreaCode_CheckedChanged(object sender, EventArgs e)
        {
            // Enables or disables the country and area code boxes to follow the checkbox.
            UpdateCountryAndAreaControls();
        }

        /// <summary>
        /// Update value on modem controll.
        /// </summary>
        private void UpdateModemConnectionControls()
        {
            // Does nothing without default parameters.
            if (mDefaultConn == null)
                return;

            // Resizes the modem list to fit its longest name.
            setmConnectUsingWidth();

            UpdateCountryAndAreaControls();
        }

        /// <summary>
        /// Update countryAndaArea controll.
        /// </summary>
        private void UpdateCountryAndAreaControls()
        {
            // Country and area codes are editable only while the checkbox is checked. This
            // overrides the Enabled value PrepareComponents derived from the flags.
            if (mCBUseCountryAndAreaCode.Checked)
            {
                mTbAreaCode.Enabled = true;
                mTbCountryCode.Enabled = true;
            }
            else
            {
                mTbAreaCode.Enabled = false;
                mTbCountryCode.Enabled = false;
            }
        }

        /// <summary>
        /// Measures each modem name with a temporary Label's PreferredWidth and sizes the list to
        /// the widest. If every measurement is 0, the width stays unchanged.
        /// </summary>
        private void setmConnectUsingWidth()
        {
            // Set max length from available modems
            int max = 0;
            int length = 0;

            Label lbl = new Label();

            foreach (var item in mConnectUsing.Items)
            {
                lbl.Text = item.ToString();
                length = lbl.PreferredWidth;
                if (length > max)
                    max = length;
            }

            // The measuring label is never shown, so it is disposed as soon as the loop ends.
            lbl.Dispose();

            if (max != 0)
                mConnectUsing.Width = max;
        }
        #endregion Methods

        #region Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">True if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Releases the designer-created components, such as the error provider, before the
            // base class disposes the controls.
            if (disposing && (components != null))
                components.Dispose();

            base.Dispose(disposing);
        }

        #endregion Dispose

    }
}
