using Lorvenia.SettingConverter.Interface.Errors;

namespace Lorvenia.MVVM.Interface.ViewModels
{
    public interface ILogsViewModel
    {
        void AddLog(ErrorLevel level, string message);
    }
}
