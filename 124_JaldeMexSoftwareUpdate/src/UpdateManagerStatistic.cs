using System;

namespace JaldeMex.SoftwareUpdate
{
    /// <summary>
    /// Counts the cyclic checks and hands the counts, with the hidden updates, to whoever uploads
    /// them (the agent's data collector) once a day.
    /// </summary>
    public static class UpdateManagerStatistic
    {
        public static event EventHandler<StatisticReadyToUploadEventArgs> StatisticReadyToUpload;

        public static void IncreaseNumCyclicChecks(bool succeeded)
        {
            UpdateManagerPersistent.Instance.NumCyclicChecksTotal++;
            if (!succeeded)
            {
                UpdateManagerPersistent.Instance.NumCyclicChecksFailed++;
            }
            UpdateManagerPersistent.Save();
        }

        /// <summary>
        /// Hands the counts on when a day (a minute in speed-up mode) has passed since the last
        /// upload and someone takes them; the counts then start again from zero.
        /// </summary>
        public static void UploadInternetConnectionStatisticIfNeeded()
        {
            TimeSpan period = Global.AreSesuCyclesInSpeedupMode() ? TimeSpan.FromMinutes(1) : TimeSpan.FromDays(1);
            EventHandler<StatisticReadyToUploadEventArgs> handler = StatisticReadyToUpload;
            UpdateManagerPersistent persistent = UpdateManagerPersistent.Instance;
            if (handler == null || DateTime.Now - persistent.LastUploadInternetConnectionStatistic < period)
            {
                return;
            }

            handler(null, new StatisticReadyToUploadEventArgs(persistent.NumCyclicChecksTotal, persistent.NumCyclicChecksFailed, UpdateManagerPersistent.GetHiddenUpdateIds()));
            persistent.NumCyclicChecksTotal = 0;
            persistent.NumCyclicChecksFailed = 0;
            persistent.LastUploadInternetConnectionStatistic = DateTime.Now;
            UpdateManagerPersistent.Save();
        }
    }
}
