using Lorvenia.MVVM.Base;
using Lorvenia.MVVM.Collections;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.MVVM.Messages;

namespace Lorvenia.MVVM.ViewModels
{
    /// <summary>
    /// The start page: the projects saved last, newest first, at most ten.
    /// </summary>
    public class StartPageViewModel : ObservableObject, IStartPageViewModel
    {
        public StartPageViewModel(IMessengerService messengerService)
        {
            messengerService.Register<SaveRecentProjectsMessage>(this, x => RecentProjects.Insert(0, x.Project));
        }

        public LimitedRecentProjectCollection RecentProjects { get; } = new LimitedRecentProjectCollection(10);
    }
}
