using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Security.Cryptography;
using System.Threading;
using SesuContracts;

namespace JaldeMex.SesuBrick
{
    /// <summary>
    /// An update fetched from the update server, with its download and installation.
    /// </summary>
    public class BaseUpdate : ISesuUpdate
    {
        /// <summary>
        /// How many updates may download at the same time.
        /// </summary>
        public static int MaxDownloadsInParallel = 2;

        private static int downloadsRunning;

        private readonly UpdateDescription description;
        private volatile bool isDownloadBusy;

        public BaseUpdate(UpdateDescription description)
        {
            this.description = description;
        }

        public string Id => description.Id;
        public string Title => description.Title;
        public string ProductCode => description.ProductCode;
        public virtual string ProductName => description.ProductName;
        public string ProductVersion => description.ProductVersion;
        public SeverityType Severity => (SeverityType)Enum.Parse(typeof(SeverityType), description.Severity ?? "Optional", true);
        public UpdateType UpdateType => (UpdateType)Enum.Parse(typeof(UpdateType), description.UpdateType ?? "Update", true);
        public DateTime AvailabilityDate => description.AvailabilityDate;
        public string AdditionalInstallInstructions => description.AdditionalInstallInstructions;
        public Uri AdditionalInfoUri => string.IsNullOrEmpty(description.AdditionalInfoUri) ? null : new Uri(description.AdditionalInfoUri);
        public string DownloadAddress => description.DownloadAddress;
        public long DownloadSize => description.DownloadSize;
        public bool IsDownloadBusy => isDownloadBusy;
        public string ErrorsDuringLastDownload { get; private set; }
        public string LastTriedDownloadPath { get; private set; }

        public event EventHandler<DownloadProgressEventArgs> DownloadProgress;

        /// <summary>
        /// Starts downloading to downloadLocation on a background thread; progress comes through
        /// DownloadProgress. With install set, the downloaded file is run and waited for.
        /// </summary>
        public StartDownloadResult StartDownload(string downloadLocation, string expectedHash, ProxyDescription proxy, bool install)
        {
            if (string.IsNullOrEmpty(downloadLocation))
            {
                return StartDownloadResult.InvalidLocation;
            }
            if (isDownloadBusy)
            {
                return StartDownloadResult.AlreadyDownloading;
            }
            if (Interlocked.Increment(ref downloadsRunning) > MaxDownloadsInParallel)
            {
                Interlocked.Decrement(ref downloadsRunning);
                return StartDownloadResult.TooManyDownloads;
            }

            isDownloadBusy = true;
            ErrorsDuringLastDownload = string.Empty;
            LastTriedDownloadPath = downloadLocation;
            Thread thread = new Thread(() => Download(downloadLocation, expectedHash, proxy, install)) { IsBackground = true };
            thread.Start();
            return StartDownloadResult.Success;
        }

        private void Download(string downloadLocation, string expectedHash, ProxyDescription proxy, bool install)
        {
            bool downloaded = false;
            try
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(downloadLocation)));
                WebRequest request = WebRequest.Create(DownloadAddress);
                if (proxy != null)
                {
                    request.Proxy = proxy.CreateWebProxy();
                }
                using (WebResponse response = request.GetResponse())
                using (Stream source = response.GetResponseStream())
                using (FileStream target = new FileStream(downloadLocation, FileMode.Create))
                {
                    long total = response.ContentLength > 0 ? response.ContentLength : DownloadSize;
                    long current = 0;
                    byte[] buffer = new byte[81920];
                    int read;
                    while ((read = source.Read(buffer, 0, buffer.Length)) > 0)
                    {
                        target.Write(buffer, 0, read);
                        current += read;
                        Raise(new DownloadProgressEventArgs(DownloadStage.DownloadingFile, current, total));
                    }
                }

                if (!string.IsNullOrEmpty(expectedHash))
                {
                    using (SHA256 sha = SHA256.Create())
                    using (FileStream file = File.OpenRead(downloadLocation))
                    {
                        if (!string.Equals(Convert.ToBase64String(sha.ComputeHash(file)), expectedHash, StringComparison.Ordinal))
                        {
                            throw new InvalidDataException("The downloaded file does not match its hash: " + downloadLocation);
                        }
                    }
                }
                downloaded = true;
            }
            catch (Exception ex)
            {
                ErrorsDuringLastDownload = ex.Message;
            }
            finally
            {
                isDownloadBusy = false;
                Interlocked.Decrement(ref downloadsRunning);
            }

            if (!downloaded)
            {
                Raise(new DownloadProgressEventArgs(DownloadStage.DownloadFinished, 0, DownloadSize));
                return;
            }

            long size = new FileInfo(downloadLocation).Length;
            Raise(new DownloadProgressEventArgs(DownloadStage.DownloadFileCompleted, size, size));
            if (!install)
            {
                Raise(new DownloadProgressEventArgs(DownloadStage.DownloadFinished, size, size));
                return;
            }

            Raise(new DownloadProgressEventArgs(DownloadStage.StartInstalling, size, size));
            try
            {
                using (Process installer = Process.Start(new ProcessStartInfo(downloadLocation) { UseShellExecute = true }))
                {
                    installer.WaitForExit();
                    if (installer.ExitCode != 0)
                    {
                        ErrorsDuringLastDownload = "Installation ended with exit code " + installer.ExitCode;
                        Raise(new DownloadProgressEventArgs(DownloadStage.InstallError, size, size));
                        Raise(new DownloadProgressEventArgs(DownloadStage.FinishedInstallingWithError, size, size, new InvalidOperationException(ErrorsDuringLastDownload)));
                        return;
                    }
                }
                Raise(new DownloadProgressEventArgs(DownloadStage.FinishedInstalling, size, size));
            }
            catch (Exception ex)
            {
                ErrorsDuringLastDownload = ex.Message;
                Raise(new DownloadProgressEventArgs(DownloadStage.FinishedInstallingWithError, size, size, ex));
            }
        }

        private void Raise(DownloadProgressEventArgs e)
        {
            DownloadProgress?.Invoke(this, e);
        }
    }
}
