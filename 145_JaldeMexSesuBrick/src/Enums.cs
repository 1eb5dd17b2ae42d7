namespace JaldeMex.SesuBrick
{
    public enum SeverityType
    {
        Optional,
        Important,
        Critical,
        Mandatory
    }

    public enum UpdateType
    {
        Update,
        Patch,
        SecurityImplementation
    }

    /// <summary>
    /// Which update server to ask.
    /// </summary>
    public enum NotificationServer
    {
        UseConfigurationDetails
    }

    public enum StartDownloadResult
    {
        Success,
        AlreadyDownloading,
        TooManyDownloads,
        InvalidLocation
    }

    public enum DownloadStage
    {
        DownloadingFile,
        DownloadFileCompleted,
        StartInstalling,
        FinishedInstalling,
        FinishedInstallingWithError,
        InstallError,
        DownloadFinished
    }
}
