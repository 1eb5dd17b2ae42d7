using System.Collections;
using System.Collections.Generic;
using JaldeMex.SoftwareUpdate.ViewModels.TabUpdates;

namespace JaldeMex.SesuUtilities
{
    /// <summary>
    /// The updates waiting for download, in order, without repeats; safe to use from the UI and the
    /// download thread.
    /// </summary>
    public sealed class UpdateQueue : IEnumerable<UpdateViewModel>
    {
        private readonly List<UpdateViewModel> items = new List<UpdateViewModel>();

        public int Count
        {
            get
            {
                lock (items)
                {
                    return items.Count;
                }
            }
        }

        /// <summary>
        /// Adds an update unless it is queued already.
        /// </summary>
        public void Enqueue(UpdateViewModel update)
        {
            lock (items)
            {
                if (!items.Contains(update))
                {
                    items.Add(update);
                }
            }
        }

        public void Enqueue(IEnumerable<UpdateViewModel> updates)
        {
            foreach (UpdateViewModel update in updates)
            {
                Enqueue(update);
            }
        }

        /// <summary>
        /// True while updates are waiting.
        /// </summary>
        public bool HasWaitingUpdates()
        {
            return Count > 0;
        }

        /// <summary>
        /// Takes the first waiting update; null when none is waiting.
        /// </summary>
        public UpdateViewModel Dequeue()
        {
            lock (items)
            {
                if (items.Count == 0)
                {
                    return null;
                }
                UpdateViewModel first = items[0];
                items.RemoveAt(0);
                return first;
            }
        }

        public IEnumerator<UpdateViewModel> GetEnumerator()
        {
            lock (items)
            {
                return new List<UpdateViewModel>(items).GetEnumerator();
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
