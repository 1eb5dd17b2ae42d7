using System;
using System.Diagnostics;
using System.Text;
using System.ComponentModel;
using System.Data.OleDb;
using System.Windows.Forms;
using System.IO;

namespace Studio.Logger
{
	/// <summary>
	/// Logger class
	/// </summary>
	public sealed class EventLogger : IDisposable
	{
        // Name of logs cleaner
        const string LOG_CLEANER_NAME = "LogCleaner.exe";

        // Just for synchronization
        static object openLock = new Object();

        /// <summary>
        /// Error indicator (if some errors appeared then this flag must be <b>True</b>)
        /// </summary>
        public bool ErrorAppeared
        {
            // Once this is set it is never cleared here, and every writer and event-log accessor
            // then becomes a no-op for the life of the process.
            get;
            private set;
        }

        /// <summary>
        /// State of instance
        /// </summary>
        public Boolean Initialized
        {
            get
            {
                // The same lock guards Open, so readers see mInitialized only after Open's
                // critical section completes.
                lock (openLock)
                {
                    return mInitialized;
                }
            }
        }
        
        #region [db] Constructor/Destructor


        /// <summary>
        /// Instance of the logger
        /// </summary>
        private EventLogger()
        {
            // If the EventLog cannot even be constructed, the logger is permanently disabled
            // rather than failing when the singleton is created.
            try
            {
                // create an instance of the EventLog class
                mLogger = new EventLog();
            }
            catch (Exception)
            {
                ErrorAppeared = true;
            }
        }



        /// <summary>
        /// Singleton
        /// </summary>
        public static EventLogger Instance
        {
            get
            {
                return SingletonCreator.Instance;
            }
        }

        internal class SingletonCreator
        {
            static SingletonCreator()
            {
            }

        	internal static readonly EventLogger Instance = new EventLogger();
        }

        #region [db] Access to EventLog object

        /// <summary>
        /// EnableRaisingEvents indicates whether the client-wide event log monitoring system should monitor this log.
        /// </summary>
        public Boolean EnableRaisingEvents
        {
            get
            {
                // Reading through Engine would call Open, so the error flag is checked first to
                // avoid touching a failed log.
                if (ErrorAppeared)
                {
                    return false;
                }
                else
                {
                    return Engine.EnableRaisingEvents;
                }
            }
            set
            {
                if (!ErrorAppeared)
                {
                    Engine.EnableRaisingEvents = value;
                }
            }
        }

        /// <summary>
        /// EntryWritten event occurs when a new event log entry is occur.
        /// </summary>
        public event EntryWrittenEventHandler EntryWritten
        {
            add
            {
                if (!ErrorAppeared)
                {
                    Engine.EntryWritten += value;
                }
            }
            remove
            {
                if (!ErrorAppeared)
                {
                    Engine.EntryWritten -= value;
                }
            }
        }

        /// <summary>
        /// Entries returns the contents of an log as an array of EventLogEntry instances.
        /// </summary>
        public EventLogEntryCollection Entries
        {
            get
            {
                // This is not guarded by ErrorAppeared, unlike the members above, so callers get
                // the log even after an error.
                return Engine.Entries;
            }
        }

        #endregion

        #endregion Constructor/Destructor

        #region [db] Internals

        // Windows event logger instance
        private readonly EventLog mLogger = null;

        // Logger state
        private Boolean mInitialized = false;

        // Access to inner state and changing it...
        internal EventLog Engine
        {
            get
            {
                // Engine opens lazily. Any member that goes through it, including Entries and
                // Clear, can create the event source as a side effect.
                if (!Initialized)
                {
                    Open();
                }
                return mLogger;
            }
        }

        #endregion

        #region [db] Public API

        /// <summary>
        /// Enable logger (re-enable after <c>Close</c> if needed)
        /// </summary>
        public void Open()
        {
            // This is a double-checked pattern. The unlocked test is a fast path, and the test
            // inside the lock decides.
            if (Initialized || ErrorAppeared)
            {
                return;
            }

            lock (openLock)
            {
                if (mInitialized || ErrorAppeared)
                {
                    return;
                }

                // create an instance of the EventLog class
                // The log indicates the event log to which device stream will be written.

                try
                {
                    // Log and Source must be set before BeginInit/EndInit. Creating the source
                    // requires administrative rights, and failing to create it sets ErrorAppeared
                    // for good.
                    mLogger.Log = EventLoggerInstaller.EventsLoggerLog;
                    mLogger.Source = EventLoggerInstaller.EventsLoggerSource;
                    
                    if (!EventLog.Exists(mLogger.Log))
                    {
                        EventLog.CreateEventSource(mLogger.Source, mLogger.Log);
                    }

                    mLogger.BeginInit();
                    // The flag is set between BeginInit and EndInit. If EndInit throws, the catch
                    // resets it.
                    mInitialized = true;
                    mLogger.EndInit();
                }
                catch (Exception)
                {
                    ErrorAppeared = true;
                    mInitialized = false;
                }

                try
                {
                    // Failure to enable EntryWritten notification is ignored; writing entries
                    // still works without it.
                    mLogger.EnableRaisingEvents = true;
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Close logger
        /// </summary>
        public void Close()
        {
            // Close does not reset mInitialized, so Engine will not reopen the log after this.
            try
            {
                if (mLogger != null)
                {
                    mLogger.EnableRaisingEvents = false;
                    mLogger.Close();
                }
            }
            catch
            {
                ErrorAppeared = true;
            }
        }

        /// <summary>
        /// Clear logs simple way (only this process must log in)
        /// </summary>
        public void ClearSimple()
        {
            // Reading Engine opens the log if needed. Win32Exception from Clear is handled by
            // Clear below.
            if (Engine != null)
            {
                Engine.Clear();
            }
        }

        /// <summary>
        /// Clear logs
        /// </summary>
        public void Clear()
        {
            try
            {
                ClearSimple();
            }
            catch (Win32Exception ex)
            {
                // Only access-style Win32 failures fall back to the external cleaner. Other
                // exceptions propagate to the caller.
                CallLogCleanerProcess(ex);
            }
        }

        private void CallLogCleanerProcess(Win32Exception ex)
        {
            // The cleaner is expected next to the executable and is run with the "clean" argument.
            ProcessStartInfo startInfo = new ProcessStartInfo();

            // Установка параметров запуска
            startInfo.FileName = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), LOG_CLEANER_NAME);
            startInfo.Arguments = "clean";
            startInfo.WindowStyle = ProcessWindowStyle.Hidden;
            
            // Запуск
            using (Process runner = Process.Start(startInfo))
            {
                //Ждем 5 секунд, и если не завершился, принудтельно убиваем
                if (!runner.WaitForExit(5000))
                {
                    // The process gets 5 s to finish, then is killed and given up to 5 s more to
                    // exit before ExitCode is read.
                    runner.Kill();
                    // ожидаем завершения процесса
                    runner.WaitForExit(5000);
                }
                if (runner.ExitCode != 0)
                {
                    // A non-zero exit rethrows the original Win32Exception, so callers see the
                    // failure from the first attempt.
                    throw ex;
                }
            }
        }

        #endregion

        #region [db] Writing events into log

        /// <summary>
        /// Writing error message into log
        /// </summary>
        /// <param name="msg">message</param>
        public void WriteError(string msg)
        {
            WriteError(msg, null);
        }

        /// <summary>
        /// Writing error message into log
        /// </summary>
        /// <param name="msg">message</param>
        /// <param name="data">extra data</param>
        public void WriteError(string msg, string data)
        {
            try
            {
                // Writes before Open has run are dropped; this method never opens the log itself.
                if (!Initialized)
                {
                    return;
                }

                if (ErrorAppeared)
                {
                    return;
                }

                StringBuilder sb = new StringBuilder(msg);


                if (!string.IsNullOrEmpty(data))
                {
                    // AppendLine is used for the extra data, but no separator is added between msg
                    // and data.
                    sb.AppendLine(data);
                }

                Engine.WriteEntry(sb.ToString(), EventLogEntryType.Error);
            }
            catch (Exception ex)
            {
                // Any write failure disables the logger permanently and shows a message box once,
                // because later calls return early on ErrorAppeared.
                ErrorAppeared = true;
                MessageBox.Show(
                    string.Format("An error ocured ({0}). Logger will be disabled.", ex.Message),
                    "Logger Error");
            }
        }

        // Writing OleDB exceptions into log
        private string WriteOleDbExceptionDetails(OleDbException expt)
        {
            if (expt == null)
            {
                return string.Empty;
            }

            StringBuilder sb = new StringBuilder();

            // The type of the current exception.
            sb.AppendFormat("{0}{1}", expt.GetType().ToString(), Environment.NewLine);
            // A value that classifies the type of error occurring in the System.Data.OleDb.OleDbException object. 
            sb.AppendFormat("ErrorCode : {0} (0x{0:X}){1}", expt.ErrorCode, Environment.NewLine);

            // Details of the specific exception
            int x = 0;
            // Each provider error gets its own indexed block, for example OleDbError[0],
            // OleDbError[1].
            foreach (OleDbError err in expt.Errors)
            {
                string strErrIdx = string.Format("OleDbError[{0}]", x++);

                sb.AppendFormat("{0}{1}", strErrIdx, Environment.NewLine);
                sb.AppendFormat("{0} Message     : {1}{2}", strErrIdx, err.Message, Environment.NewLine);                               // A string that describes the error.
                sb.AppendFormat("{0} NativeError : {1} (0x{1:X}){2}", strErrIdx, err.NativeError, Environment.NewLine);                 // The data source-specific error information.
                sb.AppendFormat("{0} Source      : {1}{2}", strErrIdx, err.Source, Environment.NewLine);                                // The name of the Component that generates the error.
                sb.AppendFormat("{0} SQLState    : {1} (0x{1:X}){2}", strErrIdx, err.SQLState, Environment.NewLine);                    // The cause of this particular error.
            }

            return sb.ToString();
        }

        // Collecting exception details and writing then in log
        private string WriteExceptionSpecificDetails(Exception expt)
        {
            // Only OleDbException has extra details. For every other type this returns null and
            // nothing is appended.
            OleDbException oleDbEx = expt as OleDbException;
            if (oleDbEx != null)
            {
                return WriteOleDbExceptionDetails(oleDbEx);
            }

            return null;
        }

        /// <summary>
        /// Writing exception infromations into log
        /// </summary>
        /// <param name="expt">exception</param>
        public void WriteException(Exception expt)
        {
            WriteException(expt == null ? "Error" : expt.Message, expt);
        }

        /// <summary>
        /// Writing exception infromations into log
        /// </summary>
        /// <param name="msg">message</param>
        /// <param name="expt">exception</param>
        public void WriteException(string msg, Exception expt)
        {
            try
            {
                if (expt == null)
                {
                    WriteError(msg);
                    return;
                }

                StringBuilder sb = new StringBuilder();
                if (!string.IsNullOrEmpty(expt.Message))
                {
                    sb.AppendFormat("{0}{1}", expt.Message, Environment.NewLine);
                }
                if (!string.IsNullOrEmpty(expt.Source))
                {
                    sb.AppendFormat("{0}{1}", expt.Source, Environment.NewLine);
                }
                if (!string.IsNullOrEmpty(expt.StackTrace))
                {
                    sb.AppendFormat("{0}{1}", expt.StackTrace, Environment.NewLine);
                }
                if (expt.TargetSite != null)
                {
                    sb.AppendFormat("{0}{1}", expt.TargetSite.ToString(), Environment.NewLine);
                }

                string exptDetails = WriteExceptionSpecificDetails(expt);
                if (!string.IsNullOrEmpty(exptDetails))
                {
                    sb.AppendFormat("{1}Extra details: {0}{1}", exptDetails, Environment.NewLine);
                }

                WriteError(msg, sb.ToString());

                if (expt.InnerException != null)
                {
                    // Inner exceptions are written as separate entries, one per nesting level,
                    // outermost first.
                    WriteException("Inner exception", expt.InnerException);
                }
            }
            catch
            {
                // WriteError swallows its own failures, so this fallback cannot recurse.
                WriteError("Exception in WriteException");
            }
        }

        /// <summary>
        /// Writing warning message into log
        /// </summary>
        /// <param name="msg">message</param>
        public void WriteWarning(string msg)
        {
            try
            {
                if (!Initialized)
                {
                    return;
                }
                if (ErrorAppeared)
                {
                    return;
                }

                Engine.WriteEntry(msg, EventLogEntryType.Warning);
            }
            catch
            {
                // WriteError exits early once ErrorAppeared is set, so this records nothing after
                // an earlier failure.
                WriteError("Exception in WriteWarning");
            }
        }

        /// <summary>
        /// Writing information message into log
        /// </summary>
        /// <param name="msg">message</param>
        public void WriteInformation(string msg)
        {
            try
            {
                if (!Initialized)
                {
                    return;
                }
                if (ErrorAppeared)
                {
                    return;
                }
                Engine.WriteEntry(msg, EventLogEntryType.Information);
            }
            catch
            {
                WriteError("Exception in WriteInformation");
            }
        }

        #endregion
        
        #region [db] IDisposable interface

        /// <summary>
        /// Dispose the object.  
        /// </summary>
        public void Dispose()
        {
            // Close runs before Dispose so event raising is switched off before the EventLog is
            // released.
            Close();

            if (mLogger != null)
            {
                mLogger.Dispose();
            }

            GC.SuppressFinalize(this);
        }

        #endregion
    }

    /// <summary>
    /// Installer for event logger
    /// </summary>
    [RunInstaller(true)]
    public class EventLoggerInstaller : EventLogInstaller
    {
        /// <summary>
        /// The installer and EventLogger.Open both read these names. Changing either one leaves
        /// already registered sources pointing at the old log.
        /// </summary>
        public static readonly string EventsLoggerSource = @"SE FennoZa S1";
        public static readonly string EventsLoggerLog = @"Zallanex Electric FennoZa S1 Studio";

        /// <summary>
        /// RunInstaller lets installutil register the source and log with administrative rights, so
        /// Open need not create them.
        /// </summary>
        public EventLoggerInstaller()
        {
            Source = EventsLoggerSource;
            Log = EventsLoggerLog;
        }

        public override void Install(System.Collections.IDictionary stateSaver)
        {
            Context.LogMessage(@"Studio.Logger.dll Installation");
            base.Install(stateSaver);
        }

        public override void Uninstall(System.Collections.IDictionary savedState)
        {
            Context.LogMessage(@"Studio.Logger.dll Uninstallation");
            base.Uninstall(savedState);
        }
    }
}
