namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface ISettingsViewModel
    {
        bool Canceled { get; }

        object ReturnValue { get; }

        bool IsInputSelected { get; }

        bool IsP5Selected { get; }
    }
}
