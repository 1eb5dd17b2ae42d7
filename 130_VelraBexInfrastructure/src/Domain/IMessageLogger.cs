using VelraBex.Infrastructure.Enums;

namespace VelraBex.Infrastructure.Domain
{
    /// <summary>
    /// Collects the messages of a task for the user.
    /// </summary>
    public interface IMessageLogger
    {
        void AddLogMessage(string message, TaskTreeItemType type);
    }
}
