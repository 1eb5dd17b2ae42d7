namespace VelraBex.Infrastructure.UndoRedo
{
    /// <summary>
    /// One undoable step. RollbackCommandsCount &gt; 0 marks a transaction that groups that many
    /// earlier steps.
    /// </summary>
    public interface ICommand
    {
        void Execute();
        void UnExecute();
        int RollbackCommandsCount { get; }
    }
}
