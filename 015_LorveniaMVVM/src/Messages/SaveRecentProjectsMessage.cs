using Lorvenia.MVVM.Models;

namespace Lorvenia.MVVM.Messages
{
    /// <summary>
    /// A project was saved: it goes to the top of the recent projects.
    /// </summary>
    public class SaveRecentProjectsMessage
    {
        public SaveRecentProjectsMessage(RecentProjectModel project)
        {
            Project = project;
        }

        public RecentProjectModel Project { get; }
    }
}
