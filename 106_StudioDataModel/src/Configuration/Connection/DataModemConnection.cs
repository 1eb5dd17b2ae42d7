
/*
 * Holds the settings of a modem-dialled serial connection and exchanges them with an
 * IConnectionParameters object. Each public property wraps a private field. The constructor sets
 * the SerialViaModem port type, Clone copies the settings under the same database id and parent,
 * and Accept routes to the visitor's modem method. The two Copy methods mirror each other: Address
 * maps to DeviceAddress and the shorter timing names map to the *Time parameters, so a value
 * written by one is read back by the other.
 */
namespace Studio.Data.Model.Configuration.Connection
{
	public class DataModemConnection : DataConnection
	{
		private string mLineAddress;
		private int mBusyCount;
		private int mBusyHoldoff;
		private int mGlobalTransmit;
		private int mResetResponse;
		private int mTransmitDelay;
		private int mTryCount;
		private string mLocation;
		/// <summary>
		/// Backs the Address property and is exchanged as the DeviceAddress parameter.
		/// </summary>
		private int mRelayAddress;
		private string mAvailableModem;
		private string mCountryCode;
		private string mAreaCode;
		private string mPhoneNumber;
		private bool mUseCountryAndAreaCode;
		private int mResponse;

		[Comparable("Address")]
		public int Address
		{
			get { return mRelayAddress; }
			set { mRelayAddress = value; }
		}
		/// <summary>
		/// Unlike Address, the From and To values are auto-properties with no Comparable attribute.
		/// They are exchanged as DeviceAddressFrom and DeviceAddressTo.
		/// </summary>
		public int AddressFrom { get; set; }
		public int AddressTo { get; set; }

		[Comparable("AvailableModem")]
		public string AvailableModem
		{
			get { return mAvailableModem; }
			set { mAvailableModem = value; }
		}

		[Comparable("CountryCode")]
		public string CountryCode
		{
			get { return mCountryCode; }
			set { mCountryCode = value; }
		}

		[Comparable("AreaCode")]
		public string AreaCode
		{
			get { return mAreaCode; }
			set { mAreaCode = value; }
		}

		[Comparable("PhoneNumber")]
		public string PhoneNumber
		{
			get { return mPhoneNumber; }
			set { mPhoneNumber = value; }
		}

		[Comparable("UseCountryAndAreaCode")]
		public bool UseCountryAndAreaCode
		{
			get { return mUseCountryAndAreaCode; }
			set { mUseCountryAndAreaCode = value; }
		}

		[Comparable("Response")]
		public int Response
		{
			get { return mResponse; }
			set { mResponse = value; }
		}

		[Comparable("LineAddress")]
		public string LineAddress
		{
			get { return mLineAddress; }
			set { mLineAddress = value; }
		}

    [Comparable("BusyCount")]
    public int BusyCount
    {
      get { return mBusyCount; }
      set { mBusyCount = value; }
    }

    [Comparable("BusyHoldoff")]
    public int BusyHoldoff
    {
      get { return mBusyHoldoff; }
      set { mBusyHoldoff = value; }
    }

    [Comparable("GlobalTransmit")]
    public int GlobalTransmit
    {
      get { return mGlobalTransmit; }
      set { mGlobalTransmit = value; }
    }

    [Comparable("ResetResponse")]
    public int ResetResponse
    {
      get { return mResetResponse; }
      set { mResetResponse = value; }
    }

    [Comparable("TransmitDelay")]
    public int TransmitDelay
    {
      get { return mTransmitDelay; }
      set { mTransmitDelay = value; }
    }

    [Comparable("TryCount")]
    public int TryCount
    {
      get { return mTryCount; }
      set { mTryCount = value; }
    }

    [Comparable("Location")]
    public string Location
    {
      get { return mLocation; }
      set { mLocation = value; }
    }

		public DataModemConnection(long id, string name, string description, IElement parent)
			: base(id, name, description, parent)
		{
			// Runs after the base constructor. The S30 subclass overwrites this value again in its
			// own constructor.
			mPortType = PortTypeEnum.SerialViaModem;
		}

		public DataModemConnection(IElement parent)
			: this(-1, string.Empty, string.Empty, parent)
		{
		}

		public override void Accept(IVisitor visitor)
		{
			// Null visitors are ignored. DataS30ModemConnection routes to this same visitor
			// method.
			if (visitor != null)
				visitor.VisitModemConnection(this);
		}

		public override object Clone()
		{
			// Some values come from the backing fields and others through properties. Every getter
			// here returns its field unchanged, so both give the same result. PortType is copied
			// from the source and replaces the SerialViaModem value set by the constructor.
			return new DataModemConnection(DatabaseId, Name, Description, Parent)
			{
        Password = Password,
        Username = Username,
        IsDefault = IsDefault,
				AvailableModem = AvailableModem,
				LineAddress = LineAddress,
				PhoneNumber = PhoneNumber,
        BusyCount = BusyCount, 
        BusyHoldoff = BusyHoldoff, 
        GlobalTransmit = GlobalTransmit,
        ResetResponse = ResetResponse, 
        Response = Response, 
        TransmitDelay = TransmitDelay, 
        TryCount = TryCount,
				Location = Location,
				Address = mRelayAddress,
				AddressFrom = AddressFrom,
				AddressTo = AddressTo,
				CountryCode = mCountryCode,
				AreaCode = mAreaCode,
				UseCountryAndAreaCode = mUseCountryAndAreaCode,
				PortType = PortType
			};
		}

		public override void CopyToConnectionParameters(IConnectionParameters connParams)
		{
			// Only Password and Username come from the base class here. IsDefault is not
			// exchanged, and no IP address parameters are written for a modem.
			connParams.Password = Password;
			connParams.Username = Username;
		
			connParams.AvailableModem = AvailableModem;
			connParams.LineAddress = LineAddress;
			connParams.PhoneNumber = PhoneNumber;
			connParams.BusyCount = BusyCount;
			connParams.BusyHoldOff = BusyHoldoff;
			connParams.GlobalTransmitTime = GlobalTransmit;
			connParams.ResetResponse = ResetResponse;
			connParams.ResponseTime = Response;
			connParams.TransmitDelayTime = TransmitDelay;
			connParams.TryCount = TryCount;
			connParams.Location = Location;
			// Address and its From and To values fill the same device address parameters that the
			// serial and Ethernet connections use.
			connParams.DeviceAddress = Address;
			connParams.DeviceAddressFrom = AddressFrom;
			connParams.DeviceAddressTo = AddressTo;
			connParams.CountryCode = CountryCode;
			connParams.AreaCode = AreaCode;
			connParams.UseCountryAndAreaCode = UseCountryAndAreaCode;
			connParams.PortType = (int)PortType;
		}

		public override void CopyFromConnectionParameters(IConnectionParameters connParams)
		{
			Password = connParams.Password;
			Username = connParams.Username;

			AvailableModem = connParams.AvailableModem;
			LineAddress = connParams.LineAddress;
			PhoneNumber = connParams.PhoneNumber;
			BusyCount = connParams.BusyCount;
			BusyHoldoff = connParams.BusyHoldOff;
			GlobalTransmit = connParams.GlobalTransmitTime;
			ResetResponse = connParams.ResetResponse;
			Response = connParams.ResponseTime;
			TransmitDelay = connParams.TransmitDelayTime;
			TryCount = connParams.TryCount;
			Location = connParams.Location;
			Address = connParams.DeviceAddress;
			AddressFrom = connParams.DeviceAddressFrom;
			AddressTo = connParams.DeviceAddressTo;
			CountryCode = connParams.CountryCode;
			AreaCode = connParams.AreaCode;
			UseCountryAndAreaCode = connParams.UseCountryAndAreaCode;
			// The integer is cast to the enum without a range check, so a number with no named
			// member is stored as it is.
			PortType = (PortTypeEnum)connParams.PortType;
		}
	}
}
