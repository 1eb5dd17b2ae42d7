using System;

namespace FennoZa.S1.Studio.DiagnosticTool.Base
{
    /// <summary>
    /// Progress of a run: Value steps done out of Max.
    /// </summary>
    public class ProgressEventArgs : EventArgs
    {
        public ProgressEventArgs(int value, int max)
        {
            Value = value;
            Max = max;
        }

        public int Value { get; private set; }

        public int Max { get; private set; }
    }
}
