/*
 * A link between two logic items whose ends are fixed at construction as In and Out. The subclass
 * supplies the Index.
 */
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Abstract
{
    public abstract class Connection : IConnection
    {
        public abstract int Index { get; }

        internal Connection(ILogicItem @in, ILogicItem @out)
        {
            In = @in;
            Out = @out;
        }

        public ILogicItem In { get; }

        public ILogicItem Out { get; }

        /// <summary>
        /// Returns the far end as seen from pointOfView, comparing by reference; throws a
        /// LogicException with InvalidConnection when pointOfView is neither end.
        /// </summary>
        public ILogicItem ReferenceTo(ILogicItem pointOfView)
        {
            if (In == pointOfView)
            {
                return Out;
            }

            if (Out == pointOfView)
            {
                return In;
            }

            throw new LogicException("Invalid Connection", CompilationError.InvalidConnection);
        }
    }
}
