/*
 * Tree model that mirrors a hierarchy of IElement data as TLVElement nodes for a tree view. Nodes
 * are made by helpers chosen from the element's type, kept in a flat list for lookup by data
 * reference, and linked into top-level nodes and children. Hidden nodes are left out of the tree,
 * and their children hang on the nearest visible ancestor. Insert, Refresh and removal keep
 * siblings sorted and raise NodesInserted and NodesRemoved with TreePaths so the view can follow.
 * UpdateCascadeTLVLT combines these, pruning nodes whose data is detached before refreshing and
 * inserting sub-elements.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Forms;

using Melrovex.TLV.Tree;

using Studio.Data.Library;
using Studio.Data.Model;
using Studio.View.Module.General.NodeHelper;
using System.Collections;

namespace Studio.View.Module.General.TLV
{
	#region TreeModel Implementation
	public class TLVModel : ITreeModel
	{
        /// <summary>
        /// Handed to every node made by CreateNode. Set it before inserting, because nodes already
        /// created keep the value they got.
        /// </summary>
        public INodeSelector nodeSelector;

        /// <summary>
        /// Maps type keys to node helpers; it is set only by the NodeHelperCollection constructor
        /// and is needed by CreateNode.
        /// </summary>
        protected NodeHelperCollection mHelpers;
		#region collection
		/// <summary>
		/// Top-level nodes; Root, Sort, RefreshAllWithoutSorting and RemoveNode use only the first.
		/// </summary>
		readonly List<TLVElement> mElements = new List<TLVElement>();
		/// <summary>
		/// Holds every node CreateNode made, including hidden nodes that AddNode keeps out of the
		/// tree; FindNodeInFlatList searches it.
		/// </summary>
		protected readonly List<TLVElement> mFlatList = new List<TLVElement>();

		/// <summary>
		/// Read-only view over the live list, so later inserts and removals show through it.
		/// </summary>
		public ReadOnlyCollection<TLVElement> FlatList
		{
			get { return mFlatList.AsReadOnly(); }
		}

		public TLVElement Root
		{
			get
			{
				if (mElements.Count > 0)
					return mElements[0];

				return null;
			}
		}
		#endregion

		#region Constructor
		/// <summary>
		/// Wraps one ready node as the only root and leaves mHelpers unset.
		/// </summary>
		public TLVModel(TLVElement element)
		{
			mElements.Add(element);
		}

        public TLVModel(NodeHelperCollection helpers)
		{
			mHelpers = helpers;
		}
		#endregion

		#region Insert/Refresh Node
		/// <summary>
		/// Creates nodes for the element and all its sub-elements, then re-sorts the siblings of
		/// the returned node. Returns null for null input or when creation failed.
		/// </summary>
		public TLVElement Insert(IElement element)
		{
			if (element == null)
				return null;

			TLVElement retVal = null;

			retVal = InsertLT(element);

			if (retVal != null)
			{
				object[] a = null;
				if (retVal.Parent != null)
				{
					retVal.Parent.Sort( new TLVElementSorter() );
				}
				else
				{
					a = new object[] { mElements[0] };
				}
			}

			return retVal;
		}

        /// <summary>
        /// The view is told the node was removed and then inserted at its index after sorting, so a
        /// node whose sort position changed moves. Example: a node at index 0 that now sorts after
        /// two siblings is reinserted at index 2. An element with no node is ignored.
        /// </summary>
        public void Refresh(IElement element, bool refreshTLVElement = true)
		{
			TLVElement el = FindNodeInFlatList(element);
			if (el != null)
			{
				int n = 0;
				if (el.Parent != null)
					n = el.Parent.Children.IndexOf(el);
				// Dettach
				OnNodesRemoved(new TreeModelEventArgs(GetPath(el.Parent), new object[] { el }));
                if (refreshTLVElement)
				    el.Refresh();
				// Attach
				if (el.Parent != null)
				{
					el.Parent.Sort(new TLVElementSorter());
					n = el.Parent.Children.IndexOf(el);
				}
				else
				{
					// A top-level node has no sibling list here, so its own children are sorted
					// instead and index 0 is reported.
					el.Sort(new TLVElementSorter());
				}
				// Notify
				OnNodesInserted(new TreeModelEventArgs(GetPath(el.Parent), new int[] { n }, new object[] { el }));
			}
		}

        /// <summary>
        /// Find Children without sorting
        /// </summary>
        public void RefreshAllWithoutSorting()
        {
            if (mElements != null && mElements.Count > 0)
            {
                RefreshWithoutSorting(mElements[0]);
            }
        }
        /// <summary>
        /// Find Children without sorting
        /// </summary>
        public void RefreshWithoutSorting( TLVElement element )
        {            
            // No sort and no model events happen here.
            element.Refresh();
        }

        public TLVElement FindNodeInFlatList(IElement element)
		{
			foreach (TLVElement node in mFlatList)
			{
				// Matches by reference and returns the first node whose proxy wraps this exact
				// element; this is a linear scan over every created node.
				if (node.Data.Data == element)
					return node;
			}
			return null;
		}
		#endregion

        public void Sort()
		{
			if (mElements != null && mElements.Count > 0)
			{
				mElements[0].Sort(new TLVElementSorter());
			}
		}

		#region ITreeModel Members

        /// <summary>
        /// A path with no last node yields the top-level nodes; a node with no children yields null
        /// rather than an empty list.
        /// </summary>
        public IEnumerable GetChildren(TreePath treePath)
		{
            if (treePath.LastNode == null)
            {
                return mElements;
            }
            else if ((treePath.LastNode as TLVElement) != null && (treePath.LastNode as TLVElement).Children != null && (treePath.LastNode as TLVElement).Children.Count > 0)
            {
                return (treePath.LastNode as TLVElement).Children;
            }
            else
            {
                return null;
            }
            
		}

		public virtual bool IsLeaf(TreePath treePath)
		{
			TLVElement node = treePath.LastNode as TLVElement;
			if (node.Children == null || node.Children.Count == 0)
				return true;
			else
				return false;
		}

		public event EventHandler<TreeModelEventArgs> NodesChanged;

		public void OnNodesChanged(TreeModelEventArgs e)
		{
			if (null != NodesChanged)
				NodesChanged(this, e);
		}


		public event EventHandler<TreeModelEventArgs> NodesInserted;

		public void OnNodesInserted(TreeModelEventArgs e)
		{
			if (null != NodesInserted)
				NodesInserted(this, e);
		}


		public event EventHandler<TreeModelEventArgs> NodesRemoved;

		public void OnNodesRemoved(TreeModelEventArgs e)
		{
			if (null != NodesRemoved)
				NodesRemoved(this, e);
		}


		public event EventHandler<TreePathEventArgs> StructureChanged;

		public void OnStructureChanged(TreeModelEventArgs e)
		{
			if (null != StructureChanged)
				StructureChanged(this, e);
		}

		#endregion

		#region Refresh

        /// <summary>
        /// Prunes detached nodes under the element's node, or across every node if the element has
        /// none. It then refreshes the element's node, inserts sub-elements that lack a node and
        /// recurses into the rest. Sub-elements whose Parent is null are skipped.
        /// </summary>
        public void UpdateCascadeTLVLT( IElement element )
        {
            if (element == null) return;

            TLVElement el = FindNodeInFlatList(element);
            if (el != null)
            {
                RemoveNodesWithoutData(el);
            }
            else
            {
                RemoveNodesWithoutData();
            }            

            Refresh(element);

            foreach( IElement elData in element.Elements.AsReadOnly )
            {
                if (elData.Parent == null) continue;

                TLVElement elChild = FindNodeInFlatList(elData);
                if (elChild == null)
                {
                    Insert(elData);
                }
                else
                {
                    UpdateCascadeTLVLT(elData);
                }
            }            
        }
        
        #region RemoveNodesWithoutData
        /// <summary>
        /// Removes nodes that doesn't have data, this was asigned to remove all empty legacy nodes
        /// </summary>
        /// <param name="collection"></param>
        void RemoveNodesWithotData(IList<TLVElement> collection)
        {
            // Removal waits for a second loop because RemoveNode edits mFlatList and children
            // lists, which would break the first loop's enumeration when the collection is one of
            // them.
            List<TLVElement> elementsToRemove = new List<TLVElement>();
            foreach (TLVElement element in collection)
            {
                // A node counts as data-less when it has no proxy, its proxy wraps nothing, or the
                // wrapped element has no Parent.
                if (element.Data == null || 
                    element.Data.Data == null || 
                    element.Data.Data.Parent == null )
                {
                    elementsToRemove.Add(element);
                }
            }
            foreach (TLVElement element in elementsToRemove.AsReadOnly())
            {
                RemoveNode(element);
            }
            elementsToRemove.Clear();
        }

        public void RemoveNodesWithoutData()
        {
            RemoveNodesWithotData(mFlatList);
        }

        /// <summary>
        /// Only el's direct children and el itself are checked, not deeper descendants.
        /// </summary>
        public void RemoveNodesWithoutData( TLVElement el )
        {
            if (el == null) return;

            RemoveNodesWithotData(el.Children);

            if ( el.Data == null || 
                    el.Data.Data == null ||
                    el.Data.Data.Parent == null )
                RemoveNode(el);
        }
        #endregion

        /// <summary>
        /// The path runs from the top-level node down to node. For C under B under A, the walk
        /// pushes C, B, A and the stack's array lists A, B, C. A null node, as passed for a
        /// top-level node's parent, gives the empty path.
        /// </summary>
        public TreePath GetPath(TLVElement node)
		{
			if (node == null || mElements == null || mElements.Count <= 0)
				return TreePath.Empty;

			Stack<Object> stack = new Stack<Object>();
			while (node != null)
			{
				stack.Push(node);
				node = node.Parent;
			}
			return new TreePath(stack.ToArray());
		}
		#endregion

		#region Private Member Functions
		/// <summary>
		/// Elements already present are not recreated and raise no insert event, but their
		/// sub-elements are still visited, so a repeated call only adds what is missing.
		/// </summary>
		TLVElement InsertLT(IElement element)
		{
			if (element == null)
				return null;

			TLVElement retVal = null;

			try
			{
				bool attached = true;
				if (mFlatList.Count >= 1)
					retVal = FindNodeInFlatList(element);
				if (retVal == null)
				{
					attached = false;
					retVal = CreateNode(element);
					if (retVal != null)
					{
						TLVElement parentNode = null;
						// The first node ever added skips the parent lookup and becomes a
						// top-level node.
						if (mElements.Count >= 1)
							parentNode = FindNodeInFlatList(element.Parent);
						AddNode(parentNode, retVal);
					}
				}
				// Hidden nodes and nodes that already existed raise no event.
				if (retVal != null && !retVal.IsHidden && !attached)
				{
					int n = 0;
					if (retVal.Parent != null)
					{
                        retVal.Parent.Sort(new TLVElementSorter());
						n = retVal.Parent.Children.IndexOf(retVal);
					}
					else
					{
                        retVal.Sort(new TLVElementSorter());
					}
                    TreeModelEventArgs ea = new TreeModelEventArgs(GetPath(retVal.Parent), new int[] { n }, new object[] { retVal });
					OnNodesInserted(ea);
				}

				// Sub Elements
				foreach (IElement el in element.Elements.AsReadOnly )
				{
					// Sub-elements are visited even when this element got no node from its helper;
					// their parent lookup then fails and they become top-level nodes.
					InsertLT( el );
				}

				if (retVal != null)
					return retVal;
			}
			catch (Exception)
			{
			}
			// Any exception, including one from a sub-element, ends in null here, while nodes
			// created before it stay in the model.
			return null;
		}

		/// <summary>
		/// Hidden nodes stay out of the tree. A hidden parent is skipped by following its data's
		/// Parent to the next node up, so a child of a hidden node under S is attached directly to
		/// S. If no visible ancestor has a node, the child becomes top-level.
		/// </summary>
		void AddNode(TLVElement parentNode, TLVElement elementNode)
		{
			if (elementNode == null || (elementNode.IsHidden == true))
				return;
			while (parentNode != null && (parentNode.IsHidden == true))
			{
				parentNode = FindNodeInFlatList(parentNode.Data.Data.Parent);
			}
			if (parentNode == null)
				mElements.Add(elementNode);
			else
			{
				parentNode.Children.Add(elementNode);
				elementNode.Parent = parentNode;
			}
		}

		/// <summary>
		/// Helper lookup order: exact TypeId, runtime type name, TypeId up to its last comma, then
		/// the IElement helper as fallback. A TypeId with a comma whose prefix has no helper gets
		/// no node, e.g. a Courier port's binary PSL and menu template folders.
		/// </summary>
		protected virtual TLVElement CreateNode(IElement element)
		{
			TLVElement newElement = null;            

			int p = element.TypeId.LastIndexOf(',');
            if (mHelpers.Contains(element.TypeId))  newElement = mHelpers[element.TypeId].CreateTLVElement(element);
            else if (mHelpers.Contains(element.GetType().ToString()))  newElement = mHelpers[element.GetType().ToString()].CreateTLVElement(element);
            else if (p != -1) newElement = mHelpers[element.TypeId.Substring(0, p)].CreateTLVElement(element);
            else newElement = mHelpers[typeof(IElement).ToString() ].CreateTLVElement(element);

            // Every created node, hidden or not, is recorded for lookup and gets the model's node
            // selector.
            if (newElement != null)
            {
                mFlatList.Add(newElement);
                newElement.NodeSelector = nodeSelector;
            }
			return newElement;
		}

		TLVElement FindNode(TLVElement root, IElement element)
		{
			if (root.Data.Data == element)
				return root;
			foreach (TLVElement node in root.Children)
			{
				TLVElement nd = FindNode(node, element);
				if (nd != null)
					return nd;
			}
			return null;
		}

		/// <summary>
		/// Depth-first search from root. On a match the node is detached, where a match with no
		/// parent clears every top-level node, and NodesRemoved is raised with the parent's path.
		/// The node's own Parent link is left as it was.
		/// </summary>
		bool RemoveNode(TLVElement root, TLVElement element)
		{
			if (root == element)
			{
                if (element.Parent == null)
                {
                    mElements.Clear();
                }
                else
                {
                    element.Parent.Children.Remove(element); 
                }
                	
                
                OnNodesRemoved(new TreeModelEventArgs(GetPath(element.Parent), new object[] { element }));
                
				return true;
			}
			else
			{
				foreach (TLVElement node in root.Children)
				{
					if( RemoveNode(node, element) )
                        return true;
				}
				return false;
			}
		}

        /// <summary>
        /// Drops the node from the flat list, then detaches it from the tree. Only the first
        /// top-level node's subtree is searched, and a hidden node, never in the tree, raises no
        /// event.
        /// </summary>
        void RemoveNode(TLVElement etr)
        {
            if( mFlatList.Contains(etr) )
                mFlatList.Remove( etr );

            if (mElements != null && mElements.Count > 0)
                RemoveNode(mElements[0], etr);
        }
		#endregion
    }
	#endregion
}
