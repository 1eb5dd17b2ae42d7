/*
 * Multi-select tree grid showing Name, Value, Address and UserNote columns for settings items,
 * with a state icon in the name column. The constructor builds the columns, cell controls and
 * image list, then attaches a selector and a searcher that work on this control. The columns are
 * read-only cells. Column widths are restored from ColumnWidthStorage when saved, or computed from
 * the control's width. Headers follow the current language, and ShowTemplate switches template
 * colouring in every text cell.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;
using Melrovex.Globalization;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using Studio.View.Library.Classes;
using Studio.View.Module.Document.SettingsDocumentToolbars;
using Studio.View.Module.Document.Properties;
using Studio.View.Module.Document.TreeListViewSearchers;
using Studio.View.Module.Document.TreeListViewSelectors;

namespace Studio.View.Module.Document.SettingsDocumentTreeListViews
{
	public class SettingsDocumentTreeListView : TreeListView
	{
		#region Fields
		/// <summary>
		/// Image order matters because the icon control picks images by position: index 0 is a
		/// blank 16x16 bitmap, 3 is the closed folder and 4 the open folder.
		/// </summary>
		private ImageList mSmallImages;
		private TreeColumn mNameTC;
		private TreeColumn mValueTC;
		private TreeColumn mAddressTC;
		private TreeColumn mUserNoteTC;
		/// <summary>
		/// Uses index 3 for leaves and closed nodes and 4 for opened nodes, matching FolderClosed
		/// and FolderOpen in mSmallImages.
		/// </summary>
		private NodeListStateIcon mNodeIcon;
		private SettingsNodeTextBox mNodeTextBoxName;
		private SettingsNodeTextBox mNodeTextBoxValue;
		private SettingsNodeTextBox mNodeTextBoxAddress;
		private SettingsNodeTextBox mNodeTextBoxUserNote;

		private SettingsDocumentToolbar mToolbar;
		private TreeListViewSearcher mTreeListViewSearcher;
		protected TreeListViewSelector mTreeListViewSelector;
		#endregion //Fields

		#region Properties
		public TreeListViewSearcher DataSearcher
		{
			get { return mTreeListViewSearcher; }
		}

		public TreeListViewSelector DataSelector
		{
			get { return mTreeListViewSelector; }
		}
		public SettingsDocumentToolbar ToolStrip
		{
			get { return mToolbar; }
			set { mToolbar = value; }
		}

		public ImageList DataImageList
		{
			get { return mSmallImages; }
		}

		/// <summary>
		/// Virtual so a subclass can rename only the third column; ChangeLanguage reads it instead
		/// of a fixed resource key.
		/// </summary>
		protected virtual String AddressColumnText
		{
			get { return LanguageResources.GetString("Address"); }
		}
		#endregion //Properties

		#region Constructors

		public SettingsDocumentTreeListView()
		{
			InitializeComponent();
			// Created after InitializeComponent so both helpers receive a fully configured
			// control.
			mTreeListViewSelector = new TreeListViewSelector(this);
			mTreeListViewSearcher = new TreeListViewSearcher(this);
		}

		#endregion //Constructors

		#region Methods

		/// <summary>
		/// This method initialize new ImageList instance for TreeListViewAdv instance purposes,
		/// initialize new TreeColumn instance for TreeListViewAdv instance purposes,
		/// initialize new NodeControl instance for TreeListViewAdv instance purposes,
		/// binds some columns to properties of item and setup some parameters of TreeListViewAdv instance.
		/// </summary>
		private void InitializeComponent()
		{
			#region Initialization of objects
			mSmallImages = new ImageList();
			mNameTC = new TreeColumn();
			mValueTC = new TreeColumn();
			mAddressTC = new TreeColumn();
			mUserNoteTC = new TreeColumn();
			mNodeIcon = new NodeListStateIcon(mSmallImages);
			mNodeTextBoxName = new SettingsNodeTextBox();
			mNodeTextBoxValue = new SettingsNodeTextBox();
			mNodeTextBoxAddress = new SettingsNodeTextBox();
			mNodeTextBoxUserNote = new SettingsNodeTextBox();
			#endregion //Initialization of objects Initialization of new instances for TreeListView and its items purposes

			#region Setup of object parameters
			mSmallImages.ColorDepth = ColorDepth.Depth32Bit;
			mSmallImages.ImageSize = new Size(16, 16);
			mSmallImages.TransparentColor = Color.White;
			#endregion //Setup of object parameters

			#region Setup of TreeListView object
			this.BackColor = SystemColors.Window;
			this.BorderStyle = BorderStyle.None;
			this.Columns.Add(mNameTC);
			this.Columns.Add(mValueTC);
			this.Columns.Add(mAddressTC);
			this.Columns.Add(mUserNoteTC);
			this.DefaultToolTipProvider = null;
			this.Dock = DockStyle.Fill;
			this.DragDropMarkColor = Color.Black;
			this.Font = new Font("Verdana", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
			this.GridLineStyle = GridLineStyle.HorizontalAndVertical;
			this.LineColor = SystemColors.ControlDark;
			this.Location = new Point(0, 0);
			this.Model = null;
			this.Name = "mListViewAdv";
			this.NodeControls.Add(mNodeIcon);
			this.NodeControls.Add(mNodeTextBoxName);
			this.NodeControls.Add(mNodeTextBoxValue);
			this.NodeControls.Add(mNodeTextBoxAddress);
			this.NodeControls.Add(mNodeTextBoxUserNote);
			this.SelectedNode = null;
			this.Size = new Size(676, 563);
			this.TabIndex = 0;
			this.Text = "mListViewAdv";
			this.UseColumns = true;
			this.FullRowSelect = true;
			this.SelectionMode = TreeSelectionMode.Multi;
			#endregion //Setup of TreeListView object
			#region Columns

			// 
			// mNameTC
			// 
			this.mNameTC.Text = "Name";
			this.mNameTC.SortOrder = SortOrder.None;
			this.mNameTC.TooltipText = null;
			this.mNameTC.Width = 200;
			// 
			// mValueTC
			// 
			this.mValueTC.Text = "Value";
			this.mValueTC.SortOrder = SortOrder.None;
			this.mValueTC.TooltipText = null;
			// 
			// mAddressTC
			// 
			this.mAddressTC.Text = "Address";
			this.mAddressTC.SortOrder = SortOrder.None;
			this.mAddressTC.TooltipText = null;
			// 
			// mUserNoteTC
			// 
			this.mUserNoteTC.Text = "User Note";
			this.mUserNoteTC.SortOrder = SortOrder.None;
			this.mUserNoteTC.TooltipText = null;
			#endregion //Columns

			#region Controls
			// 
			// mNodeTextBoxName
			// 
			this.mNodeTextBoxName.DataPropertyName = "Name";
			this.mNodeTextBoxName.IncrementalSearchEnabled = true;
			this.mNodeTextBoxName.LeftMargin = 3;
			this.mNodeTextBoxName.ParentColumn = this.mNameTC;
			this.mNodeTextBoxName.Trimming = StringTrimming.EllipsisCharacter;
			this.mNodeTextBoxName.EditEnabled = false;
			// 
			// mNodeTextBoxValue
			// 
			this.mNodeTextBoxValue.DataPropertyName = "Value";
			this.mNodeTextBoxValue.IncrementalSearchEnabled = true;
			this.mNodeTextBoxValue.LeftMargin = 3;
			this.mNodeTextBoxValue.ParentColumn = this.mValueTC;
			this.mNodeTextBoxValue.Trimming = StringTrimming.EllipsisCharacter;
			this.mNodeTextBoxValue.EditEnabled = false;
			// 
			// mNodeTextBoxAddress
			// 
			this.mNodeTextBoxAddress.DataPropertyName = "Address";
			this.mNodeTextBoxAddress.IncrementalSearchEnabled = true;
			this.mNodeTextBoxAddress.LeftMargin = 3;
			this.mNodeTextBoxAddress.ParentColumn = this.mAddressTC;
			this.mNodeTextBoxAddress.Trimming = StringTrimming.EllipsisCharacter;
			this.mNodeTextBoxAddress.EditEnabled = false;
			// 
			// mNodeTextBoxUserNote
			// 
			this.mNodeTextBoxUserNote.DataPropertyName = "UserNote";
			this.mNodeTextBoxUserNote.IncrementalSearchEnabled = true;
			this.mNodeTextBoxUserNote.LeftMargin = 3;
			this.mNodeTextBoxUserNote.ParentColumn = this.mUserNoteTC;
			this.mNodeTextBoxUserNote.Trimming = StringTrimming.EllipsisCharacter;
			this.mNodeTextBoxUserNote.EditEnabled = false;
			// 
			// mNodeIcon
			// 
			this.mNodeIcon.DataPropertyName = "IconIdx";
			this.mNodeIcon.LeftMargin = 1;
			this.mNodeIcon.ParentColumn = this.mNameTC;
			this.mNodeIcon.LeafIconIdx = 3;
			this.mNodeIcon.OpenedIconIdx = 4;
			this.mNodeIcon.ClosedIconIdx = 3;
			#endregion //Controls

			#region ImageList
			// mSmallImages
			this.mSmallImages.Images.Add(new Bitmap(16, 16));
			this.mSmallImages.Images.Add(Resources.ProtectFormHS);
			this.mSmallImages.Images.Add(Resources.Web);
			this.mSmallImages.Images.Add(Resources.FolderClosed);
			this.mSmallImages.Images.Add(Resources.FolderOpen);
			this.mSmallImages.Images.Add(Resources.Flag_redHS);
			this.mSmallImages.Images.Add(Resources.Flag_blueHS);
			this.mSmallImages.Images.Add(Resources.ProtectFormGrayHS);
			this.mSmallImages.Images.Add(Resources.ProtectFormGrayFlagRedHS);
			this.mSmallImages.Images.Add(Resources.FolderDisabled);
			#endregion //ImageList
		}

		/// <summary>
		/// Collapsing all selected items in the TreeListView.
		/// </summary>
		public void CollapseSelected()
		{
			// The selection is copied into a list first, so the loop does not enumerate the
			// control's live collection while the tree changes.
			var nodes = new List<TreeNodeAdv>(SelectedNodes);
			foreach (var node in nodes)
			{
				node.Collapse();
			}
		}

		/// <summary>
		/// Expanding all selected items in the TreeListView.
		/// </summary>
		public void ExpandSelected()
		{
			var nodes = new List<TreeNodeAdv>(SelectedNodes);
			foreach (var node in nodes)
			{
				node.Expand();
			}
		}

		/// <summary>
		/// Initializes first column width in the List with the content item width.
		/// </summary>
		public void InitColumnsWidths()
		{
			// The user-note column starts at the same 70 as this address constant and grows with
			// any spare width.
			const int columnAddressWidth = 70;
			int columnUserNoteWidth = columnAddressWidth;
			Collection<TreeColumn> columns = Columns;
			// Every index below assumes exactly four columns, so any other count leaves the widths
			// untouched.
			if (columns == null || columns.Count != 4) return;

			var columnWidth = ColumnWidthStorage.Instance.GetColumnDefinition(GetType().Name);
			// Saved widths, keyed by the runtime type name, apply only when their count matches
			// the columns; a list of another length falls through to the computed defaults.
			if (columnWidth != null && columnWidth.Count == columns.Count)
			{
				ColumnWidthStorage.Instance.SetLock(true);
				for (int i = 0; i < columns.Count; i++)
				{
					columns[i].Width = columnWidth[i];
				}
				ColumnWidthStorage.Instance.SetLock(false);
				return;
			}

			const int fixedColumnsWidth = 565;
			int columnNameMinWidth = 250;
			int columnValueMinWidth = 150;
			int columnAddressMinWidth = 100;
			if (Width > fixedColumnsWidth)
			{
				// Spare width beyond 565 goes to the user-note column: an 800-pixel control gives
				// 70 + 800 - 565 - 5 = 300, while at 565 or less it stays 70.
				columnUserNoteWidth = columnAddressWidth + Width - fixedColumnsWidth - 5;
			}

			// The chained assignment starts each of the first three columns at its minimum and
			// stops it shrinking below that; the user-note column gets no minimum.
			columns[0].Width = columns[0].MinColumnWidth = columnNameMinWidth;
			columns[1].Width = columns[1].MinColumnWidth = columnValueMinWidth;
			columns[2].Width = columns[2].MinColumnWidth = columnAddressMinWidth;
			columns[3].Width = columnUserNoteWidth;

			AutoResizeColum(Columns[0]);
			AutoResizeColum(Columns[1]);
		}

		/// <summary>
		/// Provides language functionality for columns headers.
		/// </summary>
		/// <param name="rm">instance of IResourceManager</param>
		public virtual void ChangeLanguage(IResourceManager rm)
		{
			// The rm argument is not used; headers come from LanguageResources, except the third,
			// which comes from the virtual AddressColumnText.
			Columns[0].Text = LanguageResources.GetString("Name");
			Columns[1].Text = LanguageResources.GetString("Value");
			Columns[2].Text = AddressColumnText;
			Columns[3].Text = LanguageResources.GetString("UserNote");
		}

		/// <summary>
		/// Selects only node under cursor.
		/// </summary>
		public void SelectNodesUnderCursor()
		{
			// Prevent that current selection is lost when opening a context menu
			if (ModifierKeys == Keys.Shift ||
				ModifierKeys == Keys.Control)
			{
				return;
			}

			// Ignore selecting empty lines
			var position = PointToClient(Cursor.Position);
			// The screen-space cursor has been converted to client coordinates for hit-testing,
			// and a null result means blank space was clicked.
			var nodeUnderCursor = GetNodeAt(position);
			if (nodeUnderCursor == null)
			{
				this.ClearSelection();
				return;
			}

			// Ignore reselect the same node
			foreach (var selectedNode in SelectedNodes)
			{
				// Compared by reference, so right-clicking a node already in a multi-selection
				// keeps the whole selection.
				if (selectedNode == nodeUnderCursor)
				{
					return;
				}
			}

			// Otherwise the selection collapses to just the node under the cursor.
			ClearSelection();
			SelectedNode = nodeUnderCursor;
		}

		#endregion //Methods

		public void ShowTemplate(bool value)
		{
			// Sets the flag on all four text cells but not on the icon; each cell reads it when it
			// next draws text.
			mNodeTextBoxName.mShowTemplate = value;
			mNodeTextBoxValue.mShowTemplate = value;
			mNodeTextBoxAddress.mShowTemplate = value;
			mNodeTextBoxUserNote.mShowTemplate = value;
		}
	}
}
