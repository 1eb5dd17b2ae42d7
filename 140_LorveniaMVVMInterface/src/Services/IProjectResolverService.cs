using Lorvenia.MVVM.Interface.ViewModels;

namespace Lorvenia.MVVM.Interface.Services
{
    public interface IProjectResolverService
    {
        ISelectableViewModel Resolve(string pathToOpen);
    }
}
