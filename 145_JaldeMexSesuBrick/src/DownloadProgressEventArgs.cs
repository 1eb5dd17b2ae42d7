using System;

namespace JaldeMex.SesuBrick
{
    public class DownloadProgressEventArgs : EventArgs
    {
        public DownloadProgressEventArgs(DownloadStage stage, long currentSize, long totalSize, Exception exc = null)
        {
            Stage = stage;
            CurrentSize = currentSize;
            TotalSize = totalSize;
            Exc = exc;
        }

        public DownloadStage Stage { get; }

        public long CurrentSize { get; }

        public long TotalSize { get; }

        public Exception Exc { get; }
    }
}
