/*
 * Drives the dialog for a single forced update through a small state machine. LoadForcedUpdate
 * must be called first to set the update and reset the view state. The StartInstall command then
 * runs a BackgroundWorker that starts the download and subscribes to its progress events, which
 * move CurrentState from WorkerStarted through DownloadStarted and InstallStarted back to Idle.
 * Each state change sets the progress bar and animation visibilities and asks WPF to re-query
 * command enablement, and StartInstall and OpenInFolder are enabled only in Idle. Failures are
 * logged and shown in a message box on the application dispatcher, and the persisted last
 * successful download path decides whether Open in folder is offered.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Windows;
using System.Windows.Input;
using App.Resources;
using JaldeMex.SesuBrick;
using JaldeMex.SesuBrick.Logger;

namespace JaldeMex.SoftwareUpdate.ViewModels.TabUpdates
{
    /// <summary>
    ///  Representing the forced update model
    /// </summary>
    public sealed class ForcedUpdateViewModel : SettingsBase
    {
        /// <summary>
        /// Idle is the only state in which StartInstall and OpenInFolder can execute; WorkerStarted
        /// leaves the visibilities as they were.
        /// </summary>
        public enum ForcedUpdateState { Idle, WorkerStarted, DownloadStarted, InstallStarted };


        private ForcedUpdateState state;
        private readonly BackgroundWorker worker;
        private ISesuUpdate forcedUpdate;
        private Visibility progressBarVisibility;
        private int progressBarValue;
        private long bytesReceived;
        private Visibility installationAnimationVisibility;
        private Visibility openInFolderVisibility;
        private Visibility readMoreVisibility;
        /// <summary>
        /// Static, so the progress event count is shared by all instances and never reset between
        /// downloads.
        /// </summary>
        private static int counter = 0;
        private bool downloadFinished = false;
        /// <summary>
        /// Set when InstallError has already shown a message, so a following
        /// FinishedInstallingWithError does not show a second one.
        /// </summary>
        private bool hasStoppedOnError = false;

        /// <summary>
        /// Constructor
        /// </summary>
        public ForcedUpdateViewModel()
        {
            // Setting Idle here runs the default branch, which hides both the progress bar and the
            // installation animation from the start.
            CurrentState = ForcedUpdateState.Idle;
            worker = new BackgroundWorker { WorkerReportsProgress = true };
            worker.DoWork += WorkerOnDoWork;
        }

        /// <summary>
        /// Changes the state of the update.
        /// </summary>
        public ForcedUpdateState CurrentState
        {
            get { return state; }
            private set
            {
                state = value;
                switch (state)
                {
                    case ForcedUpdateState.DownloadStarted:
                        {
                            ProgressBarVisibility = Visibility.Visible;
                            break;
                        }
                    case ForcedUpdateState.InstallStarted:
                        {
                            // disable progress bar, enable the installation animation
                            ProgressBarVisibility = Visibility.Hidden;
                            InstallationAnimationVisibility = Visibility.Visible;
                            break;
                        }
                    case ForcedUpdateState.WorkerStarted:
                        {
                            break;
                        }
                    default:
                        {
                            ProgressBarVisibility = Visibility.Hidden;
                            InstallationAnimationVisibility = Visibility.Hidden;
                            break;
                        }
                }
                // The re-query runs on the application dispatcher because the setter is also
                // called from the worker thread in WorkerOnDoWork.
                if ((Application.Current != null) && (Application.Current.Dispatcher != null))
                {
                    Application.Current.Dispatcher.Invoke(() => CommandManager.InvalidateRequerySuggested());
                }
            }
        }

        public void LoadForcedUpdate(ISesuUpdate updateInfo)
        {
            if (updateInfo == null)
            {
                throw new ArgumentNullException("updateInfo");
            }
            this.ForcedUpdate = updateInfo;
            ProgressBarValue = 0;
            // Read more is offered only when the update carries an AdditionalInfoUri.
            ReadMoreVisibility = ForcedUpdate.AdditionalInfoUri != null
                                                ? Visibility.Visible
                                                : Visibility.Hidden;
            OpenInFolderVisibility = Visibility.Hidden;
            // Open in folder is shown only if a successful download path was persisted for this
            // update and the file still exists there.
            string path = UpdateManagerPersistent.GetLastSuccessfulDownloadPath(this.ForcedUpdate);
            if (path != null)
            {
                if (System.IO.File.Exists(path))
                {
                    OpenInFolderVisibility = Visibility.Visible;
                }
            }
            CurrentState = ForcedUpdateState.Idle;

            // Clears any failure recorded by ShowDownloadErrorMessage for a previously loaded
            // update.
            this.DownloadFailedMessageOccurred = false;
        }

        public ISesuUpdate ForcedUpdate
        {
            get { return forcedUpdate; }
            private set
            {
                forcedUpdate = value;
            }
        }

        /// <summary>
        /// Gets the visibility state of the progress bar. 
        /// </summary>
        public Visibility ProgressBarVisibility
        {
            get { return progressBarVisibility; }
            set
            {
                progressBarVisibility = value;
                OnPropertyChanged();
            }
        }

        public int ProgressBarValue
        {
            get { return progressBarValue; }
            set
            {
                progressBarValue = value;
                OnPropertyChanged();
            }
        }

        public long BytesReceived
        {
            get { return bytesReceived; }
            set
            {
                bytesReceived = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// Animation to rotate the hardware device during installation.
        /// </summary>
        public Visibility InstallationAnimationVisibility
        {
            get { return installationAnimationVisibility; }
            set
            {
                installationAnimationVisibility = value;
                OnPropertyChanged();
            }
        }

        public Visibility OpenInFolderVisibility
        {
            get { return openInFolderVisibility; }
            set
            {
                openInFolderVisibility = value;
                OnPropertyChanged();
            }
        }

        public Visibility ReadMoreVisibility
        {
            get { return readMoreVisibility; }
            set
            {
                readMoreVisibility = value;
                OnPropertyChanged();
            }
        }
        /// <summary>
        /// Denotes the visibility of the remind me later button.
        /// </summary>
        public Visibility RemindMeLaterVisibility
        {
            get
            {
                // Hidden when no update is loaded, and always hidden for mandatory updates.
                Visibility visibility = Visibility.Collapsed;

                if (ForcedUpdate != null)
                {
                    visibility = Visibility.Visible;

                    if (ForcedUpdate.Severity == SeverityType.Mandatory)
                    {
                        visibility = Visibility.Collapsed;
                    }
                    else
                    {
                        double nrOfDaysCriticalUpdateIsAvailable = SettingsViewModel.GetInstance().NotificationSettings.AvailableCriticalUpdatePeriod.TotalDays;

                        // For any other severity the button is hidden only when the configured
                        // period is exactly zero days; for example, a period of 2 days keeps it
                        // visible.
                        if (nrOfDaysCriticalUpdateIsAvailable.Equals(0))
                        {
                            visibility = Visibility.Collapsed;
                        }

                    }
                }

                return visibility;
            }
        }

        public String UpdateTitle
        {
            get
            {
                // Requires a loaded update, since ForcedUpdate is read without a null check; a
                // Critical update gets the localized label and a separator in front of its title.
                if (ForcedUpdate.Severity != SeverityType.Critical)
                {
                    return ForcedUpdate.Title;
                }
                return LocalizedText.CriticalUpdate + StringDecoder.TitleSeparator() + ForcedUpdate.Title;
            }
        }

        public ICommand StartInstall
        {
            get
            {
                // A new command is built on each read; its enablement follows CanStartInstall and
                // is re-queried whenever CurrentState changes.
                return new RelayCommand(() => Install(), () => CanStartInstall());
            }
        }

        public bool CanStartInstall()
        {
            return CurrentState == ForcedUpdateState.Idle;
        }


        private void Install()
        {
            // RunWorkerAsync throws if the worker is still busy, and CanStartInstall stays true
            // until the download has started, so a second start in that time is ignored.
            if (worker.IsBusy)
            {
                return;
            }
            worker.RunWorkerAsync();
        }


        private void WorkerOnDoWork(object sender, DoWorkEventArgs doWorkEventArgs)
        {
            downloadFinished = false;
            hasStoppedOnError = false;

            Global.Log.Info("About to download from: " + ForcedUpdate.DownloadAddress);
            try
            {
                // The file name is derived from the update id and placed inside the configured
                // download folder.
                string targetUpdateFilename = UpdateViewModel.GetUpdateTargetFileName(ForcedUpdate.Id);
                string downloadLocation = Path.Combine(new DownloadSettings().DownloadLocation.FullName, targetUpdateFilename);
                var startResult = ForcedUpdate.StartDownload(
                                          downloadLocation,
                                          null,
                                          RegistryUtilities.GetProxyDescription(),
                                          true);
                if (startResult == StartDownloadResult.Success)
                {
                    // The progress handler is attached only after a successful start, and is
                    // detached on FinishedInstalling, FinishedInstallingWithError or DownloadFinished.
                    CurrentState = ForcedUpdateState.WorkerStarted;
                    // The progress handler is subscribed only after StartDownload has returned
                    // success.
                    ForcedUpdate.DownloadProgress += ForcedOnDownloadProgress;
                }
                else
                {
                    ErrorLogger.Invoke("Download update could not be started, error code:" + startResult.ToString());
                    ShowDownloadErrorMessage("Download could not be started, error code:" + startResult.ToString());
                }
            }
            catch (Exception ex)
            {
                ErrorLogger.Invoke("Exception occured during StartDownload: " + ex.ToString());
                ShowDownloadErrorMessage("Download could not be started, exception has occured:" + ex.Message);
            }
        }

        /// <summary>
        /// Forced update gets the download progress
        /// </summary>
        private void ForcedOnDownloadProgress(object sender, DownloadProgressEventArgs eventArgs)
        {
            counter++;
            // With the shared counter, events 1, 2, 5, 10, 15 and so on are logged during file
            // download, while every event of any other stage is logged.
            if (eventArgs.Stage != DownloadStage.DownloadingFile || counter < 3 || counter % 5 == 0)
            {
                //Log every stage other than downloading, the first download events and every 5th event
                Global.Log.Info("Download Progress event, stage: " + eventArgs.Stage.ToString() + " no:" + counter.ToString());
            }
            
            switch (eventArgs.Stage)
            {
                case DownloadStage.DownloadingFile:
                    {
                        // For example, 2,500,000 of 10,000,000 bytes gives 25.0 and a bar value of
                        // 25; at zero bytes nothing changes, so the state stays WorkerStarted and
                        // the bar remains hidden until the first bytes arrive.
                        var progressInPercent = (double)eventArgs.CurrentSize / (double)eventArgs.TotalSize * 100;
                        if (progressInPercent > 0)
                        {
                            BytesReceived = eventArgs.CurrentSize;
                            ProgressBarValue = (int)progressInPercent;
                            // The switch to DownloadStarted happens once, on the first event with
                            // progress, which is what makes the progress bar visible.
                            if (CurrentState != ForcedUpdateState.DownloadStarted)
                            {
                                CurrentState = ForcedUpdateState.DownloadStarted;
                            }
                        }
                        break;
                    }
                case DownloadStage.DownloadFileCompleted:
                    {
                        ProgressBarValue = 100;
                        // Persists full progress, the path last tried and the byte count, then
                        // saves the store right away.
                        UpdateManagerPersistent.SetDownloadProgress(this.ForcedUpdate, this.ForcedUpdate.LastTriedDownloadPath, ProgressBarValue, BytesReceived, false);
                        UpdateManagerPersistent.Save();
                        break;
                    }
                case DownloadStage.StartInstalling:
                    {
                        // Hides the progress bar and shows the installation animation in place of
                        // it.
                        CurrentState = ForcedUpdateState.InstallStarted;
                        downloadFinished = true;
                        break;
                    }
                case DownloadStage.FinishedInstalling:
                    {
                        // Detaching here stops further events for this download reaching the view
                        // model; the persisted path then decides whether Open in folder appears.
                        ForcedUpdate.DownloadProgress -= ForcedOnDownloadProgress;
                        string path = UpdateManagerPersistent.GetLastSuccessfulDownloadPath(this.ForcedUpdate);
                        if (path != null)
                        {
                            if (System.IO.File.Exists(path))
                            {
                                OpenInFolderVisibility = Visibility.Visible;
                            }
                        }
                        CurrentState = ForcedUpdateState.Idle;
                        break;
                    }
                case DownloadStage.DownloadFinished:
                    {
                        // Returning to Idle re-enables StartInstall and OpenInFolder.
                        ForcedUpdate.DownloadProgress -= ForcedOnDownloadProgress;
                        CurrentState = ForcedUpdateState.Idle;
                        break;
                    }
                case DownloadStage.InstallError:
                    {
                        // Storing an empty path means a later Open in folder finds no file and
                        // restarts the installation if a connection is available.
                        UpdateManagerPersistent.SetLastSuccessfulDownloadPath(this.ForcedUpdate, String.Empty);
                        UpdateManagerPersistent.Save();
                        CurrentState = ForcedUpdateState.Idle;
                        ShowDownloadErrorMessage(ForcedUpdate.ErrorsDuringLastDownload);
                        // The handler stays subscribed here; the flag keeps
                        // FinishedInstallingWithError from reporting this same failure again.
                        hasStoppedOnError = true;
                        break;
                    }
                case DownloadStage.FinishedInstallingWithError:
                    {
                        ForcedUpdate.DownloadProgress -= ForcedOnDownloadProgress;
                        UpdateManagerPersistent.SetLastSuccessfulDownloadPath(this.ForcedUpdate, String.Empty);
                        UpdateManagerPersistent.Save();
                        CurrentState = ForcedUpdateState.Idle;
                        // When no exception is given, or InstallError already reported, no message
                        // is shown; otherwise the collected error text is preferred while Open in
                        // folder is not visible, and the exception is shown in every other case.
                        if (eventArgs.Exc != null)
                        {
                            if (!hasStoppedOnError)
                            {
                                if ((OpenInFolderVisibility != Visibility.Visible) && (!String.IsNullOrEmpty(ForcedUpdate.ErrorsDuringLastDownload)))
                                {
                                    ShowDownloadErrorMessage(ForcedUpdate.ErrorsDuringLastDownload);
                                    break;
                                }
                                ShowDownloadErrorMessage(eventArgs.Exc);
                                break;
                            }
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Shows the text produced by exc.Log(); when no application dispatcher exists nothing is
        /// shown and, unlike the string overload, no failure is recorded.
        /// </summary>
        private void ShowDownloadErrorMessage(Exception exc)
        {
            Action showMessage = () =>
                {
                    var informationWindow = new MessageBox() { Title = Localizer.Localizer.GetString("DownloadFileHeaderError"), Message = exc.Log() };
                    informationWindow.ShowDialog();
                };
            if ((Application.Current != null) && (Application.Current.Dispatcher != null))
            {
                Application.Current.Dispatcher.Invoke(showMessage);
            }
        }

        private void ShowDownloadErrorMessage(string message)
        {
            // The dialog is built inside the action so it is created on the dispatcher thread, as
            // WPF windows require.
            Action showErrorMessage = () =>
            {
                var informationWindow = new MessageBox() { Title = Localizer.Localizer.GetString("DownloadFileHeaderError"), Message = message };
                informationWindow.ShowDialog();
            };
            if ((Application.Current != null) && (Application.Current.Dispatcher != null))
            {
                Application.Current.Dispatcher.Invoke(showErrorMessage);
            }
            else
            {
                // Without an application dispatcher the failure is only recorded in this flag,
                // which LoadForcedUpdate clears again.
                this.DownloadFailedMessageOccurred = true;
            }
        }

        public bool DownloadFailedMessageOccurred { get; private set; }

        public ICommand OpenInFolder
        {
            get
            {
                return new RelayCommand(() => OpenInFolderExecuted(), () => CanOpenInFolder());
            }
        }

        public bool CanOpenInFolder()
        {
            // Shares the Idle condition with CanStartInstall, because a missing file makes this
            // command start the installation.
            return CurrentState == ForcedUpdateState.Idle;
        }

        private void OpenInFolderExecuted()
        {
            string path = UpdateManagerPersistent.GetLastSuccessfulDownloadPath(this.ForcedUpdate);

            // A null or empty path also fails this check, so the update is downloaded again when
            // connected; offline, the button is hidden.
            if (!System.IO.File.Exists(path))
            {
                if (ConnectivityChecker.IsConnected())
                {
                    Install();
                }
                else
                {
                    OpenInFolderVisibility = Visibility.Hidden;
                }
                return;
            }

            string folderPath = System.IO.Path.GetDirectoryName(path);

            // Opens the folder holding the downloaded file through the shell rather than the file
            // itself.
            System.Diagnostics.Process
                .Start(new System.Diagnostics.ProcessStartInfo
                {
                    FileName = folderPath,
                    UseShellExecute = true,
                    Verb = "open"
                });
        }

        public ICommand ReadMore
        {
            get
            {
                return new RelayCommand(() => ReadMoreExecuted());
            }
        }

        private void ReadMoreExecuted()
        {
            try
            {
                // A missing AdditionalInfoUri throws here; that exception is logged, and the error
                // dialog is skipped because the URI is null.
                System.Diagnostics.Process.Start(ForcedUpdate.AdditionalInfoUri.ToString());
            }
            catch (Exception ex)
            {
                Global.Log.Error("Error opening forced update READ MORE url link.", ex);
                if (ForcedUpdate.AdditionalInfoUri != null)
                {
                    ErrorDialogs.ShowError(ex.Message, ForcedUpdate.AdditionalInfoUri.ToString());
                }
            }
        }

        public ICommand RemindMeLater
        {
            get
            {
                return new RelayCommand(() => RemindMeLateryExecuted());
            }
        }

        private void RemindMeLateryExecuted()
        {
            try
            {
                // Reuses the main window's closing handler with a null sender and fresh
                // CancelEventArgs; any exception it throws is logged and swallowed.
                MainWindow.GetInstance().Window_Closing(null, new CancelEventArgs());
            }
            catch (Exception ex)
            {
                Global.Log.Error("Error during closing main window.", ex);
            }
        }
    }
}
