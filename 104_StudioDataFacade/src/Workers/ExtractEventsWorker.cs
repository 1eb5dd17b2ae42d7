/*
 * Reads event metadata from a connected device, or downloads its events file into the result
 * folder, as a background worker. Initialize resolves the device and connection from the folder
 * proxy, tests the link, creates the driver's EventsFile wrapper and checks that the device
 * supports events. The Action value then selects either ReadMetaData, which fills the count and
 * the newest and oldest timestamps, or ExtractEventFile, which downloads events by count or time
 * range. The wrapper is kept between runs until a download disposes it, and cancellation is
 * forwarded to it.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Diagnostics;

using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Facade.Connection;
using Studio.Data.Library;
using Studio.Data.Library.Device.Connection;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

using Melrovex.Globalization;
using Studio.Logger;

namespace Studio.Data.Facade.Workers {
    public class ExtractEventsWorker : AbstractExtractWorker {
        #region fields

        #region public enums

        /// <summary>
        /// Extract and EXTRACT_EVENTS have the same value as DownloadFile, so the switch in
        /// OnDoWork treats all three the same.
        /// </summary>
        public enum ExtractEventsAction {
            DownloadFile,
            ReadMetadata,
            Extract = DownloadFile,
            EXTRACT_EVENTS = DownloadFile
        }
        #endregion

        private ExtractEventsAction mAction;
        private int mEventsCount;
        private DateTime mLatestEventDate;
        private DateTime mOldestEventDate;
        private int mNumberOfEventsToExtract;
        private bool mStartWithLatest;
        private DateTime mExtractFrom;
        private DateTime mExtractTo;
        private bool mInitialized;
        private IFileFolderProxy mFolderProxy;
        private EventsFile mFile;
        #endregion

        #region public properties
        public ExtractEventsAction Action{
            get { return this.mAction; }
            set { this.mAction = value; }
        }

        public int EventsCount {
            get { return mEventsCount; }
        }

        public DateTime LatestEventDate {
            get { return mLatestEventDate; }
        }

        public DateTime OldestEventDate {
            get { return mOldestEventDate; }
        }

        #endregion

        #region public methods

        /// <summary>
        /// A positive numberOfEvents selects a count-based download, and startWithLatest picks the
        /// end to count from. Otherwise, a from-to range with different ends is used. The
        /// constructor sets count 0 and equal from and to times, which gives neither a count nor a
        /// range.
        /// </summary>
        public void SetExtractParameters(int numberOfEvents, bool startWithLatest, DateTime extractFrom, DateTime extractTo){
            this.mNumberOfEventsToExtract = numberOfEvents;
            this.mStartWithLatest = startWithLatest;
            this.mExtractFrom = extractFrom;
            this.mExtractTo = extractTo;
        }

        #endregion
        #region constructors
        public ExtractEventsWorker(string resultPath, IDataFacade facade, IFileFolderProxy folderProxy, ExtractEventsAction action)
            : base(resultPath, facade) {
                this.mFolderProxy = folderProxy;
                this.mAction = action;
                this.mInitialized = false;
                DateTime now = DateTime.Now;
                this.SetExtractParameters(0, true, now, now);
                this.InitErrorListWrapper(this.mFolderProxy, AErrorListWrapper.ErrorListSource.ErrorListServices);
        }

        #endregion

        #region protected properties

        protected DataDevice Device { get; set; }
        #endregion

        #region protected methods

        /// <summary>
        /// Succeeded is set to false before initialization, so every early return counts as a
        /// failure. Only ReadMetaData, ExtractEventFile or the support check set it again.
        /// </summary>
        protected override void OnDoWork(DoWorkEventArgs e) {
            base.OnDoWork(e);

            this.Succeeded = false;

            if(!this.Initialize()) {
                return;
            }

            switch(this.mAction) {
                case ExtractEventsAction.DownloadFile:
                    this.ExtractEventFile();
                    break;
                case ExtractEventsAction.ReadMetadata:
                    this.ReadMetaData();
                    break;
            }
        }

        protected bool Initialize() {
            // After the first successful run the device, proxy and file are reused, and only the
            // link is tested again. ExtractEventFile disposes and clears mFile, so a later run
            // then initializes again.
            if(this.mInitialized && this.mFile != null) {
                return this.TestConnection();
            }

            if(!this.SetupDeviceAndConnectionProxy()) {
                return false;
            }

            if(!this.SetupAndCallTestConnection()) {
                return false;
            }

            this.ChangeMessage(String.Format("{0}...", LanguageResources.GetString("Initialization")));

            this.mFile = this.CreateEventFile();

            if(this.mFile == null) {
                return false;
            }

            // The model id must be set on the file before the support check, since IsFileSupported
            // runs on this same wrapper.
            this.mFile.ModelID = Device.ModelIdAsInt32;

            this.ChangeMessage(String.Format("{0}...", LanguageResources.GetString("CheckingSupport")));
            // A failed support check leaves mFile set but mInitialized false, so the next run goes
            // through the full setup again.
            if(!this.CheckEventsFileSupport()) {
                this.ChangeMessage(LanguageResources.GetString("ThisDeviceDoesNotSupportEvents") + ".");
                return false;
            }

            this.mInitialized = true;

            return true;
        }

        private void ReadMetaData() {
            string LatestEventDate = string.Empty;
            string OldestEventDate = string.Empty;

            try
            {
                // The count is written straight into mEventsCount by reference. The two timestamps
                // come back as strings and are parsed below.
                int result = this.mFile.ReadEventsCountAndBorderTimestamps(ref this.mEventsCount, ref LatestEventDate, ref OldestEventDate);

                //# workaround for iec103 no events on payload
                if (result == (int)ReturnValue.NOTHING_TO_UPLOAD)
                {
                    mEventsCount = -1; //we do not know the exact amount of events at this point
                }

                System.Diagnostics.Trace.WriteLine(String.Format("ReadEventsCountAndBorderTimestamps returned {0}", result));

                // A timestamp that fails to parse throws, and the handler below logs the
                // exception.
                this.mLatestEventDate = this.ParseDateEventDate(LatestEventDate);
                this.mOldestEventDate = this.ParseDateEventDate(OldestEventDate);
                this.Succeeded = true;
            }
            catch(Exception exception)
            {

                EventLogger.Instance.WriteException(exception);
                // Succeeded is never set true on this path. A failed metadata read is reported
                // as a failure.
                this.Succeeded = false;
            }

        }

        /// <summary>
        /// This removes the last occurrence of " st" and turns commas into dots before parsing with
        /// the application culture. For example, "12:30:45,123 st" becomes "12:30:45.123".
        /// </summary>
        private DateTime ParseDateEventDate(String inputDate) {
            string searchString = " st";
            if(inputDate.Contains(searchString)){
                inputDate = inputDate.Remove(inputDate.LastIndexOf(searchString), searchString.Length);
            }

            inputDate = inputDate.Replace(',', '.');
            return DateTime.Parse(inputDate, LanguageResources.CultureInformation);
        }

        private void ExtractEventFile() {
            this.ChangeMessage(String.Format("{0}: {1}", LanguageResources.GetString("File"), this.mFile.FileName));

            int result = 0;

            try {
                string message = String.Format("{0}...", LanguageResources.GetString("ExtractingEventsFromDevice"));

                // The message follows the same priority as the download parameters. A positive
                // count comes first, then a from-to range with different ends, and otherwise the
                // generic text is kept.
                if (this.mNumberOfEventsToExtract > 0) {
                    message = this.mStartWithLatest ? String.Format("{0} ({1}: {2})", LanguageResources.GetString("ExtractingLatestEvents"), LanguageResources.GetString("Count"), this.mNumberOfEventsToExtract) : String.Format("{0} ({1}: {2})", LanguageResources.GetString("ExtractingOldestEvents"), LanguageResources.GetString("Count"), this.mNumberOfEventsToExtract);
                }
                else if (!this.mExtractFrom.Equals(this.mExtractTo)){
                    message = String.Format("{0}: {1} - {2}", LanguageResources.GetString("ExtractingEventsFromTimePeriod"), this.mExtractFrom.ToString("yyyy/MM/dd HH:mm:ss.fff"), this.mExtractTo.ToString("yyyy/MM/dd HH:mm:ss.fff"));
                }

                this.ChangeMessage(message);

                this.mFile.ProgressChanged += this.OnFileProgressChanged;
                result = this.mFile.DownloadEvents(this.mNumberOfEventsToExtract, this.mStartWithLatest, this.mExtractFrom, this.mExtractTo);

                if(result == (int)ReturnValue.NOTHING_TO_UPLOAD) {
                    this.ChangeMessage(String.Format("{0}.", LanguageResources.GetString("ThereAreNoEventsToBeExtracted")));
                    this.StatusErrorId = "ThereAreNoEventsToBeExtracted";
                }

                Trace.WriteLine(String.Format("DownloadEvents returned {0}", result));
                // Only NOTHING_TO_UPLOAD, FILE_EMPTY and CANCEL count as failure. Any other return
                // code leaves Succeeded true.
                this.Succeeded = result != (int)ReturnValue.NOTHING_TO_UPLOAD && result != (int)ReturnValue.FILE_EMPTY && result != (int)ReturnValue.CANCEL;

            } catch(Exception exception) {
                EventLogger.Instance.WriteException(exception);

                this.Succeeded = false;
            }

            // The file is added to the results whenever it exists on disk, even after a failed or
            // interrupted download.
            if(System.IO.File.Exists(Path.Combine(this.mFile.FilePath, this.mFile.FileName))) {
                DataFile file = new DataFile(-1, this.mFile.FileName, this.mFolderProxy.Data);
                this.mResultElements.Add(file);
            }

            // The wrapper is disposed and cleared after every download. Because of this,
            // Initialize builds a new one on the next run.
            this.mFile.Dispose();
            this.mFile = null;

            /// <remarks>
            /// An exception in netcom, or modem or an error with net/serial port can leave the connection in use, and there is no way to catch all. That is why present call is here so the connection is restricted from further usages whenever any operation with it ends.
            /// </remarks>
            RestrictedConnectionsManager.Instance.ModemConn.HangUpButAsk(this.ConnectionProxy);
        }

        /// <summary>
        /// The driver's support value is converted to a bool, and it is also stored in Succeeded.
        /// An exception counts as unsupported.
        /// </summary>
        private bool CheckEventsFileSupport() {
            try {
                this.Succeeded = Convert.ToBoolean(this.mFile.IsFileSupported());
            } catch(Exception exception) {
                EventLogger.Instance.WriteException(exception);

                this.Succeeded = false;
            }

            return this.Succeeded;
        }

        /// <summary>
        /// This names the file after the current time plus the first ';'-separated extension of the
        /// folder, with '*' removed. For example, "*.evt;*.txt" gives ".evt". It returns null if
        /// there is no result path, no extension, or the combined path is longer than
        /// FileUtilities.MAX_FILE_PATH.
        /// </summary>
        private EventsFile CreateEventFile() {
            if(String.IsNullOrEmpty(this.ResultPath)) {
                return null;
            }

            string[] extensions = this.mFolderProxy.Extensions.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);

            if(extensions == null || extensions.Length == 0){
                return null;
            }

            string fileName = DateTime.Now.ToString("yyyy-MM-dd HH.mm.ss") + extensions[0].Replace("*", String.Empty);
            string path = Path.Combine(this.mFolderProxy.Path, fileName);

            if(Path.Combine(path, fileName).Length > FileUtilities.MAX_FILE_PATH) {
                ChangeMessage(LanguageResources.GetString("OperationFail"));
                ChangeMessage(LanguageResources.GetString("PathIsTooLong"));
                return null;
            }
            // The cast throws if the driver returns a wrapper that is not an EventsFile. The
            // created wrapper is stored in mFile as well as returned.
            this.mFile =
                (EventsFile)this.DataFacade.Drivers.GetManager(this.Device.ProtocolType).GetFileWrapper(
                    path,
                    this.Device,
                    (FileFolderEnum)this.mFolderProxy.TypedData.FolderTypeId,
                    false);

            return this.mFile;
        }

        /// <summary>
        /// Device and ConnectionProxy are assigned only when both were resolved, so a partial
        /// lookup leaves the previous values in place.
        /// </summary>
        private bool SetupDeviceAndConnectionProxy() {
            DataDevice device;
            IConnectionProxy connectionProxy;

            this.GetDeviceAndConnectionProxy(this.mFolderProxy, out device, out connectionProxy);

            if(device == null || connectionProxy == null) {
                return false;
            }

            this.Device = device;
            this.ConnectionProxy = connectionProxy;
            return true;
        }

        /// <summary>
        /// The connection test is logged only when it fails.
        /// </summary>
        private bool SetupAndCallTestConnection() {
            if(this.ConnectionProxy == null) {
                return false;
            }

            bool isConnectionAvailable = this.TestConnection();
            if(!isConnectionAvailable) {
                this.LogTestConnection(this.ConnectionProxy, isConnectionAvailable);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Cancellation is passed to the events file, if one exists. The base handler runs from the
        /// finally block, even if forwarding throws.
        /// </summary>
        protected override void OnRunWorkerCanceled() {
            try {
                if(this.mFile != null) {
                    this.mFile.ActionCanceled(this, EventArgs.Empty);
                }
            } finally {
                base.OnRunWorkerCanceled();
            }
        }

        /// <summary>
        /// This turns the file's progress into a percentage. For example, 50 of 200 reports 25.
        /// Reports are dropped once the worker is no longer busy.
        /// </summary>
        private void OnFileProgressChanged(object sender, AProgressMonitorEventArgs arg) {
            if(IsBusy)
            {
                ReportProgress(arg.ProgressCurrent * 100 / arg.ProgressMax);
            }
        }

        #endregion
    }
}
