/*
 * Turns tree-list-view actions into calls on the shared presenter. Each handler casts its sender
 * to SettingsDocumentTreeListView and does nothing when the cast fails. It reads the current
 * selection through the view's DataSelector and asks the presenter, or its Clipboard, whether the
 * action is allowed before performing it. The presenter is the only state kept here, so every
 * handler works on the presenter's file proxy and clipboard. Copy also calls
 * UpdatePasteDropDownMenu so the toolbar paste buttons follow the new clipboard contents.
 */
using Melrovex.TLV.Tree;
using Studio.Data.Driver.File;
using Studio.View.Module.Document.Editors;
using Studio.View.Module.Document.SettingsDocumentClipboards;
using Studio.View.Module.Document.SettingsDocumentCollections;
using Studio.View.Module.Document.SettingsDocumentMenus;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Studio.View.Module.Document.SettingsDocumentControlEvents
{
    // Context menu events.
    public class SettingsDocumentCommonEvents
    {
        /// <summary>
        /// The class's only state. Every handler reaches the file proxy, the clipboard and the
        /// document actions through this presenter.
        /// </summary>
        private readonly SettingsDocumentPresenter mPresenter;
        public SettingsDocumentCommonEvents(SettingsDocumentPresenter presenter)
        {
            this.mPresenter = presenter;
        }

        /// <summary>
        /// Runs only for a tree view with at least one selected node. The selected elements go to
        /// DownloadData only when the presenter's AllowSettingsExtract accepts that exact set;
        /// otherwise the handler silently does nothing.
        /// </summary>
        public void OnExtractElement(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView treeView;
            treeView = sender as SettingsDocumentTreeListView;

            if (treeView != null && treeView.SelectedNodes.Count > 0)
            {
                ASettingElement[] elements;
                elements = treeView.DataSelector.GetSelectedElements();

                if (this.mPresenter.AllowSettingsExtract(elements))
                {
                    this.mPresenter.DownloadData(elements);
                }
            }
        }

        /// <summary>
        /// Mirrors OnExtractElement: the selected elements go to UploadData only when
        /// AllowSettingsSend accepts the whole set.
        /// </summary>
        public void OnSendElement(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView treeView;
            treeView = sender as SettingsDocumentTreeListView;

            if (treeView != null && treeView.SelectedNodes.Count > 0)
            {
                ASettingElement[] elements;
                elements = treeView.DataSelector.GetSelectedElements();

                if (this.mPresenter.AllowSettingsSend(elements))
                {
                    this.mPresenter.UploadData(elements);
                }
            }
        }

        /// <summary>
        /// Writes the selection to the clipboard in two forms, the structured copy collection and
        /// the selected nodes as text, under a wait cursor.
        /// </summary>
        public void OnCopy(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView treeView;
            treeView = sender as SettingsDocumentTreeListView;

            if (treeView != null && treeView.SelectedNodes.Count > 0)
            {
                // The cursor in effect before the copy is saved so the finally block can restore
                // it, even when reading the selection or writing the clipboard throws.
                System.Windows.Forms.Cursor currentCursor = System.Windows.Forms.Cursor.Current;
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                try
                {
                    SettingsCopyCollection copyCollection;
                    // The selection is taken through the presenter's file proxy. The as-cast gives
                    // null if the selector returns any type other than SettingsCopyCollection.
                    copyCollection = treeView.DataSelector.GetSelectedData(this.mPresenter.FileProxy, true) as SettingsCopyCollection;

                    this.mPresenter.CopySettingsToClipboard(copyCollection);
                    this.mPresenter.CopySettingsToClipboardAsText(treeView.SelectedNodes);
                    // The clipboard has just changed, so the toolbar paste buttons are recomputed
                    // against the current selection.
                    this.UpdatePasteDropDownMenu(treeView);
                }
                finally
                {
                    System.Windows.Forms.Cursor.Current = currentCursor;
                }
            }

        }

        /// <summary>
        /// Pastes the clipboard onto the current selection. Unlike copy, it does not require a
        /// selected node; the clipboard's match checks decide whether the paste goes ahead.
        /// </summary>
        public void OnPaste(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView treeView;
            treeView = sender as SettingsDocumentTreeListView;

            if (treeView != null)
            {
                List<Studio.Data.Driver.ISettingElement> srcSettingsList = new List<Studio.Data.Driver.ISettingElement>();
                List<Studio.Data.Driver.ISettingElement> dstSettingsList = new List<Studio.Data.Driver.ISettingElement>();

                object dstCollection;
                dstCollection = treeView.DataSelector.GetSelectedData(this.mPresenter.FileProxy, true);

                // Both checks run against the same destination data. Paste proceeds if either the
                // single-item or the block check reports Matching; otherwise the method returns
                // before any list is filled or any data is copied.
                SettingsDocumentClipboard.ClipboardSelectionMatchStatus mSingleMatching, mBlockMatching;
                mSingleMatching = this.mPresenter.Clipboard.CanPasteSingle(dstCollection);
                mBlockMatching = this.mPresenter.Clipboard.CanPasteBlock(dstCollection);

                if (mSingleMatching == SettingsDocumentClipboard.ClipboardSelectionMatchStatus.Matching ||
                    mBlockMatching == SettingsDocumentClipboard.ClipboardSelectionMatchStatus.Matching)
                {
                    // Fills the source and destination lists through ref. CopySettingsData then
                    // receives them as a pair.
                    this.mPresenter.Clipboard.PrepareClipboardDataToPaste(dstCollection, ref srcSettingsList, ref dstSettingsList);
                }
                else
                {
                    return;
                }

                this.mPresenter.CopySettingsData(srcSettingsList, dstSettingsList);
            }
        }

        /// <summary>
        /// Pastes by address. The destination is all data in the tree, not the selection, and only
        /// the clipboard's multiple-paste check decides whether to go on.
        /// </summary>
        public void OnPasteByAddress(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView treeView;
            treeView = sender as SettingsDocumentTreeListView;

            if (treeView != null)
            {
                SettingsCopyCollection dstCollection;
                dstCollection = treeView.DataSelector.GetAllData(this.mPresenter.FileProxy);

                SettingsDocumentClipboard.ClipboardSelectionMatchStatus match;
                match = this.mPresenter.Clipboard.CanPasteMultiple(dstCollection);

                if (match != SettingsDocumentClipboard.ClipboardSelectionMatchStatus.Matching)
                {
                    return;
                }

                List<Studio.Data.Driver.ISettingElement> srcSettingsList = new List<Studio.Data.Driver.ISettingElement>();
                List<Studio.Data.Driver.ISettingElement> dstSettingsList = new List<Studio.Data.Driver.ISettingElement>();

                // Source and destination lists are built against the model's full item list, so
                // which nodes are selected plays no part in what gets written.
                this.mPresenter.Clipboard.PrepareClipboardDataToPasteByAddress(this.mPresenter.SettingsDocumentModel.ItemList, ref srcSettingsList, ref dstSettingsList);

                this.mPresenter.CopySettingsData(srcSettingsList, dstSettingsList);
            }
        }

        /// <summary>
        /// Edits the value of the first selected node only. The handler stops when that node is
        /// null or when its Tag is not a SettingsDocumentItem, for example a group.
        /// </summary>
        public void OnEditValue(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView treeView;
            treeView = sender as SettingsDocumentTreeListView;

            if (treeView != null)
            {
                TreeNodeAdv selectedNode;
                selectedNode = treeView.SelectedNodes[0];

                if (selectedNode == null)
                {
                    return;
                }

                SettingsDocumentItem sdItem;
                sdItem = selectedNode.Tag as SettingsDocumentItem;

                if (sdItem == null)
                {
                    return;
                }

                // The refresh kind starts as noSettingsRefresh and goes by ref, so EditSettingItem
                // may change it.
                SettingsDocumentEditor.RefreshViewType refresh;
                refresh = SettingsDocumentEditor.RefreshViewType.noSettingsRefresh;
                this.mPresenter.EditSettingItem(sdItem, ref refresh);

                // Any active search in the toolbar's tree list view is reset once the edit call
                // returns.
                treeView.ToolStrip.TreeListView.DataSearcher.ResetSearch();
            }
        }

        /// <summary>
        /// Uses the same first-node and SettingsDocumentItem checks as OnEditValue, but opens the
        /// description editor instead.
        /// </summary>
        public void OnEditDescription(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView treeView;
            treeView = sender as SettingsDocumentTreeListView;

            if (treeView != null)
            {
                TreeNodeAdv selectedNode;
                selectedNode = treeView.SelectedNodes[0];

                if (selectedNode == null)
                {
                    return;
                }

                SettingsDocumentItem sdItem;
                sdItem = selectedNode.Tag as SettingsDocumentItem;

                if (sdItem == null)
                {
                    return;
                }

                this.mPresenter.EditSettingItemDescription(sdItem);
            }
        }

        /// <summary>
        /// Sets the enabled state and tooltips of the toolbar's two paste buttons from the
        /// clipboard's single, block and multiple match status for the current selection.
        /// </summary>
        public void UpdatePasteDropDownMenu(SettingsDocumentTreeListView treeListView)
        {
            if (treeListView == null)
            {
                return;
            }

            SettingsCopyCollection copyCollection = treeListView.DataSelector.GetSelectedData(this.mPresenter.FileProxy, true) as SettingsCopyCollection;
            SettingsDocumentClipboard.ClipboardSelectionMatchStatus singleItemMatch = this.mPresenter.Clipboard.CanPasteSingle(copyCollection);
            SettingsDocumentClipboard.ClipboardSelectionMatchStatus blockItemMatch = this.mPresenter.Clipboard.CanPasteBlock(copyCollection);
            SettingsDocumentClipboard.ClipboardSelectionMatchStatus multipleMatch = this.mPresenter.Clipboard.CanPasteMultiple(copyCollection);

            // A single tooltip is chosen by selection size. With, say, 3 entries selected the
            // block status supplies the text; with 1 entry the single status does.
            string tooltip = this.mPresenter.Clipboard.GetPasteToolTip((copyCollection.Count > 1 ? blockItemMatch : singleItemMatch));

            treeListView.ToolStrip.TSBPasteSingle.Enabled = (singleItemMatch == SettingsDocumentClipboard.ClipboardSelectionMatchStatus.Matching ||
                blockItemMatch == SettingsDocumentClipboard.ClipboardSelectionMatchStatus.Matching);
            // The tooltip appears only while the button is disabled, to explain why paste is
            // unavailable; an enabled button shows an empty tooltip.
            treeListView.ToolStrip.TSBPasteSingle.ToolTipText = (treeListView.ToolStrip.TSBPasteSingle.Enabled ? string.Empty : tooltip);

            treeListView.ToolStrip.TSBPasteMultiple.Enabled = (multipleMatch == SettingsDocumentClipboard.ClipboardSelectionMatchStatus.Matching);
            // The multiple-paste tooltip is always taken from its match status, whether the button
            // ends up enabled or not.
            treeListView.ToolStrip.TSBPasteMultiple.ToolTipText = this.mPresenter.Clipboard.GetPasteToolTip(multipleMatch);

        }

        /// <summary>
        /// Passes every selected node whose Tag is a SettingsDocumentBaseItem to the presenter with
        /// true, one call per node. Nodes with other tags are skipped.
        /// </summary>
        public void OnTagAsTemplate(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView treeView;
            treeView = sender as SettingsDocumentTreeListView;

            if (treeView != null && treeView.SelectedNodes.Count > 0)
            {
                foreach (TreeNodeAdv node in treeView.SelectedNodes)
                {
                    SettingsDocumentBaseItem sdItem = node.Tag as SettingsDocumentBaseItem;
                    if (sdItem != null)
                    {
                        this.mPresenter.TagAsTemplate(sdItem, true);
                    }
                }
            }
        }

        /// <summary>
        /// Same loop as OnTagAsTemplate, but passes false so each item is untagged.
        /// </summary>
        public void OnUntagTemplate(object sender, EventArgs e)
        {
            SettingsDocumentTreeListView treeView;
            treeView = sender as SettingsDocumentTreeListView;

            if (treeView != null && treeView.SelectedNodes.Count > 0)
            {
                foreach (TreeNodeAdv node in treeView.SelectedNodes)
                {
                    SettingsDocumentBaseItem sdItem = node.Tag as SettingsDocumentBaseItem;
                    if (sdItem != null)
                    {
                        this.mPresenter.TagAsTemplate(sdItem, false);
                    }
                }
            }
        }
    }
}
