using System;

namespace TORVATRA.Driver.Drivers
{
    /// <summary>
    /// Start and end of a driver operation. At the start a handler sets Result to stop the run; at the end
    /// Data holds the result (a list, a flag, or the exception of a failed run) and Result tells success.
    /// </summary>
    public class OperationEventArgs : EventArgs
    {
        public OperationEventArgs()
        {
        }

        public OperationEventArgs(object data, bool result)
            : this(data, result, false)
        {
        }

        public OperationEventArgs(object data, bool result, bool cancelled)
        {
            Data = data;
            Result = result;
            Cancelled = cancelled;
        }

        public object Data { get; private set; }

        public bool Result { get; set; }

        public bool Cancelled { get; private set; }
    }
}
