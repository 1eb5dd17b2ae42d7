namespace VelraBex.Infrastructure.Domain.Logic
{
    public interface ILogicWorkspace
    {
        bool UndoEnabled { get; }
        bool RedoEnabled { get; }
        void Undo();
        void Redo();
    }
}
