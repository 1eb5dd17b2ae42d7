
/*
 * Holds the settings of a network connection and exchanges them with an IConnectionParameters
 * object in both directions. The constructor fixes the port type, Clone copies the settings under
 * the same database id and parent, and Accept passes the object to the visitor's Ethernet method.
 * The port number is always stored but is only read back while the fixed-incoming-port flag is
 * set. Clone and CopyToConnectionParameters both read it through that getter.
 */
namespace Studio.Data.Model.Configuration.Connection
{
	public class DataEthernetConnection : DataConnection
	{
		/// <summary>
		/// Raw port value. It is kept while UseFixedIncomingPort is false, so turning the flag back
		/// on restores it.
		/// </summary>
		private int mEthernetPort;
		[Comparable("EthernetPort")]
		public int EthernetPort
		{
			// Returns 0 unless the fixed incoming port is enabled. With mEthernetPort 5000 and the
			// flag false this returns 0; with the flag true it returns 5000.
			get { return UseFixedIncomingPort ? mEthernetPort : 0; }
			set { mEthernetPort = value; }
		}

		[Comparable("EthernetAddress")]
		public string EthernetAddress { get; set; }
		/// <summary>
		/// Unlike EthernetAddress, the From and To addresses carry no Comparable attribute. They
		/// are exchanged as IPAddressFrom and IPAddressTo.
		/// </summary>
		public string EthernetAddressFrom { get; set; }
		public string EthernetAddressTo { get; set; }

		[Comparable("UseFixedIncomingPort")]
		public bool UseFixedIncomingPort { get; set; }

		[Comparable("DeviceAttachedToBay")]
		public bool DeviceAttachedToBay { get; set; }

		[Comparable("Bus")]
		public int Bus { get; set; }

		[Comparable("DeviceAddress")]
		public int DeviceAddress { get; set; }
		public int DeviceAddressFrom { get; set; }
		public int DeviceAddressTo { get; set; }

		[Comparable("BusyCount")]
		public int BusyCount { get; set; }

		[Comparable("BusyHoldoff")]
		public int BusyHoldoff { get; set; }

		[Comparable("GlobalTransmit")]
		public int GlobalTransmit { get; set; }

		[Comparable("ResetResponse")]
		public int ResetResponse { get; set; }

		[Comparable("Response")]
		public int Response { get; set; }

		[Comparable("TransmitDelay")]
		public int TransmitDelay { get; set; }

		[Comparable("TryCount")]
		public int TryCount { get; set; }

		public DataEthernetConnection(long id, string name, string description, IElement parent)
			: base(id, name, description, parent)
		{
			// mPortType is inherited. Subclass constructors run after this one and overwrite it
			// with their own port type.
			mPortType = PortTypeEnum.Ethernet;
		}

		public DataEthernetConnection(IElement parent)
		: this(-1, string.Empty, string.Empty, parent)
		{
		}

		public override void Accept(IVisitor visitor)
		{
			// A null visitor is ignored.
			if (visitor != null)
				visitor.VisitEthernetConnection(this);
		}

		public override object Clone()
		{
			// EthernetPort is read through its getter, so a source with the fixed port off gives a
			// clone that stores 0. PortType is copied too, replacing the Ethernet value the
			// constructor set.
			return new DataEthernetConnection(DatabaseId, Name, Description, Parent)
			{
				Password = Password,
				Username = Username,
				IsDefault = IsDefault,
				EthernetAddress = EthernetAddress,
				EthernetAddressFrom = EthernetAddressFrom,
				EthernetAddressTo = EthernetAddressTo,
				EthernetPort = EthernetPort,
				Bus = Bus,
				DeviceAddress = DeviceAddress,
				DeviceAddressFrom = DeviceAddressFrom,
				DeviceAddressTo = DeviceAddressTo,
				BusyCount = BusyCount,
				BusyHoldoff = BusyHoldoff,
				GlobalTransmit = GlobalTransmit,
				ResetResponse = ResetResponse,
				Response = Response,
				TransmitDelay = TransmitDelay,
				TryCount = TryCount,
        UseFixedIncomingPort = UseFixedIncomingPort,
        DeviceAttachedToBay = DeviceAttachedToBay,
				PortType = PortType
			};
		}

		public override void CopyFromConnectionParameters(IConnectionParameters connParams)
		{
			// Renames on the way in (BayAddres to Bus, BusyHoldOff to BusyHoldoff, the *Time
			// values to the shorter names). IsDefault is not touched.
			Password = connParams.Password;
			Username = connParams.Username;
			EthernetAddress = connParams.IPAddress;
      EthernetAddressFrom = connParams.IPAddressFrom;
      EthernetAddressTo = connParams.IPAddressTo;
      UseFixedIncomingPort = connParams.UseFixedIncomingTCPPort;
      // Stored even when the flag just assigned is false; the getter then hides it.
      EthernetPort = connParams.FixedIncomingPort;
      DeviceAttachedToBay = connParams.DeviceAttachedToBay;
			Bus = connParams.BayAddres;
			DeviceAddress = connParams.DeviceAddress;
      DeviceAddressFrom = connParams.DeviceAddressFrom;
      DeviceAddressTo = connParams.DeviceAddressTo;
			BusyCount = connParams.BusyCount;
			BusyHoldoff = connParams.BusyHoldOff;		
			GlobalTransmit = connParams.GlobalTransmitTime;
			ResetResponse = connParams.ResetResponse;		
			Response = connParams.ResponseTime;
			TransmitDelay = connParams.TransmitDelayTime;
			TryCount = connParams.TryCount;
			PortType = (PortTypeEnum)connParams.PortType;		
		}

		public override void CopyToConnectionParameters(IConnectionParameters connParams)
		{
			connParams.Password = Password;
			connParams.Username = Username;
			connParams.IPAddress = EthernetAddress;
      connParams.IPAddressFrom = EthernetAddressFrom;
      connParams.IPAddressTo = EthernetAddressTo;
      connParams.UseFixedIncomingTCPPort = UseFixedIncomingPort;
      // Sends 0 when UseFixedIncomingPort is false, because this reads through the EthernetPort
      // getter.
      connParams.FixedIncomingPort = EthernetPort;
      connParams.DeviceAttachedToBay = DeviceAttachedToBay;
			connParams.BayAddres = Bus;
			connParams.DeviceAddress = DeviceAddress;
      connParams.DeviceAddressFrom = DeviceAddressFrom;
      connParams.DeviceAddressTo = DeviceAddressTo;
			connParams.BusyCount = BusyCount;
			connParams.BusyHoldOff = BusyHoldoff;		
			connParams.GlobalTransmitTime = GlobalTransmit;
			connParams.ResetResponse = ResetResponse;		
			connParams.ResponseTime = Response;
			connParams.TransmitDelayTime = TransmitDelay;
			connParams.TryCount = TryCount;	
			// Sends the enum's integer value; CopyFromConnectionParameters casts it back.
			connParams.PortType = (int)PortType;		
		}
	}
}
