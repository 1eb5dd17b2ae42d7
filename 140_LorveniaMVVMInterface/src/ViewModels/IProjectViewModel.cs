using System.Threading.Tasks;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IProjectViewModel<T> : ISelectableViewModel
    {
        T Current { get; set; }

        Task InitializeViewModel();
    }
}
