/*
 * Shows an events file in a docked window as a two-column tree of parameters and values, and lets
 * the user expand, collapse, copy, filter and print it. The constructor creates the presenter
 * first, then builds the controls, the context menu and the localized text. The presenter drives
 * loading through LoadData and ReloadData and reports back through SetViewState, SetProgress and
 * ShowData. SetViewState may be called off the UI thread, so it marshals itself onto it. Filters
 * live on the tree's TLVModel; toggling one saves it, forces the model to refresh and rewrites the
 * View button caption.
 */
using System;
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Text;
using System.Windows.Forms;
using Melrovex;
using Melrovex.TLV.Tree;
using Melrovex.TLV.Tree.NodeControls;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Infrastructure;
using Studio.View.Controls;
using Studio.View.Library;
using Studio.View.Library.Classes;
using Studio.View.Module.Document.EventsDocument;
using WinFormsUI.Docking;
using Melrovex.Globalization;
using Melrovex.Common;
using Studio.Settings;

namespace Studio.View.Module.Document
{
	/// <summary>
	/// The view half of a presenter pair: it passes itself to DocumentEventsPresenter and
	/// implements IDocumentEventsView so the presenter can push state and data back into it. All
	/// rows reach the screen through the TLVModel set on mListView.
	/// </summary>
	public class DocumentEvents : AbstractFileDocument, IDocumentEventsView
	{
		#region Variables et méthodes pour le menu contextuel

		/// <summary>
		/// Builds the right-click menu in the order copy, separator, collapse, expand, separator,
		/// collapse all, expand all. It must run after InitializeComponent, because it uses
		/// this.components and SelectNodeContextMenu reads mListView.
		/// </summary>
		void InitializeContextMenu()
		{
			this.mContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);

			this.mElementTSICollapse = new System.Windows.Forms.ToolStripMenuItem();

			this.mElementTSIExpand = new System.Windows.Forms.ToolStripMenuItem();
			
			this.mElementTSICollapseAll = new System.Windows.Forms.ToolStripMenuItem();

			this.mElementTSIExpandAll = new System.Windows.Forms.ToolStripMenuItem();

			this.mElementTSICopy = new System.Windows.Forms.ToolStripMenuItem();
			
			this.mElementTSS2 = new System.Windows.Forms.ToolStripSeparator();
			
			this.mElementTSS3 = new System.Windows.Forms.ToolStripSeparator();            
			
			// 
			// mContextMenu
			// 
			this.mContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mElementTSICopy,
			this.mElementTSS2,
            this.mElementTSICollapse,
			this.mElementTSIExpand,
            this.mElementTSS3,
			this.mElementTSICollapseAll,        
			this.mElementTSIExpandAll});			
			
			// 
			// mElementTSICollapse
			// 
			this.mElementTSICollapse.Name = "mElementTSICollapse";

			// The English caption is only provisional; ChangeLanguage, later in the constructor,
			// replaces it from resources.
			this.mElementTSICollapse.Text = "Collapse";

			this.mElementTSICollapse.Click += new System.EventHandler(this.OnCollapse);
			// 
			// mElementTSIExpand
			// 
			this.mElementTSIExpand.Name = "mElementTSIExpand";

			this.mElementTSIExpand.Text = "Expand";

			this.mElementTSIExpand.Click += new System.EventHandler(this.OnExpand);
			//
			// mElementTSICollapseAll
			//
			this.mElementTSICollapseAll.Name = "mElementTSICollapseAll";
			
			this.mElementTSICollapseAll.Text = "Collapse all";
			
			this.mElementTSICollapseAll.Click += new System.EventHandler(this.OnCollapseAll);
			this.mElementTSICollapseAll.Available = true;
			//
			// mElementTSIExpandAll
			//
			this.mElementTSIExpandAll.Name = "mElementTSIExpandAll";

			this.mElementTSIExpandAll.Text = "Expand all";

			this.mElementTSIExpandAll.Click += new System.EventHandler(this.OnExpandAll);
			this.mElementTSIExpandAll.Available = true;
			
			// 
			// mElementTSICopy
			// 
            this.mElementTSICopy.Image = global::Studio.View.Module.Document.Properties.Resources.CopyHS;
			this.mElementTSICopy.Name = "mElementTSICopy";
			this.mElementTSICopy.Text = "Copy selection";
			this.mElementTSICopy.Click += new System.EventHandler(this.OnCopySelection);
			
			// Sets visibility once so the menu is consistent before it first opens. With no
			// selection, Copy, Collapse, Expand and the first separator start hidden.
			SelectNodeContextMenu();
			
			// Visibility is recomputed on every opening, because the selection and expansion state
			// change between openings.
			this.mContextMenu.Opening += new System.ComponentModel.CancelEventHandler(mContextMenu_Opening);
		}
		
		/// <summary>
		/// Shows the wait cursor while the selection is scanned, then restores whatever cursor was
		/// active before.
		/// </summary>
		private void mContextMenu_Opening(object sender, CancelEventArgs e)
		{
			Cursor oldCursor = Cursor.Current;
			Cursor.Current = Cursors.WaitCursor;
			SelectNodeContextMenu();
			Cursor.Current = oldCursor;
		}

		/// <summary>
		/// Acts on SelectedNode only. SelectNodeContextMenu shows Expand and Collapse only for a
		/// single selection, so this is the one selected node.
		/// </summary>
		private void OnExpand(object sender, EventArgs e)
		{
			mListView.SelectedNode.Expand();
		}
		
		private void OnCollapse(object sender, EventArgs e)
		{
			mListView.SelectedNode.Collapse();
		}
		
		/// <summary>
		/// Scans every selected node that has children and records whether any is expanded or
		/// collapsed. Example: one selected node with 3 expanded children shows Collapse and the
		/// separator and hides Expand. Two selected nodes set multiSelection, which hides Collapse,
		/// Expand and that separator while Copy stays. The all-items are not touched here.
		/// </summary>
		private void SelectNodeContextMenu()
		{
			bool nodeSelected = mListView.SelectedNodes.Count > 0, multiSelection = mListView.SelectedNodes.Count > 1, expanded = false, collapsed = false, withSubItems = false;
			
			if (nodeSelected) 
			{
				for(int i = 0; i < mListView.SelectedNodes.Count; i++)
				{
					TreeNodeAdv tna = mListView.SelectedNodes[i];
					if (tna != null && tna.Children.Count > 0)
					{
						withSubItems = true;
						if (tna.IsExpanded)
						{
							expanded = true;
						}
						else
						{
							collapsed = true;
						}
					}
				}
			}			
			
			this.mElementTSICopy.Visible = nodeSelected;
			// && binds tighter than ||, so the separator is visible exactly when Collapse or
			// Expand below it is visible.
			this.mElementTSS2.Visible = withSubItems && expanded && !multiSelection || withSubItems && collapsed && !multiSelection;
			this.mElementTSICollapse.Visible = withSubItems && expanded && !multiSelection;
			this.mElementTSIExpand.Visible = withSubItems && collapsed && !multiSelection;
			this.mElementTSS3.Available = false;
		}
		#endregion

		#region Variables de l'interface	
		
		protected DocumentEventsPresenter Presenter
		{
			get
			{
				return mPresenter;
			}
		}
		
        /// <summary>
        /// Returns null both when there is no list view and when its model is not a TLVModel,
        /// because of the as cast. Callers such as ApplyFilters and UpdateViewButtonText test for
        /// that null.
        /// </summary>
        protected EventsDocument.TLVModel TreeListModel
        {
			get
			{
				if(mListView != null)
				{
					return mListView.Model as EventsDocument.TLVModel;
				}
				
				return null;
			}
			set
			{
				if(mListView != null)
				{
					mListView.Model = value;
				}
			}
		}
		
		public TreeListView TreeListViewAdv
		{
			get
			{
				return mListView;
			}
		}
		
        
        public NodeIcon NodeIcon
		{
			get
			{
				return mIconNode;
			}
			set
			{
				mIconNode = value;
			}
		}

		/// <summary>
		/// The setter stores the proxy on the presenter, then rebuilds the print document for it.
		/// </summary>
		public IFileProxy FileProxy 
		{
			get
			{
				return mPresenter.FileProxy;
			}
			set
			{
				mPresenter.FileProxy = value;

				OnSetFileProxy(value);
			}
		}

		/// <summary>
		/// Creates a PrintableEventFileDocument bound to the proxy and to this view. A null proxy
		/// throws on proxy.Data; even then the finally block passes the proxy to the base before
		/// the exception propagates.
		/// </summary>
		protected override void OnSetFileProxy(IFileProxy proxy)
		{
			try
			{
				string address = string.Empty;

				DataDevice device = proxy.Data.GetFirstParentByType<DataDevice>();

				if (device != null)
				{
					address = device.Model;
				}

				PrintDocument = new PrintableEventFileDocument(proxy, this);
			}
			finally
			{
				base.OnSetFileProxy(proxy);
			}
		}
		
		protected NodeTextBox ParameterTextBoxNode
		{
			get 
			{
				return mParameterTextBoxNode;
			}
		}
		
		protected NodeTextBox ValueTextBoxNode
		{
			get
			{
				return mValueTextBoxNode;
			}
		}
		
		protected NodeIcon IconNode
		{
			get
			{
				return mIconNode;
			}
		}

		/// <summary>
		/// Static, so all instances share one font object; it is applied to level-1 rows in
		/// OnParameterTextBoxNodeDrawText.
		/// </summary>
		protected static readonly Font BoldFont = new Font("Tahoma", 8F, FontStyle.Bold);

		#endregion

		#region Constructeur

		/// <summary>
		/// Order matters. The presenter exists before anything reads mPresenter.
		/// InitializeComponent precedes Initialize and InitializeContextMenu, which use its
		/// controls. ChangeLanguage follows the menu because it sets the menu item texts, and the
		/// DrawText hooks need the node controls built by InitializeComponent.
		/// </summary>
		public DocumentEvents()
		{
			mPresenter = new DocumentEventsPresenter(this);

			InitializeComponent();
			Initialize();
			
			//
			// Init tree view context menu
			//
			InitializeContextMenu();

			ChangeLanguage(LanguageResources.Manager);

			ParameterTextBoxNode.DrawText += OnParameterTextBoxNodeDrawText;
			ValueTextBoxNode.DrawText += OnParameterTextBoxNodeDrawText;

			// Registers the toolbar Print button as an invoker of the command named DocumentPrint.
			CommandManager.GetCommand("DocumentPrint").InvokerAdd(this.mTSBPrint);
            this.mListView.NodeMouseDoubleClick += OnNodeMouseDoubleClick;
            this.mListView.KeyDown += new KeyEventHandler(OnKeyDown);
            
        }

        /// <summary>
        /// Enter toggles the selected node when it can expand. Setting Handled stops the key from
        /// being processed further.
        /// </summary>
        void OnKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return && this.mListView.SelectedNode != null && this.mListView.SelectedNode.CanExpand)
            {
                if (this.mListView.SelectedNode.IsExpanded)
                {
                    this.mListView.SelectedNode.Collapse();
                }
                else
                {
                    this.mListView.SelectedNode.Expand();
                }
                e.Handled = true;
            }
        }

        /// <summary>
        /// Double-click toggles the clicked node. Leaf nodes, which cannot expand, are left alone.
        /// </summary>
        void OnNodeMouseDoubleClick(object sender, TreeNodeAdvMouseEventArgs e)
        {
            if (e.Node.CanExpand)
            {
                if (e.Node.IsExpanded)
                {
                    e.Node.Collapse();
                }
                else
                {
                    e.Node.Expand();
                }
            }
        }

		/// <summary>
		/// One handler styles both text columns by tree depth. Level 1 is bold with the default
		/// colour; level 2 is navy; level 3 and deeper is brown. Selected rows at levels 2 and
		/// deeper are drawn white to stand out on the highlight.
		/// </summary>
		void OnParameterTextBoxNodeDrawText(object sender, DrawEventArgs e)
		{
			if (e.Node.Level == 1)
			{
				e.Font = BoldFont;
				return;
			}
			
			if (e.Node.Level == 2)
			{
				e.TextColor = e.Node.IsSelected ? Color.White : Color.Navy;
				e.Font = UIHelper.ProturaFont;
				return;
			}
			
			e.TextColor = e.TextColor = e.Node.IsSelected ? Color.White : Color.Brown;
			e.Font = UIHelper.ProturaFont;
			
		}
        
		/// <summary>
		/// Makes this document the active one on mouse down, before the button's click fires.
		/// </summary>
		void OnTSBPrintMouseDown(object sender, MouseEventArgs e)
		{
			Activate();
		}
		
		/// <summary>
		/// Replaces the Marquee style set in InitializeComponent with Blocks, so values passed to
		/// SetProgress show as a filled bar. It also hooks the panel's Cancel button.
		/// </summary>
		void Initialize()
		{
			SuspendLayout();
			this.mListView.SuspendLayout();

			this.mToolStripCmds.Renderer = new RoundLessToolStripRenderer();

			this.mProgressPanel.SuspendLayout();
			this.mProgressPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.mProgressPanel.Label = LanguageResources.GetString("Loading");
			this.mProgressPanel.Cancel += new System.EventHandler(this.OnProgressCancel);
			this.mProgressPanel.Style = ProgressBarStyle.Blocks;
			this.mProgressPanel.ResumeLayout();
				
			this.mListView.ResumeLayout();
			this.ResumeLayout(false);
		}
		
		/// <summary>
		/// Tells the presenter to stop and clears the hourglass. The finally block lets the base
		/// closing logic run even if the presenter throws.
		/// </summary>
		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			try
			{
				mPresenter.OnClose();
				EnableHourglass(false);
			}
			finally
			{
				base.OnFormClosing(e);
			}
		}
		
		/// <summary>
		/// The base handler runs first. Then, only while the window is visible and the message id
		/// is 70, the presenter is asked to select the related element.
		/// </summary>
		protected override void WndProc(ref Message m)
		{
			base.WndProc (ref m);
			
			if (Visible && m.Msg == 70)
			{
				mPresenter.SelectRelatedElement();
			}
		}
		
		/// <summary>
		/// If the presenter is idle, Cancel closes the document. If it is busy, the label only
		/// changes to the aborting text and the window stays open. The hourglass is cleared in both
		/// cases.
		/// </summary>
		void OnProgressCancel(object sender, EventArgs e)
		{
			if(!mPresenter.IsBusy)
			{
				Close();
			}
			else
			{
				this.mProgressPanel.Label = LanguageResources.GetString("Aborting") + "...";
			}
			EnableHourglass(false);
		}

		void OnReload(object sender, EventArgs e)
		{
			this.mToolStripCmds.Select();

			ReloadData();
		}

		/// <summary>
		/// Writes one "Parameter: Value" line per selected node whose Tag is a BaseItem; other
		/// nodes are skipped. Indent is 4 spaces per level below 1: level 1 gets 0 spaces and level
		/// 3 gets 8. Lines follow the order of SelectedNodes, and nothing is done on an empty
		/// selection.
		/// </summary>
		void OnCopySelection(object sender, EventArgs e)
		{
			if(mListView == null || mListView.SelectedNodes.Count <= 0)
			{
				return;
			}
			
			Cursor oldCursor = Cursor.Current;
			try
			{				
				Cursor.Current = Cursors.WaitCursor;

				StringBuilder text = new StringBuilder();
				
				foreach(TreeNodeAdv node in mListView.SelectedNodes)
				{
					BaseItem item = node.Tag as BaseItem;
					
					if(item != null)
					{
						int tabulation = 0;
						
						if(node.Level > 0)
						{
							tabulation = (node.Level - 1) * 4;
						}
						text.AppendFormat("{0}{1}: {2}{3}", new string(' ', tabulation), item.Parameter, item.Value, System.Environment.NewLine);
					}
				}
				
				ClipboardWrapper.SetText(text.ToString(), TextDataFormat.UnicodeText);
			}
			finally
			{
				Cursor.Current = oldCursor;
			}
		}
		
		/// <summary>
		/// Keeps the toolbar Copy button in step with the selection; InitializeComponent creates it
		/// disabled.
		/// </summary>
		void OnTLVSelectionChanged(object sender, EventArgs e)
		{
			bool nodeSelected = mListView.SelectedNodes.Count > 0;
			
			mTSBCopy.Enabled = nodeSelected;
		}
		
		/// <summary>
		/// Opens the menu at the release point of a right click; the Opening handler then refreshes
		/// the item visibility.
		/// </summary>
		void OnTLViewMouseUp(object sender, MouseEventArgs e)
		{
			if(e.Button == MouseButtons.Right)
			{
				mContextMenu.Show(mListView,e.Location);
			}
		}
		
		/// <summary>
		/// Marshals itself onto the UI thread. It then rebuilds the View drop-down from the model's
		/// filters, adding only those marked Configurable, with each item tagged with its filter.
		/// The button is hidden when no item was added.
		/// </summary>
		protected void InitializeFiltersButtons()
		{
			if(this.InvokeRequired == true)
			{
				this.Invoke(new MethodInvoker(InitializeFiltersButtons));
				return;
			}
			
			mTSDDBView.DropDownItems.Clear();
			
			if(TreeListModel != null)
			{
				foreach(IFilter filter in this.TreeListModel.Filters)
				{
					if(filter.Configurable)
					{
						ToolStripMenuItem item = new ToolStripMenuItem(filter.Name);
						
						item.CheckOnClick = true;
						
						item.Checked = filter.Enabled;
						
						// The handler is attached after Checked is set, so setting the initial
						// state does not save or reapply the filter.
						item.CheckedChanged += this.OnFilterCheckedChanged;
						
						item.Tag = filter;
						
						mTSDDBView.DropDownItems.Add(item);
					}
				}
			}
			
			mTSDDBView.Visible = mTSDDBView.DropDownItems.Count > 0;
		}
		
		/// <summary>
		/// Copies the item's check state into the filter, persists it through
		/// Tools.SaveEventFilter, refreshes the tree and updates the caption. Items without an
		/// IFilter tag are ignored.
		/// </summary>
		void OnFilterCheckedChanged(object sender, EventArgs e)
		{
			ToolStripMenuItem item = sender as ToolStripMenuItem;
			
			if(item == null)
			{
				return;
			}
			
			IFilter filter = item.Tag as IFilter; 
			
			if(filter == null)
			{
				return;
			}
			
			filter.Enabled = item.Checked;
			
			Tools.SaveEventFilter(filter);
			
			ApplyFilters();
			UpdateViewButtonText();
		}
		
		/// <summary>
		/// Virtual, so derived documents may override it. The base version asks the model to
		/// recompute its visible rows.
		/// </summary>
		protected virtual void ApplyFilters()
		{
			if(TreeListModel == null)
			{
				return;
			}
			
			TreeListModel.ForceUpdate();
		}
		
		/// <summary>
		/// Counts the view as customized when any filter, configurable or not, is disabled.
		/// Example: with 12 top-level rows and one filter off, the caption reads ViewFilters (12 -
		/// Custom) in the current language and turns navy. The count covers only the root's direct
		/// children.
		/// </summary>
		void UpdateViewButtonText()
		{
			if(TreeListModel == null)
			{
				return;
			}
			
			bool modified = false;
			string mTSDDBViewText;
			
			foreach(IFilter filter in TreeListModel.Filters)
			{
				if(!filter.Enabled)
				{
					modified = true;
					break;
				}
			}
			
			mTSDDBViewText = LanguageResources.GetString("ViewFilters");

			mTSDDBView.Text = modified ? String.Format("{0} ({1} - {2})", mTSDDBViewText, this.mListView.Root.Children.Count, LanguageResources.GetString("Custom")) : String.Format("{0} ({1})", mTSDDBViewText, this.mListView.Root.Children.Count);
			
            mTSDDBView.ForeColor = modified ? Color.Navy : Color.Black;
		}
		#endregion

		#region IMelrovexView Members
		
		/// <summary>
		/// The presenter reloads the data first, and only then is the model forced to redraw.
		/// </summary>
		public void ReloadData()
		{
			this.mPresenter.LoadData();

            TreeListModel.ForceUpdate();
		}

		/// <summary>
		/// Ignored while the presenter is busy. Otherwise it shows the hourglass, stores the proxy,
		/// rebuilds the print document and reloads; this is the same sequence as setting FileProxy
		/// followed by ReloadData.
		/// </summary>
		public void LoadData(IFileProxy proxy)
		{
			if (mPresenter.IsBusy) return;

			EnableHourglass(true);

            mPresenter.FileProxy = proxy;

			OnSetFileProxy(proxy);

			ReloadData();
		}

		/// <summary>
		/// Rewrites every caption from the given resources. The View button text set here is
		/// replaced by UpdateViewButtonText when a model exists; without one, the plain text stays.
		/// </summary>
		public void ChangeLanguage(IResourceManager rm)
		{
			this.Text = rm.GetString("Events");
			this.mListView.Columns[0].Text = rm.GetString("Parameter");
			this.mListView.Columns[1].Text = rm.GetString("Value");
			this.mProgressPanel.Label = rm.GetString("Loading");
			this.mTSBExpandAll.ToolTipText = rm.GetString("ExpandAll");
			this.mTSBCollapseAll.ToolTipText = rm.GetString("CollapseAll");

			this.mTSBCopy.Text = rm.GetString("Copy");
			this.mTSBCopy.ToolTipText = rm.GetString("CopyTheSelectionToTheClipboard");

			this.mTSBReload.Text = rm.GetString("Reload");
			this.mTSBReload.ToolTipText = rm.GetString("ReloadData");
			
			this.mToolStripCmds.Text = rm.GetString("SettingsCommands");
			this.mTSBPrint.Text = rm.GetString("Print");

			this.mElementTSICollapse.Text = rm.GetString("Collapse");
			this.mElementTSIExpand.Text = rm.GetString("Expand");
			this.mElementTSIExpandAll.Text = rm.GetString("ExpandAll");
			this.mElementTSICollapseAll.Text = rm.GetString("CollapseAll");

			this.mElementTSICopy.Text = rm.GetString("CopySelection");
			
			this.mTSDDBView.Text = rm.GetString("ViewFilters");
			this.mTSDDBView.ToolTipText = rm.GetString("ViewFilters");
			UpdateViewButtonText();
		}
		
		#endregion
		
		#region IMelrovexDocument Members
		public bool DataSelected 
		{
			get
			{
				return (mListView.SelectedNodes.Count > 0);
			}
		}
		
		#region IPrintable Members
		
		private PrintDocument mPrintDocument;
		
		public PrintDocument PrintDocument 
		{
			get
			{
				return mPrintDocument;
			}
			protected set
			{
				mPrintDocument = value;
			}
		}
		
		public void ShowCustomPrintDialog()
		{
		}

		public void ShowCustomPrintPreviewDialog()
		{
		}

		public void ShowCustomPageSetupDialog()
		{
		}

		public bool CustomPrintEnable
		{
			get
			{
				return false;
			}
		}

		#endregion
		#endregion

		#region IView Members

		/// <summary>
		/// Has the same signature as SetViewState so the call can be re-posted through Invoke.
		/// </summary>
		private delegate void DelegateRvoidPboolPstringPbool(bool param, string message, bool theEnd);
		
		/// <summary>
		/// Re-invokes itself on the UI thread when needed. enable true hides the progress panel.
		/// enable false shows it with the message, treating null as empty, and when theEnd is set
		/// fills the bar to its maximum. Update forces an immediate repaint.
		/// </summary>
		public void SetViewState(bool enable, string message, bool theEnd)
		{
			if (this.InvokeRequired)
			{
				object[] args = new object[] {enable, message, theEnd};				
				this.Invoke(new DelegateRvoidPboolPstringPbool(this.SetViewState), args);
				return;
			}
			
			this.mToolStripCmds.Enabled = enable;
			
			if (enable)
			{
				this.mProgressPanel.Hide();
				 EnableHourglass(false);
			}
			else
			{
				this.mProgressPanel.Show(string.IsNullOrEmpty(message) ? string.Empty : message);
				
				if (theEnd)
				{
					this.mProgressPanel.Value = this.mProgressPanel.Maximum;
					EnableHourglass(false);
				}
			}
			
			Update();
		}
		
		/// <summary>
		/// Unlike SetViewState, it does not marshal to the UI thread, so callers must already be on
		/// it.
		/// </summary>
		public void SetProgress(int current, int maximum)
		{
			this.mProgressPanel.Value = current;
			this.mProgressPanel.Maximum = maximum;
		}

		public void SetProgressMessage(string message)
		{
			this.mProgressPanel.Label = message;
		}
		#endregion
		
		#region IDocumentEvents Members
		
		/// <summary>
		/// Expanding every node shifts row positions, so the selected node, if any, is scrolled
		/// back into view.
		/// </summary>
		void OnExpandAll(object sender, EventArgs e)
		{
			this.mListView.ExpandAll();
			
			if(mListView.SelectedNode != null)
			{
				mListView.ScrollTo(mListView.SelectedNode);
			}
		}
		
		void OnCollapseAll(object sender, EventArgs e)
		{
			mListView.CollapseAll();
			
			if(mListView.SelectedNode != null)
			{
				mListView.ScrollTo(mListView.SelectedNode);
			}
		}
		
		/// <summary>
		/// The label's table row is auto-sized, so hiding the label for a null or empty description
		/// leaves no gap above the tree.
		/// </summary>
		protected void SetDescription(string description)
		{
			mDescriptionLabel.Text = description;
			mDescriptionLabel.Visible = !string.IsNullOrEmpty(description);
		}

		/// <summary>
		/// Virtual. It shows the description, hands the file to the model when one is set,
		/// refreshes the filter caption and clears the hourglass.
		/// </summary>
		public virtual void ShowData(EventsFile file, string description)
		{
			SetDescription(description);

			if (TreeListModel != null)
			{
                TreeListModel.Data = file;
			}

			UpdateViewButtonText();
			EnableHourglass(false);
		}
		
		#endregion
		
		/// <summary>
		/// With all set, it copies every node into a new read-only list. Otherwise it returns the
		/// view's selection collection as it stands.
		/// </summary>
		public ReadOnlyCollection<TreeNodeAdv> GetDataForPrint(bool all)
		{
			if(all)
			{
				return new List<TreeNodeAdv>(this.mListView.AllNodes).AsReadOnly();
			}
			
			return this.mListView.SelectedNodes;
		}

		/// <summary>
		/// Designer-style layout code run with layout suspended. Expand all, Collapse all, Reload
		/// and View start hidden; InitializeFiltersButtons is what later shows View.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            this.mToolStripCmds = new System.Windows.Forms.ToolStrip();
            this.mTSBExpandAll = new System.Windows.Forms.ToolStripButton();
            this.mTSBCollapseAll = new System.Windows.Forms.ToolStripButton();
            this.mTSDDBView = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mTSBReload = new System.Windows.Forms.ToolStripButton();
            this.mTSBPrint = new System.Windows.Forms.ToolStripButton();
            this.mTSBCopy = new System.Windows.Forms.ToolStripButton();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.mListView = new Melrovex.TLV.Tree.TreeListView();
            this.mParameterTreeColumn = new Melrovex.TLV.Tree.TreeColumn();
            this.mValueTreeColumn = new Melrovex.TLV.Tree.TreeColumn();
            this.mIconNode = new Melrovex.TLV.Tree.NodeControls.NodeIcon();
            this.mParameterTextBoxNode = new Melrovex.TLV.Tree.NodeControls.NodeTextBox();
            this.mValueTextBoxNode = new Melrovex.TLV.Tree.NodeControls.NodeTextBox();
            this.mProgressPanel = new Studio.View.Controls.UCProgressPanel();
            this.mTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.mDescriptionLabel = new System.Windows.Forms.Label();
            this.mToolStripCmds.SuspendLayout();
            this.mTableLayoutPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // mToolStripCmds
            // 
            this.mToolStripCmds.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.mToolStripCmds.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mTSBExpandAll,
            this.mTSBCollapseAll,
            this.mTSDDBView,
            this.toolStripSeparator1,
            this.mTSBReload,
            this.mTSBPrint,
            this.mTSBCopy});
            this.mToolStripCmds.Location = new System.Drawing.Point(0, 0);
            this.mToolStripCmds.Name = "mToolStripCmds";
            this.mToolStripCmds.Size = new System.Drawing.Size(416, 25);
            this.mToolStripCmds.TabIndex = 3;
            this.mToolStripCmds.Text = "Settings Commands";
            // 
            // mTSBExpandAll
            // 
            this.mTSBExpandAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBExpandAll.Image = global::Studio.View.Module.Document.Properties.Resources.Plus;
            this.mTSBExpandAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBExpandAll.Name = "mTSBExpandAll";
            this.mTSBExpandAll.Size = new System.Drawing.Size(23, 22);
            this.mTSBExpandAll.Text = "ExpandItemAndChildrens all";
            this.mTSBExpandAll.Visible = false;
            this.mTSBExpandAll.Click += new System.EventHandler(this.OnExpandAll);
            // 
            // mTSBCollapseAll
            // 
            this.mTSBCollapseAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.mTSBCollapseAll.Image = global::Studio.View.Module.Document.Properties.Resources.Minus;
            this.mTSBCollapseAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBCollapseAll.Name = "mTSBCollapseAll";
            this.mTSBCollapseAll.Size = new System.Drawing.Size(23, 22);
            this.mTSBCollapseAll.Text = "CollapseItemAndChildrens all";
            this.mTSBCollapseAll.Visible = false;
            this.mTSBCollapseAll.Click += new System.EventHandler(this.OnCollapseAll);
            // 
            // mTSDDBView
            // 
            this.mTSDDBView.Image = global::Studio.View.Module.Document.Properties.Resources.Filter2HS;
            this.mTSDDBView.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSDDBView.Name = "mTSDDBView";
            this.mTSDDBView.Size = new System.Drawing.Size(58, 22);
            this.mTSDDBView.Text = "View";
            this.mTSDDBView.ToolTipText = "View filters";
            this.mTSDDBView.Visible = false;
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
            // 
            // mTSBReload
            // 
            this.mTSBReload.Image = global::Studio.View.Module.Document.Properties.Resources.FolderClosed;
            this.mTSBReload.ImageTransparentColor = System.Drawing.Color.White;
            this.mTSBReload.Name = "mTSBReload";
            this.mTSBReload.Size = new System.Drawing.Size(60, 22);
            this.mTSBReload.Text = "Reload";
            this.mTSBReload.Visible = false;
            this.mTSBReload.Click += new System.EventHandler(this.OnReload);
            // 
            // mTSBPrint
            // 
            this.mTSBPrint.Image = global::Studio.View.Module.Document.Properties.Resources.PanelPrinter;
            this.mTSBPrint.ImageTransparentColor = System.Drawing.Color.Black;
            this.mTSBPrint.Name = "mTSBPrint";
            this.mTSBPrint.Size = new System.Drawing.Size(49, 22);
            this.mTSBPrint.Text = "Print";
            this.mTSBPrint.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnTSBPrintMouseDown);
            // 
            // mTSBCopy
            // 
            this.mTSBCopy.Enabled = false;
            this.mTSBCopy.Image = global::Studio.View.Module.Document.Properties.Resources.CopyHS;
            this.mTSBCopy.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.mTSBCopy.Name = "mTSBCopy";
            this.mTSBCopy.Size = new System.Drawing.Size(52, 22);
            this.mTSBCopy.Text = "Copy";
            this.mTSBCopy.ToolTipText = "Copy current entry details to clipboard";
            this.mTSBCopy.Click += new System.EventHandler(this.OnCopySelection);
            // 
            // toolTip
            // 
            this.toolTip.AutomaticDelay = 0;
            this.toolTip.UseAnimation = false;
            // 
            // mListView
            // 
            this.mListView.AutoRowHeight = true;
            this.mListView.BackColor = System.Drawing.SystemColors.Window;
            this.mListView.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.mListView.Columns.Add(this.mParameterTreeColumn);
            this.mListView.Columns.Add(this.mValueTreeColumn);
            this.mListView.DefaultToolTipProvider = null;
            this.mListView.DisableDefaultAppKeyBehaviour = false;
            this.mListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mListView.DragDropMarkColor = System.Drawing.Color.Black;
            this.mListView.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mListView.FullRowSelect = true;
            this.mListView.GridLineStyle = Melrovex.TLV.Tree.GridLineStyle.Vertical;
            this.mListView.HighlightDropPosition = false;
            this.mListView.LineColor = System.Drawing.SystemColors.ControlDark;
            this.mListView.Location = new System.Drawing.Point(3, 19);
            this.mListView.Model = null;
            this.mListView.Name = "mListView";
            this.mListView.NodeControls.Add(this.mIconNode);
            this.mListView.NodeControls.Add(this.mParameterTextBoxNode);
            this.mListView.NodeControls.Add(this.mValueTextBoxNode);
            this.mListView.SelectedNode = null;
            this.mListView.SelectionMode = Melrovex.TLV.Tree.TreeSelectionMode.Multi;
            this.mListView.Size = new System.Drawing.Size(410, 288);
            this.mListView.TabIndex = 0;
            this.mListView.UseColumns = true;
            this.mListView.SelectionChanged += new System.EventHandler(this.OnTLVSelectionChanged);
            this.mListView.MouseUp += new System.Windows.Forms.MouseEventHandler(this.OnTLViewMouseUp);
            // 
            // mParameterTreeColumn
            // 
            this.mParameterTreeColumn.SortOrder = System.Windows.Forms.SortOrder.None;
            this.mParameterTreeColumn.Text = "Parameter";
            this.mParameterTreeColumn.TooltipText = null;
            this.mParameterTreeColumn.Width = 320;
            // 
            // mValueTreeColumn
            // 
            this.mValueTreeColumn.SortOrder = System.Windows.Forms.SortOrder.None;
            this.mValueTreeColumn.Text = "Value";
            this.mValueTreeColumn.TooltipText = null;
            this.mValueTreeColumn.Width = 200;
            // 
            // mIconNode
            // 
            this.mIconNode.DataPropertyName = "Icon";
            this.mIconNode.LeftMargin = 1;
            this.mIconNode.ParentColumn = this.mParameterTreeColumn;
            // 
            // mParameterTextBoxNode
            // 
            this.mParameterTextBoxNode.DataPropertyName = "Parameter";
            this.mParameterTextBoxNode.EditEnabled = false;
            this.mParameterTextBoxNode.IncrementalSearchEnabled = true;
            this.mParameterTextBoxNode.LeftMargin = 3;
            this.mParameterTextBoxNode.ParentColumn = this.mParameterTreeColumn;
            this.mParameterTextBoxNode.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
            // 
            // mValueTextBoxNode
            // 
            this.mValueTextBoxNode.DataPropertyName = "Value";
            this.mValueTextBoxNode.EditEnabled = false;
            this.mValueTextBoxNode.IncrementalSearchEnabled = true;
            this.mValueTextBoxNode.LeftMargin = 3;
            this.mValueTextBoxNode.ParentColumn = this.mValueTreeColumn;
            // 
            // mProgressPanel
            // 
            this.mProgressPanel.BackColor = System.Drawing.Color.Transparent;
            this.mProgressPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mProgressPanel.Label = "Loading";
            this.mProgressPanel.Location = new System.Drawing.Point(0, 0);
            this.mProgressPanel.Maximum = 100;
            this.mProgressPanel.Name = "mProgressPanel";
            this.mProgressPanel.Size = new System.Drawing.Size(416, 335);
            this.mProgressPanel.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.mProgressPanel.TabIndex = 2;
            this.mProgressPanel.Value = 0;
            this.mProgressPanel.Visible = false;
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.ColumnCount = 1;
            this.mTableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.Controls.Add(this.mListView, 0, 1);
            this.mTableLayoutPanel.Controls.Add(this.mDescriptionLabel, 0, 0);
            this.mTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mTableLayoutPanel.Location = new System.Drawing.Point(0, 25);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 2;
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mTableLayoutPanel.Size = new System.Drawing.Size(416, 310);
            this.mTableLayoutPanel.TabIndex = 4;
            // 
            // mDescriptionLabel
            // 
            this.mDescriptionLabel.AutoEllipsis = true;
            this.mDescriptionLabel.AutoSize = true;
            this.mDescriptionLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mDescriptionLabel.Location = new System.Drawing.Point(3, 0);
            this.mDescriptionLabel.Name = "mDescriptionLabel";
            this.mDescriptionLabel.Size = new System.Drawing.Size(410, 16);
            this.mDescriptionLabel.TabIndex = 1;
            this.mDescriptionLabel.Text = "Events File";
            this.mDescriptionLabel.UseMnemonic = false;
            // 
            // DocumentEvents
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(416, 335);
            this.Controls.Add(this.mTableLayoutPanel);
            this.Controls.Add(this.mToolStripCmds);
            this.Controls.Add(this.mProgressPanel);
            this.DockAreas = WinFormsUI.Docking.DockAreas.Document;
            this.Name = "DocumentEvents";
            this.ShowHint = WinFormsUI.Docking.DockState.Document;
            this.mToolStripCmds.ResumeLayout(false);
            this.mToolStripCmds.PerformLayout();
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		
		#region Attributs
		
		/// <summary>
		/// Exceptions from disposing the components, the presenter and the base are all caught and
		/// discarded, so disposal does not throw to the caller.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing)
				{
					if (components != null)
					{
						components.Dispose();
					}
					
					if (mPresenter != null)
					{
						mPresenter.Dispose();
					}
				}
			}
			catch(Exception)
			{
			
			}
			finally
			{
				try
				{
					base.Dispose(disposing);
				}
				catch(Exception)
				{
			
				}
			}
		}
		#endregion

		private ContextMenuStrip mContextMenu;
		private ToolStripSeparator mElementTSS2;
		private ToolStripSeparator mElementTSS3;
		private ToolStripMenuItem mElementTSICollapse;
		private ToolStripMenuItem mElementTSIExpand;
		private ToolStripMenuItem mElementTSICollapseAll;
		private ToolStripMenuItem mElementTSIExpandAll;
		private ToolStripMenuItem mElementTSICopy;
		/// <summary>
		/// Created in the constructor before any control, because the FileProxy property and the
		/// close and dispose paths read it.
		/// </summary>
		private readonly DocumentEventsPresenter mPresenter;
        private System.ComponentModel.IContainer components;


		#region Accessors

        TreeListView mListView;
        UCProgressPanel mProgressPanel;
        ToolStrip mToolStripCmds;
        ToolStripButton mTSBReload;
        ToolTip toolTip;
        ToolStripButton mTSBPrint;
        ToolStripButton mTSBExpandAll;
        ToolStripButton mTSBCollapseAll;
        ToolStripSeparator toolStripSeparator1;
        ToolStripButton mTSBCopy;
        ToolStripDropDownButton mTSDDBView;
        TableLayoutPanel mTableLayoutPanel;
        Label mDescriptionLabel;
        TreeColumn mParameterTreeColumn;
        TreeColumn mValueTreeColumn;
        NodeTextBox mParameterTextBoxNode;
        NodeTextBox mValueTextBoxNode;
        NodeIcon mIconNode;

		#endregion

        #region DocumentView interface
        /// <summary>
        /// Explicit interface implementation that forwards to Form.Close, which runs OnFormClosing
        /// and with it the presenter's OnClose.
        /// </summary>
        void IDocumentView.Close()
        {
            Close();
        }
        #endregion
    }
}
