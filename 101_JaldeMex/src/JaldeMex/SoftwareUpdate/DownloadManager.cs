/*
 * Runs queued update downloads one at a time on a single background worker and tells registered
 * handlers when a run starts and ends. Callers enqueue UpdateViewModel items and then call
 * StartDownloads, which raises the started handlers and starts the worker if it is idle. The
 * worker dequeues each update, downloads it after a free-space check, and records it in the
 * completed list. It may put the same update back for another attempt when power-mode state shows
 * a recent sleep or resume, which OnPowerModeChanged records. PauseDownloads sets a flag that the
 * worker reads at the top of each pass. When the worker ends, the finished handlers run and WPF
 * command states are re-queried.
 */
using App.Resources;
using JaldeMex.SesuBrick;
using JaldeMex.SesuUtilities;
using JaldeMex.SoftwareUpdate.ViewModels.MainBody;
using JaldeMex.SoftwareUpdate.ViewModels.TabUpdates;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Threading;
using System.Windows;
using System.Windows.Input;

namespace JaldeMex.SoftwareUpdate
{
    public static partial class DownloadManager
    {
        /// <summary>
        /// Shared between callers on any thread and the worker thread: EnqueueUpdates and
        /// EnqueueUpdate add to it, and the worker and the pause branch take from it.
        /// </summary>
        private static readonly UpdateQueue updateQueue = new UpdateQueue();
        /// <summary>
        /// The only worker, so at most one download run exists at a time; IsDownloading reports its
        /// IsBusy state.
        /// </summary>
        private static readonly BackgroundWorker downloadWorker = new BackgroundWorker();
        /// <summary>
        /// Set by the worker for each item it processes, and read by the download step,
        /// NotifyDownloadProblem and PauseDownloads, which can run on other threads.
        /// </summary>
        private static UpdateViewModel currentUpdate = null;
        /// <summary>
        /// Set by PauseDownloads, read by the worker at the start of each loop pass, and reset to
        /// false when a non-empty run ends.
        /// </summary>
        private static bool isPaused = false;
        /// <summary>
        /// Starts at MinValue, so the first background download problem triggers a refresh at once.
        /// Later refreshes are throttled by NotifyDownloadProblem.
        /// </summary>
        private static DateTime lastRefreshTime = DateTime.MinValue;
        /// <summary>
        /// A last-download error text that contains this marker is excluded from the sleep/resume
        /// retry in the worker loop.
        /// </summary>
        public static readonly string ErrorMarker = StringDecoder.aet();
        /// <summary>
        /// MinValue means no power event has been seen yet. DateTime.Now minus MinValue is then
        /// very large, so the 90 s retry window and the 120 s reporting window both treat it as
        /// long ago.
        /// </summary>
        private static DateTime lastPowerEventTime = DateTime.MinValue;

        /// <summary>
        /// The last reported system power mode
        /// </summary>
        private static Microsoft.Win32.PowerModes lastPowerMode;

        /// <summary>
        /// List of ISesuUpdates which were downloaded in the last run of "StartDownloads()".
        /// </summary>
        private static readonly List<ISesuUpdate> completedUpdates = new List<ISesuUpdate>();

        /// <summary>
        /// Raised when the background thread has started processing.
        /// </summary>
        private static EventHandler downloadStarted;

        /// <summary>
        /// Raised when the background thread has stopped processing.
        /// </summary>
        private static EventHandler downloadFinished;

        /// <summary>
        /// Runs once before the class is first used, so the worker handlers are attached before any
        /// StartDownloads call.
        /// </summary>
        static DownloadManager()
        {
            // Only one concurrent download
            BaseUpdate.MaxDownloadsInParallel = 1;
            // DoWork runs on a thread-pool thread, so the download loop and everything it calls
            // run off the UI thread.
            downloadWorker.DoWork += new DoWorkEventHandler(DownloadWorker_DoWork);
            // The completion handler raises the finished handlers and re-queries WPF commands
            // through the dispatcher.
            downloadWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(DownloadWorker_RunWorkerCompleted);
            SetLastPowerEventTime(DateTime.MinValue);
        }


        /// <summary>
        /// Whether there are still queued updates to process.
        /// </summary>
        public static bool HasQueuedUpdates()
        {
            return (updateQueue.Count > 0);
        }

        public static int QueuedCount()
        {
            return (updateQueue.Count);
        }

        public static bool IsDownloading()
        {
            return downloadWorker.IsBusy;
        }

        /// <summary>
        /// Records the time and the mode of a system power mode change.
        /// </summary>
        public static void OnPowerModeChanged(Microsoft.Win32.PowerModes powerMode)
        {
            // The timestamp is stored before the mode so that the log line below reports the time
            // just recorded.
            SetLastPowerEventTime(DateTime.Now);

            SetLastPowerMode(powerMode);
            Global.Log.Info(StringDecoder.aeu() + GetLastPowerEventTime().ToString() + StringDecoder.aev() + powerMode.ToString());
        }

        public static DateTime GetLastPowerEventTime()
        {
            return lastPowerEventTime;
        }

        private static void SetLastPowerEventTime(DateTime time)
        {
            lastPowerEventTime = time;
        }

        public static Microsoft.Win32.PowerModes GetLastPowerMode()
        {
            return lastPowerMode;
        }

        private static void SetLastPowerMode(Microsoft.Win32.PowerModes powerMode)
        {
            lastPowerMode = powerMode;
        }

        /// <summary>
        /// Returns a readonly collection of all ISesuUpdates which were downloaded in the last run of "StartDownloads()"
        /// </summary>
        public static ReadOnlyCollection<ISesuUpdate> GetCompletedUpdates()
        {
            return completedUpdates.AsReadOnly();
        }

        /// <summary>
        /// Lock-free add. The loop reads the current delegate, combines the new handler with it,
        /// and swaps the result in only if the field still holds the value that was read. If
        /// another thread changed the field in between, CompareExchange returns the newer value and
        /// the loop tries again with it.
        /// </summary>
        public static void AddDownloadStartedHandler(EventHandler handler)
        {
            EventHandler current = downloadStarted;
            EventHandler expected;
            do
            {
                expected = current;
                EventHandler combined = (EventHandler)Delegate.Combine(expected, handler);
                current = System.Threading.Interlocked.CompareExchange(ref downloadStarted, combined, expected);
            } while (current != expected);
        }

        /// <summary>
        /// Same compare-and-swap loop as the add. Delegate.Remove drops the last occurrence of the
        /// handler, leaves the list unchanged if the handler is absent, and yields null when it
        /// removes the only handler.
        /// </summary>
        public static void RemoveDownloadStartedHandler(EventHandler handler)
        {
            EventHandler current = downloadStarted;
            EventHandler expected;
            do
            {
                expected = current;
                EventHandler remaining = (EventHandler)Delegate.Remove(expected, handler);
                current = System.Threading.Interlocked.CompareExchange(ref downloadStarted, remaining, expected);
            } while (current != expected);
        }

        /// <summary>
        /// Same lock-free combine-and-swap pattern as AddDownloadStartedHandler, applied to the
        /// finished handlers.
        /// </summary>
        public static void AddDownloadFinishedHandler(EventHandler handler)
        {
            EventHandler current = downloadFinished;
            EventHandler expected;
            do
            {
                expected = current;
                EventHandler combined = (EventHandler)Delegate.Combine(expected, handler);
                current = System.Threading.Interlocked.CompareExchange(ref downloadFinished, combined, expected);
            } while (current != expected);
        }

        /// <summary>
        /// Same lock-free remove pattern as RemoveDownloadStartedHandler, applied to the finished
        /// handlers.
        /// </summary>
        public static void RemoveDownloadFinishedHandler(EventHandler handler)
        {
            EventHandler current = downloadFinished;
            EventHandler expected;
            do
            {
                expected = current;
                EventHandler remaining = (EventHandler)Delegate.Remove(expected, handler);
                current = System.Threading.Interlocked.CompareExchange(ref downloadFinished, remaining, expected);
            } while (current != expected);
        }

        /// <summary>
        /// Invoked when the background thread has stopped processing.
        /// </summary>
        private static void DownloadWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Handlers run on whichever thread BackgroundWorker uses to raise its completion
            // event.
            RaiseDownloadFinished();

            if (Application.Current != null)
            {
                // Makes WPF re-evaluate the CanExecute state of commands, because the download
                // state has just changed. Invoke blocks until the UI thread has run it.
                Application.Current.Dispatcher.Invoke(CommandManager.InvalidateRequerySuggested);
            }
        }


        public static void EnqueueUpdates(IEnumerable<UpdateViewModel> updates)
        {
            // After enqueuing, every item in the queue is marked InQueue, including items added
            // earlier. EnqueueUpdate below does not set this flag.
            updateQueue.Enqueue(updates);
            foreach (UpdateViewModel queuedUpdate in updateQueue)
            {
                queuedUpdate.InQueue = true;
            }
        }

        public static void EnqueueUpdate(UpdateViewModel update)
        {
            updateQueue.Enqueue(update);
        }

        /// <summary>
        /// Raises the "Begin" event and starts the download process in background if it is not running already.
        /// </summary>
        public static void StartDownloads()
        {
            // The started handlers are raised on every call, even when the worker is already
            // running and no new run starts.
            RaiseDownloadStarted();

            // Checking IsBusy in (not-so-unlikely) race condition with DownloadWorker_RunWorkerCompleted() may lead to a large delay.
            // This is acceptable.
            if (!downloadWorker.IsBusy)
            {
                downloadWorker.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Downloads the queued updates one at a time and retries an update whose download failed around a sleep/resume of the system.
        /// </summary>
        private static void DownloadWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // The list is cleared at the start of each run, so GetCompletedUpdates reflects only
            // the latest run.
            completedUpdates.Clear();

            UpdateViewModel retryUpdateViewModel = null;

            // When nothing is waiting, the run ends at once and the reset of StartDownloadAnyway
            // and isPaused at the end is skipped.
            if (updateQueue.HasWaitingUpdates() == true)
            {
                // The loop continues while items are waiting or a retry is pending, so an item
                // being retried keeps the loop alive even after the queue is empty.
                while (updateQueue.HasWaitingUpdates() == true || retryUpdateViewModel != null)
                {
                    if (isPaused == true)
                    {
                        // Pause = true       /* get them out of Synchronizing-state */
                        int queuedCount = updateQueue.Count;
                        // The count is taken once, so the loop below dequeues exactly the items
                        // present when the pause was seen.
                        Global.Log.Info(StringDecoder.aew() + queuedCount.ToString());
                        for (int j = 0; j < queuedCount; j++)
                        {
                            UpdateViewModel queuedUpdate = updateQueue.Dequeue();
                            if (queuedUpdate != null)
                            {
                                queuedUpdate.RemoveFromQueue();
                            }
                        }
                        // Leaving the loop goes straight to the reset below, which clears isPaused
                        // for the next run.
                        break;
                    }



                    // A pending retry is processed before anything new is dequeued.
                    if (retryUpdateViewModel != null)
                    {
                        currentUpdate = retryUpdateViewModel;
                        retryUpdateViewModel = null;
                    }
                    else
                    {
                        // Dequeue can yield null; the null check below then skips the download
                        // step for this pass.
                        currentUpdate = updateQueue.Dequeue();
                    }

                    if (currentUpdate != null)
                    {
                        DownloadUpdateIfNotCheckedAlready_InOriginalDownloadThread();

                        // Only the first UpdateInfo entry is examined for errors.
                        string errorsDuringLastDownload = currentUpdate.UpdateInfo[0].ErrorsDuringLastDownload;

                        // Retry, i.e. download it again if it ended with an error, unless the error carries the error marker
                        if (!string.IsNullOrEmpty(errorsDuringLastDownload) && errorsDuringLastDownload.Contains(ErrorMarker) == false)
                        {
                            // Wake-up-From-Sleep
                            if (GetLastPowerMode() == Microsoft.Win32.PowerModes.Suspend || (DateTime.Now - GetLastPowerEventTime()).TotalSeconds < 90)
                            {
                                // Example: the download failed and the last power event was 30 s
                                // ago; 30 < 90, so this path is taken. With no power event ever
                                // seen and a mode other than Suspend, no retry happens and the
                                // error stays.
                                Global.Log.Info(StringDecoder.aex());

                                #region A 2s normal sleep, then wait up to 30s until the system is out of suspend
                                // The total wait is 2 s plus up to 300 × 100 ms, which is at most
                                // about 32 s before the loop gives up.
                                Thread.Sleep(2000);

                                for (int i = 0; i < 300; i++)
                                {
                                    Thread.Sleep(100);
                                    // lastPowerMode is updated by OnPowerModeChanged from another
                                    // thread, which is what ends this wait early.
                                    if (GetLastPowerMode() != Microsoft.Win32.PowerModes.Suspend)
                                    {
                                        Global.Log.Info(StringDecoder.aey() + GetLastPowerMode().ToString());
                                        break;
                                    }
                                }
                                #endregion

                                if (GetLastPowerMode() == Microsoft.Win32.PowerModes.Suspend)
                                {
                                    Global.Log.Warn(StringDecoder.aez());
                                    // Setting the mode to 0 makes the Suspend comparisons fail, so
                                    // a stale Suspend value does not hold up the next failure
                                    // again.
                                    SetLastPowerMode(0);
                                }

                                #region Retry-download
                                Global.Log.Info(StringDecoder.afa() + currentUpdate.UpdateInfo[0].Title);
                                // The next loop pass takes this item instead of dequeuing. The
                                // retry repeats each time the download fails again while the power
                                // conditions still hold.
                                retryUpdateViewModel = currentUpdate;
                                #endregion
                            }
                        }
                    }


                    // Commands are re-queried after each item so that the UI reflects progress
                    // during the run, not only at its end.
                    if (Application.Current != null)
                    {
                        Application.Current.Dispatcher.Invoke(CommandManager.InvalidateRequerySuggested);
                    }
                } // while-loop



                #region Reset Everything
                // Clearing the override after the run means a later run downloads despite
                // implausible free space only if StartDownloadAnyway is set again.
                TabUpdatesViewModel.GetInstance().StartDownloadAnyway = false;
                isPaused = false;
                #endregion
            }
        }

        /// <summary>
        /// Starts the download of the current update if enough plausible disk space is available and records download errors.
        /// </summary>
        private static void DownloadUpdateIfNotCheckedAlready_InOriginalDownloadThread()
        {
            // The holder carries the item so the dispatcher delegate further down can reach it
            // through ShowImplicitDownloadStopped.
            UpdateHolder updateHolder = new UpdateHolder();

            #region Retry bounds
            // Only the remaining bytes must fit. For example, a download size of 500 MB with 200
            // MB already received needs 300 MB of free space.
            long retryDownloadSize = currentUpdate.UpdateInfo[0].DownloadSize - currentUpdate.BytesReceived;
            bool enoughFreeSpaceInCache = TabUpdatesViewModel.GetInstance().HasEnoughFreeSpace(retryDownloadSize);
            bool freeSpaceInCacheIsUnplausible = TabUpdatesViewModel.GetInstance().IsFreeSpaceImplausible(retryDownloadSize);
            #endregion


            updateHolder.UpdateItem = currentUpdate.UpdateInfo[0];

            DateTime dt2 = DateTime.MinValue; // denotes when download is really tried
            // Lack of space never lets the download run. Enough space allows it when the
            // free-space figure is plausible, or when the user set StartDownloadAnyway.
            if ((enoughFreeSpaceInCache == true && freeSpaceInCacheIsUnplausible == false) || (enoughFreeSpaceInCache == true && TabUpdatesViewModel.GetInstance().StartDownloadAnyway == true))
            {
                // dt2 stays MinValue when the download is not tried, which makes the 120 s check
                // below false, so nothing is reported.
                dt2 = DateTime.Now;
                currentUpdate.DownloadUpdate();
                TabUpdatesViewModel.GetInstance().DialogTypeForUnitTest = DialogType.Undefined;
            }
            else
            {
                // The error text depends on the space check: when enough space is missing, the
                // disk-unavailable text is used; when space is enough but the figure is
                // implausible, the not-plausible text is used.
                if (!enoughFreeSpaceInCache)
                {
                    #region Drive not available, disk format error
                    Global.Log.Error(StringDecoder.afb());
                    currentUpdate.EndWithError(TabUpdatesViewModel.DiskUnavailableText);
                    TabUpdatesViewModel.GetInstance().DialogTypeForUnitTest = DialogType.DiskUnavailable;
                    #endregion
                }
                else
                {
                    #region Insufficient free space on HD
                    Global.Log.Error(StringDecoder.afc());
                    currentUpdate.EndWithError(TabUpdatesViewModel.NotPlausibleFreeSpaceText);
                    TabUpdatesViewModel.GetInstance().DialogTypeForUnitTest = DialogType.NotPlausibleFreeSpaceHD;
                    #endregion
                }
                NotifyDownloadProblem();
            }

            // Every processed item is added, whether it downloaded, failed or was never tried.
            completedUpdates.Add(updateHolder.UpdateItem);

            // Errors are counted and reported only while the main window works in background mode.
            bool populateToServer = MainWindow.IsWorkingInBackground();

            #region Download error during download/status generation/verification, e.g. disk full (logging)
            // A non-short-circuit & is used, so MainWindow.IsWorkingInBackground() has already been evaluated above
            // either way.
            if ((!string.IsNullOrEmpty(updateHolder.UpdateItem.ErrorsDuringLastDownload)) & populateToServer)
            {
                // Don't log/send error if download wasn't tried at all. Also don't log/send if download time > 120s because it may have been interrupted by Sleep/Reboot/Logoff then.
                if ((DateTime.Now - dt2).TotalSeconds < 120)
                {
                    // Example: the last power event was 200 s ago and downloads are implicit, so
                    // the error is counted. An error within 120 s of a power event is not counted,
                    // because sleep or resume may explain it.
                    if ((DateTime.Now - GetLastPowerEventTime()).TotalSeconds > 120 && TabUpdatesViewModel.GetInstance().AreDownloadsImplicit())
                    {
                        bool udErrorslogToServerMarkerFile;
                        bool udimplicitDownloadErrorsMarkerFile;
                        // The out flags returned by the persistent error counter decide whether
                        // the error goes to the server and whether the stopped notice is shown.
                        UpdateManagerPersistent.IncreaseImplicitDownloadErrors(updateHolder.UpdateItem, out udErrorslogToServerMarkerFile, out udimplicitDownloadErrorsMarkerFile);
                        // The counter is saved at once so that the increment survives a restart.
                        UpdateManagerPersistent.Save();
                        if (udErrorslogToServerMarkerFile == true && DataCollector.LastInstanciated != null)
                        {
                            // A value is sent only when a DataCollector instance exists.
                            EnqueRuntimeProfileEntry(StringDecoder.acw(), updateHolder.UpdateItem);
                        }

                        if (udimplicitDownloadErrorsMarkerFile && Application.Current != null)
                        {
                            // The notice must run on the UI thread, so it goes through the
                            // dispatcher using the holder captured above.
                            Application.Current.Dispatcher.Invoke(updateHolder.ShowImplicitDownloadStopped);
                        }
                    }
                }
            }
            #endregion
        }


        /// <summary>
        /// Enqueues product name, version, id, title and download errors of the given update as a runtime profile value.
        /// </summary>
        /// <param name="propertyName">Name of the runtime profile property.</param>
        /// <param name="tlsSesu">SESU item whose values are enqueued</param>
        private static void EnqueRuntimeProfileEntry(string propertyName, ISesuUpdate tlsSesu)
        {
            // The fields are joined with the separator in a fixed order: product name, version,
            // id, title, then the error text last.
            string propertyValue = tlsSesu.ProductName + StringDecoder.ValueSeparator() + tlsSesu.ProductVersion + StringDecoder.ValueSeparator() + tlsSesu.Id + StringDecoder.ValueSeparator() + tlsSesu.Title + StringDecoder.ValueSeparator() + tlsSesu.ErrorsDuringLastDownload;
            DataCollector.LastInstanciated.EnqueueRuntimeProfileValue(propertyName, propertyValue);
        }

        /// <summary>
        /// Refreshes the update state at most once per trigger period, or shows the error description of the current update.
        /// </summary>
        private static void NotifyDownloadProblem()
        {
            // In background mode the update list is refreshed with throttling; otherwise the error
            // description is shown in the UI.
            if (MainWindow.IsWorkingInBackground())
            {
                if (Application.Current != null)
                {
                    // The refresh period is one day, or one minute in speed-up mode. A refresh
                    // runs only after the period has passed since the last refresh.
                    TimeSpan taskTriggerDuration = new TimeSpan(1, 0, 0, 0);
                    if (Global.AreSesuCyclesInSpeedupMode())
                    {
                        taskTriggerDuration = new TimeSpan(0, 0, 1, 0);
                    }
                    if (DateTime.Now > (lastRefreshTime + taskTriggerDuration))
                    {
                        Application.Current.Dispatcher.Invoke
                            (
                            (Action)delegate ()
                                {
                                    UpdateHost.GetInstance().RefreshUpdates();
                                }
                            );

                        // The time is recorded after the synchronous Invoke returns, so the period
                        // counts from the end of the refresh.
                        lastRefreshTime = DateTime.Now;
                    }
                }
            }
            else
            {
                // Called in original download thread
                if (Application.Current != null)
                {
                    Application.Current.Dispatcher.Invoke
                        (
                            (Action)delegate ()
                                {
                                    // The error description is shown only while the updates tab is
                                    // selected; this check runs on the UI thread.
                                    if (MainWindow.GetInstance().UpdatesTab.IsSelected)
                                    {
                                        currentUpdate.ShowErrorDescription.Execute(null);
                                    }
                                }
                        );
                }
            }
        }

        /// <summary>
        /// Raises the "End" event.
        /// </summary>
        private static void RaiseDownloadFinished()
        {
            // Copying the field to a local first means a concurrent remove cannot set it to null
            // between the check and the call.
            EventHandler handler = downloadFinished;
            if (handler != null)
            {
                handler(null, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Raises the "Begin" event.
        /// </summary>
        private static void RaiseDownloadStarted()
        {
            // Same local-copy guard as RaiseDownloadFinished, applied to the started handlers.
            EventHandler handler = downloadStarted;
            if (handler != null)
            {
                handler(null, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Pauses all downloads by setting the "Paused" flag and stops the current download if it is busy.
        /// </summary>
        public static void PauseDownloads()
        {
            Global.Log.Info(StringDecoder.afd() + IsDownloading().ToString());
            // When no run is active, pausing only logs. The flag is set only while the worker is
            // busy, and the worker acts on it at the top of its next pass.
            if (IsDownloading() == true)
            {
                isPaused = true;

                // An item whose download is in progress is taken out of the queue at once, without
                // waiting for the worker to reach the flag.
                if (currentUpdate.UpdateInfo[0].IsDownloadBusy == true)
                {
                    currentUpdate.RemoveFromQueue();
                }
            }
            Global.Log.Info(StringDecoder.afe() + IsDownloading().ToString());
        }

        private sealed partial class UpdateHolder
        {
            /// <summary>
            /// Set by the download step before any dispatcher call reads it.
            /// </summary>
            public ISesuUpdate UpdateItem;
        }
    }
}
