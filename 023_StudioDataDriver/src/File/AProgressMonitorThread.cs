/*
 * Builds named background threads that watch an integer progress value through a raw pointer and
 * report it to a subscriber. AProgressMonitorEventArgs carries a current and a maximum value to
 * ProgressChanged handlers. CreateNew and CreateNewExt each create a monitor, attach the given
 * routine to its ProgressChanged event and wrap its ThreadProc in a thread. The thread comes back
 * unstarted, so the caller must call Start on it.
 */
using System;
using System.Threading;

using Studio.Data.Driver.File;

//==============================================================================
// Studio.Data.Driver.File namespace
//==============================================================================
namespace Studio.Data.Driver.File
{
    //==============================================================================
    // AProgressMonitorEventArgs
    //------------------------------------------------------------------------------
    /// <summary>
    ///		The <see cref="T:AProgressMonitorEventArgs"/> class inherited from 
    ///		<see cref="T:System.EventArgs"/> represents a general-purpose
    ///		<see cref="T:AFileProgressed.ProgressChanged"/> event.
    /// </summary>
    //==============================================================================
    public class AProgressMonitorEventArgs : EventArgs
    {
        //--------------------------------------------------------------------------
        private int mProgressCurrent;
        /// <summary>
        /// No check ties the two values: current may exceed max and max may be zero, so a handler
        /// computing a percentage has to guard the division.
        /// </summary>
        private int mProgressMax;
        /// <summary>
        /// Constructs new instance of <see cref="AProgressMonitorEventArgs"/>
        /// using current and maximum progress values
        /// </summary>
        /// <param name="progressCurrent">Current progress value</param>
        /// <param name="progressMax">Maximum progress value</param>
        public AProgressMonitorEventArgs(int progressCurrent, int progressMax)
        {
            // Values are fixed at construction; the getters only read them.
            mProgressCurrent = progressCurrent;
            mProgressMax = progressMax;
        }
        //--------------------------------------------------------------------------
        /// <summary>
        /// Returns maximum progress value
        /// </summary>
        public int ProgressMax
        {
            get
            {
                return mProgressMax;
            }
        }
        //--------------------------------------------------------------------------
        /// <summary>
        /// Returns current progress value
        /// </summary>
        public int ProgressCurrent
        {
            get
            {
                return mProgressCurrent;
            }
        }
    }
    //==============================================================================
    // AProgressMonitorThread
    //------------------------------------------------------------------------------
    /// <summary>
    ///		The <see cref="T:AProgressMonitorThread"/> class implements simple limit
    ///		monitoring thread.
    /// </summary>
    //==============================================================================
    public partial class AProgressMonitorThread
    {
        //--------------------------------------------------------------------------
        unsafe private int*     mProgress           = null;
        private bool            mStopWork           = false;
        private bool            mPercentageProgress = false;
        //--------------------------------------------------------------------------
        unsafe public static Thread CreateNew(string name, int* progress,
            System.EventHandler<
            AProgressMonitorEventArgs> routine)
        {
            // The monitor is reachable only through the thread's delegate, so it lives as long as
            // the thread does, and the caller receives only the Thread.
            AProgressMonitorThread mThread = new AProgressMonitorThread(progress, true);
            // The routine is attached before the thread exists, so no event raised on that thread
            // can precede the subscription.
            mThread.ProgressChanged += routine;
            // progress is a raw pointer, so whatever it addresses must stay valid and unmoved for
            // as long as the monitor may read it.
            Thread thread = new Thread(new ThreadStart(mThread.ThreadProc));
            thread.Name = name;
            // A background thread does not keep the process alive at shutdown.
            thread.IsBackground = true;
            return thread;
        }
        //--------------------------------------------------------------------------
        unsafe public static Thread CreateNewExt(string name, int* progress,
            System.EventHandler<
            AProgressMonitorEventArgs> routine)
        {
            // Identical to CreateNew except that false is passed as the constructor's second
            // argument.
            AProgressMonitorThread mThread = new AProgressMonitorThread(progress, false);
            mThread.ProgressChanged += routine;
            Thread thread = new Thread(new ThreadStart(mThread.ThreadProc));
            thread.Name = name;
            thread.IsBackground = true;
            return thread;
        }
        //--------------------------------------------------------------------------
        /// <summary>
        /// A typed delegate, which assigns the value of the event.
        /// </summary>
        public event EventHandler<AProgressMonitorEventArgs> ProgressChanged;
        public void StopWork()
        {
            // Only sets the flag; it neither waits for the thread nor interrupts it.
            mStopWork = true;
        }
    }
}
