/*
 * Keeps an observable list of recent projects capped at a fixed limit, trimming the list after any
 * insertion that pushes the count past the limit.
 */
using Lorvenia.MVVM.Models;
using System.Collections.ObjectModel;
using System.Linq;

namespace Lorvenia.MVVM.Collections
{
    public class LimitedRecentProjectCollection : ObservableCollection<RecentProjectModel>
    {
        private readonly int _limitation;

        public LimitedRecentProjectCollection(int limitation)
        {
            _limitation = limitation;
        }

        protected override void InsertItem(int index, RecentProjectModel item)
        {
            base.InsertItem(index, item);

            if (this.Count > _limitation)
            {
                // Ranks items by newest LastOpen first, with ties broken by older DateModified.
                // With a limit of 3 and four items, the lowest-ranked item is removed wherever it
                // sits.
                var itemsToRemove = this.OrderByDescending(x => x.LastOpen).ThenBy(x => x.DateModified).ToList();

                for (int i = _limitation ; i < itemsToRemove.Count; i++)
                {
                    this.Remove(itemsToRemove[i]);
                }
            }
        }
    }
}
