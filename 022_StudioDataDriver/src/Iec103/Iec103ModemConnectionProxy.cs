/*
 * Runs IEC 103 over a dial-up modem through the AIec103FileDll wrapper. Setup resolves the
 * configured modem name to a TAPI device index and pushes dialing codes, phone number, response
 * time and relay address through SetParam, then selects modem mode. Open runs Setup, dials through
 * Dial when this proxy's modem link is not up, checks the modem by reading back and applying its
 * baud rate, and then opens the protocol connection. RestrictedConnections records which proxy
 * owns the active modem link. IsModemConnectionEstablished is true only for that owner, and
 * IsConnectionOpened and IsNewlyEstablished both drop to false otherwise.
 */
using System;
using System.Collections.Generic;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library;
using System.Diagnostics;
using System.ComponentModel;
using Studio.Infrastructure;
using Studio.Data.Library.Device.Connection;
using Studio.Logger;
using Studio.MsgBox;
using Studio.Globalization;
using Studio.Settings;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.IEC103DllWrapper.File;

namespace Studio.Data.Driver.Iec103
{
    public partial class Iec103ModemConnectionProxy : ModemConnectionProxy
    {
        #region member vars...
        /// <summary>
        /// Backing field of Response. Setup reads TypedData.Response instead of this field.
        /// </summary>
        private int m_iResponse;
        /// <summary>
        /// Set true by a successful Dial. Reads as false whenever this proxy's modem link is not
        /// established.
        /// </summary>
        private bool mIsNewlyEstablished;

        /// <summary>
        /// Open sets this to ModemNotDefined when Setup reports that no modem is configured. It is
        /// exposed through OpenConnectionResult.
        /// </summary>
        protected OpenConnectionResultEnum mOpenConnectionResult;
        #endregion...

        #region member methods...
        /// <summary>
        /// The returned value is the library result held in iReturnValue. The local named error
        /// only holds parsed numbers or the modem index and is never returned. An unknown name is
        /// logged and returns 0.
        /// </summary>
        protected virtual unsafe int SetParam(string strName, string strValue)
        {
            int error;
            int iReturnValue = 0;

            error = 0;
            Debug.WriteLine("Iec103ModemConnectionProxy: SetParam: '" + strName + "' = " + strValue);
            if (0 == strName.CompareTo("Modem"))
            {
				int iModemId = -1;
				int iModemNbr = AIec103FileDll.Iec103GetTAPIDevicesCount();
                int i;
                // Linear search for an exact TAPI device name. With no match, iModemId stays -1,
                // and the uint cast sends 4294967295 to Iec103SetGlobalModem.
                for (i = 0; i < iModemNbr; i++)
                {
                    String sModemName = new string(AIec103FileDll.Iec103ModemGetName(i));

                    if (strValue == sModemName)
                    {
                        iModemId = (int)i;
                        break;
                    }
                }

                error = iModemId;
                iReturnValue = AIec103FileDll.Iec103SetGlobalModem((uint)iModemId);
            }
            else if (0 == strName.CompareTo("CountryCode"))
            {
				// A non-numeric country code returns -1 without calling the library, and Setup
				// maps that to ConnOpenSetCountryCodeFailed. Area codes are handled the same way
				// below.
				if (Int32.TryParse(strValue, out error))
				{
					iReturnValue = AIec103FileDll.Iec103SetGlobalCountryCode((uint) error);
				}else{
					iReturnValue = -1;
				}
            }
            else if (0 == strName.CompareTo("AreaCode"))
            {
				if (Int32.TryParse(strValue, out error))
				{
					iReturnValue = AIec103FileDll.Iec103SetGlobalAreaCode((uint) error);
				}else{
					iReturnValue = -1;
				}
            }
            else if (0 == strName.CompareTo("PhoneNumber"))
            {
				sbyte* sPhone;
				// A null phone number is passed as a null pointer. Otherwise an ANSI copy is
				// passed and freed after the call.
				if (null == strValue)  {
					sPhone = null;
				}else{
					sPhone = Module1.ToAnsiString(strValue);
				}
				iReturnValue = AIec103FileDll.Iec103SetGlobalPhoneNumber(sPhone);

				Module1.FreeAnsiString(sPhone);
            }
            else if (0 == strName.CompareTo("UseCountryAndAreaCode"))
            {
                // Setup passes bool.ToString output ("True" or "False"), which Convert.ToBoolean
                // parses.
                bool bUSeCountryAndAreaCode = Convert.ToBoolean(strValue);
                iReturnValue = AIec103FileDll.Iec103SetGlobalUseCountryAndAreaCode(bUSeCountryAndAreaCode);
            }
            else if (0 == strName.CompareTo("ResponseTime"))
            {
				error = Convert.ToInt32(strValue);
                iReturnValue = AIec103FileDll.Iec103SetGlobalResponseTime((uint)error);
            }
            else if (0 == strName.CompareTo("RelayAddress"))
            {
				error = Convert.ToInt32(strValue);
                // One value serves as both the device address and the station address. Only the
                // station call's result is returned.
                AIec103FileDll.Iec103SetGlobalDeviceAddress((uint)error);

                iReturnValue = AIec103FileDll.Iec103SetGlobalStationAddress((uint)error);
            }
            else if (0 == strName.CompareTo("BaudRate"))
            {
				error = Convert.ToInt32(strValue);
                iReturnValue = AIec103FileDll.Iec103SetGlobalBaudRate((uint)error);
            }
            else
            {
                // unsupported parameter
                Debug.WriteLine("Iec103ModemConnectionProxy::SetParam(): Unsupported parameter name: " + strName);

                return iReturnValue;
            }

            Debug.WriteLineIf(0 != iReturnValue, "Iec103ModemConnectionProxy::SetParam(): error ocurred setting parameter" + " '" + strName + "' (" + strValue + ").");
            return iReturnValue;
        }

        protected virtual int SetConnectionType()
        {
            Debug.WriteLine("Iec103ModemConnectionProxy: Setup connection type to Serial via Modem");
            return AIec103FileDll.Iec103SetSerialCommViaModem();
        }

        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
        protected bool SetupModemBaudRate()
        {
            // IEC 103 driver doesn't turn modem command error E4 among others, first let's see if the modem is ok
            // by reading the baud rate of the modem...
            return (0 == SetParam("BaudRate", Convert.ToString(AIec103FileDll.Iec103ModemGetBaudRate()))) ? true : false;
        } 
        #endregion member methods...

        #region feature access methods...
        [Browsable(false)]
		public int Response
		{
			get { return this.m_iResponse; }
			set { this.m_iResponse = value;}
		}

        public override Boolean IsNewlyEstablished
        {
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
            get
            {
                // Checked on every read, so the value returns to false as soon as this proxy stops
                // owning a live modem link.
                if (!IsModemConnectionEstablished())
                {
                    mIsNewlyEstablished = false;
                }
                return mIsNewlyEstablished;
            }
            [param: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
            set
            {
                mIsNewlyEstablished = value;
            }
        }

        public Iec103ModemConnectionProxy(DataModemConnection element): base(element)
        {
            // Writes a default password into the stored configuration when it is empty, then
            // attaches the association helper.
            if (string.IsNullOrEmpty(TypedData.Password)) TypedData.Password = "AAAA";
            this.AssociationHelper = new Iec103AssociationHelper(this);
        }

        public override int ProtocolType
        {
            get
            {
                return 3;
            }
        }

        //
        // Is modem connection already established ?? (i.e. branch is created with some other protocol but the same modem)
        //

        public override bool IsConnectionOpened
        {
            [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
            get
            {
                if (!IsModemConnectionEstablished())
                {
                    mIsConnectionOpened = false;
                }
                return mIsConnectionOpened;
            }
        }

        /// <summary>
        /// Steps run in a fixed order: modem, country code, area code, phone, code usage, response
        /// time, relay address, comm type. The first failure returns its ConnectionOpenError value
        /// and leaves earlier settings applied. An empty modem name returns
        /// ConnOpenModemNotConfigured, which Open and Dial each translate.
        /// </summary>
        public override int Setup()
        {
            // Setup modem

            // Name of the modem installed on this machine
            if (string.IsNullOrEmpty(TypedData.AvailableModem))
            {
                return (int)ConnectionOpenError.ConnOpenModemNotConfigured;
            }

            if (0 != SetParam("Modem", TypedData.AvailableModem))
            {
                return (int)ConnectionOpenError.ConnOpenSetModemNameFailed;
            }

            // Setup the modem's dialing properties

            // country code
            if (0 != SetParam("CountryCode", TypedData.CountryCode))
            {
                return (int)ConnectionOpenError.ConnOpenSetCountryCodeFailed;
            }

            // area code
            if (0 != SetParam("AreaCode", TypedData.AreaCode))
            {
                return (int)ConnectionOpenError.ConnOpenSetAreaCodeFailed;
            }

            // phone number
            if (0 != SetParam("PhoneNumber", TypedData.PhoneNumber))
            {
                return (int)ConnectionOpenError.ConnOpenSetPhoneNumberFailed;
            }

            // Use the country and area codes supplied in the modem dialog rather than the codes
            // specified in the user's TAPI location.
            bool useCountryAndAreaCode = TypedData.UseCountryAndAreaCode;
            if (0 != SetParam("UseCountryAndAreaCode", useCountryAndAreaCode.ToString()))
            {
                return (int)ConnectionOpenError.ConnOpenSetCountryAreaUseTAPIFailed;
            }

            int iResp_time = this.TypedData.Response;

            if (0 != SetParam("ResponseTime", iResp_time.ToString()))
            {
                return (int)ConnectionOpenError.ConnOpenSetInitialTimeoutFailed;
            }

            int iStationAddr = this.TypedData.Address;

            // A relay address failure is reported as ConnOpenSetResolutionFailed.
            if (0 != SetParam("RelayAddress", iStationAddr.ToString()))
            {
                return (int)ConnectionOpenError.ConnOpenSetResolutionFailed;
            }

            // Set connection type to Serial via Modem
            if (0 != SetConnectionType())
            {
                return (int)ConnectionOpenError.ConnOpenSetModemCommTypeFailed;
            }

            return 0;
        }

        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
        public override bool Open()
        {
            if (IsConnectionOpened)
            {
                return true;
            }

            int iRet = Setup();

            // Only this Setup failure is recorded in OpenConnectionResult. Every other failure
            // just returns false.
            if (iRet == (int) ConnectionOpenError.ConnOpenModemNotConfigured)
            {
                mOpenConnectionResult = OpenConnectionResultEnum.ModemNotDefined;
                return false;
            }

            if (iRet != 0)
            {
                return false;
            }

            // Dial runs Setup again before dialing, so on a fresh link the parameters are pushed
            // to the library twice.
            if (!IsModemConnectionEstablished())
            {
                if(Canceled)  return false;

                if (Dial() != 0)  return false;

            }

            if (!SetupModemBaudRate())
            {
                return false;
            }

            int error = 0;
            try
            {
                // Cancellation is checked once more right before the library open.
                if (Canceled) return false;
                error = AIec103FileDll.Iec103OpenConnection();
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException("Exception occured while opening the connection. ", exception);
                // The open flag is cleared when the library throws. A non-zero error code below
                // leaves it unchanged.
                mIsConnectionOpened = false;
                return false;
            }

            if (0 != error)
            {
                Debug.WriteLine("Iec103ModemConnectionProxy::Open(): Iec103OpenConnection() failed, error: " + error);

                return false;
            }
            
            mIsConnectionOpened = true;

            return true;
        }

        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
        public override bool Reopen()
        {
            // No separate reopen path: an open proxy returns true at once, and a dropped modem
            // link is redialed by Open.
            return this.Open();
        }


        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
        public override bool Close()
        {
            // The proxy is removed from the registry only when its modem link is down. A live link
            // stays registered, which HangUp relies on, since it hangs up only when its own
            // removal call returns 1.
            if (!IsModemConnectionEstablished())
            {
                RestrictedConnections.Instance.RemoveActiveModemConnection(this);
            }
            

            int error = 0;

            try
            {
                error = AIec103FileDll.Iec103CloseConnection();
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException("Exception occured while closing the connection. ", exception);
                mIsConnectionOpened = false;
                return false;
            }

            if (0 != error)
            {
                Debug.WriteLine("Iec103ModemConnectionProxy::Iec103CloseConnection() failed, error: " + error);
                
                return false;
            }


            mIsConnectionOpened = false;

            // Returns base.Close only after the library close has succeeded.
            return base.Close();
        }

        /// <summary>
        /// Returns 0 at once when this proxy already owns a live link. Setup errors collapse to two
        /// codes: ConnOpenDialModemNotConfigured for a missing modem and
        /// ConnOpenSetPortParameterFailed for anything else. Cancellation, an exception or a
        /// non-zero dial result gives ConnOpenDialFailed. On success the proxy is registered as the
        /// active modem connection and marked newly established.
        /// </summary>
        public override int Dial()
        {

            if (IsModemConnectionEstablished())
            {
                return 0;
            }

            int error = 0;

            // set up connection before dialing
            int iRet = Setup();

            if (iRet == (int)ConnectionOpenError.ConnOpenModemNotConfigured)
            {
                return (int)ConnectionOpenError.ConnOpenDialModemNotConfigured;
            }

            if (0 != iRet)
            {
                return (int)ConnectionOpenError.ConnOpenSetPortParameterFailed;
            }

            // open and dial
            try
            {
                if (Canceled) return (int)ConnectionOpenError.ConnOpenDialFailed;
                error = AIec103FileDll.Iec103ModemDial();
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException("Exception occured while trying to establish modem communication link. ", exception);
                return (int)ConnectionOpenError.ConnOpenDialFailed;
            }
            
            if (0 != error)
            {
                Debug.WriteLine("Iec103ModemConnectionProxy::Dial() failed, error: " + error);
                
                return (int)ConnectionOpenError.ConnOpenDialFailed;
            }

            RestrictedConnections.Instance.AddNewActiveModemConnection(this);
            IsNewlyEstablished = true;
            return 0;
        }

        // Attempts to hang up the modem connection that was previously established by the Dial or GetDialOut function
        public override int HangUp()
        {
            // Hangs up only when removal from the registry returns 1. Otherwise the library is not
            // called and ConnOpenDialFailed is returned.
            if (1 != RestrictedConnections.Instance.RemoveActiveModemConnection(this))
                return (int)ConnectionOpenError.ConnOpenDialFailed;

            return AIec103FileDll.Iec103ModemHangUp();
        }

        [return: global::System.Runtime.InteropServices.MarshalAsAttribute(global::System.Runtime.InteropServices.UnmanagedType.U1)]
        public override bool IsModemConnectionEstablished()
        {
            // When another proxy owns the active modem connection, this returns false even if the
            // modem itself is connected.
            if (this.Equals(RestrictedConnections.Instance.GetActiveModemConnection()))
            {
                return AIec103FileDll.Iec103ModemIsConnectionEstablished();
            }

            return false;
        }

        #endregion Feature methods...

        #region interface IModemConnectionAvailability implementation...

        public override OpenConnectionResultEnum OpenConnectionResult
        {
            get { return this.mOpenConnectionResult; }
        }

        #endregion

        /// <summary>
        /// GetModemsInstalled returns the TAPI modems installed on this machine,
        /// keyed by their device index.
        /// </summary>
        public unsafe static Dictionary<int, String> GetModemsInstalled()
        {
            int i;
            String modemName;
            int nrDevices;

            Dictionary<int, String> names = new Dictionary<int, String>();

            // Devices with an empty name are skipped, so the keys can have gaps. For example,
            // names at indexes 0 and 2 with index 1 empty give keys 0 and 2, the same indexes
            // SetParam passes to Iec103SetGlobalModem.
            nrDevices = AIec103FileDll.Iec103GetTAPIDevicesCount();

            for (i = 0; i < nrDevices; ++i)
            {
                //get the modem name
                modemName = new string(AIec103FileDll.Iec103ModemGetName(i));

                if (!string.IsNullOrEmpty(modemName))
                {
                    names.Add(i, modemName);
                }
            }

            return names;
        }
    }
}
