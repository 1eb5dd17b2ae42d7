using Lorvenia.MVVM.Interface.Services;

namespace Lorvenia.MVVM.Services
{
    /// <summary>
    /// Watches the files of the open projects; the projects ask nothing of it yet.
    /// </summary>
    public class WatcherService : IWatcherService
    {
    }
}
