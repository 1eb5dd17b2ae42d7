/*
 * Drives a dial-up modem link to a relay over Courier. Setup copies the DataModemConnection
 * settings into two native global parameter tables, one in ACourierFileDll and one in
 * ACourierDNPDll. Dial asks the native layer to connect and registers this proxy as the active
 * modem connection in RestrictedConnections, and Open and Test are built on Setup and Dial. The
 * native link state is read only for the proxy currently registered as active, and the cached
 * opened and newly-established flags are cleared whenever that check fails. Close and HangUp undo
 * the registration, and a static helper lists the installed TAPI modems.
 */
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Data.Library.Device;

using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Modem connection proxy for Courier protocol.
    /// </summary>
    public class CourierModemConnectionProxy : ModemConnectionProxy
    {
        /// <summary>
        /// Results of setting up and running a modem link; SUCCESS is 0, each failure its own code.
        /// </summary>
        public enum MODEM_ERRORS
        {
            SUCCESS = 0,
            /// <summary>
            /// Values after SUCCESS are numbered implicitly from 1 in declaration order, so
            /// E_CURRENTLY_IN_USE is 20 and E_OPERATION_CANCELLED is 23. Setup, Test, Open and Dial
            /// compare against these numbers, and native return codes are compared with them too,
            /// so inserting or reordering members changes every later code.
            /// </summary>
            E_AVAILABLE_MODEM_IN_USE,
            E_CANT_SET_AREA_CODE_PARAM,
            E_CANT_SET_BUSY_COUNT_PARAM,
            E_CANT_SET_BUSY_HOLDOFF_PARAM,
            E_CANT_SET_COUNTRY_CODE_PARAM,
            E_CANT_SET_GLOBAL_TRANSMIT_TIME_PARAM,
            E_CANT_SET_LINE_ADDRESS_PARAM,
            E_CANT_SET_MODEM_NAME_PARAM,
            E_CANT_SET_NUMBER_TO_DIAL_PARAM,
            E_CANT_SET_PASSWORD_PARAM,
            E_CANT_SET_RELAY_ADDRESS_PARAM,
            E_CANT_SET_RESET_RESPONSE_TIME_PARAM,
            E_CANT_SET_RESPONSE_TIME_PARAM,
            E_CANT_SET_TRANSMIT_TIME_PARAM,
            E_CANT_SET_TRY_COUNT_PARAM,
            E_CANT_SET_USE_COUNTRY_AND_AREA_CODE_PARAM,
            E_CANT_SET_USE_ETHERNET_PARAM,
            E_CANT_SET_USE_MODEM_PARAM,
            E_COMMUNICATIONS_DISCONNECTED,
            E_CURRENTLY_IN_USE,
            E_HANGUP_UNREGISTERED_CONNECTION,
            E_NO_MODEM_IS_AVAILABLE,
            E_OPERATION_CANCELLED,
            E_SETUP_FAILED,
        }

        #region Private members
        private string m_strPassword;
        /// <summary>
        /// Backs IsNewlyEstablished. Dial sets it after a successful connect, and the getter clears
        /// it whenever the link is seen down.
        /// </summary>
        private bool mIsNewlyEstablished;

        /// <summary>
        /// The outcome reported through OpenConnectionResult. Only Open writes it, and only for the
        /// in-use case.
        /// </summary>
        protected OpenConnectionResultEnum mOpenConnectionResult;

        #region Courier global paramters setup helper functions
        /// <summary>
        /// Pins both strings and passes them as UTF-16 char pointers to the Courier library's
        /// global parameter table; under fixed, a null string becomes a null pointer. The native
        /// code is returned unchanged, with zero meaning the value was accepted. A non-zero code is
        /// only logged here, so each caller picks the MODEM_ERRORS value to report.
        /// </summary>
        protected int SetGlobalParamCourier(string strName, string strValue)
        {
            int iRetVal;

            unsafe
            {
                fixed (char* pstrName = strName, pstrValue = strValue)
                {
                    iRetVal = ACourierFileDll.CFWSetGlobalOnline(pstrName, pstrValue);
                }
            }

            Debug.Write("'CourierModemConnectionProxy:SetGlobalParamCourier':" + strName);
            Debug.WriteLine("'\t setting to: " + strValue);
            Debug.WriteLineIf(0 != iRetVal, "CourierModemConnectionProxy::SetParam(): error ocurred setting parameter" + " '" + strName + "' (" + strValue + ").");

            return iRetVal;
        }

        /// <summary>
        /// Has the same contract as SetGlobalParamCourier but targets the DNP library, which takes
        /// narrow strings. Each argument is copied into unmanaged memory in the ANSI code page, and
        /// a null argument stays a null pointer. Both buffers are freed right after the native
        /// call, so the library must not hold on to them; FreeHGlobal accepts the zero pointer left
        /// by a null argument.
        /// </summary>
        protected unsafe int SetGlobalParamDNP(string attr, string value)
        {
            int iRetVal;

            sbyte* pstrAttribute;
            sbyte* pstrValue;

            if (attr == null)
            {
                pstrAttribute = null;
            }
            else
            {
                pstrAttribute = (sbyte*)Marshal.StringToHGlobalAnsi(attr).ToPointer();
            }

            if (value == null)
            {
                pstrValue = null;
            }
            else
            {
                pstrValue = (sbyte*)Marshal.StringToHGlobalAnsi(value).ToPointer();
            }

            iRetVal = ACourierDNPDll.CourierDnpSetGlobalOnline(pstrAttribute, pstrValue);

            Marshal.FreeHGlobal(new IntPtr(pstrAttribute));
            Marshal.FreeHGlobal(new IntPtr(pstrValue));

            Debug.Write("'CourierModemConnectionProxy:CourierDnpSetGlobalOnline':" + attr);
            Debug.WriteLine("'\t setting to: " + value);
            Debug.WriteLineIf(0 != iRetVal, "CourierModemConnectionProxy::SetParam(): error ocurred setting parameter" + " '" + attr + "' (" + value + ").");

            return iRetVal;
        }

        /// <summary>
        /// Sends every modem setting to the Courier library in a fixed order and stops at the first
        /// rejected one. It returns the MODEM_ERRORS code for that setting, and the settings after
        /// it are not sent in that call; zero means all were accepted. An empty AvailableModem is
        /// refused with E_NO_MODEM_IS_AVAILABLE before anything is sent.
        /// </summary>
        protected int SetupParamsCourier()
        {
            // This constant is only compared with UseCountryAndAreaCode below, so true sends "1"
            // and false sends "0".
            const bool success = true; // = 1 = successful in c++
            string valuechar;
            int valueint;

            if (string.IsNullOrEmpty(((GenericElementProxy<DataModemConnection>)this).TypedData.AvailableModem))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_NO_MODEM_IS_AVAILABLE;
            }

            // UseModem is set to 1 and UseEthernet to 0 on every call, so the native layer is
            // switched to the modem path whatever was set before.
            if (0 != SetGlobalParamCourier("UseModem", "1"))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_USE_MODEM_PARAM;
            }
            // if arrive here then success
            if (0 != SetGlobalParamCourier("UseEthernet", "0"))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_USE_ETHERNET_PARAM;
            }

            // set it anyway, force it, dont make any decision here
            if (0 != SetGlobalParamCourier("ModemName", ((GenericElementProxy<DataModemConnection>)this).TypedData.AvailableModem))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_MODEM_NAME_PARAM;
            }

            if (0 != SetGlobalParamCourier("CountryCode", ((GenericElementProxy<DataModemConnection>)this).TypedData.CountryCode))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_COUNTRY_CODE_PARAM;
            }

            if (0 != SetGlobalParamCourier("AreaCode", ((GenericElementProxy<DataModemConnection>)this).TypedData.AreaCode))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_AREA_CODE_PARAM;
            }

            if (0 != SetGlobalParamCourier("NumberToDial", ((GenericElementProxy<DataModemConnection>)this).TypedData.PhoneNumber))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_NUMBER_TO_DIAL_PARAM;
            }

            // Numeric settings go out as the text of int.ToString(); for example, an Address of 5
            // is sent as "5".
            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.Address;
            valuechar = valueint.ToString();
            if ( 0 != SetGlobalParamCourier("RelayAddress", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_RELAY_ADDRESS_PARAM;
            }

            if (((GenericElementProxy<DataModemConnection>)this).TypedData.UseCountryAndAreaCode == success)
            {
                valuechar = "1";
            }
            else
            {
                valuechar = "0";
            }
            if ( 0 != SetGlobalParamCourier("UseCountryAndAreaCode", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_USE_COUNTRY_AND_AREA_CODE_PARAM;
            }

            if (0 != SetGlobalParamCourier("LineAddress", ((GenericElementProxy<DataModemConnection>)this).TypedData.LineAddress))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_LINE_ADDRESS_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.TryCount;
            valuechar = valueint.ToString();
            if ( 0 != SetGlobalParamCourier("TryCount", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_TRY_COUNT_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.BusyHoldoff;
            valuechar = valueint.ToString();
            if (0 != SetGlobalParamCourier("BusyHoldoff", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_BUSY_HOLDOFF_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.BusyCount;
            valuechar = valueint.ToString();
            if ( 0 != SetGlobalParamCourier("BusyCount", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_BUSY_COUNT_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.ResetResponse;
            valuechar = valueint.ToString();
            if (0 != SetGlobalParamCourier("ResetResponseTime", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_RESET_RESPONSE_TIME_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.Response;
            valuechar = valueint.ToString();
            if (0 != SetGlobalParamCourier("ResponseTime", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_RESPONSE_TIME_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.TransmitDelay;
            valuechar = valueint.ToString();
            if (0 != SetGlobalParamCourier("TransmitTime", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_TRANSMIT_TIME_PARAM;
            }

            // global transmit
            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.GlobalTransmit;
            valuechar = valueint.ToString();
            if (0 != SetGlobalParamCourier("GlobalTransmitTime", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_GLOBAL_TRANSMIT_TIME_PARAM;
            }
            // PASSWORD

            if (0 != SetGlobalParamCourier("Password", ((DataConnection)((GenericElementProxy<DataModemConnection>)this).TypedData).Password))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_PASSWORD_PARAM;
            }

            // if we arrive here was completed successfully
            return 0;
        }

        /// <summary>
        /// Mirrors SetupParamsCourier: it sends the same setting names in the same order with the
        /// same error codes, but through SetGlobalParamDNP to the DNP library. Setup always runs
        /// both, so a setting added to or removed from one list normally needs the same change in
        /// the other.
        /// </summary>
        protected int SetupParamsDNP()
        {
            const bool success = true; // = 1 = successful in c++
            string valuechar;
            int valueint;

            if (string.IsNullOrEmpty(((GenericElementProxy<DataModemConnection>)this).TypedData.AvailableModem))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_NO_MODEM_IS_AVAILABLE;
            }

            if (0 != SetGlobalParamDNP("UseModem", "1"))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_USE_MODEM_PARAM;
            }
            // if arrive here then success
            if (0 != SetGlobalParamDNP("UseEthernet", "0"))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_USE_ETHERNET_PARAM;
            }

            // set it anyway, force it, dont make any decision here
            if (0 != SetGlobalParamDNP("ModemName", ((GenericElementProxy<DataModemConnection>)this).TypedData.AvailableModem))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_MODEM_NAME_PARAM;
            }

            if (0 != SetGlobalParamDNP("CountryCode", ((GenericElementProxy<DataModemConnection>)this).TypedData.CountryCode))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_COUNTRY_CODE_PARAM;
            }

            if (0 != SetGlobalParamDNP("AreaCode", ((GenericElementProxy<DataModemConnection>)this).TypedData.AreaCode))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_AREA_CODE_PARAM;
            }

            if (0 != SetGlobalParamDNP("NumberToDial", ((GenericElementProxy<DataModemConnection>)this).TypedData.PhoneNumber))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_NUMBER_TO_DIAL_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.Address;
            valuechar = valueint.ToString();
            if ( 0 != SetGlobalParamDNP("RelayAddress", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_RELAY_ADDRESS_PARAM;
            }

            if (((GenericElementProxy<DataModemConnection>)this).TypedData.UseCountryAndAreaCode == success)
            {
                valuechar = "1";
            }
            else
            {
                valuechar = "0";
            }
            if ( 0 != SetGlobalParamDNP("UseCountryAndAreaCode", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_USE_COUNTRY_AND_AREA_CODE_PARAM;
            }

            if (0 != SetGlobalParamDNP("LineAddress", ((GenericElementProxy<DataModemConnection>)this).TypedData.LineAddress))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_LINE_ADDRESS_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.TryCount;
            valuechar = valueint.ToString();
            if ( 0 != SetGlobalParamDNP("TryCount", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_TRY_COUNT_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.BusyHoldoff;
            valuechar = valueint.ToString();
            if (0 != SetGlobalParamDNP("BusyHoldoff", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_BUSY_HOLDOFF_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.BusyCount;
            valuechar = valueint.ToString();
            if ( 0 != SetGlobalParamDNP("BusyCount", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_BUSY_COUNT_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.ResetResponse;
            valuechar = valueint.ToString();
            if (0 != SetGlobalParamDNP("ResetResponseTime", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_RESET_RESPONSE_TIME_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.Response;
            valuechar = valueint.ToString();
            if (0 != SetGlobalParamDNP("ResponseTime", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_RESPONSE_TIME_PARAM;
            }

            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.TransmitDelay;
            valuechar = valueint.ToString();
            if (0 != SetGlobalParamDNP("TransmitTime", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_TRANSMIT_TIME_PARAM;
            }

            // global transmit
            valueint = ((GenericElementProxy<DataModemConnection>)this).TypedData.GlobalTransmit;
            valuechar = valueint.ToString();
            if (0 != SetGlobalParamDNP("GlobalTransmitTime", valuechar))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_GLOBAL_TRANSMIT_TIME_PARAM;
            }
            // PASSWORD

            if (0 != SetGlobalParamDNP("Password", ((DataConnection)((GenericElementProxy<DataModemConnection>)this).TypedData).Password))
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CANT_SET_PASSWORD_PARAM;
            }

            // if we arrive here was completed successfully
            return 0;
        }

        #endregion

        #endregion

        #region Constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="T:CourierModemConnectionProxy"/> class.
        /// </summary>
        /// <param name="element">The element.</param>
        public CourierModemConnectionProxy(DataModemConnection element) : base(element)
        {
            // An empty password is replaced with "AAAA" in the underlying data element itself, not
            // in a local copy. The stored connection then carries that value, and Setup sends it
            // as the Password parameter.
            if (string.IsNullOrEmpty(((DataConnection)((GenericElementProxy<DataModemConnection>)this).TypedData).Password))
            {
                ((DataConnection)((GenericElementProxy<DataModemConnection>)this).TypedData).Password = "AAAA";
            }
            // The association helper is built with this proxy as its parent connection.
            this.AssociationHelper = new CourierAssociationHelper(this);
        }
        #endregion

        #region IConnectionProxy Members
        /// <summary>
        /// Gets the line address.
        /// </summary>
        [Melrovex.Globalization.GlobalizedDisplayName("LineAddress")]
        [Melrovex.Globalization.GlobalizedCategory("GeneralInformation")]
        [Melrovex.Globalization.GlobalizedDescription("LineAddress")]
        public string SCLineAddress {
            get {
                // This is a read-only view of the element's LineAddress, shown with globalized
                // display attributes. The value sent to the native layer comes from the same field
                // in both SetupParams methods.
                return ((GenericElementProxy<DataModemConnection>)this).TypedData.LineAddress;
            }
        }

        /// <summary>
        /// Gets the result of the open connection attempt.
        /// </summary>
        public override OpenConnectionResultEnum OpenConnectionResult
        {
            get
            {
                // Only Open writes this value, and only with PortIsOpen when Setup returns
                // E_CURRENTLY_IN_USE; any other outcome leaves the previous value in place.
                return this.mOpenConnectionResult;
            }
        }

        /// <summary>
        /// Gets the type of the protocol.
        /// </summary>
        public override int ProtocolType
        {
            get
            {
                return (int)Studio.Data.Model.ProtocolTypeEnum.Courier;
            }
        }

        /// <summary>
        /// Gets a value indicating whether connection is opened.
        /// </summary>
        public override bool IsConnectionOpened
        {
            get
            {
                // The cached flag is cleared as soon as no link is established, for example when
                // another proxy is the active modem connection. It then stays false until Open
                // sets it again.
                if (!this.IsModemConnectionEstablished()) {
                    this.mIsConnectionOpened = false;
                }

                return this.mIsConnectionOpened;
            }
        }

        /// <summary>
        /// Tests existing Courier communications link connectivity with the relay.
        /// </summary>
        /// <returns></returns>
        public override bool Test()
        {
            int		iRetVal = (int)CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS;

            // Starts pessimistic: every early return below leaves CommunicationsFailure, except
            // the in-use case, which reports ResourceInUse.
            mTestConnectionResult = TestConnectionResultEnum.TestConnectionResultCommunicationsFailure;

            // Setup runs on every test, so the current element settings reach both native
            // libraries before any dialing.
            if ((iRetVal = Setup()) == (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CURRENTLY_IN_USE)
            {
                mTestConnectionResult = TestConnectionResultEnum.TestConnectionResultResourceInUse;
                return false;
            }

            if (iRetVal != (int)CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS)
            {
                return false;
            }

            // Open runs Setup again and dials when needed, so on a fresh proxy the settings are
            // sent twice before the link check below.
            if (!IsConnectionOpened)
            {
                if (!Open())
                {
                    return false;
                }
            }

            // Reached with the connection already flagged open; if the link is not up for this
            // proxy, it dials again, giving up first if a cancel was requested.
            if (!IsModemConnectionEstablished())
            {
                if (Canceled)
                {
                    return false;
                }

                // A failed dial is not recorded separately, so the test result stays
                // CommunicationsFailure.
                if (Dial() != (int)CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS)
                {
                    return false;
                }
            }

            // Set before the online-info read, so a failed or cancelled read still leaves
            // ConnectionEstablished even though Test returns false.
            mTestConnectionResult = TestConnectionResultEnum.TestConnectionResultConnectionEstablished;

            try
            {
                if (Canceled)
                {
                    return false;
                }
                else
                {
                    // Reading the relay's online information is the actual check that the relay
                    // answers. Its native return code is compared with MODEM_ERRORS values.
                    iRetVal = ACourierFileDll.CFWReadOnlineInfo();
                }
            }
            catch (Exception ex)
            {
                Studio.Logger.EventLogger.Instance.WriteException("Exception occured while testing the connection. ", ex);
                return false;
            }

            if (iRetVal != (int) CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS)
            {
                // Cancelled
                if ((int)CourierModemConnectionProxy.MODEM_ERRORS.E_OPERATION_CANCELLED == iRetVal)
                {
                    // A native result equal to E_OPERATION_CANCELLED (23) is turned into a
                    // Cancel() call on this proxy.
                    Cancel();
                }
                System.Diagnostics.Debug.WriteLine("CourierModemConnectionProxy::Test(): Iec103CheckConnection() failed, error: " + iRetVal);

                return false;
            }
            return true;
        }

        /// <summary>
        /// Initialize, restart, or create the communications link.
        /// </summary>
        /// <returns>
        /// Setup Status codes:
        /// <code>SUCCESS               (0)</code>
        /// otherwise the Courier setup result times eight plus the DNP setup result.
        /// </returns>
        public override int Setup()
        {
            // Runs both parameter setups every time and folds their codes into one number: the
            // Courier result times eight plus the DNP result. Both codes are zero or positive, so
            // the sum is SUCCESS only when both setups succeeded. For example, with no modem
            // selected both return E_NO_MODEM_IS_AVAILABLE (22), giving 22 * 8 + 22 = 198. Callers
            // compare the sum directly with single MODEM_ERRORS values.
            return SetupParamsCourier() * 8 + SetupParamsDNP();
        }

        /// <summary>
        /// Opens a connection to the Courier target relay (slave) for communications.
        /// This is usually called after the modem dials and establishes the communications
        /// path to the slave by having both modems connected to each other.
        /// The parameters passed (address, username and password) must match
        /// that of the target slave relay selected for
        /// communications.
        /// </summary>
        /// <returns>true if success, false otherwise</returns>
        public override bool Open()
        {
            int iRetVal;

            // An open connection returns at once with no Setup or dial. IsConnectionOpened
            // re-checks the link first, so a dropped link falls through to a full open.
            if (IsConnectionOpened)
            {
                return true;
            }

            // A combined Setup value equal to E_CURRENTLY_IN_USE is reported as PortIsOpen. Any
            // other non-zero value fails without touching OpenConnectionResult.
            if ((iRetVal = Setup()) == (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CURRENTLY_IN_USE)
            {
                mOpenConnectionResult = OpenConnectionResultEnum.PortIsOpen;
                return false;
            }

            if (iRetVal != (int)CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS)
            {
                return false;
            }

            if (!IsModemConnectionEstablished())
            {
                if (Canceled)
                {
                    return false;
                }

                if (Dial() != (int)CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS)
                {
                    return false;
                }
            }

            // The opened flag is set only once the link is up, either already or through a fresh
            // Dial, which has registered this proxy as the active modem connection.
            mIsConnectionOpened = true;

            return true;
        }

        /// <summary>
        /// Reconnects to the Courier target relay (slave) for communications.
        /// This is usually called when it is ok to reconnect with the target slave,
        /// and instead of returning an error, such as attempting to reconnect when
        /// connectivity already exists with the slave.
        /// With some protocols, attempting to reconnect to the slave while a connection
        /// already exists will cause the system to crash. With Courier, attempting
        /// to reconnect to the slave while connectivity already exists will just return
        /// success.
        /// </summary>
        /// <returns>true if success, false otherwise</returns>
        public override bool Reopen()
        {
            // Delegates to Open, which returns true at once while the connection is flagged open
            // and the link is up. Otherwise it runs the full Setup and dial path.
            return Open();
        }

        /// <summary>
        /// Closes existing connection.
        /// </summary>
        /// <returns>true if success, false otherwise</returns>
        public override bool Close()
        {
            // The active-connection registration is dropped here only when no link is up. With a
            // live link it stays in place, and HangUp disconnects only when removing that
            // registration returns 1.
            if (!IsModemConnectionEstablished())
            {
                RestrictedConnections.Instance.RemoveActiveModemConnection(this);
            }
            // Cleared before base.Close runs, so the flag is false whatever the base returns.
            mIsConnectionOpened = false;

            return base.Close();
        }

        /// <summary>
        /// Dials the target relay for communications.
        /// </summary>
        /// <returns></returns>
        public override int Dial()
        {
            // An existing link is reused as is, without sending the settings again.
            if ( IsModemConnectionEstablished() )
            {
                // it has already made the connection
                return (int) CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS;
            }

            int iRetVal = (int)CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS;
            int dialResult = (int)CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS;

            // Setup's in-use value is reported as E_AVAILABLE_MODEM_IN_USE, and every other
            // failure collapses to E_SETUP_FAILED, so the code of the individual parameter is not
            // passed on.
            if ((iRetVal = Setup()) == (int)CourierModemConnectionProxy.MODEM_ERRORS.E_CURRENTLY_IN_USE)
            {
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_AVAILABLE_MODEM_IN_USE;
            }

            if ( iRetVal != (int) CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS)
            {
                return (int) CourierModemConnectionProxy.MODEM_ERRORS.E_SETUP_FAILED;
            }

            try
            {
                //Dial takes a really long time to complete,
                //so check for cancel request first before call
                if (Canceled)
                {
                    // Checked just before the connect call; once that call starts, nothing here
                    // interrupts it.
                    return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_OPERATION_CANCELLED;
                }
                else
                {
                    dialResult = ACourierFileDll.CourierRequestConnect();
                }
            }
            catch (Exception ex)
            {
                Studio.Logger.EventLogger.Instance.WriteException("Exception occured while trying to establish modem communication link. ", ex);
                return (int) CourierModemConnectionProxy.MODEM_ERRORS.E_COMMUNICATIONS_DISCONNECTED;
            }

            // Any non-zero native result, like an exception above, is reported as
            // E_COMMUNICATIONS_DISCONNECTED; the native code itself appears only in the debug
            // output.
            if ( dialResult != (int) CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS)
            {
                System.Diagnostics.Debug.WriteLine("CourierModemConnectionProxy::Dial() failed, error: " + dialResult);
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_COMMUNICATIONS_DISCONNECTED;
            }

            // Registering this proxy as the active modem connection is what lets
            // IsModemConnectionEstablished consult the native link state for it. Without the
            // registration, that check returns false for this proxy.
            RestrictedConnections.Instance.AddNewActiveModemConnection(this);
            // Marks the link as new; the getter clears the mark the next time it sees the link
            // down.
            IsNewlyEstablished = true;

            return (int) CourierModemConnectionProxy.MODEM_ERRORS.SUCCESS;
        }

        /// <summary>
        /// Hangs up the modem if it is connected.
        /// </summary>
        /// <returns></returns>
        public override int HangUp()
        {
            // we protect ourselves from ever trying to hang up
            // if more than one thread is needing to hang up the modem.
            if (RestrictedConnections.Instance.RemoveActiveModemConnection(this) != 1)
            {
                // Returned without calling the native layer when removing this proxy from
                // RestrictedConnections does not return 1.
                return (int)CourierModemConnectionProxy.MODEM_ERRORS.E_HANGUP_UNREGISTERED_CONNECTION;
            }
            // The native disconnect code is returned as is, not mapped to MODEM_ERRORS.
            return ACourierFileDll.CourierRequestDisconnect();
        }

        /// <summary>
        /// Determine if the modem is online and connected to the relay
        /// </summary>
        /// <returns>Boolean value</returns>
        public override bool IsModemConnectionEstablished()
        {
            // only the active modem connection can be established.
            if (this.Equals(RestrictedConnections.Instance.GetActiveModemConnection()))
            {
                // So we check if the link OR modem connection is alive.
                return (ACourierFileDll.CFWModemIsConnectionEstablished());
            }
            // Any proxy other than the registered active one reports no link without calling the
            // native layer. The native call takes no connection argument, so only the registered
            // proxy reads it.
            return false;
        }

        /// <summary>
        /// Gets a value indicating whether this instance is newly established.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance is newly established; otherwise, <c>false</c>.
        /// </value>
        public override bool IsNewlyEstablished
        {
            get
            {
                // A dropped link, or another proxy becoming active, resets the flag, so true is
                // seen only while the link is still up for this proxy.
                if (!this.IsModemConnectionEstablished())
                {
                    this.mIsNewlyEstablished = false;
                }

                return this.mIsNewlyEstablished;
            }
            set
            {
                this.mIsNewlyEstablished = value;
            }
        }
        #endregion


        /// <summary>
        /// Enumerates the Windows modems installed.
        /// </summary>
        /// <returns></returns>
        public static unsafe System.Collections.Generic.Dictionary<int, string> GetModemsInstalled() {

            int index;
            int modemCount;
            string modemName;
            System.Collections.Generic.Dictionary<int, string> retVal = new System.Collections.Generic.Dictionary<int, string>();

            // The count bounds the index range passed to CFWModemGetName below.
            modemCount = ACourierFileDll.CFWGetTAPIDevicesCount();
            System.Diagnostics.Debug.WriteLine("'ACourierFileDll::CFWGetTAPIDevicesCount retuns':" + modemCount.ToString());

            for (index = 0; index < modemCount; index++) {

                modemName = new string(ACourierFileDll.CFWModemGetName(index));

                // Indices with an empty name are skipped, so the keys keep the TAPI index and may
                // have gaps. With three devices and an empty name at index 1, for example, the
                // result holds keys 0 and 2.
                if (!string.IsNullOrEmpty(modemName)) {
                    retVal.Add(index, modemName);
                }
            }

            return retVal;
        }
    } // class CourierModemConnectionProxy
} // namespace Studio.Data.Driver.Courier
