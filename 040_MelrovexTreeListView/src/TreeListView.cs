/*
 * A ListView in details view that shows a hierarchy of TreeListNode items, owner-draws the tree
 * part of the first column, and expands or collapses nodes by mouse and keyboard. Check changes
 * spread to ancestors and descendants as CheckDirection allows; PopulateCheck narrows that value
 * while it works, and a bulk toggle sets the Toogling flag so check events are ignored.
 * BeginUpdate and EndUpdate nest through a counter, and sub-item drawing is skipped while the
 * counter is above zero. Filters decide applicability through IsApplicable. Copy puts the selected
 * nodes' text on the clipboard, while paste is a virtual hook.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using Melrovex.Common;

namespace Melrovex.TreeListView
{
    /// <summary>
    /// Carries the node whose expanded state was just flipped by a mouse action in OnMouseDown.
    /// </summary>
    public class TreeListNodeEventArgs : EventArgs
    {
        private TreeListNode mNode;

        public TreeListNode Node
        {
            get
            {
                return this.mNode;
            }
        }

        public TreeListNodeEventArgs(TreeListNode node)
        {
            this.mNode = node;
        }
    }

    [Serializable]
    public class TreeListView : ListView
    {
        /// <summary>
        /// Raised only from OnMouseDown after a click toggles a node; keyboard expansion, ExpandAll
        /// and the other bulk toggles do not raise it.
        /// </summary>
        public event EventHandler<TreeListNodeEventArgs> NodeToogled;
        public event EventHandler DataCopied;
        public event EventHandler DataPasted;
        
        public static readonly string CLIPBOARD_FORMAT_NAME = "TreeListViewNodes";

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Root collection, built with this view and a null parent, so top-level nodes have no
        /// Parent; that is where PopulateCheck stops walking upward.
        /// </summary>
        private readonly TreeListNodeCollection mNodes;
        private readonly FiltersCollection mFilters = new FiltersCollection();

        /// <summary>
        /// Flag set for check spreading: None makes OnItemCheck ignore changes, and PopulateCheck
        /// tests the Upwards and Downwards bits separately.
        /// </summary>
        private TreeListCheckDirections mCheckDirection;
        internal TreeListCheckDirections CheckDirection
        {
            get { return mCheckDirection; }
            set { mCheckDirection = value; }
        }

        /// <summary>
        /// Nesting depth of BeginUpdate calls; OnDrawSubItem draws nothing while it is above zero.
        /// </summary>
        int mUpdating = 0;
        private readonly object classLock = typeof(TreeListView);
        /// <summary>
        /// True during a bulk expand or collapse, so OnItemCheck ignores any check events raised
        /// meanwhile.
        /// </summary>
        private bool mToogling = false;

        public TreeListView()
        {
            InitializeComponent();
            mNodes = new TreeListNodeCollection(this, null);
            // Clears any custom comparer so items keep the order the node collection gives them;
            // the bulk toggles save and restore this same property.
            this.ListViewItemSorter = null;
        }

        public TreeListNodeCollection Nodes
        {
            get
            {
                return mNodes;
            }
        }

        /// <summary>
        /// Builds a fresh list on every read; if a selected item can't be cast to TreeListNode, the
        /// exception is swallowed and only the nodes gathered before it are returned.
        /// </summary>
        public ReadOnlyCollection<TreeListNode> SelectedNodes
        {
            get
            {
                List<TreeListNode> selectedNodes = new List<TreeListNode>();
                try
                {
                    for (int i = 0; i < this.SelectedItems.Count; i++)
                    {
                        selectedNodes.Add((TreeListNode)this.SelectedItems[i]);
                    }
                }
                catch (Exception)
                {

                }
                return selectedNodes.AsReadOnly();
            }
        }

        /// <summary>
        /// Wraps the live root collection without copying it, so it shows later changes to Nodes.
        /// </summary>
        public ReadOnlyCollection<TreeListNode> ReadOnlyNodes
        {
            get
            {
                return new ReadOnlyCollection<TreeListNode>(this.Nodes);
            }
        }

        public FiltersCollection Filters
        {
            get { return mFilters; }
        }

        /// <summary>
        /// Any assignment, turning boxes on or off, also resets CheckDirection to All, so spreading
        /// in both directions is restored.
        /// </summary>
        public new bool CheckBoxes
        {
            get
            {
                return base.CheckBoxes;
            }
            set
            {
                this.CheckDirection = TreeListCheckDirections.All;
                base.CheckBoxes = value;
            }
        }

        /// <summary>
        /// OwnerDraw must stay true for OnDrawSubItem to run, and Details view is needed for
        /// columns and sub-items.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // TreeListView
            // 
            this.FullRowSelect = true;
            this.DoubleBuffered = true;
            this.GridLines = true;
            this.HideSelection = false;
            this.OwnerDraw = true;
            this.ShowItemToolTips = true;
            this.HeaderStyle = ColumnHeaderStyle.Nonclickable;
            this.View = System.Windows.Forms.View.Details;
            this.ResumeLayout(false);
        }

        private bool mShowPlusMinus = true;
        public bool ShowPlusMinus
        {
            get
            {
                return this.mShowPlusMinus;
            }
            set
            {
                this.mShowPlusMinus = value;
            }
        }

        private bool mShowPlusMinusLines = true;
        public bool ShowPlusMinusLines
        {
            get
            {
                return this.mShowPlusMinusLines;
            }
            set
            {
                this.mShowPlusMinusLines = value;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        public new TreeListNode GetItemAt(int x, int y)
        {
            return base.GetItemAt(x, y) as TreeListNode;
        }

        internal int Updating
        {
            get { return mUpdating; }
            set { mUpdating = value; }
        }

        /// <summary>
        /// The setter takes a lock on this instance, but the getter reads the field without one.
        /// </summary>
        private bool Toogling
        {
            get { return mToogling; }
            set
            {
                lock (this)
                {
                    this.mToogling = value;
                }
            }
        }

        /// <summary>
        /// Only the outermost call shows the wait cursor and suspends painting; e.g. two calls
        /// raise the depth to 2, and drawing resumes only after the second EndUpdate.
        /// </summary>
        public new void BeginUpdate()
        {
            if (Updating == 0)
            {
                Cursor.Current = Cursors.WaitCursor;
                base.BeginUpdate();
            }

            Updating++;
        }

        /// <summary>
        /// Painting resumes when the depth falls to zero; resetting to 0 keeps an extra EndUpdate
        /// from leaving a negative depth, though base.EndUpdate runs again in that case.
        /// </summary>
        public new void EndUpdate()
        {
            Updating--;
            if (Updating <= 0)
            {
                base.EndUpdate();
                Cursor.Current = Cursors.Default;
                Updating = 0;
            }
        }

        /// <summary>
        /// Applies one key to one node: Right or Add expands only a node with children, Left
        /// collapses an expanded parent or else moves selection to the parent, and Multiply expands
        /// every selected node with all descendants, whatever the item.
        /// </summary>
        private void KeyAction(Keys keyCode, TreeListNode item, bool isControl)
        {
            switch (keyCode)
            {
                case Keys.Right:
                case Keys.Add:
                    if (item.Nodes.Count > 0)
                    {
                        item.Expanded = true;
                    }
                    break;
                case Keys.Left:
                    if (item.Nodes.Count > 0 && item.Expanded)
                    {
                        item.Expanded = false;
                    }
                    else if (item.Parent != null)
                    {
                        // Selection is cleared first so that only the parent is left selected and
                        // focused.
                        this.SelectedItems.Clear();
                        item.Parent.Selected = true;
                        item.Parent.Focused = true;
                    }
                    break;
                case Keys.Subtract:
                    if (item.Nodes.Count > 0 && item.Expanded)
                    {
                        item.Expanded = false;
                    } 
                    break;
                case Keys.Multiply:
                    ToogleSelectedAndChildres(true);
                    break;
                case Keys.V:
                case Keys.C:
                case Keys.Insert:
                    // C, V and Insert act only with Ctrl held; Ctrl+Insert copies just like
                    // Ctrl+C.
                    if (isControl)
                    {
                        if (keyCode == Keys.C || keyCode == Keys.Insert)
                            CopySelectionToClipborad();
                        else if (keyCode == Keys.V)
                            PasteSelectionFromClipborad();
                    }
                    break;

            }
        }

        /// <summary>
        /// The event is routed three ways: Ctrl+A selects every item inside one update, the
        /// clipboard keys run once, and any other key runs KeyAction on each selected index.
        /// </summary>
        protected override void OnKeyUp(KeyEventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;
            try
            {
                if (e.Control && e.KeyCode == Keys.A)
                {
                    try
                    {
                        this.BeginUpdate();
                        for (int i = 0; i < this.Items.Count; i++)
                        {
                            this.Items[i].Selected = true;
                        }
                    }
                    finally
                    {
                        this.EndUpdate();
                        e.Handled = true;
                    }
                }
                else if ((e.Control) && ((e.KeyCode == Keys.C) || (e.KeyCode == Keys.V) || (e.KeyCode == Keys.Insert)))
                {
                    if (this.SelectedNodes.Count > 0)
                    {
                        // Only the first selected node is passed, because the copy and paste calls
                        // read the whole selection and ignore this argument.
                        KeyAction(e.KeyCode, this.SelectedNodes[0], e.Control);
                    }
                }
                else
                {
                    if (this.SelectedItems.Count > 0)
                    {
                        for (int i = 0; i < this.SelectedIndices.Count; i++)
                        {
                            int selectedIndex = this.SelectedIndices[i];

                            if (selectedIndex >= 0)
                            {
                                // The as-cast gives null for an item that is not a TreeListNode.
                                TreeListNode item = this.Items[selectedIndex] as TreeListNode;
                                KeyAction(e.KeyCode, item, e.Control);
                            }
                        }
                        // Marked handled whenever something is selected, even if KeyAction ignored
                        // the key.
                        e.Handled = true;
                    }
                }
            }
            finally
            {
                this.Cursor = Cursors.Default;
                // Runs in finally, so KeyUp subscribers still get the event with Handled already
                // set.
                base.OnKeyUp(e);
            }
        }

        private delegate void DelegateRvoidPbool(bool param);
        /// <summary>
        /// A toggling click does not call the base method, so it doesn't change the selection;
        /// every other click falls through to normal ListView handling.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            TreeListNode item = this.GetItemAt(e.X, e.Y);

            if (item != null)
            {
                bool plusMinussArea = item.GetBounds(TreeListViewItemBoundsPortion.PlusMinus).Contains(e.Location);
                bool iconArea = item.GetBounds(TreeListViewItemBoundsPortion.Icon).Contains(e.Location);
                bool itemOnlyArea = item.GetBounds(TreeListViewItemBoundsPortion.ItemOnly).Contains(e.Location);
                bool labelArea = item.GetBounds(TreeListViewItemBoundsPortion.Label).Contains(e.Location);
                bool entireArea = item.GetBounds(TreeListViewItemBoundsPortion.Entire).Contains(e.Location);

                // Toggles on a double-click inside the item area but off the glyph and icon, or on
                // a single left click on the plus/minus glyph; e.g. a double-click on the label
                // gives plusMinus false, icon false, itemOnly and entire true, Clicks 2, so it
                // toggles, while a right click on the glyph does not.
                if ((!(plusMinussArea || iconArea) && (itemOnlyArea && entireArea) && e.Clicks > 1) ||
                    (plusMinussArea && e.Button == MouseButtons.Left && e.Clicks == 1))
                {
                    TreeListCheckDirections checkDirectons = this.CheckDirection;
                    // CheckDirection is None while Expanded changes, so OnItemCheck ignores any
                    // check events the change raises; the old value is then restored.
                    this.CheckDirection = TreeListCheckDirections.None;
                    item.Expanded = !item.Expanded;
                    this.CheckDirection = checkDirectons;
                    if (NodeToogled != null)
                    {
                        NodeToogled(this, new TreeListNodeEventArgs(item));
                    }
                }
                else
                {
                    base.OnMouseDown(e);
                }
            }
            else
            {
                base.OnMouseDown(e);
            }
        }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            TreeListNode item = this.GetItemAt(e.X, e.Y);
            if (item != null)
            {
                // The hand cursor shows only over the glyph of a node that has children.
                Cursor.Current = (item.GetBounds(TreeListViewItemBoundsPortion.PlusMinus).Contains(e.Location) && item.Nodes.Count > 0) ? Cursors.Hand : Cursors.Default;
            }
        }

        protected override void OnDrawColumnHeader(DrawListViewColumnHeaderEventArgs e)
        {
            e.DrawDefault = true;
            base.OnDrawColumnHeader(e);
        }

        /// <summary>
        /// Draws the custom check state and, for column 0, the tree part, then sets DrawDefault so
        /// the control also does its standard drawing after this handler returns.
        /// </summary>
        protected override void OnDrawSubItem(DrawListViewSubItemEventArgs e)
        {
            if (Updating > 0)
            {
                return;
            }

            TreeListNode item = (TreeListNode)e.Item;

            if (this.CheckBoxes)
            {
                item.DrawIntermediateState(e.Graphics);
            }

            if (e.ColumnIndex == 0)
            {
                item.DrawFirstSubItem(e.Graphics);
            }

            e.DrawDefault = true;
        }

        /// <summary>
        /// Left empty and the base is not called, so rows are drawn only through OnDrawSubItem and
        /// DrawItem subscribers get no event.
        /// </summary>
        protected override void OnDrawItem(DrawListViewItemEventArgs e)
        {
        }

        protected override void OnItemCheck(ItemCheckEventArgs e)
        {
            if (Toogling)
            {
                return;
            }

            if (this.CheckDirection == TreeListCheckDirections.None)
            {
                return;
            }
            // Subscribers are notified before spreading starts; the spreading runs inside one
            // update so drawing is held until it ends.
            base.OnItemCheck(e);
            BeginUpdate();
            // e.NewValue is the state about to be applied, and the node's own Checked has not
            // changed yet, which is why PopulateCheck takes the state as an argument.
            PopulateCheck((TreeListNode)(this.Items[e.Index]), e.NewValue);
            EndUpdate();
        }

        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            base.OnSelectedIndexChanged(e);
        }

        /// <summary>
        /// Setting Checked on a node in this view raises ItemCheck again; narrowing CheckDirection
        /// before each assignment keeps the nested call to one direction, so a parent checked from
        /// below isn't pushed back down to its children.
        /// </summary>
        private void PopulateCheck(TreeListNode node, CheckState state)
        {
            TreeListCheckDirections directions = this.CheckDirection;
            if ((node.Parent != null) && ((directions & TreeListCheckDirections.Upwards) == TreeListCheckDirections.Upwards))
            {
                this.CheckDirection = TreeListCheckDirections.Upwards;
                TreeListNode parent = node.Parent;
                while (parent != null)
                {
                    // Checking: an already checked ancestor is redrawn when all its children other
                    // than node are checked, and the walk moves up; the first unchecked ancestor
                    // is checked and the walk stops, the nested event carrying it higher. E.g.
                    // parent P with A checked: checking B sets P.Checked and stops.
                    if (state == CheckState.Checked)
                    {
                        if (parent.Checked)
                        {
                            bool flag = true;
                            foreach (TreeListNode node2 in parent.ReadOnlyNodes)
                            {
                                if (node2 != node)
                                {
                                    if (!node2.Checked)
                                    {
                                        flag = false;
                                        break;
                                    }
                                }
                            }
                            if (flag)
                            {
                                parent.Redraw();
                            }
                            parent = parent.Parent;
                            continue;
                        }
                        else
                        {
                            parent.Checked = true;
                        }
                        break;
                    }
                    // Unchecking: if no child other than node is still checked and the ancestor is
                    // checked, it is unchecked and the walk stops; otherwise the walk moves up.
                    // E.g. P checked, A unchecked: unchecking B unchecks P.
                    bool flag2 = true;
                    foreach (TreeListNode node3 in parent.ReadOnlyNodes)
                    {
                        if (node3 != node)
                        {
                            if (node3.Checked)
                            {
                                flag2 = false;
                                break;
                            }
                        }
                    }
                    if (flag2 && parent.Checked)
                    {
                        parent.Checked = false;
                        break;
                    }
                    parent = parent.Parent;
                }
            }
            if ((directions & TreeListCheckDirections.Downwards) == TreeListCheckDirections.Downwards)
            {
                this.CheckDirection = TreeListCheckDirections.Downwards;
                // Only direct children are set here; each assignment raises a nested ItemCheck
                // with Downwards set, which sets the grandchildren in turn.
                foreach (TreeListNode node4 in node.ReadOnlyNodes)
                {
                    node4.Checked = state == CheckState.Checked;
                }
            }
            // Restores the flags saved on entry, undoing the narrowing done for the nested events.
            this.CheckDirection = directions;
        }

        /// <summary>
        /// Sets every node at one level before recursing into their children, with the item sorter
        /// removed for the whole walk and put back at the end.
        /// </summary>
        private void ToogleItemsAndChildrens(ReadOnlyCollection<TreeListNode> nodes, bool expand)
        {
            IComparer backupSorter = this.ListViewItemSorter;
            this.ListViewItemSorter = null;
            for (int i = 0; i < nodes.Count; i++)
            {
                nodes[i].Expanded = expand;
            }

            for (int i = 0; i < nodes.Count; i++)
            {
                ToogleItemsAndChildrens(nodes[i].ReadOnlyNodes, expand);
            }
            this.ListViewItemSorter = backupSorter;
        }

        private void ToogleSelectedAndChildres(bool expand)
        {
            // Paints pending changes before drawing is suspended; Toogling then makes OnItemCheck
            // ignore check events raised by the expansion.
            this.Update();
            Toogling = true;
            this.BeginUpdate();
            ToogleItemsAndChildrens(this.SelectedNodes, expand);
            this.EndUpdate();
            Toogling = false;
        }

        private void ToogleAll(bool expand)
        {
            this.Update();
            Toogling = true;
            this.BeginUpdate();
            ToogleItemsAndChildrens(this.ReadOnlyNodes, expand);
            this.EndUpdate();
            Toogling = false;
        }

        /// <summary>
        /// Changes only the selected nodes themselves, with no recursion into children and no
        /// Update call beforehand.
        /// </summary>
        private void ToogleSelected(bool expand)
        {
            Toogling = true;
            this.BeginUpdate();
            for (int i = 0; i < this.SelectedIndices.Count; i++)
            {
                int selectedIndex = this.SelectedIndices[i];

                if (selectedIndex >= 0)
                {
                    TreeListNode item = this.Items[selectedIndex] as TreeListNode;
                    item.Expanded = expand;
                }
            }

            this.EndUpdate();
            Toogling = false;
        }

        protected virtual void OnCopySelectionToClipborad()
        {
            // Joins the ToString output of each selected node with no separator and puts it on the
            // clipboard as Unicode text.
            StringBuilder data = new StringBuilder();
            foreach (TreeListNode node in SelectedNodes)
            {
                data.Append(node.ToString());
            }
            ClipboardWrapper.SetText(data.ToString(), TextDataFormat.UnicodeText);
        }

        /// <summary>
        /// Empty hook for subclasses; PasteSelectionFromClipborad still raises DataPasted after it.
        /// </summary>
        protected virtual void OnPasteSelectionFromClipborad()
        {
        }

        public void ExpandAll()
        {
            ToogleAll(true);
        }

        public void CollapseAll()
        {
            ToogleAll(false);
        }

        public void ExpandSelected()
        {
            ToogleSelected(true);
        }

        public void CollapseSelected()
        {
            ToogleSelected(false);
        }

        public void CopySelectionToClipborad()
        {
            OnCopySelectionToClipborad();
            // DataCopied fires after the hook, whether or not anything was selected.
            if (DataCopied != null)
            {
                DataCopied(this, EventArgs.Empty);
            }
        }

        public void PasteSelectionFromClipborad()
        {
            OnPasteSelectionFromClipborad();
            if (DataPasted != null)
            {
                DataPasted(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Splits filters into configurable ones, counted only when Enabled, and the rest, counted
        /// always; in each group exclusive filters must all pass, and the others need at least one
        /// pass if any exist. No filters means true.
        /// </summary>
        public bool IsApplicable(object element)
        {
            bool exclusiveFilterApplies = true;
            bool anyAndFilterApplies = false;
            bool configurableExclusiveFilterApplies = true;
            bool configurableAnyFilterApplies = false;
            bool evaluateAnyAndFilter = false;
            bool evaluateAnyConfigFilter = false;

            if (this.Filters.Count == 0)
            {
                return true;
            }

            foreach (IFilter filter in new ReadOnlyCollection<IFilter>(this.Filters))
            {
                if (filter.Configurable)
                {
                    if (filter.Enabled)
                    {
                        if (filter.IsExclusive)
                        {
                            configurableExclusiveFilterApplies = filter.IsApplicable(element) && configurableExclusiveFilterApplies;
                        }
                        else
                        {
                            configurableAnyFilterApplies = filter.IsApplicable(element) || configurableAnyFilterApplies;
                            evaluateAnyConfigFilter = true;
                        }
                    }
                }
                else
                {
                    if (filter.IsExclusive)
                    {
                        exclusiveFilterApplies = filter.IsApplicable(element) && exclusiveFilterApplies;
                    }
                    else
                    {
                        anyAndFilterApplies = filter.IsApplicable(element) || anyAndFilterApplies;
                        evaluateAnyAndFilter = true;
                    }
                }
            }

            // E.g. one fixed exclusive filter passing and two fixed non-exclusive ones with one
            // passing: exclusive stays true and anyAnd is true, so the fixed group passes.
            if (!exclusiveFilterApplies || (evaluateAnyAndFilter && !anyAndFilterApplies))
            {
                return false;
            }
            // A configurable group with no enabled non-exclusive filter sets no demand on that
            // part; e.g. one enabled exclusive filter that passes returns true.
            return configurableExclusiveFilterApplies && ((configurableAnyFilterApplies && evaluateAnyConfigFilter) || (!evaluateAnyConfigFilter));
        }


        //Update the displayed state of the TreeListNodes.
        public void UpdateNodesVisibility()
        {
            // Off the UI thread the call is sent with Invoke, which blocks until the UI thread has
            // run it, and then this call returns.
            if (this.InvokeRequired)
            {
                this.Invoke(new MethodInvoker(UpdateNodesVisibility));
                return;
            }
            BeginUpdate();
            // Only root nodes are visited here.
            foreach (TreeListNode node in ReadOnlyNodes)
            {
                node.UpdateState();
            }
            EndUpdate();
        }

        #region Protected Methods

        protected override void WndProc(ref Message m)
        {
            const int WM_VSCROLL = 0x0115;
            // After the base handles a vertical scroll, a full Refresh makes every visible row,
            // owner-drawn parts included, draw again.
            base.WndProc(ref m);
            if (m.Msg == WM_VSCROLL)
                this.Refresh();
        }

        #endregion Protected Methods
    }
}
