using System;
using Lorvenia.SettingConverter.Interface.Errors;
using NLog;

namespace Lorvenia.SettingConverter
{
    /// <summary>
    /// The engine's log: one NLog logger, with the fixed message forms the engine writes when a
    /// method starts, gets an argument, ends, reports its errors and its run time.
    /// </summary>
    public static class Loggers
    {
        private static readonly Logger Logger = LogManager.GetLogger("Lorvenia.SettingConverter");

        public static void Log(LogLevel level, string format, params object[] args)
        {
            Logger.Log(level, format, args);
        }

        public static void Debug(string format, params object[] args)
        {
            Logger.Debug(format, args);
        }

        public static void Info(string format, params object[] args)
        {
            Logger.Info(format, args);
        }

        public static void Warn(string format, params object[] args)
        {
            Logger.Warn(format, args);
        }

        public static void Error(string format, params object[] args)
        {
            Logger.Error(format, args);
        }

        public static void Error(Exception exception, string format, params object[] args)
        {
            Logger.Error(exception, format, args);
        }

        public static void MethodStartedDebug(string className, string methodName)
        {
            Logger.Debug("{0}.{1} : started.", className, methodName);
        }

        public static void MethodStartedInfo(string className, string methodName)
        {
            Logger.Info("{0}.{1} : started.", className, methodName);
        }

        public static void MethodArgumentDebug(string className, string methodName, string argumentName, object value)
        {
            Logger.Debug("{0}.{1} : argument {2} = '{3}'.", className, methodName, argumentName, value);
        }

        public static void MethodArgumentInfo(string className, string methodName, string argumentName, object value)
        {
            Logger.Info("{0}.{1} : argument {2} = '{3}'.", className, methodName, argumentName, value);
        }

        public static void MethodCompletedDebug(string className, string methodName, object result)
        {
            Logger.Debug("{0}.{1} : completed, result '{2}'.", className, methodName, result);
        }

        public static void MethodCompletedInfo(string className, string methodName, object result)
        {
            Logger.Info("{0}.{1} : completed, result '{2}'.", className, methodName, result);
        }

        public static void MethodErrorsDebug(string className, string methodName, IErrorCollection errors)
        {
            MethodErrors(LogLevel.Debug, className, methodName, errors);
        }

        public static void MethodErrorsInfo(string className, string methodName, IErrorCollection errors)
        {
            MethodErrors(LogLevel.Info, className, methodName, errors);
        }

        public static void MethodExecutionTimeDebug(string className, string methodName, TimeSpan elapsed)
        {
            Logger.Debug("{0}.{1} : execution time {2}.", className, methodName, elapsed);
        }

        private static void MethodErrors(LogLevel level, string className, string methodName, IErrorCollection errors)
        {
            if (errors == null)
            {
                return;
            }
            foreach (IError error in errors.Errors)
            {
                Logger.Log(level, "{0}.{1} : {2} '{3}'.", className, methodName, error.Level, error.Message);
            }
        }
    }
}
