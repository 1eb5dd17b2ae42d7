using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Event file whose events live in an in-memory list; it is filled by download or by CSV
    /// import.
    /// </summary>
    public class ACourierEventFile : EventsFile
    {
        #region public interface

        private List<ACourierEvent> m_pEventsCollection;

        public ACourierEventFile()
        {
            bool InitSucceeded = false;
            
            try {
				m_pEventsCollection = new List<ACourierEvent>();
                InitSucceeded = true;
            } finally {
                if (!InitSucceeded) base.Dispose(true);
            }
        }

        #endregion

        #region AFileEventsCollection implementation of pure virtual functions

        public override int Download()
        {
            // Both dates are now; their effect depends on DownloadEvents with the flag true, which
            // is not decided here.
            DateTime fromDate = DateTime.Now;
            DateTime toDate = DateTime.Now;
            return DownloadEvents(0, true, fromDate, toDate);
        }

        public override int Upload()
        {
            return -1;
        }

        public override void ReleaseDescriptor()
        {
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public override bool IsOpened()
        {
            return false;
        }

        public override IList EventsCollection
        {
            get { return m_pEventsCollection; }
        }

        public override string Description
        {
            get { return String.Empty; }
        }

        /// <summary>
        /// Null check guards a call after a failed constructor, where the list was never created.
        /// </summary>
        public void Clear()
        {
            if (m_pEventsCollection != null) {
                m_pEventsCollection.Clear();
            }
        }
        #endregion

        #region IDispose implementation

		[HandleProcessCorruptedStateExceptions]
		protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool bDisposing)
		{
			if (bDisposing)
			{
				try {
					// Clear runs first, then disposal goes to the list only if it is IDisposable,
					// which List<T> is not; events in it are not disposed one by one.
					Clear();

					//
					// Free list with COL:ACourierEvent
					//
					IDisposable disposable = m_pEventsCollection as IDisposable;
					if(disposable != null) 
					{
						disposable.Dispose();
					}
				} finally {
					base.Dispose(true);
				}
			}
			else
			{
				base.Dispose(false);
			}
		}
        #endregion
    }
}
