/*
 * Wraps a Windows Forms timer so callers can start, stop and retime a repeating poll and get each
 * tick through OnPollTmrElapsed. The timer starts disabled at 2000 ms, so no tick arrives until
 * StartPollingTimer is called, and subscribers see the inner timer as sender.
 */
using System;
using System.Windows.Forms;

namespace PollTimer
{
    public class classPollTimer
    {
        Timer tmrPollTimer = new Timer();
        public event PollTmrElapsed OnPollTmrElapsed;

        public classPollTimer()
        {

            tmrPollTimer.Enabled = false;
            tmrPollTimer.Interval = 2000; //default to two seconds

            // specify method to associate with timer 'tick' event
            tmrPollTimer.Tick += new EventHandler(tmrPollTimer_Tick);
        }
        private void tmrPollTimer_Tick(object sender, EventArgs e)
        {
            if (OnPollTmrElapsed != null)
            {
                OnPollTmrElapsed(sender, e);
            }
        }

        public void StartPollingTimer()
        {
            tmrPollTimer.Enabled = true;
        }

        public void StopPollingTimer()
        {
            tmrPollTimer.Enabled = false;
        }
        /// <summary>
        /// The interval is in milliseconds, and the Windows Forms timer rejects values below one.
        /// </summary>
        public void SetPollingTimer(int i32TmrInterval)
        {
            tmrPollTimer.Interval = i32TmrInterval;
        }
    }

}
