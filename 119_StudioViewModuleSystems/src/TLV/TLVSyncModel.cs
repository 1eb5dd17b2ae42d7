/*
 * Builds the tree model for one side of a system comparison (main system, compared system or
 * status view) from a tree of CompareEntry objects, and serves it to the tree control through
 * ITreeModel. Insert walks the entry tree recursively. For each entry it reuses an existing node
 * or creates one through a node helper, hangs it under the nearest visible ancestor node, re-sorts
 * the siblings with TLVSyncElementSorter and raises NodesInserted. Every created node is recorded
 * in a flat list used to look nodes up by element or by entry, and that list is rebuilt from the
 * inserted subtree once the walk ends.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq;

using Melrovex.TLV.Tree;

using Studio.View.Module.General.NodeHelper;
using Studio.View.Module.General.TLV;
using Studio.Data.Model;
using Studio.View.Module.General.TLV.Elements;
using Studio.View.Module.Systems.Managers.Compare;
using Studio.Data.Model.Configuration;

namespace Studio.View.Module.Systems.TLV
{
	public class TLVSyncModel : ITreeModel
	{
        /// <summary>
        /// Node helpers keyed by type name; CreateNode picks one for each element that is not an
        /// EmptyElement.
        /// </summary>
        private NodeHelperCollection mHelpers;

		public TLVSyncModel(NodeHelperCollection helpers)
		{
            mHelpers = helpers;
		}

		/// <summary>
		/// Lookup list for FindNodeInFlatList. CreateNode appends every node it makes, hidden ones
		/// too, and UpdateFlatList replaces the contents with the nodes attached below one node.
		/// </summary>
		private readonly List<TLVElement> mFlatList = new List<TLVElement>();
        public ReadOnlyCollection<TLVElement> FlatList 
        {
            get
            {
                return mFlatList.AsReadOnly();
            }
        }

        /// <summary>
        /// Top-level nodes; the first node added without a visible parent becomes Root.
        /// </summary>
        private readonly List<TLVElement> mElements = new List<TLVElement>();

        public TLVElement Root
        {
            get
            {
                if (mElements.Count > 0)
                    return mElements[0];
                else
                    return null;
            }
        }
        
        public event EventHandler<TreeModelEventArgs> NodesChanged;
        public event EventHandler<TreeModelEventArgs> NodesInserted;
        public event EventHandler<TreeModelEventArgs> NodesRemoved;
        public event EventHandler<TreePathEventArgs> StructureChanged;

        public TLVElement Insert(CompareEntry entry, SyncTree constructedTree = SyncTree.MainSystem)
        {
            if (entry == null)
                return null;

            TLVElement element = null;

            element = InsertElement(entry, constructedTree);

            // After the recursive walk, the flat list holds only the returned node and the nodes
            // now attached below it, in pre-order.
            UpdateFlatList(element);
                            
            return element;
        }

        public TLVElement InsertElement(CompareEntry entry, SyncTree constructedTree = SyncTree.MainSystem)
        {
            if (entry == null)
                return null;

            // The parent's element is taken from the same side of the comparison as the entry's
            // element, so both are matched against this tree's nodes.
            IElement element = GetElement(entry, constructedTree);
            IElement parent = GetElement(entry.Parent, constructedTree);
            try
            {
                TLVElement currenNode = null;

                if (mFlatList.Count > 0)
                {
                    // An entry whose element already has a node is not recreated; only its
                    // children are walked again.
                    currenNode = FindNodeInFlatList(element);
                }

                if (currenNode == null)
                {
                    currenNode = CreateNode(entry, constructedTree);
                    if (currenNode != null)
                    {
                        TLVElement parentNode = null;
                        if (mElements.Count > 0)
                        {
                            // The first node created always goes to the top level, because the
                            // parent is looked up only once the tree has nodes.
                            parentNode = FindNodeInFlatList(parent);
                        }

                        // AddNode skips hidden nodes, but they stay in the flat list so their
                        // descendants can climb past them to a visible ancestor.
                        AddNode(parentNode, currenNode);

                        if (!currenNode.IsHidden)
                        {
                            int handleIndex = 0;
                            if (currenNode.Parent != null)
                            {
                                // The index is read before sorting, at the position where AddNode
                                // appended the node. A top-level node reports index 0 and sorts
                                // its own children instead.
                                handleIndex = currenNode.Parent.Children.IndexOf(currenNode);
                                currenNode.Parent.Sort(new TLVSyncElementSorter());
                            }
                            else
                            {
                                currenNode.Sort(new TLVSyncElementSorter());
                            }

                            TreeModelEventArgs args = new TreeModelEventArgs(GetPath(currenNode.Parent), new int[] { handleIndex }, new object[] { currenNode });
                            OnNodesInserted(args);
                        }
                    }
                }

                // Children are walked even when this node is hidden or already existed, so
                // descendants of a hidden node still appear, attached to its nearest visible
                // ancestor.
                foreach (var child in entry.Children)
				{                    
                    InsertElement(child, constructedTree);
				}

                if (currenNode != null)
                    return currenNode;
            }
            catch (Exception)
            {
            }
            // Any exception thrown while building this entry or its subtree is caught, and null is
            // returned.
            return null;
        }

        private TLVElement CreateNode(CompareEntry entry, SyncTree constructedTree)
        {
            IElement element = GetElement(entry, constructedTree);
            TLVElement ret = null;
            
            // Status-tree nodes use the main element, show the entry's status text and are drawn
            // red whatever the status.
            if (constructedTree == SyncTree.StatusTree)
            {
                ret = new StatusTLVElement(element, entry.StatusText);
                ret.IsHidden = IsHidden(entry, constructedTree);
                ret.ForeColor = Color.Red;
            }
            else if (element is EmptyElement)
		    {
                 ret = new EmptyTLVElement(element);
                 ret.IsHidden = IsHidden(entry, constructedTree);
            }
            else
            {
                // Helpers are looked up in this order: the exact TypeId, then the runtime type's
                // full name, then TypeId cut at its last comma, and finally the first helper.
                // Example: a TypeId "Ns.Bay, Asm" with no helper of its own is tried as "Ns.Bay".
                int index = element.TypeId.LastIndexOf(',');
                if (mHelpers.Contains(element.TypeId))
                {
                    ret = mHelpers[element.TypeId].CreateTLVElement(element);
                }
                else if (mHelpers.Contains(element.GetType().ToString()))
			    {
                    ret = mHelpers[element.GetType().ToString()].CreateTLVElement(element);
			    }
                else if (index != -1)
                {
                    ret = mHelpers[element.TypeId.Substring(0, index)].CreateTLVElement(element);
                }
                else
			    {
				    ret = mHelpers[0].CreateTLVElement(element);
			    }
                if (ret != null)
                {
                    // The tooltip is chosen by side; the status tree never reaches this branch.
                    ret.ToolTip = constructedTree == SyncTree.MainSystem ? entry.MainElementToolTip : entry.ComparedElementToolTip;
                    ret.ForeColor = SetFontColour(entry.Status);
                }
            }

            if (ret != null)
            {
                ret.NodeFont = ret.DefaultViewFont;
                // System-level nodes are bold except in the status tree.
                if (ret.Data.Data != null && ret.Data.Data.Level == SystemStructureLevelEnum.System && constructedTree != SyncTree.StatusTree)
                {
                    ret.NodeFont = ret.BoldViewFont;
                }
                // The entry stored in Tag is what TLVSyncElementSorter and
                // FindNodeInFlatList(CompareEntry) read back.
                ret.Tag = entry;
                mFlatList.Add(ret);
            }

            return ret;
        }

        private bool IsEntryDifferent(CompareEntry entry)
        {
            return entry.Status == CompareStatus.Diff ||
                   entry.Status == CompareStatus.MainMissing;
        }

        /// <summary>
        /// A node is hidden when the element on the other side of its entry is a device port; in
        /// the status tree it is hidden when either side is one.
        /// </summary>
        private bool IsHidden(CompareEntry entry, SyncTree compSystem)
        {
            switch (compSystem)
            {
                case SyncTree.MainSystem:
                    return entry.ComparedElement is DataDevicePort;
                case SyncTree.ComparedSystem:
                    return entry.MainElement is DataDevicePort;
                case SyncTree.StatusTree:
                    return entry.ComparedElement is DataDevicePort || entry.MainElement is DataDevicePort;
            }

            return false;
        }

        /// <summary>
        /// Red marks entries that differ, differ further down, or are missing on the main side;
        /// everything else is black.
        /// </summary>
        private Color SetFontColour(CompareStatus status)
        {
            switch (status)
            {
                case CompareStatus.Diff:
                case CompareStatus.NestedDiff:
                case CompareStatus.MainMissing:
                    return Color.Red;
                case CompareStatus.Unknown:
                case CompareStatus.ComparedMissing:
                default:
                    return Color.Black;
            }
        }

        

        private IElement GetElement(CompareEntry compareEntry, SyncTree compSystem)
        {
            if (compareEntry == null)
                return null;

            // The status tree is built from the main side's elements.
            if (compSystem == SyncTree.MainSystem || compSystem == SyncTree.StatusTree)
                return compareEntry.MainElement;
            else
                return compareEntry.ComparedElement;
        }

        public TreePath GetPath(TLVElement node)
		{
			if (node == null || mElements == null || mElements.Count <= 0)
				return TreePath.Empty;

			Stack<object> stack = new Stack<object>();
			while (node != null)
			{
				stack.Push(node);
				node = node.Parent;
			}
			
			// Stack ToArray returns the last pushed item first, so the path runs from the
			// top-level node down to the given node.
			return new TreePath(stack.ToArray());
		}

        public TLVElement FindNodeInFlatList(IElement element) 
        {
            foreach (var item in mFlatList)
            {
                // Matches by reference, scanning the flat list linearly.
                if (item.Data.Data == element)
                    return item;
            }
            return null;
        }
        public TLVElement FindNodeInFlatList(CompareEntry entry)
        {
            if (entry == null)
                return null;

            foreach (var item in mFlatList)
            {
                if ((item.Tag as CompareEntry) == entry)
                    return item;
            }
            return null;
        }
		
		public IEnumerable GetChildren(TreePath treePath)
		{
            // A null last node means the root level, which is answered with the top-level list;
            // nodes without children return null.
            if (treePath.LastNode == null)
            {
                return mElements;
            }
            else
            {
                var tlvElement = treePath.LastNode as TLVElement;
                if (tlvElement == null || tlvElement.Children == null || tlvElement.Children.Count == 0)
                    return null;
                
                return tlvElement.Children;
            }
		}

		public bool IsLeaf(TreePath treePath)
		{
			TLVElement node = treePath.LastNode as TLVElement;

			if(node.Children == null || node.Children.Count == 0)
				return true;

			return false;
		}

		public void OnNodesChanged(TreeModelEventArgs e)
		{
			if (this.NodesChanged != null)
				this.NodesChanged(this, e);
		}

		public void OnNodesInserted(TreeModelEventArgs e)
		{
			if (this.NodesInserted != null)
				this.NodesInserted(this, e);
		}

		public void OnNodesRemoved(TreeModelEventArgs e)
		{
			if (this.NodesRemoved != null)
				this.NodesRemoved(this, e);
		}
		public void OnStructureChanged(TreeModelEventArgs e)
		{
			if (this.StructureChanged != null)
                this.StructureChanged(this, e);
		}

        private void AddNode(TLVElement parentNode, TLVElement elementNode)
        {
            // Hidden nodes are never attached. A hidden parent is replaced by the node of its
            // element's parent, repeatedly, until a visible node or none is found; if none is
            // found, the node goes to the top level.
            if (elementNode == null || elementNode.IsHidden)
			{
                return;
			}

			while (parentNode != null && parentNode.IsHidden)
			{
				parentNode = FindNodeInFlatList(parentNode.Data.Data.Parent);
			}

			if (parentNode == null)
			{
				mElements.Add(elementNode);
				return;
			}

			parentNode.Children.Add(elementNode);
			elementNode.Parent = parentNode;
        }
        /// <summary>
        /// Depth-first search by element reference through the nodes attached below root; hidden
        /// nodes are not among them.
        /// </summary>
        private TLVElement FindNode(TLVElement root, IElement element)
        {
            if (root.Data.Data == element)
                return root;

            foreach (TLVElement el in root.Children)
            {
                TLVElement ret = FindNode(el, element);
                if (ret != null)
                    return ret;
            }

            return null;
        }
        /// <summary>
        /// The whole list is cleared before refilling, so nodes outside element's attached subtree
        /// can no longer be found by FindNodeInFlatList.
        /// </summary>
        public void UpdateFlatList(TLVElement element)
        {
            if (element == null)
                return;

            if (mFlatList != null)
                mFlatList.Clear();

            FillFlatList(element);
        }

        private void FillFlatList(TLVElement tlvElement)
        {
            if (tlvElement == null)
                return;

            mFlatList.Add(tlvElement);

            if (tlvElement.Children.Count > 0)
            {
                foreach (TLVElement node in tlvElement.Children)
                {
                    FillFlatList(node);
                }
            }
        }
    }
}
