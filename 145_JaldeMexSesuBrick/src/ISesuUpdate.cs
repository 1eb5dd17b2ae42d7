using System;

namespace JaldeMex.SesuBrick
{
    /// <summary>
    /// One update offered by the update server for an installed product version.
    /// </summary>
    public interface ISesuUpdate
    {
        string Id { get; }
        string Title { get; }
        string ProductCode { get; }
        string ProductName { get; }
        string ProductVersion { get; }
        SeverityType Severity { get; }
        UpdateType UpdateType { get; }
        DateTime AvailabilityDate { get; }
        string AdditionalInstallInstructions { get; }
        Uri AdditionalInfoUri { get; }
        string DownloadAddress { get; }
        long DownloadSize { get; }
        bool IsDownloadBusy { get; }
        string ErrorsDuringLastDownload { get; }
        string LastTriedDownloadPath { get; }

        event EventHandler<DownloadProgressEventArgs> DownloadProgress;

        StartDownloadResult StartDownload(string downloadLocation, string expectedHash, ProxyDescription proxy, bool install);
    }
}
