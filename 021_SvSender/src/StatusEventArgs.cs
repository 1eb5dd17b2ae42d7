using System;

namespace SvSender
{
    /// <summary>
    /// Carries the new status after it has changed.
    /// </summary>
    public class StatusEventArgs : EventArgs
    {
        public StatusEventArgs(Status status)
        {
            Status = status;
        }

        public Status Status { get; }
    }
}
