using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Windows;
using System.Windows.Input;
using JaldeMex.SesuBrick;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabUpdates
{
    /// <summary>
    /// One available update in the updates tab, with its download.
    /// </summary>
    public sealed class UpdateViewModel : SettingsBase
    {
        private long bytesReceived;
        private bool inQueue;
        private Visibility updateVisibility = Visibility.Visible;
        private string errorDescription;

        public UpdateViewModel(ISesuUpdate update)
        {
            UpdateInfo = new List<ISesuUpdate> { update };
        }

        public List<ISesuUpdate> UpdateInfo { get; }

        public long BytesReceived
        {
            get { return bytesReceived; }
            private set { bytesReceived = value; OnPropertyChanged(); }
        }

        public bool InQueue
        {
            get { return inQueue; }
            set { inQueue = value; OnPropertyChanged(); }
        }

        public Visibility UpdateVisibility
        {
            get { return updateVisibility; }
            set { updateVisibility = value; OnPropertyChanged(); }
        }

        public string ErrorDescription
        {
            get { return errorDescription; }
            private set { errorDescription = value; OnPropertyChanged(); }
        }

        public ICommand ShowErrorDescription
        {
            get { return new RelayCommand(() => ErrorDialogs.ShowError(ErrorDescription, UpdateInfo[0].Title), () => !string.IsNullOrEmpty(ErrorDescription)); }
        }

        /// <summary>
        /// File name of a downloaded update.
        /// </summary>
        public static string GetUpdateTargetFileName(string updateId)
        {
            return updateId + ".exe";
        }

        /// <summary>
        /// Takes the update out of the queue; a running download is marked as stopped by the user.
        /// </summary>
        public void RemoveFromQueue()
        {
            InQueue = false;
            if (UpdateInfo[0].IsDownloadBusy)
            {
                UpdateManagerPersistent.MarkDownloadAsCancelledOrPausedByUser(UpdateInfo[0]);
                UpdateManagerPersistent.Save();
            }
        }

        /// <summary>
        /// Downloads the update into the download folder and returns when the download has ended;
        /// a complete download is recorded in the update's history.
        /// </summary>
        public void DownloadUpdate()
        {
            ISesuUpdate update = UpdateInfo[0];
            ErrorDescription = null;
            string path = Path.Combine(new DownloadSettings().DownloadLocation.FullName, update.Id, Path.GetFileName(update.DownloadAddress));
            using (ManualResetEventSlim finished = new ManualResetEventSlim())
            {
                EventHandler<DownloadProgressEventArgs> onProgress = (sender, e) =>
                {
                    if (e.Stage == DownloadStage.DownloadingFile || e.Stage == DownloadStage.DownloadFileCompleted)
                    {
                        BytesReceived = e.CurrentSize;
                    }
                    if (e.Stage == DownloadStage.DownloadFileCompleted)
                    {
                        UpdateManagerPersistent.SetDownloadProgress(update, path, 100, e.CurrentSize, false);
                        UpdateManagerPersistent.ClearDownloadAsCancelledOrPausedByUser(update);
                        UpdateManagerPersistent.Save();
                    }
                    if (e.Stage == DownloadStage.DownloadFinished)
                    {
                        finished.Set();
                    }
                };
                update.DownloadProgress += onProgress;
                StartDownloadResult result = update.StartDownload(path, null, RegistryUtilities.GetProxyDescription(), false);
                if (result == StartDownloadResult.Success)
                {
                    finished.Wait();
                }
                else
                {
                    ErrorDescription = result.ToString();
                }
                update.DownloadProgress -= onProgress;
            }
            if (!string.IsNullOrEmpty(update.ErrorsDuringLastDownload))
            {
                ErrorDescription = update.ErrorsDuringLastDownload;
            }
            InQueue = false;
        }

        /// <summary>
        /// Ends the update's turn in the queue with the given problem.
        /// </summary>
        public void EndWithError(string error)
        {
            ErrorDescription = error;
            InQueue = false;
        }
    }
}
