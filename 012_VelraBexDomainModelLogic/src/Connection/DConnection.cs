/*
 * Connects two logic items and always reports input slot 1 on its output item.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Connection
{
    public class DConnection : Abstract.Connection
    {
        public override int Index
        {
            get
            {
                // This stays 1 whatever the output item's type, unlike AndConnection.
                return 1;
            }
        }

        internal DConnection(ILogicItem @in, ILogicItem @out)
            : base(@in, @out)
        {
        }
    }
}
