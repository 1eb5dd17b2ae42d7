/*
 * Watches the product config directory, and a legacy config directory when one applies, for file
 * name and last-write changes, then reloads the configured products once the events have settled.
 * Initialize builds the watchers, and every change or rename event ends up in ConfigChanged.
 * ConfigChanged uses the shared waiterThreadStarted flag so that later events return early while a
 * reload is already waiting. The reload runs on a BackgroundWorker, which sleeps one second,
 * clears the flag and calls UpdateManager.UseConfiguredProducts. Failures during setup and during
 * the reload are logged, not thrown.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Threading;
using SesuUtilities;

namespace JaldeMex.SoftwareUpdate
{
    public static class ConfigDirWatcher
    {
        /// <summary>
        /// Set at the very start of Initialize, before the try block, so it stays true even when
        /// creating the watchers fails and only a log entry is written.
        /// </summary>
        private static bool isInitialized;
        public static bool IsInitialized
        {
            get { return isInitialized; }
        }

        private static void SetIsInitialized(bool value)
        {
            isInitialized = value;
        }

        /// <summary>
        /// True from the moment ConfigChanged schedules a reload until the worker's one-second
        /// sleep ends; events arriving in that window start no further reload.
        /// </summary>
        private static bool waiterThreadStarted;
        public static bool WaiterThreadStarted
        {
            get { return waiterThreadStarted; }
        }

        private static void SetWaiterThreadStarted(bool value)
        {
            waiterThreadStarted = value;
        }
        #region Fields
        /// <summary>
        /// Holds up to two watchers: the main directory if it exists and the legacy directory if
        /// MustReadLegacyXmlConfigDirectory accepts it. It is null before Initialize and after
        /// StopWatchingForUnitTestsOnly.
        /// </summary>
        private static List<FileSystemWatcher> watchers;
        /// <summary>
        /// Replaced by a new BackgroundWorker each time a reload is scheduled, so it only refers to
        /// the most recent one.
        /// </summary>
        private static BackgroundWorker waiterThread;
        #endregion Fields


        #region Public Methods and Operators
        /// <summary>
        /// Builds a fresh watcher list on each call. A missing main directory is logged and
        /// skipped, so the list can end up empty, or hold only the legacy watcher.
        /// </summary>
        public static void Initialize()
        {
            SetIsInitialized(true);

            Global.Log.Info(StringTable.Product_ConfigFile_initialize);
            try
            {
                watchers = new List<FileSystemWatcher>();

                string xmlConfigDirectory = ConfigFilesReader.SesuConfigDirectoryPath;
                if (Directory.Exists(xmlConfigDirectory))
                {
                    // No filter argument is given, so every file directly in the directory raises
                    // events, not only files that match the config wildcard.
                    watchers.Add(new FileSystemWatcher(xmlConfigDirectory));
                }
                else
                {
                    Global.Log.Error(StringTable.Product_ConfigFile_directoryNotFound + xmlConfigDirectory);
                }

                string legacyXmlConfigDirectory = ConfigFilesReader.GetLegacyXmlConfigDirectory();
                // The legacy directory is watched only when its registry path is non-empty,
                // differs from the main directory and exists on disk, which is the same check the
                // reader applies.
                if (ConfigFilesReader.MustReadLegacyXmlConfigDirectory(legacyXmlConfigDirectory))
                {
                    watchers.Add(new FileSystemWatcher(legacyXmlConfigDirectory));
                }

                foreach (FileSystemWatcher watcher in watchers)
                {
                    // each watcher looks for changes in the file names or in the file last write time
                    watcher.NotifyFilter = NotifyFilters.FileName | NotifyFilters.LastWrite;

                    watcher.Changed += OnConfigChanged;
                    watcher.Created += OnConfigChanged;
                    watcher.Deleted += OnConfigChanged;
                    // Renamed binds to the RenamedEventArgs overload of OnConfigChanged, so
                    // renames log both the old and the new path.
                    watcher.Renamed += OnConfigChanged;
                    // in case of buffer overflow, take appropriate action
                    watcher.Error += OnError;

                    // Events only start after this line, once every handler is attached.
                    watcher.EnableRaisingEvents = true;
                }
            }
            catch (Exception ex)
            {
                Global.Log.Error(StringTable.Product_ConfigFile_error + ex);
            }
        }

        /// <summary>
        /// Undoes Initialize in reverse order: it stops events first, then detaches the handlers
        /// and disposes each watcher. IsInitialized is cleared only when watchers existed, so
        /// calling this before Initialize changes nothing.
        /// </summary>
        public static void StopWatchingForUnitTestsOnly()
        {
            if (watchers != null)
            {
                foreach (FileSystemWatcher watcher in watchers)
                {
                    watcher.EnableRaisingEvents = false;

                    watcher.Changed -= OnConfigChanged;
                    watcher.Created -= OnConfigChanged;
                    watcher.Deleted -= OnConfigChanged;
                    watcher.Renamed -= OnConfigChanged;
                    watcher.Error -= OnError;

                    watcher.Dispose();
                }
                watchers = null;

                SetIsInitialized(false);
            }
        }
        #endregion Public Methods and Operators


        #region Methods

        /// <summary>
        /// Handles Changed, Created and Deleted events. It logs the change kind and path, then
        /// defers to ConfigChanged.
        /// </summary>
        private static void OnConfigChanged(object source, FileSystemEventArgs e)
        {
            var changeType = e.ChangeType;
            Global.Log.Info(string.Format(StringTable.Product_ConfigFile_fileSystemWatcher, changeType.ToString(), e.FullPath));

            ConfigChanged();
        }

        private static void OnConfigChanged(object source, RenamedEventArgs e)
        {
            var changeType = e.ChangeType;
            Global.Log.Info(string.Format(StringTable.Product_ConfigFile_fileSystemWatcherRename, e.OldFullPath, changeType.ToString(), e.FullPath));

            ConfigChanged();
        }

        /// <summary>
        /// Example: three saves within 200 ms. The first event sets the flag and starts a worker,
        /// the next two log and return, and after 1000 ms a single reload runs.
        /// </summary>
        private static void ConfigChanged()
        {
            // Quit if there is another waiter thread already.
            // Waiting timer will automatically restart for every file change.
            if (WaiterThreadStarted)
            {
                Global.Log.Info(StringTable.Product_ConfigFile_waiterThreadAlreadyStarted);
                return;
            }
            // The flag is set before the worker is created, so an event raised while the worker
            // starts up already sees it.
            SetWaiterThreadStarted(true);

            Global.Log.Info(StringTable.Product_ConfigFile_startWaiterThread);

            // start config reader in a later point, let's wait for event flood to subside
            waiterThread = new BackgroundWorker();
            waiterThread.DoWork += ReadConfig;
            // RunWorkerAsync runs ReadConfig on a pool thread and returns at once, so the
            // watcher's event thread is not blocked by the sleep.
            waiterThread.RunWorkerAsync();
        }

        private static void ReadConfig(object source, DoWorkEventArgs e)
        {
            var waitMilliSeconds = 1000;
            Global.Log.Info(StringTable.Product_ConfigFile_waitingStarted + waitMilliSeconds.ToString() + StringTable.Product_ConfigFile_waitingEnded);
            // event floods from multiple file changes can be recorded during this waiting period
            Thread.Sleep(waitMilliSeconds);

            // Ready to reset and start up again.
            // File changes can now be waited again, and multiple file changes should be recorded separately.
            SetWaiterThreadStarted(false);

            // The flag is already cleared here, so a change made during the read itself schedules
            // a new reload instead of being lost.
            try
            {
                Global.Log.Info(StringTable.Product_ConfigFile_readStarted);
                UpdateManager.UseConfiguredProducts();
            }
            catch (Exception ex)
            {
                Global.Log.Error(StringTable.Product_ConfigFile_readResult + ex);
            }
        }

        /// <summary>
        /// Only logs the error. It does not schedule a reload and does not re-enable the watcher.
        /// </summary>
        private static void OnError(object source, ErrorEventArgs e)
        {
            Global.Log.Error(StringTable.Product_ConfigFile_errorDetected);

            Exception ex = e.GetException();
            if (ex != null)
            {
                // The exact type comparison sends subclasses of InternalBufferOverflowException to
                // the general branch.
                if (ex.GetType() == typeof(InternalBufferOverflowException))
                {
                    Global.Log.Error(StringTable.Product_ConfigFile_bufferOverflow + ex.Message);
                }
                else
                {
                    Global.Log.Error(StringTable.Product_ConfigFile_watchingStopped + ex.ToString());
                }
            }
        }
        #endregion Methods
    }
}
