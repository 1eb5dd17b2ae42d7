/*
 * Wraps log4net for the application through three loggers. CommonLog takes general messages,
 * CommunicationLog takes transferred data, and GetSetLog takes written commands but exists only
 * after InitWriteCommandLogger. The Debug, Error, Warn and Info methods build their text through
 * GetMessage, which puts a LogPrefix in front and appends a dump of any non-null parameters. Other
 * code reaches the registered instance through Current, which asks the IoC container.
 */
using System;
using System.IO;
using System.Linq;
using VelraBex.Common.Extensions;
using VelraBex.Infrastructure;
using VelraBex.Infrastructure.Enums;
using VelraBex.Infrastructure.Services;
using log4net;
using log4net.Appender;

namespace VelraBex.Common
{
    public sealed class EPLogger : ILogger
    {
        private const string ParametersName = "Parameters: ";
        /// <summary>
        /// Resolved on each read, so it yields null until the IoC container has been built.
        /// </summary>
        private static ILogger Instance => IoC.Resolve<ILogger>();

        public EPLogger()
        {
            Log = LogManager.GetLogger("CommonLog");
            TransferLog = LogManager.GetLogger("CommunicationLog");
        }

        public static ILogger Current => Instance;

        public ILog Log { get; }
        public ILog TransferLog { get; }
        public ILog WriteCommandLogger { get; private set; }
        /// <summary>
        /// The first call creates the GetSetLog logger. Each later call instead deletes, if it
        /// exists, the file written by the file appender named SimpleFileAppender, so the command
        /// log starts over.
        /// </summary>
        public void InitWriteCommandLogger()
        {
            var fileAppender = Log.Logger.Repository.GetAppenders().OfType<FileAppender>().FirstOrDefault(p => p.Name == "SimpleFileAppender");
            if (WriteCommandLogger != null)
            {
                CleanUp(fileAppender?.File);
            }
            else
            {
                WriteCommandLogger = LogManager.GetLogger("GetSetLog");
            }
        }

        private static void CleanUp(string logFile)
        {
            FileInfo fileInfo = new FileInfo(logFile);
            if (fileInfo.Exists)
            {
                fileInfo.Delete();
            }
        }

        /// <summary>
        /// Does nothing until InitWriteCommandLogger has created the logger.
        /// </summary>
        public void WriteCommandLog(string message) => WriteCommandLogger?.Info(message);

        /// <summary>
        /// Debug, Error, Warn and Info share one shape: the log4net overload taking an exception is
        /// used only when one was passed, and parameters are always formatted by GetMessage.
        /// </summary>
        public void Debug(LogPrefix prefix, string message, Exception exception = null, params object[] parameters)
        {
            if (exception == null)
            {
                Log.Debug(GetMessage(prefix, message, parameters));
            }
            else
            {
                Log.Debug(GetMessage(prefix, message, parameters), exception);
            }
        }

        public void Error(LogPrefix prefix, string message, Exception exception = null, params object[] parameters)
        {
            if (exception == null)
            {
                Log.Error(GetMessage(prefix, message, parameters));
            }
            else
            {
                Log.Error(GetMessage(prefix, message, parameters), exception);
            }
        }

        public void Warn(LogPrefix prefix, string message, Exception exception = null, params object[] parameters)
        {
            if (exception == null)
            {
                Log.Warn(GetMessage(prefix, message, parameters));
            }
            else
            {
                Log.Warn(GetMessage(prefix, message, parameters), exception);
            }
        }

        public void Info(LogPrefix prefix, string message, Exception exception = null, params object[] parameters)
        {
            if (exception == null)
            {
                Log.Info(GetMessage(prefix, message, parameters));
            }
            else
            {
                Log.Info(GetMessage(prefix, message, parameters), exception);
            }
        }

        public void Transfer(string message) => TransferLog.Info(message);

        /// <summary>
        /// Returns an empty string when no "VelraBexLogger" rolling appender is configured.
        /// </summary>
        public string GetLogFolder()
        {
            // Only a RollingFileAppender with exactly this name counts; the folder is the
            // directory part of its current file path.
            var rollingLog = Log.Logger.Repository.GetAppenders().OfType<RollingFileAppender>().FirstOrDefault(p => p.Name == "VelraBexLogger");
            return rollingLog!=null? Path.GetDirectoryName(rollingLog.File): string.Empty;
        }

        /// <summary>
        /// Example: prefix ReceiveLog, message "Saved" and one parameter 5 give "ReceiveLog: Saved.
        /// Parameters:  [Int32: " + the ObjectDumper text + "]", with two spaces after the colon
        /// because ParametersName already ends in one. A null or empty array gives just
        /// "ReceiveLog: Saved". An array holding only nulls still takes the first branch but lists
        /// nothing.
        /// </summary>
        public static string GetMessage(LogPrefix prefix, string message, params object[] parameters)
        {
            return parameters is {Length: > 0}
                ? $"{prefix}: {message}. {ParametersName} {GetParameters(parameters)}"
                : $"{prefix}: {message}";
        }

        /// <summary>
        /// Each non-null parameter becomes "[TypeName: dump]", and the entries are joined with no
        /// separator between them.
        /// </summary>
        private static string GetParameters(params object[] parameters)
        {
            return parameters.Where(parameter => parameter != null).Aggregate(string.Empty,
                (current, parameter) => 
		current + "[" + parameter.GetType().Name + ": " + ObjectDumper.Dump(parameter) + "]");
        }
    }
}
