/*
 * Carries only a rollback count. Execute and UnExecute do nothing.
 */
using VelraBex.Infrastructure.UndoRedo;

namespace VelraBex.DomainModel.Logic.Commands
{
    public class TransactionCommand : ICommand
    {

        public TransactionCommand(int rollbackCommandsCount)
        {
            RollbackCommandsCount = rollbackCommandsCount;
        }

        public int RollbackCommandsCount { get; }

        public void Execute()
        {
        }

        public void UnExecute()
        {
        }
    }
}
