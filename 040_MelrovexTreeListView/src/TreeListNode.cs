/*
 * Represents one tree node as a row of a list control: a node has a row only while it is visible,
 * and showing it inserts its row directly below its parent's row, while hiding it removes that row
 * together with all descendant rows. Expanding and collapsing add or remove the child rows. The
 * Hidden flag and the view's IsApplicable filter decide which nodes may get a row. Show, Hide,
 * Expand and Collapse check InvokeRequired and run their LT counterpart on the control's thread.
 * Check state rolls up from children, and DrawFirstSubItem paints an indeterminate marker,
 * connecting lines and a plus/minus glyph over the first column.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Globalization;
using System.Text;
using System.Windows.Forms;
using Melrovex.TreeListView.Properties;

namespace Melrovex.TreeListView {
    [Serializable]
    public class TreeListNode : ListViewItem {
        private static readonly Bitmap EMPTY_BITMAP = new Bitmap(16, 16); // 16x16 empty image
        
        private object mDataObject;
        private TreeListNode mParent;
        private TreeListView mTreeListView;

        private readonly TreeListNodeCollection mNodes;
        private ReadOnlyCollection<TreeListNode> mReadOnlyNodesCache;

        private bool mExpanded;
        private bool mHidden;
        
        private int mImageIndexExpanded;
        private int mImageIndexCollapsed;

        /// <summary>
        /// Hides the base property: setting it through a TreeListNode also copies the color to each
        /// subitem so the whole row matches. Setting it through a ListViewItem reference skips that
        /// copy.
        /// </summary>
        public Color ForeColor {
            get { return base.ForeColor; }
            set {
                base.ForeColor = value;
                for (var i = 0; i < SubItems.Count; i++) {
                    SubItems[i].ForeColor = value;
                }
            }
        }

	    /// <summary>
	    /// ListView is set while the item sits in a list control's Items, so this tells whether the
	    /// node currently has a row.
	    /// </summary>
	    private bool InView => ListView != null;

		/// <summary>
		/// Setting true removes the row and all descendant rows. Setting false re-adds the row only
		/// for a root or for a child of an expanded parent; children of collapsed parents stay
		/// rowless until the parent expands. Assigning the current value does nothing.
		/// </summary>
		[Browsable(false)] // Don't show in PropertyGrid view of UI
		// started not visble or completly collapsed and visible for expanded parent nodes
		public bool Hidden {
			get { return mHidden; }
			set {
				if (mHidden != value) {
					mHidden = value;
					if (mHidden) { // Node should be hidden
						Hide();
					} else { // Node should be visible
						if (((Parent != null) && (Parent.Expanded)) || (Parent == null)) {
							Show();
						}
					}
				}
			}
		}

        /// <summary>
        /// Path key: the parent's key plus this node's 1-based position among its siblings, as at
        /// least four hex digits and a semicolon. For example, the second child of the third root
        /// is 0003;0002;. A root not found in the view's nodes gets 0000;, and a node with neither
        /// parent nor view gets 0.
        /// </summary>
        public string Id {
            get {
                if (Parent != null) {
                    var idx = Parent.ReadOnlyNodes.IndexOf(this);
                    return string.Format(CultureInfo.InvariantCulture, "{0}{1:X4};", Parent.Id, idx + 1);
                }
                if (TreeListView != null) {
                    var idx = TreeListView.ReadOnlyNodes.IndexOf(this) + 1;
                    return string.Format(CultureInfo.InvariantCulture, "{0:X4};", idx);
                }
                return "0";
            }
        }

        /// <summary>
        /// The view's IsApplicable filter is asked about this object when deciding whether the node
        /// is hidden; with null, ToString falls back to the base text.
        /// </summary>
        [Browsable(false)] // Don't show in PropertyGrid view of UI
        public object DataObject {
            get { return mDataObject; }
            set { mDataObject = value; }
        }

        /// <summary>
        /// Assigning a parent recomputes the indent from the new depth and hands this node's view
        /// and indent to its children. Unless the node is Hidden, it is then shown when it is a
        /// root or its parent is expanded; Show does nothing until the node has a view.
        /// </summary>
        [Browsable(false)] // Don't show in PropertyGrid view of UI
        public TreeListNode Parent {
            get { return mParent; }
            set {
                mParent = value;
                IndentCount = Level+1;

                foreach (var node in ReadOnlyNodes) {
                    node.IndentCount = IndentCount;
                    node.TreeListView = TreeListView;
                }

                if (!Hidden) {
                    if ((mParent == null) || (mParent.Expanded)){
                        Show();
                    }
                }
            }
        }

        /// <summary>
        /// Assigning the view pushes it to the child collection, which assigns it to each child, so
        /// the whole subtree ends up on the same view.
        /// </summary>
        public TreeListView TreeListView {
            get { return mTreeListView; }
            set {
                mTreeListView = value;
                if (Nodes != null) {
                    Nodes.TreeListView = value;
                }
            }
        }
          
        [Browsable(false)] // Don't show in PropertyGrid view of UI
        public TreeListNodeCollection Nodes => mNodes;

	    [Browsable(false)] // Don't show in PropertyGrid view of UI
        public ReadOnlyCollection<TreeListNode> ReadOnlyNodes {
            get {
                if ((mReadOnlyNodesCache == null) || (Nodes.Count != mReadOnlyNodesCache.Count)) {
                    lock (this) {
                        if ((mReadOnlyNodesCache == null) || (Nodes.Count != mReadOnlyNodesCache.Count)) {
                            mReadOnlyNodesCache = new ReadOnlyCollection<TreeListNode>(Nodes);
                        }
                    }
                }

                return mReadOnlyNodesCache;
            }
        }

        [Browsable(false)] // Don't show in PropertyGrid view of UI
        public int Level {
            get {
                if (Parent != null) {
                    return Parent.Level+1;
                }
                return 0;
            }
        }

        [Browsable(false)] // Don't show in PropertyGrid view of UI
        public bool Expanded {
            get { return mExpanded; }
            set {
                if (mExpanded != value) {
                    if (value) {
                        Expand();
                    }
                    else {
                        Collapse();
                    }
                }
            }
        }

        /// <summary>
        /// A leaf node reports its own Checked flag. A node with children ignores its own flag and
        /// derives its state from theirs, recursively: any indeterminate child gives Indeterminate,
        /// all checked gives Checked, none checked gives Unchecked, and a mix such as Checked plus
        /// Unchecked gives Indeterminate.
        /// </summary>
        [Browsable(false)] // Don't show in PropertyGrid view of UI
        public CheckState CheckState {
            get {
                if (Nodes.Count > 0) {
                    var allChecked = true;
                    var noneChecked = true;

                    foreach (var node in ReadOnlyNodes) {
                        switch (node.CheckState) {
                            case CheckState.Checked:
                                noneChecked = false;
                                break;
                            case CheckState.Unchecked:
                                allChecked = false;
                                break;
                            case CheckState.Indeterminate:
                                return CheckState.Indeterminate;
                        }
                    }
                    if (allChecked) {
                        return CheckState.Checked;
                    }
                    if (noneChecked) {
                        return CheckState.Unchecked;
                    }
                    return CheckState.Indeterminate;
                }

                return (Checked) ? CheckState.Checked : CheckState.Unchecked;
            }
        }

	    /// <summary>
	    /// Hides the base Checked, so only assignments made through a TreeListNode reference
	    /// propagate. An unchanged value returns at once. Otherwise, when attached to a view,
	    /// PopulateCheck is started through the delegate's BeginInvoke and runs asynchronously, so
	    /// children may not be updated yet when the setter returns.
	    /// </summary>
	    public new bool Checked {
            get { return base.Checked; }
            set {
                if (base.Checked == value) return;
				base.Checked = value;

				if (TreeListView != null) {
                    new MethodInvoker(PopulateCheck).BeginInvoke(null, null);
                }
            }
        }

        /// <summary>
        /// Runs off the caller's thread, so it marshals to the control's thread with Invoke before
        /// touching child nodes.
        /// </summary>
        private void PopulateCheck() {
            if (TreeListView.InvokeRequired) {
                TreeListView.Invoke(new MethodInvoker(PopulateCheckLT));
                return;
            }
            PopulateCheckLT();
        }

        /// <summary>
        /// Uses an equality test, so children follow only when CheckDirection is exactly Downwards.
        /// Each child's own Checked setter then repeats the step for its children, but only if its
        /// value actually changed.
        /// </summary>
        private void PopulateCheckLT() {
            if (TreeListView.CheckDirection == TreeListCheckDirections.Downwards) {
                foreach (var node in ReadOnlyNodes) {
                    node.Checked = base.Checked;
                }
            }
        }

        public int ImageIndexExpanded {
            get { return mImageIndexExpanded; }
            set { mImageIndexExpanded = value; }
        }
        public int ImageIndexCollapsed {
            get { return mImageIndexCollapsed; }
            set { mImageIndexCollapsed = value; }
        }

        /// <summary>
        /// Children start with no view; the view arrives when this node's TreeListView is assigned.
        /// imageIndex is both the initial image and the collapsed one that CollapseLT swaps back
        /// in.
        /// </summary>
        public TreeListNode(string text, int imageIndex, int expandedImageIndex, bool hidden)
            : base(text, imageIndex) {
            mNodes = new TreeListNodeCollection(null, this);
            Checked = false;
            mImageIndexCollapsed = imageIndex;
            mImageIndexExpanded = expandedImageIndex;
            mHidden = hidden;
        }

        public TreeListNode()
            : this(string.Empty) {}

        /// <summary>
        /// -1 for both image indices means the node shows no image in either state.
        /// </summary>
        public TreeListNode(string text)
            : this(text, -1, -1, false) {}

        /// <summary>
        /// Uses one image for both the expanded and the collapsed state.
        /// </summary>
        public TreeListNode(string text, int image, bool hidden)
            : this(text, image, image, hidden) {}

        /// <summary>
        /// The plus/minus slot is computed here: one small-icon width per level to the right of the
        /// row's left edge, offset by one pixel. For example, with 16-pixel icons, Level 2 and the
        /// row at (0,40), the slot is (33,41,16,16). Other portions share the standard enum's
        /// numbers, so they are cast and passed to the base.
        /// </summary>
        public Rectangle GetBounds(TreeListViewItemBoundsPortion portion) {
            if (portion == TreeListViewItemBoundsPortion.PlusMinus) {
                var p = GetBounds(ItemBoundsPortion.Entire).Location;
                return
                    new Rectangle(new Point((Level*SystemInformation.SmallIconSize.Width)+1+p.X, p.Y+1),
                                  SystemInformation.SmallIconSize);
            }
				return base.GetBounds((ItemBoundsPortion)portion);
        }

        /// <summary>
        /// Public entry that marshals itself to the control's thread, then re-applies the view's
        /// IsApplicable filter to this node's Hidden flag.
        /// </summary>
        public void UpdateState() {
            if (TreeListView == null) return;
            if (TreeListView.InvokeRequired) {
                TreeListView.Invoke(new MethodInvoker(UpdateState));
                return;
            }

            Hidden = !TreeListView.IsApplicable(DataObject);

            foreach (var node in ReadOnlyNodes) {
                UpdateStateLT();
            }
        }

        /// <summary>
        /// Must run on the control's thread with a non-null view. It re-evaluates Hidden for this
        /// node and then, depth-first, for every descendant.
        /// </summary>
        internal void UpdateStateLT() {
            Hidden = !TreeListView.IsApplicable(DataObject);
            foreach (var node in ReadOnlyNodes) {
                node.UpdateStateLT();
			}
		}

        /// <summary>
        /// A node that already has a row is scrolled to the top at once. Otherwise its ancestors
        /// are expanded from the root down, which inserts the rows above it. It is then scrolled to
        /// the top only if that produced a row for it, which a Hidden or filtered-out node may not
        /// get.
        /// </summary>
        public void MakeSureIsVisible() {
            if (TreeListView == null) {
                return;
            }
            if (TreeListView.InvokeRequired) {
                TreeListView.Invoke(new MethodInvoker(MakeSureIsVisible));
                return;
            }
            if (InView) {
                ListView.TopItem = this;
                return;
            }

            if (TreeListView != null) {
                ExpandParent(Parent);

                if (InView) {
                    ListView.TopItem = this;
                }
            }
        }
        /// <summary>
        /// Recurses before expanding so the outermost ancestor expands first. Expand does nothing
        /// for a node without a row, so a deeper ancestor can only expand after the one above it
        /// has inserted its row.
        /// </summary>
        private void ExpandParent(TreeListNode node)
		{
            if (node != null) {
                ExpandParent(node.Parent);
                node.Expanded = true;
            }
        }
        /// <summary>
        /// Reserves one extra indent step when plus/minus glyphs or checkboxes are enabled. For
        /// example, a Level 1 node with ShowPlusMinus gets IndentCount 2, while a root with neither
        /// gets 0.
        /// </summary>
        private void SetIndentation()
		{
            var level = Level;
            if (TreeListView != null) {
                if (TreeListView.ShowPlusMinus || TreeListView.CheckBoxes) {
                    ++level;
                }
            }
            IndentCount = level;
        }

        /// <summary>
        /// Iterates backwards because ShowLT inserts each child directly below the parent row:
        /// showing C, then B, then A leaves the rows in the order A, B, C. Children failing the
        /// view's IsApplicable filter get no row.
        /// </summary>
        private void ShowItems(ReadOnlyCollection<TreeListNode> nodes)
		{
            if (TreeListView == null) {
                return;
            }
            for (var i = nodes.Count-1; i >= 0; --i) {
	            if (TreeListView.IsApplicable(nodes[i].DataObject)) nodes[i].Show();
            }
            // This second pass shows the children of expanded children only after all siblings
            // have rows, so each subtree lands under its own parent row.
            for (var i = nodes.Count-1; i >= 0; --i) {
                if (nodes[i].Expanded) {
                    ShowItems(nodes[i].ReadOnlyNodes);
                }
            }
        }

        // Recursion to hide all children nodes
        private void HideItems(ReadOnlyCollection<TreeListNode> nodes) {
            if (TreeListView == null) {
                return;
            }
            // Each Hide also removes that child's own descendant rows through HideLT, so the whole
            // subtree leaves the list. Expanded flags are kept for a later re-expand.
            foreach (var node in nodes) {
                node.Hide();
            }
        }

        /// <summary>
        /// Returns without recording the state when the node has no row, so setting Expanded on an
        /// unshown node leaves it collapsed.
        /// </summary>
        private void Expand() {
            if ((! InView) || (TreeListView == null)) return;
            if (TreeListView.InvokeRequired) {
                TreeListView.Invoke(new MethodInvoker(ExpandLT));
                return;
            }
            ExpandLT();
        }

        /// <summary>
        /// Leaf nodes return before the flag and image change, so they never report Expanded.
        /// BeginUpdate and EndUpdate bracket the row inserts.
        /// </summary>
        private void ExpandLT() {
			if (Nodes.Count == 0) return;

			BeginUpdate();

			ImageIndex = mImageIndexExpanded;
			mExpanded = true;
			ShowItems(ReadOnlyNodes);

			EndUpdate();
		}

        /// <summary>
        /// Unlike Expand, this does not require a row, so a node that is not shown can still be
        /// marked collapsed.
        /// </summary>
        private void Collapse() {
            if (TreeListView == null) {
                return;
            }
            if (TreeListView.InvokeRequired) {
                TreeListView.Invoke(new MethodInvoker(CollapseLT));
                return;
            }
            CollapseLT();
        }

        /// <summary>
        /// Clears the flag and swaps in the collapsed image, then removes the child rows. The
        /// children keep their own Expanded flags, so a later expand brings their rows back too.
        /// </summary>
        private void CollapseLT() {
			if (Nodes.Count == 0) return;

			BeginUpdate();

			ImageIndex = mImageIndexCollapsed;
			mExpanded = false;

			HideItems(ReadOnlyNodes);

			EndUpdate();
		}

        private void Show() {
            if (TreeListView == null) {
                return;
            }
            if (TreeListView.InvokeRequired) {
                TreeListView.Invoke(new MethodInvoker(ShowLT));
                return;
            }
            ShowLT();
        }

        // Makes sure that the node is shown in the tree,
        // adding its visual representation in the list if the parent node is expanded		
        private void ShowLT() {
            if (TreeListView == null) {
                return;
            }
            if (Hidden) { // Should be completely hidden
                return;
            }
            // A node that already has a row is left where it is.
            if (InView) return;
			// Node should be visible

			SetIndentation();

            // Roots are appended at the end of the list.
            if (Parent == null) {
                TreeListView.Items.Add(this);
            }
			else {
				// IndexOf gives -1 when the parent has no row, so an index of 0 means there is
				// nowhere to attach this row, and nothing is inserted.
				var index = TreeListView.Items.IndexOf(Parent) + 1;
				if (index == 0) return;
				// A parent on the last row gets this row appended after it.
				if (index >= TreeListView.Items.Count) {
					TreeListView.Items.Add(this);
				}
				else {
					TreeListView.Items.Insert(index, this);
				}
			}

            // Re-adds the child rows of a node that was left expanded; the row just added lets
            // Expand pass its row check.
            if (Expanded) {
                Expand();
            }
        }

        /// <summary>
        /// Used by the Hidden setter, HideItems and the collection's ClearItems; it marshals to the
        /// control's thread.
        /// </summary>
        internal void Hide() {
            if (TreeListView == null) {
                return;
            }
            if (TreeListView.InvokeRequired) {
                TreeListView.Invoke(new MethodInvoker(HideLT));
                return;
            }
            HideLT();
        }

        private void HideLT() {
            if (TreeListView == null) {
                return;
            }

            if (!InView) return;

			// Descendant rows go first, then the selection is cleared and this row is removed. A
			// node without a row does nothing.
			HideItems(ReadOnlyNodes);

			if (Selected) {
	 			Selected = false;
      		}
      		TreeListView.Items.Remove(this);
		}

        private void BeginUpdate() {
            if (TreeListView != null) {
                if (TreeListView.InvokeRequired) {
                    TreeListView.Invoke(new MethodInvoker(TreeListView.BeginUpdate));
                    return;
                }
                TreeListView.BeginUpdate();
            }
        }

        private void EndUpdate() {
            if (TreeListView != null) {
                if (TreeListView.InvokeRequired) {
                    TreeListView.Invoke(new MethodInvoker(TreeListView.EndUpdate));
                    return;
                }
                TreeListView.EndUpdate();
            }
        }

        /// <summary>
        /// Skipped while the view's Updating count is above zero. The plus/minus glyph is painted
        /// last, over the connecting lines.
        /// </summary>
        internal void DrawFirstSubItem(Graphics graph)
        {
	        if (TreeListView == null || TreeListView.Updating > 0) return;

            DrawIntermediateState(graph);
            DrawPlusMinusLines(graph);
            DrawPlusMinus(graph);
        }

        /// <summary>
        /// Forces the view to repaint its invalidated areas now.
        /// </summary>
        internal void Redraw() {
            if (TreeListView != null) {
                TreeListView.Update();
            }
        }

        /// <summary>
        /// Draws a filled navy square only for an Indeterminate node, when checkboxes are shown,
        /// Updating is zero and the first column is wider than Level+2 icon widths. The square sits
        /// 14 pixels left of the icon, inset 5 pixels; for example, icon bounds at (50,20) with
        /// height 16 give a 6x6 square at (36,25).
        /// </summary>
        internal void DrawIntermediateState(Graphics graph)
		{
			if ((! InView) // This node was removed from view
				|| (TreeListView == null)) return;

			if (! TreeListView.CheckBoxes) return;
			if (TreeListView.Updating > 0) return;
			if (CheckState != CheckState.Indeterminate) return;
			if (TreeListView.Columns[0].Width <= (Level + 2) * SystemInformation.SmallIconSize.Width) return;

			var bounds = GetBounds(ItemBoundsPortion.Icon);
			graph.FillRectangle(Brushes.Navy, bounds.Left - 14, bounds.Top + 5,
				bounds.Height - 10, bounds.Height - 10);
		}

        /// <summary>
        /// Draws a glyph only when at least one child is not Hidden: the minus when expanded, the
        /// plus otherwise, inside the PlusMinus bounds. The first column must be at least Level+1
        /// icon widths wide, for example 48 pixels for Level 2 with 16-pixel icons.
        /// </summary>
        private void DrawPlusMinus(Graphics graph) {
            if (TreeListView == null) {
                return;
            }
            if (!TreeListView.ShowPlusMinus) {
                return;
            }
            if (TreeListView.Columns[0].Width < ((Level+1 ) * SystemInformation.SmallIconSize.Width)) {
                return;
            }

            Bitmap plusMinus = null;
            var atLeastOneNodeIsVisible = false; 

            if (Nodes.Count > 0) {
                foreach (var node in ReadOnlyNodes) {
                    if (! node.Hidden) {
                        atLeastOneNodeIsVisible = true;
                        break;
                    }
                }
            }
            if (atLeastOneNodeIsVisible) {
                plusMinus = Expanded ? Resources.Minus : Resources.Plus;
            }
            if (plusMinus != null) {
                var bounds = GetBounds(TreeListViewItemBoundsPortion.PlusMinus);
                using (var imgAttributes = new ImageAttributes()) {
                    // White is keyed out, so the glyph's white pixels leave the row background
                    // visible.
                    imgAttributes.SetColorKey(Color.White, Color.White);
                    graph.DrawImage(plusMinus, bounds, 0, 0, SystemInformation.SmallIconSize.Width, SystemInformation.SmallIconSize.Height, GraphicsUnit.Pixel, imgAttributes);
                }
            }
        }

        /// <summary>
        /// Draws three pieces in the first column: a vertical line through the center of this
        /// node's plus/minus slot, a horizontal stub from that center to the slot's right edge, and
        /// a vertical guide for each ancestor level that still has a later row at that level.
        /// </summary>
        private void DrawPlusMinusLines(Graphics g) {
            if ((! (InView)) || (TreeListView == null)) return;

			if (! TreeListView.ShowPlusMinusLines) return;
			if (TreeListView.Columns.Count == 0) return;

			var level = Level;
			var ptrPlusMinus = GetBounds(TreeListViewItemBoundsPortion.PlusMinus);
			var ptrEntire = GetBounds(TreeListViewItemBoundsPortion.Entire);

			var hBrush = new HatchBrush(HatchStyle.Percent50, Color.LightBlue, BackColor);
			var pen = new Pen(hBrush);

			var topPoint = new Point(ptrPlusMinus.Right-SystemInformation.SmallIconSize.Width/2-1, ptrEntire.Top);
			var bottomPoint = new Point(topPoint.X, ptrEntire.Bottom);

			// With no row above at this depth or shallower, as for the first row of the list, the
			// line starts at the row's middle.
			if (!HasLevelBeforeItem(level)) {
				topPoint.Y += SystemInformation.SmallIconSize.Height/2;
			}

			// With no later row at this depth before a shallower one, this node ends its branch,
			// so the line stops half an icon height plus one pixel above the row's bottom.
			if (!HasLevelAfterItem(level)) {
				bottomPoint.Y -= SystemInformation.SmallIconSize.Height/2+1;
			}

			if (TreeListView.Columns[0].Width > ((Level+1) * SystemInformation.SmallIconSize.Width)) {
				g.DrawLine(pen, topPoint, bottomPoint);
			}

			topPoint = new Point(ptrPlusMinus.Right-SystemInformation.SmallIconSize.Width/2-1,
				GetBounds(TreeListViewItemBoundsPortion.Entire).Top+SystemInformation.SmallIconSize.Height/2);
			bottomPoint = new Point(ptrPlusMinus.Right+1, topPoint.Y);			

			if (TreeListView.Columns[0].Width > ((Level + 1) * SystemInformation.SmallIconSize.Width)) {
				g.DrawLine(pen, topPoint, bottomPoint);
			}

			// The guide's x for level i is the center of the i-th icon-width column; for example,
			// with 16-pixel icons, level 1 sits 24 pixels right of the row's left edge.
			for (var i = level - 1; i > -1; --i) {
				if (!HasLevelAfterItem(i)) continue;

				topPoint = new Point((SystemInformation.SmallIconSize.Width*((2*i)+1))/2+ptrEntire.X, ptrEntire.Top);
				bottomPoint = new Point(topPoint.X, ptrEntire.Bottom);

				if (TreeListView.Columns[0].Width > ((i + 1) * SystemInformation.SmallIconSize.Width)) {
					g.DrawLine(pen, topPoint, bottomPoint);
				}
			}

			pen.Dispose();
			hBrush.Dispose();
		}

        /// <summary>
        /// Scans the rows below in list order. The first row exactly at the given level gives true;
        /// a shallower row reached first means the branch ended and gives false. Every row in the
        /// list is assumed to be a TreeListNode.
        /// </summary>
        private bool HasLevelAfterItem(int level) {
            if (TreeListView == null) {
                return false;
            }

            for (int i = Index + 1; i < TreeListView.Items.Count; i++) {
                var intItemLevel = (TreeListView.Items[i] as TreeListNode).Level;

                if (intItemLevel == level) {
                    return true;
                }
                if (intItemLevel < level) {
                    return false;
                }
            }
            return false;
        }

        /// <summary>
        /// Scans the rows above and returns true at the first one at the given level or shallower;
        /// if the rows above are all deeper, or there are none, the result is false.
        /// </summary>
        private bool HasLevelBeforeItem(int level) {
            if (TreeListView == null) {
                return false;
            }

            for (int i = Index - 1; i > -1; i--) {
                if ((TreeListView.Items[i] as TreeListNode).Level <= level) {
                    return true;
                }
            }
            return false;
        }

	    /// <summary>
	    /// With a DataObject, gives one tab-separated line indented by one tab per level and ending
	    /// in CRLF. For example, Level 1 with subitems a and b gives a tab, a, a tab, b and CRLF.
	    /// </summary>
	    public override string ToString() {
            if (DataObject == null) return base.ToString();

			// Displays in a row with tabs for simple text copying - displays all columns
			var sb = new StringBuilder();
			sb.Append('\t', Level);
			sb.Append(SubItems[0].Text);

			for (var i = 1; i < SubItems.Count; i++) {
				sb.Append('\t');
				sb.Append(SubItems[i].Text);
			}

			sb.Append("\r\n");

			return sb.ToString();
		}

    }
}
