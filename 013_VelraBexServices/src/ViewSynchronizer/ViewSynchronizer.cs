using System;
using System.Collections.Generic;
using System.Linq;

namespace VelraBex.Services.ViewSynchronizer
{
	/// <summary>
	/// Klasa sluzy do synchronizacji widokow, ktore
	/// implementuja interfejs <see cref="ISynchronizedView"/>.
	/// Synchronizuje informacje w przypadku wystapienia zdarzenia w dowolnym 
	/// widoku.
	/// </summary>
	/// <remarks>Klasa implementuje wzorzec projektowy Singleton.</remarks>
	public class ViewSynchronizer
	{
		#region static readony

		private static readonly ViewSynchronizer instance;

		/// <summary>
		/// The static constructor creates the single instance once, before the first access to any
		/// static member.
		/// </summary>
		static ViewSynchronizer()
		{
			instance = new ViewSynchronizer();
		}

		#endregion

		/// <summary>
		/// Lista synchronizowanych widokow dla kazdego synchronizowanego widoku.
		/// Ograniczenie: Zaleznosci miedzy widokami sa ze soba sparowane.
		/// </summary>
		private readonly List<SynchronizedViewsGroup> synchronizedViews = new List<SynchronizedViewsGroup>();

		/// <summary>
		/// Lista widokow docelowych, ktorym nie nadano jeszcze widoku zrodlowego.
		/// </summary>
		private readonly List<PendingSynchronizedViews> pendingSynchronizedViews = new List<PendingSynchronizedViews>();

		/// <summary>
		/// Inicjalizuje obiekt typu <see cref="ViewSynchronizer"/>.
		/// </summary>
		private ViewSynchronizer()
		{
		}

		#region wlasciwosci

		/// <summary>
		/// Zwraca instancje singletonowa tego obiektu.
		/// </summary>
		public static ViewSynchronizer Instance
		{
			get { return instance; }
		}

		#endregion

		#region metody

		/// <summary>
		/// Synchronizuje widoki docelowe.
		/// </summary>
		/// <param name="view">Widok zrodlowy, ktory synchronizuje widoki docelowe.</param>
		/// <param name="synchronizationData">Dane, ktore bedzie przekazywac widok zrodlowy do widokow docelowych.</param>
		public void SynchronizeDestinationViews(ISynchronizedView view, ISynchronizationData synchronizationData)
		{
			// The source is found by reference, and the key is not checked. A view that is a
			// source in no group sends nothing, and a view that is a source in several groups
			// reaches only the first one.
			SynchronizeDestinationViews(synchronizedViews.FirstOrDefault(x => x.SourceView == view), synchronizationData);
		}

		/// <summary>
		/// Synchronizuje widok zrodlowy.
		/// </summary>
		/// <param name="synchronizationKey">Unikalny klucz, ktory identyfikuje grupe synchronizowanych widokow.
		/// <para>Unikalny klucz pozwala na synchronizacje widoku miedzy widokami nie posiadajacymi wspolnego obiektu.</para></param>
		/// <param name="synchronizationData">Dane, ktore bedzie przekazywac widok zrodlowy do widokow docelowych.</param>
		public void SynchronizeSourceView(string synchronizationKey, ISynchronizationData synchronizationData)
		{
			// If no source has joined under this key, nothing is called and the data is not kept
			// for later.
			synchronizedViews.FirstOrDefault(x => x.SynchronizationKey == synchronizationKey)?.SourceView
				.SynchronizeView(synchronizationData);
		}

		/// <summary>
		/// Synchronizuje widoki docelowe.
		/// </summary>
		private static void SynchronizeDestinationViews(SynchronizedViewsGroup synchronizedViewsGroup, ISynchronizationData synchronizationData)
		{
			// A null group means the view is not a source, so the call does nothing.
			if (synchronizedViewsGroup == null)
				return;

			// Receivers are updated in the order they joined the group.
			foreach (var synchronizedView in synchronizedViewsGroup.DestinationViews)
			{
				synchronizedView.SynchronizeView(synchronizationData);
			}
		}

		/// <summary>
		/// Synchronizuje ten widok, danymi z widoku zrodlowego.
		/// </summary>
		/// <param name="view">Widok, ktory ma zostac zsynchronizowany.</param>
		public void SynchronizeFromSourceView(ISynchronizedView view)
		{
			foreach (var synchronizedView in synchronizedViews)
			{
				if (!synchronizedView.DestinationViews.Contains(view))
					continue;
				
				// This runs once for every group that holds the view as a receiver. A view in two
				// groups is synchronized twice, once from each source, in group order.
				view.SynchronizeView(synchronizedView.SourceView.GetSynchronizationData());
			}
		}

		/// <summary>
		/// Usuwa wskazany widok i eliminuje go z synchronizacji.
		/// </summary>
		/// <param name="view">Widok, ktory ma zostac usuniety i wyeliminowany z synchronizacji.</param>
		/// <param name="synchronizationKey">Unikalny klucz, ktory identyfikuje grupe synchronizowanych widokow.
		/// <para>Unikalny klucz pozwala na synchronizacje widoku miedzy widokami nie posiadajacymi wspolnego obiektu.</para></param>
		public void RemoveSynchronizedView(ISynchronizedView view, string synchronizationKey)
		{
			var synchronizedViewGroup = synchronizedViews.FirstOrDefault(x => x.SourceView == view && x.SynchronizationKey == synchronizationKey);

			if (synchronizedViewGroup != null)
			{
				foreach (var destinationView in synchronizedViewGroup.DestinationViews)
				{
					// Each receiver of the removed source goes back to waiting under the same key,
					// so a source that later joins with that key picks them up again.
					pendingSynchronizedViews.Add(new PendingSynchronizedViews(destinationView, synchronizedViewGroup.SynchronizationKey));
				}

				// The group is removed only after its receivers are saved, because they are read
				// from this group.
				synchronizedViews.Remove(synchronizedViewGroup);
			}
			else
			{
				// If the view is not the source under this key, it is treated as a receiver of the
				// first group with that key. Removing a view that is not in the list changes
				// nothing.
				synchronizedViewGroup = synchronizedViews.FirstOrDefault(x => x.SynchronizationKey == synchronizationKey);
				if (synchronizedViewGroup != null)
				{
					synchronizedViewGroup.DestinationViews.Remove(view);
				}
				else
				{
					// With no group for the key, the view can only be a waiting receiver. The
					// first waiting entry for this view is dropped, whatever key it was queued
					// under.
					var pendingSynchronizedView = pendingSynchronizedViews.FirstOrDefault(x => x.View == view);
					if (pendingSynchronizedView != null)
						pendingSynchronizedViews.Remove(pendingSynchronizedView);
				}
			}
		}

		/// <summary>
		/// Dodaje nowy widok zrodlowy.
		/// </summary>
		/// <param name="view">Widok, ktory jest zrodlem synchronizacji.</param>
		/// <param name="synchronizationKey">Unikalny klucz, ktory identyfikuje grupe synchronizowanych widokow.
		/// <para>Unikalny klucz pozwala na synchronizacje widoku miedzy widokami nie posiadajacymi wspolnego obiektu.</para></param>
		public void AddSourceView(ISynchronizedView view, string synchronizationKey)
		{
			// The group must exist before bundling, so that receivers already waiting under this
			// key join it at once.
			synchronizedViews.Add(new SynchronizedViewsGroup(view, synchronizationKey));

			BundleSynchronizedViews(synchronizationKey);
		}

		/// <summary>
		/// Dodaje nowy widok docelowy.
		/// </summary>
		/// <param name="view">Widok, ktory jest odbiorca synchronizacji.</param>
		/// <param name="synchronizationKey">Unikalny klucz, ktory identyfikuje grupe synchronizowanych widokow.
		/// <para>Unikalny klucz pozwala na synchronizacje widoku miedzy widokami nie posiadajacymi wspolnego obiektu.</para></param>
		public void AddDestinationView(ISynchronizedView view, string synchronizationKey)
		{
			// A new receiver is always queued first. If its source already exists, bundling moves
			// it into the group within this same call.
			pendingSynchronizedViews.Add(new PendingSynchronizedViews(view, synchronizationKey));

			BundleSynchronizedViews(synchronizationKey);
		}

		/// <summary>
		/// Spina zbindowane widoki synchronizacji.
		/// </summary>
		/// <param name="synchronizationKey">Unikalny klucz, ktory identyfikuje grupe synchronizowanych widokow.
		/// <para>Unikalny klucz pozwala na synchronizacje widoku miedzy widokami nie posiadajacymi wspolnego obiektu.</para></param>
		private void BundleSynchronizedViews(string synchronizationKey)
		{
			// Receivers always attach to the earliest-added group with this key. AddSourceView
			// does not reject a second source under a key that is already used.
			var synchronizedViewGroup = synchronizedViews.FirstOrDefault(x => x.SynchronizationKey == synchronizationKey);
			// With no source yet, or nothing waiting for this key, receivers stay waiting until a
			// later add call completes the pair.
			if ((synchronizedViewGroup == null) || pendingSynchronizedViews.All(x => x.SynchronizationKey != synchronizationKey))
				return;

			// A copy is iterated because entries are removed from the waiting list inside the
			// loop. Removing while enumerating the list itself would throw
			// InvalidOperationException.
			foreach (var pendingSynchronizedView in
				pendingSynchronizedViews.Where(x => x.SynchronizationKey == synchronizationKey).ToList())
			{
				synchronizedViewGroup.DestinationViews.Add(pendingSynchronizedView.View);
				pendingSynchronizedViews.Remove(pendingSynchronizedView);
			}
		}
		
		#endregion

		#region klasa wewnetrza

		/// <summary>
		/// Opisuje grupe widokow: widok zrodlowy oraz widoki docelowe.
		/// </summary>
		private class SynchronizedViewsGroup
		{
			/// <summary>
			/// Zwraca zrodlowy synchronizowany widok.
			/// </summary>
			public ISynchronizedView SourceView { get; }

			/// <summary>
			/// Zwraca docelowe synchronizowane widoki.
			/// </summary>
			public IList<ISynchronizedView> DestinationViews { get; }

			/// <summary>
			/// Zwraca unikalny klucz identyfikujacy grupe widokow, ktore maja zostac zsynchronizowane.
			/// <para>Unikalny klucz pozwala na synchronizacje widoku miedzy widokami nie posiadajacymi wspolnego obiektu.</para>
			/// </summary>
			public string SynchronizationKey { get; }

			/// <summary>
			/// Inicjalizuje obiekt typu <see cref="SynchronizedViewsGroup"/>.
			/// </summary>
			/// <param name="sourceView">Widok zrodlowy</param>
			/// <param name="synchronizationKey">Unikalny klucz, ktory identyfikuje grupe synchronizowanych widokow.
			/// <para>Unikalny klucz pozwala na synchronizacje widoku miedzy widokami nie posiadajacymi wspolnego obiektu.</para></param>
			public SynchronizedViewsGroup(ISynchronizedView sourceView, string synchronizationKey)
			{
				SourceView = sourceView;
				SynchronizationKey = synchronizationKey;
				// Each group starts with no receivers. They are added only through bundling.
				DestinationViews = new List<ISynchronizedView>();
			}
		}

		/// <summary>
		/// Opisuje widok, ktory ma zostac jeszcze przypisany do grupy synchronizowanego widoku.
		/// </summary>
		private class PendingSynchronizedViews
		{
			/// <summary>
			/// Zwraca widok, ktory ma zostac zsynchronizowany.
			/// </summary>
			public ISynchronizedView View { get; }

			/// <summary>
			/// Zwraca unikalny klucz identyfikujacy grupe widokow, ktore maja zostac zsynchronizowane.
			/// <para>Unikalny klucz pozwala na synchronizacje widoku miedzy widokami nie posiadajacymi wspolnego obiektu.</para>
			/// </summary>
			public string SynchronizationKey { get; }

			/// <summary>
			/// Inicjalizuje obiekt typu <see cref="PendingSynchronizedViews"/>.
			/// </summary>
			/// <param name="view">Widok, ktory ma zostac zsynchronizowany.</param>
			/// <param name="synchronizationKey">Unikalny klucz, ktory identyfikuje grupe synchronizowanych widokow.
			/// <para>Unikalny klucz pozwala na synchronizacje widoku miedzy widokami nie posiadajacymi wspolnego obiektu.</para></param>
			public PendingSynchronizedViews(ISynchronizedView view, string synchronizationKey)
			{
				View = view;
				SynchronizationKey = synchronizationKey;
			}
		}
		#endregion

		#region Klasa pomocnicza z predefiniowanymi kluczami

		/// <summary>
		/// Posiada predefiniowane klucze sychronizacji widokow.
		/// </summary>
		public static class ViewSynchronizationKeys
		{
			#region stale

			/// <summary>
			/// Klucz sychronizacji dla logiki i matrycy wyjsc.
			/// </summary>
			public const string FromLogicIntoMatrix = "FromLogicIntoMatrix";

			/// <summary>
			/// Klucz sychronizacji dla logiki i matrycy wyjsc.
			/// </summary>
			public const string FromOutputMatrixIntoLogic = "FromOutputMatrixIntoLogic";

			#endregion
		}

		#endregion
	}
}
