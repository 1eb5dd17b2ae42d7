using System;
using Studio.View.Module.Document;
using Studio.View.Module.Document.SettingsDocumentControlEvents;
using Studio.View.Module.IEC103.Documents.Settings.Presenter;

namespace Studio.View.Module.IEC103.Documents.Settings.View
{
    /// <summary>
    /// Adds the IEC 103 "Properties" context-menu handler to the shared settings-document context
    /// events.
    /// </summary>
    class IEC103SettingsDocumentContextEvents : SettingsDocumentContextEvents
    {
        /// <summary>
        ///   Создает экземпляр класса <c>IEC103SettingsDocumentContextEvents</c>.
        /// </summary>
        /// <param name="presenter">Презентер документа <c>IEC103SettingsDocumentPresenter</c>.</param>
        /// <param name="settingsDocumentCommonEvents">События контролов документа.</param>
        public IEC103SettingsDocumentContextEvents(
            SettingsDocumentPresenter presenter,
            SettingsDocumentCommonEvents settingsDocumentCommonEvents) 
            : base(presenter, settingsDocumentCommonEvents)
        {
        }

        /// <summary>
        ///   Обработчик события нажатия на пункт контекстного меню 'Свойства' элемента расширения.
        /// </summary>
        /// <param name="sender">Пункт контекстного меню 'Свойства' элемента расширения.</param>
        /// <param name="e">Параметры события.</param>
        public void mElementTSIShowProperties_Click(object sender, EventArgs e)
        {
            var treeListView = TryExtractTreeListViewControl(sender);
            // If the tree view can't be found from the sender, or nothing is selected, the click
            // does nothing.
            if (treeListView != null && treeListView.SelectedNodes.Count > 0)
            {
                // Only the first selected node gets a dialog, even when several nodes are
                // selected.
                var selectedNode = treeListView.SelectedNodes[0];
                (Presenter as IEC103SettingsDocumentPresenter).ShowPropertiesDialog(selectedNode);
            }
        }
    }
}
