using System;
using System.ComponentModel;

namespace SclMng
{
    /// <summary>
    /// Arguments of SclTransformationEngine.TransformationEngineCreateCompleted.
    /// </summary>
    public class TransformationEngineCreateCompletedEventArgs : AsyncCompletedEventArgs
    {
        public TransformationEngineCreateCompletedEventArgs(Exception error, bool cancelled, object userState)
            : base(error, cancelled, userState)
        {
        }
    }
}
