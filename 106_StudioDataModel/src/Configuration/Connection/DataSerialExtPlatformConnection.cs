/*
 * A serial connection with its own port type and its own Clone. Parameter exchange and the
 * VisitSerialConnection call are inherited.
 */
namespace Studio.Data.Model.Configuration.Connection
{
	public class DataSerialExtPlatformConnection : DataSerialConnection
	{
		public DataSerialExtPlatformConnection(long id, string name, string description, IElement parent)
			: base(id, name, description, parent)
		{
			// Overwrites the Serial value set by the base constructor, which runs first.
			mPortType = PortTypeEnum.SerialExtPlatform;
		}

		public DataSerialExtPlatformConnection(IElement parent)
			: this(-1, string.Empty, string.Empty, parent)
		{}

		/// <summary>
		/// Does not copy the address and baud rate From/To bounds, so a clone gets 0 for them.
		/// </summary>
		public override object Clone()
		{
			// ConnectionType is also left out. PortType is copied from the source.
			return new DataSerialExtPlatformConnection(DatabaseId, Name, Description, Parent)
			{
				Password = Password,
				Username = Username,
        IsDefault = IsDefault,
				Port = Port,
				Address = Address,
				BaudRate = BaudRate,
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
	}
}
