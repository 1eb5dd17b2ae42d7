/*
 * Creates Iec103ParallelConnectionProxy instances only for DataParallelConnection elements and
 * returns null for anything else. SupportedType appends ",3" to the base type string, the same
 * value the proxy reports as ProtocolType; for example, a base of "X" gives "X,3".
 */
using Studio.Data.Library;
using Studio.Data.Model.Configuration.Connection;
using Studio.Data.Library.Connection;
using Studio.Data.Model;

namespace Studio.Data.Driver.Iec103
{
    public class Iec103ParallelConnectionProxyFactory : ParallelConnectionProxyFactory
    {
        #region Feature access methods...
        public Iec103ParallelConnectionProxyFactory()
        {
        }

        public override IElementProxy Create(IElement element)
        {
            DataParallelConnection tmpData = element as DataParallelConnection;

            if (null != tmpData)
            {
                return new Iec103ParallelConnectionProxy(tmpData);
            }

            return null;
        }

        public override string SupportedType
        {
            get
            {
                return string.Format("{0},3", base.SupportedType);
            }
        }
        #endregion Feature access methods...
    }
}
