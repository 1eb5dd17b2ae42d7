/*
 * Extends the WinForms tree view so that several nodes can be selected at once, keeping them in an
 * ArrayList that the select, check, focus and key overrides update. Ctrl+click toggles a node in
 * or out of the list and Ctrl+A adds all nodes, while a plain click empties the list and starts it
 * again from the clicked node. Each addition is first offered to Multiselect_Node_added handlers,
 * which may cancel it, and removals from the list on a click are reported to
 * Multiselect_Node_removed. Nodes are marked either by font colour and style or by a checked
 * checkbox, depending on the mode. Because Clear_node_highlight reads the current mode, marks must
 * be cleared before the mode changes.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Drawing.Design;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections.Generic;
using Microsoft.VisualBasic;

namespace gMultiTree
{

	namespace gMultiTree
	{
		public class TreeView : System.Windows.Forms.TreeView
		{
			/// <summary>
			/// Nodes in the order they were added. Losing focus only removes their marks and keeps
			/// the list. After SelectedNodes is set, this is the caller's own list object.
			/// </summary>
			private ArrayList m_SelectedNodes;
			private TreeView.MultiSelectionMode m_Multi_mode;
			private FontStyle m_Highlight_Style;
			private Color m_Highlight_Color;
			private bool m_Highlight_Background;
			/// <summary>
			/// None keeps plain single selection. With_FontHighlighting marks nodes by colour and
			/// font. With_StateHighlighting marks them by checking their checkbox.
			/// </summary>
			public enum MultiSelectionMode
			{
				None,
				With_FontHighlighting,
				With_StateHighlighting
			}
			public TreeView()
			{
				//Normal TreeView INIT
				m_Multi_mode = MultiSelectionMode.None;
				//Note: the multiselect mode will also active CheckBoxes as TreeView-Selection-Indicator when set to With_StateHighlighting
				m_Highlight_Style = FontStyle.Regular;
				m_Highlight_Color = SystemColors.WindowText;
				m_Highlight_Background = false;

				m_SelectedNodes = new ArrayList();
				SetStyle(ControlStyles.OptimizedDoubleBuffer,true);
			}
			[Category("Multi-selection")]
			[Description("Sets the Font-style for selected TreeNodes.")]
			public FontStyle SelectedNodeFontStyle
			{
				get {return m_Highlight_Style;}
				set
				{
					m_Highlight_Style = value;
					// Re-marking every listed node makes the new style show at once.
					SelectNodes();
				}
			}
			[Category("Multi-selection")]
			[Description("Sets the Font-color for selected TreeNodes.")]
			public Color SelectedNodeFontColor
			{
				get {return m_Highlight_Color;}
				set
				{
					m_Highlight_Color = value;
					SelectNodes();
				}
			}
			[Category("Multi-selection")]
			[Description("Enable or disable support for BackGround highlighting of selected TreeNodes.")]
			public bool SelectedNodeBackgroundHighlight
			{
				get {return m_Highlight_Background;}
				set
				{
					m_Highlight_Background = value;
					SelectNodes();
				}
			}
			[Category("Multi-selection")]
			[Description("Enable or disable support for multiple TreeNode selection")]
			public MultiSelectionMode MultiSelectMode
			{
				get {return m_Multi_mode;}
				set
				{
					// Highlight is cleared in the mode it was made in, before the new mode is
					// stored; Clear_node_highlight does nothing in None mode.
					DeselectNodes();
					m_Multi_mode = value;
					// Checkboxes are shown only in state mode, where a checked box is the
					// selection mark.
					CheckBoxes = (value == MultiSelectionMode.With_StateHighlighting);
					
					switch (value)
					{
						case MultiSelectionMode.None:
							// Switching to None drops the selection. The other modes repaint the
							// kept list in the new mode.
							m_SelectedNodes.Clear();
							break;
						case MultiSelectionMode.With_FontHighlighting:
							SelectNodes();
							break;
						case MultiSelectionMode.With_StateHighlighting:
							SelectNodes();
							break;
					}
				}
			}
			[Category("Multi-selection")]
			[Description("Gets or sets the selected nodes as ArrayList")]
			public ArrayList SelectedNodes
			{
				get { return m_SelectedNodes; }
				set
				{
					DeselectNodes();
					m_SelectedNodes.Clear();
					if ((value != null))
					{
						// The given object itself is stored, not a copy, so later changes the
						// caller makes to it change the selection without a repaint until
						// SelectNodes runs, for example on focus. A null value leaves the emptied
						// list in place.
						m_SelectedNodes = value;
					}
					
					SelectNodes();
				}
			}
			protected override void OnKeyUp(KeyEventArgs e)
			{
				base.OnKeyUp(e);
				if ((m_Multi_mode != MultiSelectionMode.None))
				{
					// Ctrl+A offers every node at every depth that is not yet in the list to the
					// added handlers, as a click does, and adds those they don't cancel.
					if (e.Control && (e.KeyCode == Keys.A))
					{
						// Passing false makes this outermost call repaint once, after the whole
						// tree has been walked.
						Select_all_nodes(Nodes, false);
					}
				}
			}
			protected override void OnBeforeSelect(TreeViewCancelEventArgs e)
			{
				//Note: the multiselect mode will also active CheckBoxes as TreeView-Selection-Indicator when set to With_StateHighlighting
				bool Do_deselect_node = ModifierKeys == Keys.Control;
				// ModifierKeys must equal Control exactly, so Ctrl+Shift acts as a plain click. A
				// Ctrl+click on a listed node removes and unmarks it and cancels the tree's own
				// selection. Neither Ctrl branch calls the base, so BeforeSelect subscribers never
				// see these clicks.
				if ((Do_deselect_node && ((m_Multi_mode != MultiSelectionMode.None)) && (m_SelectedNodes.Contains(e.Node))))
				{
					m_SelectedNodes.Remove(e.Node);
					TreeNode Node = e.Node;
					Clear_node_highlight(ref Node);
					e.Cancel = true;
					if (Multiselect_Node_removedEvent != null)
					{
						Multiselect_node_EventArgs Removed_node = new Multiselect_node_EventArgs(e.Node);
						Multiselect_Node_removedEvent((this), ref Removed_node);
					}
				}
				else if (Do_deselect_node && (m_Multi_mode != MultiSelectionMode.None))
				{
					// When other nodes are listed, the added handlers decide here, and a cancel
					// stops the selection, so OnAfterSelect does not run for that node. With an
					// empty list nothing is asked here; OnAfterSelect asks instead, so the node is
					// offered only once.
					if ((m_SelectedNodes.Count > 0))
					{
						Multiselect_node_EventArgs After_node = new Multiselect_node_EventArgs(e.Node);
						if ((Multiselect_Node_addedEvent != null))
						{
							
							Multiselect_Node_addedEvent((this), ref After_node);
						}
						e.Cancel = After_node.Cancel;
					}
				}
				else
				{
					base.OnBeforeSelect(e);
				}
			}
			protected override void OnAfterSelect(TreeViewEventArgs e)
			{
				if (ModifierKeys == Keys.Control && m_Multi_mode != MultiSelectionMode.None)
				{
					// A node reached here with Ctrl held and not yet in the list is added unless a
					// handler cancels; if it is already in the list, the click acts as a toggle
					// and removes it. With other nodes selected, OnBeforeSelect has offered it to
					// the handlers already.
					if (!(m_SelectedNodes.Contains(e.Node)))
					{
						Multiselect_node_EventArgs After_node = new Multiselect_node_EventArgs(e.Node);
						if ((Multiselect_Node_addedEvent != null) && (m_SelectedNodes.Count == 0))
						{
							
							Multiselect_Node_addedEvent((this), ref After_node);
						}
						if ((!After_node.Cancel))
						{
							m_SelectedNodes.Add(e.Node);
							SelectNodes();
						}
					}
					else
					{
						TreeNode Node = e.Node;
						Clear_node_highlight(ref Node);
						m_SelectedNodes.Remove(e.Node);
						if ((Multiselect_Node_removedEvent != null))
						{
							Multiselect_node_EventArgs Removed_node = new Multiselect_node_EventArgs(e.Node);
							Multiselect_Node_removedEvent((this), ref Removed_node);
						}
					}
				}
				else
				{
					// Plain click: every listed node is unmarked, each removal is reported, and
					// then the list is emptied.
					DeselectNodes();
					//Update as nodes are deselected
					foreach (TreeNode Node in m_SelectedNodes)
					{
						if ((Multiselect_Node_removedEvent != null))
						{
							Multiselect_node_EventArgs Removed_node = new Multiselect_node_EventArgs(Node);
							Multiselect_Node_removedEvent((this), ref Removed_node);
						}
					}
					m_SelectedNodes.Clear();
					// AfterSelect subscribers run after the list is emptied and before the clicked
					// node is added, so in a multi-select mode they see an empty SelectedNodes.
					base.OnAfterSelect(e);
					if (m_Multi_mode != MultiSelectionMode.None)
					{
						Multiselect_node_EventArgs After_node = new Multiselect_node_EventArgs(e.Node);
						if ((Multiselect_Node_addedEvent != null))
						{
							
							Multiselect_Node_addedEvent((this), ref After_node);
						}
						if (After_node.Cancel == false)
						{
							Add_multiselect_node(e.Node);
							TreeNode Node = e.Node;
							Highlight_node(ref Node);
						}
					}
				}
			}
			protected override void OnLostFocus(EventArgs e)
			{
				base.OnLostFocus(e);
				// With HideSelection on, font marks go when focus is lost, and OnGotFocus puts
				// them back from the kept list. Checkbox marks stay.
				if ((HideSelection))
				{
					if (m_Multi_mode != MultiSelectionMode.With_StateHighlighting)
					{
						DeselectNodes();
					}
				}
			}
			protected override void OnGotFocus(EventArgs e)
			{
				base.OnGotFocus(e);
				SelectNodes();
			}
			protected override void OnBeforeCheck(TreeViewCancelEventArgs e)
			{
				// Only checks made by mouse or keyboard carry an Action other than Unknown.
				// Setting Checked in code, as Highlight_node does, passes, so in state mode the
				// checkboxes mirror only the list.
				if (m_Multi_mode == MultiSelectionMode.With_StateHighlighting && (e.Action != TreeViewAction.Unknown))
				{
					e.Cancel = true;
				}
				else
				{
					base.OnBeforeCheck(e);
				}
			}
			/// <summary>
			/// True when parentNode is childNode or one of its ancestors, found by climbing Parent
			/// links to the root. For A &gt; B &gt; C, (A, C) climbs C to B to A and returns true;
			/// (C, A) climbs from A to null and returns false.
			/// </summary>
			private bool Check_for_relative(TreeNode parentNode, TreeNode childNode)
			{
				bool functionReturnValue = false;
				if ((parentNode.Equals(childNode)))
				{
					return true;
				}
				else
				{
					TreeNode node = childNode;
					bool foundIt = false;
					//Enumerate the ParentNode(s)
					while ((!foundIt) && (node != null))
					{
						node = node.Parent;
						if ((node != null))
						{
							foundIt = node.Equals(parentNode);
						}
					}
					functionReturnValue = foundIt;
				}

				return functionReturnValue;
			}
			private void SelectNodes()
			{
				// Marks every listed node in the current mode. In None mode Highlight_node changes
				// nothing.
				foreach (TreeNode Item in m_SelectedNodes)
				{
					TreeNode Node = Item;
					Highlight_node(ref Node);
				}
			}
			private void DeselectNodes()
			{
				if ((m_SelectedNodes.Count > 0))
				{
					foreach (TreeNode Item in m_SelectedNodes)
					{
						TreeNode Node = Item;
						Clear_node_highlight(ref Node);
					}
				}
			}
			private void Highlight_node(ref TreeNode Node)
			{
				if (Node != null)
				{
					// The background is set only when the flag is on. The font is a new Font built
					// from the tree's font with the chosen style.
					if (m_Multi_mode == MultiSelectionMode.With_FontHighlighting)
					{
						if (m_Highlight_Background) {
							Node.BackColor = SystemColors.Highlight;
						}
						Node.ForeColor = m_Highlight_Color;
						Node.NodeFont = new Font(Node.TreeView.Font, m_Highlight_Style);
						//Dirty Hack for affecting/repair some weird behaviour
						Node.Text += Strings.Space(5);
						Node.Text = Strings.RTrim(Node.Text);
					} else if (m_Multi_mode == MultiSelectionMode.With_StateHighlighting) {
						//Highlight using CheckBoxes
						Node.Checked = true;
					}
				}
			}
			private void Clear_node_highlight(ref TreeNode Node)
			{
				if (Node != null)
				{
					if (m_Multi_mode == MultiSelectionMode.With_FontHighlighting)
					{
						// The font always goes back to Regular, whatever style was used to mark
						// it. The background is reset only if the flag is on at the time of
						// clearing.
						if (m_Highlight_Background) {
							Node.BackColor = Node.TreeView.BackColor;
						}
						Node.ForeColor = Node.TreeView.ForeColor;
						Node.NodeFont = new Font(Node.TreeView.Font, FontStyle.Regular);
					} else if (m_Multi_mode == MultiSelectionMode.With_StateHighlighting) {
						Node.Checked = false;
					}
				}
			}
			/// <summary>
			/// Do_not_select is false only for the top-level call, which repaints the list once all
			/// nodes are added; nested calls with true don't repaint.
			/// </summary>
			private void Select_all_nodes(TreeNodeCollection Parent_nodes, bool Do_not_select = true)
			{
				// Depth-first: each node is offered before its children. The children are visited
				// even when a handler cancels their parent.
				foreach (TreeNode Node in Parent_nodes)
				{
					if (!m_SelectedNodes.Contains(Node))
					{
						Multiselect_node_EventArgs After_node = new Multiselect_node_EventArgs(Node);
						if ((Multiselect_Node_addedEvent != null))
						{
							Multiselect_Node_addedEvent((this), ref After_node);
						}
						if ((!After_node.Cancel))
						{
							Add_multiselect_node(Node);
						}
					}
					if ((Node.Nodes.Count > 0))
					{
						Select_all_nodes(Node.Nodes, true);
					}
				}
				if ((!Do_not_select))
				{
					SelectNodes();
				}
			}
			private void Add_multiselect_node(TreeNode The_node)
			{
				// Null is ignored. Nothing here checks for duplicates; Select_all_nodes checks
				// Contains first, and OnAfterSelect adds only after emptying the list.
				if ((The_node != null))
				{
					m_SelectedNodes.Add(The_node);
				}
			}
			/// <summary>
			/// Handlers get the args by ref and share one variable, so any handler can set or reset
			/// Cancel. The value left after the last handler decides whether the node is added.
			/// </summary>
			public delegate void Multiselect_Node_addedEventHandler(object Sender, ref Multiselect_node_EventArgs e);
			private Multiselect_Node_addedEventHandler Multiselect_Node_addedEvent;
			public event Multiselect_Node_addedEventHandler Multiselect_Node_added
			{
				add
				{
					Multiselect_Node_addedEvent = (Multiselect_Node_addedEventHandler)System.Delegate.Combine(Multiselect_Node_addedEvent, value);
				}
				remove
				{
					Multiselect_Node_addedEvent = (Multiselect_Node_addedEventHandler)System.Delegate.Remove(Multiselect_Node_addedEvent, value);
				}
			}
			/// <summary>
			/// Removed handlers are called when the node is already out of the list or is about to
			/// leave it, and their Cancel value is never read.
			/// </summary>
			public delegate void Multiselect_Node_removedEventHandler(object Sender, ref Multiselect_node_EventArgs e);
			private Multiselect_Node_removedEventHandler Multiselect_Node_removedEvent;
			public event Multiselect_Node_removedEventHandler Multiselect_Node_removed
			{
				add
				{
					Multiselect_Node_removedEvent = (Multiselect_Node_removedEventHandler)System.Delegate.Combine(Multiselect_Node_removedEvent, value);
				}
				remove
				{
					Multiselect_Node_removedEvent = (Multiselect_Node_removedEventHandler)System.Delegate.Remove(Multiselect_Node_removedEvent, value);
				}
			}
			/// <summary>
			/// Cancel starts false, so with no handler attached every offered node is added.
			/// </summary>
			public class Multiselect_node_EventArgs : EventArgs
			{
				private Boolean m_Cancel;
				private TreeNode m_Node;
				public Multiselect_node_EventArgs(TreeNode Node)
				{
					m_Cancel = false;
					m_Node = Node;
				}
				public TreeNode Node
				{
					get {return m_Node;}
				}
				public bool Cancel
				{
					get {return m_Cancel;}
					set {m_Cancel = value;}
				}
			}
		}
	}

}
