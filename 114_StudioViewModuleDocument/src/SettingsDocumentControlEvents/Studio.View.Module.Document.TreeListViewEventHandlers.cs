using System.Windows.Forms;
using Melrovex.TLV.Tree;
using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Registry;
using Studio.View.Module.Document.SettingsDocumentCollections;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;

namespace Studio.View.Module.Document.SettingsDocumentControlEvents
{
    /// <summary>
    /// This class takes care of the node behavior
    /// </summary>
    public class SettingsDocumentTreeListViewEvents
    {
        /// <summary>
        /// Shared command handler, also used by the context menu and toolbar classes.
        /// </summary>
        private SettingsDocumentCommonEvents mSettingsDocumentCommonEvents;
        private readonly SettingsDocumentPresenter mPresenter;

        public SettingsDocumentTreeListViewEvents(SettingsDocumentPresenter presenter,
                                                  SettingsDocumentCommonEvents settingsDocumentCommonEvents)
        {
            mSettingsDocumentCommonEvents = settingsDocumentCommonEvents;
            mPresenter = presenter;
        }

        /// <summary>
        /// Table node expansion
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void OnNodeMouseDoubleClick(object sender, TreeNodeAdvMouseEventArgs e)
        {
            // Only a left double-click acts. A group node toggles between expanded and collapsed.
            // Any other node starts value editing, with the event's sender passed through as the
            // target.
            if (e.Button == MouseButtons.Left)
            {
                if (e.Node == null)
                {
                    return;
                }

                if (e.Node.Tag is SettingsDocumentGroupItem)
                {
                    if (e.Node.IsExpanded)
                    {
                        e.Node.Collapse();
                    }
                    else
                    {
                        e.Node.Expand();
                    }
                }
                else
                {
                    mSettingsDocumentCommonEvents.OnEditValue(sender, System.EventArgs.Empty);
                }
            }
        }

        /// <summary>
        /// allow switching from the tree view
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void OnKeyDown(object sender, KeyEventArgs e)
        {
            TreeListView treeListView = sender as TreeListView;
            if (treeListView == null)
            {
                return;
            }
            OnTreeListViewKeyDown(treeListView, e);
        }

        /// <summary>
        /// Overridable key handling. With Enter, only the first selected node counts. A group node
        /// toggles and the key is marked handled. Otherwise Ctrl+Enter edits the description and
        /// plain Enter edits the value, and the key is not marked handled. Ctrl+Alt+Up extracts the
        /// element and Ctrl+Alt+Down sends it. All other keys are ignored.
        /// </summary>
        protected virtual void OnTreeListViewKeyDown(TreeListView treeListView, KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Return:
                    {
                        if (treeListView.SelectedNodes.Count > 0)
                        {
                            TreeNodeAdv selectedNode = treeListView.SelectedNodes[0];
                            if (selectedNode.Tag is SettingsDocumentGroupItem)
                            {
                                if (selectedNode.IsExpanded)
                                {
                                    selectedNode.Collapse();
                                }
                                else
                                {
                                    selectedNode.Expand();
                                }

                                e.Handled = true;
                                return;
                            }

                            if (e.Control)
                            {
                                mSettingsDocumentCommonEvents.OnEditDescription(treeListView, System.EventArgs.Empty);
                            }
                            else
                            {
                                mSettingsDocumentCommonEvents.OnEditValue(treeListView, System.EventArgs.Empty);
                            }
                        }
                    }
                    break;

                case Keys.Up:
                    if (e.Control && e.Alt)
                    {
                        mSettingsDocumentCommonEvents.OnExtractElement(treeListView, System.EventArgs.Empty);
                    }
                    break;

                case Keys.Down:
                    if (e.Control && e.Alt)
                    {
                        mSettingsDocumentCommonEvents.OnSendElement(treeListView, System.EventArgs.Empty);
                    }
                    break;
            }
        }

        /// <summary>
        /// The Apps (context menu) key opens the view's context menu below the selected node. The x
        /// position is fixed at 20. The y position is the node's bottom plus its height. For
        /// example, a node bound with top 40 and height 18 gives a bottom of 58, so y is 76.
        /// </summary>
        public void OnKeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Apps)
            {
                TreeListView tlv = sender as TreeListView;
                if (tlv == null || tlv.SelectedNode == null)
                {
                    return;
                }

                TreeNodeAdv snode = tlv.SelectedNode;
                if (snode != null)
                {
                    System.Drawing.Rectangle rect = tlv.GetNodeBound(snode);
                    System.Drawing.Point p = new System.Drawing.Point(20, rect.Bottom + rect.Height);
                    if (tlv.ContextMenuStrip != null)
                    {
                        tlv.ContextMenuStrip.Show(tlv, p);
                    }
                }
            }
        }

        /// <summary>
        /// Save the customized tables
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void ColumnWidthChanged(object sender, TreeColumnEventArgs e)
        {
            // Column widths are stored under the sender's runtime type name. Every view of the
            // same class therefore shares one stored layout, and a derived class gets its own.
            SettingsDocumentTreeListView grid = sender as SettingsDocumentTreeListView;
            ColumnWidthStorage.Instance.SetColumnDefinition(sender.GetType().Name, grid.Columns);
        }

        /// <summary>
        /// Selection change consequences tree list
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void OnSelectionChanged(object sender, System.EventArgs e)
        {
            SettingsDocumentTreeListView gridView = sender as SettingsDocumentTreeListView;
            if (gridView == null)
            {
                return;
            }

            // Copy is enabled when at least one node is selected. The paste drop-down is refreshed
            // whenever the selection changes. Both steps run only when the view has a toolbar.
            if (gridView.ToolStrip != null)
            {
                bool hasSelect = (gridView.SelectedNodes.Count > 0);
                gridView.ToolStrip.SetCopyEnabled(hasSelect);
                mSettingsDocumentCommonEvents.UpdatePasteDropDownMenu(gridView);
            }

            OnTLVItemSelectionChanged(gridView);
        }

        /// <summary>
        /// Empty extension point, called after the toolbar update on every selection change.
        /// </summary>
        protected virtual void OnTLVItemSelectionChanged(TreeListView sender)
        {
        }

        public void OnNodeMouseClick(object sender, TreeNodeAdvMouseEventArgs e)
        {
            SettingsDocumentTreeListView gridView = sender as SettingsDocumentTreeListView;
            if (gridView == null)
            {
                return;
            }

            // The selection is updated under the cursor before the menu opens, so handlers invoked
            // from the menu see the selection it leaves. This runs for every mouse button. Only a
            // right-click then shows the context menu, at the click location.
            gridView.SelectNodesUnderCursor();
            if (e.Button == MouseButtons.Right)
            {
                if (gridView.ContextMenuStrip != null)
                {
                    gridView.ContextMenuStrip.Show(gridView, e.Location);
                }
            }
        }
    }
}
