/*
 * Supplies the IEC 103 versions of every part of a settings document: context events, presenter
 * with its model, clipboard and editor, context menu, tree list view, value formatter and print
 * document manager. Each method builds a new object, and the base factory decides when each is
 * called. The parts depend on one another through types, so they should come from this one
 * factory.
 */
using System.ComponentModel;
using Studio.View.Module.Document.Editors;
using Studio.View.Module.Document.PrintDocuments;
using Studio.View.Module.Document.SettingsDocumentClipboards;
using Studio.View.Module.Document.SettingsDocumentControlEvents;
using Studio.View.Module.Document.SettingsDocumentMenus;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;
using Studio.View.Module.Documents.SettingsDocumentFactories;
using Studio.View.Module.Documents.SettingsDocumentFormatters;
using Studio.View.Module.IEC103.Documents;
using Studio.View.Module.IEC103.Documents.Settings;
using Studio.View.Module.IEC103.Documents.Settings.Clipboard;
using Studio.View.Module.IEC103.Documents.Settings.Presenter;
using Studio.View.Module.IEC103.Documents.Settings.View;

namespace Studio.View.Module.Document.SettingsDocumentFactories
{
    public class IEC103SettingsDocumentFactory : SettingsDocumentFactory
    {
        #region Methods

        protected override SettingsDocumentContextEvents CreateContextEvents(SettingsDocumentPresenter presenter, SettingsDocumentCommonEvents settingsDocumentCommonEvents)
        {
            // The IEC 103 context menu casts its events source to
            // IEC103SettingsDocumentContextEvents, so the events must be created here for that
            // menu to work.
            return new IEC103SettingsDocumentContextEvents(presenter, settingsDocumentCommonEvents);
        }

        public override SettingsDocumentPresenter CreatePresenter(SettingsDocument view)
        {
            // The model formats its values with the view's formatter, which for IEC 103 is the one
            // CreateSettingsDocumentFormatter returns.
            SettingsDocumentModel model = new IEC103SettingsDocumentModel(view.Formatter);
            SettingsDocumentClipboard clipboard = new IEC103SettingsDocumentClipboard();
            // The "as" cast yields null when the view is not an IEC103SettingsDocument, so the
            // editor receives no view in that case.
            SettingsDocumentEditor editor = new IEC103SettingsDocumentEditor(view as IEC103SettingsDocument);
            return new IEC103SettingsDocumentPresenter(view, model, clipboard, editor);
        }

        public override SettingsDocumentContextMenu CreateContextMenu(IContainer cmParentComponent, SettingsDocumentContextEvents eventsSource)
        {
            return new IEC103SettingsDocumentContextMenu(cmParentComponent, eventsSource);
        }

        public override SettingsDocumentTreeListView CreateTreeListView()
        {
            return new IEC103SettingsDocumentTreeListView();
        }

        public override SettingsDocumentFormatter CreateSettingsDocumentFormatter()
        {
            return new IEC103SettingsDocumentFormatter();
        }

        public override PrintDocumentManager CreatePrintDocumentManager()
        {
            return new IEC103PrintDocumentManager();
        }

        #endregion
    }
}
