/*
 * Holds one set of connection settings (protocol and device selectors, serial port, baud and
 * framing values, IP addresses, phone numbers, timing values), each in a field with its own
 * default, plus a parallel integer Type* value for each setting. Settings reach a DataConnection
 * only through the two Copy methods, which hand this object to the connection so that it reads or
 * fills the properties. Most properties only store a value, but ComPort, FixedComPort and
 * ParityCourierPSL work out their result on every read, and ComPort lists the machine's serial
 * ports each time. Clone builds a new instance through the public setters, and the static Test
 * helpers do bitmask checks on int values.
 */
using System;
using System.IO.Ports;

using Melrovex.Globalization;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.Connection
{
	public class ConnectionParameters : IConnectionParameters
	{
		/// <summary>
		/// Backing fields for settings that start at 0 or false; fields with other starting values
		/// sit beside their properties further down.
		/// </summary>
		int mDeviceType = 0;
		int mPortType = 0;
		int mFraming = 0;
		int mBusyHoldOff = 0;
		int mBusyCount = 0;
		int mTransmitDelayTime = 0; // Time on line for Courier over IEC101, IEC103

		bool mDeviceAttachedToBay = false;
		bool mTelegramRecordingToFile = false;
		bool mActiveRTS = false;
		bool mActiveRTSOnSend = false;
		bool mActiveDTR = false;
		bool mResetComunicationUnit = false;
		bool mUseCountryAndAreaCode = false;
		private bool mUseFixedIncomingTCPPort = false;

		/// <summary>
		/// One int per setting, each starting at 0, read and written only through the matching
		/// Type* properties; nothing in this class interprets their values.
		/// </summary>
		int mTypeProtocolType = 0;
		int mTypeDeviceType = 0;
		int mTypePortType = 0;
		int mTypeBuildIn = 0;
		int mTypePassword = 0;
		int mTypeName = 0;
		int mTypeDeviceAddress = 0;
		int mTypeComPort = 0;
		int mTypeBaudRate = 0;
		int mTypeFraming = 0;
		int mTypeBusyHoldOff = 0;
		int mTypeBusyCount = 0;
		int mTypeResetResponse = 0;
		int mTypeResponseTime = 0;
		int mTypeTryCount = 0;
		int mTypeTransmitDelayTime = 0; // Time on line for Courier over IEC101, IEC103
		int mTypeGlobalTransmitTime = 0;
		int mTypeDeviceAttachedToBay = 0;
		int mTypeIPAddress = 0;
		int mTypeBayAddres = 0;
		int mTypeParity = 0;
		int mTypeTelegramRecordingToFile = 0;
		int mTypeFileName = 0;
		int mTypeActiveRTS = 0;
		int mTypeActiveRTSOnSend = 0;
		int mTypeActiveDTR = 0;
		int mTypeResetComunicationUnit = 0;
		int mTypeDataBits = 0;
		int mTypeStopBits = 0;
		int mTypeAvailableModem = 0;
		int mTypeCountryCode = 0;
		int mTypeAreaCode = 0;
		int mTypePhoneNumber = 0;
		int mTypeUseCountryAndAreaCode = 0;
		int mTypeLineAddress = 0;
		int mTypeLocation = 0;
		private int mTypeUseFixedIncomingTCPPort = 0;
		private int mTypeFixedIncomingPort = 0;
		int mTypeUsername = 0;

		public void CopyParametersToConnection(DataConnection conn)
		{
			// The connection reads this object through CopyFromConnectionParameters, so which
			// settings transfer, and any conversion, is decided in DataConnection rather than
			// here.
			conn.CopyFromConnectionParameters(this);
		}

		public void CopyParametersFromConnection(DataConnection conn)
		{
			// Reverse direction: the connection fills this object by calling
			// CopyToConnectionParameters with it.
			conn.CopyToConnectionParameters(this);
		}

		public string FixedComPort
		{
			get
			{
				// Each use of ComPort in this getter runs the port listing and sort in its getter
				// again.
				if (string.IsNullOrEmpty(ComPort))
				{
					return ComPort;
				}
				
				// Names longer than four characters get the Win32 device-namespace prefix unless
				// they already start with a backslash: "COM12" becomes \\.\COM12, while "COM3"
				// (four characters) and "\\.\COM12" come back unchanged.
				if (ComPort.Length > 4 && ComPort[0] != '\\')
				{
					return string.Format("\\\\.\\{0}", ComPort);
				}
				return ComPort;

			}
		}

		/// <summary>
		/// Starts at -1, unlike DeviceType and PortType, which start at 0; Clone carries the value
		/// across unchanged.
		/// </summary>
		int mProtocolType = -1;

		public int ProtocolType
		{
			get
			{
				return mProtocolType;
			}
			set
			{
				mProtocolType = value;
			}
		}

		public int DeviceType
		{
			get
			{
				return mDeviceType;
			}
			set
			{
				mDeviceType = value;
			}
		}

		public int PortType
		{
			get
			{
				return mPortType;
			}
			set
			{
				mPortType = value;
			}
		}
		bool mBuildIn = true;

		public bool BuildIn
		{
			get
			{
				return mBuildIn;
			}
			set
			{
				mBuildIn = value;
			}
		}

		string mPassword = "AAAA";

		public string Password
		{
			get
			{
				return mPassword;
			}
			set
			{
				mPassword = value;
			}
		}

		string mUsername = "";

		public string Username
		{
			get
			{
				return mUsername;
			}
			set
			{
				mUsername = value;
			}
		}

		string mName = "";

		public string Name
		{
			get
			{
				return mName;
			}
			set
			{
				mName = value;
			}
		}

		int mDeviceAddress = 1;

		public int DeviceAddress
		{
			get
			{
				return mDeviceAddress;
			}
			set
			{
				mDeviceAddress = value;
			}
		}

		/// <summary>
		/// From/To pair for the device address, both starting at 1; the From field sits above the
		/// To property and the To field above the From property, but each property uses its own
		/// field, and nothing checks that From is not above To.
		/// </summary>
		int mDeviceAddressFrom = 1;

		public int DeviceAddressTo
		{
			get
			{
				return mDeviceAddressTo;
			}
			set
			{
				mDeviceAddressTo = value;
			}
		}

		int mDeviceAddressTo = 1;

		public int DeviceAddressFrom
		{
			get
			{
				return mDeviceAddressFrom;
			}
			set
			{
				mDeviceAddressFrom = value;
			}
		}

		/// <summary>
		/// Raw stored port name; the ComPort getter returns it only when it matches a port present
		/// on the machine.
		/// </summary>
		string mComPort = "COM1";
		
		public string ComPort
		{
			get
			{
				// Queried on every read, so the result follows ports being added or removed.
				var coms = SerialPort.GetPortNames();
				if (coms.Length == 0)
				{
					// With no ports at all the getter returns the localized "Empty" resource text
					// instead of a port name, and callers receive that text as the port.
					return LanguageResources.GetString("Empty"); ;
				}
				// Sorting with ComComparer makes coms[0], the fallback below, a fixed choice
				// rather than whatever order the system listed.
				ComComparer comparer = new ComComparer();
				Array.Sort(coms, comparer);
				// An unset name falls back to the first sorted port.
				if (string.IsNullOrEmpty(mComPort))
				{
					return coms[0];
				}
				// Exact, case-sensitive match: with ports COM1 and COM4 present, a stored "COM4"
				// is returned, while "com4" or "COM7" falls through to the first sorted port.
				foreach (var item in coms)
				{
					if (item == mComPort)
					{
						return mComPort;
					}
				}
				return coms[0];

			}
			set
			{
				// Stored without checking, and the field keeps the value even when the getter
				// reports a different port, so setting an absent port and reading it back returns
				// another name.
				mComPort = value;
			}
		}

		int mBaudRate = 19200;

		public int BaudRate
		{
			get
			{
				return mBaudRate;
			}
			set
			{
				mBaudRate = value;
			}
		}

		/// <summary>
		/// Range bounds start at 19200 for From and 300 for To, so the default range runs from high
		/// to low; no order is enforced.
		/// </summary>
		int mBaudRateFrom = 19200;

		public int BaudRateFrom
		{
			get
			{
				return mBaudRateFrom;
			}
			set
			{
				mBaudRateFrom = value;
			}
		}

		int mBaudRateTo = 300;

		public int BaudRateTo
		{
			get
			{
				return mBaudRateTo;
			}
			set
			{
				mBaudRateTo = value;
			}
		}

		public int Framing
		{
			get
			{
				return mFraming;
			}
			set
			{
				mFraming = value;
			}
		}

		public int BusyHoldOff
		{
			get
			{
				return mBusyHoldOff;
			}
			set
			{
				mBusyHoldOff = value;
			}
		}

		public int BusyCount
		{
			get
			{
				return mBusyCount;
			}
			set
			{
				mBusyCount = value;
			}
		}

		int mResetResponse = 100;

		public int ResetResponse
		{
			get
			{
				return mResetResponse;
			}
			set
			{
				mResetResponse = value;
			}
		}

		int mResponseTime = 20000;

		public int ResponseTime
		{
			get
			{
				return mResponseTime;
			}
			set
			{
				mResponseTime = value;
			}
		}

		int mTryCount = 2;

		public int TryCount
		{
			get
			{
				return mTryCount;
			}
			set
			{
				mTryCount = value;
			}
		}

		public int TransmitDelayTime
		{
			get
			{
				return mTransmitDelayTime;
			}
			set
			{
				mTransmitDelayTime = value;
			}
		}

		int mGlobalTransmitTime = 15;

		public int GlobalTransmitTime
		{
			get
			{
				return mGlobalTransmitTime;
			}
			set
			{
				mGlobalTransmitTime = value;
			}
		}

		public bool DeviceAttachedToBay
		{
			get
			{
				return mDeviceAttachedToBay;
			}
			set
			{
				mDeviceAttachedToBay = value;
			}
		}

		string mIPAddress = "0.0.0.0";

		public string IPAddress
		{
			get
			{
				return mIPAddress;
			}
			set
			{
				mIPAddress = value;
			}
		}

		string mIPAddressFrom = "0.0.0.0";

		public string IPAddressFrom
		{
			get
			{
				return mIPAddressFrom;
			}
			set
			{
				mIPAddressFrom = value;
			}
		}

		string mIPAddressTo = "0.0.0.0";

		public string IPAddressTo
		{
			get
			{
				return mIPAddressTo;
			}
			set
			{
				mIPAddressTo = value;
			}
		}

		int mBayAddres = 1;

		public int BayAddres
		{
			get
			{
				return mBayAddres;
			}
			set
			{
				mBayAddres = value;
			}
		}

		/// <summary>
		/// Starts at 2, which ParityCourierPSL reports as 1.
		/// </summary>
		int mParity = 2;

		public int Parity
		{
			get
			{
				return mParity;
			}
			set
			{
				mParity = value;
			}
		}

		public bool TelegramRecordingToFile
		{
			get
			{
				return mTelegramRecordingToFile;
			}
			set
			{
				mTelegramRecordingToFile = value;
			}
		}

		string mFileName = "Tlgr.dat";

		public string FileName
		{
			get
			{
				return mFileName;
			}
			set
			{
				mFileName = value;
			}
		}

		public bool ActiveRTS
		{
			get
			{
				return mActiveRTS;
			}
			set
			{
				mActiveRTS = value;
			}
		}

		public bool ActiveRTSOnSend
		{
			get
			{
				return mActiveRTSOnSend;
			}
			set
			{
				mActiveRTSOnSend = value;
			}
		}

		public bool ActiveDTR
		{
			get
			{
				return mActiveDTR;
			}
			set
			{
				mActiveDTR = value;
			}
		}

		public bool ResetComunicationUnit
		{
			get
			{
				return mResetComunicationUnit;
			}
			set
			{
				mResetComunicationUnit = value;
			}
		}

		int mDataBits = 8;

		public int DataBits
		{
			get
			{
				return mDataBits;
			}
			set
			{
				mDataBits = value;
			}
		}

		int mStopBits = 1;

		public int StopBits
		{
			get
			{
				return mStopBits;
			}
			set
			{
				mStopBits = value;
			}
		}

		string mAvailableModem = string.Empty;

		public string AvailableModem
		{
			get
			{
				return mAvailableModem;
			}
			set
			{
				mAvailableModem = value;
			}
		}

		/// <summary>
		/// Country, area and phone parts are strings, so a code like "0049" is stored as typed
		/// without losing its leading zeros.
		/// </summary>
		string mCountryCode = "0";

		public string CountryCode
		{
			get
			{
				return mCountryCode;
			}
			set
			{
				mCountryCode = value;
			}
		}

		string mAreaCode = "0";

		public string AreaCode
		{
			get
			{
				return mAreaCode;
			}
			set
			{
				mAreaCode = value;
			}
		}

		string mPhoneNumber = "0";

		public string PhoneNumber
		{
			get
			{
				return mPhoneNumber;
			}
			set
			{
				mPhoneNumber = value;
			}
		}

		public bool UseCountryAndAreaCode
		{
			get
			{
				return mUseCountryAndAreaCode;
			}
			set
			{
				mUseCountryAndAreaCode = value;
			}
		}

		string mLineAddress = String.Empty;

		public string LineAddress
		{
			get
			{
				return mLineAddress;
			}
			set
			{
				mLineAddress = value;
			}
		}

		/// <summary>
		/// Swaps the codes 1 and 2 and passes every other value through: Parity 1 gives 2, 2 gives
		/// 1, 0 gives 0. It has no setter, so it is never stored or cloned on its own and always
		/// follows Parity.
		/// </summary>
		public int ParityCourierPSL
		{
			get
			{
				if(Parity == 1)
				{
					return 2;
				}
				if (Parity == 2)
				{
					return 1;
				}
				return Parity;
			}
		}

		string mLocation = String.Empty;

		public string Location
		{
			get
			{
				return mLocation;
			}
			set
			{
				mLocation = value;
			}
		}

		public bool UseFixedIncomingTCPPort
		{
			get
			{
				return mUseFixedIncomingTCPPort;
			}
			set
			{
				mUseFixedIncomingTCPPort = value;
			}
		}

		public int TypeProtocolType
		{
			get
			{
				return mTypeProtocolType;
			}
			set
			{
				mTypeProtocolType = value;
			}
		}

		public int TypeDeviceType
		{
			get
			{
				return mTypeDeviceType;
			}
			set
			{
				mTypeDeviceType = value;
			}
		}

		public int TypePortType
		{
			get
			{
				return mTypePortType;
			}
			set
			{
				mTypePortType = value;
			}
		}

		public int TypeBuildIn
		{
			get
			{
				return mTypeBuildIn;
			}
			set
			{
				mTypeBuildIn = value;
			}
		}

		public int TypePassword
		{
			get
			{
				return mTypePassword;
			}
			set
			{
				mTypePassword = value;
			}
		}

		public int TypeName
		{
			get
			{
				return mTypeName;
			}
			set
			{
				mTypeName = value;
			}
		}

		public int TypeDeviceAddress
		{
			get
			{
				return mTypeDeviceAddress;
			}
			set
			{
				mTypeDeviceAddress = value;
			}
		}

		public int TypeComPort
		{
			get
			{
				return mTypeComPort;
			}
			set
			{
				mTypeComPort = value;
			}
		}

		public int TypeBaudRate
		{
			get
			{
				return mTypeBaudRate;
			}
			set
			{
				mTypeBaudRate = value;
			}
		}

		public int TypeFraming
		{
			get
			{
				return mTypeFraming;
			}
			set
			{
				mTypeFraming = value;
			}
		}

		public int TypeBusyHoldOff
		{
			get
			{
				return mTypeBusyHoldOff;
			}
			set
			{
				mTypeBusyHoldOff = value;
			}
		}

		public int TypeBusyCount
		{
			get
			{
				return mTypeBusyCount;
			}
			set
			{
				mTypeBusyCount = value;
			}
		}

		public int TypeResetResponse
		{
			get
			{
				return mTypeResetResponse;
			}
			set
			{
				mTypeResetResponse = value;
			}
		}

		public int TypeResponseTime
		{
			get
			{
				return mTypeResponseTime;
			}
			set
			{
				mTypeResponseTime = value;
			}
		}

		public int TypeTryCount
		{
			get
			{
				return mTypeTryCount;
			}
			set
			{
				mTypeTryCount = value;
			}
		}

		public int TypeTransmitDelayTime
		{
			get
			{
				return mTypeTransmitDelayTime;
			}
			set
			{
				mTypeTransmitDelayTime = value;
			}
		}

		public int TypeGlobalTransmitTime
		{
			get
			{
				return mTypeGlobalTransmitTime;
			}
			set
			{
				mTypeGlobalTransmitTime = value;
			}
		}

		public int TypeDeviceAttachedToBay
		{
			get
			{
				return mTypeDeviceAttachedToBay;
			}
			set
			{
				mTypeDeviceAttachedToBay = value;
			}
		}

		public int TypeIPAddress
		{
			get
			{
				return mTypeIPAddress;
			}
			set
			{
				mTypeIPAddress = value;
			}
		}

		public int TypeBayAddres
		{
			get
			{
				return mTypeBayAddres;
			}
			set
			{
				mTypeBayAddres = value;
			}
		}

		public int TypeParity
		{
			get
			{
				return mTypeParity;
			}
			set
			{
				mTypeParity = value;
			}
		}

		public int TypeTelegramRecordingToFile
		{
			get
			{
				return mTypeTelegramRecordingToFile;
			}
			set
			{
				mTypeTelegramRecordingToFile = value;
			}
		}

		public int TypeFileName
		{
			get
			{
				return mTypeFileName;
			}
			set
			{
				mTypeFileName = value;
			}
		}

		public int TypeActiveRTS
		{
			get
			{
				return mTypeActiveRTS;
			}
			set
			{
				mTypeActiveRTS = value;
			}
		}

		public int TypeActiveRTSOnSend
		{
			get
			{
				return mTypeActiveRTSOnSend;
			}
			set
			{
				mTypeActiveRTSOnSend = value;
			}
		}

		public int TypeActiveDTR
		{
			get
			{
				return mTypeActiveDTR;
			}
			set
			{
				mTypeActiveDTR = value;
			}
		}

		public int TypeResetComunicationUnit
		{
			get
			{
				return mTypeResetComunicationUnit;
			}
			set
			{
				mTypeResetComunicationUnit = value;
			}
		}

		public int TypeDataBits
		{
			get
			{
				return mTypeDataBits;
			}
			set
			{
				mTypeDataBits = value;
			}
		}

		public int TypeStopBits
		{
			get
			{
				return mTypeStopBits;
			}
			set
			{
				mTypeStopBits = value;
			}
		}

		public int TypeUseFixedIncomingTCPPort
		{
			get
			{
				return mTypeUseFixedIncomingTCPPort;
			}
			set
			{
				mTypeUseFixedIncomingTCPPort = value;
			}
		}

		public int TypeFixedIncomingPort
		{
			get
			{
				return mTypeFixedIncomingPort;
			}
			set
			{
				mTypeFixedIncomingPort = value;
			}
		}

		public int TypeAvailableModem
		{
			get
			{
				return mTypeAvailableModem;
			}
			set
			{
				mTypeAvailableModem = value;
			}
		}

		public int TypeCountryCode
		{
			get
			{
				return mTypeCountryCode;
			}
			set
			{
				mTypeCountryCode = value;
			}
		}

		public int TypeAreaCode
		{
			get
			{
				return mTypeAreaCode;
			}
			set
			{
				mTypeAreaCode = value;
			}
		}

		public int TypePhoneNumber
		{
			get
			{
				return mTypePhoneNumber;
			}
			set
			{
				mTypePhoneNumber = value;
			}
		}

		public int TypeUseCountryAndAreaCode
		{
			get
			{
				return mTypeUseCountryAndAreaCode;
			}
			set
			{
				mTypeUseCountryAndAreaCode = value;
			}
		}

		public int TypeLineAddress
		{
			get
			{
				return mTypeLineAddress;
			}
			set
			{
				mTypeLineAddress = value;
			}
		}

		public int TypeLocation
		{
			get
			{
				return mTypeLocation;
			}
			set
			{
				mTypeLocation = value;
			}
		}

		/// <summary>
		/// Starts at 49152, the first port of the IANA dynamic range; it is stored separately from
		/// UseFixedIncomingTCPPort, which starts false.
		/// </summary>
		int mFixedIncomingPort = 49152;

		public int FixedIncomingPort
		{
			get
			{
				return mFixedIncomingPort;
			}
			set
			{
				mFixedIncomingPort = value;
			}
		}

		IntPtr mConnectionTunnelHandle = IntPtr.Zero;

		public int TypeUsername
		{
			get
			{
				return mTypeUsername;
			}
			set
			{
				mTypeUsername = value;
			}
		}

		/// <summary>
		/// Проверка ConnectionParameterType
		/// </summary>
		/// <param name="testedType">Проверяемый сложный тип</param>
		/// <param name="patternType">Проверочный тип</param>
		public static bool TestConnectionParameterType(int testedType, int patternType)
		{
			// True only when every bit of patternType is set in testedType: 6 (0110) with pattern
			// 2 (0010) gives 2 == 2, true; with pattern 10 (1010) it gives 2 != 10, false. A
			// pattern of 0 always passes.
			return ((testedType & patternType) == patternType);
		}

		/// <summary>
		/// Проверка ConnectionParameterType
		/// </summary>
		/// <param name="testedType">Проверяемый сложный тип</param>
		/// <param name="patternType">Проверочный тип</param>
		public static bool TestOrConnectionParameterType(int testedType, int patternType)
		{
			// True when at least one bit is shared: 6 & 10 = 2 > 0 gives true, 6 & 8 = 0 gives
			// false. A pattern of 0 always fails.
			return ((testedType & patternType) > 0);
		}

		/// <summary>
		/// Проверка ConnectionParameterType
		/// </summary>
		/// <param name="testedType">Проверяемый сложный тип</param>
		/// <param name="patternType">Проверочный тип</param>
		public static bool TestNotConnectionParameterType(int testedType, int patternType)
		{
			// Exact negation of TestConnectionParameterType: 6 with pattern 10 gives true, 6 with
			// pattern 2 gives false, and a pattern of 0 always gives false.
			return ((testedType & patternType) != patternType);
		}

		public object Clone()
		{
			// Copies through the public properties in an object initializer, so each value passes
			// through its setter on the new instance. ComPort is read through its getter, so the
			// copy stores the port resolved right now (or the localized no-port text), not the raw
			// field. FixedComPort and ParityCourierPSL have no setters and follow the copied
			// values. Each copied member is a value type or an immutable string, so the copy
			// shares no mutable state with the original.
			ConnectionParameters cloneParams = new ConnectionParameters()
			{
				ProtocolType = this.ProtocolType,
				DeviceType = this.DeviceType,
				PortType = this.PortType,
				BuildIn = this.BuildIn,
				Password = this.Password,
				Username = this.Username,
				Name = this.Name,
				DeviceAddress = this.DeviceAddress,
				DeviceAddressFrom = this.DeviceAddressFrom,
				DeviceAddressTo = this.DeviceAddressTo,
				ComPort = this.ComPort,
				BaudRate = this.BaudRate,
				BaudRateFrom = this.BaudRateFrom,
				BaudRateTo = this.BaudRateTo,
				Framing = this.Framing,
				BusyHoldOff = this.BusyHoldOff,
				BusyCount = this.BusyCount,
				ResetResponse = this.ResetResponse,
				ResponseTime = this.ResponseTime,
				TryCount = this.TryCount,
				TransmitDelayTime = this.TransmitDelayTime,
				GlobalTransmitTime = this.GlobalTransmitTime,
				DeviceAttachedToBay = this.DeviceAttachedToBay,
				IPAddress = this.IPAddress,
				IPAddressFrom = this.IPAddressFrom,
				IPAddressTo = this.IPAddressTo,
				BayAddres = this.BayAddres,
				Parity = this.Parity,
				TelegramRecordingToFile = this.TelegramRecordingToFile,
				FileName = this.FileName,
				ActiveRTS = this.ActiveRTS,
				ActiveRTSOnSend = this.ActiveRTSOnSend,
				ActiveDTR = this.ActiveDTR,
				ResetComunicationUnit = this.ResetComunicationUnit,
				DataBits = this.DataBits,
				StopBits = this.StopBits,
				UseFixedIncomingTCPPort = this.UseFixedIncomingTCPPort,
				FixedIncomingPort = this.FixedIncomingPort,
				AvailableModem = this.AvailableModem,
				CountryCode = this.CountryCode,
				AreaCode = this.AreaCode,
				PhoneNumber = this.PhoneNumber,
				UseCountryAndAreaCode = this.UseCountryAndAreaCode,
				LineAddress = this.LineAddress,
				Location = this.Location,
				TypeProtocolType = this.TypeProtocolType,
				TypeDeviceType = this.TypeDeviceType,
				TypePortType = this.TypePortType,
				TypeBuildIn = this.TypeBuildIn,
				TypePassword = this.TypePassword,
				TypeName = this.TypeName,
				TypeDeviceAddress = this.TypeDeviceAddress,
				TypeComPort = this.TypeComPort,
				TypeBaudRate = this.TypeBaudRate,
				TypeFraming = this.TypeFraming,
				TypeBusyHoldOff = this.TypeBusyHoldOff,
				TypeBusyCount = this.TypeBusyCount,
				TypeResetResponse = this.TypeResetResponse,
				TypeResponseTime = this.TypeResponseTime,
				TypeTryCount = this.TypeTryCount,
				TypeTransmitDelayTime = this.TypeTransmitDelayTime,
				TypeGlobalTransmitTime = this.TypeGlobalTransmitTime,
				TypeDeviceAttachedToBay = this.TypeDeviceAttachedToBay,
				TypeIPAddress = this.TypeIPAddress,
				TypeBayAddres = this.TypeBayAddres,
				TypeParity = this.TypeParity,
				TypeTelegramRecordingToFile = this.TypeTelegramRecordingToFile,
				TypeFileName = this.TypeFileName,
				TypeActiveRTS = this.TypeActiveRTS,
				TypeActiveRTSOnSend = this.TypeActiveRTSOnSend,
				TypeActiveDTR = this.TypeActiveDTR,
				TypeResetComunicationUnit = this.TypeResetComunicationUnit,
				TypeDataBits = this.TypeDataBits,
				TypeStopBits = this.TypeStopBits,
				TypeUseFixedIncomingTCPPort = this.TypeUseFixedIncomingTCPPort,
				TypeFixedIncomingPort = this.TypeFixedIncomingPort,
				TypeAvailableModem = this.TypeAvailableModem,
				TypeCountryCode = this.TypeCountryCode,
				TypeAreaCode = this.TypeAreaCode,
				TypePhoneNumber = this.TypePhoneNumber,
				TypeUseCountryAndAreaCode = this.TypeUseCountryAndAreaCode,
				TypeLineAddress = this.TypeLineAddress,
				TypeLocation = this.TypeLocation,
				TypeUsername = this.TypeUsername,
			};

			// Returned as object, so callers cast it to use it as connection parameters.
			return cloneParams;
		}
	}
}
