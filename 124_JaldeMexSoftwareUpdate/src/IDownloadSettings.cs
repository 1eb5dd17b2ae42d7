namespace JaldeMex.SoftwareUpdate
{
    public interface IDownloadSettings
    {
        /// <summary>
        /// True when updates are downloaded as soon as they are found.
        /// </summary>
        bool IsCheckedAutomaticDownload { get; }
    }
}
