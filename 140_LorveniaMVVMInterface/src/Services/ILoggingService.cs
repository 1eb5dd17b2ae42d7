using System;

namespace Lorvenia.MVVM.Interface.Services
{
    public interface ILoggingService
    {
        void Info(string message);

        void Warn(string message);

        void Warn(Exception exception);

        void Error(string message);

        void Fatal(string message);

        void Fatal(Exception exception);
    }
}
