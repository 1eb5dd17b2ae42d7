/*
 * Connects an input logic item to an output item and always reports index 1.
 */
using VelraBex.Infrastructure.Domain.Logic;
using VelraBex.DomainModel.Logic.Abstract;

namespace VelraBex.DomainModel.Logic.Connection
{
    public class InvertedConnection : Abstract.Connection
    {
        public override int Index => 1;

        /// <summary>
        /// Internal, so only this assembly creates it; both items go unchanged to the base.
        /// </summary>
        internal InvertedConnection(ILogicItem _in, ILogicItem _out) : base(_in, _out)
        {
        }
    }
}
