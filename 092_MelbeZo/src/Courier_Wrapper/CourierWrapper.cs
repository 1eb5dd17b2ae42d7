using System;
using System.Collections.Generic;
using System.Text;
using System.IO.Ports;
using System.Windows.Forms;
using MelbeZo.Communication_Settings;
using MelbeZo.Trace_model;
using Cyber_Security = MelbeZo.Cyber_Security;

namespace Courier_Wrapper
{
    /// <summary>
    /// This is the wrapper class for the courier.dll file. 
    /// This will have all the necessary methods to get or set data 
    /// from the GUI to the IED via the courier command.
    /// This class uses the C32CSLib.
    /// </summary>
    public class CourierWrapper
    {
        /// <summary>
        /// This variable holds the communication courier 32 desktop object.
        /// This object is used for the communication with the relay.
        /// </summary>
        C32CSLib.C32Class gCourierDll;

        /// <summary>
        /// This variable is set as true when the data is received from the relay.
        /// </summary>
        bool gDataReceived = false;

        /// <summary>
        /// This variable holds a value when there is any communication 
        /// related error
        /// </summary>
        public UInt32 gCommErr = 0;

        /// <summary>
        /// Provides an instance of courier32 object.
        /// </summary>
        internal C32CSLib.C32Class GCourierDll
        {
            get { return gCourierDll; }
        }
        private readonly ICybersecurityUIProvider csUIProvider;
        private readonly Cyber_Security.CSCommFacade csCommFacade;

        /// <summary>
        /// The success code of the courier.
        /// </summary>
        public const UInt32 LAYER_OK = 0x0000;

        /// <summary>
        /// The success code of the courier.
        /// </summary>
        public const UInt32 LAYER_OK_CHANGE = 0x0001;

        /// <summary>
        /// The error code of the courier.
        /// </summary>
        public const UInt32 LAYER_P_REPLY_ERR_NOCODE = 0x0111;
        /// <summary>
        /// The error code of the courier.
        /// </summary>
        public const UInt32 LAYER_P_REPLY_ERR_NOVERIFY = 0x0411;
        /// <summary>
        /// The error code of the courier.
        /// </summary>
        public const UInt32 LAYER_P_REPLY_ERR_PASSWORDBLOCKED = 0x0B11;
        /// <summary>
        /// The error code of the courier.
        /// </summary>
        public const UInt32 LAYER_P_REPLY_ERR_NOPASSWORD = 0x0611;
        /// <summary>
        /// The error code of the courier.
        /// </summary>
        public const UInt32 LAYER_P_REPLY_ERR_READPROTECTED = 0x0D11;
        /// <summary>
        /// The error code of the courier.
        /// </summary>
        public const UInt32 LAYER_P_REPLY_ERR_INVALID_USERNAME = 0x0E11;

        /// <summary>
        /// The fail code of the courier.
        /// </summary>
        public const UInt32 LAYER_F_ANOTHER_FUNCTION_IN_PROGRESS = 0x0007;
        /// <summary>
        /// The fail code of the courier.
        /// </summary>
        public const UInt32 LAYER_F_COMM_ERROR = 0x0008;
        /// <summary>
        /// The fail code of the courier.
        /// </summary>
        public const UInt32 LAYER_F_INVALID_CMD = 0x0009;

        /// <summary>
        /// The fail code of the courier.
        /// </summary>
        public const UInt32 INVALID_RETURN_STATUS = 0xFFFFFFFF;

        /// <summary>
        /// This is the value assigned to a courier number when it is invalid.
        /// </summary>
        public const float INVALID_COURIER_NUMBER = 0;


        /// <summary>
        /// This variable holds the value of the data type as string
        /// </summary>
        public const byte COURIER_DATA_TYPE_STRING = 0x18;

        /// <summary>
        /// This variable holds the value of the data type as password
        /// </summary>
        public const byte COURIER_DATA_TYPE_PASSWORD = 0x1C;

        /// <summary>
        /// This variable holds the value of the data type as encrypted ascii password
        /// </summary>
        public const byte COURIER_DATA_TYPE_ENCRYPTED_ASCII_PASSWORD = 0x6C;
        
        /// <summary>
        /// This variable holds the value of the data type as unsigned integer of 32 bit
        /// </summary>
        public const byte COURIER_DATA_TYPE_UINT32 = 0x24;

        /// <summary>
        /// This variable holds the value of the data type as integer of 32 bit
        /// </summary>
        public const byte COURIER_DATA_TYPE_INT32 = 0x28;

        /// <summary>
        /// This variable holds the value of the data type as courier number
        /// </summary>
        public const byte COURIER_DATA_TYPE_COURIER_NUMBER = 0x2C;

        /// <summary>
        /// This variable holds the value of the data type as binary flags
        /// </summary>
        public const byte COURIER_DATA_TYPE_BIN_FLAGS = 0x20;

        /// <summary>
        /// This variable holds the value of the data type as string table index
        /// </summary>
        public const byte COURIER_DATA_TYPE_STRING_INDEX = 0x50;

        /// <summary>
        /// This variable holds the value of the data type as menu location
        /// </summary>
        public const byte COURIER_DATA_TYPE_MENU_LOC = 0x44;

        /// <summary>
        /// This variable holds the value of the data type as foreign data ie. hex value
        /// </summary>
        public const byte COURIER_DATA_TYPE_FOREIGN_DATA = 0x64;

        /// <summary>
        /// This variable holds the value of the data length with data type as string
        /// </summary>
        public const byte COURIER_DATA_LEN_STRING = 0x10;

        /// <summary>
        /// This variable holds the value of the data length with data type as password
        /// </summary>
        public const byte COURIER_DATA_LEN_PASSWORD = 4;

        /// <summary>
        /// This variable holds the value of the data length with data type as unsigned integer of 32 bit
        /// </summary>
        public const byte COURIER_DATA_LEN_UINT32 = 4;

        /// <summary>
        /// This variable holds the value of the data length with data type as integer of 32 bit
        /// </summary>
        public const byte COURIER_DATA_LEN_INT32 = 4;

        /// <summary>
        /// This variable holds the value of the data length with data type as courier number
        /// </summary>
        public const byte COURIER_DATA_LEN_COURIER_NUMBER = 4;

        /// <summary>
        /// This variable holds the value of the data length with data type as binary flags
        /// </summary>
        public const byte COURIER_DATA_LEN_BIN_FLAGS = 4;

        /// <summary>
        /// This variable holds the value of the data length with data type as string table index
        /// </summary>
        public const byte COURIER_DATA_LEN_STRING_INDEX = 2;

        public const Int32 MAX_WAIT_TIME_FOR_GET_ADDR_LIST_CMD = 1000;

        public const Int32 MAX_WAIT_TIME_FOR_GET_COL_HEADINGS_CMD = 2000;

        /// <summary>
        /// This variable holds the default parity value as 'E' (Even)
        /// </summary>
        public const char DFLT_PARITY = 'E';

        /// <summary>
        /// This variable holds the default number of data bits as '8'
        /// </summary>
        public const byte DFLT_DATA_BITS = 8;

        /// <summary>
        /// This variable holds the default number of stop bits as '1'
        /// </summary>
        public const byte DFLT_STOP_BITS = 1;
       
        /// <summary>
        /// This constant holds the prefix string of Com port.
        /// </summary>
        public const string STR_COM_PORT_NO_PREFIX = "COM";

        /// <summary>
        /// This constant holds the time step to call sleep in a loop 
        /// wheen the tcp port is used.
        /// </summary>
        public const int TIME_STEP_IN_MS = 10;

        /// <summary>
        /// This is the byte position of the data type in the byte 
        /// array returned by courier dll for SELogic text in column 2
        /// </summary>
        public const int DATA_TYPE_BYTE_POSITION = 0;
        
        /// <summary>
        /// This is the byte position of the data length in the byte 
        /// array returned by courier dll for SELogic text in column 2
        /// </summary>
        public const int DATA_LENGTH_BYTE_POSITION = 1;
        
        /// <summary>
        /// This is the byte position from where the SELogic text is strored in the byte
        /// array returned by courier dll
        /// </summary>
        public const int DATA_BYTE_START_POSITION = 2;

        /// <summary>
        /// Start location of the DDB signals in the relay
        /// </summary>
        public const ushort DDB_MENU_LOC_OFFSET = 0xF20;
        /// <summary>
        /// Number of DDB flags in each cell's return value
        /// </summary>
        public const int NO_OF_BIN_FLAGS_IN_A_MENU_CELL = 32;

        /// <summary>
        /// Number of bits in each DDB flag
        /// </summary>
        public const int NO_OF_BITS_IN_A_BYTE = 8;

        /// <summary>
        /// Number of fields returned in the setting limits of a cell
        /// </summary>
        private const int NO_OF_FIELDS_IN_SETTING_LIMITS = 5;
        

        /// <summary>
        /// Class creation.
        /// </summary>
        public CourierWrapper(ICybersecurityUIProvider csUIProvider)
        {
            this.csUIProvider = csUIProvider;
            gCourierDll = new C32CSLib.C32Class();
            gCourierDll.DataCollection += gCourierDll_DIC32csSink_Event_DataCollectionFinished;
            csCommFacade = new Cyber_Security.CSCommFacade(this, csUIProvider);
        }

        /// <summary>
        /// Handler event for data collection finished.
        /// </summary>
        void gCourierDll_DIC32csSink_Event_DataCollectionFinished(object Status)
        {
            gDataReceived = true;
        }

        /// <summary>
        /// Change transactions values.
        /// </summary>
        /// <param name="u16BusyHoldoffTime">busy holdoff time.</param>
        /// <param name="u16BusyCount">busy count.</param>
        /// <param name="u16ResetResponseTime">reset response time.</param>
        /// <param name="u16ResponseTime">response time.</param>
        /// <param name="u16RetryCount">retry count.</param>
        /// <param name="u16TransmitDelayTime">transmit count.</param>
        /// <param name="u16GlobalTransmitTime">global transmit time.</param>
        /// <returns>Sucess/Failure of the Command.</returns>
        public bool SetTransactionValues(
                                        UInt16 u16BusyHoldoffTime,
                                        UInt16 u16BusyCount,
                                        UInt16 u16ResetResponseTime,
                                        UInt16 u16ResponseTime,
                                        UInt16 u16RetryCount,
                                        UInt16 u16TransmitDelayTime,
                                        UInt16 u16GlobalTransmitTime
                                        )
        {
            UInt32 u32Status = INVALID_RETURN_STATUS;

            //set the transcation timings.
            u32Status = Convert.ToUInt32(gCourierDll.SetTransactionManagementValues(
                                            u16BusyHoldoffTime,
                                            u16BusyCount,
                                            u16ResetResponseTime,
                                            u16ResponseTime,
                                            u16RetryCount,
                                            u16TransmitDelayTime,
                                            u16GlobalTransmitTime));
            gCommErr = u32Status;

            //if it is success, return true.
            if (u32Status == LAYER_OK)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// This function waits for data from the relay as specified in the parameter.
        /// </summary>
        /// <param name="i32WaitTimeInMilliSec">The time in ms to wait for the relay</param>
        /// <returns>Returns true or false</returns>
        public bool WaitForDataCollection(int i32WaitTime)
        {
            /* wait for data collection finished. */
            for (int i = 0; i < i32WaitTime / TIME_STEP_IN_MS; i++)
            {
                if (gDataReceived == true)
                {
                    break;
                }
                System.Threading.Thread.Sleep(TIME_STEP_IN_MS);
            }
            return gDataReceived;
        }

        /// <summary>
        /// Function to open the com port.
        /// </summary>
        /// <param name="bPortNo">com port number.</param>
        /// <param name="u32BaudRate">The baud rate.</param>
        /// <param name="cParity">The parity</param>
        /// <param name="bDataBits">NOma of data bits.</param>
        /// <param name="bStopBits">Noma of stop bits.</param>
        /// <returns>Sucess/Failure of the Command.</returns>
        public bool OpenComPort(
                            byte bPortNo, 
                            UInt32 u32BaudRate,
                            char cParity,
                            byte bDataBits,
                            byte bStopBits
                            )
        {
            UInt32 u32Status = INVALID_RETURN_STATUS;
            string strOptions = null;
            object ptrOptions = null, ptrPort = null;

            //form the string options.
            strOptions = u32BaudRate.ToString() + 
                        "," + 
                        cParity.ToString() + 
                        "," +
                        bDataBits.ToString() +
                        "," + 
                        bStopBits.ToString();

            //form port name as string.
            string strPortName = STR_COM_PORT_NO_PREFIX + bPortNo.ToString();

            /* OPEN THE CORE CONNECTION. */
            ptrOptions = strOptions;
            ptrPort = strPortName;
            u32Status =
            Convert.ToUInt32(gCourierDll.OpenComms(ptrPort, ptrOptions));

            if (u32Status == LAYER_OK)
            {
                return true;
            }

            return false;
        }


        /// <summary>
        /// Function to open com port with default values.
        /// </summary>
        /// <param name="bPortNo">The port No.</param>
        /// <param name="u32BaudRate">The baud rate.</param>
        /// <returns>true/false.</returns>
        public bool OpenComPort(byte bPortNo, UInt32 u32BaudRate)
        {
            return OpenComPort(bPortNo, u32BaudRate,
                             DFLT_PARITY, DFLT_DATA_BITS, DFLT_STOP_BITS);
        }

        /// <summary>
        /// Function to open com port with default values.
        /// </summary>
        /// <param name="bPortNo">The port number</param>
        /// <param name="u32BaudRate">The baud rate.</param>
        /// <param name="cParity">The Parity</param>
        /// <returns>true/false.</returns>
        public bool OpenComPort(byte bPortNo, UInt32 u32BaudRate , char cParity)
        {
            return OpenComPort(bPortNo, u32BaudRate,
                            cParity, DFLT_DATA_BITS, DFLT_STOP_BITS);
        }


        /// <summary>
        /// Function to open the com port.
        /// </summary>
        /// <param name="strIpAddr">The IPAddress of the IED</param>
        /// <param name="u16TcpPortNo">The Port number</param>
        /// <param name="bBayAddr">The Bay Address</param>
        /// <param name="bDevAddr">The Device Address</param>
        /// <returns>Sucess/Failure of the Command.</returns>
        public bool OpenEthernetPort(
                            string strIpAddr, 
                            UInt16 u16TcpPortNo,
                            byte bBayAddr, 
                            byte bDevAddr,
                            out bool isSecure,
                            out uint ptrConnAddress
                            )
        {
            UInt32 u32Status = INVALID_RETURN_STATUS;
            string ptrOptions = "";

            string ptrConnStr = "TNLC=\"RpcDll\",\"" + strIpAddr + "\",\"" + 
                                bBayAddr.ToString() + "\",\"" + bDevAddr.ToString() + "\",\"" +
                                u16TcpPortNo.ToString() + "\"";

            object isSecureVar = null;
            ptrConnAddress = 0;
            u32Status = Convert.ToUInt32(gCourierDll.OpenNextCommsSC(ptrConnStr, ptrOptions, ref isSecureVar, ref ptrConnAddress));
            isSecure = Convert.ToBoolean(isSecureVar);
            if (u32Status == LAYER_OK)
            {
                return true;
            }

            return false;
        }


        public void CloseCommunications(CommunicationType connType)
        {
            if (connType == CommunicationType.SERIAL)
            {
                gCourierDll.CloseComms();
            }
            else
            {
                gCourierDll.AbortCommand();
                gCourierDll.CloseComms();
            }
        }

        public bool LogOffDevice(byte deviceAddress)
        {
            bool isCyberSecurityBrickIntegratedDevice = IsCyberSecurityBrickIntegratedDevice(deviceAddress);
            object retValue;
            bool returnStatus = false;
            try
            {
                if (isCyberSecurityBrickIntegratedDevice)
                {
                    retValue = gCourierDll.ResetCell((object)deviceAddress, (object)Cyber_Security.CSDefines.CellReferenceEnum.EncryptedPasswordMenuCell);
                }
                else
                {
                    retValue = gCourierDll.ResetCell((object)deviceAddress, (object)Cyber_Security.CSDefines.CellReferenceEnum.PasswordMenuCell);
                }
                
                if (retValue != null
                    && Convert.ToUInt32(retValue) == LAYER_OK_CHANGE)
                {
                    returnStatus = true;
                }
            }
            catch (Exception ex)
            {
                HMI_Trace.TraceLine(new string[] { "<- LogOffDevice", "Failed", "Exception occured during LogOffDevice, Message: ", ex.Message });
            }
            return returnStatus;
        }

        public bool IsCyberSecurityBrickIntegratedDevice(byte deviceAddress)
        {
            bool isCyberSecurityBrickIntegratedDevice = false;
            try
            {
                UInt32? protocol = GetCourierUInt32(deviceAddress, (UInt16)Cyber_Security.CSDefines.CellReferenceEnum.CurierType);

                switch (protocol)
                {
                    case 0:
                    case 1:
                        isCyberSecurityBrickIntegratedDevice = false;
                        break;
                    case 2:
                    case 3:
                        isCyberSecurityBrickIntegratedDevice = true;
                        break;
                    default:
                        isCyberSecurityBrickIntegratedDevice = false;
                        break;
                }
            }
            catch (Exception ex)
            {
                HMI_Trace.TraceLine(new string[] { "<- IsCyberSecurityBrickIntegratedDevice", "Failed", "Exception occured during Cyber Security Brick Integrated check, Message: ", ex.Message });
                return false;
            }
            return isCyberSecurityBrickIntegratedDevice;
        }

        public void CloseCommunication(uint ptrConnAddress)
        {
            gCourierDll.AbortCommand();
            gCourierDll.CloseNextComms(ref ptrConnAddress);
        }

        /// <summary>
        /// This method gets the list of available device address on the courier chain.
        /// This method returns a byte array which contains list of device addresses.
        /// </summary>
        /// <param name="bMinUnit">Minimum device address</param>
        /// <param name="bMaxUnit">Maximum device addres</param>
        /// <param name="bDevAddrList">Available device addresses</param>
        /// <returns></returns>
        public bool GetAvailableDeviceAddrList(byte bMinUnit, 
                                                byte bMaxUnit,
                                                out byte[] bDevAddrList)
        {
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrMinUnit, ptrMaxUnit;
            object dataReceived = null;

            //assign to the out variable
            bDevAddrList = null;

            ptrMinUnit = (byte)bMinUnit;
            ptrMaxUnit = (byte)bMaxUnit;

            //reset the value of data received 
            gDataReceived = false;

            //retrieve data from courier
            u32Status =  
                Convert.ToUInt32(gCourierDll.GetAvailableDeviceAddresses(
                                                                    ptrMinUnit,
                                                                    ptrMaxUnit));

            gCommErr = u32Status;

            if (u32Status != LAYER_OK)
            {
                return false;
            }
            
            //wait for the data received for 1 second.
            if (WaitForDataCollection(MAX_WAIT_TIME_FOR_GET_ADDR_LIST_CMD) == false)
            {
                gCourierDll.AbortCommand();
                //no data received.
                return false;
            }

            //now get the data.
            u32Status = Convert.ToUInt32(gCourierDll.GetAvailableDeviceAddressesData(ref dataReceived));
            gCommErr = u32Status;
            //assing the out variable
            if (u32Status == LAYER_OK)
            {
                bDevAddrList = (byte[]) dataReceived;
                return true;
            }

            return false;
        }

        /// <summary>
        /// CHECK IF PARTICULAR DEVICE WITH THE SPECIFIED ADDR IS
        /// PRESENT.
        /// SEND A COURIER MESSAGE TO THE E-MEGNOR WITH THE I.D
        /// PARAMETER TO CHECK WHETHER IT IS PRESENT
        /// OR NOT.
        /// 
        /// </summary>
        /// <returns>Sucess/Failure of the Command.</returns>
        public bool CheckIfDevPresent(byte bDevAddr, out byte bStatusByte)
        {
            //clear out the status variable.
            bStatusByte = 0;

            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrDevAddr = (object)bDevAddr,  ptrStatusByteReceived = null;

            u32Status = Convert.ToUInt32(gCourierDll.GetDeviceStatus(ptrDevAddr, ref ptrStatusByteReceived));
            gCommErr = u32Status;
            if (u32Status == LAYER_OK)
            {
                bStatusByte = (byte)ptrStatusByteReceived;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Function to get the column headings.
        /// </summary>

        /// <returns>Sucess/Failure of the Command.</returns>
        public bool GetColumnHeadings(
                                byte bDevAddr,
                                out byte[] bHeadingCells,
                                out string[] strHeadingNames)
        {
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrDevAddr = bDevAddr;
            object ptrGetHeadingCells = null, ptrGetHeadingNames = null;

            //initialise the out values.
            bHeadingCells = null;
            strHeadingNames = null;

            //reset the gDataReceived variable
            gDataReceived = false;

            //get the column headings.
            u32Status = 
            Convert.ToUInt32(gCourierDll.GetColumnHeadings(ptrDevAddr));
            gCommErr = u32Status;

            //if it is not ok, then return false
            if (u32Status != LAYER_OK)
            {
                return false;
            }

            //wait for the data received for 2 second.
            if (WaitForDataCollection(MAX_WAIT_TIME_FOR_GET_COL_HEADINGS_CMD) == false)
            {
                gCourierDll.AbortCommand();
                
                //no data received.
                return false;
            }
            u32Status = Convert.ToUInt32(
                GetColumnHeadingsWithPassSupport(bDevAddr, out ptrGetHeadingCells, out ptrGetHeadingNames));
            gCommErr = u32Status;

            //if it is success , convert the ULong data to string data.
            if (u32Status == LAYER_OK)
            {
                if (ptrGetHeadingCells == null || ptrGetHeadingNames == null)
                {
                    return false;
                }

                bHeadingCells = (byte[])ptrGetHeadingCells;
                Object[] arrColHeadingNames = (Object[]) ptrGetHeadingNames;
                
                strHeadingNames = new string[arrColHeadingNames.Length];

                
                for (int i = 0; i < arrColHeadingNames.Length; i++)
                {
                    byte[] temp = (byte[])(arrColHeadingNames[i]);
                    
                    for (int j = 2; j < temp.Length; j++)
                    {
                        strHeadingNames[i] += Convert.ToChar(temp[j]).ToString();
                    }
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Function to get the single string value.
        /// </summary>
        /// <param name="bDevAddr">The device address ID.</param>
        /// <param name="u16MenuLoc">The menu location.</param>
        /// <param name="strCellValue">The string cell value.</param>
        /// <returns>Sucess/Failure of the Command.</returns>
        public bool GetSingleStringValue(
                        byte bDevAddr,
                        UInt16 u16MenuLoc,
                        out string strCellValue)
        {
            //initialise the variables.
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrDataType = null, ptrDataLength = null, ptrCellValue = null;

            //initialise out variables.
            strCellValue = null;

            u32Status =
            Convert.ToUInt32(GetValueWithPassSupport(bDevAddr, u16MenuLoc, out ptrDataType, out ptrDataLength, out ptrCellValue));
            gCommErr = u32Status;

            //if it is success and the data type is string,
            //then convert ulong to string and assign it to the out variable
            if ((u32Status == LAYER_OK) && ptrCellValue != null && 
                COURIER_DATA_TYPE_STRING == (byte)ptrDataType)
            {
                byte[] byData = (byte[])ptrCellValue;
                strCellValue = null;

                for (int i = 0; i < byData.Length; i++)
                {
                    strCellValue += Convert.ToChar(byData[i]).ToString();
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Function to get the single string value.
        /// </summary>
        /// <param name="bDevAddr">The device address ID.</param>
        /// <param name="u16MenuLoc">The menu location.</param>
        /// <param name="strCellValue">The string cell value.</param>
        /// <returns>Sucess/Failure of the Command.</returns>
        public bool GetMultipleStringValues(
                        byte bDevAddr,
                        UInt16[] u16MenuLoc,
                        out string[] strCellValues)
        {
            //initialise the variables.
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrCellValues = null;

            //initialise out variables.
            strCellValues = null;

            u32Status =
            Convert.ToUInt32(GetValuesWithPassSupport(bDevAddr, u16MenuLoc, out ptrCellValues));
            gCommErr = u32Status;

            //if it is not success, return false.
            if ((u32Status != LAYER_OK) || ptrCellValues == null)
            {
                return false;
            }

            object[] cellValues = (object[])ptrCellValues;
            strCellValues = new string[cellValues.Length];
            if (u16MenuLoc.Length != cellValues.Length)
            {
                return false;
            }
            //loop thru each cell and get its text
            for (Int32 i = 0; i < cellValues.Length; i++)
            {
                byte[] tempValue = (byte[])cellValues[i];
                
                //check the data type
                if (COURIER_DATA_TYPE_STRING != tempValue[0] )
                {
                    return false;
                }
                
                //check the data length
                if (COURIER_DATA_LEN_STRING != tempValue[1])
                {
                    return false;
                }

                //append it
                for (int k = DATA_BYTE_START_POSITION; k < tempValue.Length; k++)
                {
                    strCellValues[i] += Convert.ToChar(tempValue[k]).ToString();
                }
            }

            return true;
        }

        /// <summary>
        /// Function to convert the courier number data type to float.
        /// </summary>
        /// <param name="bCourierNum">The courier number.</param>
        /// <param name="sActualValue">The actual value of the courier number.</param>
        /// <returns>Sucess/Failure of the conversion.</returns>
        private bool ConvertCourierNumberToSingle(byte[] bCourierNum, out float sActualValue)
        {
            //initialise the variables.
            UInt32 Value = 0, M = 0;
            Int32 Sign = 0, Exponent = 0;

            //initialise the out parameters.
            sActualValue = INVALID_COURIER_NUMBER;

            //if the courier byte array is null or if its 
            //length is not equal to 4 return false.
            if ((bCourierNum == null) || 
                (COURIER_DATA_LEN_COURIER_NUMBER != bCourierNum.Length) )
            {
                return false;
            }

            //construct the 16 bit mantissa.
            Value = Convert.ToUInt32(bCourierNum[0]);
            M = (UInt32)((bCourierNum[1] & 0x7f));
            M = (UInt32)(Value + (M << 8));

            //construct the sign value as positive(1) or negative(-1)
            if ((bCourierNum[1] & 0x80) == 0)
            {
                Sign = 1;
            }
            else
            {
                Sign = -1;
            }

            //validate the exponent.
            Exponent = Convert.ToInt32(bCourierNum[2]);
            Exponent -= 126;

            //calculate the actual value.
            float s = Convert.ToSingle(System.Math.Pow(10, Convert.ToDouble(Exponent)));

            sActualValue = (Convert.ToSingle(Sign) * Convert.ToSingle(M) * s) ;

            return true;
        }

        /// <summary>
        /// get the value of the single float value.
        /// </summary>
        /// <param name="bDevAddr">The device address to which the procedure has to be send.</param>
        /// <param name="u16MenuLoc">The Menu Location ID.</param>
        /// <param name="sCellValue">The received value.</param>
        /// <returns>Sucess/Failure of the Command.</returns>
        public bool GetSingleCellValue(
                        byte bDevAddr, 
                        UInt16 u16MenuLoc,
                        out float sCellValue)
        {
            //initialise the variables.
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrDataType = null, ptrDataLength = null, ptrCellValue = null;


            //initialise the value of out variables.
            sCellValue = INVALID_COURIER_NUMBER;

            u32Status = Convert.ToUInt32(GetValueWithPassSupport(bDevAddr, u16MenuLoc, out ptrDataType, out ptrDataLength, out ptrCellValue));
            gCommErr = u32Status;

            if ((u32Status == LAYER_OK) &&
                (ptrCellValue != null) && COURIER_DATA_TYPE_COURIER_NUMBER == (byte)ptrDataType)
            {
                byte[] byData = (byte[])ptrCellValue;

                //convert the courier value to actual float value.
                if (ConvertCourierNumberToSingle(byData, out sCellValue) == false)
                {
                    return false;
                }

                return true;
            }

            return false;
        }


        /// <summary>
        /// get the value of the single float value.
        /// </summary>
        /// <param name="bDevAddr">The device address to which the procedure has to be send.</param>
        /// <param name="u16MenuLoc">The Menu Location ID.</param>
        /// <param name="sCellValue">The received value.</param>
        /// <returns>Sucess/Failure of the Command.</returns>
        public bool GetMultipleCellValues(
                        byte bDevAddr,
                        UInt16[] u16MenuLoc,
                        out float[] sCellValues)
        {
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrCellValues = null;
            sCellValues = null;

            u32Status = Convert.ToUInt32(GetValuesWithPassSupport(bDevAddr, u16MenuLoc, out ptrCellValues));
            gCommErr = u32Status;

            //if it is not a success return false.
            if ((u32Status != LAYER_OK) ||
                (ptrCellValues == null))
            {
                return false;
            }

            object[] objCellValues = (object[])ptrCellValues;
            sCellValues = new float[objCellValues.Length];
            if (objCellValues.Length != u16MenuLoc.Length)
            {
                return false;
            }
            //loop thru each cell and get the value as courier number
            for (Int32 i = 0; i < sCellValues.Length; i++)
            {
                byte[] byData = (byte[])objCellValues[i];
                //if the data type is not courier number or the data is null,
                //assign value as zero.
                if (byData == null || COURIER_DATA_LEN_COURIER_NUMBER+ DATA_BYTE_START_POSITION != byData.Length || 
                    COURIER_DATA_TYPE_COURIER_NUMBER != byData[DATA_TYPE_BYTE_POSITION] ||
                    COURIER_DATA_LEN_COURIER_NUMBER != byData[DATA_LENGTH_BYTE_POSITION])
                {
                    sCellValues[i] = INVALID_COURIER_NUMBER;
                    continue;
                }

                //slice out just the four bytes.
                byte[] bTempData = new byte[COURIER_DATA_LEN_COURIER_NUMBER];
                for (int j = 0; j < COURIER_DATA_LEN_COURIER_NUMBER; j++)
                {
                    bTempData[j] = byData[j + DATA_BYTE_START_POSITION];
                }

                //convert the courier value to actual float value.
                ConvertCourierNumberToSingle(bTempData, out sCellValues[i]);
            }

            return true;
        }

        /// <summary>
        /// Function to get the 32 bit binary DDB signal values.
        /// Function to get the DDB signal values from the relay by specifying the DDB order in the 
        /// DDB signals list in Galrotec theory manual(FnRelay_Issue2)
        /// </summary>
        /// <param name="bDevAddr">he device address to which the p.</param>
        /// <param name="u32DdbOrder">The DDB signal order in the DDB signals list in Galrotec theory manual(FnRelay_Issue2)</param>
        /// <param name="boDdbValue">Output binary DDB signal value</param>
        /// <returns>Sucess/Failure.</returns>
        public bool GetDDBSignalValueByDDBOrder(
            byte bDevAddr,
            UInt32 u32DdbOrder,
            out bool boDdbValue)
        {
            //initialise the variables.
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrDataType = null, ptrDataLength = null, ptrCellValue = null;
            UInt16 u16MenuLoc=0;
            UInt32 u32DdbNum=0;
            boDdbValue = false;

            UInt16 tempindex = (UInt16)(u32DdbOrder / NO_OF_BIN_FLAGS_IN_A_MENU_CELL);
            u16MenuLoc = Convert.ToUInt16(DDB_MENU_LOC_OFFSET+tempindex);

            u32Status = Convert.ToUInt32(GetValueWithPassSupport(bDevAddr, u16MenuLoc, out ptrDataType, out ptrDataLength, out ptrCellValue));
            gCommErr = u32Status;

            if ((u32Status != LAYER_OK) ||
                (ptrCellValue == null) || COURIER_DATA_LEN_BIN_FLAGS != (byte)ptrDataLength ||
                NO_OF_BIN_FLAGS_IN_A_MENU_CELL != (byte)ptrDataType)
            {
                return false;
            }

            byte[] byData = (byte[])ptrCellValue;
            u32DdbNum = (UInt32)(byData[0] + (byData[1] << 8) + (byData[2] << 16) + (byData[3] << 24));
            int tempDDBData = Convert.ToInt32(u32DdbOrder % NO_OF_BIN_FLAGS_IN_A_MENU_CELL);

            UInt32 result = u32DdbNum & (UInt32)(1 << tempDDBData);
            if (result == 0)
            {
                boDdbValue = false;
            }
            else
            {
                boDdbValue = true;
            }
            return true;
         
        }


        /// <summary>
        /// Function to get the 32 bit binary DDB signal values.
        /// </summary>
        /// <param name="bDevAddr">he device address to which the p.</param>
        /// <param name="u16MenuLoc">The Menu Location ID.</param>
        /// <param name="boDdbStatus">The DDB Status</param>
        /// <returns>Sucess/Failure.</returns>
        public bool GetDDBSignalValueByMenuLoc(
                        byte bDevAddr,
                        UInt16 u16MenuLoc,
                        out Boolean[] boDdbStatus)
        {
            //initialise the variables.
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrDataType = null, ptrDataLength = null, ptrCellValue = null;

            //initialise the value of out variables.
            boDdbStatus = null;
            
            u32Status = Convert.ToUInt32(GetValueWithPassSupport(bDevAddr, u16MenuLoc, out ptrDataType, out ptrDataLength, out ptrCellValue));
            gCommErr = u32Status;

            if ((u32Status != LAYER_OK) ||
                (ptrCellValue == null) || COURIER_DATA_LEN_BIN_FLAGS != (byte)ptrDataLength ||
                NO_OF_BIN_FLAGS_IN_A_MENU_CELL != (byte)ptrDataType)
            {
                return false;
            }

            byte[] byData = (byte[])ptrCellValue;
            boDdbStatus = new Boolean[NO_OF_BIN_FLAGS_IN_A_MENU_CELL];

            for (Int32 iPos = 0; iPos < NO_OF_BIN_FLAGS_IN_A_MENU_CELL; iPos++)
            {
                int tempIndex = iPos / NO_OF_BITS_IN_A_BYTE;
                int tempBitPos = iPos % NO_OF_BITS_IN_A_BYTE;
                UInt32 result = (UInt32)(byData[tempIndex] & (1 << tempBitPos));
                if (result == 0)
                {
                    boDdbStatus[iPos] = false;
                }
                else
                {
                    boDdbStatus[iPos] = true;
                }
            }

            return true;
            
        }

        /// <summary>
        /// Get Multiple DDB Signals
        /// </summary>
        /// <param name="bDevAddr"></param>
        /// <param name="u16StartDdbOrder"></param>
        /// <param name="u16EndDdbOrder"></param>
        /// <param name="boOutDdbStatus"></param>
        /// <returns></returns>
        public bool GetMultipleDDBSignals(byte bDevAddr, UInt16 u16StartDdbOrder, UInt16 u16EndDdbOrder, out Boolean[] boOutDdbStatus)
        {
            //initialise the variables.
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrCellValues = null;
            boOutDdbStatus = null;

            if (u16StartDdbOrder > u16EndDdbOrder)
            {
                return false;
            }
            UInt16 startMenuLoc = (UInt16)(u16StartDdbOrder / NO_OF_BIN_FLAGS_IN_A_MENU_CELL);
            UInt16 endMenuLoc = (UInt16)(u16EndDdbOrder / NO_OF_BIN_FLAGS_IN_A_MENU_CELL);
           
            if (startMenuLoc == endMenuLoc)
            {
                Boolean[] boSingleCellValues = null;
                if (GetDDBSignalValueByMenuLoc(bDevAddr, (UInt16)(DDB_MENU_LOC_OFFSET + startMenuLoc), out boSingleCellValues))
                {
                    int startDDB = u16StartDdbOrder % NO_OF_BIN_FLAGS_IN_A_MENU_CELL;
                    int ddbNum = u16EndDdbOrder - u16StartDdbOrder + 1;
                    int singleCount = 0;
                    boOutDdbStatus = new bool[ddbNum];
                    for (int i = startDDB; i < startDDB + ddbNum; i++)
                    {
                        boOutDdbStatus[singleCount] = boSingleCellValues[i];
                        singleCount++;
                    }
                    return true;
                }
                else
                {
                    return false;
                }
            }


            UInt16 menuLocNum = (UInt16)((endMenuLoc - startMenuLoc) + 1);
            UInt16[] arrMenuLoc = new UInt16[menuLocNum];
            for (UInt16 i = 0; i < menuLocNum; i++)
            {
                arrMenuLoc[i] = Convert.ToUInt16(DDB_MENU_LOC_OFFSET + startMenuLoc + i);
            }

            u32Status = Convert.ToUInt32(GetValuesWithPassSupport(bDevAddr, arrMenuLoc, out ptrCellValues));
            gCommErr = u32Status;

            if ((u32Status != LAYER_OK) ||
               (ptrCellValues == null))
            {
                return false;
            }

            //gets the values
            object[] objCellValues = (object[])ptrCellValues;
            byte[] byCellValues = new byte[objCellValues.Length * 4]; //4 bytes is size of one cell[32 bits]
            int n=0;
            for (int i = 0; i < objCellValues.Length; i++)
            {
                byte[] tempByData = (byte[])objCellValues[i];
                //if the cell does not hold 32 binary flags, fail.
                if (tempByData.Length != 6)
                {
                    return false;
                }
                if (tempByData[1] != (byte)4 || tempByData[0] != NO_OF_BIN_FLAGS_IN_A_MENU_CELL)
                {
                    return false;
                }
                for (int j = 2; j < 6; j++)
                {
                    byCellValues[n] = tempByData[j];
                    n++;
                }
            }

            //Parse byte values into boolean values
            Boolean[] boCellValues = new Boolean[byCellValues.Length * 8];
            int cnt = 0;
            for (int i = 0; i < boCellValues.Length; i++)
            {
                int iTempPos = (i % NO_OF_BITS_IN_A_BYTE);
                int iArrayPos = ((i) / NO_OF_BITS_IN_A_BYTE);

                byte temp = (byte)(byCellValues[iArrayPos] & (1 << iTempPos));
                if ((temp >> iTempPos) == 0)
                {
                    boCellValues[i] = false;
                }
                else
                {
                    boCellValues[i] = true;
                }
                cnt++;
            }
       
            int startDDBBit = u16StartDdbOrder % NO_OF_BIN_FLAGS_IN_A_MENU_CELL;
            int outDdbStatusNum = u16EndDdbOrder - u16StartDdbOrder + 1;
            //create boolean array to return requested DDB signals only
            boOutDdbStatus = new bool[outDdbStatusNum];
            int count = 0;
            for (int i = startDDBBit; i < outDdbStatusNum + startDDBBit; i++)
            {
                boOutDdbStatus[count] = boCellValues[i];
                count++;
            }

            return true;
        }
        
        /// <summary>
        /// This function gets the setting limits and retrieves the string index from that
        /// </summary>
        /// <param name="bDevAddr">The Device Address</param>
        /// <param name="u16MenuLoc">Menu Location</param>
        /// <param name="u16OutStringIndex">The output index</param>
        /// <param name="bOutUserNotified">Whether user has entered password or not</param>
        /// <returns></returns>
        public bool GetStringIndex(byte bDevAddr, UInt16 u16MenuLoc, out UInt16 u16OutStringIndex,
                                    out Boolean bOutUserNotified)
        {
            UInt32 u32Status = INVALID_RETURN_STATUS;
            Object SettingLimits = null;
            u16OutStringIndex = 0;
            bOutUserNotified=false;
            u32Status = Convert.ToUInt32(GetSettingLimitsWithPassSupport(bDevAddr, u16MenuLoc,
                                                        out SettingLimits,out bOutUserNotified));
            gCommErr = u32Status;

            if ((u32Status != LAYER_OK) ||
                    (SettingLimits == null))
            {
                return false;
            }

            Object[] limitsValuesArray = null;
            limitsValuesArray = SettingLimits as object[];

            if (limitsValuesArray == null)
            {
                return false;
            }
            if (limitsValuesArray.Length != NO_OF_FIELDS_IN_SETTING_LIMITS)
            {
                return false;
            }

            byte[] byStringLimits = limitsValuesArray[0] as byte[];
            if (byStringLimits == null)
            {
                return false;
            }

            if (byStringLimits.Length != NO_OF_FIELDS_IN_SETTING_LIMITS-1 ||
                byStringLimits[0] != COURIER_DATA_TYPE_STRING_INDEX ||
                byStringLimits[(int)DATA_LENGTH_BYTE_POSITION] != COURIER_DATA_LEN_STRING_INDEX)
            {
                return false;
            }
            
            u16OutStringIndex = (UInt16)(Convert.ToUInt16(byStringLimits[2]) + Convert.ToUInt16(byStringLimits[3] << 8));
           
            return true;

        }

        private bool IsPasswordRequired(UInt32 u32RetValue)
        {
            return u32RetValue == LAYER_P_REPLY_ERR_NOPASSWORD || u32RetValue == LAYER_P_REPLY_ERR_READPROTECTED;
        }

        private bool EnterPassword(byte bDevAddr, out bool bUserNotified,
                                    bool isPasswordInsufficient, ref int refPrevIterSelectedUserIndexRBAC)
        {
            bool isOldProtocol = false;
            System.Nullable<uint> protocol = GetCourierUInt32(bDevAddr, (UInt16)(Cyber_Security.CSDefines.CellReferenceEnum.CurierType));

            switch (protocol)
            {
                case null:
                case 0:
                    isOldProtocol = EnterNonCyberSecurityPassword(bDevAddr, isPasswordInsufficient);
                    bUserNotified = true;
                    break;

                case 1:
                    byte cyberSecurityColumnRef = GetMenuCellValue(bDevAddr, 0xBF12);
                    if (cyberSecurityColumnRef == 0) //If cyber security column is not available then return FALSE for RelayBanner.
                    {
                        bUserNotified = false;
                        return false;
                    }
                    isOldProtocol = EnterCyberSecurityPassword(bDevAddr, cyberSecurityColumnRef,
                                                                isPasswordInsufficient);
                    bUserNotified = true;
                    break;

                case 2:
                    isOldProtocol = csCommFacade.EnterCSPasswordRBAC(bDevAddr, isPasswordInsufficient,
                                                                    ref refPrevIterSelectedUserIndexRBAC,
                                                                    CSVersion.Ed2);
                    bUserNotified = true;
                    break;

                case 3:
                    bool isCommisionSettingPresent1 = DoesCellExist(bDevAddr, 244);

                    isOldProtocol = csCommFacade.EnterCSPasswordRBAC(bDevAddr, isPasswordInsufficient,
                                                                   ref refPrevIterSelectedUserIndexRBAC,
                                                                   (isCommisionSettingPresent1 ? CSVersion.Ed2003 : CSVersion.Ed2013));
                    bUserNotified = true;
                    break;

                default:
                    bUserNotified = false;
                    break;
            }            
            return isOldProtocol;
        }

        private bool EnterNonCyberSecurityPassword(byte bDevAddr, bool isInitToPasswordInsufficient)
        {
            //Initialize Authentication Mode.
            //init|insufficient|wrong
            Cyber_Security.CSDefines.AuthenticationMode authenticationMode = Cyber_Security.CSDefines.AuthenticationMode.Init;
            if (isInitToPasswordInsufficient)
            {
                authenticationMode = Cyber_Security.CSDefines.AuthenticationMode.Insufficient;
            }

            //Get Device Data to be used by Authentication UI.            
            Dictionary<string, string> devData = GetDeviceData(bDevAddr, 0);
           
            while (true)
            {
                string authMsg = string.Empty;

                //Initialize authention message parameter passed to UI.
                switch (authenticationMode)
                {
                    case Cyber_Security.CSDefines.AuthenticationMode.Init:
                        authMsg = string.Empty;
                        break;
                    case Cyber_Security.CSDefines.AuthenticationMode.Insufficient:
                        authMsg = MelbeZo.Main.Program.m_ResourceManager.GetString("DAD_lblInsufficientAccessRights");
                        break;
                    case Cyber_Security.CSDefines.AuthenticationMode.InvalidCyberSecurity:
                        string tmpMsg = MelbeZo.Main.Program.m_ResourceManager.GetString("DAD_lblThePasswordYouHaveEnteredIsNotValid");
                        authMsg = tmpMsg;
                        break;
                    case Cyber_Security.CSDefines.AuthenticationMode.BlockedCyberSecurity:
                        string tmpStr1 = MelbeZo.Main.Program.m_ResourceManager.GetString("DAD_lblTheNumberOfAllowablePasswordAttemptsHasBeenReached");
                        string tmpStr2 = MelbeZo.Main.Program.m_ResourceManager.GetString("DAD_lblEntryOfPasswordsIsBlocked");
                        authMsg = string.Format("{0}\n{1}", tmpStr1, tmpStr2);
                        break;
                    case Cyber_Security.CSDefines.AuthenticationMode.UnknownError:
                        return false;
                }

                //Get Password from UI.
                string strPassword = null;
                if (!csUIProvider.ProvidePassword(out strPassword, devData,
                    authMsg, CSVersion.NoVersion))
                {
                    return false;
                }
                
                strPassword = strPassword.PadRight(4, '\0');
                byte[] byData = new byte[6];

                byData[0] = COURIER_DATA_TYPE_PASSWORD;
                byData[1] = COURIER_DATA_LEN_PASSWORD;
                Encoding.ASCII.GetBytes(strPassword).CopyTo(byData, 2);

                //Send Password to device.
                int k_Password = 0x02;
                object ptrDevAddr = bDevAddr,
                        ptrCellId = (UInt16)k_Password,
                        ptrPassword = byData;

                UInt32 u32Status = Convert.ToUInt32(gCourierDll.ChangeSetting(ptrDevAddr, ptrCellId, ptrPassword));
                                
                if (u32Status == LAYER_OK || u32Status == LAYER_OK_CHANGE)
                {
                    return true;
                }
                else if (u32Status == LAYER_P_REPLY_ERR_NOVERIFY)
                {
                    authenticationMode = Cyber_Security.CSDefines.AuthenticationMode.InvalidCyberSecurity;
                }
                else if (u32Status == LAYER_P_REPLY_ERR_PASSWORDBLOCKED)
                {
                    authenticationMode = Cyber_Security.CSDefines.AuthenticationMode.BlockedCyberSecurity;
                }
                else
                {
                    authenticationMode = Cyber_Security.CSDefines.AuthenticationMode.UnknownError;                    
                }
            }
        }

        private bool EnterCyberSecurityPassword(byte bDevAddr, byte bCyberSecurityColumnRef, bool isInitToPasswordInsufficient)
        {
            //Initialize Authentication Mode.
            //init|insufficient|wrong
            Cyber_Security.CSDefines.AuthenticationMode authenticationMode = Cyber_Security.CSDefines.AuthenticationMode.Init;
            if (isInitToPasswordInsufficient)
            {
                authenticationMode = Cyber_Security.CSDefines.AuthenticationMode.Insufficient;
            }
           
            //Select Column reference.
            byte cyberSecurityColumnRef = GetMenuCellValue(bDevAddr, 0xBF12);

            //Get device data
            Dictionary<string, string> devData = GetDeviceData(bDevAddr, cyberSecurityColumnRef);
                        
            while (true)
            {                
                string authMsg = string.Empty;
                //Initialize authention message parameter passed to UI.
                switch (authenticationMode)
                {
                    case Cyber_Security.CSDefines.AuthenticationMode.Init:
                        authMsg = string.Empty;                        
                        break;
                    case Cyber_Security.CSDefines.AuthenticationMode.Insufficient:
                        authMsg = MelbeZo.Main.Program.m_ResourceManager.GetString("DAD_lblInsufficientAccessRights");
                        break;
                    case Cyber_Security.CSDefines.AuthenticationMode.InvalidCyberSecurity:
                        ushort cell44 = 0x11;
                        ushort wCellID44 = (ushort)((int)bCyberSecurityColumnRef << 8 | (int)cell44);
                        uint? dAttemptLeft = GetCourierUInt32(bDevAddr, wCellID44);
                        
                        string tmpMsg = MelbeZo.Main.Program.m_ResourceManager.GetString("DAD_lblThePasswordYouHaveEnteredIsNotValid");
                        string tmpMsgAcesssRemains = string.Empty;
                        if (dAttemptLeft != null)
                        {
                            tmpMsgAcesssRemains = string.Format(MelbeZo.Main.Program.m_ResourceManager.GetString("DAD_lblThereAreXAttemptsRemaining"), dAttemptLeft);
                        }
                       
                        authMsg = string.Format("{0}\n{1}", tmpMsg, tmpMsgAcesssRemains);
                        break;
                    case Cyber_Security.CSDefines.AuthenticationMode.BlockedCyberSecurity:
                        ushort cell45 = 0x12;
                        ushort wCellID45 = (ushort)((int)bCyberSecurityColumnRef << 8 | (int)cell45);
                        uint? dAccessBlockTimeLeft = GetCourierUInt32(bDevAddr, wCellID45);
                                                
                        string tmpStr1 = MelbeZo.Main.Program.m_ResourceManager.GetString("DAD_lblTheNumberOfAllowablePasswordAttemptsHasBeenReached");
                        string tmpStr2 = string.Format(MelbeZo.Main.Program.m_ResourceManager.GetString("DAD_lblEntryOfPasswordsIsBlockedForXMinutes"), dAccessBlockTimeLeft);
                        authMsg = string.Format("{0}\n{1}", tmpStr1, tmpStr2);
                        break;
                    case Cyber_Security.CSDefines.AuthenticationMode.UnknownError:
                        return false;
                }
                                                
                string strPassword = null;
                if (!csUIProvider.ProvidePassword(out strPassword, devData,
                    authMsg, CSVersion.Ed1))
                {
                    return false;
                }

                const ushort k_EncryptedPasswordKey = 0xBF10;
                string passwordKey = GetCourierHexValue(bDevAddr, k_EncryptedPasswordKey);
                if (passwordKey == null || passwordKey.Length != NO_OF_BIN_FLAGS_IN_A_MENU_CELL)
                {
                    return false;
                }
                strPassword = strPassword.PadRight(8, '\0');
                byte[] byEncodedPassword = BuildEncryptedPassword(strPassword, passwordKey);

                byte[] byData = new byte[10];

                byData[0] = COURIER_DATA_TYPE_ENCRYPTED_ASCII_PASSWORD;
                byData[1] = 0x08;
                byEncodedPassword.CopyTo(byData, 2);

                int k_Password = 0xE1;
                object ptrDevAddr = bDevAddr,
                        ptrCellId = (ushort)k_Password,
                        ptrPassword = byData;

                UInt32 u32Status = Convert.ToUInt32(gCourierDll.SetValue(ptrDevAddr, ptrCellId, ptrPassword));

                if (u32Status == LAYER_OK || u32Status == LAYER_OK_CHANGE)
                {
                    return true;
                }
                else if (u32Status == LAYER_P_REPLY_ERR_NOVERIFY)
                {
                    authenticationMode = Cyber_Security.CSDefines.AuthenticationMode.InvalidCyberSecurity;
                }
                else if (u32Status == LAYER_P_REPLY_ERR_PASSWORDBLOCKED)
                {
                    authenticationMode = Cyber_Security.CSDefines.AuthenticationMode.BlockedCyberSecurity;
                }
                else
                {
                    authenticationMode = Cyber_Security.CSDefines.AuthenticationMode.UnknownError;
                }
            }
        }
        
        public Dictionary<string, string> GetDeviceData(byte bDevAddr, byte bCyberSecurityColumnRef)
        {
            string strData;
            Dictionary<string, string> devData = new Dictionary<string, string>();
                                                
            GetSingleStringValue(bDevAddr, 0x0006, out strData);
            devData.Add("Model Number", strData);

            GetSingleStringValue(bDevAddr, 0x0005, out strData);
            devData.Add("Plant Ref", strData);

            GetSingleStringValue(bDevAddr, 0x0004, out strData);
            devData.Add("Description", strData);

            GetSingleStringValue(bDevAddr, 0x0008, out strData);
            devData.Add("Serial Version", strData);

            GetSingleStringValue(bDevAddr, 0x0011, out strData);
            devData.Add("Software Reference", strData);

            if (bCyberSecurityColumnRef != 0)
            {
                ushort cell2 = 0x0001;
                ushort wBankCell2 = (ushort)((int)bCyberSecurityColumnRef << 8 | (int)cell2);
                GetSingleStringValue(bDevAddr, wBankCell2, out strData);
                devData.Add("Relay Banner", strData);
            }
            return devData;
        }

        private byte[] BuildEncryptedPassword(string sPassword, string sEncryptionKey)
        {
            uint[] v = new uint[2];
            
            for (int i = 0; i < sPassword.Length; i++)
            {
                int iTempByte = (i % 4) * 8;
                v[i / 4] |= (uint)(Convert.ToByte(sPassword[i]) << iTempByte);
            }

            UInt32[] k = new uint[4];
            for (int i = 0; i < (sEncryptionKey.Length / 2); i++)
            {
                uint itemp = (uint)Convert.ToByte(sEncryptionKey.Substring(i * 2, 2), 16);
                int iTempByte = (i % 4) * 8;
                k[i / 4] |= itemp << iTempByte;
            }
           
            uint sum = 0;
            uint j = 0;
            uint delta = 0x9E3779B9;

            for (j = 0; j < 32; j++)
            {
                sum += delta;
                v[0] += ((v[1] << 4) + k[0]) ^ (v[1] + sum) ^ ((v[1]) >> 5) + k[1];
                v[1] += ((v[0] << 4) + k[2]) ^ (v[0] + sum) ^ ((v[0]) >> 5) + k[3];
            }
            
            byte[] byData = new byte[v.Length * 4];
            for (int l = 0; l < byData.Length; l++)
            {
                int iTempByte = (l % 4) * 8;
                byData[l] = (byte)(v[l / 4] >> iTempByte);
            }
            return byData;
        }

        private bool DoesCellExist(byte bDevAddr, ushort u16MenuLoc)
        {
            //initialise the variables.
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrDataType = null, ptrDataLength = null, ptrCellValue = null;

            u32Status = Convert.ToUInt32(GetValueWithPassSupport(bDevAddr, u16MenuLoc, out ptrDataType, out ptrDataLength, out ptrCellValue));
            if (u32Status == LAYER_OK)
            {
                return true;
            }
            return false;
        }

        private bool DoesCellHaveValue(byte bDevAddr, ushort u16MenuLoc)
        {
            //initialise the variables.
            UInt32 u32Status = INVALID_RETURN_STATUS;
            object ptrDataType = null, ptrDataLength = null, ptrCellValue = null;

            u32Status = Convert.ToUInt32(GetValueWithPassSupport(bDevAddr, u16MenuLoc, out ptrDataType, out ptrDataLength, out ptrCellValue));
            if (u32Status == LAYER_OK && (ptrCellValue!=null))
            {
                return true;
            }
            return false;
        }

        internal byte GetMenuCellValue(byte bDevAddr, UInt16 u16MenuLoc)
        {
            byte cyberSecurityColumnRef = 0;
            object tmpDataType;
            object tmpDataLength;
            object tmpCellValue;
            if (Convert.ToUInt32(GetValueWithPassSupport(bDevAddr, u16MenuLoc, out tmpDataType, out tmpDataLength, out tmpCellValue)) != LAYER_OK 
                || tmpCellValue == null || COURIER_DATA_TYPE_MENU_LOC != (byte)tmpDataType)
            {
                return cyberSecurityColumnRef;
            }

            byte[] byData = (byte[])tmpCellValue;
            if (byData.Length != 2)
            {
                return cyberSecurityColumnRef;
            }

            cyberSecurityColumnRef = byData[1];
            return cyberSecurityColumnRef;
        }

        private string GetCourierHexValue(byte bDevAddr, ushort u16MenuLoc)
        {
            object tmpDataType;
            object tmpDataLength;
            object tmpCellValue;
            if (Convert.ToUInt32(GetValueWithPassSupport(bDevAddr, u16MenuLoc, out tmpDataType, out tmpDataLength, out tmpCellValue)) != LAYER_OK
                || tmpCellValue == null || COURIER_DATA_TYPE_FOREIGN_DATA != (byte)tmpDataType)
            {
                return null;
            }
            byte[] hex = (byte[])tmpCellValue;
            StringBuilder sb = new StringBuilder(hex.Length * 2);
            foreach (byte b in hex)
            {
                sb.AppendFormat("{0:X2}", b);
            }

            return sb.ToString();
        }

        internal UInt32? GetCourierUInt32(byte bDevAddr, UInt16 u16MenuLoc)
        {
            UInt32? retValue = 0;
            if (Convert.ToUInt32(GetCourierUInt32(bDevAddr, u16MenuLoc, out retValue)) != LAYER_OK)
            {
                return null;
            }
            return retValue;
        }

        internal UInt32 GetCourierUInt32(byte bDevAddr, UInt16 u16MenuLoc, out UInt32? result)
        {
            object tmpDataType;
            object tmpDataLength;
            object tmpCellValue;

            UInt32 retValue = Convert.ToUInt32(GetValueWithPassSupport(bDevAddr, u16MenuLoc, out tmpDataType, out tmpDataLength, out tmpCellValue));

            if (retValue != LAYER_OK || tmpCellValue == null || COURIER_DATA_TYPE_UINT32 != (byte)tmpDataType)
            {
                result = null;
                return retValue;
            }

            byte[] by = (byte[])tmpCellValue;
            
            UInt32 dataValue = 0;
            for (int i = 0; i < by.Length; i++)
            {
                int iShift = i * 8;
                dataValue |= (UInt32)(by[i] << iShift);
            }
            result = dataValue;
            return retValue;
        }

        /// <summary>
        /// Get the minimum and maximum values of a setting cell.
        /// </summary>
        /// <param name="deviceAddress">The address of the device.</param>
        /// <param name="MenuLocation">The location of the cell.</param>
        /// <param name="SettingLimits">The minum and maximim values obtained.</param>
        /// <returns>Sucess/Failure of the Command.</returns>
        public object GetColumnSettingLimits(
                                byte deviceAddress, 
                                byte column,
                                out object menuLocations,
                                out object settingLimits)
        {

            // Default return code whilst no command is sent.
            object result = null;
            UInt32 u32Status = INVALID_RETURN_STATUS;
        
            //Reset Wait Received Flag.
            gDataReceived = false;

            result = gCourierDll.GetColumnSettingLimits(deviceAddress, column);
            u32Status = Convert.ToUInt32(result);
            gCommErr = u32Status;

            if (u32Status != LAYER_OK)
            {
                menuLocations = null;
                settingLimits = null;
                return result;
            }

            // Wait for a little time for the setting limits to be returned.
            if (WaitForDataCollection(20000) == false)
            {
                gCourierDll.AbortCommand();

                //no data received.
                menuLocations = null;
                settingLimits = null;
                return null;
            }

            //initialise the variables
            object objMenuLocations = null;
            object objSettingLimits = null;

            // The command has been sent and the required information received
            // Call the set receieved function to store the result
            result = gCourierDll.GetColumnSettingLimitsData(ref objMenuLocations, ref objSettingLimits);
            u32Status = Convert.ToUInt32(result);
            
            if (u32Status != LAYER_OK)
            {
                menuLocations = null;
                settingLimits = null;
                return result;
            }

            menuLocations = objMenuLocations;
            settingLimits = objSettingLimits;

            return result;
        }


        /// <summary>
        /// Gets the cell value the operational values - Only RIO you need this 
        /// </summary>
        /// <param name="deviceAddress">Relay address</param>
        /// <param name="MenuLocations">Cell to read</param>
        /// <param name="CellValues">Value received from IED</param>
        /// <returns></returns>
        public object GetValuesWithPassSupport(
                            byte deviceAddress,
                            UInt16[] MenuLocations,
                            out object CellValues)
        {
            object retValue = null;
            uint u32Status = INVALID_RETURN_STATUS;
            Boolean isUserNotified = false;
            bool isPasswordInsufficient = false;
            int refPrevIterSelectedUserIndexRBAC = 0;
            object CellValuesTemp = null;
            while (true)
            {
                retValue = gCourierDll.GetValues(deviceAddress, MenuLocations, ref CellValuesTemp);
                u32Status = Convert.ToUInt32(retValue);
                gCommErr = u32Status;

                //if password is not required, break from the loop.
                if (!IsPasswordRequired(u32Status))
                {
                    break;
                }

                //if the password is required , send the password to relay 
                //and get the status
                if (!EnterPassword(deviceAddress, out isUserNotified, isPasswordInsufficient, ref refPrevIterSelectedUserIndexRBAC))
                {
                    CellValues = CellValuesTemp;
                    return retValue;
                }

                //after sending the passsword to the relay , try to args to the relay (3rd iteration if the user password is correct)
                retValue = gCourierDll.GetValues(deviceAddress, MenuLocations, ref CellValuesTemp);
                u32Status = Convert.ToUInt32(retValue);
                gCommErr = u32Status;

                if (!IsPasswordRequired(u32Status))
                {
                    break;
                }

                //If the password is insufficient from this iteration , the EnterPassword()  will ask again to enter higher privilege password rather than asking for notification
                isPasswordInsufficient = true;
            }
            CellValues = CellValuesTemp;
            return retValue;
        }



        /// <summary>
        /// Get the value of a single cell.
        /// </summary>
        /// <param name="deviceAddress">The address of the device to get the cell from.</param>
        /// <param name="MenuLocation">The location of the cell in the device.</param>
        /// <param name="DataType">The type of the data returned.</param>
        /// <param name="DataLength">The length of the returned data.</param>
        /// <param name="CellValue">The value for the returned cell.</param>
        /// <returns>Sucess/Failure of the Command.</returns>
        public object GetValueWithPassSupport(
                                byte deviceAddress, 
                                UInt16 MenuLocation, 
                                out object DataType, 
                                out object DataLength, 
                                out object CellValue) 
        {

            object retValue = null;
            object DataTypeTemp = null;
            object DataLengthTemp = null;
            object CellValueTemp = null;

            UInt32 u32Status = INVALID_RETURN_STATUS;
            Boolean isUserNotified=false;
            bool isPasswordInsufficient = false;
            int refPrevIterSelectedUserIndexRBAC = 0;

            while (true)
            {
                retValue = gCourierDll.GetValue(deviceAddress, MenuLocation, ref DataTypeTemp, ref DataLengthTemp, ref CellValueTemp);
                u32Status = Convert.ToUInt32(retValue);
                gCommErr = u32Status;

                //if password is not required, break from the loop.
                if (!IsPasswordRequired(u32Status))
                {
                    break;
                }

                //if the password is required , send the password to relay 
                //and get the status
                if (!EnterPassword(deviceAddress, out isUserNotified, isPasswordInsufficient, ref refPrevIterSelectedUserIndexRBAC))
                {
                    DataType = DataTypeTemp;
                    DataLength = DataLengthTemp;
                    CellValue = CellValueTemp;
                    return retValue;
                }

                //after sending the passsword to the relay , try to args to the relay (3rd iteration if the user password is correct)
                retValue = gCourierDll.GetValue(deviceAddress, MenuLocation, ref DataTypeTemp, ref DataLengthTemp, ref CellValueTemp);
                u32Status = Convert.ToUInt32(retValue);
                gCommErr = u32Status;

                if (!IsPasswordRequired(u32Status))
                {
                    break;
                }

                //If the password is insufficient from this iteration , the EnterPassword()  will ask again to enter higher privilege password rather than asking for notification
                isPasswordInsufficient = true;
                
            }
            DataType = DataTypeTemp;
            DataLength = DataLengthTemp;
            CellValue = CellValueTemp;           
            return retValue;
        }


        /// <summary>
        /// Get the minimum and maximum values of a setting cell.
        /// </summary>
        /// <param name="deviceAddress">The address of the device.</param>
        /// <param name="MenuLocation">The location of the cell.</param>
        /// <param name="SettingLimits">The minum and maximim values obtained.</param>
        /// <param name="bOutUserNotified">Whether the user has done password submissions or not.</param>
        /// <returns>Sucess/Failure of the Command.</returns>
        public object GetSettingLimitsWithPassSupport(
                            byte deviceAddress,
                            UInt16 MenuLocation,
                            out object SettingLimits,
                            out bool bOutUserNotified)
        {
            object retValue = null;
            uint u32Status = INVALID_RETURN_STATUS;
            object SettingLimitsTemp = null;
            bOutUserNotified= false;
            bool isPasswordInsufficient = false;
            int refPrevIterSelectedUserIndexRBAC = 0;

            while (true)
            {
                retValue = gCourierDll.GetSettingLimits(deviceAddress, MenuLocation, ref SettingLimitsTemp);
                u32Status = Convert.ToUInt32(retValue);
                gCommErr = u32Status;

                //if password is not required, break from the loop.
                if (!IsPasswordRequired(u32Status))
                {
                    break;
                }

                //if the password is required , send the password to relay 
                //and get the status
                if (!EnterPassword(deviceAddress, out bOutUserNotified, isPasswordInsufficient, ref refPrevIterSelectedUserIndexRBAC))
                {
                    SettingLimits = SettingLimitsTemp;
                    return retValue;
                }

                //after sending the passsword to the relay , try to args to the relay (3rd iteration if the user password is correct)
                retValue = gCourierDll.GetSettingLimits(deviceAddress, MenuLocation, ref SettingLimitsTemp);
                u32Status = Convert.ToUInt32(retValue);
                gCommErr = u32Status;

                if (!IsPasswordRequired(u32Status))
                {
                    break;
                }

                //If the password is insufficient from this iteration , the EnterPassword()  will ask again to enter higher privilege password rather than asking for notification
                isPasswordInsufficient = true;
            }
            SettingLimits = SettingLimitsTemp;
            
            return retValue;
        }

        public object GetColumnHeadingsWithPassSupport(
                            byte deviceAddress,
                            out object HeadingCells,
                            out object HeadingNames)
        {

            object retValue = null;
            object HeadingCellsTemp = null;
            object HeadingNamesTemp = null;
            uint u32Status = INVALID_RETURN_STATUS;

            bool isUserNotified=false;
            bool isPasswordInsufficient=false;
            int refPrevIterSelectedUserIndexRBAC = 0;

            while (true)
            {
                //try to args to the relay (1st iteration)
                retValue = gCourierDll.GetColumnHeadingsData(ref HeadingCellsTemp, ref HeadingNamesTemp);
                u32Status = Convert.ToUInt32(retValue);
                gCommErr = u32Status;

                //if password is not required, break from the loop.
                if (!IsPasswordRequired(u32Status))
                {
                    break;
                }

                //if the password is required , send the password to relay 
                //and get the status
                if (!EnterPassword(deviceAddress, out isUserNotified, isPasswordInsufficient, ref refPrevIterSelectedUserIndexRBAC))
                {
                    HeadingCells = HeadingCellsTemp;
                    HeadingNames = HeadingNamesTemp;
                    return retValue;
                }

                //after sending the passsword to the relay , try to args to the relay (3rd iteration if the user password is correct)
                retValue = gCourierDll.GetColumnHeadingsData(ref HeadingCellsTemp, ref HeadingNamesTemp);
                u32Status = Convert.ToUInt32(retValue);
                gCommErr = u32Status;

                if (!IsPasswordRequired(u32Status))
                {
                    break;
                }

                //If the password is insufficient from this iteration , the EnterPassword()  will ask again to enter higher privilege password rather than asking for notification
                isPasswordInsufficient = true;
   
            }
            HeadingCells = HeadingCellsTemp;
            HeadingNames = HeadingNamesTemp;
            return retValue;

        }

        /// <summary>
        /// Function to switch the default communication port.
        /// </summary>
        /// <param name="connAddr">The address to which the communication has to change.</param>
        /// <returns>sucess/failure after switching communication ports.</returns>
        public bool SwitchCommunication(uint ptrConnAddress)
        {
            UInt32 u32Status = Convert.ToUInt32(gCourierDll.SwitchDefaultComms(ref ptrConnAddress));
            if (u32Status == LAYER_OK)
            {
                return true;
            }
            return false;
        }
    }
}
