using Melrovex.TLV.Tree;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.View.Library;
using Studio.View.Module.General.TLV;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Studio.View.Module.General
{
    /// <summary>
    /// Indicates the state for the view
    /// </summary>
    public enum ViewState
    {
        /// <summary>
        /// Tree is 0, so it is also default(ViewState): an unassigned field of this type reads as
        /// Tree. Changing which member holds 0 would change that default.
        /// </summary>
        Tree = 0,
        /// <summary>
        /// The numbers are written out so each member keeps its integer value if the members are
        /// reordered. Code that casts between ViewState and int keeps working that way.
        /// </summary>
        Information = 1,
        /// <summary>
        /// An int cast to ViewState is not checked by the language, so values outside 0 to 2 can
        /// still reach SetViewState.
        /// </summary>
        Progress = 2
    }

    /// <summary>
    /// Methods and properties for the main view for the aplication.
    /// </summary>
    public interface IPanelExplorerView : IView
    {
        /// <summary>
        /// Sets the current view (tree or information)
        /// </summary>
        void SetViewState(ViewState state);

        /// <summary>
        /// Updates de current view state.
        /// </summary>
        void UpdateViewState();

        /// <summary>
        /// Updates de current view.
        /// </summary>
        void UpdateView();

        /// <summary>
        /// Allows to stop updating the tree.
        /// </summary>
        bool StopUpdateData { get; set; }

        /// <summary>
        /// Gets or sets the selected node of the tree
        /// </summary>
        TLVElement SelectedNodeTLV { get; set; }

        /// <summary>
        /// Gets the Default view font
        /// </summary>
        Font DefaultViewFont { get; }

        /// <summary>
        /// Gets the Italic view font
        /// </summary>
        Font ItalicViewFont { get; }

        /// <summary>
        /// Gets the Bold view font
        /// </summary>
        Font BoldViewFont { get; }

        /// <summary>
        /// Gets the toolstrip of the control
        /// </summary>
        ToolStrip ToolStrip { get; }

        /// <summary>
        /// Gets the ContextMenuStrip for the default Tree View
        /// </summary>
        ContextMenuStrip DefaultContextMenu { get; }

        /// <summary>
        /// Gets the ToolStrip for the default Tree View
        /// </summary>
        ToolStrip DefaultToolStrip { get; }

        /// <summary>
        /// Gets the TreeListView control.
        /// </summary>
        TreeListView TLVControl { get; }

        /// <summary>
        /// Ads a node to the tree
        /// </summary>
        /// <param name="element">Element represented by the node</param>
        /// <returns>Returns the ElementProxt object representing the new node added
        /// to the tree</returns>
        IElementProxy InsertTLV(IElement element);

        /// <summary>
        /// Updates the node information.
        /// </summary>
        /// <param name="element">Element represented by the node.</param>
        void UpdateTLV(IElement element);

        /// <summary>
        /// Replaces the node representation in the TreeListView with the
        /// currente node representation.
        /// </summary>
        /// <param name="element">Element represented by the node.</param>
        void RefreshTLV(IElement element);

        /// <summary>
        /// Remove a node from the tree
        /// </summary>
        /// <param name="element">Element represented by the node</param>
        void RemoveTLV(IElement element);

        /// <summary>
        /// Updates cascade the nodes from the parent node
        /// </summary>
        /// <param name="element">Element represented by the node</param>
        void UpdateCascadeTLV(IElement element);

        /// <summary>
        /// Expands the node's childs
        /// </summary>
        /// <param name="element">Element represented by the node</param>
        void ExpandTLV(IElement element);

        /// <summary>
        /// Updates the TreeView lines, if is set to Default, updates the tree lines
        /// depending if it is necesary to show them.
        /// </summary>
        void UpdateTreeLinesStatus();
    }
}
