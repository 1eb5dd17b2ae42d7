/*
 * Connects two logic items and always reports input slot 0 on its output item.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Connection
{
    public class CountConnection : Abstract.Connection
    {
        public override int Index
        {
            get
            {
                return 0;
            }
        }

        /// <summary>
        /// Internal constructor; both items go unchanged to the base Connection.
        /// </summary>
        internal CountConnection(ILogicItem @in, ILogicItem @out)
            : base(@in, @out)
        {
        }
    }
}
