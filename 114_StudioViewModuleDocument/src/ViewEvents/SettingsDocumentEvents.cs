/*
 * Bundles the three event sources of a settings document (context, toolbar and tree list view) so
 * they can be passed around as one object; they are set once in the constructor and only read
 * afterwards through the properties.
 */
using Studio.View.Module.Document.SettingsDocumentControlEvents;
using Studio.View.Module.Document.SettingsDocumentToolbars;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;

namespace Studio.View.Module.Document.ViewEvents
{
    public class SettingsDocumentEvents
    {
        #region Fields (3)

        private SettingsDocumentContextEvents mSettingsDocumentContextEvents;
        private SettingsDocumentToolbarEvents mSettingsDocumentToolbarEvents;
        private SettingsDocumentTreeListViewEvents mSettingsDocumentTreeListViewEvents;

        #endregion Fields

        public SettingsDocumentContextEvents ContextEvents
        {
            get { return mSettingsDocumentContextEvents; }
        }

        public SettingsDocumentToolbarEvents ToolbarEvents
        {
            get { return mSettingsDocumentToolbarEvents; }
        }

        public SettingsDocumentTreeListViewEvents TreeListViewEvents
        {
            get { return mSettingsDocumentTreeListViewEvents; }
        }

        /// <summary>
        /// The arguments are stored as given without checks; each property returns exactly the
        /// object passed here.
        /// </summary>
        public SettingsDocumentEvents(SettingsDocumentContextEvents contextEvents,
            SettingsDocumentToolbarEvents toolbarEvents,
            SettingsDocumentTreeListViewEvents treeListViewEvents)
        {
            mSettingsDocumentContextEvents = contextEvents;
            mSettingsDocumentToolbarEvents = toolbarEvents;
            mSettingsDocumentTreeListViewEvents = treeListViewEvents;
        }

    }
}
