namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface ISettingsViewModel
    {
    }
}
