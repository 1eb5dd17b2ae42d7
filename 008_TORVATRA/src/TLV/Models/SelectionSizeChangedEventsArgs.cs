/*
 * Event data holding one long Size value that is fixed at construction.
 */
using System;

namespace TORVATRA.TLV.Models
{
    public class SelectionSizeChangedEventsArgs : EventArgs
    {
        private long size;
        public SelectionSizeChangedEventsArgs(long s)
        {
            this.size = s;
        }

        public long Size
        {
            get { return this.size; }
        }
    }
}
