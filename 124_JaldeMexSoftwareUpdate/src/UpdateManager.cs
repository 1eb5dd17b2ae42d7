using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Security.Principal;
using System.Timers;
using JaldeMex.SesuBrick;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// Tool that tries to find updates for software
    /// </summary>
	public static class UpdateManager
	{
		/// <summary>
		/// To inform about the fetched updates available
		/// </summary>
		public static event EventHandler<InformOnUpdateEventArgs> InformOnUpdate;

		/// <summary>
		/// To inform when check for updates has failed a certain number of times
		/// </summary>
		public static event EventHandler InformOnCheckForUpdatesFailed;


        /// <summary>
        /// Used for starting the check for updates in a cyclic way
        /// </summary>
        static readonly System.Timers.Timer checkForUpdatesCyclicTimer;

        static bool cyclicCheckInProgressAndWaitingForImplicitDownloads;

        /// <summary>
        /// Start time of the latest cyclic check for updates
        /// </summary>
        static DateTime checkForUpdateStartingTime;

        static INotificationSettings notificationSettings;

        static IDownloadSettings downloadSettings;

        /// <summary>
        /// The main window of the application using this library
        /// </summary>
        public static ISesuMainWindow MainWindow;

        /// <summary>
        /// The updates fetched during the latest check for updates
        /// </summary>
        private static readonly List<ISesuUpdate> updatesFetchedWhenCheckForUpdates = new List<ISesuUpdate>();

        /// <summary>
        /// Connection used for fetching the updates from the server
        /// </summary>
        private static readonly SesuConnect sesuProxy;

        static UpdateManager()
        {
            checkForUpdatesCyclicTimer = new System.Timers.Timer();
            sesuProxy = new SesuConnect();
            backgroundWorkerCheckForUpdates.DoWork += DoCheckForUpdates;
            backgroundWorkerCheckForUpdates.RunWorkerCompleted += FinishCheckForUpdates;
            backgroundWorkerUpdateValidityTest.DoWork += DoUpdateValidityCheck;
        }

        /// <summary>
        /// Reset the download settings.
        /// </summary>
        public static void ResetDownloadSettings()
        {
            downloadSettings = null;
        }


        /// <summary>
        /// This is where your cyclic check for updates should start.
        /// 
        /// &lt;code&gt;
        /// // For instance when your GUI start, something like this should be added
        /// this.notificationSettings = new NotificationSetting();
        /// this.notificationSettings.SleepPeriod = TimeSpan.FromMinutes(10);
        /// this.notificationSettings.NewCriticalUpdatePeriod = TimeSpan.FromSeconds(15);
        /// 
        /// UpdateManager.StartCyclicCheckForUpdates(this.notificationSettings, this.downloadSettings);
        /// &lt;/code&gt;
        /// </summary>
        /// <param name="notificationSettings"></param>
        /// <param name="downloadSettings"></param>
        public static void StartCyclicCheckForUpdates(INotificationSettings notificationSettings, IDownloadSettings downloadSettings = null)
        {
            Global.Log.Info("StartCyclicCheckForUpdates");
            if (notificationSettings == null)
            {
                throw new ArgumentNullException("notificationSettings");
            }

            UpdateManager.notificationSettings = notificationSettings;
            // Each call adds another handler and timer subscription; calling this more than once
            // makes every tick and settings change run the handlers more than once.
            UpdateManager.notificationSettings.SettingsChanged += NotificationSettingsChangedIndirect;

            UpdateManager.downloadSettings = downloadSettings;

            // The timer repeats with the sleep period; a notice is only given when a tick finds
            // that its own notification period has passed.
            UpdateManager.checkForUpdatesCyclicTimer.Interval = notificationSettings.SleepPeriod.TotalMilliseconds;
            UpdateManager.checkForUpdatesCyclicTimer.Elapsed += CheckForUpdatesStartNow;

            UpdateManager.checkForUpdatesCyclicTimer.Start();


            Global.Log.Info("Start check after : " + (checkForUpdatesCyclicTimer.Interval / 1000).ToString());
        }

        private static void NotificationSettingsChangedIndirect(object sender, EventArgs eventArgs)
        {
            // Stopping and starting again makes the new interval count from now, not from the
            // previous tick.
            checkForUpdatesCyclicTimer.Stop();
            checkForUpdatesCyclicTimer.Interval = notificationSettings.SleepPeriod.TotalMilliseconds;
            checkForUpdatesCyclicTimer.Start();
            Global.Log.Info("Settings changed, set new Start check after : " + (checkForUpdatesCyclicTimer.Interval / 1000).ToString());

            // A settings change counts as if the user was just informed, so every notification
            // period restarts from now.
            UpdateManagerPersistent.SetLastInfosToNowAndSave();
        }

        /// <summary>
        /// Can be used to force calling the methods that are triggered by the timer.
        /// </summary>
        /// <param name="notificationSettings"></param>
		/// <param name="downloadSettings"></param>
		public static void FireCyclicCheckTimerElapsed(INotificationSettings notificationSettings, IDownloadSettings downloadSettings = null)
        {
            Global.Log.Info("FireCyclicCheckTimerElapsed");
            if (notificationSettings != null)
            {
                UpdateManager.notificationSettings = notificationSettings;
            }
            if (downloadSettings != null)
            {
                UpdateManager.downloadSettings = downloadSettings;
            }
            CheckForUpdatesStartNow(null, null);
        }

        /// <summary>
        /// Force a cyclic check for updates. This can be used if the user have pushed a "Check Now" button.
        /// </summary>
        public static void ForceCyclicCheck()
        {
            Global.Log.Info("ForceCyclicCheck");
            // Both settings must already be set, through StartCyclicCheckForUpdates or
            // FireCyclicCheckTimerElapsed, because the check reads them without null tests.
            if (UpdateManager.notificationSettings != null && UpdateManager.downloadSettings != null)
            {
                // Moving the last start time to the minimum value makes the
                // MaxTimeToNextCheckForUpdates test true, so the check always starts unless one is
                // already running.
                UpdateManagerPersistent.LastCheckForUpdatesStartTime = DateTime.MinValue;         // Force cyclic check for updates
                CheckForUpdatesStartNow(null, null);   // Need to call this since we are sure, LastCheckForUpdatesTime will not be updated
            }
            else
            {
                Global.Log.Error("Must add notificationSettings and downloadSetting first by FireCyclicCheckTimerElapsed()");
            }
        }

        /// <summary>
        /// The callback what will happen then the cyclic timer has elapsed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        static void CheckForUpdatesStartNow(object sender, ElapsedEventArgs e)
        {
            InformOnUpdateKind informOnUpdateBeforeCheck = InformOnUpdateKind.DoNotInform;
            Global.Log.Info("CheckForUpdatesStartNow");
            DateTime dateTimeNow = DateTime.Now;

            bool informConnectionInfo = true;
            // With no main window, or background checks not allowed, nothing is checked or
            // downloaded; only the connection statistic may be uploaded.
            if (MainWindow != null && MainWindow.IsBackgroundCheckForUpdatesAllowed())
            {
                informOnUpdateBeforeCheck = InformWhenUpdateIsAvailable();
                Global.Log.Info("Inform Kind : " + informOnUpdateBeforeCheck);
                // Conditions for starting a new check for updates ...
                // At least one notification period has elapsed since last Check for Updates / Update info refreshed
                // More then xx hour(s) has elapsed since LastCheckForUpdates
                if (informOnUpdateBeforeCheck != InformOnUpdateKind.DoNotInform
                    || UpdateManagerPersistent.LastCheckForUpdatesStartTime + notificationSettings.MaxTimeToNextCheckForUpdates < dateTimeNow)
                {
                    if (UpdateManagerPersistent.LastCheckForUpdatesStartTime + notificationSettings.MaxTimeToNextCheckForUpdates < dateTimeNow)
                    {
                        Global.Log.Info("Last check for updates was done : " + UpdateManagerPersistent.LastCheckForUpdatesStartTime.ToString(CultureInfo.InvariantCulture));
                    }

                    UseConfiguredProducts(); // Update checked products based on configuration file changed by Admin and protection step
                    checkForUpdateStartingTime = DateTime.Now;
                    lock (locker)
                    {
                    if (!StartNewCheckForUpdates())
                    {
                        Global.Log.Error("Start Check for updates failed");
                    }
                    else
                    {
                        // Dont do this for interactive "Check Now", only for the cyclic tasks
                        cyclicCheckInProgressAndWaitingForImplicitDownloads = true;
                        // The connection statistic is uploaded later by
                        // FinishCheckForUpdatesBackground, so it is skipped here to avoid
                        // uploading twice in the same cycle.
                        informConnectionInfo = false;
                    }
                    }
                }
                else
                {
                    Global.Log.Info("No need for check, try download");

                    // When no check is needed, allowed automatic downloads are still started so
                    // pending downloads go on between checks.
                    if (downloadSettings != null && downloadSettings.IsCheckedAutomaticDownload)
                    {
                        MainWindow.StartAllImplicitAllowedDownloads();
                    }
                }
            }
            else
            {
                Global.Log.Info("Check For Updates is not Allowed");
            }

            if (informConnectionInfo)
            {
                UpdateManagerStatistic.UploadInternetConnectionStatisticIfNeeded();
            }
        }


        /// <summary>
        /// Get what kind to inform (at the check-for-updates start)
        /// </summary>
        /// <returns></returns>
        private static InformOnUpdateKind InformWhenUpdateIsAvailable()
        {
            DateTime dateTimeNow = DateTime.Now;
            DateTime lastTime;
            InformOnUpdateKind informOnUpdate = InformOnUpdateKind.DoNotInform;
            // A period of zero or less turns that kind of notice off; the flag is then never set,
            // whatever the stored last-info time.
            if (notificationSettings.NewCriticalUpdatePeriod.Ticks > 0)
            {
                // Example: last info on new critical updates at 08:00 with a period of 15 seconds
                // makes the notice due from 08:00:15 on.
                lastTime = UpdateManagerPersistent.LastInfoOnNewCriticalUpdates + notificationSettings.NewCriticalUpdatePeriod;
                Global.Log.Info("Last info criteria for new CRIT : " + lastTime.ToString(CultureInfo.InvariantCulture));

                if (dateTimeNow >= lastTime)
                {
                    informOnUpdate |= InformOnUpdateKind.InformOnNewCritical;
                }
            }
            if (notificationSettings.AvailableCriticalUpdatePeriod.Ticks > 0)
            {
                lastTime = UpdateManagerPersistent.LastInfoOnAvailableCriticalUpdates + notificationSettings.AvailableCriticalUpdatePeriod;
                Global.Log.Info("Last info criteria for available CRIT : " + lastTime.ToString(CultureInfo.InvariantCulture));

                if (dateTimeNow >= lastTime)
                {
                    informOnUpdate |= InformOnUpdateKind.InformOnAvailableCritical;
                }
            }
            if (notificationSettings.NewNormalUpdatePeriod.Ticks > 0)
            {
                lastTime = UpdateManagerPersistent.LastInfoOnNewNormalUpdates + notificationSettings.NewNormalUpdatePeriod;
                Global.Log.Info("Last info criteria for new NORM : " + lastTime.ToString(CultureInfo.InvariantCulture));

                if (dateTimeNow >= lastTime)
                {
                    informOnUpdate |= InformOnUpdateKind.InformOnNewNormal;
                }
            }

            return informOnUpdate;
        }

        /// <summary>
        /// The action to take backgorund action if any.
        /// Do not call this method, it will be called at the appropriate moment,
        /// otherwise the custom code might not have been run when this method is called.
        /// </summary>
        private static void FinishCheckForUpdatesBackground()
        {
            Global.Log.InfoFormat("FinishCheckForUpdatesBackground : {0}", LastCheckForUpdatesResult);

            bool finishCyclicCheckForUpdates = true;
            if (LastCheckForUpdatesResult == CheckForUpdatesResult.Succeeded)
            {
                if (downloadSettings != null && downloadSettings.IsCheckedAutomaticDownload)
                {
                    // When automatic downloads were started, finishing the cycle is left to the
                    // caller through FinalizeCyclicCheckForUpdates once the downloads are done.
                    if (MainWindow.StartAllImplicitAllowedDownloads())
                    {
                        finishCyclicCheckForUpdates = false;
                        IsWaitingForImplicitDownloadToFinishCyclicCheck = true;
                        Global.Log.Info("Going to wait");
                    }
                    else
                    {
                        Global.Log.Info("No implicit to download");
                    }
                }
            }

            if (finishCyclicCheckForUpdates)
            {
                FinalizeCyclicCheckForUpdates();
            }

            // Counted here for every cyclic check, including those still waiting on downloads.
            UpdateManagerStatistic.IncreaseNumCyclicChecks(LastCheckForUpdatesResult == CheckForUpdatesResult.Succeeded);

            UpdateManagerStatistic.UploadInternetConnectionStatisticIfNeeded();
        }

        /// <summary>
        /// Set if waiting for finishing a cyclic check for updates, that use the feature AutomaticUpdate. 
        /// </summary>
        public static bool IsWaitingForImplicitDownloadToFinishCyclicCheck
        {
            get;

            private set;
        }

        /// <summary>
        /// This restart the cyclic check process. It should only be called when the download has been finished, otherwise just let the process continue.
        /// </summary>
        public static void FinalizeCyclicCheckForUpdates()
        {
            Global.Log.InfoFormat("FinalizeCyclicCheckForUpdates : {0}", LastCheckForUpdatesResult);

            Global.Log.InfoFormat("isWaitingForImplicitDownloadToFinishCyclicCheck : {0}", IsWaitingForImplicitDownloadToFinishCyclicCheck);

            InformOnUpdateKind informOnUpdate = InformWhenUpdateIsAvailable();

            Global.Log.InfoFormat("PreferredKindToNotify : {0}", informOnUpdate.ToString());

            // Only a succeeded check advances the last-info times; after a failure they stay put,
            // so InformWhenUpdateIsAvailable keeps returning the same kinds and the next timer
            // tick starts a new check.
            if (LastCheckForUpdatesResult == CheckForUpdatesResult.Succeeded)
            {
                if ((informOnUpdate & InformOnUpdateKind.InformOnNewCritical) == InformOnUpdateKind.InformOnNewCritical)
                {
                    // The last-info times are set to the start of the check, not its end, so the
                    // next notification period is counted from when the check began.
                    UpdateManagerPersistent.LastInfoOnNewCriticalUpdates = checkForUpdateStartingTime;
                }
                if ((informOnUpdate & InformOnUpdateKind.InformOnAvailableCritical) == InformOnUpdateKind.InformOnAvailableCritical)
                {
                    UpdateManagerPersistent.LastInfoOnAvailableCriticalUpdates = checkForUpdateStartingTime;
                }
                if ((informOnUpdate & InformOnUpdateKind.InformOnNewNormal) == InformOnUpdateKind.InformOnNewNormal)
                {
                    UpdateManagerPersistent.LastInfoOnNewNormalUpdates = checkForUpdateStartingTime;
                }
                if (UpdateManagerPersistent.CheckForUpdatesFailedCounter > 0)
                {
                    UpdateManagerPersistent.CheckForUpdatesFailedCounter = 0;
                }
            }
            else if (informOnUpdate != InformOnUpdateKind.DoNotInform)
            {
                // A failed check raises the failure counter at most once per 24 hours, measured
                // from the start time of the check, so several failed cycles on the same day count
                // as one.
                if (checkForUpdateStartingTime - UpdateManagerPersistent.CheckForUpdatesFailedLastIncreased > new TimeSpan(24, 0, 0))
                {
                    UpdateManagerPersistent.CheckForUpdatesFailedCounter++;
                    UpdateManagerPersistent.CheckForUpdatesFailedLastIncreased = checkForUpdateStartingTime;
                    UpdateManagerPersistent.Save();
                    // The failure event is raised only when a handler is attached; the counter is
                    // reset only in that case, so with no subscriber it keeps growing and every
                    // later daily increase tests again.
                    if (MustInformOnCheckForUpdatesFailed() && InformOnCheckForUpdatesFailed != null)
                    {
                        InformOnCheckForUpdatesFailed(null, null);

                        UpdateManagerPersistent.CheckForUpdatesFailedCounter = 0;
                    }
                }
            }

            // Saved on every path so the counter reset and the new last-info times survive a
            // restart.
            UpdateManagerPersistent.Save();

            if (LastCheckForUpdatesResult == CheckForUpdatesResult.Succeeded)
            {
                if (InformOnUpdate != null)
                {
                    InformOnUpdate(null, new InformOnUpdateEventArgs(informOnUpdate));
                }
            }

            // Cleared last, after the events are raised, so a handler of InformOnUpdate still sees
            // the waiting state of this cycle.
            IsWaitingForImplicitDownloadToFinishCyclicCheck = false;
        }

        /// <summary>
        /// Get if need to inform on Check For Updates fails
        /// </summary>
        /// <returns></returns>
        public static bool MustInformOnCheckForUpdatesFailed()
        {
            bool informOnCheckForUpdatesFailed = false;
            // When all three notification periods are zero, the user never wants update notices,
            // so failures are never reported either.
            if (notificationSettings.NewCriticalUpdatePeriod.TotalSeconds > 0 
                || notificationSettings.AvailableCriticalUpdatePeriod.TotalSeconds > 0
                || notificationSettings.NewNormalUpdatePeriod.TotalSeconds > 0)
            {
                // Strictly greater than 5, so the sixth counted failure (six separate days, given
                // the 24 hour gate) is the first that informs the user.
                if (UpdateManagerPersistent.CheckForUpdatesFailedCounter > 5)
                {
                    informOnCheckForUpdatesFailed = true;
                }
            }

            return informOnCheckForUpdatesFailed;
        }

        /// <summary>
        /// True if the cyclic timer is active
        /// </summary>
        public static bool IsCyclicTimerActive
        {
            get { return UpdateManager.checkForUpdatesCyclicTimer.Enabled; }
        }

        /// <summary>
        /// Time to next cyclic timer event in seconds
        /// </summary>
		public static double CycleTimeInSec
		{
			get {
				double timeins = checkForUpdatesCyclicTimer.Interval / 1000;
				return timeins;
			}
		}

		/// <summary>
		/// Toggle the Cyclic Timer
		/// </summary>
		public static void ToggleCyclicTimer()
		{
            Global.Log.Info(UpdateManager.checkForUpdatesCyclicTimer.Enabled ? "StopTimer" : "StartTimer");
            UpdateManager.checkForUpdatesCyclicTimer.Enabled = !UpdateManager.checkForUpdatesCyclicTimer.Enabled;
        }

        /// <summary>
        /// Get the list with available updates, updates that is installable.
        /// </summary>
        public static ReadOnlyCollection<ISesuUpdate> AvailableUpdates
        {
            get;
            private set;
        }

        /// <summary>
        /// Get the list with hidden updates, updates that is not to be informed of.
        /// </summary>
        public static ReadOnlyCollection<ISesuUpdate> HiddenUpdates
        {
            get;
            private set;
        }

        /// <summary>
        /// Remove an update from ther avalible list
        /// </summary>
        /// <param name="updateToRemove"></param>
        public static void RemoveAvailableUpdate(ISesuUpdate updateToRemove)
        {
            if (updateToRemove == null)
            {
                throw new ArgumentNullException("updateToRemove");
            }

            List<ISesuUpdate> newAvailableUpdates = new List<ISesuUpdate>();

            // Every entry with the same Id is removed; AvailableUpdates must have been set before,
            // or this throws.
            foreach (ISesuUpdate sesuUpdate in AvailableUpdates)
            {
                if (sesuUpdate.Id != updateToRemove.Id)
                {
                    newAvailableUpdates.Add(sesuUpdate);
                }
            }

            AvailableUpdates = newAvailableUpdates.AsReadOnly();
        }

        /// <summary>
        /// Get where to search for updates, i.e. what notification server to use
        /// </summary>
        public static NotificationServer Server
        {
            get { return NotificationServer.UseConfigurationDetails; }
        }

        /// <summary>
        /// There is critical updates that have been detected.
        /// </summary>
        public static bool HasCriticalUpdates
        {
            get
            {
                bool hasCriticalUpdate = false;
                // Throws while AvailableUpdates has not yet been set by a check or
                // PrepareFetchedUpdatesForUse.
                foreach (ISesuUpdate sesuUpdate in AvailableUpdates)
                {
                    if (sesuUpdate.Severity == SeverityType.Critical)
                    {
                        hasCriticalUpdate = true;
                        break;
                    }
                }

                return hasCriticalUpdate;
            }
        }

        /// <summary>
        /// Get a forced update from collection, normally from the available updates.
        /// </summary>
        /// <param name="collection"></param>
        /// <returns></returns>
        public static ISesuUpdate GetForcedUpdateFromCollection(IEnumerable<ISesuUpdate> collection)
        {
            ISesuUpdate updateResult = null;
            try
            {
                foreach (ISesuUpdate sesuUpdate in collection)
                {
                    // Matched with an exact ordinal compare, so differing case or spaces do not
                    // match.
                    if (string.Compare(sesuUpdate.AdditionalInstallInstructions, "2", StringComparison.Ordinal) == 0)
                    {
                        // Forced update
                        updateResult = sesuUpdate;
                        break;
                    }
                }
            }
            catch (Exception ex)
            {
                Global.Log.Error("GetForcedUpdateFromCollectionByType Exception : " + ex.ToString());
            }

            return updateResult;
        }

        /// <summary>
        /// Get a automatic update from collection, normally from the available updates.
        /// </summary>
        /// <param name="collection"></param>
        /// <returns></returns>
        public static ISesuUpdate GetAutomaticUpdateFromCollection(IEnumerable<ISesuUpdate> collection)
        {
            ISesuUpdate updateResult = null;
            try
            {
                foreach (ISesuUpdate sesuUpdate in collection)
                {
                    UpdateHistory u = UpdateManagerPersistent.GetHistoryById(sesuUpdate.Id);
                    // Only updates with a complete download (progress 100 and a stored path) can
                    // be the automatic update.
                    if (u != null && u.DownloadProgress == 100 && !string.IsNullOrEmpty(u.LastSuccessfulDownloadPath))
                    {
                        if (string.Compare(sesuUpdate.AdditionalInstallInstructions, "1", StringComparison.Ordinal) == 0)
                        {
                            // Automatic update
                            updateResult = sesuUpdate;
                            break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Global.Log.Error("GetForcedUpdateFromCollectionByType Exception : " + ex.ToString());
            }

            return updateResult;
        }

        private static CultureInfo GetCultureInfoToSearchFor()
        {
            // Defaults to 1033 when there is no main window or the preferred culture has no entry
            // below.
            CultureInfo cultureToUse = new CultureInfo(1033);
            if (MainWindow != null)
            {
                // Matched on the LCID itself, so a specific culture whose LCID is not listed falls
                // to the default.
                switch (MainWindow.GetPreferredGuiCulture().LCID)
                {
                    case 9:
                        cultureToUse = new CultureInfo(1033);
                        break;
                    case 8:
                    case 11:
                    case 13:
                    case 14:
                    case 15:
                        cultureToUse = new CultureInfo(1033);
                        break;
                    case 7:
                        cultureToUse = new CultureInfo(1031);
                        break;
                    case 12:
                        cultureToUse = new CultureInfo(1036);
                        break;
                    case 30724:
                        cultureToUse = new CultureInfo(2052);
                        break;
                    case 16:
                        cultureToUse = new CultureInfo(1040);
                        break;
                    case 10:
                        cultureToUse = new CultureInfo(1034);
                        break;
                    case 22:
                        cultureToUse = new CultureInfo(1046);
                        break;
                    case 17:
                        cultureToUse = new CultureInfo(1041);
                        break;
                }
            }

            return cultureToUse;
        }

        /// <summary>
        /// Event that is used for informing about the check for updates progress, more then the spinning wheel...
        /// </summary>
        public static event EventHandler<ProgressCheckForUpdatesEventArgs> ProgressCheckForUpdates;

        /// <summary>
        /// Used for getting the information about that the check check for update process has started, or finished
        /// </summary>
		public static event EventHandler<StartOrStopCheckForUpdatesEventArgs> StartOrStopCheckForUpdates;

        /// <summary>
        /// The result of the last check for updates
        /// </summary>
        public static CheckForUpdatesResult LastCheckForUpdatesResult
        {
            get;
            private set;
        }

        /// <summary>
        /// The end time of the last successful check for updates
        /// </summary>
        public static DateTime LastSuccessfulCheckForUpdatesEndTime
        {
            get
            {
                return UpdateManagerPersistent.Instance.LastSuccessfulCheckForUpdatesEndTimePersistent;
            }

            private set
            {
                UpdateManagerPersistent.Instance.LastSuccessfulCheckForUpdatesEndTimePersistent = value;
                UpdateManagerPersistent.Save();
            }
        }

        /// <summary>
        /// Reset the start control will avoid the rate restrictions.
        /// </summary>
        public static void ResetLastSuccessfulCheckForUpdatesEndTime()
        {
            // Any date far in the past makes the rate restriction see the last successful check as
            // long ago.
            LastSuccessfulCheckForUpdatesEndTime = new DateTime(1957, 2, 23);
        }

        /// <summary>
        /// True if a check for updates is already started
        /// </summary>
        public static bool IsCheckForUpdatesOngoing
        {
            get;
            private set;
        }

        /// <summary>
        /// Set to lock processes while fetch information from GUID files collection
        /// </summary>
        private static readonly object locker = new object();

        /// <summary>
        /// Worker for checking the update in background
        /// </summary>
        static readonly BackgroundWorker backgroundWorkerCheckForUpdates = new BackgroundWorker();

        private static void CheckAndSetProxy()
        {
            // Credentials are saved only when no key is stored yet, so an existing key is never
            // replaced here.
            if (string.IsNullOrEmpty(ProxyCredentialHandler.ReadKey()))
            {
                string key = RegistryUtilities.ReadProductKeyFromRegistry(true);
                ProxyCredentialHandler.Save(WindowsIdentity.GetCurrent().Name, key);
            }
        }

        /// <summary>
        /// Start a new check for updates, do nothing if one is already started.
        /// </summary>
        /// <returns>True if check for updates were started. False if the action was ignored.</returns>
        public static bool StartNewCheckForUpdates()
        {
            bool result = false;
            // The lock and the ongoing flag keep at most one check at a time; a second call while
            // one runs returns false and does nothing.
            lock (locker)
            {
                if (!IsCheckForUpdatesOngoing)
                {
                    CheckAndSetProxy();
                    // Set before the start event and the worker start so handlers already see the
                    // check as ongoing.
                    IsCheckForUpdatesOngoing = true;
                    if (StartOrStopCheckForUpdates != null)
                    {
                        Global.Log.Info("Info Start Check for updates : " + StartOrStopCheckForUpdates.GetInvocationList().Length.ToString());
                        StartOrStopCheckForUpdates(null, new StartOrStopCheckForUpdatesEventArgs(true, false, LastCheckForUpdatesResult));
                    }

                    Global.Log.Info("Start Check for updates");
                    backgroundWorkerCheckForUpdates.RunWorkerAsync();
                    result = true;
                    // Set only after RunWorkerAsync returned, so a start that throws leaves the
                    // previous start time in place.
                    UpdateManagerPersistent.LastCheckForUpdatesStartTime = DateTime.Now;  // Only set after that the check were really started
                    UpdateManagerPersistent.Save();
                }
                else
                {
                    Global.Log.Info("StartNewCheckForUpdates() ignored!");
                }
            }
            return result;
        }

        private static void DoCheckForUpdates(object sender, DoWorkEventArgs e)
        {
            Global.Log.Info("DoCheckForUpdates");

            // Unmanaged products and products whose version was not found are logged and left out
            // of both the search and the progress count.
            List<ProductDescription> checkedProductsToSearchFor = new List<ProductDescription>();
            foreach (ProductDescription description in CheckedProducts)
            {
                if (UpdateManagerPersistent.IsProductVersionUnmanaged(description))
                {
                    Global.Log.InfoFormat("Product is unmanaged : {0} v{1}", description.DisplayName, description.Version);
                }
                else if (description.VersionNotFoundInRegistry)
                {
                    Global.Log.InfoFormat("Product version not found by configuration settings : {0} v{1}", description.DisplayName, description.Version);
                }
                else
                {
                    checkedProductsToSearchFor.Add(description);
                }
            }

            try
            {
                int checkedProducts = 0;
                int totalNumberOfChecks = checkedProductsToSearchFor.Count;
                bool breakRequested;
                updatesFetchedWhenCheckForUpdates.Clear();
                // Set to Succeeded before the loop; ProduceCheckForUpdates lowers it on
                // connection, URL or unknown errors, and product code or version errors leave it
                // at Succeeded.
                LastCheckForUpdatesResult = CheckForUpdatesResult.Succeeded;

                Global.Log.Info("CheckForUpdates Directory : " + SesuConnect.GetServerUrl(Server));
                foreach (ProductDescription description in checkedProductsToSearchFor)
                {
                    // Reset for every product; the inner test is then always true.
                    breakRequested = false;
                    if (!breakRequested)
                    {
                        Global.Log.InfoFormat("CheckForUpdates {0} v{1}", description.Code.ToString("B"), description.Version);

                        Global.Log.InfoFormat("Product info : {0}", description.DisplayName);

                        if (ProgressCheckForUpdates != null)
                        {
                            // Do the extra information that show the progress of check for updates
                            ProgressCheckForUpdates(null, new ProgressCheckForUpdatesEventArgs(checkedProducts++, totalNumberOfChecks, description.DisplayName, description.Version));
                        }

                        breakRequested = ProduceCheckForUpdates(description);

                    }

                    // A connection, URL or unknown error stops the remaining products, since they
                    // would use the same server.
                    if (breakRequested)
                    {
                        break;
                    }
                }
            }
            catch (Exception exc)
            {
                Global.Log.Error("Info DoCheckForUpdates Exception ", exc);
                // This message text picks the collection-reading error result; any other exception
                // becomes UnexpectedError.
                if (exc.Message.Contains("An error occurred while reading from the database"))
                {
                    LastCheckForUpdatesResult = CheckForUpdatesResult.NoSuchCollectionFncError;
                }
                else
                {
                    LastCheckForUpdatesResult = CheckForUpdatesResult.UnexpectedError;
                }
                LastCheckForUpdatesError = ("Exception" + exc.Message);
            }

            // Available and hidden lists and the histories are only replaced after a succeeded
            // check, so a failed one keeps the previous lists.
            if (LastCheckForUpdatesResult == CheckForUpdatesResult.Succeeded)
            {
                UpdateManagerPersistent.RefreshUpdateHistories(updatesFetchedWhenCheckForUpdates);
                PrepareFetchedUpdatesForUse();
                LastSuccessfulCheckForUpdatesEndTime = DateTime.Now;
            }

            Global.Log.Info("End check for updates");
        }

        /// <summary>
        /// Do a check for update from one product
        /// </summary>
        /// <param name="description"></param>
        /// <returns></returns>
        private static bool ProduceCheckForUpdates(ProductDescription description)
        {
            bool breakRequested = false;
            Exception exception = null;
            try
            {
                CultureInfo cultureToUse = GetCultureInfoToSearchFor();
                sesuProxy.SesuProxyDescription = RegistryUtilities.GetProxyDescription();
                Collection<ISesuUpdate> explicitUpdates = sesuProxy.GetUpdates(description.Code, description.Version, Server, cultureToUse);
                Global.Log.Info(explicitUpdates.Count.ToString(CultureInfo.InvariantCulture) + " updates available");

                foreach (ISesuUpdate u in explicitUpdates)
                {
                    // A file already found at the expected download path with exactly the
                    // announced size is taken as a finished download and recorded in the history.
                    string downloadedPath = Path.Combine(Constants.SesuLocalAppDataDirectory, u.Id, Path.GetFileName(u.DownloadAddress));
                    if (File.Exists(downloadedPath))
                    {
                        FileInfo grayZone = new FileInfo(downloadedPath);
                        Global.Log.InfoFormat("Check if it is a file in a gray zone ... full path : {0}", grayZone.FullName);
                        if (grayZone.Length == u.DownloadSize)
                        {
                            Global.Log.InfoFormat("Downloaded file is OK, length {0}, download size {1}", grayZone.Length, u.DownloadSize);

                            UpdateManagerPersistent.SetLastSuccessfulDownloadPath(u, downloadedPath);
                            UpdateManagerPersistent.Save();
                        }
                    }

                    Global.Log.Info("Add update from server : " + u.Id + "; " + u.Title);

                    MultiPlatformUpdate mpf = u as MultiPlatformUpdate;
                    if (mpf != null)
                    {
                        // Multi-platform updates get the product display name from the
                        // configuration, used instead of a name from the server.
                        mpf.ProductNameFromLuSettingsFile = description.DisplayName;
                    }
                    updatesFetchedWhenCheckForUpdates.Add(u);
                }
            }
            catch (InvalidProductCodeException ex)
            {
                Global.Log.Error("SesuServerProxy.GetUpdates will throw an exception", ex);
                LastCheckForUpdatesError = "InvalidProductCodeException" + ex.Message;
                exception = ex.InnerException;
            }
            catch (InvalidProductVersionException ex)
            {
                Global.Log.Error("SesuServerProxy.GetUpdates will throw an exception", ex);
                // Product code and version errors only record the message and do not stop the
                // loop, so the next product is still checked.
                LastCheckForUpdatesError = "InvalidProductCodeException" + ex.Message;
                exception = ex.InnerException;
            }
            catch (NoConnectionException ex)
            {
                Global.Log.Error("SesuServerProxy.GetUpdates will throw an exception", ex);
                LastCheckForUpdatesResult = CheckForUpdatesResult.NoConnection;
                LastCheckForUpdatesError = "NoConnection" + ex.Message;
                exception = ex.InnerException;
                breakRequested = true;
            }
            catch (WrongServerUrlException ex)
            {
                Global.Log.Error("SesuServerProxy.GetUpdates will throw an exception", ex);
                LastCheckForUpdatesResult = CheckForUpdatesResult.WrongServerUrl;
                LastCheckForUpdatesError = "WrongUrl" + ex.Message;
                exception = ex.InnerException;
                breakRequested = true;
            }
            catch (UnknownSesuException ex)
            {
                Global.Log.Error("SesuServerProxy.GetUpdates will throw an exception", ex);
                LastCheckForUpdatesResult = CheckForUpdatesResult.UnexpectedError;
                LastCheckForUpdatesError = "UnknownError" + ex.Message;
                exception = ex.InnerException;
                breakRequested = true;
            }

            if (exception != null)
            {
                // The inner exception message, when there is one, is appended to give the cause
                // behind the wrapped error.
                LastCheckForUpdatesError = (LastCheckForUpdatesError + " - " + exception.Message);
            }

            return breakRequested;
        }

        /// <summary>
        /// Update available and hidden for use.
        /// For instance after the load of update histories.
        /// </summary>
        public static void PrepareFetchedUpdatesForUse()
        {
            // Sorted newest availability date first, so each list below keeps that order within
            // its severity.
            updatesFetchedWhenCheckForUpdates.Sort((lhs, rhs) => -lhs.AvailabilityDate.CompareTo(rhs.AvailabilityDate));
            List<ISesuUpdate> availables = new List<ISesuUpdate>();
            List<ISesuUpdate> hiddens = new List<ISesuUpdate>();
            // Add critical first
            foreach (ISesuUpdate sesuUpdateFetched in updatesFetchedWhenCheckForUpdates)
            {
                if (sesuUpdateFetched.Severity == SeverityType.Critical)
                {
                    if (UpdateManagerPersistent.IsHidden(sesuUpdateFetched))
                    {
                        DivideOnAvaiableORHidden(sesuUpdateFetched, hiddens);
                    }
                    else
                    {
                        DivideOnAvaiableORHidden(sesuUpdateFetched, availables);
                    }

                }
            }

            foreach (ISesuUpdate sesuUpdateFetched in updatesFetchedWhenCheckForUpdates)
            {
                if (sesuUpdateFetched.Severity != SeverityType.Critical)
                {
                    if (UpdateManagerPersistent.IsHidden(sesuUpdateFetched))
                    {
                        DivideOnAvaiableORHidden(sesuUpdateFetched, hiddens);
                    }
                    else
                    {
                        DivideOnAvaiableORHidden(sesuUpdateFetched, availables);
                    }
                }
            }

            AvailableUpdates = availables.AsReadOnly();
            
            // A forced update empties the hidden list so nothing can stay hidden while a forced
            // update is available.
            if (GetForcedUpdateFromCollection(AvailableUpdates) != null)
            {
                Global.Log.Info("Set HiddenUpdates to empty, a forced update is present");
                HiddenUpdates = new ReadOnlyCollection<ISesuUpdate>(new List<ISesuUpdate>());
            }
            else
            {
                HiddenUpdates = hiddens.AsReadOnly();
            }

            Global.Log.Info("Avaliable updates:");
            foreach (ISesuUpdate entryInAvaliable in AvailableUpdates)
            {
                LogUpdateHistoryAndUpdateStatistics(entryInAvaliable);
            }

            Global.Log.Info("Hidden updates:");
            foreach (ISesuUpdate entryInHidden in HiddenUpdates)
            {
                LogUpdateHistoryAndUpdateStatistics(entryInHidden);
            }
        }

        /// <summary>
        /// Log some suit information about the update and its history.
        /// </summary>
        /// <param name="sesuUpdate"></param>
        static void LogUpdateHistoryAndUpdateStatistics(ISesuUpdate sesuUpdate)
        {
            Global.Log.InfoFormat("{0} ; {1} ; {2}", sesuUpdate.Id, sesuUpdate.Severity, sesuUpdate.AvailabilityDate);
            Global.Log.InfoFormat("Title : " + sesuUpdate.Title);

            UpdateHistory updateHistory = UpdateManagerPersistent.GetUpdateHistory(sesuUpdate);
            if (updateHistory != null)
            {
                Global.Log.InfoFormat("New {0} ; Cancelled/paused {1} ; Paused {2}", updateHistory.IsNew, updateHistory.IsCancelledOrPausedByUser, updateHistory.IsPaused);
                Global.Log.InfoFormat("Sucessful paths {0} ; BytesDownloaded {1}", updateHistory.LastSuccessfulDownloadPath, updateHistory.BytesDownloaded);
                Global.Log.InfoFormat("Rates {0} ; {1}", updateHistory.NumberImplicitDownloadErrors, updateHistory.NumberNotFetchedDuringChecks);
                Global.Log.InfoFormat("Stats {0}-{1}%", updateHistory.FirstDetected, updateHistory.DownloadProgress);
            }
        }

        static void DivideOnAvaiableORHidden(ISesuUpdate sesuUpdate, List<ISesuUpdate> list)
        {
            bool newUpdateDetected = true;
            // Only add updates whose Id is not already in the list
            foreach (ISesuUpdate sesuUpdateInList in list)
            {
                if (sesuUpdateInList.Id == sesuUpdate.Id)
                {
                    newUpdateDetected = false;
                    break;
                }
            }

            if (newUpdateDetected)
            {
                list.Add(sesuUpdate);
            }
        }

        /// <summary>
        /// Call this thread to check for update is finished. Reset the thread
        /// </summary>
        private static void FinishCheckForUpdates(object sender, RunWorkerCompletedEventArgs e)
        {
            lock (locker)
            {
                // Cleared under the same lock as in StartNewCheckForUpdates so a new check can
                // only start after this completion has been handled.
                IsCheckForUpdatesOngoing = false;
                if (StartOrStopCheckForUpdates != null)
                {
                    Global.Log.Info("Info Stop Check for updates : " + StartOrStopCheckForUpdates.GetInvocationList().Length.ToString());
                    StartOrStopCheckForUpdates(null, new StartOrStopCheckForUpdatesEventArgs(false, true, LastCheckForUpdatesResult));
                }

                if (cyclicCheckInProgressAndWaitingForImplicitDownloads)
                {
                    // Reset before the follow-up so a check started from inside
                    // FinishCheckForUpdatesBackground is not treated as cyclic.
                    cyclicCheckInProgressAndWaitingForImplicitDownloads = false;
                    FinishCheckForUpdatesBackground();
                }
            }
        }

        #region Used when use this library for check-for-updates produciav

        /// <summary>
        /// The availabe products to be checked are read from config files (usualy) and when the config files are changed after the last read.
        /// </summary>
        public static ReadOnlyCollection<ProductDescription> CheckedProducts
        {
            get
            {
                // An empty list when nothing has been loaded, so callers can enumerate without a
                // null test.
                ReadOnlyCollection<ProductDescription> result = new List<ProductDescription>().AsReadOnly();

                lock (locker1)
                {
                    if (checkedProducts != null)
                    {
                        // Copy all references
                        result = checkedProducts.AsReadOnly();
                    }
                }

                return result;
            }
        }

        /// <summary>
        /// Get the number of valid products to be checked on.
        /// </summary>
        public static int NumberOfCheckedProducts
        {
            get
            {
                int numberOfCheckedProducts = 0;

                if (CheckedProducts != null)
                {
                    foreach (ProductDescription crri in CheckedProducts)
                    {
                        if (!crri.IsInvalid && !crri.VersionNotFoundInRegistry)
                        {
                            numberOfCheckedProducts += 1;
                        }
                    }
                }

                return numberOfCheckedProducts;
            }
        }

        /// <summary>
        /// Set to lock changes of checkedProducts
        /// </summary>
        static readonly object locker1 = new object();

        /// <summary>
        /// The products to be checked on
        /// </summary>
        static List<ProductDescription> checkedProducts;

        /// <summary>
        /// The message for last check
        /// </summary>
        public static string LastCheckForUpdatesError
        {
            get;
            private set;
        }

        /// <summary>
        /// The availabe prduct are updateded after a configustion and a protection step is taken
        /// </summary>
        public static event EventHandler ConfiguredProductsUpdated;

        /// <summary>
        /// Set to lock the reading of the configuration files
        /// </summary>
        static readonly object locker2 = new object();

        /// <summary>
        /// Update the check-for-update object for getting latest configration files and collect updated users setting
        /// </summary>
        public static void UseConfiguredProducts()
        {
            List<ProductDescription> configuredProducts;
            lock (locker2)
            {
                // The configuration watcher is started on the first use of the configured
                // products.
                if (!ConfigDirWatcher.IsInitialized)
                {
                    ConfigDirWatcher.Initialize(); // The change watcher is initialized lazy
                }

                configuredProducts = ConfigFilesReader.LoadAllProductDescriptions();
            }
            lock (locker1)
            {
                // The whole list is replaced under locker1, so readers see either the old or the
                // new list.
                checkedProducts = configuredProducts;
            }

            // Inform on that ready to let the application re-check for updates ...
            if (ConfiguredProductsUpdated != null)
            {
                ConfiguredProductsUpdated(null, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Clean the product lists.
        /// </summary>
        public static void CleanProductsToBeChecked()
        {
            lock (locker1)
            {
                checkedProducts = new List<ProductDescription>();
            }
        }

        /// <summary>
        /// Add a product version to be checked on.
        /// </summary>
        /// <param name="description"></param>
        public static void AddProductToBeChecked(ProductDescription description)
        {
            if (description == null)
            {
                throw new ArgumentNullException("description", "Prduct to be checked cannot be null!");
            }

            if (description.IsInvalid)
            {
                throw new ArgumentException("Cannot use product marked as invalid", "description");
            }

            bool newProductVersionFound = true;
            // Only use new in list
            if (CheckedProducts.Count > 0)
            {
                // A product is a duplicate when the code matches and the version matches ignoring
                // case.
                foreach (ProductDescription product in CheckedProducts)
                {
                    if (product.Code.Equals(description.Code) && product.Version.Equals(description.Version, StringComparison.InvariantCultureIgnoreCase))
                    {
                        newProductVersionFound = false;
                        break;
                    }
                }
            }

            if (newProductVersionFound)
            {
                lock (locker1)
                {
                    // A new list is created when none was set yet by CleanProductsToBeChecked or
                    // UseConfiguredProducts.
                    if (checkedProducts == null)
                    {
                        checkedProducts = new List<ProductDescription>();
                    }
                    checkedProducts.Add(description);
                }
            }
        }

        #endregion

        #region Used when using this library for checking if a donloaded update is still valid

        /// <summary>
        /// A event that is raised when the check for update process is done. 
        /// This is cross thread calls, do not use the UI controls inside this event, use a dispatcher for instance.
        /// </summary>
        public static event EventHandler<EndUpdateValidityCheckEventArgs> EndUpdateValidityCheck;

        /// <summary>
        /// Start the check process, do not perform cross thread calls
        /// </summary>
        /// <param name="updateToCheck"></param>
        public static void StartUpdateValidityCheck(ISesuUpdate updateToCheck)
        {
            Global.Log.Info("StartUpdateValidityCheck");
            // Throws when a validity check is still running on this worker.
            backgroundWorkerUpdateValidityTest.RunWorkerAsync(updateToCheck);
        }

        /// <summary>
        /// Worker for checking the update validity, before to to be installed
        /// </summary>
        static readonly BackgroundWorker backgroundWorkerUpdateValidityTest = new BackgroundWorker();

        private static void DoUpdateValidityCheck(object sender, DoWorkEventArgs e)
        {
            ISesuUpdate updateToCheck = e.Argument as ISesuUpdate;
            if (updateToCheck == null)
            {
                throw new ArgumentException("Cast fails, SesuUpdate cannot be null");
            }

            // First to see if as for the new configuration
            List<ProductDescription> checkedProductsToSearchFor = ConfigFilesReader.LoadAllProductDescriptions();
            bool productExists = false;
            foreach (ProductDescription description in checkedProductsToSearchFor)
            {
                if (description.Code.CompareTo(new Guid(updateToCheck.ProductCode)) == 0
                    && description.Version == updateToCheck.ProductVersion)
                {
                    productExists = true;
                    break;
                }
            }
            Global.Log.Info("ProductExistsInNewConfiguration : " + productExists + "; " + updateToCheck.ProductCode + "; " + updateToCheck.ProductVersion);
            if (productExists)
            {
                // Reset so the result is true only when the server still lists the same update Id;
                // a server error gives false.
                productExists = false;
                try
                {
                    CultureInfo cultureToUse = GetCultureInfoToSearchFor();

                    sesuProxy.SesuProxyDescription = RegistryUtilities.GetProxyDescription();

                    foreach (ISesuUpdate serverUpdate in sesuProxy.GetUpdates(new Guid(updateToCheck.ProductCode), updateToCheck.ProductVersion, UpdateManager.Server, cultureToUse))
                    {
                        if (serverUpdate.Id == updateToCheck.Id)
                        {
                            productExists = true;
                            break;
                        }
                    }
                }
                catch (Exception ex)
                {
                    Global.Log.ErrorFormat("Exception when check product {0} as new updates : {1}", updateToCheck.ProductCode, ex.Message);
                }
            }

            Global.Log.Info("ItemStillExistsInServerCollection : " + productExists + "; " + updateToCheck.ProductCode + "; " + updateToCheck.ProductVersion);

            if (EndUpdateValidityCheck != null)
            {
                // Raised on the worker thread, as noted on the event.
                EndUpdateValidityCheck(null, new EndUpdateValidityCheckEventArgs(productExists));
            }
        }

        #endregion
    }
}
