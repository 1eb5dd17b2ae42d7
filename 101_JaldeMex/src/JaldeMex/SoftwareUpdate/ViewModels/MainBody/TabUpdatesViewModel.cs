using System;
using System.Collections.Generic;
using System.IO;
using JaldeMex.SoftwareUpdate.ViewModels.TabUpdates;

namespace JaldeMex.SoftwareUpdate.ViewModels.MainBody
{
    /// <summary>
    /// The updates tab of the main window: the available updates and their downloads.
    /// </summary>
    public sealed class TabUpdatesViewModel : SettingsBase
    {
        private static TabUpdatesViewModel instance;
        private bool implicitDownloads;

        /// <summary>
        /// Problem text: the download folder's drive is not there.
        /// </summary>
        public static string DiskUnavailableText => LocalizedText.DiskUnavailable;

        /// <summary>
        /// Problem text: the drive reports a free space that cannot be right.
        /// </summary>
        public static string NotPlausibleFreeSpaceText => LocalizedText.NotPlausibleFreeSpace;

        private TabUpdatesViewModel()
        {
        }

        public static TabUpdatesViewModel GetInstance()
        {
            return instance ?? (instance = new TabUpdatesViewModel());
        }

        public UpdatesAvailableViewModel UpdatesAvailable { get; } = new UpdatesAvailableViewModel();

        /// <summary>
        /// The user chose to download although the free space looks wrong (for one download pass).
        /// </summary>
        public bool StartDownloadAnyway { get; set; }

        public DialogType DialogTypeForUnitTest { get; set; }

        /// <summary>
        /// True when the download folder's drive is there and has at least bytesNeeded free.
        /// </summary>
        public bool HasEnoughFreeSpace(long bytesNeeded)
        {
            DriveInfo drive = DownloadDrive();
            return drive != null && drive.IsReady && drive.AvailableFreeSpace >= bytesNeeded;
        }

        /// <summary>
        /// True when the drive's free space cannot be right: more free than its size, or no size.
        /// </summary>
        public bool IsFreeSpaceImplausible(long bytesNeeded)
        {
            DriveInfo drive = DownloadDrive();
            return drive == null || !drive.IsReady || drive.TotalSize <= 0 || drive.AvailableFreeSpace > drive.TotalSize;
        }

        /// <summary>
        /// True while the running downloads were started without the user (automatic downloads).
        /// </summary>
        public bool AreDownloadsImplicit()
        {
            return implicitDownloads;
        }

        /// <summary>
        /// Queues the updates and starts downloading them.
        /// </summary>
        public void StartDownloads(IEnumerable<UpdateViewModel> updates, bool implicitDownload)
        {
            implicitDownloads = implicitDownload;
            DownloadManager.EnqueueUpdates(updates);
            DownloadManager.StartDownloads();
        }

        private static DriveInfo DownloadDrive()
        {
            try
            {
                DirectoryInfo folder = new DownloadSettings().DownloadLocation;
                folder.Create();
                return new DriveInfo(folder.FullName);
            }
            catch (Exception ex)
            {
                Global.Log.Error("Download folder not usable", ex);
                return null;
            }
        }
    }
}
