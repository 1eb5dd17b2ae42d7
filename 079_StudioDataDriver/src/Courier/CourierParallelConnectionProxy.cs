/*
 * Configures a parallel-port link to a relay over Courier. Setup sends the element's port number
 * and timeout as LPTPort and LPTTimeout to the ACourierMTEDll global parameter table through
 * SetParam, stopping at the first failure. Status codes are borrowed from
 * CourierSerialConnectionProxy.SERIALPORT_CONNECTION_ERRORS. The constructor fills in a default
 * password, and Test reports success without contacting the relay.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;

using Studio.Data.Library;

using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library.Device.Connection;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Parallel connection proxy for Courier protocol.
    /// </summary>
    public class CourierParallelConnectionProxy : ParallelConnectionProxy
    {
        #region Private members
        private string m_strPassword;

        #region support functions
        /// <summary>
        /// Copies both strings into unmanaged memory in the ANSI code page, with null staying a
        /// null pointer, passes them to the MTE library and frees both buffers right after the
        /// call. Any non-zero native code is logged and collapsed to E_FAIL, so callers see only
        /// success or failure.
        /// </summary>
        protected int SetParam(string strName, string strValue)
        {
            int iRetVal;

            unsafe
            {
                sbyte* pstrName;
                sbyte* pstrValue;

                if (strName == null)
                {
                    pstrName = null;
                }
                else
                {
                    pstrName = (sbyte*)Marshal.StringToHGlobalAnsi(strName).ToPointer();
                }

                if (strValue == null)
                {
                    pstrValue = null;
                }
                else
                {
                    pstrValue = (sbyte*)Marshal.StringToHGlobalAnsi(strValue).ToPointer();
                }

                iRetVal = ACourierMTEDll.CourierMTESetGlobalOnline(pstrName, pstrValue);

                Marshal.FreeHGlobal(new IntPtr(pstrName));
                Marshal.FreeHGlobal(new IntPtr(pstrValue));

                Debug.Write(" CourierParallelConnectionProxy: Setup param.: '" + strName);
                Debug.WriteLine("'\t setting to: " + strValue);

                if ( 0 != iRetVal)
                {
                    Debug.WriteLine("CourierParallelConnectionProxy::SetParam(): SetGlobalOnline() failed. Error: " + iRetVal);
                    return (int) CourierSerialConnectionProxy.SERIALPORT_CONNECTION_ERRORS.E_FAIL;
                }
            }

            return (int) CourierSerialConnectionProxy.SERIALPORT_CONNECTION_ERRORS.SUCCESS;
        }
        #endregion

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="T:CourierParallelConnectionProxy"/> class.
        /// </summary>
        /// <param name="element">The element.</param>
        public CourierParallelConnectionProxy(DataParallelConnection element)
            : base(element)
        {
            // An empty password is replaced with "AAAA" in the data element itself when the proxy
            // is built.
            if (string.IsNullOrEmpty(((GenericElementProxy<DataParallelConnection>)this).TypedData.Password))
            {
                ((GenericElementProxy<DataParallelConnection>)this).TypedData.Password = "AAAA";
            }
        }
        #endregion

        #region IConnectionProxy Members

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
        /// Tests existing Courier communications link connectivity with the relay.
        /// </summary>
        /// <returns></returns>
        public override bool Test()
        {
            // Always returns true; no native call checks a parallel link.
            return true;
        }

        /// <summary>
        /// Initialize, restart, or create the communications link.
        /// </summary>
        /// <returns>
        /// Setup Status codes:
        /// <code>SUCCESS               (0)</code>
        /// <code>E_FAIL    </code>
        /// </returns>
        public override int Setup()
        {
            int pport = ((GenericElementProxy<DataParallelConnection>)this).TypedData.Port;
            // The port and timeout are sent as decimal text. If LPTPort is rejected, LPTTimeout is
            // not sent in that call.
            if (SetParam("LPTPort", pport.ToString()) != (int)CourierSerialConnectionProxy.SERIALPORT_CONNECTION_ERRORS.SUCCESS)
            {
                return (int)CourierSerialConnectionProxy.SERIALPORT_CONNECTION_ERRORS.E_FAIL;
            }

            int ptimeout = ((GenericElementProxy<DataParallelConnection>)this).TypedData.Timeout;
            if (SetParam("LPTTimeout", ptimeout.ToString()) != (int)CourierSerialConnectionProxy.SERIALPORT_CONNECTION_ERRORS.SUCCESS)
            {
                return (int) CourierSerialConnectionProxy.SERIALPORT_CONNECTION_ERRORS.E_FAIL;
            }

            return (int) CourierSerialConnectionProxy.SERIALPORT_CONNECTION_ERRORS.SUCCESS;
        }

        #endregion
    }
}
