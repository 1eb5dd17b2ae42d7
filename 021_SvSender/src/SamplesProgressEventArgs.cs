using System;

namespace SvSender
{
    /// <summary>
    /// Carries the value read from the native progress call.
    /// </summary>
    public class SamplesProgressEventArgs : EventArgs
    {
        public SamplesProgressEventArgs(double samplesProgress)
        {
            SamplesProgress = samplesProgress;
        }

        public double SamplesProgress { get; }
    }
}
