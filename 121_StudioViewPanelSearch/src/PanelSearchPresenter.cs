/*
 * Runs a case-insensitive substring search over the data facade on a BackgroundWorker and streams
 * matches to the view. StartSearch clears the view and starts the worker. DoSearch walks each
 * top-level data storage, and SearchRecurent descends its element tree, inserting every element
 * whose name or description contains the text. The flags mSearchComplite and mSearchRestart,
 * guarded by classLock, turn a StartSearch during a running search into cancel-then-restart:
 * SearchCompleted sees the restart flag and launches a fresh run instead of ending.
 */
namespace Studio.View.Panel.Search
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;

    using Data.Facade;
    using Data.Model;
    using Data.Library;
    using Data.Model.Configuration;
    using View.Library;

    public class PanelSearchPresenter : GenericPresenter<IPanelSearchView>
    {
        // Delegate to represent a callback when a search result entry has been found
        public delegate void DelegatePobjectPobjectRvoid(Object entry, Object storage);

        /// <summary>
        /// Lock shared by search control and result insertion; as a Type object it is the same for
        /// every presenter instance.
        /// </summary>
        readonly Object classLock = typeof (PanelSearchPresenter);

        #region internal attributes
        private bool mSearchComplite = true;
        private bool mSearchRestart;
        private string mSearchString;
        private string mLowerSearchString;

        private BackgroundWorker mBackWorker;
        #endregion

        #region Constructor

        public PanelSearchPresenter(IPanelSearchView view) : base(view)
        {
            mBackWorker = new BackgroundWorker();
            mBackWorker.DoWork += DoSearch;
            mBackWorker.RunWorkerCompleted += SearchCompleted;
            mBackWorker.WorkerReportsProgress = false;
            mBackWorker.WorkerSupportsCancellation = true;
        }

        #endregion

        #region Properties

        public string SearchString
        {
            set
            {
                mSearchString = value;
                if (string.IsNullOrEmpty(mSearchString))
                {
                    // Contains with an empty string is true, so an empty search matches every
                    // element.
                    mLowerSearchString = string.Empty;
                }
                else
                {
                    // Lowered once here with the invariant culture, the same way each name and
                    // description is lowered, so 'Foo' becomes 'foo' and matches 'MyFOOBar'.
                    mLowerSearchString =
                        mSearchString.ToLower(CultureInfo.InvariantCulture);
                }
            }
            get { return mSearchString; }
        }

        #region Search management

        // Start search, or cancel the running one and restart it
        public void StartSearch()
        {
            lock (classLock)
            {
                if (!mSearchComplite)
                {
                    // The flag survives the cancel; SearchCompleted reads it and restarts with the
                    // current SearchString.
                    mSearchRestart = true;
                    CancelSearch();
                    return;
                }

                mSearchComplite = false;
                ViewInstance.BeginSearch();
                ViewInstance.ClearResults();
                mBackWorker.RunWorkerAsync();
            }
        }

        private void SearchCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            lock (classLock)
            {
                // The worker is no longer busy when this handler runs, so it can be restarted
                // here; the view is cleared again to drop results from the cancelled run.
                if (mSearchRestart)
                {
                    ViewInstance.BeginSearch();
                    ViewInstance.ClearResults();
                    mBackWorker.RunWorkerAsync();
                    mSearchRestart = false;
                }
                else
                {
                    ViewInstance.EndSearch();
                    mSearchComplite = true;
                }
            }
        }

        public void CancelSearch()
        {
            // Only requests cancellation; DoSearch and SearchRecurent poll CancellationPending and
            // stop at their next check, and an InvalidOperationException from CancelAsync is
            // ignored.
            try
            {
                // Cancel the asynchronous operation.
                mBackWorker.CancelAsync();
            }
            catch (InvalidOperationException)
            {
            }
        }

        #endregion

        #region Seach on DataFacade

        // Parse data
        private void DoSearch(object sender, DoWorkEventArgs e)
        {
            foreach (IElement dataStorage in DataFacade.MainContainer.Container.Elements)
            {
                if (mBackWorker.CancellationPending)
                {
                    return;
                }
                // The cast yields null for elements that are not DataStorage, and
                // SearchDataStorage skips those.
                SearchDataStorage(dataStorage as DataStorage);
            }
        }

        // Intiate search in data storage 
        private IElementProxy mActiveDataStorageProxy;

        private void SearchDataStorage(DataStorage dataStorage)
        {
            if (dataStorage != null)
            {
                // Each result is reported with this storage proxy, so a storage without a proxy is
                // skipped entirely.
                mActiveDataStorageProxy = DataFacade.Proxies[dataStorage];
                if (mActiveDataStorageProxy == null)
                {
                    return;
                }
                SearchRecurent(dataStorage);
            }
        }

        //Search recursivly in DataFacade element to find entry match content
        //to insert result in entry grid
        private void SearchRecurent(IElement element)
        {
            if (mBackWorker.CancellationPending)
            {
                return;
            }
            IElementProxy elementProxy = DataFacade.Proxies[element];
            if (elementProxy == null)
            {
                return;
            }
            if (elementProxy.Name.ToLower(CultureInfo.InvariantCulture).Contains(mLowerSearchString)
                || elementProxy.Description.ToLower(CultureInfo.InvariantCulture).Contains(mLowerSearchString))
            {
                // InsertResult runs on the worker thread; the lock keeps it from interleaving with
                // the BeginSearch and ClearResults calls made under the same lock.
                lock (classLock)
                {
                    ViewInstance.InsertResult(elementProxy, mActiveDataStorageProxy);
                }
            }
            // Children are visited depth-first after their parent, so a parent's match is inserted
            // before its descendants' matches.
            if (element.Elements != null)
            {
                foreach (IElement childElement in element.Elements.AsReadOnly)
                {
                    SearchRecurent(childElement);
                }
            }
        }

        #endregion

        #endregion
    }
}
