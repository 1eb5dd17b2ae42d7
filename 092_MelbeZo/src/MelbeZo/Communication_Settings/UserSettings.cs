/*
 * Saves the communication setup held in static fields of Communication,
 * ActiveCommunicationSettings and CommunicationSettings to a per-user INI-style text file, and
 * loads it back into those fields. The file is purely positional: WriteUserSettings emits section
 * headers, key=value lines and blank separators in a fixed order, and ReadUserSettings consumes
 * the same lines in the same order. It throws away headers and blank lines without inspecting them
 * and never checks a key name, so any change to one method's order must be mirrored in the other.
 * ReadEthPhase and WriteEthPhase handle the repeated per-phase Ethernet block, and GetKeyValue
 * turns the next line into a number or string. LoadUserSettings is the entry point: it reads an
 * existing file, and rewrites it from the in-memory values when reading fails or the file is
 * missing.
 */
using System;
using System.IO;
using System.Windows.Forms;
using MelbeZo.Globals;

namespace MelbeZo.Communication_Settings
{
    /// <summary>
    /// Holds no instance state. The one reader and one writer below are static fields shared by
    /// every method, so a stream opened by one call is what the helper methods and LoadUserSettings
    /// later use and close.
    /// </summary>
    public static class UserSettings
    {
        // This is the Initialisation File which contains all of the
        // last Communication Setup that was running.
        private static StreamReader gIniFileReader = null;
        /// <summary>
        /// Created by WriteUserSettings, written by it and by WriteEthPhase. Like the reader, it
        /// stays assigned after Close, and a second Close on it does nothing harmful.
        /// </summary>
        private static StreamWriter gIniFileWriter = null;
        
        // The INI file will get stored in this location and name
        // so as this file can be edited,not made read only and still
        // used. It was originally store in the installation directory
        // but this made it read only within Vista and stopped it from
        // being able to edit and refresh when required.
        private static string FILE_NAME = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\\P746_HMI_Settings.ini";
     
        // Variable assignments needed to write and read the file
        private static string DELIMETER = "=";
        private static string EMPTY_LINE = "";
        /// <summary>
        /// Flags are written as "1" or "0". Every reader of a flag accepts only these two numbers
        /// and makes ReadUserSettings return false for anything else.
        /// </summary>
        private static UInt16 TRUE_VALUE = 1;
        private static UInt16 FALSE_VALUE = 0;

        //********************************************
        // COMMON VALUE SETTINGS
        private static string STR_COMMON_VALUE_HEADER = "[Common Value]";
        /// <summary>
        /// Despite sitting with the common values, Device_Address is written inside the front
        /// serial, rear serial and each Ethernet phase block, never in the common block. Keys are
        /// not matched on read, so the placement only matters for a person editing the file.
        /// </summary>
        private static string STR_DEVICE_ADDRESS = "Device_Address";
        /// <summary>
        /// Read back as an Int32 after passing through GetKeyValue's UInt16 parse, so only poll
        /// timer values from 0 to 65535 survive a save and load; others make the read throw.
        /// </summary>
        private static string STR_POLL_TIMER = "Poll_Timer";
        //********************************************
        
        private static string STR_COMM_SCHEME_HEADER = "[Communication Scheme]";
        //********************************************
        // COMM SCHEME SETTINGS
        private static string STR_COMM_SCHEME_TYPE = "Scheme_Type";
        /// <summary>
        /// These three exact spellings are both written and compared on read. A scheme value
        /// outside the three makes the written line end at '=', and the next read of that line
        /// fails.
        /// </summary>
        private static string STR_COMM_SCHEME_FRONT_SERIAL = "FRONT_SERIAL";
        private static string STR_COMM_SCHEME_REAR_SERIAL = "REAR_SERIAL";
        private static string STR_COMM_SCHEME_ETHERNET = "ETHERNET";
        //********************************************

        //********************************************
        // FRONT SERIAL SETTINGS
        private static string STR_SEL_PORT = "Com_Port";
        private static string STR_BAUD_RATE = "Baud_Rate";

        private static string STR_FRONT_SERIAL_SETTINGS_HEADER = "[Front Serial Settings]";
        //********************************************
        
        //********************************************
        // REAR SERIAL SETTINGS
        private static string STR_FRAMING_TYPE = "Framing";
        /// <summary>
        /// Stands for rear serial parity 'N'; the eleven-bit name stands for parity 'E', which adds
        /// one parity bit to the frame.
        /// </summary>
        private static string STR_FRAME_TENBITS = "10Bits";
        private static string STR_FRAME_ELEVENBITS = "11Bits";

        private static string STR_REAR_SERIAL_SETTINGS_HEADER = "[Rear Serial Settings]";
        //********************************************
        
        private static string STR_ETHERNET_SETTINGS_PHASE_A_HEADER = "[Ethernet Settings Phase A]";
        /// <summary>
        /// Phases B and C get an extra Enabled line after their Ethernet block; phase A does not,
        /// and ReadUserSettings expects exactly that layout.
        /// </summary>
        private static string STR_ETHERNET_SETTINGS_PHASE_B_HEADER = "[Ethernet Settings Phase B]";
        private static string STR_ETHERNET_SETTINGS_PHASE_C_HEADER = "[Ethernet Settings Phase C]";

        //********************************************
        // ETHERNET SETTINGS PER PHASE
        private static string STR_IP_ADDRESS = "IP_Address";
        private static string STR_FIXED_TCP_SELECTED = "Fixed_TCP_Selected";
        private static string STR_TCP_PORT_NO = "TCP_Port_No";
        private static string STR_BAY_UNIT_SELECTED = "Bay_Unit_Selected";
        private static string STR_BAY_ADDRESS = "Bay_Address";
        private static string STR_PHASE_ENABLED = "Enabled";
        //********************************************
        
        private static string STR_FRONT_TRANSACTION_SETTINGS_HEADER = "[Front Serial Transaction values]";
        private static string STR_REAR_TRANSACTION_SETTINGS_HEADER = "[Rear Serial Transaction values]";
        private static string STR_ETHERNET_TRANSACTION_SETTINGS_HEADER = "[Ethernet Transaction values]";
        
        //********************************************
        // TRANSACTION SETTINGS FOR SERIAL AND ETHERNET COMMS
        private static string STR_BUSY_HOLDOFF_TIME = "Busy_Holdoff_Time";
        private static string STR_BUSY_COUNT = "Busy_Count";
        private static string STR_RESET_RESPONSE_TIME = "Reset_Response_Time";
        private static string STR_RESPONSE_TIME = "Response_Time";
        private static string STR_RETRY_COUNT = "Retry_Count";
        private static string STR_TRANSMIT_DELAY_TIME = "Transmit_Delay_Time";
        private static string STR_GLOBAL_TRANSMIT_TIME = "Global_Transmit_Time";
        /// <summary>
        /// Written in the common value block, straight after the poll timer, not in any of the
        /// transaction blocks that use the other keys in this group.
        /// </summary>
        private static string STR_TRIP_LATCH_PERIOD = "Trip_Latch_Period";
        //********************************************
        public static string get_FILE_NAME
        {
            // Lets other code find or show the settings file's full path without touching the
            // private field.
            get { return UserSettings.FILE_NAME; }
        }
        //********************************************
        private static object GetKeyValue(teKeyType eKeyType)
        {
            // Returns the value of the next unread line of gIniFileReader, whatever its key is.
            // For example "Baud_Rate=19200" read as DECIMAL gives the boxed UInt16 19200, which
            // callers then convert to their field's type.
            object oResultVal = null;
            // At end of file ReadLine gives null, and the Substring call below then throws
            // NullReferenceException, which LoadUserSettings catches.
            string strResult = gIniFileReader.ReadLine();
            // Takes everything after the first '='. A line with no '=' gives IndexOf -1, so the
            // whole line becomes the value. A value that itself contains '=' keeps the later ones.
            string strSubString = strResult.Substring(1 + strResult.IndexOf('='));

            switch (eKeyType)
            {
                case teKeyType.HEXADECIMAL:
                    // Parses base 16 into 0..65535, so "1F" gives 31. Text that is not hex, or
                    // that is too large, throws.
                    oResultVal = Convert.ToUInt16(strSubString, 16);
                    break;
                case teKeyType.DECIMAL:
                    // Values above 65535, negative numbers, empty text or non-digits throw here.
                    // That happens before any caller narrows the result to a byte or widens it to
                    // a larger integer.
                    oResultVal = Convert.ToUInt16(strSubString);
                    break;
                case teKeyType.STRING:
                    // The value is returned as text unchanged, including any surrounding spaces.
                    oResultVal = Convert.ToString(strSubString);
                    break;

            }

            // An enum value not handled above returns null, and the callers' Convert calls then
            // turn that into 0 or an empty string.
            return oResultVal;
        }
        //********************************************
        // NAME:        WriteUserSettings
        // DESCRIPTION: Writes the last communications HMI
        //              Settings to the Initialisation File 
        //********************************************
        public static bool WriteUserSettings()
        {

            // Opening with append set to false creates the file or truncates an existing one, so
            // the whole file is rewritten on each save. If a later step throws, this writer is
            // left open in the field for LoadUserSettings to close.
            gIniFileWriter = new StreamWriter(FILE_NAME, false);

			//*************************************************************************************
			gIniFileWriter.WriteLine(STR_COMMON_VALUE_HEADER);
			
			// Trip latch period goes here too, so the common block holds exactly two values,
			// matching the two reads in ReadUserSettings.
			gIniFileWriter.WriteLine(STR_POLL_TIMER + DELIMETER +
									 Communication.gPollTimer.ToString());
									 
			gIniFileWriter.WriteLine(STR_TRIP_LATCH_PERIOD + DELIMETER +
									 Communication.gTripLatchPeriod.ToString());						 
			
			// A blank separator follows each block except the last. ReadUserSettings skips each
			// one with a bare ReadLine.
			gIniFileWriter.WriteLine(EMPTY_LINE);


			//*************************************************************************************
			gIniFileWriter.WriteLine(STR_COMM_SCHEME_HEADER);

			string strAddString = STR_COMM_SCHEME_TYPE + DELIMETER;

			// Maps the active enum value to its stored name. If none of the three branches
			// matches, only "Scheme_Type=" is written.
			if (CommunicationScheme.FRONT_SERIAL == ActiveCommunicationSettings.gActiveCommScheme)
			{
				strAddString = strAddString + STR_COMM_SCHEME_FRONT_SERIAL;
			}
			else if (CommunicationScheme.REAR_SERIAL == ActiveCommunicationSettings.gActiveCommScheme)
			{
				strAddString = strAddString + STR_COMM_SCHEME_REAR_SERIAL;
			}
			else if (CommunicationScheme.ETHERNET == ActiveCommunicationSettings.gActiveCommScheme)
			{
				strAddString = strAddString + STR_COMM_SCHEME_ETHERNET;
			}

			gIniFileWriter.WriteLine(strAddString);

			gIniFileWriter.WriteLine(EMPTY_LINE);


			//*************************************************************************************
			gIniFileWriter.WriteLine(STR_FRONT_SERIAL_SETTINGS_HEADER);

			// The order here, baud rate then port then device address, is the order
			// ReadUserSettings assigns the fields in, and the rear serial block repeats it.
			gIniFileWriter.WriteLine(STR_BAUD_RATE + DELIMETER +
									 CommunicationSettings.gFrontSerialSettings.u16BaudRate.ToString());

			gIniFileWriter.WriteLine(STR_SEL_PORT + DELIMETER +
									 CommunicationSettings.gFrontSerialSettings.bComPortNo.ToString());


			gIniFileWriter.WriteLine(STR_DEVICE_ADDRESS + DELIMETER +
									 CommunicationSettings.gFrontSerialSettings.bDevAddress.ToString());

			gIniFileWriter.WriteLine(EMPTY_LINE);


			//*************************************************************************************
			gIniFileWriter.WriteLine(STR_FRONT_TRANSACTION_SETTINGS_HEADER);

			// The seven transaction values are written in the same order for the front serial,
			// rear serial and Ethernet blocks, and read back in that same order.
			gIniFileWriter.WriteLine(STR_BUSY_HOLDOFF_TIME + DELIMETER +
									 CommunicationSettings.gFrontSerialTransactionValues.u16BusyHoldoffTime.ToString());

			gIniFileWriter.WriteLine(STR_BUSY_COUNT + DELIMETER +
									 CommunicationSettings.gFrontSerialTransactionValues.u16BusyCount.ToString());

			gIniFileWriter.WriteLine(STR_RESET_RESPONSE_TIME + DELIMETER +
									 CommunicationSettings.gFrontSerialTransactionValues.u16ResetResponseTime.ToString());

			gIniFileWriter.WriteLine(STR_RESPONSE_TIME + DELIMETER +
									 CommunicationSettings.gFrontSerialTransactionValues.u16ResponseTime.ToString());

			gIniFileWriter.WriteLine(STR_RETRY_COUNT + DELIMETER +
									 CommunicationSettings.gFrontSerialTransactionValues.u16RetryCount.ToString());

			gIniFileWriter.WriteLine(STR_TRANSMIT_DELAY_TIME + DELIMETER +
									 CommunicationSettings.gFrontSerialTransactionValues.u16TransmitDelayTime.ToString());

			gIniFileWriter.WriteLine(STR_GLOBAL_TRANSMIT_TIME + DELIMETER +
									 CommunicationSettings.gFrontSerialTransactionValues.u16GlobalTransmitTime.ToString());

			gIniFileWriter.WriteLine(EMPTY_LINE);
			

			//*************************************************************************************
			gIniFileWriter.WriteLine(STR_REAR_SERIAL_SETTINGS_HEADER);

			gIniFileWriter.WriteLine(STR_BAUD_RATE + DELIMETER +
									 CommunicationSettings.gRearSerialSettings.u16BaudRate.ToString());

			gIniFileWriter.WriteLine(STR_SEL_PORT + DELIMETER +
									 CommunicationSettings.gRearSerialSettings.bComPortNo.ToString());

			gIniFileWriter.WriteLine(STR_DEVICE_ADDRESS + DELIMETER + 
									 CommunicationSettings.gRearSerialSettings.bDevAddress.ToString());

			// Framing is stored as a bit-count name rather than the parity character. A parity
			// other than 'N' or 'E' leaves the value empty, which the reader rejects.
			string strParAdd = STR_FRAMING_TYPE + DELIMETER;

			if ('N' == CommunicationSettings.gRearSerialSettings.cParity)
			{
				strParAdd = strParAdd + STR_FRAME_TENBITS;
			}
			else if ('E' == CommunicationSettings.gRearSerialSettings.cParity)
			{
				strParAdd = strParAdd + STR_FRAME_ELEVENBITS;
			}

			gIniFileWriter.WriteLine(strParAdd);

			gIniFileWriter.WriteLine(EMPTY_LINE);


			//*************************************************************************************
			gIniFileWriter.WriteLine(STR_REAR_TRANSACTION_SETTINGS_HEADER);

			gIniFileWriter.WriteLine(STR_BUSY_HOLDOFF_TIME + DELIMETER + 
									 CommunicationSettings.gRearSerialTransactionValues.u16BusyHoldoffTime.ToString());

			gIniFileWriter.WriteLine(STR_BUSY_COUNT + DELIMETER +
									 CommunicationSettings.gRearSerialTransactionValues.u16BusyCount.ToString());
			
			gIniFileWriter.WriteLine(STR_RESET_RESPONSE_TIME + DELIMETER + 
									 CommunicationSettings.gRearSerialTransactionValues.u16ResetResponseTime.ToString());
			
			gIniFileWriter.WriteLine(STR_RESPONSE_TIME + DELIMETER + 
									 CommunicationSettings.gRearSerialTransactionValues.u16ResponseTime.ToString());

			gIniFileWriter.WriteLine(STR_RETRY_COUNT + DELIMETER + 
									 CommunicationSettings.gRearSerialTransactionValues.u16RetryCount.ToString());

			gIniFileWriter.WriteLine(STR_TRANSMIT_DELAY_TIME + DELIMETER + 
									 CommunicationSettings.gRearSerialTransactionValues.u16TransmitDelayTime.ToString());

			gIniFileWriter.WriteLine(STR_GLOBAL_TRANSMIT_TIME + DELIMETER + 
									 CommunicationSettings.gRearSerialTransactionValues.u16GlobalTransmitTime.ToString());

			gIniFileWriter.WriteLine(EMPTY_LINE);


			//*************************************************************************************
			WriteEthPhase(gIniFileWriter, STR_ETHERNET_SETTINGS_PHASE_A_HEADER, CommunicationSettings.gEthernetSettingsPhaseA);

			gIniFileWriter.WriteLine(EMPTY_LINE);


			//*************************************************************************************
			WriteEthPhase(gIniFileWriter, STR_ETHERNET_SETTINGS_PHASE_B_HEADER, CommunicationSettings.gEthernetSettingsPhaseB);

			// Phase enable state comes from ActiveCommunicationSettings, not from the phase's own
			// settings structure, and is stored as 1 or 0.
			string strEnabled = STR_PHASE_ENABLED + DELIMETER;
			if (ActiveCommunicationSettings.gP746PhaseBEnabled)
			{
				strEnabled = strEnabled + TRUE_VALUE.ToString();
			}
			else
			{
				strEnabled = strEnabled + FALSE_VALUE.ToString();
			}
			
			gIniFileWriter.WriteLine(strEnabled);

			gIniFileWriter.WriteLine(EMPTY_LINE);
			
			
			//*************************************************************************************
			WriteEthPhase(gIniFileWriter, STR_ETHERNET_SETTINGS_PHASE_C_HEADER, CommunicationSettings.gEthernetSettingsPhaseC);

			strEnabled = STR_PHASE_ENABLED + DELIMETER;
			if (ActiveCommunicationSettings.gP746PhaseCEnabled)
			{
				strEnabled = strEnabled + TRUE_VALUE.ToString();
			}
			else
			{
				strEnabled = strEnabled + FALSE_VALUE.ToString();
			}

			gIniFileWriter.WriteLine(strEnabled);

			gIniFileWriter.WriteLine(EMPTY_LINE);


			//*************************************************************************************
			gIniFileWriter.WriteLine(STR_ETHERNET_TRANSACTION_SETTINGS_HEADER);
			// This is the last block and has no blank line after it. ReadUserSettings stops after
			// its seventh value without reading further.
			gIniFileWriter.WriteLine(STR_BUSY_HOLDOFF_TIME + DELIMETER + 
									 CommunicationSettings.gEthernetTransactionValues.u16BusyHoldoffTime.ToString());

			gIniFileWriter.WriteLine(STR_BUSY_COUNT + DELIMETER +
									 CommunicationSettings.gEthernetTransactionValues.u16BusyCount.ToString());
			
			gIniFileWriter.WriteLine(STR_RESET_RESPONSE_TIME + DELIMETER + 
									 CommunicationSettings.gEthernetTransactionValues.u16ResetResponseTime.ToString());
			
			gIniFileWriter.WriteLine(STR_RESPONSE_TIME + DELIMETER + 
									 CommunicationSettings.gEthernetTransactionValues.u16ResponseTime.ToString());

			gIniFileWriter.WriteLine(STR_RETRY_COUNT + DELIMETER + 
									 CommunicationSettings.gEthernetTransactionValues.u16RetryCount.ToString());

			gIniFileWriter.WriteLine(STR_TRANSMIT_DELAY_TIME + DELIMETER + 
									 CommunicationSettings.gEthernetTransactionValues.u16TransmitDelayTime.ToString());

			gIniFileWriter.WriteLine(STR_GLOBAL_TRANSMIT_TIME + DELIMETER + 
									 CommunicationSettings.gEthernetTransactionValues.u16GlobalTransmitTime.ToString());

			// Closing flushes the buffered text to disk. Without it the file could be left short
			// or empty.
			gIniFileWriter.Close();

			// Returns true whenever it finishes. Any failure shows up as an exception instead of a
			// false result.
			return true;
		}
		//********************************************
        // NAME : ReadEthPhase();
        // DESCRIPTION: Read the ethernet settings for each phase
        // associated with this HMI
        //********************************************
        private static bool ReadEthPhase(System.IO.StreamReader iniFileReader, ref EthernetPortSettings tsEthernetSettingsPhase)
        {
            // Store the phase Header
            gIniFileReader.ReadLine();

            // Expects gIniFileReader to be at a phase header line. It consumes the header plus six
            // lines and writes each value straight into the caller's structure through ref. It
            // reads from gIniFileReader, not the parameter; every call in this class passes that
            // same reader.
            tsEthernetSettingsPhase.strIpAddr = Convert.ToString(GetKeyValue(teKeyType.STRING));
            
            // The flag is widened to UInt32 and compared with the UInt16 constants, so "1" gives
            // true, "0" gives false, and "2" gives false as the result.
            UInt32 u32boFixedTcpPort = Convert.ToUInt32(GetKeyValue(teKeyType.DECIMAL));
			
			if(FALSE_VALUE == u32boFixedTcpPort)
			{
				tsEthernetSettingsPhase.boFixedTcpPort = false;
			}
			else if(TRUE_VALUE == u32boFixedTcpPort)
			{
				tsEthernetSettingsPhase.boFixedTcpPort = true;
			}
			else
			{
				// Returning here leaves the IP address already stored in the caller's structure,
				// and the remaining lines of the block unread.
				return false;
			}
			
            // The fixed TCP port goes through the UInt16 parse, so any value from 0 to 65535 is
            // accepted.
            tsEthernetSettingsPhase.u16TcpPortNo = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            

			UInt32 u32boAttachedToBayUnit = Convert.ToUInt32(GetKeyValue(teKeyType.DECIMAL));
			
			if(FALSE_VALUE == u32boAttachedToBayUnit)
			{
				tsEthernetSettingsPhase.boAttachedToBayUnit = false;
			}
			else if(TRUE_VALUE == u32boAttachedToBayUnit)
			{
				tsEthernetSettingsPhase.boAttachedToBayUnit = true;
			}
			else
			{
				return false;
			}
			
            // Both addresses are narrowed to a byte, so a value from 256 to 65535 in the file
            // throws OverflowException here rather than being truncated.
            tsEthernetSettingsPhase.bBayAddr = Convert.ToByte(GetKeyValue(teKeyType.DECIMAL));
            
            tsEthernetSettingsPhase.bDevAddress = Convert.ToByte(GetKeyValue(teKeyType.DECIMAL));
			
			// Only reached when both flags were 0 or 1. The caller then reads whatever follows the
			// device address line.
			return true;
        }


        //********************************************
        // NAME : WriteEthPhase();
        // DESCRIPTION: Write the ethernet settings for each phase
        // associated with this HMI
        //********************************************
        private static void WriteEthPhase(System.IO.StreamWriter iniFileWriter, string strHeader, EthernetPortSettings tsEthernetSettingsPhase)
        {
            // Writes through gIniFileWriter rather than the parameter; each call passes that
            // field. It emits the header and then six lines in the exact order ReadEthPhase reads
            // them.
            gIniFileWriter.WriteLine(strHeader);
            gIniFileWriter.WriteLine(STR_IP_ADDRESS + DELIMETER +
                                     tsEthernetSettingsPhase.strIpAddr);
				
			string strFixedTcpAdd = STR_FIXED_TCP_SELECTED + DELIMETER;
			// Exactly one of the two branches runs for a bool, so the flag line always ends in 1
			// or 0.
			if(true == tsEthernetSettingsPhase.boFixedTcpPort)
			{
                strFixedTcpAdd = strFixedTcpAdd + TRUE_VALUE.ToString();
			}
			else if(false == tsEthernetSettingsPhase.boFixedTcpPort)
			{
                strFixedTcpAdd = strFixedTcpAdd + FALSE_VALUE.ToString();
			}
			
            gIniFileWriter.WriteLine(strFixedTcpAdd);
            gIniFileWriter.WriteLine(STR_TCP_PORT_NO + DELIMETER +
                                            tsEthernetSettingsPhase.u16TcpPortNo.ToString());
			
			
			string strBayUnitSelected = STR_BAY_UNIT_SELECTED + DELIMETER;
			if(true == tsEthernetSettingsPhase.boAttachedToBayUnit)
			{
                strBayUnitSelected = strBayUnitSelected + TRUE_VALUE.ToString();
			}
			else if(false == tsEthernetSettingsPhase.boAttachedToBayUnit)
			{
                strBayUnitSelected = strBayUnitSelected + FALSE_VALUE.ToString();
			}
			
            gIniFileWriter.WriteLine(strBayUnitSelected);
            gIniFileWriter.WriteLine(STR_BAY_ADDRESS + DELIMETER +
                                     tsEthernetSettingsPhase.bBayAddr.ToString());
            gIniFileWriter.WriteLine(STR_DEVICE_ADDRESS + DELIMETER +
                                     tsEthernetSettingsPhase.bDevAddress.ToString());
        }


        //********************************************
        // NAME : ReadUserSettings(); 
        // DESCRIPTION: Reads the last communication
        // HMI Settings from the Initialisation File.
        //********************************************
        public static bool ReadUserSettings()
        {
            // Throws if the file does not exist or cannot be opened. From here each ReadLine and
            // GetKeyValue call must land on the line WriteUserSettings put at that position.
            gIniFileReader = new StreamReader(FILE_NAME);

			//*************************************************************************************
			// Read out all Common Value info
			gIniFileReader.ReadLine();
			
			// Both common values become Int32 after the UInt16 parse, so a stored value outside
			// 0..65535 throws before either global is changed.
			Communication.gPollTimer = Convert.ToInt32(GetKeyValue(teKeyType.DECIMAL));
			Communication.gTripLatchPeriod = Convert.ToInt32(GetKeyValue(teKeyType.DECIMAL));	

			// Skips the blank separator. Each section below starts with a bare ReadLine for its
			// header and ends with one for the blank line after it.
			gIniFileReader.ReadLine();
			//*************************************************************************************

			
			//*************************************************************************************
			// Read Out Comm Mode Info
			gIniFileReader.ReadLine();

            // Sets the active scheme only for one of the three exact names. Text that differs in
            // case or spacing falls to the false return.
            string strRetrievedValue = Convert.ToString(GetKeyValue(teKeyType.STRING));
            if (strRetrievedValue == STR_COMM_SCHEME_FRONT_SERIAL)
            {
                ActiveCommunicationSettings.gActiveCommScheme = CommunicationScheme.FRONT_SERIAL;
            }
            else if (strRetrievedValue == STR_COMM_SCHEME_REAR_SERIAL)
            {
                ActiveCommunicationSettings.gActiveCommScheme = CommunicationScheme.REAR_SERIAL;
            }
            else if (strRetrievedValue == STR_COMM_SCHEME_ETHERNET)
            {
                ActiveCommunicationSettings.gActiveCommScheme = CommunicationScheme.ETHERNET;
            }
			else
			{
				// Early false returns skip both Close and UpdateGlobalSettings. The common values
				// read above keep their new values, and the open reader is closed later by
				// LoadUserSettings.
				return false;
			}

			gIniFileReader.ReadLine();
			//*************************************************************************************
			
			
			//*************************************************************************************
			// Read out Front Serial Settings
			gIniFileReader.ReadLine();

            // Baud rate keeps the full UInt16 range. Port number and device address must fit in a
            // byte or the conversion throws.
            CommunicationSettings.gFrontSerialSettings.u16BaudRate = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gFrontSerialSettings.bComPortNo = Convert.ToByte(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gFrontSerialSettings.bDevAddress = Convert.ToByte(GetKeyValue(teKeyType.DECIMAL));

			gIniFileReader.ReadLine();
			//*************************************************************************************
			
			
			//*************************************************************************************
			// Read out Transaction Settings for Front Serial Port
			gIniFileReader.ReadLine();

            CommunicationSettings.gFrontSerialTransactionValues.u16BusyHoldoffTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gFrontSerialTransactionValues.u16BusyCount = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gFrontSerialTransactionValues.u16ResetResponseTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gFrontSerialTransactionValues.u16ResponseTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gFrontSerialTransactionValues.u16RetryCount = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gFrontSerialTransactionValues.u16TransmitDelayTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gFrontSerialTransactionValues.u16GlobalTransmitTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));

			gIniFileReader.ReadLine();
			//*************************************************************************************
			
			
			//*************************************************************************************
			// Read out Rear Serial Settings
			gIniFileReader.ReadLine();

            CommunicationSettings.gRearSerialSettings.u16BaudRate = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gRearSerialSettings.bComPortNo = Convert.ToByte(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gRearSerialSettings.bDevAddress = Convert.ToByte(GetKeyValue(teKeyType.DECIMAL));
            // The stored framing name is mapped back to a parity character: "10Bits" gives 'N' and
            // "11Bits" gives 'E'.
            strRetrievedValue = Convert.ToString(GetKeyValue(teKeyType.STRING));

            if (strRetrievedValue == STR_FRAME_TENBITS)
            {
                CommunicationSettings.gRearSerialSettings.cParity = 'N';
            }
            else if (strRetrievedValue == STR_FRAME_ELEVENBITS)
            {
                CommunicationSettings.gRearSerialSettings.cParity = 'E';
            }
			else
			{
				return	false;
			}

			gIniFileReader.ReadLine();
			//*************************************************************************************
			
			
			//*************************************************************************************
			// Read out Serial Transaction Settings for Serial Port
			gIniFileReader.ReadLine();

            CommunicationSettings.gRearSerialTransactionValues.u16BusyHoldoffTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gRearSerialTransactionValues.u16BusyCount = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gRearSerialTransactionValues.u16ResetResponseTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gRearSerialTransactionValues.u16ResponseTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gRearSerialTransactionValues.u16RetryCount = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gRearSerialTransactionValues.u16TransmitDelayTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gRearSerialTransactionValues.u16GlobalTransmitTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));

			gIniFileReader.ReadLine();
			//*************************************************************************************
			
			
			//*************************************************************************************
			// Read out Ethernet Settings for Phase A
			if(false == ReadEthPhase(gIniFileReader, ref CommunicationSettings.gEthernetSettingsPhaseA))
			{
				// A false result means a flag in the phase block was neither 0 nor 1. The phase
				// structure may already hold some newly read fields.
				return false;
			}

			// Consumes the blank line after phase A. Phase A has no Enabled line, so the next line
			// read is phase B's header.
			gIniFileReader.ReadLine();
			//*************************************************************************************
			
			
			//*************************************************************************************
			// Read out Ethernet Settings for Phase B
			if(false == ReadEthPhase(gIniFileReader, ref CommunicationSettings.gEthernetSettingsPhaseB))
			{
				return false;
			}
			
			// This line follows phase B's device address line. It must be 0 or 1 just like the
			// flags inside ReadEthPhase.
			UInt32 u32boP746PhaseBEnabled = Convert.ToUInt32(GetKeyValue(teKeyType.DECIMAL));
			
			if(FALSE_VALUE == u32boP746PhaseBEnabled)
			{
				ActiveCommunicationSettings.gP746PhaseBEnabled = false;
			}
			else if(TRUE_VALUE == u32boP746PhaseBEnabled)
			{
				ActiveCommunicationSettings.gP746PhaseBEnabled = true;
			}
			else
			{
				return false;
			}

			gIniFileReader.ReadLine();
			//*************************************************************************************
			
			
			//*************************************************************************************
			// Read out Ethernet Settings for Phase C
			if(false == ReadEthPhase(gIniFileReader, ref CommunicationSettings.gEthernetSettingsPhaseC))
			{
				return false;
			}
			
			UInt32 u32boP746PhaseCEnabled = Convert.ToUInt32(GetKeyValue(teKeyType.DECIMAL));
			
			if(FALSE_VALUE == u32boP746PhaseCEnabled)
			{
				ActiveCommunicationSettings.gP746PhaseCEnabled = false;
			}
			else if(TRUE_VALUE == u32boP746PhaseCEnabled)
			{
				ActiveCommunicationSettings.gP746PhaseCEnabled = true;
			}
			else
			{
				return false;
			}

			gIniFileReader.ReadLine();
			//*************************************************************************************
			
			
			//*************************************************************************************
			// Read out Comm Transaction Settings for Ethernet Port
			gIniFileReader.ReadLine();

            // Final block. Its header was skipped by the bare ReadLine just above, and any lines
            // after the seventh value are ignored.
            CommunicationSettings.gEthernetTransactionValues.u16BusyHoldoffTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gEthernetTransactionValues.u16BusyCount = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gEthernetTransactionValues.u16ResetResponseTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gEthernetTransactionValues.u16ResponseTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gEthernetTransactionValues.u16RetryCount = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gEthernetTransactionValues.u16TransmitDelayTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));
            CommunicationSettings.gEthernetTransactionValues.u16GlobalTransmitTime = Convert.ToUInt16(GetKeyValue(teKeyType.DECIMAL));

            // Reached only when every value parsed, so the reader is closed here on success. On a
            // false return it stays open.
            gIniFileReader.Close();

			// Runs only after every global has been reloaded, so UpdateGlobalSettings always sees
			// a complete set for the chosen scheme.
			Communication.UpdateGlobalSettings(ActiveCommunicationSettings.gActiveCommScheme);
			
            return true;
        }

        //********************************************
        // NAME : LoadUserSettings();
        // DESCRIPTION: Check to see if the default settings initialisation file exists
        // in the application data folder.  If it does read out the settings, otherwise
        // create the file and store the appropriate default values.
        //********************************************
        public static bool LoadUserSettings()
        {
            // Decides between loading an existing file and creating one. Either way, the method
            // ends with a file on disk whenever writing succeeds.
            if (File.Exists(FILE_NAME))
            {
                try
                {
                    // A false result means a value was out of the accepted set. The file is then
                    // rewritten from the current in-memory values, which already include every
                    // field read before the failure. The reader from that read has not been closed
                    // at this point, and any exception from writing is handled by the catch block
                    // below.
                    if (false == ReadUserSettings())
                    {

                        WriteUserSettings();
                    }
                }
                catch
                {
                    // Any exception from reading or from the rewrite above ends up here. Streams
                    // are closed first so the file can be opened again for writing.
                    if(gIniFileReader != null)
                    {
                        gIniFileReader.Close();
                    }
                    if(gIniFileWriter != null)
                    {
                        gIniFileWriter.Close();
                    }
                    
                    // Rewrites the file from whatever the globals now hold. If this throws, the
                    // finally block still runs and the exception leaves LoadUserSettings.
                    WriteUserSettings();
                }
                finally
                {
                    // Runs on every path, including success where ReadUserSettings already closed
                    // the reader. Closing an already closed stream again is allowed.
                    if(gIniFileReader != null)
                    {
                        gIniFileReader.Close();
                    }
                    if(gIniFileWriter != null)
                    {
                        gIniFileWriter.Close();
                    }
                }

            }
            else
            {
                try
                {
                    // With no file present, the current in-memory values are written as the
                    // initial contents.
                    WriteUserSettings();
                }
                catch
                {
                    // The failure is swallowed after the writer is closed, so a missing or
                    // unwritable file does not stop the caller.
                    if(gIniFileWriter != null)
                    {
                        gIniFileWriter.Close();
                    }
                }
            }

            // Every path that reaches here returns true. The result never tells the caller whether
            // settings were read or replaced.
            return true;
        }
    }
}
