
/*
 * Holds the settings of a serial line connection. These are the port name, device address, data
 * length, stop bits, parity, framing, timing values and handshake flags, with From and To values
 * for the address and baud rate. The constructor sets the Serial port type, and Clone copies the
 * settings under the same database id and parent. The two Copy methods mirror each other against
 * IConnectionParameters under different names, such as DataLen for DataBits, Address for
 * DeviceAddress and ActivateRTS for ActiveRTS.
 */
namespace Studio.Data.Model.Configuration.Connection
{
	public class DataSerialConnection : DataConnection
	{
	  private bool mActivateRTS;
	  [Comparable("ActivateRTS")]
	  public bool ActivateRTS
	  {
	    get { return mActivateRTS; }
	    set { mActivateRTS = value; }
	  }

		private bool mActivateRTSOnSend;
		[Comparable("ActivateRTSOnSend")]
		public bool ActivateRTSOnSend
		{
			get { return mActivateRTSOnSend; }
			set { mActivateRTSOnSend = value; }
		}

		private bool mActivateDTR;
	  [Comparable("ActivateDTR")]
	  public bool ActivateDTR
	  {
	    get { return mActivateDTR; }
	    set { mActivateDTR = value; }
	  }

    /// <summary>
    /// Stored in mComPort and exchanged as the ComPort parameter string.
    /// </summary>
    [Comparable("Port")]
		public string Port
		{
			get { return mComPort; }
			set { mComPort = value; }
		}
		/// <summary>
		/// Exchanged as DeviceAddressFrom and DeviceAddressTo. Unlike Address, they carry no
		/// Comparable attribute.
		/// </summary>
		public int AddressFrom { get; set; }
		public int AddressTo { get; set; }

    [Comparable("Address")]
    public int Address
    {
      get { return mRelayAddress; }
      set { mRelayAddress = value; }
    }

		[Comparable("BaudRate")]
		public int BaudRate
		{
			get { return mBaudRate; }
			set { mBaudRate = value; }
		}
		/// <summary>
		/// Exchanged under the same names as BaudRateFrom and BaudRateTo, with no Comparable
		/// attribute.
		/// </summary>
		public int BaudRateFrom { get; set; }
		public int BaudRateTo { get; set; }

    [Comparable("DataLen")]
    public int DataLen
    {
      get { return mDataLen; }
      set { mDataLen = value; }
    }

    [Comparable("StopBits")]
    public int StopBits
    {
      get { return mStopBits; }
      set { mStopBits = value; }
    }

    [Comparable("Parity")]
    public int Parity
    {
      get { return mParity; }
      set { mParity = value; }
    }

    [Comparable("Framing")]
    public int Framing
    {
      get { return mFraming; }
      set { mFraming = value; }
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

    [Comparable("Response")]
    public int Response
    {
      get { return mResponse; }
      set { mResponse = value; }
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

    /// <summary>
    /// Set only through its property. Neither Clone nor the Copy methods carry it, so clones hold 0
    /// and connParams never receives it.
    /// </summary>
    private int mConnectionType;

    [Comparable("ConnectionType")]
    public int ConnectionType
    {
      get { return mConnectionType; }
      set { mConnectionType = value; }
    }

		public DataSerialConnection(long id, string name, string description, IElement parent)
			: base(id, name, description, parent)
		{
			// Subclass constructors run after this one and overwrite this value.
			mPortType = PortTypeEnum.Serial;
		}

		public DataSerialConnection(IElement parent)
			: this(-1, string.Empty, string.Empty, parent)
		{
		}

		public override void Accept(IVisitor visitor)
		{
			// Null visitors are ignored. The S30 and external-platform serial variants reach this
			// same method.
			if (visitor != null)
				visitor.VisitSerialConnection(this);
		}

		public override object Clone()
		{
			// PortType is copied from the source and replaces the Serial value set by the
			// constructor. ConnectionType is not copied.
			return new DataSerialConnection(DatabaseId, Name, Description, Parent)
			{
				Password = Password,
				Username = Username,
        IsDefault = IsDefault,
				Port = Port,
				Address = Address,
				AddressFrom = AddressFrom,
				AddressTo = AddressTo,
				BaudRate = BaudRate,
				BaudRateFrom = BaudRateFrom,
				BaudRateTo = BaudRateTo,
				DataLen = DataLen,
				StopBits = StopBits,
				Parity = Parity,
				Framing = Framing,
        BusyCount = BusyCount, 
        BusyHoldoff = BusyHoldoff, 
        GlobalTransmit = GlobalTransmit,
        ResetResponse = ResetResponse, 
        Response = Response, 
        TransmitDelay = TransmitDelay, 
        TryCount = TryCount,
				ActivateRTS = ActivateRTS,
				ActivateRTSOnSend = ActivateRTSOnSend,
				ActivateDTR = ActivateDTR,
				PortType = PortType
			};
		}

		public override void CopyToConnectionParameters(IConnectionParameters connParams)
		{
			// IsDefault and ConnectionType are not part of this exchange.
			connParams.Password = Password;
			connParams.Username = Username;

			connParams.ComPort = Port;
			connParams.DeviceAddress = Address;
			connParams.DeviceAddressFrom = AddressFrom;
			connParams.DeviceAddressTo = AddressTo;
			connParams.BaudRate = BaudRate;
			connParams.BaudRateFrom = BaudRateFrom;
			connParams.BaudRateTo = BaudRateTo;
			connParams.Parity = Parity;
			connParams.DataBits = DataLen;
			connParams.StopBits = StopBits;
			connParams.BusyCount = BusyCount;
			connParams.BusyHoldOff = BusyHoldoff;
			connParams.TryCount = TryCount;
			connParams.ResetResponse = ResetResponse;
			connParams.ResponseTime = Response;
			connParams.TransmitDelayTime = TransmitDelay;
			connParams.GlobalTransmitTime = GlobalTransmit;
			connParams.ActiveRTS = ActivateRTS;
			connParams.ActiveRTSOnSend = ActivateRTSOnSend;
			connParams.ActiveDTR = ActivateDTR;
			connParams.Framing = Framing;
			connParams.PortType = (int)PortType;
		}

		public override void CopyFromConnectionParameters(IConnectionParameters connParams)
		{
			Password = connParams.Password;
			Username = connParams.Username;

			// Reads back the parameters that CopyToConnectionParameters writes, field for field
			// and under the same mapping.
			Port = connParams.ComPort;
			Address = connParams.DeviceAddress;
			AddressFrom = connParams.DeviceAddressFrom;
			AddressTo = connParams.DeviceAddressTo;
			BaudRate = connParams.BaudRate;
			BaudRateFrom = connParams.BaudRateFrom;
			BaudRateTo = connParams.BaudRateTo;
			Parity = connParams.Parity;
			DataLen = connParams.DataBits;
			StopBits = connParams.StopBits;
			BusyCount = connParams.BusyCount;
			BusyHoldoff = connParams.BusyHoldOff;
			TryCount = connParams.TryCount;
			ResetResponse = connParams.ResetResponse;
			Response = connParams.ResponseTime;
			TransmitDelay = connParams.TransmitDelayTime;
			GlobalTransmit = connParams.GlobalTransmitTime;
			ActivateRTS = connParams.ActiveRTS;
			ActivateRTSOnSend = connParams.ActiveRTSOnSend;
			ActivateDTR = connParams.ActiveDTR;
			Framing = connParams.Framing;
			// The integer is cast without a range check, so a number with no named member is
			// stored as it is.
			PortType = (PortTypeEnum)connParams.PortType;
		}

		/// <summary>
		/// These are the backing fields for the properties above; each getter and setter passes the
		/// value straight through.
		/// </summary>
		private string mComPort;
		private int mRelayAddress;
		private int mBaudRate;
		private int mDataLen;
		private int mParity;
		private int mFraming;
		private int mStopBits;
    private int mBusyCount;
    private int mBusyHoldoff;
    private int mGlobalTransmit;
    private int mResetResponse;
    private int mResponse;
    private int mTransmitDelay;
    private int mTryCount;
	}
}
