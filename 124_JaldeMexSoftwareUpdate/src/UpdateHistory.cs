/*
 * Per-update state for XmlSerializer: the Id, the flags, the counters, the dates and the download
 * progress are written as XML attributes, and LastSuccessfulDownloadPath as a child element.
 */
using System;
using System.Xml.Serialization;
using SesuContracts;

namespace JaldeMex.SoftwareUpdate
{
    public class UpdateHistory    
    {
        [XmlAttribute]
        public string Id;

        [XmlAttribute]
        public bool IsNew;

        [XmlAttribute]
        public bool IsHidden;

        [XmlAttribute]
        public bool IsPaused;

        [XmlAttribute]
        public bool IsCancelledOrPausedByUser;

        [XmlAttribute]
        public int NumberNotFetchedDuringChecks;

        [XmlAttribute]
        public int NumberImplicitDownloadErrors;

        [XmlAttribute]
        public DateTime ImplicitDownloadErrorLevel1LastReached;

        [XmlAttribute]
        public DateTime FirstDetected;

        /// <summary>
        /// ForcedUpdateHelper treats exactly 100 together with a non-empty
        /// LastSuccessfulDownloadPath as a finished download.
        /// </summary>
        [XmlAttribute]
        public int DownloadProgress;    // percent 0-100

        /// <summary>
        /// Starts as an empty string rather than null.
        /// </summary>
        [XmlElement]
        public string LastSuccessfulDownloadPath = string.Empty;

        [XmlAttribute]
        public long BytesDownloaded;

        /// <summary>
        /// XmlSerializer needs a public parameterless constructor to create instances while
        /// reading.
        /// </summary>
        public UpdateHistory()
        {
        }

    }
}
