/*
 * A process-wide logger queues security events for background writing through log4net. The
 * constructor loads log4netConf.xml (watched for changes), wraps the log4net logger in a
 * LoggerEventHandler whose dispatch thread drains a queue, and hooks ProcessExit so the queue is
 * shut down when the process ends. Log stamps each event with the output directory from
 * PathToLogfile before queuing it, so the appender that writes it knows where to put it.
 * PathToLogfile falls back from a per-user registry value to an application-wide value, and then
 * to a common application-data default. The result is cached until it is reset to empty.
 */
using System;
using System.IO;
using Melrovex.Registry;
using log4net;

namespace Studio.Logger
{
	/// <summary>
	/// Logger class
	/// </summary>
	public sealed class AsyncLogger : IDisposable
	{
        #region [db] Single instance

        /// <summary>
        /// Singleton
        /// </summary>
        public static AsyncLogger Instance
        {
            get
            {
                // The nested class with an explicit static constructor defers creating the
                // instance until Instance is first read, instead of when AsyncLogger's type is
                // loaded.
                return SingletonCreator.Instance;
            }
        }

        internal class SingletonCreator
        {
            /// <summary>
            /// The empty static constructor stops the compiler marking the type beforefieldinit,
            /// which keeps the lazy timing of the field below.
            /// </summary>
            static SingletonCreator()
            {
            }

        	/// <summary>
        	/// The runtime runs type initialization once, so every caller shares this single logger
        	/// and its dispatch thread.
        	/// </summary>
        	internal static readonly AsyncLogger Instance = new AsyncLogger();
        }

        #endregion

        #region [db] Interface

        /// <summary>
        /// Logs the event.
        /// </summary>
        /// <param name="secureEvent">Event to log.</param>
        public void Log(SecurityEvent secureEvent)
        {
            // mHandler becomes null after ShutdownLogger, so events logged after Dispose or
            // process exit are dropped without error.
            if (mHandler == null)
            {
                return;
            }

            // The path is set on the caller's thread before queuing, so each event keeps the
            // directory that was current when Log was called.
            secureEvent.PathToLogfile = PathToLogfile;
            mHandler.Log(secureEvent);
        }

        /// <summary>
        /// An empty value means "not resolved yet". Setting it to null or empty forces a new
        /// registry lookup on the next get.
        /// </summary>
        private string mPathToLogfile = string.Empty;

        /// <summary>
        /// Gets or sets output path of log file.
        /// </summary>
        public string PathToLogfile
        {
            get
            {
                bool nonValid = false;
                bool valid = false;
                bool created = false;
                bool registryFetched = false;

                if (string.IsNullOrEmpty(mPathToLogfile))
                {
                    string outPath = AppRegistry.GetCurrentUserValueAsString("S1SecurityLogs");

                    if (!string.IsNullOrEmpty(outPath))
                    {
                        registryFetched = true;

                        try
                        {
                            // An existing directory is accepted as is. A missing one is created,
                            // and CreateDirectory throwing (bad path, no access) sends control to
                            // the fallback.
                            if (Directory.Exists(outPath))
                            {
                                mPathToLogfile = outPath;
                                valid = true;
                            }
                            else
                            {
                                Directory.CreateDirectory(outPath);
                                mPathToLogfile = outPath;
                                created = true;
                            }
                        }
                        catch (Exception)
                        {
                            nonValid = true;
                        }
                    }
                    else
                    {
                        nonValid = true;
                    }

                    if (nonValid)
                    {
                        // The application-wide value is taken without checking or creating the
                        // directory.
                        outPath = AppRegistry.GetValueAsString("S1SecurityLogs");

                        if (!string.IsNullOrEmpty(outPath))
                        {
                            mPathToLogfile = outPath;

                            // The warning fires only when a per-user value existed but failed. A
                            // missing per-user value falls back silently.
                            if ((registryFetched) && (!valid) && (!created))
                            {
                                EventLogger.Instance.WriteWarning("Registry entry with destination path forcurrent user is invalid. Events will be extracted with use of default application settings. Destination path: " + outPath);
                            }
                        }
                        else
                        {
                            // The default is written back to the registry, so the next resolution
                            // finds it at the application-wide step. It is not created here; the
                            // folders are made when the first event file is written.
                            string defaultDir = Melrovex.Common.AppData.CommonAppDataPath(
                                System.Windows.Forms.Application.CompanyName,
                                System.Windows.Forms.Application.ProductName,
                                "S1 Security Events");

                            AppRegistry.SetValue("S1SecurityLogs", defaultDir);
                            mPathToLogfile = defaultDir;
                        }
                    }
                }

            	return mPathToLogfile;
            }
            set
            {
                mPathToLogfile = value;
            }
        }

        #endregion

        #region [db] Internals

        // Log4Net Logger
        private ILog mLogger = null;

        // Handler for events
        private LoggerEventHandler<SecurityEvent> mHandler = null;
        
        // Constructor
        private AsyncLogger()
        {
            // Initialize logger
            InitializeLogger();
        }

        // Logger initalization
        private void InitializeLogger()
        {
            // Initialize Log4Net infrastructure
            log4net.Config.XmlConfigurator.ConfigureAndWatch(new FileInfo("log4netConf.xml"));

            // Create loggger handler
            mLogger = log4net.LogManager.GetLogger(typeof(AsyncLogger));
            mHandler = new LoggerEventHandler<SecurityEvent>(mLogger);

            // Hook ProcessExit
            AppDomain.CurrentDomain.ProcessExit += new EventHandler(OnProcessExit);
        }

        // Shutdown internal logger
        private void ShutdownLogger()
        {
            if (mHandler == null)
            {
                return;
            }

            // Shutdown lets the dispatch thread drain what is queued. Nulling mHandler afterwards
            // makes further Log calls no-ops.
            mHandler.Shutdown();
            mHandler.Dispose();
            mHandler = null;
        }

        // Process Exit handler
        private void OnProcessExit(object sender, EventArgs e)
        {
            ShutdownLogger();
        }

        #endregion

        #region [db] IDisposable interface

        /// <summary>
        /// Dispose the object.
        /// </summary>
        public void Dispose()
        {
            // A new delegate over the same target and method compares equal, so this removes the
            // handler added in InitializeLogger.
            AppDomain.CurrentDomain.ProcessExit -= new EventHandler(OnProcessExit);
            ShutdownLogger();
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
