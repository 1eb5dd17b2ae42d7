namespace Studio.View.Module.Documents.SettingsDocumentFactories
{
    using Studio.View.Module.Document;
    using Studio.View.Module.Document.PrintDocuments;
    using Studio.View.Module.Document.SettingsDocumentControlEvents;
    using Studio.View.Module.Document.SettingsDocumentMenus;
    using Studio.View.Module.Document.SettingsDocumentTreeListViews;
    using Studio.View.Module.Document.ViewEvents;
    using Studio.View.Module.Documents.SettingsDocumentFormatters;

    /// <summary>
    /// Base class for Settings Document Factory
    /// </summary>
    public abstract class SettingsDocumentFactory
    {
        /// <summary>
        /// Factory Method to create presenter for Settings document
        /// </summary>
        /// <param name="view"></param>
        /// <returns></returns>
        abstract public SettingsDocumentPresenter CreatePresenter(SettingsDocument view);

        /// <summary>
        /// Create formatting data classes
        /// </summary>
        /// <returns></returns>
        abstract public SettingsDocumentFormatter CreateSettingsDocumentFormatter( );

        /// <summary>
        /// Create control events for tree view
        /// </summary>
        /// <param name="presenter"></param>
        /// <param name="settingsDocumentCommonEvents"></param>
        /// <returns></returns>
        protected virtual SettingsDocumentTreeListViewEvents CreateTreeListViewEvents(SettingsDocumentPresenter presenter, SettingsDocumentCommonEvents settingsDocumentCommonEvents)
        {
            return new SettingsDocumentTreeListViewEvents(presenter , settingsDocumentCommonEvents);
        }

        /// <summary>
        /// Create control events for context menu
        /// </summary>
        /// <param name="presenter"></param>
        /// <param name="settingsDocumentCommonEvents"></param>
        /// <returns></returns>
        protected virtual SettingsDocumentContextEvents CreateContextEvents(SettingsDocumentPresenter presenter, SettingsDocumentCommonEvents settingsDocumentCommonEvents)
        {
            return new SettingsDocumentContextEvents(presenter , settingsDocumentCommonEvents);
        }

        /// <summary>
        /// Create control events for tool bar
        /// </summary>
        /// <param name="presenter"></param>
        /// <param name="settingsDocumentCommonEvents"></param>
        /// <returns></returns>
        protected virtual SettingsDocumentToolbarEvents CreateToolbarEvents(SettingsDocumentPresenter presenter, SettingsDocumentCommonEvents settingsDocumentCommonEvents)
        {
            return new SettingsDocumentToolbarEvents(presenter, settingsDocumentCommonEvents);
        }

        /// <summary>
        /// Factory method to create events for settings document
        /// IMPORTANT: this it should be called ONLY once
        /// </summary>
        /// <param name="presenter"></param>
        /// <returns></returns>
        internal SettingsDocumentEvents CreateSettingsDocumentEvents(SettingsDocumentPresenter presenter)
        {
	        // One common-events object is shared by the context menu, toolbar and tree view
	        // events, so all three work on the same state. Calling this again makes a new,
	        // separate set.
	        var commonEvents = new SettingsDocumentCommonEvents(presenter);
            SettingsDocumentContextEvents contextEvents = this.CreateContextEvents(presenter, commonEvents);
            SettingsDocumentToolbarEvents toolbarEvents = this.CreateToolbarEvents(presenter, commonEvents);
            SettingsDocumentTreeListViewEvents treeListViewEvents = this.CreateTreeListViewEvents(presenter, commonEvents);

            return new SettingsDocumentEvents(contextEvents, toolbarEvents, treeListViewEvents);
        }

        /// <summary>
        /// Factory Method to create context Menu
        /// </summary>
        /// <param name="cmParentComponent"></param>
        /// <param name="eventsSource"></param>
        /// <returns></returns>
        virtual public SettingsDocumentContextMenu CreateContextMenu(System.ComponentModel.IContainer cmParentComponent, SettingsDocumentContextEvents eventsSource)
        {
            return new SettingsDocumentContextMenu(cmParentComponent, eventsSource);
        }

        /// <summary>
        /// Creates the tree provider.
        /// </summary>
        /// <returns></returns>
        virtual public SettingsDocumentTreeListView CreateTreeListView()
        {
            return new SettingsDocumentTreeListView( );
        }

        /// <summary>
        /// Creates the print document manager.
        /// </summary>
        /// <returns></returns>
        virtual public PrintDocumentManager CreatePrintDocumentManager()
        {
            return new PrintDocumentManager( );
        }
    }
}
