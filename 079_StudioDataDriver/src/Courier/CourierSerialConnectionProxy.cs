/*
 * Configures and drives a serial link to a device through two native layers, one reached through
 * ACourierFileDll and one through ACourierDNPDll. Setup pushes the connection settings from
 * TypedData into both layers as named global parameters, one call per setting, and each sequence
 * stops at its first failure. Open applies those settings and asks ACourierFileDll to connect,
 * recording the outcome in mIsConnectionOpened; Close disconnects and clears that flag. Test and
 * IsReadOnly open the link only when it is not already open and close it again before returning. A
 * connection the caller opened is therefore left open.
 */
using System;
using System.Runtime.InteropServices;
using System.Diagnostics;

using Studio.Globalization;
using Studio.Logger;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;


namespace Studio.Data.Driver.Courier
{
	public class CourierSerialConnectionProxy : SerialConnectionProxy
	{
        /// <summary>
        /// Results of setting a serial (or parallel) port parameter.
        /// </summary>
        public enum SERIALPORT_CONNECTION_ERRORS
        {
            SUCCESS = 0,
            /// <summary>
            /// E_FAIL takes the value 1 from implicit enum numbering.
            /// </summary>
            E_FAIL
        }

		public CourierSerialConnectionProxy(DataSerialConnection element)
			: base(element)
		{
			// At construction an empty stored password is replaced by a fixed default, so the
			// Password parameter later sent to both layers is not empty at that point.
			if (string.IsNullOrEmpty(TypedData.Password))
			{
				TypedData.Password = "AAAA";
			}
			AssociationHelper = new CourierAssociationHelper(this);
			mIsConnectionOpened = false;
		}

		/// <summary>
		/// Converts name and value to wide strings for ACourierFileDll.CFWSetGlobalOnline and frees
		/// both buffers. Any non-zero native status becomes -1, after that status and
		/// CFWGetLastError's text are written to the debug output.
		/// </summary>
		protected unsafe Int32 SetGlobalParamCourier(String strName, String strValue)
		{
			Int32 num;
			char* sName = Module1.ToWideString(strName);
			char* sValue = Module1.ToWideString(strValue);
			num = ACourierFileDll.CFWSetGlobalOnline(sName, sValue);
			Module1.FreeString(sName);
			Module1.FreeString(sValue);
			// The password value is masked as **** in the debug trace; every other parameter is
			// logged in clear.
			String strLoggedValue = (strName == "Password") ? "****" : strValue;
			Debug.WriteLine("CourierSerialConnectionProxy::Setup::SET '" + strName + "' = " + strLoggedValue);
			if (0 != num)
			{
				Int32 lastError = num;
				Debug.WriteLine("CourierSerialConnectionProxy::SetParam(): CFWSetGlobalOnline() failed. Error: " + lastError.ToString());
				Debug.WriteLine(new string(ACourierFileDll.CFWGetLastError()));
				return -1;
			}
			return 0;
		}

		/// <summary>
		/// DNP counterpart of SetGlobalParamCourier using ANSI strings. A null attribute or value
		/// is passed as a null pointer, and the native status is returned as is. If the call
		/// throws, the exception goes to the debug output and the result stays at its initial -1.
		/// </summary>
		protected unsafe Int32 SetGlobalParamDNP(String attr, String value)
		{
			Int32 result = -1;
			sbyte* szAttr;
			if (attr == null)
			{
				szAttr = null;
			}
			else
			{
				szAttr = Module1.ToAnsiString(attr);
			}
			sbyte* szValue;
			if (value == null)
			{
				szValue = null;
			}
			else
			{
				szValue = Module1.ToAnsiString(value);
			}
			try
			{
				result = ACourierDNPDll.CourierDnpSetGlobalOnline(szAttr, szValue);
			}
			catch (Exception ex)
			{
				Debug.WriteLine(ex.ToString(), "Error");
			}
			finally
			{
				Module1.FreeString(szAttr);
				Module1.FreeString(szValue);
			}
			return result;
		}

		/// <summary>
		/// Sends the Courier settings in a fixed order and stops at the first one the layer
		/// rejects. The returned code names the failing step: -100 for IsFrontPort, then -1 for
		/// BaudRate up to -16 for UseEthernet. For example, a rejected COMPort returns -2 and none
		/// of the later settings are sent.
		/// </summary>
		protected Int32 SetupParamsCourier()
		{
			Int32 isFrontPortAsInt;
			if (!IsPortFront)
			{
				isFrontPortAsInt = 0;
			}
			else
			{
				isFrontPortAsInt = 1;
			}
			if (0 != SetGlobalParamCourier("IsFrontPort", isFrontPortAsInt.ToString()))
			{
				return -100;
			}
			Int32 baudRate = TypedData.BaudRate;
			if (0 != SetGlobalParamCourier("BaudRate", baudRate.ToString()))
			{
				return -1;
			}
			if (0 != SetGlobalParamCourier("COMPort", TypedData.Port))
			{
				return -2;
			}
			Int32 dataLen = TypedData.DataLen;
			if (0 != SetGlobalParamCourier("DataLength", dataLen.ToString()))
			{
				return -3;
			}
			Int32 parity = TypedData.Parity;
			if (0 != SetGlobalParamCourier("Parity", parity.ToString()))
			{
				return -4;
			}
			if (0 != SetGlobalParamCourier("Password", TypedData.Password))
			{
				return -5;
			}
			Int32 address = TypedData.Address;
			if (0 != SetGlobalParamCourier("RelayAddress", address.ToString()))
			{
				return -6;
			}
			Int32 busyCount = TypedData.BusyCount;
			if (0 != SetGlobalParamCourier("BusyCount", busyCount.ToString()))
			{
				return -7;
			}
			Int32 busyHoldoff = TypedData.BusyHoldoff;
			if (0 != SetGlobalParamCourier("BusyHoldoff", busyHoldoff.ToString()))
			{
				return -8;
			}
			Int32 globalTransmit = (TypedData as DataSerialConnection).GlobalTransmit;
			if (0 != SetGlobalParamCourier("GlobalTransmitTime", globalTransmit.ToString()))
			{
				return -9;
			}
			Int32 deviceAddress = (TypedData as DataSerialConnection).ResetResponse;
			if (0 != SetGlobalParamCourier("ResetResponseTime", deviceAddress.ToString()))
			{
				return -11;
			}
			Int32 response = TypedData.Response;
			if (0 != SetGlobalParamCourier("ResponseTime", response.ToString()))
			{
				return -12;
			}
			Int32 transmit = TypedData.TransmitDelay;
			if (0 != SetGlobalParamCourier("TransmitTime", transmit.ToString()))
			{
				return -13;
			}
			Int32 tryCount = TypedData.TryCount;
			if (0 != SetGlobalParamCourier("TryCount", tryCount.ToString()))
			{
				return -14;
			}
			// Modem and Ethernet use are always switched off for this serial proxy.
			if (0 != SetGlobalParamCourier("UseModem", "0"))
			{
				return -15;
			}
			if (0 != SetGlobalParamCourier("UseEthernet", "0"))
			{
				return -16;
			}
			return 0;
		}

		/// <summary>
		/// Same pattern as SetupParamsCourier for the DNP layer, with its own order and codes: -100
		/// for IsFrontPort, then -1 for LineAddress up to -16 for UseEthernet. For example, a
		/// rejected Parity returns -4 and stops the sequence.
		/// </summary>
		protected Int32 SetupParamsDNP()
		{
			Int32 isFrontPortAsInt;
			if (!IsPortFront)
			{
				isFrontPortAsInt = 0;
			}
			else
			{
				isFrontPortAsInt = 1;
			}
			if (0 != SetGlobalParamDNP("IsFrontPort", isFrontPortAsInt.ToString()))
			{
				return -100;
			}
			Int32 lineAddress = TypedData.Address;
			if (0 != SetGlobalParamDNP("LineAddress", lineAddress.ToString()))
			{
				return -1;
			}
			if (0 != SetGlobalParamDNP("COMPort", TypedData.Port))
			{
				return -2;
			}
			Int32 baudRate = TypedData.BaudRate;
			if (0 != SetGlobalParamDNP("BaudRate", baudRate.ToString()))
			{
				return -3;
			}
			Int32 parity = TypedData.Parity;
			if (0 != SetGlobalParamDNP("Parity", parity.ToString()))
			{
				return -4;
			}
			Int32 busyCount = TypedData.BusyCount;
			if (0 != SetGlobalParamDNP("BusyCount", busyCount.ToString()))
			{
				return -5;
			}
			Int32 busyHoldoff = TypedData.BusyHoldoff;
			if (0 != SetGlobalParamDNP("BusyHoldoff", busyHoldoff.ToString()))
			{
				return -6;
			}
			Int32 globalTransmit = (TypedData as DataSerialConnection).GlobalTransmit;
			if (0 != SetGlobalParamDNP("GlobalTransmitTime", globalTransmit.ToString()))
			{
				return -7;
			}
			Int32 deviceAddress = (TypedData as DataSerialConnection).ResetResponse;
			if (0 != SetGlobalParamDNP("ResetResponseTime", deviceAddress.ToString()))
			{
				return -8;
			}
			Int32 response = TypedData.Response;
			if (0 != SetGlobalParamDNP("ResponseTime", response.ToString()))
			{
				return -9;
			}
			Int32 transmit = TypedData.TransmitDelay;
			if (0 != SetGlobalParamDNP("TransmitTime", transmit.ToString()))
			{
				return -10;
			}
			Int32 tryCount = TypedData.TryCount;
			if (0 != SetGlobalParamDNP("TryCount", tryCount.ToString()))
			{
				return -11;
			}
			// RelayAddress comes from TypedData.Address, the same value already sent as
			// LineAddress.
			Int32 relayAdress = TypedData.Address;
			if (0 != SetGlobalParamDNP("RelayAddress", relayAdress.ToString()))
			{
				return -12;
			}
			if (0 != SetGlobalParamDNP("Password", TypedData.Password))
			{
				return -13;
			}
			if (0 != SetGlobalParamDNP("UseModem", "0"))
			{
				return -15;
			}
			if (0 != SetGlobalParamDNP("UseEthernet", "0"))
			{
				return -16;
			}
			return 0;
		}

		#region Base overrides

		private string m_strPassword = null;

		public override Int32 ProtocolType
		{
			get
			{
				return 1;
			}
		}

		/// <summary>
		/// Returns true only when the link is open and CFWReadOnlineInfo returns 0.
		/// mTestConnectionResult is reset to AllOk and gains ConnectionOk once the link is found
		/// open.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override unsafe Boolean Test()
		{
			bool result = true;
			if (Canceled)
			{
				Debug.WriteLine("CourierSerialConnectionProxy::Test(): Operation cancelled;");
				return false;
			}
			// Remembered so that each exit path closes the link only if this method opened it.
			bool bAlreadyOpen = IsConnectionOpened;
			if (!bAlreadyOpen)
			{
				if (0 != Setup())
				{
					Debug.WriteLine("CourierSerialConnectionProxy::Test(): Setup() failed;");
					return false;
				}
				// result is still true here, so this branch runs when Open returns false.
				if (result != Open())
				{
					Debug.WriteLine("CourierSerialConnectionProxy::Test(): Open() failed;");
					return false;
				}
			}
			mTestConnectionResult = TestConnectionResultEnum.AllOk;
			if (!IsConnectionOpened)
			{
				if (!bAlreadyOpen)
				{
					Close();
				}
				return false;
			}
			mTestConnectionResult |= TestConnectionResultEnum.ConnectionOk;
			int retVal = -1;
			try
			{
				// Cancellation is checked again just before the device query; a cancel that
				// arrives during setup or open still closes a link opened here.
				if (Canceled)
				{
					if (!bAlreadyOpen)
					{
						Close();
					}
					return false;
				}
				retVal = ACourierFileDll.CFWReadOnlineInfo();
			}
			catch (Exception ex)
			{
				if (!bAlreadyOpen)
				{
					Close();
				}
				Debug.WriteLine("CourierSerialConnectionProxy::TestConnection(): CFWReadOnlineInfo() failed. Exception occured.");
				Debug.WriteLine(ex.Message);
				return false;
			}
			if (0 != retVal)
			{
				if (!bAlreadyOpen)
				{
					Close();
				}
				// Only the status -111 also calls Cancel(). Every non-zero status returns false
				// after logging CFWGetLastError's text.
				if (-111 == retVal)
				{
					Cancel();
				}
				Debug.WriteLine("CourierSerialConnectionProxy::TestConnection(): ACourierFileDll::CFWReadOnlineInfo() failed.");
				Debug.WriteLine(new string(ACourierFileDll.CFWGetLastError()));
				return false;
			}
			if (!bAlreadyOpen)
			{
				Close();
			}
			return true;
		}

		/// <summary>
		/// Opens the link if needed, the same way Test does, and reads the read-only flag from
		/// CFWGetReadOnlyMode, clearing the Courier error list afterwards. Cancellation, a failed
		/// setup or open, and an exception all return false, the same value as a writable device.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override Boolean IsReadOnly()
		{
			bool lTestResult = true;
			if (Canceled)
			{
				Debug.WriteLine("CourierSerialConnectionProxy::IsReadOnly(): Operation canceled");
				return false;
			}
			bool bAlreadyOpen = IsConnectionOpened;
			if (!bAlreadyOpen)
			{
				if (0 != Setup())
				{
					Debug.WriteLine("CourierSerialConnectionProxy::IsReadOnly(): Setup() failed");
					return false;
				}
				if (lTestResult != Open())
				{
					Debug.WriteLine("CourierSerialConnectionProxy::IsReadOnly(): Open() failed");
					return false;
				}
			}
			if (!IsConnectionOpened)
			{
				if (!bAlreadyOpen)
				{
					Close();
				}
				return false;
			}
			bool readOnly = false;
			try
			{
				readOnly = ACourierFileDll.CFWGetReadOnlyMode() != 0;
				ACourierFileDll.CourierErrorListClear();
			}
			catch (Exception ex)
			{
				if (!bAlreadyOpen)
				{
					Close();
				}
				Debug.WriteLine("CourierSerialConnectionProxy::IsReadOnly(): CFWGetReadOnlyMode() failed");
				Debug.WriteLine(ex.Message);
				return false;
			}
			if (!bAlreadyOpen)
			{
				Close();
			}
			return readOnly;
		}

		/// <summary>
		/// Combines both codes into one: the Courier code is shifted left by three bits and the DNP
		/// code is added. Both are 0 or negative, so the sum is 0 only when both succeed. For
		/// example, Courier -2 and DNP -3 give -16 + -3 = -19. Both sequences always run, even when
		/// the first fails.
		/// </summary>
		public override Int32 Setup()
		{
			return (SetupParamsCourier() << 3) + SetupParamsDNP();
		}

		/// <summary>
		/// Returns at once when already open. Otherwise base.Test() must pass before the settings
		/// are applied again and CourierRequestConnect is called. A non-zero connect status adds
		/// ErrorOpeningPort to mTestConnectionResult.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override Boolean Open()
		{
			if (true == IsConnectionOpened)
			{
				return true;
			}
			if (!base.Test())
			{
				return false;
			}
			Setup();
			if (0 == ACourierFileDll.CourierRequestConnect())
			{
				mIsConnectionOpened = true;
				return true;
			}
			mTestConnectionResult |= TestConnectionResultEnum.ErrorOpeningPort;
			mIsConnectionOpened = false;
			return false;
		}

		/// <summary>
		/// Performs no action and reports success.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override Boolean Reopen()
		{
			return true;
		}

		/// <summary>
		/// When CourierRequestDisconnect returns non-zero, returns false at once and leaves
		/// mIsConnectionOpened and the base class untouched. Otherwise it clears the flag and
		/// returns the base Close result.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		public override Boolean Close()
		{
			if (0 != ACourierFileDll.CourierRequestDisconnect())
			{
				return false;
			}
			mIsConnectionOpened = false;
			return base.Close();
		}

		#endregion
	}
}
