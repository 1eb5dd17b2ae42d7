using System;
using System.Diagnostics;
using Studio.Data.Driver.IEC103DllWrapper;

namespace Studio.Data.Driver.Iec103
{
	/// <summary>
	/// The serial port parameters handed to the bridge, and the closing of the link.
	/// </summary>
	public partial class Iec103SerialConnectionProxy
	{
		/// <summary>
		/// Sets one serial parameter in the bridge; returns the bridge's result (0 when set).
		/// Unknown names are logged and count as set.
		/// </summary>
		protected virtual unsafe int SetParam(string strName, string strValue)
		{
			int iReturnValue = 0;
			Debug.WriteLine(nameof(Iec103SerialConnectionProxy) + ": SetParam: '" + strName + "' = " + strValue);
			if (0 == strName.CompareTo("BaudRate"))
			{
				iReturnValue = AIec103FileDll.Iec103SetGlobalBaudRate((uint)Convert.ToInt32(strValue));
			}
			else if (0 == strName.CompareTo("COMPort"))
			{
				sbyte* sPort = (null == strValue) ? null : Module1.ToAnsiString(strValue);
				iReturnValue = AIec103FileDll.Iec103SetGlobalSerialPortPc(sPort);
				Module1.FreeAnsiString(sPort);
			}
			else if (0 == strName.CompareTo("DataLength"))
			{
				iReturnValue = AIec103FileDll.Iec103SetGlobalDataBits((uint)Convert.ToInt32(strValue));
			}
			else if (0 == strName.CompareTo("Parity"))
			{
				sbyte* sParity = (null == strValue) ? null : Module1.ToAnsiString(strValue);
				iReturnValue = AIec103FileDll.Iec103SetGlobalParity(sParity);
				Module1.FreeAnsiString(sParity);
			}
			else if (0 == strName.CompareTo("RelayAddress"))
			{
				// Device and station address share the value, as for the other links.
				uint address = (uint)Convert.ToInt32(strValue);
				AIec103FileDll.Iec103SetGlobalDeviceAddress(address);
				iReturnValue = AIec103FileDll.Iec103SetGlobalStationAddress(address);
			}
			else if (0 == strName.CompareTo("ResponseTime"))
			{
				iReturnValue = AIec103FileDll.Iec103SetGlobalResponseTime((uint)Convert.ToInt32(strValue));
			}
			else if (0 == strName.CompareTo("ActivateRTS"))
			{
				iReturnValue = AIec103FileDll.Iec103SetActivateRTS(Convert.ToBoolean(strValue));
			}
			else if (0 == strName.CompareTo("ActivateDTR"))
			{
				iReturnValue = AIec103FileDll.Iec103SetActivateDTR(Convert.ToBoolean(strValue));
			}
			else
			{
				Debug.WriteLine(nameof(Iec103SerialConnectionProxy) + "::SetParam(): Unsupported parameter name: " + strName);
				return 0;
			}
			Debug.WriteLineIf(0 != iReturnValue, nameof(Iec103SerialConnectionProxy) + "::SetParam(): error ocurred setting parameter '" + strName + "' (" + strValue + ").");
			return iReturnValue;
		}

		/// <summary>
		/// Closes the bridge's link; the opened flag is cleared only when the bridge closed it.
		/// </summary>
		private bool CloseConnection()
		{
			int error = -1;
			try
			{
				error = AIec103FileDll.Iec103CloseConnection();
			}
			catch (Exception ex)
			{
				Debug.WriteLine(nameof(Iec103SerialConnectionProxy) + "::Iec103CloseConnection() failed. Exception occured.");
				Debug.WriteLine(ex.Message);
				return false;
			}
			if (0 != error)
			{
				Debug.WriteLine(nameof(Iec103SerialConnectionProxy) + "::Iec103CloseConnection() failed, error: " + error);
				return false;
			}
			mIsConnectionOpened = false;
			return base.Close();
		}
	}
}
