using System;
using VelraBex.Infrastructure.Enums;

namespace VelraBex.Infrastructure.Services
{
    public interface ILogger
    {
        void Debug(LogPrefix prefix, string message, Exception exception = null, params object[] parameters);
        void Error(LogPrefix prefix, string message, Exception exception = null, params object[] parameters);
        void Warn(LogPrefix prefix, string message, Exception exception = null, params object[] parameters);
        void Info(LogPrefix prefix, string message, Exception exception = null, params object[] parameters);
        void Transfer(string message);
        void WriteCommandLog(string message);
        void InitWriteCommandLogger();
        string GetLogFolder();
    }
}
