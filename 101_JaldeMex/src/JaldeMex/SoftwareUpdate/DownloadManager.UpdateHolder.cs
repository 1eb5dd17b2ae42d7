namespace JaldeMex.SoftwareUpdate
{
    public static partial class DownloadManager
    {
        private sealed partial class UpdateHolder
        {
            /// <summary>
            /// Tells the user that the update is no longer downloaded automatically after too many
            /// failed downloads (run on the UI thread).
            /// </summary>
            public void ShowImplicitDownloadStopped()
            {
                ErrorDialogs.ShowError(LocalizedText.ImplicitDownloadStopped + UpdateItem.Title, UpdateItem.ErrorsDuringLastDownload);
            }
        }
    }
}
