/*
 * Keeps paired courier settings selected together: a DTl2Float setting and the DTl2FC4 sibling
 * right after it. Key-down handling records whether the Down arrow was pressed. On each selection
 * change HandleRelatedNodes marks both nodes of a pair selected. Stepping down onto the second
 * part moves the selection past the pair. mSkipSelection drops the selection events that
 * HandleRelatedNodes raises itself.
 */
using System;
using System.Windows.Forms;
using Studio.Data.Driver;
using Studio.Data.Driver.Courier;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.View.Module.Document;
using Studio.View.Module.Document.SettingsDocumentControlEvents;
using Studio.View.Module.Document.SettingsDocumentTreeListViews;
using Studio.View.Module.Document.SettingsDocumentWorkers;

namespace Studio.View.Module.Courier.Documents.Settings.View
{
    public class CourierSettingsDocumentTreeListViewEvents : SettingsDocumentTreeListViewEvents
    {
        #region Members

        /// <summary>
        /// True while HandleRelatedNodes runs, so its own SelectedNode and IsSelected changes do
        /// not re-enter the handler.
        /// </summary>
        private bool mSkipSelection;
        /// <summary>
        /// Set by a Down key press and consumed by the next HandleRelatedNodes call.
        /// </summary>
        private bool mKeyboardKeyDownPressed;

        #endregion

        #region Constructors

        public CourierSettingsDocumentTreeListViewEvents(
            SettingsDocumentPresenter presenter,
            SettingsDocumentCommonEvents settingsDocumentCommonEvents)
            : base(presenter, settingsDocumentCommonEvents)
        {
        }

        #endregion

        protected override void OnTreeListViewKeyDown(Melrovex.TLV.Tree.TreeListView treeListView, KeyEventArgs e)
        {
            base.OnTreeListViewKeyDown(treeListView, e);

            // Reset on every key press, so only a Down press directly before the selection change
            // counts.
            mKeyboardKeyDownPressed = false;
            if (e.KeyCode == Keys.Down)
            {
                mKeyboardKeyDownPressed = true;
            }
        }

        protected override void OnTLVItemSelectionChanged(Melrovex.TLV.Tree.TreeListView sender)
        {
            if (mSkipSelection)
                return;
            base.OnTLVItemSelectionChanged(sender);
            try
            {
                mSkipSelection = true;
                HandleRelatedNodes(sender);
            }
            finally
            {
                mSkipSelection = false;
            }
        }

        private void HandleRelatedNodes(Melrovex.TLV.Tree.TreeListView sender)
        {
            Melrovex.TLV.Tree.TreeNodeAdv node = sender.SelectedNode;
            if (node == null)
            {
                return;
            }
            // Read and cleared so the flag affects only one selection change.
            bool keyDownPressed = mKeyboardKeyDownPressed;
            mKeyboardKeyDownPressed = false;
            var documentTopElement = node.Tag as SettingsDocumentItem;
            if (documentTopElement == null)
            {
                return;
            }
            ACourierSetting courierSettings = documentTopElement.Tag as ACourierSetting;
            if (courierSettings == null)
            {
                return;
            }
            bool firstPart = courierSettings.Type == ISetting.tagDataType.DTl2Float;
            bool secondPart = courierSettings.Type == ISetting.tagDataType.DTl2FC4;
            if (!secondPart && !firstPart)
            {
                return;
            }

            // Partners are adjacent siblings: a float at index 4 pairs with 5, and an FC4 at index
            // 5 pairs with 4.
            int index = node.Parent.Children.IndexOf(node);
            int relatedIndex = index;
            relatedIndex += (secondPart) ? -1 : 1;
            Melrovex.TLV.Tree.TreeNodeAdv nodeRelated = node.Parent.Children[relatedIndex];
            if (secondPart)
            {
                // Down onto the second part means the user is moving down the list, so selection
                // jumps to the sibling after the pair. For a pair at 4 and 5, Down from 4 lands on
                // 5 and moves on to 6.
                if (keyDownPressed)
                {
                    if (node.Parent.Children.Count > index + 1)
                    {
                        try
                        {
                            // An ArgumentException is ignored, and the recursive call handles
                            // whichever node is then selected.
                            sender.SelectedNode = node.Parent.Children[index + 1];
                        }
                        catch (ArgumentException) { }
                    }
                    mKeyboardKeyDownPressed = false;
                    // Called directly because mSkipSelection suppresses the event, with the flag
                    // cleared so the new node is handled as a plain selection.
                    HandleRelatedNodes(sender);
                    return;
                }
                // Other selections of the second part move the selected node to the first part.
                sender.SelectedNode = nodeRelated;
            }
            // Both nodes are marked so the pair shows as one multi-selection.
            node.IsSelected = true;
            nodeRelated.IsSelected = true;
        }
    }
}
