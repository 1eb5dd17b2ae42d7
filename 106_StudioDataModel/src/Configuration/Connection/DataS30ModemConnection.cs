
/*
 * A modem connection that differs only in its port type and in a Clone that returns its own class.
 * The parameter copy methods are inherited.
 */
namespace Studio.Data.Model.Configuration.Connection
{
	public class DataS30ModemConnection : DataModemConnection
	{
		public DataS30ModemConnection(long id, string name, string description, IElement parent)
			: base(id, name, description, parent)
		{
			// Runs after the base constructor has set SerialViaModem, so this assignment decides
			// the port type.
			mPortType = PortTypeEnum.S30Modem;
		}

		public DataS30ModemConnection(IElement parent)
			: this(-1, string.Empty, string.Empty, parent)
		{
		}

		public override void Accept(IVisitor visitor)
		{
			// Uses the same visitor method as the plain modem connection. A visitor tells the two
			// apart only by runtime type or by PortType.
			if (visitor != null)
				visitor.VisitModemConnection(this);
		}

		public override object Clone()
		{
			// Overridden so that a clone keeps the S30 class; the inherited Clone would build a
			// DataModemConnection.
			return new DataS30ModemConnection(DatabaseId, Name, Description, Parent)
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
				Address = Address,
				AddressFrom = AddressFrom,
				AddressTo = AddressTo,
				CountryCode = CountryCode,
				AreaCode = AreaCode,
				UseCountryAndAreaCode = UseCountryAndAreaCode,
				PortType = PortType
				};
		}
	}
}
