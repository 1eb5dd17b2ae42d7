/*
 * Connects two logic items, with an index that depends on what kind of gate the output item is.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Connection
{
    public class OrConnection : Abstract.Connection
    {
        /// <summary>
        /// Checked on each read: an AndOrLogicGate as Out gives 1, and any other item gives 0.
        /// </summary>
        public override int Index => Out is AndOrLogicGate ? 1 : 0;

        internal OrConnection(ILogicItem _in, ILogicItem _out) : base(_in, _out)
        {
        }
    }
}
