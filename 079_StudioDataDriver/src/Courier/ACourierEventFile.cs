/*
 * Events file backed by the native Courier file bridge. Read loads the file into the bridge, and
 * FillEvents then copies each event into m_pEventsCollection. Write saves the events the bridge
 * holds, not the managed list. EventsCollection hands that list out as an IList, so the CSV
 * importer fills it directly. Upload returns -1 and IsOpened returns false.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using Studio.Data.Driver.File;

namespace Studio.Data.Driver.Courier
{
    public class ACourierEventFile : EventsFile
    {
        #region public interface

        /// <summary>
        /// Created in the constructor, so Clear's null check matters only if construction fails
        /// before this assignment.
        /// </summary>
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
            // Both dates are the same current time.
            DateTime fromDate = DateTime.Now;
            DateTime toDate = DateTime.Now;
            return DownloadEvents(0, true, fromDate, toDate);
        }

        /// <summary>
        /// Loads the events file through the settings bridge and lists its events.
        /// </summary>
        public override unsafe int Read()
        {
            int iResult;
            fixed (char* pFileName = FullFileName)
            fixed (int* pProgress = &m_iProgress)
            fixed (int* pCancel = &m_iCancel)
            {
                iResult = ACourierFileDll.CFWLoadEvents(pFileName, pProgress, pCancel);
            }
            // On failure, -1 is returned and the managed list keeps its previous events.
            if (iResult != 0)
            {
                return -1;
            }
            FillEvents();
            return 0;
        }

        /// <summary>
        /// Saves the events the bridge holds to the file.
        /// </summary>
        public override unsafe int Write()
        {
            fixed (char* pFileName = FullFileName)
            fixed (int* pProgress = &m_iProgress)
            {
                // No cancel pointer is passed to this call, unlike Read.
                return ACourierFileDll.CFWSaveEvents(pFileName, pProgress) == 0 ? 0 : -1;
            }
        }

        /// <summary>
        /// Replaces the list with the events the bridge holds, in its order. The string types
        /// 0 to 6 are type, time stamp, details, header text, model, plant reference and system
        /// description.
        /// </summary>
        private unsafe void FillEvents()
        {
            // The list is cleared before the count is taken, so it ends up holding only the
            // bridge's current events.
            Clear();
            int count = ACourierFileDll.CFWGetEventsCount();
            char*[] strings = new char*[7];
            for (int i = 0; i < count; i++)
            {
                // The bridge steps a cursor per event; a negative result stops the loop before
                // count is reached.
                if (ACourierFileDll.CFWGetEventNext() < 0)
                {
                    break;
                }
                for (int s = 0; s < strings.Length; s++)
                {
                    // Each text gets its own buffer, sized from its length plus a terminator; a
                    // negative length is clamped to 0. A length of 40 gives 41 chars, or 82 bytes.
                    int length = Math.Max(ACourierFileDll.CFWGetEventStrLen(s), 0);
                    strings[s] = (char*)ACourierDll.CourierMemAlloc((uint)sizeof(char) * ((uint)length + 1));
                    // The leading terminator makes a text empty if the bridge does not write into
                    // it.
                    strings[s][0] = '\0';
                }
                int address, column, row, extendedId, extensionType;
                long unixTime;
                int iResult = ACourierFileDll.CFWGetEvent(&address, &column, &row, &extendedId, &extensionType,
                    strings[0], strings[1], strings[2], strings[3], strings[4], strings[5], strings[6], &unixTime);
                // An event whose read fails is skipped, but its buffers are still freed below.
                if (iResult == 0)
                {
                    ACourierEvent courierEvent = new ACourierEvent();
                    courierEvent.Address = address;
                    courierEvent.Column = column;
                    courierEvent.Row = row;
                    courierEvent.ExtendedID = extendedId;
                    courierEvent.ExtensionType = extensionType;
                    courierEvent.Type = new string(strings[0]);
                    courierEvent.TimeStamp = new string(strings[1]);
                    courierEvent.Details = new string(strings[2]);
                    courierEvent.HeaderText = new string(strings[3]);
                    courierEvent.Model = new string(strings[4]);
                    courierEvent.PlantReference = new string(strings[5]);
                    courierEvent.SystemDescription = new string(strings[6]);
                    courierEvent.UnixTimeStamp = unixTime;
                    m_pEventsCollection.Add(courierEvent);
                }
                for (int s = 0; s < strings.Length; s++)
                {
                    ACourierDll.CourierMemFree(strings[s]);
                }
            }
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

        public void Clear()
        {
            // Keeps Clear usable from Dispose even when the list was never created.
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
					// The events are dropped from the list before the base is disposed.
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
