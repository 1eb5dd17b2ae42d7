using Lorvenia.MVVM.Interface.Enums;
using Lorvenia.MVVM.Interface.ViewModels;

namespace Lorvenia.MVVM.Interface.Services
{
    public interface IMessageBoxService
    {
        IMessageBoxOptions GetDefaultOptions();

        ActionResult Show(IMessageBoxOptions options);
    }
}
