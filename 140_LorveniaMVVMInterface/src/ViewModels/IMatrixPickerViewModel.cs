using Lorvenia.Data.Models;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IMatrixPickerViewModel
    {
        bool Canceled { get; }

        NamedModel ReturnValue { get; }
    }
}
