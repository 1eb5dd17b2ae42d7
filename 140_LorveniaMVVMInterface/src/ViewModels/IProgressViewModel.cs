using System.Collections.ObjectModel;
using Lorvenia.SettingConverter.Interface.Errors;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface IProgressViewModel
    {
        bool Endless { get; set; }

        bool Working { get; set; }

        string FilePathToShow { get; set; }

        ObservableCollection<IError> Errors { get; set; }
    }
}
