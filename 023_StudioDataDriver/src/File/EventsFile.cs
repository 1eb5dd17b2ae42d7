namespace Studio.Data.Driver.File
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Summary description for the abstract Events File Base Class.
    /// </summary>
	public abstract class EventsFile : AFileTyped, IFileEvents
	{
        /// <summary>
        /// Property for the collection of all Events Objects.
        /// </summary>
        public abstract IList EventsCollection { get; }

        /// <summary>
        /// Returns a description of the Driver used for the Event File Access
        /// </summary>
        public abstract string Description { get; }

	    /// <summary>
		/// Constructor
		/// </summary>
		protected EventsFile()
		{
		}

        /// <summary>
        /// A method that determines if the events are supported or not
        /// </summary>
        /// <returns>True if events are supported and false otherwise</returns>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool IsFileSupported()
		{
			// The base class reports every file as supported; drivers override this to refuse a
			// file.
			return true;
		}

        /// <summary>
        /// Method that reads the number of events and their terminal time stamps
        /// </summary>
        /// <param name="eventsCount">The amount of events</param>
        /// <param name="oldestTimestamp">The time stamp of the oldest event</param>
        /// <param name="latestTimestamp">The time stamp of the latest event</param>
        /// <returns>The operation return Status</returns>
        public virtual int ReadEventsCountAndBorderTimestamps(ref int eventsCount, ref string oldestTimestamp, ref string latestTimestamp)
        {
            // The base class leaves the ref arguments untouched and returns 0. The caller keeps
            // whatever values it passed in.
            return 0;
        }

        /// <summary>
        /// Command API to download event file
        /// </summary>
        /// <param name="numberOfEvents">Number of the events to be read</param>
        /// <param name="startWithLatest">Start from the latest event</param>
        /// <param name="dateFrom">Start date </param>
        /// <param name="dateTo">End date</param>
        /// <returns>Operation result</returns>
        public virtual int DownloadEvents(int numberOfEvents, bool startWithLatest, DateTime dateFrom, DateTime dateTo)
        {
            // The base class does nothing and returns 0 for any argument.
            return 0;
        }
	}
}
