/*
 * Holds boolean flags for busbar protection zones: protection and trip states for two functions,
 * blocked and alarm flags for the check zone, and per-zone flags.
 */
using System;
using System.Windows.Forms;


namespace Syncfusion.Windows.Forms.Diagram.Dynamic_Synoptic
{
    public struct tstZoneStatus
    {
        public Boolean bo87BBProtStatus;
        public Boolean bo50BFProtStatus;
        
        public Boolean bo87BBTripStatus;
        public Boolean bo50BFTripStatus;

        public Boolean boCZBlockedStatus;
        public Boolean boCZAlmStatus;

        /// <summary>
        /// Zones 1 to 4 each get one blocked and one trip flag; a default instance has every flag
        /// false.
        /// </summary>
        public Boolean boZ1BlockedStatus;
        public Boolean boZ2BlockedStatus;
        public Boolean boZ3BlockedStatus;
        public Boolean boZ4BlockedStatus;

        public Boolean boZ1TripStatus;
        public Boolean boZ2TripStatus;
        public Boolean boZ3TripStatus;
        public Boolean boZ4TripStatus;
    }
}
