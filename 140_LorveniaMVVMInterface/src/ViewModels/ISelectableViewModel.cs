namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface ISelectableViewModel
    {
        string ProjectName { get; set; }

        string HeaderLimited { get; }

        string CurrentPath { get; set; }

        bool IsSelected { get; set; }
    }
}
