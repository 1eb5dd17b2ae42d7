using System;
using System.Threading;

namespace Studio.Data.Driver.File
{
    // The rest of AProgressMonitorThread: the constructor and the monitoring loop.
    public partial class AProgressMonitorThread
    {
        //--------------------------------------------------------------------------
        unsafe private AProgressMonitorThread(int* progress, bool percentageProgress)
        {
            mProgress = progress;
            mPercentageProgress = percentageProgress;
        }
        //--------------------------------------------------------------------------
        /// <summary>
        /// Polls the progress value until StopWork is called and raises ProgressChanged on each
        /// change; a percentage has the maximum 100, any other progress has none (-1).
        /// </summary>
        unsafe private void ThreadProc()
        {
            int last = -1;
            while (!mStopWork)
            {
                int current = *mProgress;
                if (current != last)
                {
                    last = current;
                    EventHandler<AProgressMonitorEventArgs> handler = ProgressChanged;
                    if (handler != null)
                    {
                        handler(this, new AProgressMonitorEventArgs(current, mPercentageProgress ? 100 : -1));
                    }
                }
                Thread.Sleep(100);
            }
        }
    }
}
