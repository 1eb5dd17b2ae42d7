/*
 * Handles the settings document toolbar: filters, search, reload, save, header visibility, the PSL
 * side panel, and copy/paste. Handlers find the target SettingsDocumentToolbar by walking
 * ToolStrip ownership: an item's Owner, or a drop-down item's OwnerItem and then its Owner, or a
 * Tag that holds the toolbar. From the toolbar they reach its TreeListView or the SettingsDocument
 * that contains it. Document-wide actions call the presenter. Clipboard actions go to the shared
 * SettingsDocumentCommonEvents. The PSL document, once obtained, is cached in a field for the life
 * of this handler object.
 */
using System.Windows.Forms;
using Melrovex.Common;
using Melrovex.TLV.Tree;
using Studio.Data.Library;
using Studio.Settings;
using Studio.View.Module.Document.SettingsDocumentCollections;
using Studio.View.Module.Document.SettingsDocumentToolbars;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;
using Studio.Data.Driver;
using Studio.Data.Security;

namespace Studio.View.Module.Document.SettingsDocumentControlEvents
{
    public class SettingsDocumentToolbarEvents
    {
        private readonly SettingsDocumentPresenter mPresenter;
        private SettingsDocumentCommonEvents mSettingsDocumentCommonEvents;
        /// <summary>
        /// Set on the first successful ShowPSL call and reused afterwards. While GetPSLDocument
        /// returns null, it stays null and the fetch is tried again.
        /// </summary>
        private PSLDocument pslDoc = null;

        public SettingsDocumentToolbarEvents(SettingsDocumentPresenter presenter,
                                             SettingsDocumentCommonEvents settingsDocumentCommonEvents)
        {
            mSettingsDocumentCommonEvents = settingsDocumentCommonEvents;
            mPresenter = presenter;
        }

        /// <summary>
        /// Expects the menu item's Tag to be an IFilter, and the item to sit in a drop-down button
        /// owned by a SettingsDocumentToolbar. If any step fails, nothing changes.
        /// </summary>
        public void OnFilterCheckedChanged(object sender, System.EventArgs e)
        {
            ToolStripMenuItem menuItem = sender as ToolStripMenuItem;
            if (menuItem == null)
            {
                return;
            }

            IFilter filter = menuItem.Tag as IFilter;
            if (filter == null)
            {
                return;
            }

            ToolStripDropDownButton buttonItem = menuItem.OwnerItem as ToolStripDropDownButton;
            if (buttonItem == null)
            {
                return;
            }

            SettingsDocumentToolbar settingToolbar = buttonItem.Owner as SettingsDocumentToolbar;
            if (settingToolbar == null)
            {
                return;
            }

            SettingsDocumentTreeListView SettingsDataGrid = settingToolbar.TreeListView;
            if (SettingsDataGrid == null)
            {
                return;
            }

            // The order matters. The filter's state is updated first, then the search is set up
            // again with the current search box text, the filter is saved to the settings, and
            // only then is the view refreshed.
            filter.Enabled = menuItem.Checked;
            SettingsDataGrid.DataSearcher.SetupSearch(settingToolbar.TSTBoxSearch.Text);
            Tools.SaveFilterInSettings(filter);
            mPresenter.RefreshSimple(false);
        }

        public void OnReload(object sender, System.EventArgs e)
        {
            mPresenter.ReloadData();
        }

        public void OnSave(object sender, System.EventArgs e)
        {
            mPresenter.Save();
        }

        public void OnSaveAs(object sender, System.EventArgs e)
        {
            mPresenter.SaveAs();
        }

        /// <summary>
        /// Marks Enter as handled, so the search text box does not process the Enter character any
        /// further.
        /// </summary>
        public void OnSearchBoxKeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Enter)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Covers two layouts: an item placed directly on the toolbar, or an item inside a
        /// drop-down menu whose Tag holds the toolbar. In every other case it returns null.
        /// </summary>
        private SettingsDocumentTreeListView TryExtractTreeListView(object sender)
        {
            ToolStripItem tmp = sender as ToolStripItem;
            if (tmp == null)
            {
                return null;
            }

            SettingsDocumentToolbar toolbar = tmp.Owner as SettingsDocumentToolbar;
            if (toolbar != null)
            {
                return toolbar.TreeListView;
            }

            if (tmp.Owner is ToolStripDropDownMenu)
            {
                toolbar = tmp.Tag as SettingsDocumentToolbar;
                if (toolbar != null)
                {
                    return toolbar.TreeListView;
                }
            }

            return null;
        }

        /// <summary>
        /// Rebuilds the search from the text box's current text each time the handler is raised.
        /// </summary>
        public void OnSearch(object sender, System.EventArgs e)
        {
            SettingsDocumentTreeListView gridView = TryExtractTreeListView(sender);
            if (gridView != null)
            {
                ToolStripTextBox box = sender as ToolStripTextBox;
                gridView.DataSearcher.SetupSearch(box.Text);
            }
        }

        /// <summary>
        /// Passes the key event to the searcher, which decides how to move to the next match.
        /// </summary>
        public void OnSearchNext(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            SettingsDocumentTreeListView gridView = TryExtractTreeListView(sender);
            if (gridView != null)
            {
                gridView.DataSearcher.SearchNext(e);
            }
        }

        /// <summary>
        /// Reads the checked state of the toolbar's own TSBShowHeader button, not the sender's
        /// state, and applies it to the SettingsDocument that contains the toolbar.
        /// </summary>
        public void OnHeaderVisibilityChange(object sender, System.EventArgs e)
        {
            ToolStripButton button = sender as ToolStripButton;
            if (button != null)
            {
                SettingsDocumentToolbar settingToolbar = button.Owner as SettingsDocumentToolbar;
                if (settingToolbar != null)
                {
                    SettingsDocument settingView = settingToolbar.Parent as SettingsDocument;
                    if (settingView != null)
                    {
                        settingView.ShowHeader(settingToolbar.TSBShowHeader.Checked);
                    }
                }
            }
        }

        /// <summary>
        /// Shows or hides the PSL panel, which is the second panel of the document's split
        /// container, according to the button's checked state.
        /// </summary>
        public void ShowPSL(object sender ,System.EventArgs e)
        {
            ToolStripButton button = sender as ToolStripButton;
            if (button != null)
            {
                SettingsDocumentToolbar settingToolbar = button.Owner as SettingsDocumentToolbar;
                if (settingToolbar != null)
                {
                    SettingsDocument settingView = settingToolbar.Parent as SettingsDocument;
                    
                    // Unchecked: the panel is collapsed and hidden. The cached PSL document is
                    // kept for the next time.
                    if (!button.Checked)
                    {
                        settingView.mPSLSplitContainer.Panel2Collapsed = true;
                        settingView.mPSLSplitContainer.Panel2.Hide();
                    }
                    else
                    {
                        // The PSL document is fetched only while none is cached. It is loaded from
                        // the document's file proxy and added to the panel only if it is not
                        // already loaded.
                        if (pslDoc == null)
                        {
                            pslDoc = mPresenter.GetPSLDocument();

                            if (pslDoc != null)
                            {
                                if (!pslDoc.IsLoaded)
                                {
                                    pslDoc.LoadData(settingView.FileProxy);

                                    settingView.mPSLSplitContainer.Panel2.Controls.Add(pslDoc);
                                }
                            }

                        }

                        // The panel is opened even if no PSL document could be obtained.
                        settingView.mPSLSplitContainer.Panel2Collapsed = false;
                        settingView.mPSLSplitContainer.Panel2.Show();
                        if (pslDoc != null)
                        {
                            pslDoc.Show();
                        }
                    }

                }
            }
        }

        /// <summary>
        /// Calls RefreshSimple with true. OnFilterCheckedChanged calls it with false.
        /// </summary>
        public void OnRefresh(object sender, System.EventArgs e)
        {
            mPresenter.RefreshSimple(true);
        }

        public void OnCopySubSet(object sender, System.EventArgs e)
        {
            mPresenter.CopySubSet();
        }

        #region Menu/ToolBar TreeListView
        public void OnDesignVersion(object sender, System.EventArgs e)
        {
            mPresenter.DesignVersion();
        }

        public void OnCopy(object sender, System.EventArgs e)
        {
            SettingsDocumentTreeListView gridView = TryExtractTreeListView(sender);
            if (gridView != null)
            {
                mSettingsDocumentCommonEvents.OnCopy(gridView, e);
            }
        }

        /// <summary>
        /// Paste items live inside the paste drop-down button, so the toolbar is reached through
        /// OwnerItem and then Owner, not through TryExtractTreeListView.
        /// </summary>
        public void OnPaste(object sender, System.EventArgs e)
        {
            ToolStripItem tmp = sender as ToolStripItem;
            if (tmp == null)
            {
                return;
            }

            ToolStripDropDownButton ParentE1 = tmp.OwnerItem as ToolStripDropDownButton;
            if (ParentE1 == null)
            {
                return;
            }

            SettingsDocumentToolbar parent = ParentE1.Owner as SettingsDocumentToolbar;
            if (parent == null)
            {
                return;
            }

            SettingsDocumentTreeListView gridView = parent.TreeListView;
            if (gridView != null)
            {
                mSettingsDocumentCommonEvents.OnPaste(gridView, e);
            }
        }

        /// <summary>
        /// Uses the same ownership chain as OnPaste, but calls the paste-by-address path of the
        /// shared handler.
        /// </summary>
        public void OnPasteByAddress(object sender, System.EventArgs e)
        {
            ToolStripItem tmp = sender as ToolStripItem;
            if (tmp == null)
            {
                return;
            }

            ToolStripDropDownButton ParentE1 = tmp.OwnerItem as ToolStripDropDownButton;
            if (ParentE1 == null)
            {
                return;
            }

            SettingsDocumentToolbar parent = ParentE1.Owner as SettingsDocumentToolbar;
            if (parent == null)
            {
                return;
            }

            SettingsDocumentTreeListView gridView = parent.TreeListView;
            if (gridView != null)
            {
                mSettingsDocumentCommonEvents.OnPasteByAddress(gridView, e);
            }
        }

        /// <summary>
        /// Runs when the paste drop-down button is clicked. It refreshes the drop-down's menu
        /// entries from the current view before the user picks one.
        /// </summary>
        public void OnPasteDropDownClicked(object sender, System.EventArgs e)
        {
            ToolStripDropDownButton tsbPaste = sender as ToolStripDropDownButton;
            if (tsbPaste == null)
            {
                return;
            }

            SettingsDocumentToolbar parent = tsbPaste.Owner as SettingsDocumentToolbar;
            if (parent == null)
            {
                return;
            }

            SettingsDocumentTreeListView gridView = parent.TreeListView;
            if (gridView != null)
            {
                mSettingsDocumentCommonEvents.UpdatePasteDropDownMenu(gridView);
            }
        }

        #endregion
    }
}
