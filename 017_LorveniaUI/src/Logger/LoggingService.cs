using System;
using Lorvenia.MVVM.Interface.Services;
using Lorvenia.MVVM.Interface.ViewModels;
using Lorvenia.SettingConverter.Interface.Errors;
using NLog;

namespace Lorvenia.UI.Logger
{
    /// <summary>
    /// The program's log: each entry goes to the log file (NLog) and to the log panel.
    /// </summary>
    public class LoggingService : ILoggingService
    {
        private static readonly NLog.Logger Logger = LogManager.GetLogger("Lorvenia.UI");
        private readonly ILogsViewModel _logsViewModel;

        private LoggingService(ILogsViewModel logsViewModel)
        {
            _logsViewModel = logsViewModel;
        }

        public static ILoggingService GetLoggingService(ILogsViewModel logsViewModel)
        {
            return new LoggingService(logsViewModel);
        }

        public void Info(string message)
        {
            Logger.Info(message);
            _logsViewModel.AddLog(ErrorLevel.Info, message);
        }

        public void Warn(string message)
        {
            Logger.Warn(message);
            _logsViewModel.AddLog(ErrorLevel.Warning, message);
        }

        public void Warn(Exception exception)
        {
            Logger.Warn(exception);
            _logsViewModel.AddLog(ErrorLevel.Warning, exception.Message);
        }

        public void Error(string message)
        {
            Logger.Error(message);
            _logsViewModel.AddLog(ErrorLevel.Error, message);
        }

        public void Fatal(string message)
        {
            Logger.Fatal(message);
            _logsViewModel.AddLog(ErrorLevel.Fatal, message);
        }

        public void Fatal(Exception exception)
        {
            Logger.Fatal(exception);
            _logsViewModel.AddLog(ErrorLevel.Fatal, exception.Message);
        }
    }
}
