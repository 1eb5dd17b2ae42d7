/*
 * Connects two logic items, with an index that depends on whether the output item is an
 * RsdlLogicGate.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Connection
{
    public class ResetConnection : Abstract.Connection
    {
        /// <summary>
        /// Checked on each read: an RsdlLogicGate as Out gives 3, and any other item gives 1.
        /// </summary>
        public override int Index => Out is RsdlLogicGate ? 3 : 1;

        internal ResetConnection(ILogicItem _in, ILogicItem _out) : base(_in, _out)
        {
        }
    }
}
