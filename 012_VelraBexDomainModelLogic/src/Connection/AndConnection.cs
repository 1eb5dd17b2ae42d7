/*
 * Connects two logic items and reports which input slot the connection takes on its output item.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Connection
{
    public class AndConnection : Abstract.Connection
    {
        public override int Index
        {
            get
            {
                // The output item's type decides the slot: an AndOrLogicGate gives 0, any other
                // item gives 1.
                return Out is AndOrLogicGate ? 0 : 1;
            }
        }

        internal AndConnection(ILogicItem @in, ILogicItem @out)
            : base(@in, @out)
        {
        }
    }
}
