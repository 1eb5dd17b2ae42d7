/*
 * Provides a process-wide static Logger that forwards every call, under one lock, to a single
 * ITortenorLogger set by Init, and ConsoleLogger, a Serilog-based implementation. ConsoleLogger
 * keeps its Serilog logger, log path and error count in static fields, so all instances share
 * them. It starts with console-only output; SetLogDirectory then rebuilds the logger to add a
 * timestamped file. Error and LogOperationFailed each raise the shared error count, which
 * Logger.ErrorCounter reports back.
 */
using System;
using System.IO;
using System.Reflection;
using Serilog;
using Serilog.Core;
using Serilog.Sinks.SystemConsole.Themes;

namespace ZenleZa.Transfer.Common
{
    /// <summary>
    /// Static facade over one ITortenorLogger; every call is a silent no-op until Init supplies an
    /// instance.
    /// </summary>
    public sealed class Logger
    {
        private Logger() { }

        /// <summary>
        /// Null until Init runs; each facade method checks it inside the lock, so Init may swap or
        /// clear it while other threads are logging.
        /// </summary>
        private static ITortenorLogger instance = null;
        /// <summary>
        /// A single lock guards both Init and every forwarded call, so calls are serialized and
        /// none reaches an instance that is being replaced.
        /// </summary>
        private static readonly object _lock = new object();

        /// <summary>
        /// With no instance this reports 0, not the errors that may have been counted by an
        /// instance set earlier and then cleared.
        /// </summary>
        public static int ErrorCounter()
        {
            lock (_lock)
            {
                if (instance != null)
                {
                    return instance.ErrorCounter();
                }
                else
                {
                    return 0;
                }
            }
        }

        /// <summary>
        /// Returns an empty string rather than null when no instance is set.
        /// </summary>
        public static string GetLogFile()
        {
            lock (_lock)
            {
                if (instance != null)
                {
                    return instance.GetLogFile();
                }
                else
                {
                    return "";
                }
            }
        }

        public static void SetLogDirectory(string logDirectory)
        {
            lock (_lock)
            {
                if (instance != null)
                {
                    instance.SetLogDirectory(logDirectory);
                }
            }
        }

        public static void Info(string msg, bool singleLine = true, bool removePrevMsg = false)
        {
            lock (_lock)
            {
                if (instance != null)
                {
                    instance.Info(msg, singleLine, removePrevMsg);
                }
            }
        }

        public static void Warning(string msg, bool singleLine = true, bool removePrevMsg = false)
        {
            lock (_lock)
            {
                if (instance != null)
                {
                    instance.Warning(msg, singleLine, removePrevMsg);
                }
            }
        }

        public static void Error(string msg, bool singleLine = true, bool removePrevMsg = false)
        {
            lock (_lock)
            {
                if (instance != null)
                {
                    instance.Error(msg, singleLine, removePrevMsg);
                }
            }
        }

        public static void Debug(string msg, bool singleLine = false, bool removePrevMsg = false)
        {
            lock (_lock)
            {
                if (instance != null)
                {
                    instance.Debug(msg, singleLine, removePrevMsg);
                }
            }
        }

        public static void LogOperationFailed()
        {
            lock (_lock)
            {
                if (instance != null)
                {
                    instance.LogOperationFailed();
                }
            }
        }

        /// <summary>
        /// Passing null turns every facade call back into a no-op; passing a new instance redirects
        /// all later calls to it.
        /// </summary>
        public static void Init(ITortenorLogger inst)
        {
            lock (_lock)
            {
                instance = inst;
            }
        }
    }

    /// <summary>
    /// Every instance writes through the same static Serilog logger, so creating a second
    /// ConsoleLogger replaces the logger the first one uses.
    /// </summary>
    public sealed class ConsoleLogger : ITortenorLogger
    {
        static readonly string consoleTemplate = "{Message:lj}{NewLine}{Exception}";
        static readonly string fileTemplate = "{Timestamp:yyyy-MM-dd HH:mm:ss.fff} {Message:lj}{NewLine}{Exception}";
        /// <summary>
        /// Replaced both by the constructor and by SetLogDirectory; the last one to run decides
        /// where all instances write.
        /// </summary>
        private static Serilog.ILogger logger;
        private static string logFile;
        /// <summary>
        /// Public and static, so it counts errors across all instances and can be read or reset
        /// from outside without going through ErrorCounter.
        /// </summary>
        static public int errorCnt = 0;

        public int ErrorCounter()
        {
            return errorCnt;
        }

        /// <summary>
        /// Console-only output at Serilog's default minimum level, so Debug messages are dropped
        /// until SetLogDirectory sets the minimum to Debug.
        /// </summary>
        public ConsoleLogger()
        {
            logger = new LoggerConfiguration()
                    .WriteTo.Console(outputTemplate: consoleTemplate)
                    .CreateLogger();
        }

        ~ConsoleLogger()
        {
            Serilog.Log.CloseAndFlush();
        }

        public string GetLogFile()
        {
            return ConsoleLogger.logFile;
        }

        /// <summary>
        /// Builds the name as entry assembly name, underscore, local time as yyyy-MM-dd HH-mm-ss,
        /// then .log. The new logger is created before the directory check, so a missing directory
        /// is reported through it.
        /// </summary>
        public void SetLogDirectory(string logDirectory)
        {
            Serilog.Log.CloseAndFlush();

            // Cleared first so GetLogFile returns empty unless both checks below pass.
            ConsoleLogger.logFile = string.Empty;

            string logfile = String.Format("{0}_{1}.{2}",
                                            Assembly.GetEntryAssembly().GetName().Name,
                                            DateTime.Now.ToString("yyyy-MM-dd HH-mm-ss"),
                                            "log");

            // Joins with a backslash and no trimming, so a directory ending in a separator gives a
            // doubled separator in the path.
            string fullname = string.Format("{0}\\{1}", logDirectory, logfile);

            // Minimum level Debug so the file gets every level; the console sink is limited to
            // Warning and above, so Info and Debug go only to the file. The size limit is
            // 1073741824 bytes (1 GiB) with no rollover, and the sink keeps at most 31 files.
            ConsoleLogger.logger = new LoggerConfiguration()
                .MinimumLevel.Debug()
                    .WriteTo.Console(Serilog.Events.LogEventLevel.Warning, consoleTemplate)
                    .WriteTo.File(
                                fullname,
                                fileSizeLimitBytes: 1073741824L,
                                rollOnFileSizeLimit: false,
                                retainedFileCountLimit: 31,
                                outputTemplate: fileTemplate)
                    .CreateLogger();

            // The directory is checked only after the file sink is built; if it is absent the
            // method warns and leaves logFile empty.
            if (!Directory.Exists(logDirectory))
            {
                Warning(string.Format("Unable to access log folder '{0}'.", logDirectory));
                return;
            }

            // If the file sink has not produced the file by now, the method warns and returns, and
            // logFile stays empty.
            if (!System.IO.File.Exists(fullname))
            {
                Warning(string.Format("Log file '{0}' cannot be created.", logfile));
                return;
            }

            // Stored as an absolute path, so a relative log directory is resolved against the
            // current working directory.
            ConsoleLogger.logFile = Path.GetFullPath(fullname);

            Info(string.Format("Logging to '{0}'.", ConsoleLogger.logFile));
        }

        /// <summary>
        /// Writes nothing while the static logger is null, which cannot happen after the
        /// constructor has run.
        /// </summary>
        public void Info(string msg, bool singleLine = true, bool removePrevMsg = false)
        {
            if (ConsoleLogger.logger != null)
            {
                // Only the CRLF pair is replaced by a space; a lone LF or CR stays in the text.
                if (singleLine)
                {
                    msg = msg.Replace("\r\n", " ");
                }

                // A leading carriage return sends the console cursor back to the start of the
                // line, so the new text writes over the previous output line.
                if (removePrevMsg)
                {
                    ConsoleLogger.logger.Information("\r" + msg);
                }
                else
                {
                    ConsoleLogger.logger.Information(msg);
                }
            }
        }

        public void Warning(string msg, bool singleLine = true, bool removePrevMsg = false)
        {
            if (ConsoleLogger.logger != null)
            {
                if (singleLine)
                {
                    msg = msg.Replace("\r\n", " ");
                }

                if (removePrevMsg)
                {
                    ConsoleLogger.logger.Warning("\r[Warning] " + msg);
                }
                else
                {
                    ConsoleLogger.logger.Warning("[Warning] " + msg);
                }
            }
        }

        /// <summary>
        /// Unlike the other levels, this one adds the "[Error] " prefix and always increments
        /// errorCnt, even when no Serilog logger exists.
        /// </summary>
        public void Error(string msg, bool singleLine = true, bool removePrevMsg = false)
        {
            if (ConsoleLogger.logger != null)
            {
                if (singleLine)
                {
                    msg = msg.Replace("\r\n", " ");
                }

                if (removePrevMsg)
                {
                    ConsoleLogger.logger.Error("\r[Error] " + msg);
                }
                else
                {
                    ConsoleLogger.logger.Error("[Error] " + msg);
                }
            }
            errorCnt++;
        }

        /// <summary>
        /// Defaults to keeping line breaks, unlike the other three levels, which fold CRLF by
        /// default.
        /// </summary>
        public void Debug(string msg, bool singleLine = false, bool removePrevMsg = false)
        {
            if (ConsoleLogger.logger != null)
            {
                if (singleLine)
                {
                    msg = msg.Replace("\r\n", " ");
                }

                if (removePrevMsg)
                {
                    ConsoleLogger.logger.Debug("\r" + msg);
                }
                else
                {
                    ConsoleLogger.logger.Debug(msg);
                }
            }
        }

        /// <summary>
        /// Either branch adds exactly one to errorCnt: through Error when a logger exists, directly
        /// otherwise. With a logger it also writes an Info line pointing to the log file.
        /// </summary>
        public void LogOperationFailed()
        {
            if (ConsoleLogger.logger != null)
            {
                Error("Operation failed.");
                Info("Please see the log file to get more details.");
            }
            else
            {
                errorCnt++;
            }
        }
    }
}
