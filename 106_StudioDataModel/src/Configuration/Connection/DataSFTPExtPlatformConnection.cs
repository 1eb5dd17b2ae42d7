/*
 * An Ethernet connection with its own port type and a Clone that returns its own class. Parameter
 * exchange and the Ethernet visitor call are inherited.
 */
namespace Studio.Data.Model.Configuration.Connection
{
	public class DataSFTPExtPlatformConnection : DataEthernetConnection
	{
		public DataSFTPExtPlatformConnection(long id, string name, string description, IElement parent)
			: base(id, name, description, parent)
		{
			// Replaces the Ethernet port type set by the base constructor.
			mPortType = PortTypeEnum.SFTPExtPlatform;
		}

		public DataSFTPExtPlatformConnection(IElement parent)
			: this(-1, string.Empty, string.Empty, parent)
		{}

		public override object Clone()
		{
			// The From and To addresses are left out, so the clone has null address values and 0
			// for the device address range. EthernetPort reads as 0 when the fixed port is off.
			return new DataSFTPExtPlatformConnection(DatabaseId, Name, Description, Parent)
			{
				Password = Password,
				Username = Username,
        IsDefault = IsDefault,
				EthernetAddress = EthernetAddress,
				EthernetPort = EthernetPort,
				Bus = Bus,
				DeviceAddress = DeviceAddress,       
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
	}
}
