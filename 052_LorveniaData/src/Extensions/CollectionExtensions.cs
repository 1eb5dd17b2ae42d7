/*
 * Helpers for ICollectionView that do nothing, or return null, when the view is null. The first
 * and last helpers move the view's current position before they read the current item.
 */
using System.Collections.Generic;
using System.ComponentModel;

namespace Lorvenia.Data.Extensions
{
	public static class CollectionExtensions
	{
		public static void DisableFilterSafe(this ICollectionView view)
		{
			if (view != null)
			{
				view.Filter = null;
			}
		}
		public static void SetFilterSafe(this ICollectionView view, System.Predicate<object> filterFunction)
		{
			// A view that reports CanFilter false keeps its old filter unchanged.
			if (view != null && view.CanFilter)
			{
				view.Filter = filterFunction;
			}
		}
		public static T FirstOrDefault<T>(this ICollectionView view) where T : class
		{
			if (view == null)
			{
				return null;
			}
			else
			{
				// The current item changes as a side effect. An empty view, or an item that is not
				// a T, gives null.
				view.MoveCurrentToFirst();
				return view.CurrentItem as T;
			}
		}
		public static T LastOrDefault<T>(this ICollectionView view) where T : class
		{
			if (view == null)
			{
				return null;
			}
			else
			{
				view.MoveCurrentToLast();
				return view.CurrentItem as T;
			}
		}
	}
}
