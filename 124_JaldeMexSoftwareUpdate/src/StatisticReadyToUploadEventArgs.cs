/*
 * Event data with counters of cyclic update checks, total and failed, plus the ids of hidden
 * updates; the constructor sets all of them once.
 */
using System;
using System.Collections.Generic;

namespace JaldeMex.SoftwareUpdate
{
    public class StatisticReadyToUploadEventArgs : EventArgs
    {
        private int numCyclicChecksTotal;
        private int numCyclicChecksFailed;
        /// <summary>
        /// The list reference is stored as passed, so later changes to that list by the raiser or a
        /// handler show through HiddenUpdateIds.
        /// </summary>
        private List<string> hiddenUpdateIds;

        /// <summary>
        /// No check ties the failed count to the total or rejects negative values.
        /// </summary>
        public StatisticReadyToUploadEventArgs(int numCyclicChecksTotal, int numCyclicChecksFailed, List<string> hiddenUpdateIds)
        {
            SetNumCyclicChecksTotal(numCyclicChecksTotal);
            SetNumCyclicChecksFailed(numCyclicChecksFailed);
            SetHiddenUpdateIds(hiddenUpdateIds);
        }

        public int NumCyclicChecksTotal
        {
            get
            {
                return numCyclicChecksTotal;
            }
        }

        private void SetNumCyclicChecksTotal(int value)
        {
            numCyclicChecksTotal = value;
        }

        public int NumCyclicChecksFailed
        {
            get
            {
                return numCyclicChecksFailed;
            }
        }

        private void SetNumCyclicChecksFailed(int value)
        {
            numCyclicChecksFailed = value;
        }
        public List<string> HiddenUpdateIds
        {
            get
            {
                return hiddenUpdateIds;
            }
        }

        private void SetHiddenUpdateIds(List<string> value)
        {
            hiddenUpdateIds = value;
        }
    }
}
