/*
 * Connects an input logic item to an output item and always reports index 2.
 */
using VelraBex.Infrastructure.Domain.Logic;
using VelraBex.DomainModel.Logic.Abstract;

namespace VelraBex.DomainModel.Logic.Connection
{
    public class LoadConnection : Abstract.Connection
    {
        public override int Index => 2;

        /// <summary>
        /// Internal, so only this assembly creates it; both items go unchanged to the base.
        /// </summary>
        internal LoadConnection(ILogicItem _in, ILogicItem _out) : base(_in, _out)
        {
        }
    }
}
