using Studio.View.Module.Courier.Documents.Settings.Clipboard;
using Studio.View.Module.Courier.Documents.Settings.Factory;
using Studio.View.Module.Courier.Documents.Settings.Model;
using Studio.View.Module.Courier.Documents.Settings.Presenter;
using Studio.View.Module.Courier.Documents.Settings.View;
using Studio.View.Module.Document;
using Studio.View.Module.Document.Editors;
using Studio.View.Module.Document.SettingsDocumentClipboards;
using Studio.View.Module.Document.SettingsDocumentControlEvents;
using Studio.View.Module.Document.SettingsDocumentMenus;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;
using Studio.View.Module.Documents.SettingsDocumentFormatters;
using Studio.View.Module.Documents.SettingsDocumentFactories;

namespace Studio.View.Module.Courier.Documents.Settings.Factory
{
    /// <summary>
    /// Builds the Courier-specific parts of a settings document: tree list view, formatter, context
    /// menu, its events, and the presenter with its model, clipboard and editor.
    /// </summary>
    internal class CourierSettingsDocumentFactory : SettingsDocumentFactory
    {
        /// <summary>
        /// Courier device factory for creating treelistview events.
        /// </summary>
        /// <param name="presenter">The presenter.</param>
        /// <returns><see cref="SettingsDocumentControlEvents.SettingsDocumentTreeListViewEvents"/> instance.</returns>
        protected override SettingsDocumentTreeListViewEvents CreateTreeListViewEvents(SettingsDocumentPresenter presenter, SettingsDocumentCommonEvents settingsDocumentCommonEvents)
        {
            // The common events object is passed through so the Courier tree list events share it
            // with the context events built from the same presenter.
            return new CourierSettingsDocumentTreeListViewEvents(presenter, settingsDocumentCommonEvents);
        }

        /// <summary>
        /// Courier device factory for creating context events.
        /// </summary>
        /// <param name="presenter">The presenter.</param>
        /// <param name="settingsDocumentCommonEvents">The settings document common events.</param>
        /// <returns>The <see cref="SettingsDocumentControlEvents.SettingsDocumentContextEvents"/>.</returns>
        protected override SettingsDocumentContextEvents CreateContextEvents(SettingsDocumentPresenter presenter, SettingsDocumentCommonEvents settingsDocumentCommonEvents)
        {
            return new CourierSettingsDocumentContextEvents(presenter, settingsDocumentCommonEvents);
        }

        /// <summary>
        /// Create settings document presenter for Courier.
        /// </summary>
        /// <param name="view">The <see cref="SettingsDocument"/> instance.</param>
        /// <returns>The new <see cref="SettingsDocumentPresenter"/> instance.</returns>
        public override SettingsDocumentPresenter CreatePresenter(SettingsDocument view)
        {
            // The model takes the view's formatter, so the view must have its formatter set before
            // this is called.
            SettingsDocumentModel model = new CourierSettingsDocumentModel(view.Formatter);
            SettingsDocumentClipboard clipboard = new CourierSettingsDocumentClipboard();
            // The editor receives null when the view is not a CourierSettingsDocument, because the
            // "as" cast does not throw.
            SettingsDocumentEditor editor = new CourierSettingsDocumentEditor(view as CourierSettingsDocument);

            // The presenter is handed all three collaborators created above; each call builds new
            // ones, so presenters never share a clipboard or model.
            return new CourierSettingsDocumentPresenter(view, model, clipboard, editor);
        }

        /// <summary>
        /// Create DocumentSettings context menu for Courier.
        /// </summary>
        /// <param name="cmParentComponent">The context menu parent.</param>
        /// <param name="eventsSource">The <see cref="SettingsDocumentContextEvents"/> source.</param>
        /// <returns>The <see cref="SettingsDocumentContextMenu"/> instance.</returns>
        public override SettingsDocumentContextMenu CreateContextMenu(System.ComponentModel.IContainer cmParentComponent, SettingsDocumentContextEvents eventsSource)
        {
            return new CourierSettingsDocumentContextMenu(cmParentComponent, eventsSource);
        }

        /// <summary>
        /// Creates a new instance of <see cref="SettingsDocumentTreeListView"/> for the device.
        /// </summary>
        /// <returns>The <see cref="SettingsDocumentTreeListView"/> instance.</returns>
        public override SettingsDocumentTreeListView CreateTreeListView()
        {
            return new CourierSettingsDocumentTreeListView();
        }

        /// <summary>
        /// Creates a new instance of <see cref="SettingsDocumentFormatter"/> for the device.
        /// </summary>
        /// <returns>The new <see cref="SettingsDocumentFormatter"/> instance.</returns>
        public override SettingsDocumentFormatter CreateSettingsDocumentFormatter()
        {
            return new CourierSettingsDocumentFormatter();
        }
    }
}
