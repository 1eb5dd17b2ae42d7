using System;
using System.Diagnostics;

namespace Studio.View.Module.Document.Efficiency
{
    /// <summary>
    /// Stopwatch in SystemDiagnostics
    /// // stopwatch.Start();         Starts the Stopwatch.Stopwatch accumulates time until Stop() is called.
    /// // stopwatch.Stop();          Stops time interval measurement.
    /// // stopwatch.Reset();         Resets current time count to zero.
    /// // stopwatch.Restart();       Resets the current time count to zero and starts the measurement process.
    /// // stopwatch.Elapsed;         Returns the elapsed time via a TimeSpan.
    /// </summary>
    public class MeterWatch
    {
        /// <summary>
        /// The methods below run only when TRACE_PERFORMANCE is defined; otherwise their calls are
        /// removed entirely, arguments included.
        /// </summary>
        private Stopwatch mStopWatch;

        public MeterWatch()
        {
            mStopWatch = new Stopwatch();
        }

        [Conditional("TRACE_PERFORMANCE")]
        public void MeterStartNew(string message)
        {
            // A new stopwatch replaces the old one, so any earlier elapsed time is discarded.
            mStopWatch = Stopwatch.StartNew();
        }

        [Conditional("TRACE_PERFORMANCE")]
        public void MeterStart()
        {
            // Start resumes accumulating time; it does not reset earlier totals.
            mStopWatch.Start();
        }

        [Conditional("TRACE_PERFORMANCE")]
        public void MeterStart(string message)
        {
        }

        [Conditional("TRACE_PERFORMANCE")]
        public void MeterStop(string message)
        {
            mStopWatch.Stop();
        }

        [Conditional("TRACE_PERFORMANCE")]
        public void MeterLog(string message)
        {
            // Logs the elapsed time accumulated so far; a null message is written as empty text.
            Trace.WriteLine(string.Format("{0} Time elepsed: {1}", message ?? string.Empty, mStopWatch.Elapsed.ToString()));
        }
    }
}
