/*
 * Root of the logic undo/redo commands. It holds the target item and leaves Execute and UnExecute
 * to subclasses. RollbackCommandsCount is never set, so it reads 0.
 */
using VelraBex.DomainModel.Logic.Abstract;
using VelraBex.Infrastructure.UndoRedo;

namespace VelraBex.DomainModel.Logic.Commands.Abstract
{
	public abstract class LogicCommand<T> : ICommand where T : LogicItem
    {
        protected readonly T LogicItem;
        private T logicItem;

        protected LogicCommand(T logicItem)
        {
            LogicItem = logicItem;
        }

        public abstract void Execute();
        public abstract void UnExecute();
        public int RollbackCommandsCount { get; }
    }
}
