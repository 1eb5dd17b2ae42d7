/*
 * Connection proxy factory whose SupportedType is the namespace-qualified name of
 * DataModemConnection, as given by Type.ToString().
 */
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Library.Connection
{
    public class ModemConnectionProxyFactory : AbstractConnectionProxyFactory
    {
        public override Library.IElementProxy Create(Model.IElement element)
        {
            return null;
        }

        public override string SupportedType
        {
            get { return typeof(DataModemConnection).ToString(); }
        }

    }
}
