/*
 * Modal WinForms dialog that edits the communication settings for three schemes (front serial,
 * rear serial, and Ethernet with phases A, B and C), plus one shared set of transaction timing
 * values. On construction it sets the numeric ranges, applies the resource-file text and fills the
 * scheme and serial option lists. It then loads the values stored in the static
 * CommunicationSettings for whichever scheme ActiveCommunicationSettings marks as active. Changing
 * the scheme combo reloads the controls from that scheme's stored record, and Restore Defaults
 * loads DefaultConnectionsSettings into the controls instead. OK validates the controls, copies
 * them into ActiveCommunicationSettings (and, for Ethernet, directly into the
 * CommunicationSettings phase records), pushes them to the chosen scheme through Communication,
 * writes the user settings and closes. Cancel only sets the dialog result and closes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO.Ports;
using System.Text;
using System.Windows.Forms;
using MelbeZo.Globals;
using MelbeZo.Main;
using MelbeZo.Utils;

namespace MelbeZo.Communication_Settings
{
    /// <summary>
    /// The controls hold the user's edits while the dialog is open. The global settings are written
    /// from them in btnOk_Click, not as the user types.
    /// </summary>
    public class CommunicationSetupDialog : Form
    {
        #region Constants
        /// <summary>
        /// Baud rates offered in cboSelBaudRate, in this order. LoadSerialSettings matches a stored
        /// rate against the text of these items, so a stored rate that equals neither leaves the
        /// earlier selection in place.
        /// </summary>
        public ushort BAUD_RATE_OPTION_1 = 19200;
        public ushort BAUD_RATE_OPTION_2 = 9600;
        public const int  DFLT_PORT_SEL_INDEX     = 0;
        public const int  DFLT_BAUD_RATE_SEL_INDEX =0;
        /// <summary>
        /// ComboBox.SelectedIndex reports -1 when nothing is selected. UpdateSerialSettings
        /// compares against this value to reject a missing baud or port choice.
        /// </summary>
        public const int  INVALID_SELECTION_INDEX = -1;
        
        // Sync the option in the combo box with these indices.
        private const int INDEX_FRONT_SERIAL_SCHEME = 0; 
        /// <summary>
        /// The constructor, btnOk_Click, cboScheme_SelectedIndexChanged and
        /// btnRestoreDefaults_Click all switch on cboScheme.SelectedIndex, so these values must
        /// equal the positions at which InitCommSchemeList adds the names.
        /// </summary>
        private const int INDEX_REAR_SERIAL_SCHEME = 1;
        /// <summary>
        /// Ethernet is the third item added, at index 2.
        /// </summary>
        private const int INDEX_ETHERNET_SCHEME = 2;

        #endregion

        #region Variables
                
        /// <summary>
        /// English fallback names. ChangeLanguage overwrites all three from the resource file
        /// before InitCommSchemeList puts them into cboScheme, which is why the constructor calls
        /// ChangeLanguage first.
        /// </summary>
        private String SCHEME_FRONT_SERIAL = "Front Serial Port";
        private String SCHEME_REAR_SERIAL  = "Rear Serial Port";
        private String SCHEME_ETHERNET = "Ethernet Port";
        
        #endregion

        #region Public Methods

        /// <summary>
        /// The order of steps matters. Ranges come first because NumericUpDown throws when Value is
        /// set outside Minimum..Maximum, and the default range is 0–100: a stored response time of
        /// 500 would throw without them. InitCommSchemeList selects index 0, which already raises
        /// cboScheme_SelectedIndexChanged and loads the front serial values. The serial branch then
        /// loads the stored record explicitly. A final SelectedIndex other than 0 raises the
        /// handler again, so rear serial and Ethernet values are loaded twice with the same data.
        /// </summary>
        public CommunicationSetupDialog()
        {            
            // Creates the controls and wires their handlers, so every later step here can already
            // trigger handlers such as cboScheme_SelectedIndexChanged.
            InitializeComponent();
            
            // Set a Range for all the Communication Settings
            SetRangeForAllCommSettings();

            // Change the language for all the visible strings
            ChangeLanguage();

            // Its easier to change the wordings. So load the stings first from the resource file. 
            // This function is independent of the model and only refers to the resource file.
            InitCommSchemeList();

            //Get connected COM ports
            InitOptionsForSerialSettings();

            // In the serial branch, any active scheme other than FRONT_SERIAL is loaded as rear
            // serial.
            if (ActiveCommunicationSettings.gActiveCommType == CommunicationType.SERIAL)
            {
                // Only the serial group is enabled; the three Ethernet phase groups are disabled.
                grpSerial.Enabled = true;
                grpEthPhaseA.Enabled = false;
                grpEthPhaseB.Enabled = false;
                grpEthPhaseC.Enabled = false;
  
                // For front port - default settings.
                if (ActiveCommunicationSettings.gActiveCommScheme == CommunicationScheme.FRONT_SERIAL)
                {                
                    // Passing false keeps grpFraming disabled for the front port, so
                    // UpdateSerialSettings will store parity 'E' for it.
                    LoadSerialSettings(CommunicationSettings.gFrontSerialSettings, false);
                    LoadTransactionValues(CommunicationSettings.gFrontSerialTransactionValues);
                    // Index 0 is already selected by InitCommSchemeList, so this assignment raises
                    // no SelectedIndexChanged. The loads above are what fill the controls.
                    cboScheme.SelectedIndex = INDEX_FRONT_SERIAL_SCHEME;                            
                }
                else
                {
                    // True enables the framing group, so the rear port is the only serial scheme
                    // whose 10/11-bit choice is kept.
                    LoadSerialSettings(CommunicationSettings.gRearSerialSettings, true);
                    LoadTransactionValues(CommunicationSettings.gRearSerialTransactionValues);
                    // Changing from 0 to 1 raises cboScheme_SelectedIndexChanged, which repeats
                    // the rear loads and enables grpFraming.
                    cboScheme.SelectedIndex = INDEX_REAR_SERIAL_SCHEME;                            
                 }
            }
            else // For Ethernet
            {
                // In the Ethernet branch, the serial group is disabled and all three phase groups
                // are enabled.
                grpSerial.Enabled = false;
                grpEthPhaseA.Enabled = true;
                grpEthPhaseB.Enabled = true;
                grpEthPhaseC.Enabled = true;
                // The phase B and C input panels follow the saved enabled flags. Phase A's panel
                // keeps its designer state.
                tableLayoutPanelInnerEthPhaseB.Enabled = ActiveCommunicationSettings.gP746PhaseBEnabled;
                tableLayoutPanelInnerEthPhaseC.Enabled = ActiveCommunicationSettings.gP746PhaseCEnabled;
                // Besides the phase records, this sets the B and C Enabled boxes, whose
                // CheckedChanged handlers set these same panels again.
                LoadEthernetSettings();
                LoadTransactionValues(CommunicationSettings.gEthernetTransactionValues);
                // Changing to index 2 raises cboScheme_SelectedIndexChanged, which runs
                // LoadEthernetSettings a second time.
                cboScheme.SelectedIndex = INDEX_ETHERNET_SCHEME;

                // Shows the Ethernet page, the second page of tabCtrlCommSettings. The serial
                // start keeps the designer default of page 0.
                tabCtrlCommSettings.SelectedIndex = 1;
            }
        }


        /// <summary>
        /// Fills cboScheme in the order fixed by the INDEX_ constants. Selecting index 0 on the new
        /// list raises cboScheme_SelectedIndexChanged. At that moment the baud and port lists are
        /// still empty, so only framing, device address and transaction values receive the front
        /// serial values.
        /// </summary>
        private void InitCommSchemeList()
        {                        
            // Cleared so the list holds exactly three entries, whose positions match the
            // constants.
            cboScheme.Items.Clear();
            cboScheme.Items.Add(SCHEME_FRONT_SERIAL);
            cboScheme.Items.Add(SCHEME_REAR_SERIAL);
            cboScheme.Items.Add(SCHEME_ETHERNET);
            // The first SelectedIndex assignment on a freshly filled list moves from -1 to 0, so
            // the change event fires here.
            cboScheme.SelectedIndex = 0;
        }

        /// <summary>
        /// Fills the baud list, then the COM port list from the port names the operating system
        /// reports. When no ports exist, the port list stays empty with nothing selected;
        /// LoadSerialSettings and UpdateSerialSettings both test for this through Items.Count.
        /// </summary>
        private void InitOptionsForSerialSettings()
        {
            cboSelBaudRate.Items.Clear();
            // The items are ushort values. Other methods compare them as text, so 19200 is matched
            // as "19200".
            cboSelBaudRate.Items.Add(BAUD_RATE_OPTION_1);
            cboSelBaudRate.Items.Add(BAUD_RATE_OPTION_2);
            // Index 0 (19200) becomes the fallback when a stored rate matches neither option.
            cboSelBaudRate.SelectedIndex = 0;

            string[] Ports = SerialPort.GetPortNames();
            // With no ports, the method returns before ComComparer or SelectedIndex are reached,
            // so nothing is selected.
            if ((Ports == null) || ((Ports.Length == 0)))
            {
                return;
            }

            System.Collections.IComparer ComparerObj = new ComComparer();
            // Sorted with ComComparer before listing, so this order is what the user sees and
            // decides which port is at index 0.
            Array.Sort(Ports, ComparerObj);

            int len = Ports.Length;
            for (int i = 0; i < len; i++)
            {
                cboSelComPort.Items.Add(Ports[i]);
            }

            // The first port is the fallback. LoadSerialSettings moves the selection to the stored
            // port when that port is listed.
            cboSelComPort.SelectedIndex = 0;
        }

        /// <summary>
        /// Copies one stored serial record into the serial controls without writing any global
        /// state. boEnableFraming enables the framing group, and only the rear scheme passes true.
        /// Parity 'N' maps to the 10-bit button and any other character to the 11-bit button. Baud
        /// rate and COM port are matched by text; when no item matches, the current selection
        /// stays.
        /// </summary>
        private void LoadSerialSettings(SerialPortSettings stSerialSettings, Boolean boEnableFraming)
        {
            grpFraming.Enabled = boEnableFraming;
            
            // This mirrors UpdateSerialSettings, which writes 'N' for 10-bit and 'E' for 11-bit,
            // so a save-and-reload round trip keeps the framing choice.
            if('N' == stSerialSettings.cParity)
            {
                rdo10Bit.Checked = true;
                rdo11Bit.Checked = false;
            }
            else
            {
                rdo10Bit.Checked = false;
                rdo11Bit.Checked = true;
            }
            //
            // Based on the option selected Baud rate option 1-19200, 2-9600
            //
            for (int i = 0; i < cboSelBaudRate.Items.Count; i++)
            {
                // The match is by text, so a stored 9600 selects item "9600" at index 1.
                String strBaudRate = cboSelBaudRate.Items[i].ToString();
                if (strBaudRate == stSerialSettings.u16BaudRate.ToString())
                {
                    // Stops at the first match; the two baud options are distinct.
                    cboSelBaudRate.SelectedIndex = i;
                    break;
                }
            }

            // The control's range is 1–254 (SetRangeForAllCommSettings), so a stored address of 0
            // or 255 makes this assignment throw.
            cboDevAddrSerial.Value = Convert.ToDecimal(stSerialSettings.bDevAddress);
            // An empty port list leaves nothing to match, so only the port selection is skipped.
            if (cboSelComPort.Items.Count == 0)
            {
                return;
            }
            for (int i = 0; i < cboSelComPort.Items.Count; i++)
            {
                // The expected name is built from the number, so bComPortNo 3 selects "COM3". A
                // listed name that is not "COM" followed by the number never matches.
                if ("COM" + stSerialSettings.bComPortNo.ToString() == cboSelComPort.Items[i].ToString())
                {
                    cboSelComPort.SelectedIndex = i;
                    // Returning here ends the method; the COM port is its last step.
                    return;
                }
            }
        }

        /// <summary>
        /// Loads the serial controls from ActiveCommunicationSettings.gRS232Settings rather than
        /// from a per-scheme record, and reads the port names itself without sorting. It appends to
        /// the baud and port lists without clearing them first.
        /// </summary>
        private void InitSerialSettings()
        {
            cboSelBaudRate.Items.Add(BAUD_RATE_OPTION_1);
            cboSelBaudRate.Items.Add(BAUD_RATE_OPTION_2);
            cboSelBaudRate.SelectedIndex = 0;

            for (int i = 0; i < cboSelBaudRate.Items.Count; i++)
            {
                String strBaudRate = cboSelBaudRate.Items[i].ToString();
                // This is the same text comparison as in LoadSerialSettings, but against the
                // active RS232 record.
                if (strBaudRate == ActiveCommunicationSettings.gRS232Settings.u16BaudRate.ToString())
                {
                    cboSelBaudRate.SelectedIndex = i;
                    break;
                }
            }
                      
            // The 1–254 range of cboDevAddrSerial applies here as well.
            cboDevAddrSerial.Value = Convert.ToDecimal(ActiveCommunicationSettings.gRS232Settings.bDevAddress);

            //
            // Get the available com ports
            //
            string[] ports = SerialPort.GetPortNames();
            // When no ports exist and the active type is SERIAL, the user is told and the active
            // type becomes ETHERNET; the port list stays empty.
            if ((ports == null) || ((ports.Length == 0)))
            {
                //If the CommType is SERIAL and no ports available
                //SHOW ERROR MESSAGE SAYING COM PORTS ARE NOT AVAILABLE.
                //SWITCH TO ETHERNET .
                if (ActiveCommunicationSettings.gActiveCommType == CommunicationType.SERIAL)
                {
                    MsgBox.Show(MSG.NO_COM_PORTS_AVAILABLE, MsgType.Information, MsgBoxButtons.Ok);
                    // This changes the global active type immediately, not when OK is pressed.
                    ActiveCommunicationSettings.gActiveCommType = CommunicationType.ETHERNET;
                }

                return;
            }

            // Display "COM1" "COM2" etc.,
            for (int i = 0; i < ports.Length; i++)
            {
                // The names are listed in the order returned by GetPortNames.
                cboSelComPort.Items.Add(ports[i]);
            }

            // The first port is the fallback when the stored number is not listed.
            cboSelComPort.SelectedIndex = 0;
                        
            for (int i = 0; i < cboSelComPort.Items.Count; i++)
            { 
                // The port number is matched as "COM" plus the number, as in LoadSerialSettings.
                if ("COM" + ActiveCommunicationSettings.gRS232Settings.bComPortNo.ToString() == cboSelComPort.Items[i].ToString())
                {
                    cboSelComPort.SelectedIndex = i;
                    break;
                }
        
            }

            
        }

        /// <summary>
        /// Fills one phase's controls from a stored record. Unlike LoadEthernetSettingsPhase, a
        /// zero TCP port leaves the text box's current text, and the bay-unit flag sets the
        /// checkbox's own Enabled state rather than the bay address box's.
        /// </summary>
        private static void InitEthernetSettingsPhase(EthernetPortSettings tsEthernetSettingsPhase, IPAddressControlLib.IPAddressControl txtIPAddr, CheckBox chkTcpPortNo, TextBox txtTcpPortNo, CheckBox chkBayUnit, NumericUpDown cboBayAddr, NumericUpDown cboDevAddress)
        {
            //
            // Store IP Address as we get it.

            txtIPAddr.Text = tsEthernetSettingsPhase.strIpAddr;

            // The TCP port box is editable only when the record asks for a fixed port.
            chkTcpPortNo.Checked = tsEthernetSettingsPhase.boFixedTcpPort;
            txtTcpPortNo.Enabled = tsEthernetSettingsPhase.boFixedTcpPort;

            if (tsEthernetSettingsPhase.u16TcpPortNo != 0)
            {
                txtTcpPortNo.Text = tsEthernetSettingsPhase.u16TcpPortNo.ToString();
            }

            // The bay-unit checkbox is both checked and enabled from the same flag.
            chkBayUnit.Checked = tsEthernetSettingsPhase.boAttachedToBayUnit;
            chkBayUnit.Enabled = tsEthernetSettingsPhase.boAttachedToBayUnit;

            if (tsEthernetSettingsPhase.bBayAddr != 0)
            {
                cboBayAddr.Value = Convert.ToDecimal(tsEthernetSettingsPhase.bBayAddr);
            }

            cboDevAddress.Value = Convert.ToDecimal(tsEthernetSettingsPhase.bDevAddress);
        }

        /// <summary>
        /// Restore Defaults uses this to write one default record into all three phase tabs. It
        /// then unchecks the phase B and C Enabled boxes, and their CheckedChanged handlers disable
        /// the B and C input panels. Phase A's Enabled box is not touched; the designer creates it
        /// checked and disabled.
        /// </summary>
        private void LoadEthernetSettingsDefaults(EthernetPortSettings ethernetSettings)
        {
            //
            // LOAD Ethernet Settings Phase A
            //
            LoadEthernetSettingsPhase(ethernetSettings, txtIPAddrEthPhaseA, chkTcpPortNoEthPhaseA, txtTcpPortNoEthPhaseA, chkBayUnitEthPhaseA, cboBayAddrEthPhaseA, cboDevAddressEthPhaseA);

            //
            // LOAD Ethernet Settings Phase B
            //
            LoadEthernetSettingsPhase(ethernetSettings, txtIPAddrEthPhaseB, chkTcpPortNoEthPhaseB, txtTcpPortNoEthPhaseB, chkBayUnitEthPhaseB, cboBayAddrEthPhaseB, cboDevAddressEthPhaseB);
            // Unchecking raises chBoxEnabledEthPhaseB_CheckedChanged only if the box was checked;
            // otherwise the panel is already disabled.
            chBoxEnabledEthPhaseB.Checked = false;
            //
            // LOAD Ethernet Settings Phase C
            //
            LoadEthernetSettingsPhase(ethernetSettings, txtIPAddrEthPhaseC, chkTcpPortNoEthPhaseC, txtTcpPortNoEthPhaseC, chkBayUnitEthPhaseC, cboBayAddrEthPhaseC, cboDevAddressEthPhaseC);
            chBoxEnabledEthPhaseC.Checked = false;
        }

        /// <summary>
        /// Loads each phase from its own CommunicationSettings record. The B and C Enabled boxes
        /// take the active flags, not a value from the records.
        /// </summary>
        private void LoadEthernetSettings()
        {
            // Load Ethernet Phase A settings
            LoadEthernetSettingsPhase(CommunicationSettings.gEthernetSettingsPhaseA, txtIPAddrEthPhaseA, chkTcpPortNoEthPhaseA, txtTcpPortNoEthPhaseA, chkBayUnitEthPhaseA, cboBayAddrEthPhaseA, cboDevAddressEthPhaseA);

            //
            // LOAD Ethernet Settings Phase B
            //
            LoadEthernetSettingsPhase(CommunicationSettings.gEthernetSettingsPhaseB, txtIPAddrEthPhaseB, chkTcpPortNoEthPhaseB, txtTcpPortNoEthPhaseB, chkBayUnitEthPhaseB, cboBayAddrEthPhaseB, cboDevAddressEthPhaseB);
            // A changed Checked value raises chBoxEnabledEthPhaseB_CheckedChanged, keeping the
            // phase B panel in step with the box.
            chBoxEnabledEthPhaseB.Checked = ActiveCommunicationSettings.gP746PhaseBEnabled;
            //
            // LOAD Ethernet Settings Phase C
            //
            LoadEthernetSettingsPhase(CommunicationSettings.gEthernetSettingsPhaseC, txtIPAddrEthPhaseC, chkTcpPortNoEthPhaseC, txtTcpPortNoEthPhaseC, chkBayUnitEthPhaseC, cboBayAddrEthPhaseC, cboDevAddressEthPhaseC);
            // Phase C follows the same rule as phase B.
            chBoxEnabledEthPhaseC.Checked = ActiveCommunicationSettings.gP746PhaseCEnabled;
        }

        /// <summary>
        /// Shared loader that writes one phase's record into the controls passed in. A TCP port of
        /// 0 is shown as an empty box. A bay address of 0 is skipped and the control keeps its
        /// current value, because the control's minimum is 1. The device address must lie in 1–254.
        /// </summary>
        private static void LoadEthernetSettingsPhase(EthernetPortSettings tsEthernetSettingsPhase, IPAddressControlLib.IPAddressControl txtIPAddr, CheckBox chkTcpPortNo, TextBox txtTcpPortNo, CheckBox chkBayUnit, NumericUpDown cboBayAddr, NumericUpDown cboDevAddress)
        {
            //
            // Store IP Address as we get it.
            //
            txtIPAddr.Text = tsEthernetSettingsPhase.strIpAddr;
            // Setting Checked raises chkTcpPortNo's CheckedChanged only when the value changes, so
            // the next assignment keeps the text box's Enabled state correct in every case.
            chkTcpPortNo.Checked = tsEthernetSettingsPhase.boFixedTcpPort;
            //
            // Check if the port is fixed only then enable the textbox for
            // user to enter Port else disable.
            //
            txtTcpPortNo.Enabled = tsEthernetSettingsPhase.boFixedTcpPort;
            //
            // Valid port no. is set.
            //
            if (tsEthernetSettingsPhase.u16TcpPortNo != 0)
            {
                txtTcpPortNo.Text = tsEthernetSettingsPhase.u16TcpPortNo.ToString();
            }
            else
            {
                // Clears text left by an earlier scheme or defaults load when this record has no
                // port.
                txtTcpPortNo.Text = "";
            }
            //
            // Bay unit? if yes then we need Bay Address which needs to be 
            // selected from the combo box if valid Bay address is already configured. 
            //
            chkBayUnit.Checked = tsEthernetSettingsPhase.boAttachedToBayUnit;
            // Set directly for the same reason as the TCP port box: CheckedChanged fires only on a
            // change.
            cboBayAddr.Enabled = tsEthernetSettingsPhase.boAttachedToBayUnit;

            //
            // valid Bay Address >= 1.
            //
            if (tsEthernetSettingsPhase.bBayAddr != 0)
            {
                // Zero would fall below the control's minimum of 1 and throw, so that case is
                // skipped and the previous value stays.
                cboBayAddr.Value = Convert.ToDecimal(tsEthernetSettingsPhase.bBayAddr);
            }

            // Throws for addresses outside the 1–254 range set in SetRangeForAllCommSettings.
            cboDevAddress.Value = Convert.ToDecimal(tsEthernetSettingsPhase.bDevAddress);
        }

        /// <summary>
        /// Performs the same steps as LoadEthernetSettingsPhase, bound directly to the phase B
        /// controls.
        /// </summary>
        private void LoadEthernetSettingsPhaseB(EthernetPortSettings stEthernetSettings)
        {
            //
            // Store IP Address as we get it.
            //
            txtIPAddrEthPhaseB.Text = stEthernetSettings.strIpAddr;
            chkTcpPortNoEthPhaseB.Checked = stEthernetSettings.boFixedTcpPort;
            //
            // Check if the port is fixed only then enable the textbox for
            // user to enter Port else disable.
            //
            txtTcpPortNoEthPhaseB.Enabled = stEthernetSettings.boFixedTcpPort;
            //
            // Valid port no. is set.
            //
            if (stEthernetSettings.u16TcpPortNo != 0)
            {
                // Zero means no port, shown as an empty box.
                txtTcpPortNoEthPhaseB.Text = stEthernetSettings.u16TcpPortNo.ToString();
            }
            else
            {
                txtTcpPortNoEthPhaseB.Text = "";
            }
            //
            // Bay unit? if yes then we need Bay Address which needs to be 
            // selected from the combo box if valid Bay address is already configured. 
            //
            chkBayUnitEthPhaseB.Checked = stEthernetSettings.boAttachedToBayUnit;
            // The bay address box is editable only when the record says the phase is attached to a
            // bay unit.
            cboBayAddrEthPhaseB.Enabled = stEthernetSettings.boAttachedToBayUnit;

            //
            // valid Bay Address >= 1.
            //
            if (stEthernetSettings.bBayAddr != 0)
            {
                cboBayAddrEthPhaseB.Value = Convert.ToDecimal(stEthernetSettings.bBayAddr);
            }

            cboDevAddressEthPhaseB.Value = Convert.ToDecimal(stEthernetSettings.bDevAddress);
        }

        /// <summary>
        /// Performs the same steps as LoadEthernetSettingsPhase, bound directly to the phase C
        /// controls.
        /// </summary>
        private void LoadEthernetSettingsPhaseC(EthernetPortSettings stEthernetSettings)
        {
            //
            // Store IP Address as we get it.
            //
            txtIPAddrEthPhaseC.Text = stEthernetSettings.strIpAddr;
            chkTcpPortNoEthPhaseC.Checked = stEthernetSettings.boFixedTcpPort;
            //
            // Check if the port is fixed only then enable the textbox for
            // user to enter Port else disable.
            //
            txtTcpPortNoEthPhaseC.Enabled = stEthernetSettings.boFixedTcpPort;
            //
            // Valid port no. is set.
            //
            if (stEthernetSettings.u16TcpPortNo != 0)
            {
                // Zero means no port, shown as an empty box.
                txtTcpPortNoEthPhaseC.Text = stEthernetSettings.u16TcpPortNo.ToString();
            }
            else
            {
                txtTcpPortNoEthPhaseC.Text = "";
            }
            //
            // Bay unit? if yes then we need Bay Address which needs to be 
            // selected from the combo box if valid Bay address is already configured. 
            //
            chkBayUnitEthPhaseC.Checked = stEthernetSettings.boAttachedToBayUnit;
            // The bay address box is editable only when the record says the phase is attached to a
            // bay unit.
            cboBayAddrEthPhaseC.Enabled = stEthernetSettings.boAttachedToBayUnit;

            //
            // valid Bay Address >= 1.
            //
            if (stEthernetSettings.bBayAddr != 0)
            {
                cboBayAddrEthPhaseC.Value = Convert.ToDecimal(stEthernetSettings.bBayAddr);
            }

            cboDevAddressEthPhaseC.Value = Convert.ToDecimal(stEthernetSettings.bDevAddress);
        }
        
        /// <summary>
        /// Validates the serial controls and writes them into
        /// ActiveCommunicationSettings.gRS232Settings. It does not write the front or rear record;
        /// btnOk_Click copies there afterwards. Both checks run before any field is written, so a
        /// false return, shown to the user in a message, leaves gRS232Settings unchanged.
        /// </summary>
        private Boolean UpdateSerialSettings()
        {
            //
            // If no option selected throw an error.
            //
            if (INVALID_SELECTION_INDEX == cboSelBaudRate.SelectedIndex)
            {
                MsgBox.Show(MSG.BAUD_RATE_NOT_SELECTED, MsgType.Error, MsgBoxButtons.Ok);
                return false;
            }

            //
            // Get the Selected COM Port if present.
            // get the port.
            //
            if (cboSelComPort.Items.Count == 0)
            {
                // With an empty port list, 0 is stored, so OK still succeeds on a machine with no
                // serial ports.
                ActiveCommunicationSettings.gRS232Settings.bComPortNo = 0; //Invalid value
            }
            else
            {
                if (INVALID_SELECTION_INDEX == cboSelComPort.SelectedIndex)
                {
                    MsgBox.Show(MSG.COM_PORT_NOT_SELECTED, MsgType.Error, MsgBoxButtons.Ok);
                    return false;
                }
                String strComPort = cboSelComPort.SelectedItem.ToString();
                // Strips the "COM" prefix and parses the rest, for example "COM12" gives 12. A
                // remainder that is not a number in 0–255 makes Convert.ToByte throw.
                ActiveCommunicationSettings.gRS232Settings.bComPortNo = Convert.ToByte(strComPort.Substring("COM".Length));
            }
            //
            // Get the baud rate.
            //
            ActiveCommunicationSettings.gRS232Settings.u16BaudRate = Convert.ToUInt16(cboSelBaudRate.SelectedItem.ToString());
            //
            // Set Parity
            //
            if (grpFraming.Enabled)
            {
                //
                // Either 10 Bit or 11 Bit shd be checked
                //
                if (rdo10Bit.Checked)
                {
                    // 10-bit framing is stored as parity 'N', which LoadSerialSettings reads back
                    // as 10-bit.
                    ActiveCommunicationSettings.gRS232Settings.cParity = 'N';
                }
                else
                {
                    // The 11-bit button maps to 'E'.
                    ActiveCommunicationSettings.gRS232Settings.cParity = 'E';
                }
            }
            else
            {
                // With framing disabled, as for the front scheme, parity is always 'E' whatever
                // the radio buttons show.
                ActiveCommunicationSettings.gRS232Settings.cParity = 'E';
            }

            //
            // get the Device Address
            //
            ActiveCommunicationSettings.gRS232Settings.bDevAddress = Convert.ToByte(cboDevAddrSerial.Value);

            // Reached only after every field has been written.
            return true;
        }
        
        /// <summary>
        /// Validates and writes all three phases directly into the CommunicationSettings phase
        /// records through ref. The non-short-circuit &amp; runs all three calls even when an
        /// earlier one fails, so each valid phase is stored and each invalid one shows its own
        /// message. The result is true only if all three pass. Phases B and C are validated and
        /// stored whether or not their Enabled box is checked.
        /// </summary>
        private Boolean UpdateEthernetSettings()
        {
            //
            // UPDATE Ethernet Settings for Phase A
            //
            Boolean boPhaseASettings = UpdateEthernetSettings(ref CommunicationSettings.gEthernetSettingsPhaseA, chkTcpPortNoEthPhaseA, txtTcpPortNoEthPhaseA, txtIPAddrEthPhaseA, chkBayUnitEthPhaseA, cboBayAddrEthPhaseA, cboDevAddressEthPhaseA);

            //
            // UPDATE Ethernet Settings for Phase B
            //
            Boolean boPhaseBSettings = UpdateEthernetSettings(ref CommunicationSettings.gEthernetSettingsPhaseB, chkTcpPortNoEthPhaseB, txtTcpPortNoEthPhaseB, txtIPAddrEthPhaseB, chkBayUnitEthPhaseB, cboBayAddrEthPhaseB, cboDevAddressEthPhaseB);
            //
            // UPDATE Ethernet Settings for Phase C
            //
            Boolean boPhaseCSettings = UpdateEthernetSettings(ref CommunicationSettings.gEthernetSettingsPhaseC, chkTcpPortNoEthPhaseC, txtTcpPortNoEthPhaseC, txtIPAddrEthPhaseC, chkBayUnitEthPhaseC, cboBayAddrEthPhaseC, cboDevAddressEthPhaseC);

            // Example: A valid, B with port "0", C valid returns false, but A and C are already
            // saved.
            return boPhaseASettings & boPhaseBSettings & boPhaseCSettings;
        }

        /// <summary>
        /// Writes one phase's controls into the record passed by ref. The TCP port text is checked
        /// before any field is written, so a false return leaves the record as it was. An accepted
        /// port is 1–65535; "0", "70000" or "12a" are rejected by TryParse or by the zero test.
        /// </summary>
        private static Boolean UpdateEthernetSettings(ref EthernetPortSettings stEthernetSettingsPhase, CheckBox chkTcpPortNo, TextBox txtTcpPortNo, IPAddressControlLib.IPAddressControl txtIPAddrEth, CheckBox chkBayUnit, NumericUpDown cboBayAddr
                                                    , NumericUpDown cboDevAddress)
        {
            //
            // If Check Box for fixed Tcp Port is set then entered value in the TCP port 
            // text box shd be valid, walidations on range of input shd be done 
            //
            if (chkTcpPortNo.Checked)
            {
                // An empty box gets its own message, separate from a malformed number.
                if (string.IsNullOrEmpty(txtTcpPortNo.Text))
                {
                    MsgBox.Show(MSG.NO_VALUE_FOR_TCP_PORT_NO, MsgType.Error, MsgBoxButtons.Ok);
                    return false;
                }

                ushort u16PortNo;
                // TryParse fails on non-digits and on values above 65535, and 0 is rejected
                // separately.
                if (!UInt16.TryParse(txtTcpPortNo.Text, out u16PortNo) || u16PortNo == 0)
                {
                    MsgBox.Show(MSG.ENTER_VALID_TCP_PORT_NO, MsgType.Error, MsgBoxButtons.Ok);
                    return false;
                }
            }
            //
            // Get IP Address, no validations reqd , since it has built in validations. 
            stEthernetSettingsPhase.strIpAddr = txtIPAddrEth.Text;
            //
            // If TCP Port no is fixed then the entered value in the TCP port 
            // text box shd be valid, walidations on range of input shd be done 
            //
            if (chkTcpPortNo.Checked)
            {
                // The fixed port flag and the port number are stored together, only when the
                // checkbox is set.
                stEthernetSettingsPhase.boFixedTcpPort = true;
                // The text already parsed as a ushort above, so this conversion cannot throw here.
                stEthernetSettingsPhase.u16TcpPortNo = Convert.ToUInt16(txtTcpPortNo.Text);
            }
            else
            {
                // The stored u16TcpPortNo keeps its previous value when the fixed port is turned
                // off.
                stEthernetSettingsPhase.boFixedTcpPort = false;
            }
            //
            // If Dev address is attached to bay unit then the entered value in the Bay address text 
            // box shd be valid, walidations on range of input shd be done 
            //
            if (chkBayUnit.Checked)
            {
                // The bay address is stored only while the phase is marked as attached to a bay
                // unit.
                stEthernetSettingsPhase.boAttachedToBayUnit = true;
                //
                // No walidations reqd since it is a fixed combo box.
                //
                stEthernetSettingsPhase.bBayAddr = Convert.ToByte(cboBayAddr.Value); ;
            }
            else
            {
                // bBayAddr keeps its previous value when the phase is not attached to a bay unit.
                stEthernetSettingsPhase.boAttachedToBayUnit = false;
            }

            //
            // Device Address for the P746
            //
            stEthernetSettingsPhase.bDevAddress = Convert.ToByte(cboDevAddress.Value);
            // Reached only after the port check passed and every field has been written.
            return true;
        }

        /// <summary>
        /// Applies the scheme selected in cboScheme. For each scheme it validates, stores the
        /// transaction values, sets the active type and scheme, copies to the scheme store through
        /// Communication, and updates phase addresses and flags; it then writes user settings and
        /// closes with OK. A failed validation returns with the dialog still open and the active
        /// type and scheme unchanged. For Ethernet, phases that passed validation are already in
        /// CommunicationSettings by then.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            switch (cboScheme.SelectedIndex)
            {
                case INDEX_FRONT_SERIAL_SCHEME:

                    // A false return keeps the dialog open so the user can correct the baud or
                    // port choice.
                    if (!UpdateSerialSettings())
                    {
                        return;
                    }
                    //
                    // Update Transaction Values for current active Comm port
                    //
                    UpdateTransactionValues();
                
                    //
                    // Set the Active Communication Type.
                    //
                    ActiveCommunicationSettings.gActiveCommType = CommunicationType.SERIAL;
                    // Sets the active scheme that the constructor reads the next time the dialog
                    // opens.
                    ActiveCommunicationSettings.gActiveCommScheme = CommunicationScheme.FRONT_SERIAL;
                    //
                    // Update the active serial settings value for the corresponding comm. settings
                    //
                    Communication.CopyToFrontSerialScheme(ActiveCommunicationSettings.gRS232Settings);
                    // These transaction values were just filled by UpdateTransactionValues, so
                    // that call must stay before this copy.
                    Communication.CopyToFrontSerialScheme(ActiveCommunicationSettings.gTransactionValues);
                    //
                    // Update device address 0th index refers to PhaseA for serial schemes.
                    //
                    ActiveCommunicationSettings.gDevicePhaseAAddress = ActiveCommunicationSettings.gRS232Settings.bDevAddress;
                    // Serial schemes record only the phase A address and clear the phase B and C
                    // flags.
                    ActiveCommunicationSettings.gP746PhaseBEnabled = false;
                    ActiveCommunicationSettings.gP746PhaseCEnabled = false;
                    break;

                case INDEX_REAR_SERIAL_SCHEME:
                        
                    // The same validation as the front scheme. A false return keeps the dialog
                    // open.
                    if (!UpdateSerialSettings())
                    {
                        return;
                    }

                    //
                    // Update Transaction Values for current active Comm port
                    //
                    UpdateTransactionValues();

                    ActiveCommunicationSettings.gActiveCommType = CommunicationType.SERIAL;
                    // REAR_SERIAL is what makes the constructor take the rear branch the next time
                    // the dialog opens.
                    ActiveCommunicationSettings.gActiveCommScheme = CommunicationScheme.REAR_SERIAL;
                    //
                    // Update the active serial settings value for the corresponding comm. settings
                    //
                    Communication.CopyToRearSerialScheme(ActiveCommunicationSettings.gRS232Settings);
                    // As for the front port, this copy must follow UpdateTransactionValues.
                    Communication.CopyToRearSerialScheme(ActiveCommunicationSettings.gTransactionValues);
                    //
                    // Update device address 0th index refers to PhaseA for serial schemes.
                    //
                    ActiveCommunicationSettings.gDevicePhaseAAddress = ActiveCommunicationSettings.gRS232Settings.bDevAddress;
                    // Phase B and C flags are cleared for serial schemes.
                    ActiveCommunicationSettings.gP746PhaseBEnabled = false;
                    ActiveCommunicationSettings.gP746PhaseCEnabled = false;
                    break;
                    
                case INDEX_ETHERNET_SCHEME:

                    // The wrapper that validates all three phases. Any phase that failed keeps the
                    // dialog open.
                    if (!UpdateEthernetSettings())
                    {
                        return;
                    }

                    //
                    // Update Transaction Values for current active Comm port
                    //
                    UpdateTransactionValues();
                    
                    ActiveCommunicationSettings.gActiveCommType = CommunicationType.ETHERNET;
                    ActiveCommunicationSettings.gActiveCommScheme = CommunicationScheme.ETHERNET;
                    // Ethernet has no serial record to copy. The phase records were already
                    // written in place by UpdateEthernetSettings.
                    Communication.CopyToEthernetScheme(ActiveCommunicationSettings.gTransactionValues);
                    
                    //
                    // Update the device addresses of all phases.
                    //
                    ActiveCommunicationSettings.gDevicePhaseAAddress = CommunicationSettings.gEthernetSettingsPhaseA.bDevAddress;
                    // Phase device addresses are read back from the records just written, not from
                    // the controls.
                    ActiveCommunicationSettings.gDevicePhaseBAddress = CommunicationSettings.gEthernetSettingsPhaseB.bDevAddress;
                    ActiveCommunicationSettings.gDevicePhaseCAddress = CommunicationSettings.gEthernetSettingsPhaseC.bDevAddress;
                    
                    // The current Enabled box states become the flags that LoadEthernetSettings
                    // and the constructor use next time.
                    ActiveCommunicationSettings.gP746PhaseBEnabled = chBoxEnabledEthPhaseB.Checked;
                    ActiveCommunicationSettings.gP746PhaseCEnabled = chBoxEnabledEthPhaseC.Checked;
                    break;
            }

           //
            // Write to the file
            //
            try
            {
                // Runs after the switch, so the file holds the values just applied.
                UserSettings.WriteUserSettings();
            }
            catch
            {
            }

            // Setting DialogResult tells the caller of ShowDialog that the settings were applied.
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Nothing is stored. The global settings keep the values they had when the dialog
            // opened.
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// rdoSerial and rdoEthernet are created hidden by InitializeComponent.
        /// cboScheme_SelectedIndexChanged drives the same group enabling.
        /// </summary>
        private void rdoSerial_CheckedChanged(object sender, EventArgs e)
        {
            grpSerial.Enabled = rdoSerial.Checked;
            grpEthPhaseA.Enabled = !rdoSerial.Checked;
            grpEthPhaseB.Enabled = !rdoSerial.Checked;
            grpEthPhaseC.Enabled = !rdoSerial.Checked;
        }

        /// <summary>
        /// This is the mirror of rdoSerial_CheckedChanged, with the serial group and the Ethernet
        /// groups swapped.
        /// </summary>
        private void rdoEthernet_CheckedChanged(object sender, EventArgs e)
        {
            grpSerial.Enabled = !rdoEthernet.Checked;
            grpEthPhaseA.Enabled = rdoEthernet.Checked;
            grpEthPhaseB.Enabled = rdoEthernet.Checked;
            grpEthPhaseC.Enabled = rdoEthernet.Checked;
        }

        /// <summary>
        /// The designer creates this box checked and disabled, so the user cannot turn off phase
        /// A's panel.
        /// </summary>
        private void chBoxEnabledEthPhaseA_CheckedChanged(object sender, EventArgs e)
        {
            tableLayoutPanelInnerEthPhaseA.Enabled = chBoxEnabledEthPhaseA.Checked;
        }

        /// <summary>
        /// Keeps the phase B input panel enabled only while its Enabled box is checked.
        /// Programmatic changes from LoadEthernetSettings and LoadEthernetSettingsDefaults pass
        /// through here too.
        /// </summary>
        private void chBoxEnabledEthPhaseB_CheckedChanged(object sender, EventArgs e)
        {
            tableLayoutPanelInnerEthPhaseB.Enabled = chBoxEnabledEthPhaseB.Checked;
        }

        /// <summary>
        /// Does the same for phase C.
        /// </summary>
        private void chBoxEnabledEthPhaseC_CheckedChanged(object sender, EventArgs e)
        {
            tableLayoutPanelInnerEthPhaseC.Enabled = chBoxEnabledEthPhaseC.Checked;
        }

        /// <summary>
        /// The TCP port box is editable only while a fixed port is chosen. The value is still
        /// validated in UpdateEthernetSettings.
        /// </summary>
        private void chkTcpPortNoEthPhaseA_CheckedChanged(object sender, EventArgs e)
        {
            txtTcpPortNoEthPhaseA.Enabled = chkTcpPortNoEthPhaseA.Checked;
        }

        private void chkTcpPortNoEthPhaseB_CheckedChanged(object sender, EventArgs e)
        {
            txtTcpPortNoEthPhaseB.Enabled = chkTcpPortNoEthPhaseB.Checked;
        }

        private void chkTcpPortNoEthPhaseC_CheckedChanged(object sender, EventArgs e)
        {
            txtTcpPortNoEthPhaseC.Enabled = chkTcpPortNoEthPhaseC.Checked;
        }

        /// <summary>
        /// The bay address box is editable only while the phase is marked as attached to a bay
        /// unit.
        /// </summary>
        private void chkBayUnitEthPhaseA_CheckedChanged(object sender, EventArgs e)
        {
            cboBayAddrEthPhaseA.Enabled = chkBayUnitEthPhaseA.Checked;
        }

        private void chkBayUnitEthPhaseB_CheckedChanged(object sender, EventArgs e)
        {
            cboBayAddrEthPhaseB.Enabled = chkBayUnitEthPhaseB.Checked;
        }

        private void chkBayUnitEthPhaseC_CheckedChanged(object sender, EventArgs e)
        {
            cboBayAddrEthPhaseC.Enabled = chkBayUnitEthPhaseC.Checked;
        }

        /// <summary>
        /// Replaces the designer texts with resource strings looked up by key through
        /// Program.m_ResourceManager. It also overwrites the three scheme-name fields, which is why
        /// the constructor calls it before InitCommSchemeList.
        /// </summary>
        private void ChangeLanguage()
        {
            this.Text = Program.m_ResourceManager.GetString("CS_01_Title");
            grpCommSelection.Text = Program.m_ResourceManager.GetString("CS_grpCommScheme");
            rdoSerial.Text = Program.m_ResourceManager.GetString("CS_rdoSerial");
            rdoEthernet.Text = Program.m_ResourceManager.GetString("CS_rdoEthernet");
            tabCtrlSerialSettings.Text = Program.m_ResourceManager.GetString("CS_rdoSerial");
            tabCtrlEthernetSettings.Text = Program.m_ResourceManager.GetString("CS_rdoEthernet");
            lblDevAddr.Text = Program.m_ResourceManager.GetString("CS_lblDevAddr");
            grpSerial.Text = Program.m_ResourceManager.GetString("CS_grpSerial");
            lblSelectBaudRate.Text = Program.m_ResourceManager.GetString("CS_lblSelectBaudRate");
            lblSelectComPort.Text = Program.m_ResourceManager.GetString("CS_lblSelectComPort");

            //
            // Ethernet Phase A
            //
            tabEthPhaseA.Text = Program.m_ResourceManager.GetString("CS_tabEthPhaseA");
            grpEthPhaseA.Text = Program.m_ResourceManager.GetString("CS_grpEthernet");
            chBoxEnabledEthPhaseA.Text = Program.m_ResourceManager.GetString("CS_Enabled");
            lblIpAddrEthPhaseA.Text = Program.m_ResourceManager.GetString("CS_lblIpAddr");
            lblDevAddrEthPhaseA.Text = Program.m_ResourceManager.GetString("CS_lblDevAddr");
            chkTcpPortNoEthPhaseA.Text = Program.m_ResourceManager.GetString("CS_chkTcpPortNo");
            lblTcpPortNoEthPhaseA.Text = Program.m_ResourceManager.GetString("CS_lblTcpPortNo");
            chkBayUnitEthPhaseA.Text = Program.m_ResourceManager.GetString("CS_chkBayUnit");
            lblBayAddrEthPhaseA.Text = Program.m_ResourceManager.GetString("CS_lblBayAddr");
            lblDevAddrEthPhaseAIgnoredForTLS.Text = Program.m_ResourceManager.GetString("CS_lblDevAddrIgnoredForTLS");

            //
            // Ethernet Phase B
            //
            tabEthPhaseB.Text = Program.m_ResourceManager.GetString("CS_tabEthPhaseB");
            grpEthPhaseB.Text = Program.m_ResourceManager.GetString("CS_grpEthernet");
            chBoxEnabledEthPhaseB.Text = Program.m_ResourceManager.GetString("CS_Enabled");
            lblIpAddrEthPhaseB.Text = Program.m_ResourceManager.GetString("CS_lblIpAddr");
            lblDevAddrEthPhaseB.Text = Program.m_ResourceManager.GetString("CS_lblDevAddr");
            chkTcpPortNoEthPhaseB.Text = Program.m_ResourceManager.GetString("CS_chkTcpPortNo");
            lblTcpPortNoEthPhaseB.Text = Program.m_ResourceManager.GetString("CS_lblTcpPortNo");
            chkBayUnitEthPhaseB.Text = Program.m_ResourceManager.GetString("CS_chkBayUnit");
            lblBayAddrEthPhaseB.Text = Program.m_ResourceManager.GetString("CS_lblBayAddr");
            lblDevAddrEthPhaseBIgnoredForTLS.Text = Program.m_ResourceManager.GetString("CS_lblDevAddrIgnoredForTLS");

            //
            // Ethernet Phase C
            //
            tabEthPhaseC.Text = Program.m_ResourceManager.GetString("CS_tabEthPhaseC");
            grpEthPhaseC.Text = Program.m_ResourceManager.GetString("CS_grpEthernet");
            chBoxEnabledEthPhaseC.Text = Program.m_ResourceManager.GetString("CS_Enabled");
            lblIpAddrEthPhaseC.Text = Program.m_ResourceManager.GetString("CS_lblIpAddr");
            lblDevAddrEthPhaseC.Text = Program.m_ResourceManager.GetString("CS_lblDevAddr");
            chkTcpPortNoEthPhaseC.Text = Program.m_ResourceManager.GetString("CS_chkTcpPortNo");
            lblTcpPortNoEthPhaseC.Text = Program.m_ResourceManager.GetString("CS_lblTcpPortNo");
            chkBayUnitEthPhaseC.Text = Program.m_ResourceManager.GetString("CS_chkBayUnit");
            lblBayAddrEthPhaseC.Text = Program.m_ResourceManager.GetString("CS_lblBayAddr");
            lblDevAddrEthPhaseCIgnoredForTLS.Text = Program.m_ResourceManager.GetString("CS_lblDevAddrIgnoredForTLS");

            //
            // Transaction Values
            //
            tabCtrlTransactionValues.Text = Program.m_ResourceManager.GetString("CS_grpTransactionValues");
            lblRetryCount.Text = Program.m_ResourceManager.GetString("CS_lblRetryCount");
            lblResponseTime.Text = Program.m_ResourceManager.GetString("CS_lblResponseTime");
            lblBusyHoldoffTime.Text = Program.m_ResourceManager.GetString("CS_lblBusyHoldoffTime");
            lblBusyCount.Text = Program.m_ResourceManager.GetString("CS_lblBusyCount");
            lblResetResponseTime.Text = Program.m_ResourceManager.GetString("CS_lblResetResponseTime");
            lblGlobalTransmitTime.Text = Program.m_ResourceManager.GetString("CS_lblGlobalTransmitTime");
            lblTransmitDelayTime.Text = Program.m_ResourceManager.GetString("CS_lblTransmitDelayTime");

            btnCancel.Text = Program.m_ResourceManager.GetString("CS_btnCancel");
            btnOk.Text = Program.m_ResourceManager.GetString("CS_btnOk");

            //
            // Scheme names shown in the scheme combo box
            //
            SCHEME_ETHERNET = Program.m_ResourceManager.GetString("CS_SCHEME_ETHERNET");
            SCHEME_FRONT_SERIAL = Program.m_ResourceManager.GetString("CS_SCHEME_FRONT_SERIAL");
            SCHEME_REAR_SERIAL = Program.m_ResourceManager.GetString("CS_SCHEME_REAR_SERIAL");

            grpFraming.Text = Program.m_ResourceManager.GetString("CS_grpFraming");
            rdo10Bit.Text = Program.m_ResourceManager.GetString("CS_rdo10Bit");
            rdo11Bit.Text = Program.m_ResourceManager.GetString("CS_rdo11Bit");
            btnRestoreDefaults.Text = Program.m_ResourceManager.GetString("CS_btnRestoreDefaults");
        }

        /// <summary>
        /// Key filter for the TCP port text boxes. It lets through digits and backspace, and it
        /// blocks a digit that would push the value past 65535 once the phase A box already holds
        /// four or more characters.
        /// </summary>
        private void txtTcpPortNo_KeyPress(object sender, KeyPressEventArgs e)
        {
            //
            // Only digits and backspace are accepted.
            //
            if (e.KeyChar < '0' || e.KeyChar > '9')
            {
                // Backspace passes so digits can be deleted. Every other non-digit, control
                // characters included, is suppressed by setting Handled.
                if (e.KeyChar != '\b')
                {
                    e.Handled = true;
                }
            }
            else if (txtTcpPortNoEthPhaseA.Text.Length >= 4)
            {
                //
                // The resulting port number must not exceed 65535.
                //
                if (Convert.ToUInt32(txtTcpPortNoEthPhaseA.Text + e.KeyChar.ToString()) > 65535)
                {
                    // Example: "6553" followed by '6' gives 65536, which is over 65535 and is
                    // rejected; "6553" followed by '5' gives 65535 and passes.
                    e.Handled = true;
                }
            }
        }

        /// <summary>
        /// Must run before any value is loaded. NumericUpDown throws when Value is set outside
        /// Minimum..Maximum, and its default range is 0–100.
        /// </summary>
        private void SetRangeForAllCommSettings()
        {
            SetRangeForTransactionValues();

            //
            // Device Address 1 - 254
            //
            cboDevAddrSerial.Minimum = 1;
            // Device addresses are limited to 1–254, so the Convert.ToByte calls in the update
            // methods cannot overflow.
            cboDevAddrSerial.Maximum = 254;
            cboDevAddressEthPhaseA.Minimum = 1;
            cboDevAddressEthPhaseA.Maximum = 254;
            cboDevAddressEthPhaseB.Minimum = 1;
            cboDevAddressEthPhaseB.Maximum = 254;
            cboDevAddressEthPhaseC.Minimum = 1;
            cboDevAddressEthPhaseC.Maximum = 254;

            //
            // Bay Address 1 - 254
            //
            cboBayAddrEthPhaseA.Minimum = 1;
            // The bay address range is also 1–254. This minimum of 1 is why the loaders skip a
            // stored bay address of 0.
            cboBayAddrEthPhaseA.Maximum = 254;
            cboBayAddrEthPhaseB.Minimum = 1;
            cboBayAddrEthPhaseB.Maximum = 254;
            cboBayAddrEthPhaseC.Minimum = 1;
            cboBayAddrEthPhaseC.Maximum = 254;
        }

        /// <summary>
        /// The range 0–65535 fits a ushort, so the Convert.ToUInt16 calls in
        /// UpdateTransactionValues cannot overflow.
        /// </summary>
        private void SetRangeForTransactionValues()
        {
            cboBusyHoldoffTime.Minimum = 0;
            cboBusyHoldoffTime.Maximum = 65535;
            cboBusyCount.Minimum = 0;
            cboBusyCount.Maximum = 65535;
            cboResetResponseTime.Minimum = 0;
            cboResetResponseTime.Maximum = 65535;
            cboResponseTime.Minimum = 0;
            cboResponseTime.Maximum = 65535;
            cboRetryCount.Minimum = 0;
            cboRetryCount.Maximum = 65535;
            cboTransmitDelayTime.Minimum = 0;
            cboTransmitDelayTime.Maximum = 65535;
            cboGlobalTransmitTime.Minimum = 0;
            cboGlobalTransmitTime.Maximum = 65535;
        }

        /// <summary>
        /// Fills the seven transaction controls from one record. SetRangeForTransactionValues must
        /// have run first so values above 100 do not throw.
        /// </summary>
        private void LoadTransactionValues(TransactionValues stTransactionValues)
        {
            cboBusyHoldoffTime.Value = Convert.ToDecimal(stTransactionValues.u16BusyHoldoffTime);
            cboBusyCount.Value = Convert.ToDecimal(stTransactionValues.u16BusyCount);
            cboResetResponseTime.Value = Convert.ToDecimal(stTransactionValues.u16ResetResponseTime);
            cboResponseTime.Value = Convert.ToDecimal(stTransactionValues.u16ResponseTime);
            cboRetryCount.Value = Convert.ToDecimal(stTransactionValues.u16RetryCount);
            cboTransmitDelayTime.Value = Convert.ToDecimal(stTransactionValues.u16TransmitDelayTime);
            cboGlobalTransmitTime.Value = Convert.ToDecimal(stTransactionValues.u16GlobalTransmitTime);
        }

        /// <summary>
        /// Writes into the shared ActiveCommunicationSettings.gTransactionValues whatever scheme is
        /// selected. btnOk_Click then copies them on to that scheme's own store.
        /// </summary>
        private void UpdateTransactionValues()
        {
            ActiveCommunicationSettings.gTransactionValues.u16BusyHoldoffTime = Convert.ToUInt16(cboBusyHoldoffTime.Value);
            ActiveCommunicationSettings.gTransactionValues.u16BusyCount = Convert.ToUInt16(cboBusyCount.Value);
            ActiveCommunicationSettings.gTransactionValues.u16ResetResponseTime = Convert.ToUInt16(cboResetResponseTime.Value);
            ActiveCommunicationSettings.gTransactionValues.u16ResponseTime = Convert.ToUInt16(cboResponseTime.Value);
            ActiveCommunicationSettings.gTransactionValues.u16RetryCount = Convert.ToUInt16(cboRetryCount.Value);
            ActiveCommunicationSettings.gTransactionValues.u16TransmitDelayTime = Convert.ToUInt16(cboTransmitDelayTime.Value);
            ActiveCommunicationSettings.gTransactionValues.u16GlobalTransmitTime = Convert.ToUInt16(cboGlobalTransmitTime.Value);
        }

        /// <summary>
        /// Loads the controls only; nothing is stored until OK. Switching schemes reloads from the
        /// stored records, so unsaved edits in the controls are replaced.
        /// </summary>
        private void cboScheme_SelectedIndexChanged(object sender, EventArgs e)
        {
            switch (cboScheme.SelectedIndex)
            {
                case INDEX_FRONT_SERIAL_SCHEME:
                    grpSerial.Enabled = true;
                    grpEthPhaseA.Enabled = false;
                    grpEthPhaseB.Enabled = false;
                    grpEthPhaseC.Enabled = false;
                    // Front serial keeps framing off, and LoadSerialSettings sets the same state
                    // again through its false argument.
                    grpFraming.Enabled = false;
                    LoadSerialSettings(CommunicationSettings.gFrontSerialSettings, false);
                    LoadTransactionValues(CommunicationSettings.gFrontSerialTransactionValues);
                    break;

                case INDEX_REAR_SERIAL_SCHEME:
                    grpSerial.Enabled = true;
                    grpEthPhaseA.Enabled = false;
                    grpEthPhaseB.Enabled = false;
                    grpEthPhaseC.Enabled = false;
                    // Rear serial is the only scheme whose framing choice can be edited.
                    grpFraming.Enabled = true;
                    LoadSerialSettings(CommunicationSettings.gRearSerialSettings, true);
                    LoadTransactionValues(CommunicationSettings.gRearSerialTransactionValues);
                    break;

                case INDEX_ETHERNET_SCHEME:
                    grpSerial.Enabled = false;
                    grpEthPhaseA.Enabled = true;
                    grpEthPhaseB.Enabled = true;
                    grpEthPhaseC.Enabled = true;
                    grpFraming.Enabled = false;
                    // The panels follow the saved flags, not the current state of the Enabled
                    // boxes; LoadEthernetSettings then sets the boxes from the same flags.
                    tableLayoutPanelInnerEthPhaseB.Enabled = ActiveCommunicationSettings.gP746PhaseBEnabled;
                    tableLayoutPanelInnerEthPhaseC.Enabled = ActiveCommunicationSettings.gP746PhaseCEnabled;
                    LoadEthernetSettings();
                    LoadTransactionValues(CommunicationSettings.gEthernetTransactionValues);
                    break;
            }
        }

        /// <summary>
        /// Puts defaults into the controls only; they take effect only if OK is pressed. Front and
        /// rear share one serial default record but differ in framing enablement and in their
        /// transaction defaults.
        /// </summary>
        private void btnRestoreDefaults_Click(object sender, EventArgs e)
        {
            switch (cboScheme.SelectedIndex)
            {
                case INDEX_FRONT_SERIAL_SCHEME:
                    // False keeps framing disabled for the front scheme, as in the normal load.
                    LoadSerialSettings(DefaultConnectionsSettings.SerialPortSettings, false);
                    LoadTransactionValues(DefaultConnectionsSettings.FrontSerialTransactionValues);
                    break;

                case INDEX_REAR_SERIAL_SCHEME:
                    LoadSerialSettings(DefaultConnectionsSettings.SerialPortSettings, true);
                    LoadTransactionValues(DefaultConnectionsSettings.RearSerialTransactionValues);
                    break;

                case INDEX_ETHERNET_SCHEME:
                    // All three phases get the same default record, and phases B and C are
                    // unchecked.
                    LoadEthernetSettingsDefaults(DefaultConnectionsSettings.EthernetPortSettings);
                    LoadTransactionValues(DefaultConnectionsSettings.EthernetTransactionValues);
                    break;
            }
        }

        /// <summary>
        /// The components container owns spGetComPorts, so disposing it releases that component
        /// along with the form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout. It also wires the event handlers, including
        /// cboScheme_SelectedIndexChanged, which later SelectedIndex assignments trigger. rdoSerial
        /// and rdoEthernet are created hidden, chBoxEnabledEthPhaseA is created checked and
        /// disabled, and each device address box starts at 1.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.btnOk = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.spGetComPorts = new System.IO.Ports.SerialPort(this.components);
            this.cboDevAddrSerial = new System.Windows.Forms.NumericUpDown();
            this.lblDevAddr = new System.Windows.Forms.Label();
            this.grpCommSelection = new System.Windows.Forms.GroupBox();
            this.cboScheme = new System.Windows.Forms.ComboBox();
            this.rdoEthernet = new System.Windows.Forms.RadioButton();
            this.rdoSerial = new System.Windows.Forms.RadioButton();
            this.cboResponseTime = new System.Windows.Forms.NumericUpDown();
            this.lblResponseTime = new System.Windows.Forms.Label();
            this.cboRetryCount = new System.Windows.Forms.NumericUpDown();
            this.lblRetryCount = new System.Windows.Forms.Label();
            this.tabCtrlCommSettings = new System.Windows.Forms.TabControl();
            this.tabCtrlSerialSettings = new System.Windows.Forms.TabPage();
            this.grpFraming = new System.Windows.Forms.GroupBox();
            this.rdo10Bit = new System.Windows.Forms.RadioButton();
            this.rdo11Bit = new System.Windows.Forms.RadioButton();
            this.grpSerial = new System.Windows.Forms.GroupBox();
            this.lblSelectComPort = new System.Windows.Forms.Label();
            this.lblSelectBaudRate = new System.Windows.Forms.Label();
            this.cboSelComPort = new System.Windows.Forms.ComboBox();
            this.cboSelBaudRate = new System.Windows.Forms.ComboBox();
            this.tabCtrlEthernetSettings = new System.Windows.Forms.TabPage();
            this.tabCtrlEthSettingsInner = new System.Windows.Forms.TabControl();
            this.tabEthPhaseA = new System.Windows.Forms.TabPage();
            this.grpEthPhaseA = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanelOutherEthPhaseA = new System.Windows.Forms.TableLayoutPanel();
            this.chBoxEnabledEthPhaseA = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanelInnerEthPhaseA = new System.Windows.Forms.TableLayoutPanel();
            this.cboDevAddressEthPhaseA = new System.Windows.Forms.NumericUpDown();
            this.cboBayAddrEthPhaseA = new System.Windows.Forms.NumericUpDown();
            this.txtIPAddrEthPhaseA = new IPAddressControlLib.IPAddressControl();
            this.chkBayUnitEthPhaseA = new System.Windows.Forms.CheckBox();
            this.chkTcpPortNoEthPhaseA = new System.Windows.Forms.CheckBox();
            this.lblTcpPortNoEthPhaseA = new System.Windows.Forms.Label();
            this.txtTcpPortNoEthPhaseA = new System.Windows.Forms.TextBox();
            this.lblIpAddrEthPhaseA = new System.Windows.Forms.Label();
            this.lblBayAddrEthPhaseA = new System.Windows.Forms.Label();
            this.lblDevAddrEthPhaseA = new System.Windows.Forms.Label();
            this.lblDevAddrEthPhaseAIgnoredForTLS = new System.Windows.Forms.Label();
            this.tabEthPhaseB = new System.Windows.Forms.TabPage();
            this.grpEthPhaseB = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanelOutherEthPhaseB = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanelInnerEthPhaseB = new System.Windows.Forms.TableLayoutPanel();
            this.cboDevAddressEthPhaseB = new System.Windows.Forms.NumericUpDown();
            this.cboBayAddrEthPhaseB = new System.Windows.Forms.NumericUpDown();
            this.txtIPAddrEthPhaseB = new IPAddressControlLib.IPAddressControl();
            this.chkBayUnitEthPhaseB = new System.Windows.Forms.CheckBox();
            this.chkTcpPortNoEthPhaseB = new System.Windows.Forms.CheckBox();
            this.lblTcpPortNoEthPhaseB = new System.Windows.Forms.Label();
            this.txtTcpPortNoEthPhaseB = new System.Windows.Forms.TextBox();
            this.lblIpAddrEthPhaseB = new System.Windows.Forms.Label();
            this.lblBayAddrEthPhaseB = new System.Windows.Forms.Label();
            this.lblDevAddrEthPhaseB = new System.Windows.Forms.Label();
            this.lblDevAddrEthPhaseBIgnoredForTLS = new System.Windows.Forms.Label();
            this.chBoxEnabledEthPhaseB = new System.Windows.Forms.CheckBox();
            this.tabEthPhaseC = new System.Windows.Forms.TabPage();
            this.grpEthPhaseC = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanelOutherEthPhaseC = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanelInnerEthPhaseC = new System.Windows.Forms.TableLayoutPanel();
            this.cboDevAddressEthPhaseC = new System.Windows.Forms.NumericUpDown();
            this.cboBayAddrEthPhaseC = new System.Windows.Forms.NumericUpDown();
            this.txtIPAddrEthPhaseC = new IPAddressControlLib.IPAddressControl();
            this.chkBayUnitEthPhaseC = new System.Windows.Forms.CheckBox();
            this.chkTcpPortNoEthPhaseC = new System.Windows.Forms.CheckBox();
            this.lblTcpPortNoEthPhaseC = new System.Windows.Forms.Label();
            this.txtTcpPortNoEthPhaseC = new System.Windows.Forms.TextBox();
            this.lblIpAddrEthPhaseC = new System.Windows.Forms.Label();
            this.lblBayAddrEthPhaseC = new System.Windows.Forms.Label();
            this.lblDevAddrEthPhaseC = new System.Windows.Forms.Label();
            this.lblDevAddrEthPhaseCIgnoredForTLS = new System.Windows.Forms.Label();
            this.chBoxEnabledEthPhaseC = new System.Windows.Forms.CheckBox();
            this.tabCtrlTransactionValues = new System.Windows.Forms.TabPage();
            this.cboTransmitDelayTime = new System.Windows.Forms.NumericUpDown();
            this.cboGlobalTransmitTime = new System.Windows.Forms.NumericUpDown();
            this.cboResetResponseTime = new System.Windows.Forms.NumericUpDown();
            this.lblResetResponseTime = new System.Windows.Forms.Label();
            this.lblGlobalTransmitTime = new System.Windows.Forms.Label();
            this.lblTransmitDelayTime = new System.Windows.Forms.Label();
            this.cboBusyHoldoffTime = new System.Windows.Forms.NumericUpDown();
            this.cboBusyCount = new System.Windows.Forms.NumericUpDown();
            this.lblBusyHoldoffTime = new System.Windows.Forms.Label();
            this.lblBusyCount = new System.Windows.Forms.Label();
            this.btnRestoreDefaults = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.cboDevAddrSerial)).BeginInit();
            this.grpCommSelection.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboResponseTime)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboRetryCount)).BeginInit();
            this.tabCtrlCommSettings.SuspendLayout();
            this.tabCtrlSerialSettings.SuspendLayout();
            this.grpFraming.SuspendLayout();
            this.grpSerial.SuspendLayout();
            this.tabCtrlEthernetSettings.SuspendLayout();
            this.tabCtrlEthSettingsInner.SuspendLayout();
            this.tabEthPhaseA.SuspendLayout();
            this.grpEthPhaseA.SuspendLayout();
            this.tableLayoutPanelOutherEthPhaseA.SuspendLayout();
            this.tableLayoutPanelInnerEthPhaseA.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboDevAddressEthPhaseA)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBayAddrEthPhaseA)).BeginInit();
            this.tabEthPhaseB.SuspendLayout();
            this.grpEthPhaseB.SuspendLayout();
            this.tableLayoutPanelOutherEthPhaseB.SuspendLayout();
            this.tableLayoutPanelInnerEthPhaseB.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboDevAddressEthPhaseB)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBayAddrEthPhaseB)).BeginInit();
            this.tabEthPhaseC.SuspendLayout();
            this.grpEthPhaseC.SuspendLayout();
            this.tableLayoutPanelOutherEthPhaseC.SuspendLayout();
            this.tableLayoutPanelInnerEthPhaseC.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboDevAddressEthPhaseC)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBayAddrEthPhaseC)).BeginInit();
            this.tabCtrlTransactionValues.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboTransmitDelayTime)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboGlobalTransmitTime)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboResetResponseTime)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBusyHoldoffTime)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBusyCount)).BeginInit();
            this.SuspendLayout();
            // 
            // btnOk
            // 
            this.btnOk.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnOk.Location = new System.Drawing.Point(72, 402);
            this.btnOk.Name = "btnOk";
            this.btnOk.Size = new System.Drawing.Size(100, 25);
            this.btnOk.TabIndex = 201;
            this.btnOk.Text = "&OK";
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCancel.Location = new System.Drawing.Point(231, 402);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(100, 25);
            this.btnCancel.TabIndex = 202;
            this.btnCancel.Text = "&CANCEL";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // cboDevAddrSerial
            // 
            this.cboDevAddrSerial.Location = new System.Drawing.Point(197, 106);
            this.cboDevAddrSerial.Name = "cboDevAddrSerial";
            this.cboDevAddrSerial.Size = new System.Drawing.Size(93, 21);
            this.cboDevAddrSerial.TabIndex = 21;
            this.cboDevAddrSerial.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.cboDevAddrSerial.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // lblDevAddr
            // 
            this.lblDevAddr.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDevAddr.Location = new System.Drawing.Point(9, 108);
            this.lblDevAddr.Name = "lblDevAddr";
            this.lblDevAddr.Size = new System.Drawing.Size(182, 15);
            this.lblDevAddr.TabIndex = 7;
            this.lblDevAddr.Text = "Device Address:";
            this.lblDevAddr.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // grpCommSelection
            // 
            this.grpCommSelection.Controls.Add(this.cboScheme);
            this.grpCommSelection.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpCommSelection.ForeColor = System.Drawing.Color.Black;
            this.grpCommSelection.Location = new System.Drawing.Point(22, 12);
            this.grpCommSelection.Name = "grpCommSelection";
            this.grpCommSelection.Size = new System.Drawing.Size(200, 57);
            this.grpCommSelection.TabIndex = 8;
            this.grpCommSelection.TabStop = false;
            this.grpCommSelection.Text = "Scheme";
            // 
            // cboScheme
            // 
            this.cboScheme.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboScheme.FormattingEnabled = true;
            this.cboScheme.Location = new System.Drawing.Point(13, 22);
            this.cboScheme.Name = "cboScheme";
            this.cboScheme.Size = new System.Drawing.Size(172, 23);
            this.cboScheme.TabIndex = 1;
            this.cboScheme.SelectedIndexChanged += new System.EventHandler(this.cboScheme_SelectedIndexChanged);
            // 
            // rdoEthernet
            // 
            this.rdoEthernet.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdoEthernet.Location = new System.Drawing.Point(6, 415);
            this.rdoEthernet.Name = "rdoEthernet";
            this.rdoEthernet.Size = new System.Drawing.Size(55, 20);
            this.rdoEthernet.TabIndex = 1;
            this.rdoEthernet.Text = "Ethernet";
            this.rdoEthernet.UseVisualStyleBackColor = true;
            this.rdoEthernet.Visible = false;
            this.rdoEthernet.CheckedChanged += new System.EventHandler(this.rdoEthernet_CheckedChanged);
            // 
            // rdoSerial
            // 
            this.rdoSerial.Checked = true;
            this.rdoSerial.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdoSerial.Location = new System.Drawing.Point(8, 394);
            this.rdoSerial.Name = "rdoSerial";
            this.rdoSerial.Size = new System.Drawing.Size(53, 20);
            this.rdoSerial.TabIndex = 0;
            this.rdoSerial.TabStop = true;
            this.rdoSerial.Text = "Serial";
            this.rdoSerial.UseVisualStyleBackColor = true;
            this.rdoSerial.Visible = false;
            this.rdoSerial.CheckedChanged += new System.EventHandler(this.rdoSerial_CheckedChanged);
            // 
            // cboResponseTime
            // 
            this.cboResponseTime.Location = new System.Drawing.Point(241, 106);
            this.cboResponseTime.Name = "cboResponseTime";
            this.cboResponseTime.Size = new System.Drawing.Size(78, 21);
            this.cboResponseTime.TabIndex = 104;
            this.cboResponseTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblResponseTime
            // 
            this.lblResponseTime.Location = new System.Drawing.Point(15, 100);
            this.lblResponseTime.Name = "lblResponseTime";
            this.lblResponseTime.Size = new System.Drawing.Size(220, 30);
            this.lblResponseTime.TabIndex = 14;
            this.lblResponseTime.Text = "Response Time (ms)";
            this.lblResponseTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // cboRetryCount
            // 
            this.cboRetryCount.Location = new System.Drawing.Point(241, 136);
            this.cboRetryCount.Name = "cboRetryCount";
            this.cboRetryCount.Size = new System.Drawing.Size(78, 21);
            this.cboRetryCount.TabIndex = 105;
            this.cboRetryCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblRetryCount
            // 
            this.lblRetryCount.Location = new System.Drawing.Point(15, 130);
            this.lblRetryCount.Name = "lblRetryCount";
            this.lblRetryCount.Size = new System.Drawing.Size(220, 30);
            this.lblRetryCount.TabIndex = 0;
            this.lblRetryCount.Text = "Retry Count";
            this.lblRetryCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // tabCtrlCommSettings
            // 
            this.tabCtrlCommSettings.Controls.Add(this.tabCtrlSerialSettings);
            this.tabCtrlCommSettings.Controls.Add(this.tabCtrlEthernetSettings);
            this.tabCtrlCommSettings.Controls.Add(this.tabCtrlTransactionValues);
            this.tabCtrlCommSettings.Location = new System.Drawing.Point(22, 75);
            this.tabCtrlCommSettings.Name = "tabCtrlCommSettings";
            this.tabCtrlCommSettings.SelectedIndex = 0;
            this.tabCtrlCommSettings.Size = new System.Drawing.Size(350, 313);
            this.tabCtrlCommSettings.TabIndex = 13;
            // 
            // tabCtrlSerialSettings
            // 
            this.tabCtrlSerialSettings.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.tabCtrlSerialSettings.Controls.Add(this.grpFraming);
            this.tabCtrlSerialSettings.Controls.Add(this.grpSerial);
            this.tabCtrlSerialSettings.Location = new System.Drawing.Point(4, 24);
            this.tabCtrlSerialSettings.Name = "tabCtrlSerialSettings";
            this.tabCtrlSerialSettings.Padding = new System.Windows.Forms.Padding(3);
            this.tabCtrlSerialSettings.Size = new System.Drawing.Size(342, 285);
            this.tabCtrlSerialSettings.TabIndex = 0;
            this.tabCtrlSerialSettings.Text = "Serial";
            // 
            // grpFraming
            // 
            this.grpFraming.Controls.Add(this.rdo10Bit);
            this.grpFraming.Controls.Add(this.rdo11Bit);
            this.grpFraming.ForeColor = System.Drawing.Color.Black;
            this.grpFraming.Location = new System.Drawing.Point(18, 169);
            this.grpFraming.Name = "grpFraming";
            this.grpFraming.Size = new System.Drawing.Size(306, 56);
            this.grpFraming.TabIndex = 11;
            this.grpFraming.TabStop = false;
            this.grpFraming.Text = "Framing";
            // 
            // rdo10Bit
            // 
            this.rdo10Bit.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdo10Bit.Location = new System.Drawing.Point(28, 22);
            this.rdo10Bit.Name = "rdo10Bit";
            this.rdo10Bit.Size = new System.Drawing.Size(120, 20);
            this.rdo10Bit.TabIndex = 103;
            this.rdo10Bit.TabStop = true;
            this.rdo10Bit.Text = "10 bit";
            this.rdo10Bit.UseVisualStyleBackColor = true;
            // 
            // rdo11Bit
            // 
            this.rdo11Bit.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdo11Bit.Location = new System.Drawing.Point(167, 22);
            this.rdo11Bit.Name = "rdo11Bit";
            this.rdo11Bit.Size = new System.Drawing.Size(120, 20);
            this.rdo11Bit.TabIndex = 104;
            this.rdo11Bit.TabStop = true;
            this.rdo11Bit.Text = "11 bit";
            this.rdo11Bit.UseVisualStyleBackColor = true;
            // 
            // grpSerial
            // 
            this.grpSerial.Controls.Add(this.lblDevAddr);
            this.grpSerial.Controls.Add(this.cboDevAddrSerial);
            this.grpSerial.Controls.Add(this.lblSelectComPort);
            this.grpSerial.Controls.Add(this.lblSelectBaudRate);
            this.grpSerial.Controls.Add(this.cboSelComPort);
            this.grpSerial.Controls.Add(this.cboSelBaudRate);
            this.grpSerial.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpSerial.ForeColor = System.Drawing.Color.Black;
            this.grpSerial.Location = new System.Drawing.Point(18, 21);
            this.grpSerial.Name = "grpSerial";
            this.grpSerial.Size = new System.Drawing.Size(306, 142);
            this.grpSerial.TabIndex = 10;
            this.grpSerial.TabStop = false;
            this.grpSerial.Text = "Serial Port Settings";
            // 
            // lblSelectComPort
            // 
            this.lblSelectComPort.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSelectComPort.Location = new System.Drawing.Point(6, 33);
            this.lblSelectComPort.Name = "lblSelectComPort";
            this.lblSelectComPort.Size = new System.Drawing.Size(185, 15);
            this.lblSelectComPort.TabIndex = 2;
            this.lblSelectComPort.Text = "COM port";
            this.lblSelectComPort.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblSelectBaudRate
            // 
            this.lblSelectBaudRate.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSelectBaudRate.Location = new System.Drawing.Point(9, 72);
            this.lblSelectBaudRate.Name = "lblSelectBaudRate";
            this.lblSelectBaudRate.Size = new System.Drawing.Size(182, 15);
            this.lblSelectBaudRate.TabIndex = 3;
            this.lblSelectBaudRate.Text = "Baud Rate";
            this.lblSelectBaudRate.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // cboSelComPort
            // 
            this.cboSelComPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSelComPort.FormattingEnabled = true;
            this.cboSelComPort.Location = new System.Drawing.Point(197, 30);
            this.cboSelComPort.Name = "cboSelComPort";
            this.cboSelComPort.Size = new System.Drawing.Size(93, 23);
            this.cboSelComPort.TabIndex = 101;
            // 
            // cboSelBaudRate
            // 
            this.cboSelBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSelBaudRate.FormattingEnabled = true;
            this.cboSelBaudRate.Location = new System.Drawing.Point(197, 69);
            this.cboSelBaudRate.Name = "cboSelBaudRate";
            this.cboSelBaudRate.Size = new System.Drawing.Size(93, 23);
            this.cboSelBaudRate.TabIndex = 102;
            // 
            // tabCtrlEthernetSettings
            // 
            this.tabCtrlEthernetSettings.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.tabCtrlEthernetSettings.Controls.Add(this.tabCtrlEthSettingsInner);
            this.tabCtrlEthernetSettings.Location = new System.Drawing.Point(4, 24);
            this.tabCtrlEthernetSettings.Name = "tabCtrlEthernetSettings";
            this.tabCtrlEthernetSettings.Padding = new System.Windows.Forms.Padding(3);
            this.tabCtrlEthernetSettings.Size = new System.Drawing.Size(342, 285);
            this.tabCtrlEthernetSettings.TabIndex = 1;
            this.tabCtrlEthernetSettings.Text = "Ethernet";
            // 
            // tabCtrlEthSettingsInner
            // 
            this.tabCtrlEthSettingsInner.Controls.Add(this.tabEthPhaseA);
            this.tabCtrlEthSettingsInner.Controls.Add(this.tabEthPhaseB);
            this.tabCtrlEthSettingsInner.Controls.Add(this.tabEthPhaseC);
            this.tabCtrlEthSettingsInner.Location = new System.Drawing.Point(-4, 0);
            this.tabCtrlEthSettingsInner.Name = "tabCtrlEthSettingsInner";
            this.tabCtrlEthSettingsInner.SelectedIndex = 0;
            this.tabCtrlEthSettingsInner.Size = new System.Drawing.Size(350, 289);
            this.tabCtrlEthSettingsInner.TabIndex = 13;
            // 
            // tabEthPhaseA
            // 
            this.tabEthPhaseA.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.tabEthPhaseA.Controls.Add(this.grpEthPhaseA);
            this.tabEthPhaseA.Location = new System.Drawing.Point(4, 24);
            this.tabEthPhaseA.Name = "tabEthPhaseA";
            this.tabEthPhaseA.Padding = new System.Windows.Forms.Padding(3);
            this.tabEthPhaseA.Size = new System.Drawing.Size(342, 261);
            this.tabEthPhaseA.TabIndex = 1;
            this.tabEthPhaseA.Text = "Phase A";
            // 
            // grpEthPhaseA
            // 
            this.grpEthPhaseA.Controls.Add(this.tableLayoutPanelOutherEthPhaseA);
            this.grpEthPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpEthPhaseA.ForeColor = System.Drawing.Color.Black;
            this.grpEthPhaseA.Location = new System.Drawing.Point(9, 6);
            this.grpEthPhaseA.Name = "grpEthPhaseA";
            this.grpEthPhaseA.Size = new System.Drawing.Size(327, 224);
            this.grpEthPhaseA.TabIndex = 11;
            this.grpEthPhaseA.TabStop = false;
            this.grpEthPhaseA.Text = "Ethernet Settings";
            // 
            // tableLayoutPanelOutherEthPhaseA
            // 
            this.tableLayoutPanelOutherEthPhaseA.ColumnCount = 1;
            this.tableLayoutPanelOutherEthPhaseA.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelOutherEthPhaseA.Controls.Add(this.chBoxEnabledEthPhaseA, 0, 1);
            this.tableLayoutPanelOutherEthPhaseA.Controls.Add(this.tableLayoutPanelInnerEthPhaseA, 0, 2);
            this.tableLayoutPanelOutherEthPhaseA.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelOutherEthPhaseA.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanelOutherEthPhaseA.Name = "tableLayoutPanelOutherEthPhaseA";
            this.tableLayoutPanelOutherEthPhaseA.RowCount = 3;
            this.tableLayoutPanelOutherEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanelOutherEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelOutherEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelOutherEthPhaseA.Size = new System.Drawing.Size(321, 204);
            this.tableLayoutPanelOutherEthPhaseA.TabIndex = 107;
            // 
            // chBoxEnabledEthPhaseA
            // 
            this.chBoxEnabledEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.chBoxEnabledEthPhaseA.AutoSize = true;
            this.chBoxEnabledEthPhaseA.Checked = true;
            this.chBoxEnabledEthPhaseA.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chBoxEnabledEthPhaseA.Enabled = false;
            this.chBoxEnabledEthPhaseA.Location = new System.Drawing.Point(3, 13);
            this.chBoxEnabledEthPhaseA.Name = "chBoxEnabledEthPhaseA";
            this.chBoxEnabledEthPhaseA.Size = new System.Drawing.Size(71, 19);
            this.chBoxEnabledEthPhaseA.TabIndex = 106;
            this.chBoxEnabledEthPhaseA.Text = "Enabled";
            this.chBoxEnabledEthPhaseA.UseVisualStyleBackColor = true;
            this.chBoxEnabledEthPhaseA.CheckedChanged += new System.EventHandler(this.chBoxEnabledEthPhaseA_CheckedChanged);
            // 
            // tableLayoutPanelInnerEthPhaseA
            // 
            this.tableLayoutPanelInnerEthPhaseA.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseA.ColumnCount = 3;
            this.tableLayoutPanelInnerEthPhaseA.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanelInnerEthPhaseA.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelInnerEthPhaseA.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.cboDevAddressEthPhaseA, 2, 1);
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.cboBayAddrEthPhaseA, 1, 5);
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.txtIPAddrEthPhaseA, 0, 1);
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.chkBayUnitEthPhaseA, 0, 4);
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.chkTcpPortNoEthPhaseA, 0, 2);
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.lblTcpPortNoEthPhaseA, 0, 3);
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.txtTcpPortNoEthPhaseA, 1, 3);
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.lblIpAddrEthPhaseA, 0, 0);
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.lblBayAddrEthPhaseA, 0, 5);
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.lblDevAddrEthPhaseA, 2, 0);
            this.tableLayoutPanelInnerEthPhaseA.Controls.Add(this.lblDevAddrEthPhaseAIgnoredForTLS, 2, 2);
            this.tableLayoutPanelInnerEthPhaseA.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelInnerEthPhaseA.Location = new System.Drawing.Point(0, 35);
            this.tableLayoutPanelInnerEthPhaseA.Margin = new System.Windows.Forms.Padding(0);
            this.tableLayoutPanelInnerEthPhaseA.Name = "tableLayoutPanelInnerEthPhaseA";
            this.tableLayoutPanelInnerEthPhaseA.RowCount = 7;
            this.tableLayoutPanelInnerEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32F));
            this.tableLayoutPanelInnerEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelInnerEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelInnerEthPhaseA.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelInnerEthPhaseA.Size = new System.Drawing.Size(321, 169);
            this.tableLayoutPanelInnerEthPhaseA.TabIndex = 106;
            // 
            // cboDevAddressEthPhaseA
            // 
            this.cboDevAddressEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.cboDevAddressEthPhaseA.Location = new System.Drawing.Point(223, 28);
            this.cboDevAddressEthPhaseA.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.cboDevAddressEthPhaseA.Name = "cboDevAddressEthPhaseA";
            this.cboDevAddressEthPhaseA.Size = new System.Drawing.Size(83, 21);
            this.cboDevAddressEthPhaseA.TabIndex = 108;
            this.cboDevAddressEthPhaseA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.cboDevAddressEthPhaseA.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // cboBayAddrEthPhaseA
            // 
            this.cboBayAddrEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.tableLayoutPanelInnerEthPhaseA.SetColumnSpan(this.cboBayAddrEthPhaseA, 2);
            this.cboBayAddrEthPhaseA.Location = new System.Drawing.Point(150, 135);
            this.cboBayAddrEthPhaseA.Name = "cboBayAddrEthPhaseA";
            this.cboBayAddrEthPhaseA.Size = new System.Drawing.Size(52, 21);
            this.cboBayAddrEthPhaseA.TabIndex = 105;
            this.cboBayAddrEthPhaseA.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // txtIPAddrEthPhaseA
            // 
            this.txtIPAddrEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.txtIPAddrEthPhaseA.AutoSize = false;
            this.txtIPAddrEthPhaseA.BackColor = System.Drawing.SystemColors.Window;
            this.tableLayoutPanelInnerEthPhaseA.SetColumnSpan(this.txtIPAddrEthPhaseA, 2);
            this.txtIPAddrEthPhaseA.Location = new System.Drawing.Point(10, 28);
            this.txtIPAddrEthPhaseA.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.txtIPAddrEthPhaseA.MinimumSize = new System.Drawing.Size(127, 21);
            this.txtIPAddrEthPhaseA.Name = "txtIPAddrEthPhaseA";
            this.txtIPAddrEthPhaseA.ReadOnly = false;
            this.txtIPAddrEthPhaseA.Size = new System.Drawing.Size(148, 21);
            this.txtIPAddrEthPhaseA.TabIndex = 101;
            // 
            // chkBayUnitEthPhaseA
            // 
            this.chkBayUnitEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.chkBayUnitEthPhaseA.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseA.SetColumnSpan(this.chkBayUnitEthPhaseA, 3);
            this.chkBayUnitEthPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkBayUnitEthPhaseA.Location = new System.Drawing.Point(3, 110);
            this.chkBayUnitEthPhaseA.Name = "chkBayUnitEthPhaseA";
            this.chkBayUnitEthPhaseA.Size = new System.Drawing.Size(203, 19);
            this.chkBayUnitEthPhaseA.TabIndex = 104;
            this.chkBayUnitEthPhaseA.Text = "Device is attached to a Bay Unit";
            this.chkBayUnitEthPhaseA.UseVisualStyleBackColor = true;
            this.chkBayUnitEthPhaseA.CheckedChanged += new System.EventHandler(this.chkBayUnitEthPhaseA_CheckedChanged);
            // 
            // chkTcpPortNoEthPhaseA
            // 
            this.chkTcpPortNoEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.chkTcpPortNoEthPhaseA.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseA.SetColumnSpan(this.chkTcpPortNoEthPhaseA, 2);
            this.chkTcpPortNoEthPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkTcpPortNoEthPhaseA.Location = new System.Drawing.Point(3, 60);
            this.chkTcpPortNoEthPhaseA.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
            this.chkTcpPortNoEthPhaseA.Name = "chkTcpPortNoEthPhaseA";
            this.chkTcpPortNoEthPhaseA.Size = new System.Drawing.Size(190, 19);
            this.chkTcpPortNoEthPhaseA.TabIndex = 102;
            this.chkTcpPortNoEthPhaseA.Text = "Use fixed incoming TCP Port ";
            this.chkTcpPortNoEthPhaseA.UseVisualStyleBackColor = true;
            this.chkTcpPortNoEthPhaseA.CheckedChanged += new System.EventHandler(this.chkTcpPortNoEthPhaseA_CheckedChanged);
            // 
            // lblTcpPortNoEthPhaseA
            // 
            this.lblTcpPortNoEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.lblTcpPortNoEthPhaseA.AutoSize = true;
            this.lblTcpPortNoEthPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTcpPortNoEthPhaseA.Location = new System.Drawing.Point(10, 87);
            this.lblTcpPortNoEthPhaseA.Margin = new System.Windows.Forms.Padding(10, 0, 3, 0);
            this.lblTcpPortNoEthPhaseA.Name = "lblTcpPortNoEthPhaseA";
            this.lblTcpPortNoEthPhaseA.Size = new System.Drawing.Size(134, 15);
            this.lblTcpPortNoEthPhaseA.TabIndex = 1;
            this.lblTcpPortNoEthPhaseA.Text = "Incoming Port Number";
            this.lblTcpPortNoEthPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtTcpPortNoEthPhaseA
            // 
            this.txtTcpPortNoEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.tableLayoutPanelInnerEthPhaseA.SetColumnSpan(this.txtTcpPortNoEthPhaseA, 2);
            this.txtTcpPortNoEthPhaseA.Location = new System.Drawing.Point(150, 85);
            this.txtTcpPortNoEthPhaseA.MaxLength = 5;
            this.txtTcpPortNoEthPhaseA.Name = "txtTcpPortNoEthPhaseA";
            this.txtTcpPortNoEthPhaseA.Size = new System.Drawing.Size(52, 21);
            this.txtTcpPortNoEthPhaseA.TabIndex = 103;
            // 
            // lblIpAddrEthPhaseA
            // 
            this.lblIpAddrEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblIpAddrEthPhaseA.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseA.SetColumnSpan(this.lblIpAddrEthPhaseA, 2);
            this.lblIpAddrEthPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblIpAddrEthPhaseA.Location = new System.Drawing.Point(3, 5);
            this.lblIpAddrEthPhaseA.Name = "lblIpAddrEthPhaseA";
            this.lblIpAddrEthPhaseA.Size = new System.Drawing.Size(69, 15);
            this.lblIpAddrEthPhaseA.TabIndex = 5;
            this.lblIpAddrEthPhaseA.Text = "IP Address";
            this.lblIpAddrEthPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblBayAddrEthPhaseA
            // 
            this.lblBayAddrEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.lblBayAddrEthPhaseA.AutoSize = true;
            this.lblBayAddrEthPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBayAddrEthPhaseA.Location = new System.Drawing.Point(65, 137);
            this.lblBayAddrEthPhaseA.Margin = new System.Windows.Forms.Padding(10, 0, 3, 0);
            this.lblBayAddrEthPhaseA.Name = "lblBayAddrEthPhaseA";
            this.lblBayAddrEthPhaseA.Size = new System.Drawing.Size(79, 15);
            this.lblBayAddrEthPhaseA.TabIndex = 9;
            this.lblBayAddrEthPhaseA.Text = "Bay Address";
            this.lblBayAddrEthPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblDevAddrEthPhaseA
            // 
            this.lblDevAddrEthPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblDevAddrEthPhaseA.AutoSize = true;
            this.lblDevAddrEthPhaseA.Location = new System.Drawing.Point(216, 5);
            this.lblDevAddrEthPhaseA.Name = "lblDevAddrEthPhaseA";
            this.lblDevAddrEthPhaseA.Size = new System.Drawing.Size(96, 15);
            this.lblDevAddrEthPhaseA.TabIndex = 107;
            this.lblDevAddrEthPhaseA.Text = "Device Address";
            // 
            // lblDevAddrEthPhaseAIgnoredForTLS
            // 
            this.lblDevAddrEthPhaseAIgnoredForTLS.AutoSize = true;
            this.lblDevAddrEthPhaseAIgnoredForTLS.Location = new System.Drawing.Point(216, 50);
            this.lblDevAddrEthPhaseAIgnoredForTLS.Name = "lblDevAddrEthPhaseAIgnoredForTLS";
            this.lblDevAddrEthPhaseAIgnoredForTLS.Size = new System.Drawing.Size(102, 15);
            this.lblDevAddrEthPhaseAIgnoredForTLS.TabIndex = 12;
            this.lblDevAddrEthPhaseAIgnoredForTLS.Text = "(Ignored for TLS)";
            // 
            // tabEthPhaseB
            // 
            this.tabEthPhaseB.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.tabEthPhaseB.Controls.Add(this.grpEthPhaseB);
            this.tabEthPhaseB.Location = new System.Drawing.Point(4, 24);
            this.tabEthPhaseB.Name = "tabEthPhaseB";
            this.tabEthPhaseB.Padding = new System.Windows.Forms.Padding(3);
            this.tabEthPhaseB.Size = new System.Drawing.Size(342, 261);
            this.tabEthPhaseB.TabIndex = 2;
            this.tabEthPhaseB.Text = "Phase B";
            // 
            // grpEthPhaseB
            // 
            this.grpEthPhaseB.Controls.Add(this.tableLayoutPanelOutherEthPhaseB);
            this.grpEthPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpEthPhaseB.ForeColor = System.Drawing.Color.Black;
            this.grpEthPhaseB.Location = new System.Drawing.Point(9, 6);
            this.grpEthPhaseB.Name = "grpEthPhaseB";
            this.grpEthPhaseB.Size = new System.Drawing.Size(327, 224);
            this.grpEthPhaseB.TabIndex = 11;
            this.grpEthPhaseB.TabStop = false;
            this.grpEthPhaseB.Text = "Ethernet Settings";
            // 
            // tableLayoutPanelOutherEthPhaseB
            // 
            this.tableLayoutPanelOutherEthPhaseB.ColumnCount = 1;
            this.tableLayoutPanelOutherEthPhaseB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelOutherEthPhaseB.Controls.Add(this.tableLayoutPanelInnerEthPhaseB, 0, 2);
            this.tableLayoutPanelOutherEthPhaseB.Controls.Add(this.chBoxEnabledEthPhaseB, 0, 1);
            this.tableLayoutPanelOutherEthPhaseB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelOutherEthPhaseB.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanelOutherEthPhaseB.Name = "tableLayoutPanelOutherEthPhaseB";
            this.tableLayoutPanelOutherEthPhaseB.RowCount = 3;
            this.tableLayoutPanelOutherEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanelOutherEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelOutherEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelOutherEthPhaseB.Size = new System.Drawing.Size(321, 204);
            this.tableLayoutPanelOutherEthPhaseB.TabIndex = 107;
            // 
            // tableLayoutPanelInnerEthPhaseB
            // 
            this.tableLayoutPanelInnerEthPhaseB.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseB.ColumnCount = 3;
            this.tableLayoutPanelInnerEthPhaseB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanelInnerEthPhaseB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelInnerEthPhaseB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.cboDevAddressEthPhaseB, 2, 1);
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.cboBayAddrEthPhaseB, 1, 5);
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.txtIPAddrEthPhaseB, 0, 1);
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.chkBayUnitEthPhaseB, 0, 4);
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.lblTcpPortNoEthPhaseB, 0, 3);
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.txtTcpPortNoEthPhaseB, 1, 3);
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.lblIpAddrEthPhaseB, 0, 0);
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.lblBayAddrEthPhaseB, 0, 5);
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.lblDevAddrEthPhaseB, 2, 0);
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.lblDevAddrEthPhaseBIgnoredForTLS, 2, 2);
            this.tableLayoutPanelInnerEthPhaseB.Controls.Add(this.chkTcpPortNoEthPhaseB, 0, 2);
            this.tableLayoutPanelInnerEthPhaseB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelInnerEthPhaseB.Location = new System.Drawing.Point(0, 35);
            this.tableLayoutPanelInnerEthPhaseB.Margin = new System.Windows.Forms.Padding(0);
            this.tableLayoutPanelInnerEthPhaseB.Name = "tableLayoutPanelInnerEthPhaseB";
            this.tableLayoutPanelInnerEthPhaseB.RowCount = 7;
            this.tableLayoutPanelInnerEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32F));
            this.tableLayoutPanelInnerEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelInnerEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelInnerEthPhaseB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanelInnerEthPhaseB.Size = new System.Drawing.Size(321, 184);
            this.tableLayoutPanelInnerEthPhaseB.TabIndex = 106;
            // 
            // cboDevAddressEthPhaseB
            // 
            this.cboDevAddressEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.cboDevAddressEthPhaseB.Location = new System.Drawing.Point(229, 28);
            this.cboDevAddressEthPhaseB.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.cboDevAddressEthPhaseB.Name = "cboDevAddressEthPhaseB";
            this.cboDevAddressEthPhaseB.Size = new System.Drawing.Size(83, 21);
            this.cboDevAddressEthPhaseB.TabIndex = 108;
            this.cboDevAddressEthPhaseB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.cboDevAddressEthPhaseB.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // cboBayAddrEthPhaseB
            // 
            this.cboBayAddrEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.tableLayoutPanelInnerEthPhaseB.SetColumnSpan(this.cboBayAddrEthPhaseB, 2);
            this.cboBayAddrEthPhaseB.Location = new System.Drawing.Point(111, 160);
            this.cboBayAddrEthPhaseB.Name = "cboBayAddrEthPhaseB";
            this.cboBayAddrEthPhaseB.Size = new System.Drawing.Size(52, 21);
            this.cboBayAddrEthPhaseB.TabIndex = 105;
            this.cboBayAddrEthPhaseB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // txtIPAddrEthPhaseB
            // 
            this.txtIPAddrEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.txtIPAddrEthPhaseB.AutoSize = false;
            this.txtIPAddrEthPhaseB.BackColor = System.Drawing.SystemColors.Window;
            this.tableLayoutPanelInnerEthPhaseB.SetColumnSpan(this.txtIPAddrEthPhaseB, 2);
            this.txtIPAddrEthPhaseB.Location = new System.Drawing.Point(10, 28);
            this.txtIPAddrEthPhaseB.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.txtIPAddrEthPhaseB.MinimumSize = new System.Drawing.Size(127, 21);
            this.txtIPAddrEthPhaseB.Name = "txtIPAddrEthPhaseB";
            this.txtIPAddrEthPhaseB.ReadOnly = false;
            this.txtIPAddrEthPhaseB.Size = new System.Drawing.Size(148, 21);
            this.txtIPAddrEthPhaseB.TabIndex = 101;
            // 
            // chkBayUnitEthPhaseB
            // 
            this.chkBayUnitEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.chkBayUnitEthPhaseB.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseB.SetColumnSpan(this.chkBayUnitEthPhaseB, 3);
            this.chkBayUnitEthPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkBayUnitEthPhaseB.Location = new System.Drawing.Point(3, 135);
            this.chkBayUnitEthPhaseB.Name = "chkBayUnitEthPhaseB";
            this.chkBayUnitEthPhaseB.Size = new System.Drawing.Size(203, 19);
            this.chkBayUnitEthPhaseB.TabIndex = 104;
            this.chkBayUnitEthPhaseB.Text = "Device is attached to a Bay Unit";
            this.chkBayUnitEthPhaseB.UseVisualStyleBackColor = true;
            this.chkBayUnitEthPhaseB.CheckedChanged += new System.EventHandler(this.chkBayUnitEthPhaseB_CheckedChanged);
            // 
            // chkTcpPortNoEthPhaseB
            // 
            this.chkTcpPortNoEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.chkTcpPortNoEthPhaseB.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseB.SetColumnSpan(this.chkTcpPortNoEthPhaseB, 2);
            this.chkTcpPortNoEthPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkTcpPortNoEthPhaseB.Location = new System.Drawing.Point(3, 60);
            this.chkTcpPortNoEthPhaseB.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
            this.chkTcpPortNoEthPhaseB.Name = "chkTcpPortNoEthPhaseB";
            this.chkTcpPortNoEthPhaseB.Size = new System.Drawing.Size(190, 19);
            this.chkTcpPortNoEthPhaseB.TabIndex = 102;
            this.chkTcpPortNoEthPhaseB.Text = "Use fixed incoming TCP Port ";
            this.chkTcpPortNoEthPhaseB.UseVisualStyleBackColor = true;
            this.chkTcpPortNoEthPhaseB.CheckedChanged += new System.EventHandler(this.chkTcpPortNoEthPhaseB_CheckedChanged);
            // 
            // lblTcpPortNoEthPhaseB
            // 
            this.lblTcpPortNoEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.lblTcpPortNoEthPhaseB.AutoSize = true;
            this.lblTcpPortNoEthPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTcpPortNoEthPhaseB.Location = new System.Drawing.Point(130, 82);
            this.lblTcpPortNoEthPhaseB.Margin = new System.Windows.Forms.Padding(10, 0, 3, 0);
            this.lblTcpPortNoEthPhaseB.Name = "lblTcpPortNoEthPhaseB";
            this.lblTcpPortNoEthPhaseB.Size = new System.Drawing.Size(86, 25);
            this.lblTcpPortNoEthPhaseB.TabIndex = 1;
            this.lblTcpPortNoEthPhaseB.Text = "Incoming Port Number";
            this.lblTcpPortNoEthPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtTcpPortNoEthPhaseB
            // 
            this.txtTcpPortNoEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.tableLayoutPanelInnerEthPhaseB.SetColumnSpan(this.txtTcpPortNoEthPhaseB, 2);
            this.txtTcpPortNoEthPhaseB.Location = new System.Drawing.Point(3, 110);
            this.txtTcpPortNoEthPhaseB.MaxLength = 5;
            this.txtTcpPortNoEthPhaseB.Name = "txtTcpPortNoEthPhaseB";
            this.txtTcpPortNoEthPhaseB.Size = new System.Drawing.Size(52, 21);
            this.txtTcpPortNoEthPhaseB.TabIndex = 103;
            // 
            // lblIpAddrEthPhaseB
            // 
            this.lblIpAddrEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblIpAddrEthPhaseB.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseB.SetColumnSpan(this.lblIpAddrEthPhaseB, 2);
            this.lblIpAddrEthPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblIpAddrEthPhaseB.Location = new System.Drawing.Point(3, 5);
            this.lblIpAddrEthPhaseB.Name = "lblIpAddrEthPhaseB";
            this.lblIpAddrEthPhaseB.Size = new System.Drawing.Size(69, 15);
            this.lblIpAddrEthPhaseB.TabIndex = 5;
            this.lblIpAddrEthPhaseB.Text = "IP Address";
            this.lblIpAddrEthPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblBayAddrEthPhaseB
            // 
            this.lblBayAddrEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.lblBayAddrEthPhaseB.AutoSize = true;
            this.lblBayAddrEthPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBayAddrEthPhaseB.Location = new System.Drawing.Point(26, 163);
            this.lblBayAddrEthPhaseB.Margin = new System.Windows.Forms.Padding(10, 0, 3, 0);
            this.lblBayAddrEthPhaseB.Name = "lblBayAddrEthPhaseB";
            this.lblBayAddrEthPhaseB.Size = new System.Drawing.Size(79, 15);
            this.lblBayAddrEthPhaseB.TabIndex = 9;
            this.lblBayAddrEthPhaseB.Text = "Bay Address";
            this.lblBayAddrEthPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblDevAddrEthPhaseB
            // 
            this.lblDevAddrEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblDevAddrEthPhaseB.AutoSize = true;
            this.lblDevAddrEthPhaseB.Location = new System.Drawing.Point(222, 5);
            this.lblDevAddrEthPhaseB.Name = "lblDevAddrEthPhaseB";
            this.lblDevAddrEthPhaseB.Size = new System.Drawing.Size(96, 15);
            this.lblDevAddrEthPhaseB.TabIndex = 107;
            this.lblDevAddrEthPhaseB.Text = "Device Address";
            // 
            // lblDevAddrEthPhaseBIgnoredForTLS
            // 
            this.lblDevAddrEthPhaseBIgnoredForTLS.AutoSize = true;
            this.lblDevAddrEthPhaseBIgnoredForTLS.Location = new System.Drawing.Point(3, 82);
            this.lblDevAddrEthPhaseBIgnoredForTLS.Name = "lblDevAddrEthPhaseBIgnoredForTLS";
            this.lblDevAddrEthPhaseBIgnoredForTLS.Size = new System.Drawing.Size(102, 15);
            this.lblDevAddrEthPhaseBIgnoredForTLS.TabIndex = 13;
            this.lblDevAddrEthPhaseBIgnoredForTLS.Text = "(Ignored for TLS)";
            // 
            // chBoxEnabledEthPhaseB
            // 
            this.chBoxEnabledEthPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.chBoxEnabledEthPhaseB.AutoSize = true;
            this.chBoxEnabledEthPhaseB.Location = new System.Drawing.Point(3, 13);
            this.chBoxEnabledEthPhaseB.Name = "chBoxEnabledEthPhaseB";
            this.chBoxEnabledEthPhaseB.Size = new System.Drawing.Size(71, 19);
            this.chBoxEnabledEthPhaseB.TabIndex = 106;
            this.chBoxEnabledEthPhaseB.Text = "Enabled";
            this.chBoxEnabledEthPhaseB.UseVisualStyleBackColor = true;
            this.chBoxEnabledEthPhaseB.CheckedChanged += new System.EventHandler(this.chBoxEnabledEthPhaseB_CheckedChanged);
            // 
            // tabEthPhaseC
            // 
            this.tabEthPhaseC.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.tabEthPhaseC.Controls.Add(this.grpEthPhaseC);
            this.tabEthPhaseC.Location = new System.Drawing.Point(4, 24);
            this.tabEthPhaseC.Name = "tabEthPhaseC";
            this.tabEthPhaseC.Padding = new System.Windows.Forms.Padding(3);
            this.tabEthPhaseC.Size = new System.Drawing.Size(342, 261);
            this.tabEthPhaseC.TabIndex = 3;
            this.tabEthPhaseC.Text = "Phase C";
            // 
            // grpEthPhaseC
            // 
            this.grpEthPhaseC.Controls.Add(this.tableLayoutPanelOutherEthPhaseC);
            this.grpEthPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpEthPhaseC.ForeColor = System.Drawing.Color.Black;
            this.grpEthPhaseC.Location = new System.Drawing.Point(9, 6);
            this.grpEthPhaseC.Name = "grpEthPhaseC";
            this.grpEthPhaseC.Size = new System.Drawing.Size(327, 224);
            this.grpEthPhaseC.TabIndex = 11;
            this.grpEthPhaseC.TabStop = false;
            this.grpEthPhaseC.Text = "Ethernet Settings";
            // 
            // tableLayoutPanelOutherEthPhaseC
            // 
            this.tableLayoutPanelOutherEthPhaseC.ColumnCount = 1;
            this.tableLayoutPanelOutherEthPhaseC.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelOutherEthPhaseC.Controls.Add(this.tableLayoutPanelInnerEthPhaseC, 0, 2);
            this.tableLayoutPanelOutherEthPhaseC.Controls.Add(this.chBoxEnabledEthPhaseC, 0, 1);
            this.tableLayoutPanelOutherEthPhaseC.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelOutherEthPhaseC.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanelOutherEthPhaseC.Name = "tableLayoutPanelOutherEthPhaseC";
            this.tableLayoutPanelOutherEthPhaseC.RowCount = 3;
            this.tableLayoutPanelOutherEthPhaseC.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanelOutherEthPhaseC.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelOutherEthPhaseC.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelOutherEthPhaseC.Size = new System.Drawing.Size(321, 204);
            this.tableLayoutPanelOutherEthPhaseC.TabIndex = 107;
            // 
            // tableLayoutPanelInnerEthPhaseC
            // 
            this.tableLayoutPanelInnerEthPhaseC.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseC.ColumnCount = 3;
            this.tableLayoutPanelInnerEthPhaseC.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanelInnerEthPhaseC.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelInnerEthPhaseC.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.cboDevAddressEthPhaseC, 2, 1);
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.cboBayAddrEthPhaseC, 1, 5);
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.txtIPAddrEthPhaseC, 0, 1);
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.chkBayUnitEthPhaseC, 0, 4);
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.chkTcpPortNoEthPhaseC, 0, 2);
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.lblTcpPortNoEthPhaseC, 0, 3);
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.txtTcpPortNoEthPhaseC, 1, 3);
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.lblIpAddrEthPhaseC, 0, 0);
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.lblBayAddrEthPhaseC, 0, 5);
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.lblDevAddrEthPhaseC, 2, 0);
            this.tableLayoutPanelInnerEthPhaseC.Controls.Add(this.lblDevAddrEthPhaseCIgnoredForTLS, 2, 2);
            this.tableLayoutPanelInnerEthPhaseC.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanelInnerEthPhaseC.Location = new System.Drawing.Point(0, 35);
            this.tableLayoutPanelInnerEthPhaseC.Margin = new System.Windows.Forms.Padding(0);
            this.tableLayoutPanelInnerEthPhaseC.Name = "tableLayoutPanelInnerEthPhaseC";
            this.tableLayoutPanelInnerEthPhaseC.RowCount = 7;
            this.tableLayoutPanelInnerEthPhaseC.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseC.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseC.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32F));
            this.tableLayoutPanelInnerEthPhaseC.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseC.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseC.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanelInnerEthPhaseC.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanelInnerEthPhaseC.Size = new System.Drawing.Size(321, 184);
            this.tableLayoutPanelInnerEthPhaseC.TabIndex = 106;
            // 
            // cboDevAddressEthPhaseC
            // 
            this.cboDevAddressEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.cboDevAddressEthPhaseC.Location = new System.Drawing.Point(229, 28);
            this.cboDevAddressEthPhaseC.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.cboDevAddressEthPhaseC.Name = "cboDevAddressEthPhaseC";
            this.cboDevAddressEthPhaseC.Size = new System.Drawing.Size(83, 21);
            this.cboDevAddressEthPhaseC.TabIndex = 108;
            this.cboDevAddressEthPhaseC.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.cboDevAddressEthPhaseC.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // cboBayAddrEthPhaseC
            // 
            this.cboBayAddrEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.tableLayoutPanelInnerEthPhaseC.SetColumnSpan(this.cboBayAddrEthPhaseC, 2);
            this.cboBayAddrEthPhaseC.Location = new System.Drawing.Point(111, 160);
            this.cboBayAddrEthPhaseC.Name = "cboBayAddrEthPhaseC";
            this.cboBayAddrEthPhaseC.Size = new System.Drawing.Size(52, 21);
            this.cboBayAddrEthPhaseC.TabIndex = 105;
            this.cboBayAddrEthPhaseC.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // txtIPAddrEthPhaseC
            // 
            this.txtIPAddrEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.txtIPAddrEthPhaseC.AutoSize = false;
            this.txtIPAddrEthPhaseC.BackColor = System.Drawing.SystemColors.Window;
            this.tableLayoutPanelInnerEthPhaseC.SetColumnSpan(this.txtIPAddrEthPhaseC, 2);
            this.txtIPAddrEthPhaseC.Location = new System.Drawing.Point(10, 28);
            this.txtIPAddrEthPhaseC.Margin = new System.Windows.Forms.Padding(10, 3, 3, 3);
            this.txtIPAddrEthPhaseC.MinimumSize = new System.Drawing.Size(127, 21);
            this.txtIPAddrEthPhaseC.Name = "txtIPAddrEthPhaseC";
            this.txtIPAddrEthPhaseC.ReadOnly = false;
            this.txtIPAddrEthPhaseC.Size = new System.Drawing.Size(148, 21);
            this.txtIPAddrEthPhaseC.TabIndex = 101;
            // 
            // chkBayUnitEthPhaseC
            // 
            this.chkBayUnitEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.chkBayUnitEthPhaseC.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseC.SetColumnSpan(this.chkBayUnitEthPhaseC, 3);
            this.chkBayUnitEthPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkBayUnitEthPhaseC.Location = new System.Drawing.Point(3, 135);
            this.chkBayUnitEthPhaseC.Name = "chkBayUnitEthPhaseC";
            this.chkBayUnitEthPhaseC.Size = new System.Drawing.Size(203, 19);
            this.chkBayUnitEthPhaseC.TabIndex = 104;
            this.chkBayUnitEthPhaseC.Text = "Device is attached to a Bay Unit";
            this.chkBayUnitEthPhaseC.UseVisualStyleBackColor = true;
            this.chkBayUnitEthPhaseC.CheckedChanged += new System.EventHandler(this.chkBayUnitEthPhaseC_CheckedChanged);
            // 
            // chkTcpPortNoEthPhaseC
            // 
            this.chkTcpPortNoEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.chkTcpPortNoEthPhaseC.AutoSize = true;
            this.tableLayoutPanelInnerEthPhaseC.SetColumnSpan(this.chkTcpPortNoEthPhaseC, 2);
            this.chkTcpPortNoEthPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkTcpPortNoEthPhaseC.Location = new System.Drawing.Point(3, 60);
            this.chkTcpPortNoEthPhaseC.Margin = new System.Windows.Forms.Padding(3, 10, 3, 3);
            this.chkTcpPortNoEthPhaseC.Name = "chkTcpPortNoEthPhaseC";
            this.chkTcpPortNoEthPhaseC.Size = new System.Drawing.Size(190, 19);
            this.chkTcpPortNoEthPhaseC.TabIndex = 102;
            this.chkTcpPortNoEthPhaseC.Text = "Use fixed incoming TCP Port ";
            this.chkTcpPortNoEthPhaseC.UseVisualStyleBackColor = true;
            this.chkTcpPortNoEthPhaseC.CheckedChanged += new System.EventHandler(this.chkTcpPortNoEthPhaseC_CheckedChanged);
            // 
            // lblTcpPortNoEthPhaseC
            // 
            this.lblTcpPortNoEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.lblTcpPortNoEthPhaseC.AutoSize = true;
            this.lblTcpPortNoEthPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblTcpPortNoEthPhaseC.Location = new System.Drawing.Point(130, 82);
            this.lblTcpPortNoEthPhaseC.Margin = new System.Windows.Forms.Padding(10, 0, 3, 0);
            this.lblTcpPortNoEthPhaseC.Name = "lblTcpPortNoEthPhaseC";
            this.lblTcpPortNoEthPhaseC.Size = new System.Drawing.Size(86, 25);
            this.lblTcpPortNoEthPhaseC.TabIndex = 1;
            this.lblTcpPortNoEthPhaseC.Text = "Incoming Port Number";
            this.lblTcpPortNoEthPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // txtTcpPortNoEthPhaseC
            // 
            this.txtTcpPortNoEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.tableLayoutPanelInnerEthPhaseC.SetColumnSpan(this.txtTcpPortNoEthPhaseC, 2);
            this.txtTcpPortNoEthPhaseC.Location = new System.Drawing.Point(3, 110);
            this.txtTcpPortNoEthPhaseC.MaxLength = 5;
            this.txtTcpPortNoEthPhaseC.Name = "txtTcpPortNoEthPhaseC";
            this.txtTcpPortNoEthPhaseC.Size = new System.Drawing.Size(52, 21);
            this.txtTcpPortNoEthPhaseC.TabIndex = 103;
            // 
            // lblIpAddrEthPhaseC
            // 
            this.lblIpAddrEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblIpAddrEthPhaseC.AutoSize = true;
            this.lblIpAddrEthPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblIpAddrEthPhaseC.Location = new System.Drawing.Point(3, 5);
            this.lblIpAddrEthPhaseC.Name = "lblIpAddrEthPhaseC";
            this.lblIpAddrEthPhaseC.Size = new System.Drawing.Size(69, 15);
            this.lblIpAddrEthPhaseC.TabIndex = 5;
            this.lblIpAddrEthPhaseC.Text = "IP Address";
            this.lblIpAddrEthPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblBayAddrEthPhaseC
            // 
            this.lblBayAddrEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Right;
            this.lblBayAddrEthPhaseC.AutoSize = true;
            this.lblBayAddrEthPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblBayAddrEthPhaseC.Location = new System.Drawing.Point(26, 163);
            this.lblBayAddrEthPhaseC.Margin = new System.Windows.Forms.Padding(10, 0, 3, 0);
            this.lblBayAddrEthPhaseC.Name = "lblBayAddrEthPhaseC";
            this.lblBayAddrEthPhaseC.Size = new System.Drawing.Size(79, 15);
            this.lblBayAddrEthPhaseC.TabIndex = 9;
            this.lblBayAddrEthPhaseC.Text = "Bay Address";
            this.lblBayAddrEthPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblDevAddrEthPhaseC
            // 
            this.lblDevAddrEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.lblDevAddrEthPhaseC.AutoSize = true;
            this.lblDevAddrEthPhaseC.Location = new System.Drawing.Point(222, 5);
            this.lblDevAddrEthPhaseC.Name = "lblDevAddrEthPhaseC";
            this.lblDevAddrEthPhaseC.Size = new System.Drawing.Size(96, 15);
            this.lblDevAddrEthPhaseC.TabIndex = 107;
            this.lblDevAddrEthPhaseC.Text = "Device Address";
            // 
            // lblDevAddrEthPhaseCIgnoredForTLS
            // 
            this.lblDevAddrEthPhaseCIgnoredForTLS.AutoSize = true;
            this.lblDevAddrEthPhaseCIgnoredForTLS.Location = new System.Drawing.Point(3, 82);
            this.lblDevAddrEthPhaseCIgnoredForTLS.Name = "lblDevAddrEthPhaseCIgnoredForTLS";
            this.lblDevAddrEthPhaseCIgnoredForTLS.Size = new System.Drawing.Size(102, 15);
            this.lblDevAddrEthPhaseCIgnoredForTLS.TabIndex = 13;
            this.lblDevAddrEthPhaseCIgnoredForTLS.Text = "(Ignored for TLS)";
            // 
            // chBoxEnabledEthPhaseC
            // 
            this.chBoxEnabledEthPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.chBoxEnabledEthPhaseC.AutoSize = true;
            this.chBoxEnabledEthPhaseC.Location = new System.Drawing.Point(3, 13);
            this.chBoxEnabledEthPhaseC.Name = "chBoxEnabledEthPhaseC";
            this.chBoxEnabledEthPhaseC.Size = new System.Drawing.Size(71, 19);
            this.chBoxEnabledEthPhaseC.TabIndex = 106;
            this.chBoxEnabledEthPhaseC.Text = "Enabled";
            this.chBoxEnabledEthPhaseC.UseVisualStyleBackColor = true;
            this.chBoxEnabledEthPhaseC.CheckedChanged += new System.EventHandler(this.chBoxEnabledEthPhaseC_CheckedChanged);
            // 
            // tabCtrlTransactionValues
            // 
            this.tabCtrlTransactionValues.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.tabCtrlTransactionValues.Controls.Add(this.cboTransmitDelayTime);
            this.tabCtrlTransactionValues.Controls.Add(this.cboGlobalTransmitTime);
            this.tabCtrlTransactionValues.Controls.Add(this.cboResetResponseTime);
            this.tabCtrlTransactionValues.Controls.Add(this.lblResetResponseTime);
            this.tabCtrlTransactionValues.Controls.Add(this.lblGlobalTransmitTime);
            this.tabCtrlTransactionValues.Controls.Add(this.lblTransmitDelayTime);
            this.tabCtrlTransactionValues.Controls.Add(this.cboBusyHoldoffTime);
            this.tabCtrlTransactionValues.Controls.Add(this.cboBusyCount);
            this.tabCtrlTransactionValues.Controls.Add(this.lblBusyHoldoffTime);
            this.tabCtrlTransactionValues.Controls.Add(this.lblBusyCount);
            this.tabCtrlTransactionValues.Controls.Add(this.cboResponseTime);
            this.tabCtrlTransactionValues.Controls.Add(this.lblResponseTime);
            this.tabCtrlTransactionValues.Controls.Add(this.lblRetryCount);
            this.tabCtrlTransactionValues.Controls.Add(this.cboRetryCount);
            this.tabCtrlTransactionValues.Location = new System.Drawing.Point(4, 24);
            this.tabCtrlTransactionValues.Name = "tabCtrlTransactionValues";
            this.tabCtrlTransactionValues.Size = new System.Drawing.Size(342, 285);
            this.tabCtrlTransactionValues.TabIndex = 2;
            this.tabCtrlTransactionValues.Text = "Transaction Values";
            // 
            // cboTransmitDelayTime
            // 
            this.cboTransmitDelayTime.Location = new System.Drawing.Point(241, 166);
            this.cboTransmitDelayTime.Name = "cboTransmitDelayTime";
            this.cboTransmitDelayTime.Size = new System.Drawing.Size(78, 21);
            this.cboTransmitDelayTime.TabIndex = 106;
            this.cboTransmitDelayTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // cboGlobalTransmitTime
            // 
            this.cboGlobalTransmitTime.Location = new System.Drawing.Point(241, 196);
            this.cboGlobalTransmitTime.Name = "cboGlobalTransmitTime";
            this.cboGlobalTransmitTime.Size = new System.Drawing.Size(78, 21);
            this.cboGlobalTransmitTime.TabIndex = 107;
            this.cboGlobalTransmitTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // cboResetResponseTime
            // 
            this.cboResetResponseTime.Location = new System.Drawing.Point(241, 76);
            this.cboResetResponseTime.Name = "cboResetResponseTime";
            this.cboResetResponseTime.Size = new System.Drawing.Size(78, 21);
            this.cboResetResponseTime.TabIndex = 103;
            this.cboResetResponseTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblResetResponseTime
            // 
            this.lblResetResponseTime.Location = new System.Drawing.Point(15, 70);
            this.lblResetResponseTime.Name = "lblResetResponseTime";
            this.lblResetResponseTime.Size = new System.Drawing.Size(220, 30);
            this.lblResetResponseTime.TabIndex = 14;
            this.lblResetResponseTime.Text = "Reset Response Time (ms)";
            this.lblResetResponseTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblGlobalTransmitTime
            // 
            this.lblGlobalTransmitTime.Location = new System.Drawing.Point(15, 190);
            this.lblGlobalTransmitTime.Name = "lblGlobalTransmitTime";
            this.lblGlobalTransmitTime.Size = new System.Drawing.Size(220, 30);
            this.lblGlobalTransmitTime.TabIndex = 15;
            this.lblGlobalTransmitTime.Text = "GlobalTransmitTime (ms)";
            this.lblGlobalTransmitTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblTransmitDelayTime
            // 
            this.lblTransmitDelayTime.Location = new System.Drawing.Point(15, 160);
            this.lblTransmitDelayTime.Name = "lblTransmitDelayTime";
            this.lblTransmitDelayTime.Size = new System.Drawing.Size(220, 30);
            this.lblTransmitDelayTime.TabIndex = 16;
            this.lblTransmitDelayTime.Text = "TransmitDelayTime (ms)";
            this.lblTransmitDelayTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // cboBusyHoldoffTime
            // 
            this.cboBusyHoldoffTime.Location = new System.Drawing.Point(241, 16);
            this.cboBusyHoldoffTime.Name = "cboBusyHoldoffTime";
            this.cboBusyHoldoffTime.Size = new System.Drawing.Size(78, 21);
            this.cboBusyHoldoffTime.TabIndex = 101;
            this.cboBusyHoldoffTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // cboBusyCount
            // 
            this.cboBusyCount.Location = new System.Drawing.Point(241, 46);
            this.cboBusyCount.Name = "cboBusyCount";
            this.cboBusyCount.Size = new System.Drawing.Size(78, 21);
            this.cboBusyCount.TabIndex = 102;
            this.cboBusyCount.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // lblBusyHoldoffTime
            // 
            this.lblBusyHoldoffTime.Location = new System.Drawing.Point(15, 10);
            this.lblBusyHoldoffTime.Name = "lblBusyHoldoffTime";
            this.lblBusyHoldoffTime.Size = new System.Drawing.Size(220, 30);
            this.lblBusyHoldoffTime.TabIndex = 14;
            this.lblBusyHoldoffTime.Text = "Busy Holdoff Time (ms)";
            this.lblBusyHoldoffTime.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // lblBusyCount
            // 
            this.lblBusyCount.Location = new System.Drawing.Point(15, 40);
            this.lblBusyCount.Name = "lblBusyCount";
            this.lblBusyCount.Size = new System.Drawing.Size(220, 30);
            this.lblBusyCount.TabIndex = 16;
            this.lblBusyCount.Text = "Busy Count";
            this.lblBusyCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // btnRestoreDefaults
            // 
            this.btnRestoreDefaults.Location = new System.Drawing.Point(241, 19);
            this.btnRestoreDefaults.Name = "btnRestoreDefaults";
            this.btnRestoreDefaults.Size = new System.Drawing.Size(131, 50);
            this.btnRestoreDefaults.TabIndex = 11;
            this.btnRestoreDefaults.Text = "Restore Defaults";
            this.btnRestoreDefaults.UseVisualStyleBackColor = true;
            this.btnRestoreDefaults.Click += new System.EventHandler(this.btnRestoreDefaults_Click);
            // 
            // CommunicationSetupDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 15F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
            this.ClientSize = new System.Drawing.Size(394, 438);
            this.Controls.Add(this.btnRestoreDefaults);
            this.Controls.Add(this.rdoSerial);
            this.Controls.Add(this.rdoEthernet);
            this.Controls.Add(this.tabCtrlCommSettings);
            this.Controls.Add(this.grpCommSelection);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOk);
            this.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = global::MelbeZo.Properties.Resources.FennoZa_P746_Remote_HMI;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CommunicationSetupDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Communication Setup";
            ((System.ComponentModel.ISupportInitialize)(this.cboDevAddrSerial)).EndInit();
            this.grpCommSelection.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.cboResponseTime)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboRetryCount)).EndInit();
            this.tabCtrlCommSettings.ResumeLayout(false);
            this.tabCtrlSerialSettings.ResumeLayout(false);
            this.grpFraming.ResumeLayout(false);
            this.grpSerial.ResumeLayout(false);
            this.tabCtrlEthernetSettings.ResumeLayout(false);
            this.tabCtrlEthSettingsInner.ResumeLayout(false);
            this.tabEthPhaseA.ResumeLayout(false);
            this.grpEthPhaseA.ResumeLayout(false);
            this.tableLayoutPanelOutherEthPhaseA.ResumeLayout(false);
            this.tableLayoutPanelOutherEthPhaseA.PerformLayout();
            this.tableLayoutPanelInnerEthPhaseA.ResumeLayout(false);
            this.tableLayoutPanelInnerEthPhaseA.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboDevAddressEthPhaseA)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBayAddrEthPhaseA)).EndInit();
            this.tabEthPhaseB.ResumeLayout(false);
            this.grpEthPhaseB.ResumeLayout(false);
            this.tableLayoutPanelOutherEthPhaseB.ResumeLayout(false);
            this.tableLayoutPanelOutherEthPhaseB.PerformLayout();
            this.tableLayoutPanelInnerEthPhaseB.ResumeLayout(false);
            this.tableLayoutPanelInnerEthPhaseB.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboDevAddressEthPhaseB)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBayAddrEthPhaseB)).EndInit();
            this.tabEthPhaseC.ResumeLayout(false);
            this.grpEthPhaseC.ResumeLayout(false);
            this.tableLayoutPanelOutherEthPhaseC.ResumeLayout(false);
            this.tableLayoutPanelOutherEthPhaseC.PerformLayout();
            this.tableLayoutPanelInnerEthPhaseC.ResumeLayout(false);
            this.tableLayoutPanelInnerEthPhaseC.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboDevAddressEthPhaseC)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBayAddrEthPhaseC)).EndInit();
            this.tabCtrlTransactionValues.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.cboTransmitDelayTime)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboGlobalTransmitTime)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboResetResponseTime)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBusyHoldoffTime)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBusyCount)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        #region Control Declaration
        /// <summary>
        /// Container that owns spGetComPorts and is released in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.Button btnCancel;
        /// <summary>
        /// Created with the components container. The port list itself comes from the static
        /// SerialPort.GetPortNames.
        /// </summary>
        private SerialPort spGetComPorts;
        private System.Windows.Forms.NumericUpDown cboDevAddrSerial;
        private System.Windows.Forms.Label lblDevAddr;
        private System.Windows.Forms.GroupBox grpCommSelection;
        private System.Windows.Forms.RadioButton rdoSerial;
        private System.Windows.Forms.RadioButton rdoEthernet;
        private System.Windows.Forms.Label lblRetryCount;
        private System.Windows.Forms.NumericUpDown cboRetryCount;
        private System.Windows.Forms.Label lblResponseTime;
        private NumericUpDown cboResponseTime;
        private TabControl tabCtrlCommSettings;
        private TabPage tabCtrlSerialSettings;
        private TabPage tabCtrlEthernetSettings;
        private GroupBox grpSerial;
        private Label lblSelectComPort;
        private Label lblSelectBaudRate;
        /// <summary>
        /// Holds port names of the form "COM&lt;n&gt;", which UpdateSerialSettings parses after the
        /// "COM" prefix.
        /// </summary>
        private ComboBox cboSelComPort;
        private ComboBox cboSelBaudRate;
        private TabPage tabCtrlTransactionValues;
        private Label lblBusyCount;
        private NumericUpDown cboBusyCount;
        private Label lblBusyHoldoffTime;
        private NumericUpDown cboBusyHoldoffTime;
        private NumericUpDown cboTransmitDelayTime;
        private NumericUpDown cboGlobalTransmitTime;
        private NumericUpDown cboResetResponseTime;
        private Label lblResetResponseTime;
        private Label lblGlobalTransmitTime;
        private Label lblTransmitDelayTime;
        private GroupBox grpFraming;
        private RadioButton rdo11Bit;
        private RadioButton rdo10Bit;
        /// <summary>
        /// Item order must match the INDEX_ constants, since every handler switches on
        /// SelectedIndex.
        /// </summary>
        private ComboBox cboScheme;
        private Button btnRestoreDefaults;
        private TabControl tabCtrlEthSettingsInner;
        private TabPage tabEthPhaseA;
        private GroupBox grpEthPhaseA;
        private IPAddressControlLib.IPAddressControl txtIPAddrEthPhaseA;
        private Label lblBayAddrEthPhaseA;
        private NumericUpDown cboBayAddrEthPhaseA;
        private Label lblIpAddrEthPhaseA;
        private CheckBox chkBayUnitEthPhaseA;
        private TextBox txtTcpPortNoEthPhaseA;
        private Label lblTcpPortNoEthPhaseA;
        private CheckBox chkTcpPortNoEthPhaseA;
        private TableLayoutPanel tableLayoutPanelInnerEthPhaseA;
        /// <summary>
        /// Phase A's Enabled box. It is created checked and disabled and is never changed by the
        /// loaders.
        /// </summary>
        private CheckBox chBoxEnabledEthPhaseA;
        private Label lblDevAddrEthPhaseA;
        private NumericUpDown cboDevAddressEthPhaseA;
        private TabPage tabEthPhaseB;
        private GroupBox grpEthPhaseB;
        private TableLayoutPanel tableLayoutPanelInnerEthPhaseB;
        private NumericUpDown cboDevAddressEthPhaseB;
        private NumericUpDown cboBayAddrEthPhaseB;
        private CheckBox chBoxEnabledEthPhaseB;
        private IPAddressControlLib.IPAddressControl txtIPAddrEthPhaseB;
        private CheckBox chkBayUnitEthPhaseB;
        private CheckBox chkTcpPortNoEthPhaseB;
        private Label lblTcpPortNoEthPhaseB;
        private TextBox txtTcpPortNoEthPhaseB;
        private Label lblIpAddrEthPhaseB;
        private Label lblBayAddrEthPhaseB;
        private Label lblDevAddrEthPhaseB;
        private TabPage tabEthPhaseC;
        private GroupBox grpEthPhaseC;
        private TableLayoutPanel tableLayoutPanelInnerEthPhaseC;
        private NumericUpDown cboDevAddressEthPhaseC;
        private NumericUpDown cboBayAddrEthPhaseC;
        private CheckBox chBoxEnabledEthPhaseC;
        private IPAddressControlLib.IPAddressControl txtIPAddrEthPhaseC;
        private CheckBox chkBayUnitEthPhaseC;
        private CheckBox chkTcpPortNoEthPhaseC;
        private Label lblTcpPortNoEthPhaseC;
        private TextBox txtTcpPortNoEthPhaseC;
        private Label lblIpAddrEthPhaseC;
        private Label lblBayAddrEthPhaseC;
        private Label lblDevAddrEthPhaseC;
        /// <summary>
        /// Each outer panel holds a phase's Enabled box above the inner panel that the box enables
        /// or disables.
        /// </summary>
        private TableLayoutPanel tableLayoutPanelOutherEthPhaseA;
        private TableLayoutPanel tableLayoutPanelOutherEthPhaseB;
        private TableLayoutPanel tableLayoutPanelOutherEthPhaseC;
        private Label lblDevAddrEthPhaseAIgnoredForTLS;
        private Label lblDevAddrEthPhaseBIgnoredForTLS;
        private Label lblDevAddrEthPhaseCIgnoredForTLS;
        #endregion
    }
}
