/*
 * Handles a context-menu "copy to" command for courier settings documents. From the clicked item
 * it finds the owning tree list view, and with exactly one element selected, calls CopyTo on it
 * with the item's Tag as the copy type, then refreshes the presenter.
 */
using System;
using System.Windows.Forms;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.View.Module.Document.SettingsDocumentControlEvents;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;
using Studio.View.Module.Document.SettingsDocumentWorkers;

namespace Studio.View.Module.Courier.Documents.Settings.View
{
    public class CourierSettingsDocumentContextEvents : SettingsDocumentContextEvents
    {
        #region Constructors

        public CourierSettingsDocumentContextEvents(
            Document.SettingsDocumentPresenter presenter,
            SettingsDocumentCommonEvents settingsDocumentCommonEvents)
            : base(presenter, settingsDocumentCommonEvents)
        {
        }

        #endregion

        #region Event handlers

        public void CopyToItemClicked(object sender, EventArgs e)
        {
            var menuItem = sender as ToolStripMenuItem;
            // The clicked item is a submenu entry, so the tree is looked up from its parent menu
            // item.
            var treeListView = TryExtractTreeListViewControl(menuItem.OwnerItem);
            if (treeListView != null)
            {
                // Tag must hold a boxed int, or the cast fails.
                var copyType = (int)(sender as ToolStripMenuItem).Tag;
                var selectedElements = treeListView.DataSelector.GetSelectedElements();
                // No selection or several selected elements do nothing.
                if (selectedElements.Length == 1)
                {
                    (selectedElements[0] as ACourierSettingsGroup).CopyTo(copyType);
                    // Refreshes so the view shows the data changed by CopyTo.
                    Presenter.RefreshSimple(true);
                }
            }
        }

        #endregion
    }
}
