/*
 * Connects an input logic item to an output item and always reports index 0.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Connection
{
    public class NormalConnection : Abstract.Connection
    {
        public override int Index => 0;

        /// <summary>
        /// Internal, so only this assembly creates it; both items go unchanged to the base.
        /// </summary>
        internal NormalConnection(ILogicItem _in, ILogicItem _out) : base(_in, _out)
        {
        }
    }
}
