/*
 * Event data for the start or the end of an update check: two flags and a CheckForUpdatesResult,
 * all fixed in the constructor through private setters.
 */
using System;

namespace JaldeMex.SoftwareUpdate
{
    public class StartOrStopCheckForUpdatesEventArgs : EventArgs
    {
        private bool wasStarted;
        private bool wasStopped;
        private CheckForUpdatesResult result;

        /// <summary>
        /// The two flags are stored independently, so nothing stops both from being true or both
        /// false; handlers have to read each one.
        /// </summary>
        public StartOrStopCheckForUpdatesEventArgs(bool wasStarted, bool wasStopped, CheckForUpdatesResult result)
        {
            SetWasStarted(wasStarted);
            SetWasStopped(wasStopped);
            SetResult(result);
        }

        public bool WasStarted
        {
            get
            {
                return wasStarted;
            }
        }

        private void SetWasStarted(bool value)
        {
            wasStarted = value;
        }
        public bool WasStopped
        {
            get
            {
                return wasStopped;
            }
        }

        private void SetWasStopped(bool value)
        {
            wasStopped = value;
        }
        public CheckForUpdatesResult Result
        {
            get
            {
                return result;
            }
        }

        private void SetResult(CheckForUpdatesResult value)
        {
            result = value;
        }
    }
}
