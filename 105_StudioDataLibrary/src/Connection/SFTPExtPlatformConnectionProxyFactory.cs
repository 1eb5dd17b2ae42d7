/*
 * Connection proxy factory whose SupportedType is the namespace-qualified name of
 * DataSFTPExtPlatformConnection, the string that Type.ToString() gives for that type.
 */
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Library.Connection
{
    public class SFTPExtPlatformConnectionProxyFactory : AbstractConnectionProxyFactory
    {
        public override Library.IElementProxy Create(Model.IElement element)
        {
            return null;
        }

        public override string SupportedType
        {
            get
            {
                return typeof(DataSFTPExtPlatformConnection).ToString();
            }
        }

    }
}
