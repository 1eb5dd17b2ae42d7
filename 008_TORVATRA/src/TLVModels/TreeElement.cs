/*
 * Represents a node in a category and item tree of data models and keeps a three-state check mark
 * consistent across the node, its descendants and its ancestors. Setting IsSelected on an active
 * node pushes the value down to the children and derives the node's own state from what they
 * accepted. It reports that state to the DMAbstractModel manager and, for the node where the
 * change began, recomputes each ancestor. The manager's NeedToRefreshParentNodes flag stops nested
 * child updates from repeating that upward walk. GetOrCreateChildNode and AddChild build the tree
 * and its parent links.
 */
using System;
using System.Collections.Generic;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Interface;

namespace TORVATRA.TLVModels
{
    using System.Collections;
    using System.Windows.Forms;

    using TORVATRA.Driver.Abstract;

    public class TreeElement
    {
        #region Variables
        private List<TreeElement> sibilingNodes;
        private List<TreeElement> children;
        private TreeElement parent;
        private string name;
        private string description;
        private string languages;
        private string suppliers;
        private List<IType> types;
        private CheckState isselected;
        /// <summary>
        /// Inactive nodes ignore writes to IsSelected entirely.
        /// </summary>
        private bool isactive = false;
        private TreeElementType nodeType;
        /// <summary>
        /// True only on the node whose IsSelected assignment began a cascade, and only until its
        /// ancestors have been refreshed.
        /// </summary>
        private bool isStartNode = false;
        /// <summary>
        /// Handed on to every node created by GetOrCreateChildNode; it receives selection
        /// notifications and holds the cascade flag.
        /// </summary>
        private DMAbstractModel manager;
        private String mCannnotInstallMessage = String.Empty;
        private DataModelStateEnum mState;
        #endregion

        #region Properties
        public List<TreeElement> SibilingNodes
        {
            get { return this.sibilingNodes; }
        }
        public List<TreeElement> Children
        {
            get { return this.children; }
        }
        public TreeElement Parent
        {
            get { return this.parent; }
        }

        public String Name
        {
            get { return this.name; }
            set { this.name = value; }
        }

        public string Description
        {
            get { return this.description; }
            set { this.description = value; }
        }

        public string Languages
        {
            get { return this.languages; }
            set { this.languages = value; }
        }

        public string Suppliers
        {
            get { return this.suppliers; }
            set { this.suppliers = value; }
        }

        public List<IType> Types
        {
            get { return this.types; }
            set { this.types = value; }
        }

        public CheckState IsSelected
        {
            set
            {
                if (this.isactive)
                {
                    // Only the first node in a cascade that has a parent takes the start role.
                    // Children set recursively below see the flag already raised and skip the
                    // upward walk.
                    if (!this.manager.NeedToRefreshParentNodes && this.parent != null)
                    {
                        this.manager.NeedToRefreshParentNodes = true;
                        this.isStartNode = true;
                    }

                    // Children are updated first, so this node's state reflects what they actually
                    // accepted, which may differ from the requested value.
                    this.isselected = this.UpdateChildrenAndOwnStatus(value);

                    switch (this.isselected)
                    {
                        case CheckState.Checked:
                            this.manager.NodeSelected(this);
                            break;
                        case CheckState.Indeterminate:
                            this.manager.NodeIndeterminate(this);

                            break;
                        default:
                            this.manager.NodeUnselected(this);

                            break;
                    }

                    if (this.isStartNode)
                    {
                        // Ancestors are recomputed bottom-up, so each one counts its child's fresh
                        // state. For example, unchecking one of two checked leaves makes their
                        // parent Indeterminate and then the grandparent Indeterminate as well.
                        TreeElement tmpparent = Parent;
                        while (tmpparent != null)
                        {
                            tmpparent.UpdateOwnSelectionStatusBasedOnChildren();
                            tmpparent = tmpparent.Parent;
                        }
                        this.isStartNode = false;
                        this.manager.NeedToRefreshParentNodes = false;
                    }
                }
            }

            get
            {
                return this.isselected;
            }
        }

        public bool IsActive
        {
            get
            {
                return this.isactive;
            }

            // Activating a node also activates every inactive ancestor through this recursive
            // setter; deactivating a node does not propagate.
            set
            {
                this.isactive = value;
                if (this.Parent != null && !this.Parent.isactive && this.isactive)
                {
                    this.Parent.IsActive = true;
                }
            }
        }

        public TreeElementType NodeType
        {
            get
            {
                return this.nodeType;
            }

            set
            {
                this.nodeType = value;
            }
        }

        public string CannotInstallMessage
        {
            get { return this.mCannnotInstallMessage; }
            set { this.mCannnotInstallMessage = value; }
        }

        public DataModelStateEnum State
        {
            get { return this.mState; }
            set { this.mState = value; }
        }
        #endregion

        #region Constructors
        /// <summary>
        /// A new node starts as a category with no parent, empty child and type lists, and the
        /// default Unchecked selection.
        /// </summary>
        public TreeElement(string Name, DMAbstractModel manager)
        {
            this.name = Name;
            this.manager = manager;
            this.children = new List<TreeElement>();
            this.types = new List<IType>();
            this.nodeType = TreeElementType.Category;
            this.sibilingNodes = new List<TreeElement>();
        }
        #endregion

        #region Methodes
        /// <summary>
        /// Returns the first existing child whose name matches by case-sensitive ordinal equality.
        /// Otherwise it appends a new child that shares this node's manager, so repeated paths
        /// reuse the same nodes.
        /// </summary>
        public TreeElement GetOrCreateChildNode(string name)
        {
            foreach (TreeElement child in this.children)
            {
                if (child.Name.Equals(name))
                {
                    return child;
                }
            }
            TreeElement element = new TreeElement(name, this.manager);
            element.parent = this;
            this.children.Add(element);
            return element;
        }

        /// <summary>
        /// Appends the child without checking for duplicates and sets the child's parent to this
        /// node.
        /// </summary>
        public void AddChild(TreeElement child)
        {
            if (this.children == null)
            {
                this.children = new List<TreeElement>();
            }

            child.parent = this;
            this.children.Add(child);
        }

        /// <summary>
        /// Collects, depth first, the Types of every leaf below this node, or of this node itself
        /// if it is a leaf, regardless of check state. Inner nodes contribute no types of their
        /// own.
        /// </summary>
        public void GetCheckedNodes(List<IType> list)
        {
            if (this.children == null || this.children.Count == 0)
            {
                list.AddRange(this.types);
                return;
            }

            foreach (TreeElement element in this.children)
            {
                element.GetCheckedNodes(list);
            }
        }

        /// <summary>
        /// Sorts depth first: each child's subtree is ordered before this node's own child list is
        /// sorted.
        /// </summary>
        public void Sort(IComparer<TreeElement> comparer)
        {
            foreach (TreeElement node in this.children)
            {
                node.Sort(comparer);
            }

            this.children.Sort(comparer);
        }

        /// <summary>
        /// Treats two nodes as the same when their names match ignoring case and they are either
        /// both roots or have parents whose names match ignoring case. For example, Docs under Root
        /// matches docs under ROOT, but a root never matches a child. Ancestors above the parent
        /// are not compared.
        /// </summary>
        public bool Compare(TreeElement treeElement)
        {
            if (treeElement == null)
            {
                return false;
            }

            if (String.Compare(treeElement.Name, this.Name, StringComparison.InvariantCultureIgnoreCase) != 0)
            {
                return false;
            }

            if (treeElement.Parent == null && this.Parent == null)
            {
                return true;
            }

            if (treeElement.Parent != null && this.Parent != null
                    && String.Compare(treeElement.Parent.Name, this.Parent.Name, StringComparison.InvariantCultureIgnoreCase) == 0)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Called only while walking up from a start node, so this node always has at least one
        /// child. Any mix other than all Checked or all Unchecked, including a single Indeterminate
        /// child, gives Indeterminate.
        /// </summary>
        private void UpdateOwnSelectionStatusBasedOnChildren()
        {
            int selectedChildren = 0;
            int partialyChildren = 0;
            int unselectedChildren = 0;

            foreach (TreeElement child in this.children)
            {
                switch (child.IsSelected)
                {
                    case CheckState.Checked:
                        selectedChildren++;
                        break;
                    case CheckState.Unchecked:
                        unselectedChildren++;
                        break;
                    case CheckState.Indeterminate:
                        partialyChildren++;
                        break;
                }
            }

            int numberOfNodes = this.children.Count;

            if (selectedChildren == numberOfNodes)
            {
                this.isselected = CheckState.Checked;
                this.manager.NodeSelected(this);
            }
            else if (unselectedChildren == numberOfNodes)
            {
                this.isselected = CheckState.Unchecked;
                this.manager.NodeUnselected(this);
            }
            else
            {
                this.isselected = CheckState.Indeterminate;
                this.manager.NodeIndeterminate(this);
            }
        }

        /// <summary>
        /// Pushes the status to every child and counts the states they end up in; an inactive child
        /// keeps its old state. For example, checking a node whose three children include one
        /// inactive Unchecked child gives two Checked and one Unchecked, so the node becomes
        /// Indeterminate. A leaf simply takes the requested status.
        /// </summary>
        private CheckState UpdateChildrenAndOwnStatus(CheckState status)
        {
            int selectedChildren = 0;
            int partialyChildren = 0;
            int unselectedChildren = 0;
            foreach (TreeElement child in this.children)
            {
                child.IsSelected = status;
                switch (child.IsSelected)
                {
                    case CheckState.Checked:
                        selectedChildren++;
                        break;
                    case CheckState.Unchecked:
                        unselectedChildren++;
                        break;
                    case CheckState.Indeterminate:
                        partialyChildren++;
                        break;
                }
            }

            if (this.children != null && this.children.Count > 0)
            {
                int tmp = this.children.Count;

                if (selectedChildren == tmp)
                {
                    return CheckState.Checked;
                }
                if (unselectedChildren == tmp)
                {
                    return CheckState.Unchecked;
                }
                return CheckState.Indeterminate;
            }

            return status;
        }
        #endregion
    }
}
