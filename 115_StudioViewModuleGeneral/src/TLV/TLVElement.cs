/*
 * A tree node that wraps an IElementProxy and holds its display data (text, fonts, tooltip,
 * colour), its Parent and Children links, and a tri-state check value. Setting IsSelected first
 * pushes the new value down through each child's own setter. It then takes this node's state from
 * the children's results and recomputes every ancestor up to the root. An optional shared
 * INodeSelector counts each setter call and may veto checking a user-data-folder node. Refresh
 * rebuilds the name, tooltip and text from the proxy and settings and then refreshes the
 * descendants, while Sort orders the children recursively.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;
using System.Drawing;
using System.Text;
using Melrovex.Globalization;
using Studio.Data.Library;

namespace Studio.View.Module.General.TLV
{
    using Studio.Data.Model.Configuration;
    using Studio.Security;
    using Studio.Settings.Properties;
    using Studio.View.Module.General.TLV.Elements.ConnectionsFolder;
    using Studio.View.Module.General.TLV.Elements.FileFolder;

    public class TLVElement
    {
        #region Fields

        private const string FontName = "Tahoma";
        private IElementProxy mData;
        private INodeSelector nodeSelector;

        /// <summary>
        /// Backing field for IsSelected; UpdateParentCheckState writes it directly on ancestors so
        /// that recomputing a parent does not cascade back down into its children.
        /// </summary>
        private CheckState isSelected;

        /// <summary>
        /// The node's own active flag; IsActive also reports true when any descendant is active.
        /// </summary>
        private bool isActiveInternal;

        #endregion

        #region Constructors

        /// <summary>
        /// With a null proxy, Text, Name and ToolTip stay null.
        /// </summary>
        public TLVElement(IElementProxy proxy)
        {
            // This font is used for all elements when this attribute is not explicitly filled.
            this.DefaultViewFont = new Font(TLVElement.FontName, 8.25F, FontStyle.Regular, GraphicsUnit.Point, 238);
            this.BoldViewFont = new Font(TLVElement.FontName, 8.25F, FontStyle.Bold, GraphicsUnit.Point, 238);
            this.ItalicViewFont = new Font(TLVElement.FontName, 8.25F, FontStyle.Italic, GraphicsUnit.Point, 238);

            // Children starts as an empty list because IsSelected, IsActive and the check-state
            // helpers enumerate it without a null guard; the protected constructor leaves it
            // unset, so subclasses must assign it.
            this.Children = new List<TLVElement>();
            this.mData = proxy;
            this.NodeFont = this.DefaultViewFont;
            this.ForeColor = Color.Black;

            this.isActiveInternal = true;
            if (proxy != null)
            {
                this.Text = proxy.Name;
                this.Name = proxy.Name;
                // Example: name "Bay1" and description "Feeder" give "Bay1", a line break, then
                // "Feeder".
                this.ToolTip = string.Format(CultureInfo.InvariantCulture, "{0}{1}{2}", proxy.Name, System.Environment.NewLine, proxy.Description);
            }
        }

        protected TLVElement()
        {
            this.isActiveInternal = true;
        }

        /// <summary>
        /// Name is assigned after the chained constructor, so Text keeps the proxy name while Name
        /// takes the given one.
        /// </summary>
        public TLVElement(IElementProxy proxy, string name)
            : this(proxy)
        {
            this.Name = name;
        }

        #endregion

        #region Properties

        public INodeSelector NodeSelector
        {
            get
            {
                return this.nodeSelector;
            }

            set
            {
                this.nodeSelector = value;
            }
        }

        public List<TLVElement> Children { get; set; }

        public TLVElement Parent { get; set; }

        public Font DefaultViewFont { get; protected set; }

        public Font BoldViewFont { get; protected set; }

        public Font ItalicViewFont { get; protected set; }

        public IElementProxy Data
        {
            get
            {
                return this.mData;
            }
            set
            {
                this.mData = value;
            }
        }

        public ContextMenuStrip Menu { get; set; }

        public ToolStripMenuItem DefaultContextMenuItem { get; set; }

        public ToolStrip Toolbar { get; set; }

        public Font NodeFont { get; set; }

        public Color ForeColor { get; set; }

        public bool IsActive
        {
            get
            {
                // An inactive node still counts as active if any descendant is, e.g. an inactive
                // folder with one active child can be checked.
                if (!this.isActiveInternal)
                {
                    foreach (var item in this.Children)
                    {
                        if (item.IsActive)
                        {
                            return true;
                        }
                    }

                    return false;
                }

                return true;
            }

            set
            {
                this.isActiveInternal = value;
            }
        }

        public bool IsHidden { get; set; }

        public bool IsExpanded { get; set; }

        public CheckState IsSelected
        {
            get { return this.isSelected; }
            set
            {
                // When the node is inactive the assignment is dropped: isSelected, the children
                // and the parents all stay as they were.
                if (this.IsActive)
                {
                    if (NodeSelector != null)
                    {
                        // Every setter call increments the depth, including the recursive calls on
                        // children, and nothing here resets it; ImportNodeSelector treats a depth
                        // of 1 as the first step of a selection.
                        NodeSelector.SelectionDepth++;

                        // If the item has been unchecked from a import way check if is great to recheck it
                        if (this.Data is UserDataFolderProxy)
                        {
                            // Only user-data-folder nodes are asked; on a veto this node and its
                            // whole subtree are forced to Unchecked instead of the requested
                            // value.
                            if (!NodeSelector.CheckSelectCondition(this, value))
                            {
                                this.isSelected = UpdateChildrenCheckState(CheckState.Unchecked, this);

                                UpdateParentCheckState(this.Parent);
                                return;
                            }
                        }

                        // The stored state comes from what the children end up with, not from
                        // value: with three children where one is inactive and stays Unchecked,
                        // checking the node yields Indeterminate.
                        this.isSelected = UpdateChildrenCheckState(value, this);

                        UpdateParentCheckState(this.Parent);
                    }
                    else
                    {
                        this.isSelected = UpdateChildrenCheckState(value, this);

                        UpdateParentCheckState(this.Parent);
                    }
                }
            }
        }

        public string Text { get; set; }

        public string FullPathText
        {
            get
            {
                var aStringBuilder = new StringBuilder();
                for (var element = this; element != null; element = element.Parent)
                {
                    // Walks up to the root, prepending each Text: root "Station" with child "Bay1"
                    // gives "Station/Bay1/", and the trailing slash is trimmed.
                    aStringBuilder.Insert(0, string.Format("{0}/", element.Text));
                }

                return aStringBuilder.ToString().TrimEnd('/');
            }
        }

        public string Name { get; set; }

        public string ToolTip { get; set; }

        public object Tag { get; set; }

        #region Image Indexes

        /// <summary>
        /// Index of the image icon corresponding to an element in TLV Image List
        /// </summary>
        public virtual int IndexExpandedIcon
        {
            get
            {
                // -1 means no image; subclasses override both indexes.
                return -1;  // No expanded icon by default (image index to empty image)
            }
        }

        /// <summary>
        /// Index of the image icon corresponding to an element in TLV Image List
        /// </summary>
        public virtual int IndexIcon
        {
            get
            {
                return -1;  // No image icon by default
            }
        }

        #endregion Image Indexes

        #endregion

        #region Methods

        #region Override methods

        /// <summary>
        /// Update the state of the element
        /// </summary>
        public virtual void Refresh()
        {
            if (this.Data != null)
            {
                this.Name = this.Data.Name;

                var toolTipStringBuilder = new StringBuilder();
                // Tooltip reads "<localised type name>: <name>", with the description on a second
                // line only when it is non-empty.
                toolTipStringBuilder.AppendFormat(CultureInfo.InvariantCulture, "{0}: {1}", LanguageResources.GetString(this.Data.TypeName), this.Data.Name);
                if (!string.IsNullOrEmpty(this.Data.Description))
                {
                    toolTipStringBuilder.AppendFormat(CultureInfo.InvariantCulture, "\r\n{0}", this.Data.Description);
                }

                this.ToolTip = toolTipStringBuilder.ToString();
            }

            var displayName = this.Name;
            var predecessor = string.Empty;
            // Subclasses supply the predecessor; when the setting is on and a value exists the
            // text becomes e.g. "P1 [Bay1]".
            if (Settings.Default.ExplorerItemShowPredecessor && !string.IsNullOrEmpty(this.GetPredecessor()))
            {
                predecessor = string.Format(CultureInfo.InvariantCulture, "{0} [{1}]", this.GetPredecessor(), displayName);
            }
            else
            {
                predecessor = displayName;
            }

            if (Settings.Default.ExplorerItemShowACLevel && this.Data != null && this.Data.Data != null)
            {
                // The level is shown only for nodes whose proxy carries data.
                var effectiveAcl = Tools.GetElementEffectiveACLevel(this.Data.Data);
                // Only effective levels above -10 are shown; negative levels display as "D", so
                // own level -1 and effective level 3 give "Bay1 [AL:D/3]".
                if (effectiveAcl > -10)
                {
                    predecessor = string.Format(
                        CultureInfo.InvariantCulture,
                        "{0} [AL:{1}/{2}]",
                        predecessor,
                        this.Data.Data.ACLevel < 0 ? "D" : this.Data.Data.ACLevel.ToString(CultureInfo.InvariantCulture),
                        effectiveAcl < 0 ? "D" : effectiveAcl.ToString(CultureInfo.InvariantCulture));
                }
            }

            var isAccessible = this.Data != null && this.Data.Data != null && Tools.IsElementAccessible(this.Data.Data);
            // Text is reassigned only when the composed string differs from it.
            if (!predecessor.Equals(this.Text))
            {
                this.Text = predecessor;
            }

            // Each child's own Refresh also refreshes its subtree, and the helper recurses into
            // grandchildren before refreshing each child.
            this.UpdateChildFileTreeNodes(this.Children);
        }

        public void Sort(TLVElementSorter sorter)
        {
            if (this.Children == null)
            {
                return;
            }

            // Sorts this level first, then each child's children, so the whole subtree ends up
            // ordered depth-first.
            this.Children.Sort(sorter);
            foreach (var item in this.Children)
            {
                item.Sort(sorter);
            }
        }

        public virtual bool IsDefaultActionAllowed()
        {
            return true;
        }

        protected virtual string GetPredecessor()
        {
            return string.Empty;
        }

        #endregion

        #region Private methods

        private void UpdateChildFileTreeNodes(List<TLVElement> list)
        {
            if (list == null)
            {
                return;
            }

            foreach (var item in list)
            {
                this.UpdateChildFileTreeNodes(item.Children);
                item.Refresh();
            }
        }

        /// <summary>
        /// Assigns the value to each child through its IsSelected setter, so the change cascades,
        /// may be vetoed, and is ignored for inactive children; it then reads back each child's
        /// actual state and tallies the counts.
        /// </summary>
        private CheckState UpdateChildrenCheckState(CheckState newCheckStateValue, TLVElement element)
        {
            var checkedNode = 0;
            var IndeterminateNode = 0;
            var uncheckedNode = 0;

            foreach (var treeViewChildItem in element.Children)
            {
                treeViewChildItem.IsSelected = newCheckStateValue;

                switch (treeViewChildItem.IsSelected)
                {
                    case CheckState.Checked:
                        checkedNode++;
                        break;
                    case CheckState.Unchecked:
                        uncheckedNode++;
                        break;
                    case CheckState.Indeterminate:
                        IndeterminateNode++;
                        break;
                }
            }

            if ((element.Children != null) && (element.Children.Count > 0))
            {
                var nodeCount = element.Children.Count;

                // All children Checked gives Checked and all Unchecked gives Unchecked; any mix,
                // or any Indeterminate child, gives Indeterminate.
                if (checkedNode == nodeCount)
                {
                    return CheckState.Checked;
                }

                if (uncheckedNode == nodeCount)
                {
                    return CheckState.Unchecked;
                }

                return CheckState.Indeterminate;
            }

            // A leaf keeps the requested value, e.g. checking a leaf yields Checked.
            return newCheckStateValue;
        }

        /// <summary>
        /// Recomputes the parent from its children's current states without calling the setter,
        /// then repeats one level up until it reaches a node whose Parent is null.
        /// </summary>
        private void UpdateParentCheckState(TLVElement parentElement)
        {
            if (parentElement != null)
            {
                var checkedNode = 0;
                var IndeterminateNode = 0;
                var uncheckedNode = 0;

                foreach (var treeViewChildItem in parentElement.Children)
                {
                    switch (treeViewChildItem.IsSelected)
                    {
                        case CheckState.Checked:
                            checkedNode++;
                            break;
                        case CheckState.Unchecked:
                            uncheckedNode++;
                            break;
                        case CheckState.Indeterminate:
                            IndeterminateNode++;
                            break;
                    }
                }

                // If the parent's Children list is empty, both counts equal zero, so the parent
                // becomes Checked.
                var nodeCount = parentElement.Children.Count;

                if (checkedNode == nodeCount)
                {
                    parentElement.isSelected = CheckState.Checked;
                }
                else if (uncheckedNode == nodeCount)
                {
                    parentElement.isSelected = CheckState.Unchecked;
                }
                else
                {
                    parentElement.isSelected = CheckState.Indeterminate;
                }

                // The recursion stops at the root, whose Parent is null.
                this.UpdateParentCheckState(parentElement.Parent);
            }
        }
        #endregion

        #endregion
    }
}
