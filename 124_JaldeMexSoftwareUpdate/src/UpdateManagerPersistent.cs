/*
 * Keeps the update manager's persisted state in one shared instance: a list of per-update history
 * records keyed by update Id, notification and check timestamps, failure counters and a list of
 * unmanaged product versions. Static members read and change the fields of that instance, and most
 * per-update calls first find the history whose Id equals the update's Id. Load replaces the
 * shared instance with one read from an XML file that is stored compressed in the local app data
 * directory. Save writes the instance back through a temporary plain XML file and then raises
 * SavePerformed. Some changes are saved at once, while others change only memory and need a later
 * Save, so call order decides what reaches disk.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using System.Threading;

using JaldeMex.SesuBrick;


namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// XmlSerializer writes the public instance fields of this class, so those fields are the
    /// on-disk format. Static members, including the error thresholds and the shared instance, are
    /// not written.
    /// </summary>
    public class UpdateManagerPersistent
    {
        #region Members and Properties
        /// Maximum size (in bytes) of a fetched update.
        /// If GetMaxImplicitDownloadSizeCallback does not return 0, and the size of the fetched update exceeds
        /// the returned limit, the update is not automatically downloaded, although the _IsAllowedForImplicitDownload_
        /// list would actually permit automatic download.
        /// UpdateManagerPresentationLayer will set it with the settings made by the user in the Intelligent Update WarBD.
        /// UpdateManager.Init() will set it, so other applications currently do not have to use this.
        public delegate long GetMaxSize();

        /// <summary>
        /// A null callback means there is no size limit. The code compares DownloadSize with the
        /// returned value directly, so a return value of 0 blocks every update whose size is above
        /// zero. The callback is called again when that result is logged.
        /// </summary>
        public static GetMaxSize GetMaxImplicitDownloadSizeCallback = null;

        /// Implicit Downloads:
        /// If the download of an update fails, the number of implicit download errors is increased.
        /// Level 1: As soon as the error number is equal to or bigger than MaxNumErrorsImplicitDownloadLevel1, the update is
        /// not automatically downloaded for the time set in ImplicitDownloadErrorTimeSpanLevel2, counted from the moment
        /// level 1 was reached.
        /// Level 2: As soon as the error number is equal to or bigger than MaxNumErrorsImplicitDownloadLevel2, the update is
        /// not automatically downloaded anymore until the errors are reset. The user can still download such updates on-demand.
        internal static int MaxNumErrorsImplicitDownloadLevel1 { get; private set; } // Pauses implicit downloads for a time span if reaching this number
        internal static int MaxNumErrorsImplicitDownloadLevel2 { get; private set; } // Stops implicit downloads if reaching this
        internal static TimeSpan ImplicitDownloadErrorTimeSpanLevel2 { get; private set; } // Pause time span after reaching level 1
        /// <summary>
        /// Only the compressed file stays on disk between runs. The plain XML file exists only
        /// while Load or Save is running.
        /// </summary>
        public const string CompressedFileName = "UpdateManagerData";
        public const string DecompressedFileName = "UpdateManagerData.xml";

        /// <summary>
        /// Load assigns a new object to this field. Code that keeps a reference to the old instance
        /// or to its lists then sees data that Load no longer uses.
        /// </summary>
        internal static UpdateManagerPersistent Instance = new UpdateManagerPersistent();

        /// <summary>
        /// This is an unnamed Mutex, so it only orders Load and Save calls inside this process. The
        /// getters, setters and list changes below do not take it.
        /// </summary>
        private static Mutex xmlAccess = new Mutex();

        /// <summary>
        /// Backing delegate for SavePerformed. Save calls it with a null sender and null event
        /// arguments.
        /// </summary>
        private static event EventHandler savePerformed = null;

        private static readonly bool UseCompression = true;

        #endregion

        #region Members and Properties that are persistent and shared among multiple objects instances

        /// <summary>
        /// Lookups use List.Find, which returns the first history with a matching Id.
        /// RefreshUpdateHistories adds a history only when no history with that Id exists yet.
        /// </summary>
        public List<UpdateHistory> UpdateHistoriesPersistent = new List<UpdateHistory>();

        /// <summary>
        /// The default value is DateTime.MinValue, and ResetLastInfoTimesAndSave sets the value
        /// back to it. It marks that no notification has been recorded.
        /// </summary>
        public DateTime LastInfoOnNewCriticalUpdatesPersistent;
        public DateTime LastInfoOnAvailableCriticalUpdatesPersistent;
        public DateTime LastInfoOnNewNormalUpdatesPersistent;

        /// <summary>
        /// Only the static wrapper properties change this counter and its timestamp. No threshold
        /// is checked against them here.
        /// </summary>
        public int CheckForUpdatesFailedCounterPersistent;
        public DateTime CheckForUpdatesFailedLastIncreasedPersistent;

        public DateTime LastCheckForUpdatesStartTimePersistent;
        public DateTime LastSuccessfulCheckForUpdatesEndTimePersistent;

        public int NumCyclicChecksTotal;
        public int NumCyclicChecksFailed;

        /// <summary>
        /// Entries are treated as equal when their Code matches and their Version matches without
        /// regard to case. AddUnmanagedProductVersion uses this rule to skip duplicates.
        /// </summary>
        public List<ProductDescription> UnmanagedProductVersions = new List<ProductDescription>();

        /// Last time where something was uploaded to insight
        public DateTime LastUploadInternetConnectionStatistic = DateTime.MinValue;

        #endregion Members and Properties that are persistent and shared among multiple objects instances

        /// <summary>
        /// The constructor is private, so the static Instance initializer and deserialization in
        /// Load are the only ways an instance is created.
        /// </summary>
        private UpdateManagerPersistent()
        {
            MaxNumErrorsImplicitDownloadLevel1 = 20;
            MaxNumErrorsImplicitDownloadLevel2 = 40;
            ImplicitDownloadErrorTimeSpanLevel2 = new TimeSpan(7, 0, 0, 0);
        }

        #region Events

        /// It is possible to listen to this event if one is interested to be set when data is saved
        public static event EventHandler SavePerformed
        {
            // The add accessor uses a lock-free retry loop. It combines a snapshot of the current
            // delegate with the new handler. CompareExchange stores the result only if the field
            // still holds that snapshot. If another thread changed the field in between, the loop
            // starts again from the value that thread stored, so no subscription is lost.
            add
            {
                EventHandler oldEvent, expectedEvent;

                oldEvent = savePerformed;
                do
                {
                    expectedEvent = oldEvent;

                    EventHandler newEvent = (EventHandler)System.Delegate.Combine(oldEvent, value);

                    oldEvent = System.Threading.Interlocked.CompareExchange<EventHandler>(
                        ref savePerformed, newEvent, expectedEvent);
                }
                while (oldEvent != expectedEvent);
            }
            // The remove accessor uses the same retry loop as add. Delegate.Remove drops the last
            // matching entry from the invocation list. If the handler was never added, the list
            // stays the same.
            remove
            {
                EventHandler oldEvent, expectedEvent;

                oldEvent = savePerformed;
                do
                {
                    expectedEvent = oldEvent;

                    EventHandler newEvent = (EventHandler)System.Delegate.Remove(oldEvent, value);

                    oldEvent = System.Threading.Interlocked.CompareExchange<EventHandler>(
                        ref savePerformed, newEvent, expectedEvent);
                }
                while (oldEvent != expectedEvent);
            }
        }

        #endregion Events

        #region Time of last information about new software updates

        /// <summary>
        /// These static wrappers read and write the current Instance. After a Load they refer to
        /// the values just read from the file.
        /// </summary>
        public static DateTime LastInfoOnNewCriticalUpdates
        {
            get { return Instance.LastInfoOnNewCriticalUpdatesPersistent; }
            set { Instance.LastInfoOnNewCriticalUpdatesPersistent = value; }
        }
        public static DateTime LastInfoOnAvailableCriticalUpdates
        {
            get { return Instance.LastInfoOnAvailableCriticalUpdatesPersistent; }
            set { Instance.LastInfoOnAvailableCriticalUpdatesPersistent = value; }
        }
        public static DateTime LastInfoOnNewNormalUpdates
        {
            get { return Instance.LastInfoOnNewNormalUpdatesPersistent; }
            set { Instance.LastInfoOnNewNormalUpdatesPersistent = value; }
        }

        /// <summary>
        /// One DateTime.Now value is taken so that all three timestamps are exactly equal, and then
        /// the state is saved.
        /// </summary>
        public static void SetLastInfosToNowAndSave()
        {
            DateTime now = DateTime.Now;

            LastInfoOnNewNormalUpdates        = now;
            LastInfoOnAvailableCriticalUpdates = now;
            LastInfoOnNewCriticalUpdates      = now;

            Save();
        }

        /// <summary>
        /// Sets all three timestamps back to their unset value, DateTime.MinValue, and then saves.
        /// </summary>
        public static void ResetLastInfoTimesAndSave()
        {
            DateTime minValue = DateTime.MinValue;

            LastInfoOnNewNormalUpdates   = minValue;
            LastInfoOnAvailableCriticalUpdates = minValue;
            LastInfoOnNewCriticalUpdates = minValue;

            Save();
        }

        #endregion Time of last information about new software updates

        #region LastCheckForUpdatesStartTimePersistent and LastSuccessfulCheckForUpdatesEndTimePersistent members

        public static DateTime LastCheckForUpdatesStartTime
        {
            get { return Instance.LastCheckForUpdatesStartTimePersistent; }
            set { Instance.LastCheckForUpdatesStartTimePersistent = value; }
        }
        public static DateTime LastSuccessfulCheckForUpdatesEndTime
        {
            get { return Instance.LastSuccessfulCheckForUpdatesEndTimePersistent; }
            set { Instance.LastSuccessfulCheckForUpdatesEndTimePersistent = value; }
        }

        #endregion

        #region CheckForUpdatesFailedCounterPersistent members

        public static int CheckForUpdatesFailedCounter
        {
            get { return Instance.CheckForUpdatesFailedCounterPersistent; }
            set { Instance.CheckForUpdatesFailedCounterPersistent = value; }
        }
        public static DateTime CheckForUpdatesFailedLastIncreased
        {
            get { return Instance.CheckForUpdatesFailedLastIncreasedPersistent; }
            set { Instance.CheckForUpdatesFailedLastIncreasedPersistent = value; }
        }

        #endregion

        #region UpdateHistoriesPersistent administration

        /// <summary>
        /// If no history exists for the update, the method logs an error and returns false instead
        /// of throwing.
        /// </summary>
        public static bool IsNew(ISesuUpdate update)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }

            bool resultIsNew = false;

            UpdateHistory updateHistory = Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
            if (updateHistory != null)
            {
                resultIsNew = updateHistory.IsNew;
            }
            else
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.IsNew() did not find UpdateHistory of update with title = " + update.Title);
            }

            return resultIsNew;
        }

        /// <summary>
        /// Save runs only when the flag actually changes from true to false, so repeated calls for
        /// an update that has already been seen do not write to disk.
        /// </summary>
        public static void SetToAlreadySeen(ISesuUpdate update)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }

            bool changed = false;

            UpdateHistory updateHistory = Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
            if (updateHistory != null)
            {
                if (updateHistory.IsNew)
                {
                    changed = true;
                }
                updateHistory.IsNew = false;
            }
            else
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.SetToAlreadySeen() did not find UpdateHistory of update with title = " + update.Title);
            }

            if (changed)
            {
                Save();
            }
        }

        /// <summary>
        /// Saves even when the list is empty or no flag changed.
        /// </summary>
        public static void SetAllUpdatesToAlreadySeen()
        {
            Global.Log.Info("JaldeMex.SoftwareUpdate: setting all histories to already seen, count = " + Instance.UpdateHistoriesPersistent.Count.ToString());

            foreach (UpdateHistory updateHistory in Instance.UpdateHistoriesPersistent)
            {
                updateHistory.IsNew = false;
            }

            Save();
        }

        /// <summary>
        /// Like SetAllUpdatesToAlreadySeen, this always saves, whatever the previous flags were.
        /// </summary>
        public static void SetAllUpdatesToNew()
        {
            foreach (UpdateHistory updateHistory in Instance.UpdateHistoriesPersistent)
            {
                updateHistory.IsNew = true;
            }

            Save();
        }

        /// <summary>
        /// Returns false both when the update is not hidden and when no history exists. The second
        /// case is also logged as an error.
        /// </summary>
        public static bool IsHidden(ISesuUpdate update)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }

            bool resultIsHidden = false;

            UpdateHistory updateHistory = Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
            if (updateHistory != null)
            {
                resultIsHidden = updateHistory.IsHidden;
            }
            else
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.IsHidden() did not find UpdateHistory of update with title = " + update.Title);
            }

            return resultIsHidden;
        }

        /// <summary>
        /// Assigns newState every time, but saves only when it differs from the stored value.
        /// </summary>
        public static void SetHiddenState(ISesuUpdate update, bool newState)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }

            bool changed = false;

            UpdateHistory updateHistory = Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
            if (updateHistory != null)
            {
                if (newState != updateHistory.IsHidden)
                {
                    changed = true;
                }
                updateHistory.IsHidden = newState;
            }
            else
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.SetHiddenState() did not find UpdateHistory of update with title = " + update.Title);
            }

            if (changed)
            {
                Save();
            }
        }

        public static void UnHideAllUpdates()
        {
            Global.Log.Info("JaldeMex.SoftwareUpdate: setting all histories to unhide, count = " + Instance.UpdateHistoriesPersistent.Count.ToString());

            foreach (UpdateHistory updateHistory in Instance.UpdateHistoriesPersistent)
            {
                updateHistory.IsHidden = false;
            }

            Save();
        }

        /// <summary>
        /// Returns the hidden histories' Ids as strings, in list order. Nothing is saved.
        /// </summary>
        internal static List<string> GetHiddenUpdateIds()
        {
            Global.Log.Info("JaldeMex.SoftwareUpdate: get hidden Updates of all histories, count = " + Instance.UpdateHistoriesPersistent.Count.ToString());

            List<string> hiddenUpdates = new List<string>();

            foreach (UpdateHistory updateHistory in Instance.UpdateHistoriesPersistent)
            {
                if (updateHistory.IsHidden)
                {
                    hiddenUpdates.Add(updateHistory.Id.ToString());
                }
            }

            Global.Log.Info("JaldeMex.SoftwareUpdate: found " + hiddenUpdates.Count.ToString() + " hidden, total histories: " + Instance.UpdateHistoriesPersistent.Count.ToString());

            return hiddenUpdates;
        }

        /// <summary>
        /// Returns String.Empty when no history is found. Otherwise it returns whatever path was
        /// last stored by SetDownloadProgress or SetLastSuccessfulDownloadPath.
        /// </summary>
        public static string GetLastSuccessfulDownloadPath(ISesuUpdate update)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }

            string resultString = String.Empty;

            UpdateHistory updateHistory = Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
            if (updateHistory != null)
            {
                resultString = updateHistory.LastSuccessfulDownloadPath;
            }
            else
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.GetLastSuccessfulDownloadPath() did not find UpdateHistory of update with title = " + update.Title);
            }

            return resultString;
        }

        /// <summary>
        /// Returns true only when no download is running and a non-empty success path is stored. It
        /// does not check whether the file still exists on disk.
        /// </summary>
        public static bool IsFullyDownloaded(ISesuUpdate update)
        {
            return !update.IsDownloadBusy && !String.IsNullOrEmpty(UpdateManagerPersistent.GetLastSuccessfulDownloadPath(update));
        }


        #region Implicit Downloads

        /// <summary>
        /// Lowers the thresholds to 2 errors, 4 errors and 60 seconds. Because the constructor sets
        /// them again, a later Load restores 20, 40 and seven days.
        /// </summary>
        public static void ReduceImplicitDownloadErrorLevelsForUnitTestsOnly()
        {
            MaxNumErrorsImplicitDownloadLevel1 = 2;
            MaxNumErrorsImplicitDownloadLevel2 = 4;
            ImplicitDownloadErrorTimeSpanLevel2 = new TimeSpan(0, 0, 60);
        }

        /// <summary>
        /// Works through several checks in order. First, no matching history means the result stays
        /// false. Second, the user's cancel or pause flag and the error levels are checked. Third,
        /// SecurityImplementation updates are always refused. Last, the size limit is applied only
        /// when everything before it allowed the download. For example, with the default
        /// thresholds, 25 errors and level 1 reached three days ago, three days is less than seven,
        /// so the download is refused. If level 1 was reached eight days ago, it is allowed. From
        /// 40 errors on it is refused until the errors are reset.
        /// </summary>
        public static bool IsAllowedForImplicitDownload(ISesuUpdate update)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }

            bool ret = false;

            UpdateHistory updateHistory = Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
            if (updateHistory != null)
            {
                bool isCancelledOrPausedByUser = updateHistory.IsCancelledOrPausedByUser;
                bool isPausedBecauseOfTooManyImplicitDownloadErrors = false;

                // Level 2 is checked first, so an error count at or above that threshold never
                // falls through to the time-based check.
                if (updateHistory.NumberImplicitDownloadErrors >= MaxNumErrorsImplicitDownloadLevel2)
                {
                    isPausedBecauseOfTooManyImplicitDownloadErrors = true;
                }
                else if (updateHistory.NumberImplicitDownloadErrors >= MaxNumErrorsImplicitDownloadLevel1)
                {
                    // The pause lasts for ImplicitDownloadErrorTimeSpanLevel2, counted from the
                    // moment the error count last became exactly equal to the level 1 threshold.
                    DateTime now = DateTime.Now;

                    isPausedBecauseOfTooManyImplicitDownloadErrors = 
                        (now - updateHistory.ImplicitDownloadErrorLevel1LastReached < ImplicitDownloadErrorTimeSpanLevel2);
                }

                ret = !isCancelledOrPausedByUser && !isPausedBecauseOfTooManyImplicitDownloadErrors;
                if (!ret)
                {
                    // IsPaused is logged only for diagnosis and plays no part in the decision
                    // above.
                    Global.Log.InfoFormat("Update not allowed for implicit download: "
                        + "id='{0}', isPaused='{1}', isCancelledOrPausedByUser='{2}', "
                        + "NumberOfImplicitDownloadErrors='{3}', ImplicitDownloadErrorLevel1LastReached='{4}'",
                        update.Id, updateHistory.IsPaused, updateHistory.IsCancelledOrPausedByUser, 
                        updateHistory.NumberImplicitDownloadErrors, updateHistory.ImplicitDownloadErrorLevel1LastReached);
                }
            }
            else
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.IsAllowedForImplicitDownload() did not find UpdateHistory of update with title = " + update.Title);
            }

            // SecurityImplementation can never come via a normal implicit process, only if the user wants it on-demand
            if (update.UpdateType == UpdateType.SecurityImplementation)
            {
                Global.Log.Info("Force no implicit download of an update with UpdateType 'SecurityImplementation', title = " + update.Title);
                ret = false;
            }

            // Get user settings for maximum file size implicitly downloaded
            if (ret && GetMaxImplicitDownloadSizeCallback != null && update.DownloadSize > GetMaxImplicitDownloadSizeCallback.Invoke())
            {
                Global.Log.Info("Force no implicit download due to update.DownloadSize > GetMaxImplicitDownloadSize(). Update title = " + update.Title);
                Global.Log.Info("MaxImplicitDownloadSize = " + update.DownloadSize.ToString() + ", GetMaxImplicitDownloadSize() = " + GetMaxImplicitDownloadSizeCallback.Invoke().ToString());
                ret = false;
            }

            return ret;
        }

        /// <summary>
        /// The counter goes up by one, and each flag is set only on the call where the count
        /// becomes exactly equal to its threshold. With the defaults, going from 19 to 20 errors
        /// sets level1Reached and stores the current time, going from 20 to 21 sets neither, and
        /// going from 39 to 40 sets level2Reached. Nothing is saved, so the caller must call Save
        /// to keep the count. When no history exists, both flags stay false.
        /// </summary>
        public static void IncreaseImplicitDownloadErrors(ISesuUpdate update, out bool level1Reached, out bool level2Reached)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }

            level1Reached = level2Reached = false;

            UpdateHistory updateHistory = Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
            if (updateHistory != null)
            {
                updateHistory.NumberImplicitDownloadErrors++;
                Global.Log.InfoFormat("NumberImplicitDownloadErrors increased. Is now {0}. UpdateId = {1}", updateHistory.NumberImplicitDownloadErrors, update.Id);

                if (updateHistory.NumberImplicitDownloadErrors == MaxNumErrorsImplicitDownloadLevel1)
                {
                    updateHistory.ImplicitDownloadErrorLevel1LastReached = DateTime.Now;
                    level1Reached = true;
                }
                if (updateHistory.NumberImplicitDownloadErrors == MaxNumErrorsImplicitDownloadLevel2)
                {
                    level2Reached = true;
                }
            }
            else
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.IncreaseImplicitDownloadErrors() did not find UpdateHistory of update with title = " + update.Title);
            }
        }
        #endregion Implicit Downloads

        /// <summary>
        /// Returns null when no history matches. Unlike the other lookups, this case is not logged.
        /// </summary>
        public static UpdateHistory GetUpdateHistory(ISesuUpdate update)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }
            return Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
        }

        /// <summary>
        /// Overwrites all four download fields together without saving. An empty successPath makes
        /// IsFullyDownloaded return false afterwards.
        /// </summary>
        public static void SetDownloadProgress(ISesuUpdate update, string successPath, int downloadProgress, long bytesDownloaded, bool isPaused)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }

            UpdateHistory updateHistory = Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
            if (updateHistory != null)
            {
                updateHistory.LastSuccessfulDownloadPath = successPath;
                updateHistory.DownloadProgress = downloadProgress;
                updateHistory.BytesDownloaded = bytesDownloaded;
                updateHistory.IsPaused = isPaused;
            }
            else
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.SetDownloadProgress() did not find UpdateHistory of update with title = " + update.Title);
            }
        }

        /// <summary>
        /// IsAllowedForImplicitDownload reads this flag and refuses implicit downloads while it is
        /// set. ResetAllImplicitDownloadErrors also clears it.
        /// </summary>
        public static void MarkDownloadAsCancelledOrPausedByUser(ISesuUpdate update)
        {
            SetIsCancelledOrPausedByUser(update, true);
        }

        public static void ClearDownloadAsCancelledOrPausedByUser(ISesuUpdate update)
        {
            SetIsCancelledOrPausedByUser(update, false);
        }


        /// <summary>
        /// Changes only memory, and a missing history is only logged. The caller must call Save to
        /// keep the change.
        /// </summary>
        private static void SetIsCancelledOrPausedByUser(ISesuUpdate update, bool newValue)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }

            UpdateHistory updateHistory = Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
            if (updateHistory != null)
            {
                updateHistory.IsCancelledOrPausedByUser = newValue;
            }
            else
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.SetIsCancelledOrPausedByUser() did not find UpdateHistory of update with title = " + update.Title);
            }
        }

        /// <summary>
        /// Changes only memory, and nothing is saved here.
        /// </summary>
        public static void SetLastSuccessfulDownloadPath(ISesuUpdate update, string path)
        {
            if (update == null)
            {
                throw new ArgumentNullException("update");
            }

            UpdateHistory updateHistory = Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == update.Id; });
            if (updateHistory != null)
            {
                updateHistory.LastSuccessfulDownloadPath = path;
            }
            else
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.SetLastSuccessfulDownloadPath() did not find UpdateHistory of update with title = " + update.Title);
            }
        }

        /// <summary>
        /// Empties the list in memory only. The file keeps the old histories until the next Save,
        /// and a Load in between brings them back.
        /// </summary>
        public static void ClearUpdateHistories()
        {
            Global.Log.Info("JaldeMex.SoftwareUpdate: removing all histories now, count = " + Instance.UpdateHistoriesPersistent.Count.ToString());
            Instance.UpdateHistoriesPersistent.Clear();
        }

        #endregion UpdateHistoriesPersistent administration

        #region Various static methods of UpdateManagerPersistent

        /// Call, for example, in case a new environment has to be established
        public static void ClearLastSuccessfulDownloadPaths()
        {
            // Clears the stored paths without deleting any files and without saving. Afterwards
            // IsFullyDownloaded returns false for every update.
            foreach (UpdateHistory history in Instance.UpdateHistoriesPersistent)
            {
                history.LastSuccessfulDownloadPath = String.Empty;
            }
        }

        /// <summary>
        /// Sets the error count back to zero but leaves the stored level 1 time. That time is only
        /// read once the count reaches the level 1 threshold again, and reaching it again
        /// overwrites the time.
        /// </summary>
        public static void ResetAllImplicitDownloadErrors()
        {
            foreach (UpdateHistory history in Instance.UpdateHistoriesPersistent)
            {
                history.NumberImplicitDownloadErrors = 0;
                history.IsCancelledOrPausedByUser = false;
            }
        }

        /// <summary>
        /// Each history's path is cleared before its file is deleted. A single try surrounds the
        /// whole loop, so the first exception stops the remaining deletions, and path then holds
        /// the entry that failed. Nothing is saved.
        /// </summary>
        public static void DeleteDownloadedFiles()
        {
            string path = String.Empty;
            try
            {
                foreach (UpdateHistory history in Instance.UpdateHistoriesPersistent)
                {
                    path = history.LastSuccessfulDownloadPath;
                    if (!String.IsNullOrEmpty(path))
                    {
                        history.LastSuccessfulDownloadPath = String.Empty;
                        if (File.Exists(path))
                        {
                            File.Delete(path);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: UpdateManagerPersistent.DeleteDownloadedFiles() caught an exception while trying to delete a file with path " + path, e);
            }
        }

        /// <summary>
        /// Adds the product only if no entry with the same Code and case-insensitively equal
        /// Version exists. A second add of the same product therefore does nothing.
        /// </summary>
        public static void AddUnmanagedProductVersion(ProductDescription productDescription)
        {
            if (productDescription == null)
            {
                throw new ArgumentNullException("productDescription");
            }

            if (!IsProductVersionUnmanaged(productDescription))
            {
                Instance.UnmanagedProductVersions.Add(productDescription);
            }
        }

        /// <summary>
        /// Removes only the first matching entry and returns whether one was found. For example,
        /// "1.0A" matches "1.0a".
        /// </summary>
        public static bool RemoveUnmanagedProductVersion(ProductDescription productDescription)
        {
            if (productDescription == null)
            {
                throw new ArgumentNullException("productDescription");
            }

            ProductDescription pd = null;

            foreach (ProductDescription productDesc in Instance.UnmanagedProductVersions)
            {
                if (productDesc.Code == productDescription.Code
                    && productDesc.Version.Equals(productDescription.Version, StringComparison.InvariantCultureIgnoreCase))
                {
                    pd = productDesc;
                    break;
                }
            }

            if (pd != null)
            {
                Instance.UnmanagedProductVersions.Remove(pd);
            }

            return pd != null;
        }

        /// <summary>
        /// Uses the same matching rule as RemoveUnmanagedProductVersion, but only reports whether a
        /// match exists.
        /// </summary>
        public static bool IsProductVersionUnmanaged(ProductDescription productDescription)
        {
            if (productDescription == null)
            {
                throw new ArgumentNullException("productDescription");
            }

            ProductDescription pd = null;

            foreach (ProductDescription productDesc in Instance.UnmanagedProductVersions)
            {
                if (productDesc.Code == productDescription.Code
                    && productDesc.Version.Equals(productDescription.Version, StringComparison.InvariantCultureIgnoreCase))
                {
                    pd = productDesc;
                    break;
                }
            }

            return pd != null;
        }

        /// <summary>
        /// Calls Load first. If the file exists, Instance is replaced, so changes made in memory
        /// without a Save, such as those from SetDownloadProgress, are lost before the lookup runs.
        /// </summary>
        public static UpdateHistory GetHistoryById(string id)
        {
            Load();

            return Instance.UpdateHistoriesPersistent.Find(delegate(UpdateHistory uhItem) { return uhItem.Id == id; });
        }

        /// <summary>
        /// RefreshUpdateHistories uses a strict greater-than comparison with this value. With the
        /// default of 20, a history is removed on its 21st check in a row without the update.
        /// </summary>
        public static int MaxNumberNotFetchedDuringChecks { get; set; } = 20;

        public static string XmlFileDirectory
        {
            get { return Constants.SesuLocalAppDataDirectory; }
        }

        #endregion Various static methods of UpdateManagerPersistent

        #region Load and save

        /// <summary>
        /// Under the mutex, Load decompresses the stored file into plain XML if it exists and
        /// deserializes the XML into a new Instance. It deletes the plain file in a finally block.
        /// If no plain file exists, the current Instance is kept and only an info message is
        /// logged. Any exception is logged and not rethrown, so callers cannot tell whether Load
        /// succeeded.
        /// </summary>
        public static void Load()
        {
            string compressedFilePath = Path.Combine(XmlFileDirectory, CompressedFileName);
            string decompressedFilePath = Path.Combine(XmlFileDirectory, DecompressedFileName);

            try
            {
                xmlAccess.WaitOne();

                if (UseCompression && File.Exists(compressedFilePath))
                {
                    FileCompression.DecompressFile(compressedFilePath, decompressedFilePath);
                }
                if (File.Exists(decompressedFilePath))
                {
                    FileStream readStream = new FileStream(decompressedFilePath, FileMode.Open);
                    try
                    {
                        XmlSerializer xmlSerializer = new XmlSerializer(typeof(UpdateManagerPersistent));
                        // A successful deserialization replaces the whole shared instance, and the
                        // constructor it runs also resets the static error thresholds.
                        Instance = (UpdateManagerPersistent)xmlSerializer.Deserialize(readStream);
                    }
                    finally
                    {
                        readStream.Close();
                        // The plain file is deleted even when deserialization throws, so only the
                        // compressed copy stays on disk.
                        File.Delete(decompressedFilePath);
                    }
                }
                else
                {
                    Global.Log.InfoFormat("JaldeMex.SoftwareUpdate: load: " 
                        + "Expected to find file, but cannot find, file path=" + decompressedFilePath);
                }

                Global.Log.Info("JaldeMex.SoftwareUpdate: load: Data loaded, key value count of UpdateHistoriesPersistent: " 
                    + Instance.UpdateHistoriesPersistent.Count.ToString());
            }
            catch (Exception e)
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: load: Caught exception", e);
            }
            finally
            {
                xmlAccess.ReleaseMutex();
            }

        }

        /// <summary>
        /// Under the mutex, Save creates the directory if needed and serializes Instance to the
        /// plain XML file. FileMode.Create empties any old file first. Save then compresses the
        /// file and deletes the plain copy. Exceptions are logged and not rethrown. SavePerformed
        /// is raised after the mutex is released, whether or not writing succeeded.
        /// </summary>
        public static void Save()
        {
            string compressedFilePath = Path.Combine(XmlFileDirectory, CompressedFileName);
            string decompressedFilePath = Path.Combine(XmlFileDirectory, DecompressedFileName);

            try
            {
                xmlAccess.WaitOne();

                if (!Directory.Exists(XmlFileDirectory))
                {
                    Directory.CreateDirectory(XmlFileDirectory);
                }

                using (FileStream writeStream = new FileStream(decompressedFilePath, FileMode.Create, FileAccess.Write, FileShare.ReadWrite))
                {
                    XmlSerializer xmlSerializer = new XmlSerializer(typeof(UpdateManagerPersistent));
                    xmlSerializer.Serialize(writeStream, Instance);
                }

                if (UseCompression)
                {
                    FileCompression.CompressFile(decompressedFilePath, compressedFilePath);
                    File.Delete(decompressedFilePath);
                }
            }
            catch (Exception e)
            {
                Global.Log.Error("JaldeMex.SoftwareUpdate: save: Caught exception", e);
            }
            finally
            {
                xmlAccess.ReleaseMutex();
            }

            // Subscribers receive null for both the sender and the event arguments.
            if (savePerformed != null)
            {
                savePerformed(null, null);
            }
        }

        #endregion Load and save

        #region RefreshUpdateHistories

        /// <summary>
        /// Works in two passes. The first updates every existing history's miss counter against the
        /// fetched list and collects the histories to remove. The removals happen in a separate
        /// loop because removing items from a List while a foreach runs over it throws an
        /// exception. A history whose update is fetched again has its counter set back to 0. The
        /// second pass adds histories for new Ids, and the result is then saved.
        /// </summary>
        public static void RefreshUpdateHistories(List<ISesuUpdate> lastFetchedUpdates)
        {
            Global.Log.Info("JaldeMex.SoftwareUpdate: refreshing the update histories, count = " + Instance.UpdateHistoriesPersistent.Count.ToString());

            // Remove histories of updates not fetched MaxNumberNotFetchedDuringChecks times in a row.

            List<UpdateHistory> updateHistoriesToRemove = new List<UpdateHistory>();
            foreach (UpdateHistory updateHistory in Instance.UpdateHistoriesPersistent)
            {
                if (lastFetchedUpdates.Exists(delegate (ISesuUpdate item) { return item.Id == updateHistory.Id; }))
                {
                    updateHistory.NumberNotFetchedDuringChecks = 0;
                }
                else
                {
                    // Example with the default limit of 20: after 20 checks in a row without the
                    // update the counter is 20, which is not above the limit, so the history is
                    // kept. On the 21st miss it is removed.
                    updateHistory.NumberNotFetchedDuringChecks++;
                    if (updateHistory.NumberNotFetchedDuringChecks > MaxNumberNotFetchedDuringChecks)
                    {
                        updateHistoriesToRemove.Add(updateHistory);
                    }
                }
            }

            foreach (UpdateHistory updateHistory in updateHistoriesToRemove)
            {
                Instance.UpdateHistoriesPersistent.Remove(updateHistory);
                Global.Log.Info("JaldeMex.SoftwareUpdate: removed UpdateHistory (not fetched multiple times now) of update with Id " + updateHistory.Id);
            }

            // Add new update histories
            foreach (ISesuUpdate update in lastFetchedUpdates)
            {
                // Because this check runs after the removals, an update whose history was just
                // removed and that appears again in this same fetch would get a new history. A new
                // history starts as new, with the current time as its detection time and all other
                // fields at their defaults.
                if (!Instance.UpdateHistoriesPersistent.Exists(item => item.Id == update.Id))
                {
                    UpdateHistory newUpdateHistory = new UpdateHistory();

                    newUpdateHistory.Id = update.Id;
                    newUpdateHistory.IsNew = true;
                    newUpdateHistory.FirstDetected = DateTime.Now;

                    Instance.UpdateHistoriesPersistent.Add(newUpdateHistory);
                    Global.Log.Info("JaldeMex.SoftwareUpdate: Added update history of update with Id " + update.Id);
                }
            }

            // The whole state is saved, including any changes made in memory without a Save since
            // the last one.
            Save();
        }

        #endregion RefreshUpdateHistories
    }

}
