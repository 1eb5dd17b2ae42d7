/*
 * Adds cooperative cancellation and progress reporting to named files. ActionCanceled has the
 * EventHandler signature, so it can be subscribed to a cancel event, and it sets a flag.
 * IsProccessCanceled polls that flag and raises ProgressCanceled, and ResetCancel clears it for
 * the next run. Subclasses report progress through RaiseProgressChanged, which shields the caller
 * from exceptions thrown by handlers.
 */
using System;

using System.Diagnostics;

using System.Runtime.InteropServices;

//==============================================================================
// Studio.Data.Driver.File namespace
//==============================================================================
namespace Studio.Data.Driver.File
{
    //==============================================================================
    // AFileProgressed
    //------------------------------------------------------------------------------
    /// <summary>
    ///		The <see cref="T:AFileProgressed"/> class implements the IO file, which
    ///		supports progress of reading/writing.
    /// </summary>
    //==============================================================================
    public abstract class AFileProgressed : AFileNamed
    {
        protected AFileProgressed()
        {
        }

        private void ReleaseResources()
        {
        }

        protected int   m_iCancel;

        [return: MarshalAsAttribute(UnmanagedType.U1)]
        public bool IsProccessCanceled()
        {
            bool bRetVal = false;
            // Any positive value counts as canceled. Each call made while the flag is set raises
            // ProgressCanceled again, so a loop that keeps polling fires the event repeatedly.
            if (m_iCancel > 0)
            {
                Debug.WriteLine(
                    "Studio::Data::Driver::File::AFileProgressed::IsProccessCanceled(): " +
                    "Proccess canceled.");
                EventArgs e = EventArgs.Empty;
                // Copying the delegate first means a handler removed between the null check and
                // the call cannot cause a null invocation.
                EventHandler eh = ProgressCanceled;
                if (eh != null)
                {
                    eh(this, e);
                }
                bRetVal = true;
            }
            return bRetVal;
        }

        protected int Cancel
        {
            set
            {
                m_iCancel = value;
            }
            get
            {
                return m_iCancel;
            }
        }

        /// <summary>
        /// Only sets the flag; cancellation takes effect when IsProccessCanceled is next called.
        /// </summary>
        public virtual void ActionCanceled(Object sender, EventArgs e)
        {
            m_iCancel = 1;
        }

        public event EventHandler ProgressCanceled;

        public void ResetCancel()
        {
            m_iCancel = 0;
        }

        protected int  m_iProgress;

        public void FinishProgress()
        {
            // Sets the stored progress to 100 regardless of its current value.
            m_iProgress = 100;
        }

        /// <summary>
        /// The sender argument is ignored; handlers always receive this object as sender.
        /// </summary>
        protected void RaiseProgressChanged(Object sender, AProgressMonitorEventArgs e)
        {
            try
            {
                EventHandler<AProgressMonitorEventArgs> handler = ProgressChanged;
                if (handler != null)
                    handler(this, e);
            }
            catch (System.Exception ex)
            {
                // A throwing handler is logged and swallowed so it cannot abort the operation that
                // reported progress; handlers after it in the invocation list are not called for
                // that event.
                Debug.WriteLine("Studio::Data::Driver::File::AFileProgressed::RaiseProgressChanged(): " + ex.Message);
                Debug.WriteLine(
                    "Studio::Data::Driver::File::AFileProgressed::RaiseProgressChanged(): " +
                    "ProgressChanged failed.");
            }
        }

        public event EventHandler<AProgressMonitorEventArgs> ProgressChanged;

        #region IDisposable Members
        /// <summary>
        /// Dispose unmanaged resources
        /// 
        /// This Method currently is working from CEmulator
        /// Therefore we have to handle process corrupted state exceptions
        /// </summary>
        /// <param name="disposing"></param>
        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose([MarshalAs(UnmanagedType.U1)]bool disposing)
        {
            if (disposing)
            {
                // The finally block runs base.Dispose(true) even if ReleaseResources throws, so
                // the name and path are always cleared.
                try
                {
                    ReleaseResources();
                }
                finally
                {
                    // always execute base.Dispose 
                    base.Dispose(true);
                }
            }
            else
                base.Dispose(false);
        }
        #endregion                       
    }
}
