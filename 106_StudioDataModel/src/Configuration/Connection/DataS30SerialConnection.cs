/*
 * A serial connection that differs only in its port type and in a Clone that returns its own
 * class. Parameter exchange and the VisitSerialConnection call are inherited unchanged.
 */
namespace Studio.Data.Model.Configuration.Connection
{
	public class DataS30SerialConnection : DataSerialConnection
	{
		public DataS30SerialConnection(long id, string name, string description, IElement parent)
			: base(id, name, description, parent)
		{
			// Overwrites the Serial value that the base constructor has just set.
			mPortType = PortTypeEnum.S30Serial;
		}

		public DataS30SerialConnection(IElement parent)
			: this(-1, string.Empty, string.Empty, parent)
		{
		}

		/// <summary>
		/// Like the base clone, this one copies ActivateRTSOnSend.
		/// </summary>
		public override object Clone()
		{
			// As in the base Clone, ConnectionType is left out, so the clone holds 0 there.
			// PortType is copied from the source.
			return new DataS30SerialConnection(DatabaseId, Name, Description, Parent)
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
	}
}
