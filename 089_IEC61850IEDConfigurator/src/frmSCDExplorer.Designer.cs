using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace IEC61850_IED_Configurator
{
	partial class frmSCDExplorer : System.Windows.Forms.Form
	{
		#region " Windows Form Designer generated code "

		//Form overrides dispose to clean up the component list.
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing && components != null)
				{
					components.Dispose();
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;
		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		internal ContextMenuStrip mnuView;
		internal ToolStripMenuItem mnuView_View;
		private ToolStripMenuItem _mnuView_View_Icons;
		internal ToolStripMenuItem mnuView_View_Icons
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			get
			{
				return _mnuView_View_Icons;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_mnuView_View_Icons != null)
				{
					_mnuView_View_Icons.Click -= mnuView_View_Icons_Click;
				}
				_mnuView_View_Icons = value;
				if (_mnuView_View_Icons != null)
				{
					_mnuView_View_Icons.Click += mnuView_View_Icons_Click;
				}
			}
		}
		private ToolStripMenuItem _mnuView_View_Tiles;
		internal ToolStripMenuItem mnuView_View_Tiles
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			get
			{
				return _mnuView_View_Tiles;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_mnuView_View_Tiles != null)
				{
					_mnuView_View_Tiles.Click -= mnuView_View_Tiles_Click;
				}
				_mnuView_View_Tiles = value;
				if (_mnuView_View_Tiles != null)
				{
					_mnuView_View_Tiles.Click += mnuView_View_Tiles_Click;
				}
			}
		}
		private ToolStripMenuItem _mnuView_View_List;
		internal ToolStripMenuItem mnuView_View_List
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			get
			{
				return _mnuView_View_List;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_mnuView_View_List != null)
				{
					_mnuView_View_List.Click -= mnuView_View_List_Click;
				}
				_mnuView_View_List = value;
				if (_mnuView_View_List != null)
				{
					_mnuView_View_List.Click += mnuView_View_List_Click;
				}
			}
		}
		private ToolStripMenuItem _mnuView_View_Details;
		internal ToolStripMenuItem mnuView_View_Details
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			get
			{
				return _mnuView_View_Details;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_mnuView_View_Details != null)
				{
					_mnuView_View_Details.Click -= mnuView_View_Details_Click;
				}
				_mnuView_View_Details = value;
				if (_mnuView_View_Details != null)
				{
					_mnuView_View_Details.Click += mnuView_View_Details_Click;
				}
			}
		}
		private ToolStripMenuItem _mnuView_ShowInGroups;
		internal ToolStripMenuItem mnuView_ShowInGroups
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			get
			{
				return _mnuView_ShowInGroups;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_mnuView_ShowInGroups != null)
				{
					_mnuView_ShowInGroups.Click -= mnuView_ShowInGroups_Click;
				}
				_mnuView_ShowInGroups = value;
				if (_mnuView_ShowInGroups != null)
				{
					_mnuView_ShowInGroups.Click += mnuView_ShowInGroups_Click;
				}
			}
		}
		internal ImageList imgLarge;
		internal ImageList imgSmall;
		internal TableLayoutPanel tblMainTable;
		internal SplitContainer splitContainerMain;
		internal gCollapsableGroupBox.gCollapsableGroupBoxList GCollapsableGroupBoxList1;
		internal gCollapsableGroupBox.gCollapsableGroupBox GCollapsableGroupBoxSCLDetails;
		internal gTLP tblSCLDetails;
		internal System.Windows.Forms.Label lblTotalIED;
		internal System.Windows.Forms.Label lblTotalIEDDesc;
		internal System.Windows.Forms.Label lblSchema;
		internal System.Windows.Forms.Label lblSchemaDesc;
		internal gCollapsableGroupBox.gCollapsableGroupBox GCollapsableGroupBoxIEDDetails;
		internal gTLP tblIEDDetails;
		internal System.Windows.Forms.Label lblConfigRev;
		internal System.Windows.Forms.Label lblConfigRevDesc;
		internal System.Windows.Forms.Label lblType;
		internal System.Windows.Forms.Label lblTypeDesc;
		internal System.Windows.Forms.Label lblIEDName;
		internal System.Windows.Forms.Label lblIEDNameDesc;
		private ListView _lstExplorer;
		internal ListView lstExplorer
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			get
			{
				return _lstExplorer;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_lstExplorer != null)
				{
					_lstExplorer.ItemSelectionChanged -= lstExplorer_ItemSelectionChanged;
					_lstExplorer.KeyDown -= lstExplorer_KeyDown;
				}
				_lstExplorer = value;
				if (_lstExplorer != null)
				{
					_lstExplorer.ItemSelectionChanged += lstExplorer_ItemSelectionChanged;
					_lstExplorer.KeyDown += lstExplorer_KeyDown;
				}
			}
		}
		internal ColumnHeader colName;
		internal ColumnHeader colSubNetwork;
		internal ColumnHeader colDescription;
		internal FlowLayoutPanel FlowLayoutPanel1;
		private Button _btnOk;
		internal Button btnOk
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			get
			{
				return _btnOk;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_btnOk != null)
				{
					_btnOk.Click -= OK_Button_Click;
				}
				_btnOk = value;
				if (_btnOk != null)
				{
					_btnOk.Click += OK_Button_Click;
				}
			}
		}
		private Button _btnCancel;
		internal Button btnCancel
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			get
			{
				return _btnCancel;
			}

			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				if (_btnCancel != null)
				{
					_btnCancel.Click -= Cancel_Button_Click;
				}
				_btnCancel = value;
				if (_btnCancel != null)
				{
					_btnCancel.Click += Cancel_Button_Click;
				}
			}
		}
		internal TableLayoutPanel tblCollapsablePanels;
		internal gCollapsableGroupBox.gCollapsableGroupBox GCollapsableGroupBoxFilter;
		internal gTLP tableLayoutPanelFilter;
		internal RadioButton rbtMatchingDevices;
		internal RadioButton rbtAllDevices;
		internal TableLayoutPanel tblVirtualIEDData;
		internal Label lblVirtualIEDDesc;
		internal Label lblVirtualIED;
		internal Label Label1;
		internal Panel pnlNoMatchingIEDs;
		internal Label lblNoMatchingIEDs;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSCDExplorer));
			this.mnuView = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.mnuView_View = new System.Windows.Forms.ToolStripMenuItem();
			this._mnuView_View_Icons = new System.Windows.Forms.ToolStripMenuItem();
			this._mnuView_View_Tiles = new System.Windows.Forms.ToolStripMenuItem();
			this._mnuView_View_List = new System.Windows.Forms.ToolStripMenuItem();
			this._mnuView_View_Details = new System.Windows.Forms.ToolStripMenuItem();
			this._mnuView_ShowInGroups = new System.Windows.Forms.ToolStripMenuItem();
			this.imgLarge = new System.Windows.Forms.ImageList(this.components);
			this.imgSmall = new System.Windows.Forms.ImageList(this.components);
			this.tblMainTable = new System.Windows.Forms.TableLayoutPanel();
			this.splitContainerMain = new System.Windows.Forms.SplitContainer();
			this.GCollapsableGroupBoxList1 = new gCollapsableGroupBox.gCollapsableGroupBoxList();
			this.tblCollapsablePanels = new System.Windows.Forms.TableLayoutPanel();
			this.GCollapsableGroupBoxSCLDetails = new gCollapsableGroupBox.gCollapsableGroupBox();
			this.tblSCLDetails = new gTLP();
			this.lblTotalIED = new System.Windows.Forms.Label();
			this.lblTotalIEDDesc = new System.Windows.Forms.Label();
			this.lblSchema = new System.Windows.Forms.Label();
			this.lblSchemaDesc = new System.Windows.Forms.Label();
			this.GCollapsableGroupBoxIEDDetails = new gCollapsableGroupBox.gCollapsableGroupBox();
			this.tblIEDDetails = new gTLP();
			this.lblConfigRev = new System.Windows.Forms.Label();
			this.lblConfigRevDesc = new System.Windows.Forms.Label();
			this.lblType = new System.Windows.Forms.Label();
			this.lblTypeDesc = new System.Windows.Forms.Label();
			this.lblIEDName = new System.Windows.Forms.Label();
			this.lblIEDNameDesc = new System.Windows.Forms.Label();
			this.GCollapsableGroupBoxFilter = new gCollapsableGroupBox.gCollapsableGroupBox();
			this.tableLayoutPanelFilter = new gTLP();
			this.tblVirtualIEDData = new System.Windows.Forms.TableLayoutPanel();
			this.lblVirtualIEDDesc = new System.Windows.Forms.Label();
			this.lblVirtualIED = new System.Windows.Forms.Label();
			this.Label1 = new System.Windows.Forms.Label();
			this.rbtMatchingDevices = new System.Windows.Forms.RadioButton();
			this.rbtAllDevices = new System.Windows.Forms.RadioButton();
			this._lstExplorer = new System.Windows.Forms.ListView();
			this.colName = new System.Windows.Forms.ColumnHeader();
			this.colSubNetwork = new System.Windows.Forms.ColumnHeader();
			this.colDescription = new System.Windows.Forms.ColumnHeader();
			this.pnlNoMatchingIEDs = new System.Windows.Forms.Panel();
			this.lblNoMatchingIEDs = new System.Windows.Forms.Label();
			this.FlowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
			this._btnOk = new System.Windows.Forms.Button();
			this._btnCancel = new System.Windows.Forms.Button();
			this.mnuView.SuspendLayout();
			this.tblMainTable.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitContainerMain)).BeginInit();
			this.splitContainerMain.Panel1.SuspendLayout();
			this.splitContainerMain.Panel2.SuspendLayout();
			this.splitContainerMain.SuspendLayout();
			this.GCollapsableGroupBoxList1.SuspendLayout();
			this.tblCollapsablePanels.SuspendLayout();
			this.GCollapsableGroupBoxSCLDetails.SuspendLayout();
			this.tblSCLDetails.SuspendLayout();
			this.GCollapsableGroupBoxIEDDetails.SuspendLayout();
			this.tblIEDDetails.SuspendLayout();
			this.GCollapsableGroupBoxFilter.SuspendLayout();
			this.tableLayoutPanelFilter.SuspendLayout();
			this.tblVirtualIEDData.SuspendLayout();
			this.pnlNoMatchingIEDs.SuspendLayout();
			this.FlowLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// mnuView
			// 
			this.mnuView.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuView_View,
            this._mnuView_ShowInGroups});
			this.mnuView.Name = "mnuView";
			this.mnuView.Size = new System.Drawing.Size(151, 48);
			// 
			// mnuView_View
			// 
			this.mnuView_View.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this._mnuView_View_Icons,
            this._mnuView_View_Tiles,
            this._mnuView_View_List,
            this._mnuView_View_Details});
			this.mnuView_View.Name = "mnuView_View";
			this.mnuView_View.ShowShortcutKeys = false;
			this.mnuView_View.Size = new System.Drawing.Size(150, 22);
			this.mnuView_View.Text = "&View";
			// 
			// _mnuView_View_Icons
			// 
			this._mnuView_View_Icons.Checked = true;
			this._mnuView_View_Icons.CheckState = System.Windows.Forms.CheckState.Checked;
			this._mnuView_View_Icons.Name = "_mnuView_View_Icons";
			this._mnuView_View_Icons.ShowShortcutKeys = false;
			this._mnuView_View_Icons.Size = new System.Drawing.Size(127, 22);
			this._mnuView_View_Icons.Text = "&Large Ico&ns";
			this._mnuView_View_Icons.Click += new System.EventHandler(this.mnuView_View_Icons_Click);
			// 
			// _mnuView_View_Tiles
			// 
			this._mnuView_View_Tiles.Name = "_mnuView_View_Tiles";
			this._mnuView_View_Tiles.ShowShortcutKeys = false;
			this._mnuView_View_Tiles.Size = new System.Drawing.Size(127, 22);
			this._mnuView_View_Tiles.Text = "Tile&s";
			this._mnuView_View_Tiles.Click += new System.EventHandler(this.mnuView_View_Tiles_Click);
			// 
			// _mnuView_View_List
			// 
			this._mnuView_View_List.Name = "_mnuView_View_List";
			this._mnuView_View_List.ShowShortcutKeys = false;
			this._mnuView_View_List.Size = new System.Drawing.Size(127, 22);
			this._mnuView_View_List.Text = "&List";
			this._mnuView_View_List.Click += new System.EventHandler(this.mnuView_View_List_Click);
			// 
			// _mnuView_View_Details
			// 
			this._mnuView_View_Details.Name = "_mnuView_View_Details";
			this._mnuView_View_Details.ShowShortcutKeys = false;
			this._mnuView_View_Details.Size = new System.Drawing.Size(127, 22);
			this._mnuView_View_Details.Text = "&Details";
			this._mnuView_View_Details.Click += new System.EventHandler(this.mnuView_View_Details_Click);
			// 
			// _mnuView_ShowInGroups
			// 
			this._mnuView_ShowInGroups.CheckOnClick = true;
			this._mnuView_ShowInGroups.Name = "_mnuView_ShowInGroups";
			this._mnuView_ShowInGroups.ShowShortcutKeys = false;
			this._mnuView_ShowInGroups.Size = new System.Drawing.Size(150, 22);
			this._mnuView_ShowInGroups.Text = "Show In &Groups";
			this._mnuView_ShowInGroups.Click += new System.EventHandler(this.mnuView_ShowInGroups_Click);
			// 
			// imgLarge
			// 
			// the list's pictures (plain, one for each key below)
			this.imgLarge.Images.AddRange(new System.Drawing.Image[] { new System.Drawing.Bitmap(16, 16) });
			this.imgLarge.TransparentColor = System.Drawing.Color.Transparent;
			this.imgLarge.Images.SetKeyName(0, "relay");
			// 
			// imgSmall
			// 
			// the list's pictures (plain, one for each key below)
			this.imgSmall.Images.AddRange(new System.Drawing.Image[] { new System.Drawing.Bitmap(16, 16) });
			this.imgSmall.TransparentColor = System.Drawing.Color.Transparent;
			this.imgSmall.Images.SetKeyName(0, "relay");
			// 
			// tblMainTable
			// 
			this.tblMainTable.ColumnCount = 1;
			this.tblMainTable.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblMainTable.Controls.Add(this.splitContainerMain, 0, 0);
			this.tblMainTable.Controls.Add(this.FlowLayoutPanel1, 0, 1);
			this.tblMainTable.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tblMainTable.Location = new System.Drawing.Point(0, 0);
			this.tblMainTable.Name = "tblMainTable";
			this.tblMainTable.RowCount = 2;
			this.tblMainTable.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblMainTable.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblMainTable.Size = new System.Drawing.Size(704, 481);
			this.tblMainTable.TabIndex = 11;
			// 
			// splitContainerMain
			// 
			this.splitContainerMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.splitContainerMain.Location = new System.Drawing.Point(3, 3);
			this.splitContainerMain.Name = "splitContainerMain";
			// 
			// splitContainerMain.Panel1
			// 
			this.splitContainerMain.Panel1.Controls.Add(this.GCollapsableGroupBoxList1);
			// 
			// splitContainerMain.Panel2
			// 
			this.splitContainerMain.Panel2.Controls.Add(this._lstExplorer);
			this.splitContainerMain.Panel2.Controls.Add(this.pnlNoMatchingIEDs);
			this.splitContainerMain.Size = new System.Drawing.Size(698, 446);
			this.splitContainerMain.SplitterDistance = 248;
			this.splitContainerMain.TabIndex = 9;
			// 
			// GCollapsableGroupBoxList1
			// 
			this.GCollapsableGroupBoxList1.AutoScroll = true;
			this.GCollapsableGroupBoxList1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(99)))), ((int)(((byte)(117)))), ((int)(((byte)(222)))));
			this.GCollapsableGroupBoxList1.BackgroundRenderMode = gCollapsableGroupBox.gCollapsableGroupBoxList.RenderMode.Professional;
			this.GCollapsableGroupBoxList1.Controls.Add(this.tblCollapsablePanels);
			this.GCollapsableGroupBoxList1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.GCollapsableGroupBoxList1.Location = new System.Drawing.Point(0, 0);
			this.GCollapsableGroupBoxList1.Name = "GCollapsableGroupBoxList1";
			this.GCollapsableGroupBoxList1.Size = new System.Drawing.Size(248, 446);
			this.GCollapsableGroupBoxList1.TabIndex = 9;
			this.GCollapsableGroupBoxList1.TitleColorBegin = System.Drawing.Color.FromArgb(((int)(((byte)(123)))), ((int)(((byte)(162)))), ((int)(((byte)(239)))));
			this.GCollapsableGroupBoxList1.TitleColorEnd = System.Drawing.Color.White;
			this.GCollapsableGroupBoxList1.TitleFont = null;
			// 
			// tblCollapsablePanels
			// 
			this.tblCollapsablePanels.AutoSize = true;
			this.tblCollapsablePanels.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.tblCollapsablePanels.BackColor = System.Drawing.Color.Transparent;
			this.tblCollapsablePanels.ColumnCount = 1;
			this.tblCollapsablePanels.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblCollapsablePanels.Controls.Add(this.GCollapsableGroupBoxSCLDetails, 0, 0);
			this.tblCollapsablePanels.Controls.Add(this.GCollapsableGroupBoxIEDDetails, 0, 1);
			this.tblCollapsablePanels.Controls.Add(this.GCollapsableGroupBoxFilter, 0, 2);
			this.tblCollapsablePanels.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tblCollapsablePanels.Location = new System.Drawing.Point(0, 0);
			this.tblCollapsablePanels.Name = "tblCollapsablePanels";
			this.tblCollapsablePanels.RowCount = 4;
			this.tblCollapsablePanels.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblCollapsablePanels.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblCollapsablePanels.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblCollapsablePanels.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblCollapsablePanels.Size = new System.Drawing.Size(248, 446);
			this.tblCollapsablePanels.TabIndex = 7;
			// 
			// GCollapsableGroupBoxSCLDetails
			// 
			this.GCollapsableGroupBoxSCLDetails.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.GCollapsableGroupBoxSCLDetails.BackColor = System.Drawing.Color.Transparent;
			this.GCollapsableGroupBoxSCLDetails.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("GCollapsableGroupBoxSCLDetails.BackgroundImage")));
			this.GCollapsableGroupBoxSCLDetails.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
			this.GCollapsableGroupBoxSCLDetails.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
			this.GCollapsableGroupBoxSCLDetails.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.GCollapsableGroupBoxSCLDetails.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap;
			this.GCollapsableGroupBoxSCLDetails.CaptionHeight = 20;
			this.GCollapsableGroupBoxSCLDetails.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal;
			this.GCollapsableGroupBoxSCLDetails.CaptionText = "SCL Details";
			this.GCollapsableGroupBoxSCLDetails.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Right;
			this.GCollapsableGroupBoxSCLDetails.CollapsedHighlightImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxSCLDetails.CollapsedHighlightImage")));
			this.GCollapsableGroupBoxSCLDetails.CollapsedImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxSCLDetails.CollapsedImage")));
			this.GCollapsableGroupBoxSCLDetails.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus;
			this.GCollapsableGroupBoxSCLDetails.Controls.Add(this.tblSCLDetails);
			this.GCollapsableGroupBoxSCLDetails.Dock = System.Windows.Forms.DockStyle.Fill;
			this.GCollapsableGroupBoxSCLDetails.DynamicControl = false;
			this.GCollapsableGroupBoxSCLDetails.ExpandedHighlightImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxSCLDetails.ExpandedHighlightImage")));
			this.GCollapsableGroupBoxSCLDetails.ExpandedImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxSCLDetails.ExpandedImage")));
			this.GCollapsableGroupBoxSCLDetails.Location = new System.Drawing.Point(8, 8);
			this.GCollapsableGroupBoxSCLDetails.Margin = new System.Windows.Forms.Padding(8);
			this.GCollapsableGroupBoxSCLDetails.Name = "GCollapsableGroupBoxSCLDetails";
			this.GCollapsableGroupBoxSCLDetails.Padding = new System.Windows.Forms.Padding(0, 20, 0, 0);
			this.GCollapsableGroupBoxSCLDetails.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional;
			this.GCollapsableGroupBoxSCLDetails.PaneUsesGradient = true;
			this.GCollapsableGroupBoxSCLDetails.ShowTooltips = false;
			this.GCollapsableGroupBoxSCLDetails.Size = new System.Drawing.Size(232, 90);
			this.GCollapsableGroupBoxSCLDetails.TabIndex = 6;
			this.GCollapsableGroupBoxSCLDetails.Tag = "";
			this.GCollapsableGroupBoxSCLDetails.TooltipText = "";
			// 
			// tblSCLDetails
			// 
			this.tblSCLDetails.AutoSize = true;
			this.tblSCLDetails.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.tblSCLDetails.ColumnCount = 4;
			this.tblSCLDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8F));
			this.tblSCLDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100F));
			this.tblSCLDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblSCLDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8F));
			this.tblSCLDetails.Controls.Add(this.lblTotalIED, 2, 1);
			this.tblSCLDetails.Controls.Add(this.lblTotalIEDDesc, 1, 1);
			this.tblSCLDetails.Controls.Add(this.lblSchema, 2, 0);
			this.tblSCLDetails.Controls.Add(this.lblSchemaDesc, 1, 0);
			this.tblSCLDetails.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tblSCLDetails.Location = new System.Drawing.Point(0, 20);
			this.tblSCLDetails.Name = "tblSCLDetails";
			this.tblSCLDetails.RowCount = 3;
			this.tblSCLDetails.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblSCLDetails.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblSCLDetails.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblSCLDetails.Size = new System.Drawing.Size(232, 70);
			this.tblSCLDetails.TabIndex = 3;
			// 
			// lblTotalIED
			// 
			this.lblTotalIED.AutoSize = true;
			this.lblTotalIED.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblTotalIED.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblTotalIED.Location = new System.Drawing.Point(111, 20);
			this.lblTotalIED.Name = "lblTotalIED";
			this.lblTotalIED.Size = new System.Drawing.Size(110, 20);
			this.lblTotalIED.TabIndex = 5;
			this.lblTotalIED.Text = "0";
			this.lblTotalIED.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblTotalIEDDesc
			// 
			this.lblTotalIEDDesc.AutoSize = true;
			this.lblTotalIEDDesc.Dock = System.Windows.Forms.DockStyle.Top;
			this.lblTotalIEDDesc.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblTotalIEDDesc.Location = new System.Drawing.Point(11, 20);
			this.lblTotalIEDDesc.MinimumSize = new System.Drawing.Size(50, 20);
			this.lblTotalIEDDesc.Name = "lblTotalIEDDesc";
			this.lblTotalIEDDesc.Size = new System.Drawing.Size(94, 20);
			this.lblTotalIEDDesc.TabIndex = 4;
			this.lblTotalIEDDesc.Text = "Total IEDs:";
			this.lblTotalIEDDesc.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblSchema
			// 
			this.lblSchema.AutoEllipsis = true;
			this.lblSchema.AutoSize = true;
			this.lblSchema.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblSchema.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblSchema.Location = new System.Drawing.Point(111, 0);
			this.lblSchema.Name = "lblSchema";
			this.lblSchema.Size = new System.Drawing.Size(110, 20);
			this.lblSchema.TabIndex = 1;
			this.lblSchema.Text = "V00.00";
			this.lblSchema.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblSchemaDesc
			// 
			this.lblSchemaDesc.AutoSize = true;
			this.lblSchemaDesc.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblSchemaDesc.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblSchemaDesc.Location = new System.Drawing.Point(11, 0);
			this.lblSchemaDesc.MinimumSize = new System.Drawing.Size(50, 20);
			this.lblSchemaDesc.Name = "lblSchemaDesc";
			this.lblSchemaDesc.Size = new System.Drawing.Size(94, 20);
			this.lblSchemaDesc.TabIndex = 0;
			this.lblSchemaDesc.Text = "Schema:";
			this.lblSchemaDesc.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// GCollapsableGroupBoxIEDDetails
			// 
			this.GCollapsableGroupBoxIEDDetails.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.GCollapsableGroupBoxIEDDetails.BackColor = System.Drawing.Color.Transparent;
			this.GCollapsableGroupBoxIEDDetails.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("GCollapsableGroupBoxIEDDetails.BackgroundImage")));
			this.GCollapsableGroupBoxIEDDetails.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
			this.GCollapsableGroupBoxIEDDetails.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
			this.GCollapsableGroupBoxIEDDetails.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.GCollapsableGroupBoxIEDDetails.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap;
			this.GCollapsableGroupBoxIEDDetails.CaptionHeight = 20;
			this.GCollapsableGroupBoxIEDDetails.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal;
			this.GCollapsableGroupBoxIEDDetails.CaptionText = "IED Details";
			this.GCollapsableGroupBoxIEDDetails.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Right;
			this.GCollapsableGroupBoxIEDDetails.CollapsedHighlightImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxIEDDetails.CollapsedHighlightImage")));
			this.GCollapsableGroupBoxIEDDetails.CollapsedImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxIEDDetails.CollapsedImage")));
			this.GCollapsableGroupBoxIEDDetails.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus;
			this.GCollapsableGroupBoxIEDDetails.Controls.Add(this.tblIEDDetails);
			this.GCollapsableGroupBoxIEDDetails.Dock = System.Windows.Forms.DockStyle.Fill;
			this.GCollapsableGroupBoxIEDDetails.DynamicControl = false;
			this.GCollapsableGroupBoxIEDDetails.ExpandedHighlightImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxIEDDetails.ExpandedHighlightImage")));
			this.GCollapsableGroupBoxIEDDetails.ExpandedImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxIEDDetails.ExpandedImage")));
			this.GCollapsableGroupBoxIEDDetails.Location = new System.Drawing.Point(8, 114);
			this.GCollapsableGroupBoxIEDDetails.Margin = new System.Windows.Forms.Padding(8);
			this.GCollapsableGroupBoxIEDDetails.Name = "GCollapsableGroupBoxIEDDetails";
			this.GCollapsableGroupBoxIEDDetails.Padding = new System.Windows.Forms.Padding(0, 20, 0, 0);
			this.GCollapsableGroupBoxIEDDetails.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional;
			this.GCollapsableGroupBoxIEDDetails.PaneUsesGradient = true;
			this.GCollapsableGroupBoxIEDDetails.ShowTooltips = false;
			this.GCollapsableGroupBoxIEDDetails.Size = new System.Drawing.Size(232, 100);
			this.GCollapsableGroupBoxIEDDetails.TabIndex = 3;
			this.GCollapsableGroupBoxIEDDetails.Tag = "";
			this.GCollapsableGroupBoxIEDDetails.TooltipText = "";
			// 
			// tblIEDDetails
			// 
			this.tblIEDDetails.AutoSize = true;
			this.tblIEDDetails.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.tblIEDDetails.ColumnCount = 4;
			this.tblIEDDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8F));
			this.tblIEDDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100F));
			this.tblIEDDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblIEDDetails.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8F));
			this.tblIEDDetails.Controls.Add(this.lblConfigRev, 2, 2);
			this.tblIEDDetails.Controls.Add(this.lblConfigRevDesc, 1, 2);
			this.tblIEDDetails.Controls.Add(this.lblType, 2, 1);
			this.tblIEDDetails.Controls.Add(this.lblTypeDesc, 1, 1);
			this.tblIEDDetails.Controls.Add(this.lblIEDName, 2, 0);
			this.tblIEDDetails.Controls.Add(this.lblIEDNameDesc, 1, 0);
			this.tblIEDDetails.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tblIEDDetails.Location = new System.Drawing.Point(0, 20);
			this.tblIEDDetails.Name = "tblIEDDetails";
			this.tblIEDDetails.RowCount = 4;
			this.tblIEDDetails.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblIEDDetails.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblIEDDetails.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblIEDDetails.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblIEDDetails.Size = new System.Drawing.Size(232, 80);
			this.tblIEDDetails.TabIndex = 3;
			// 
			// lblConfigRev
			// 
			this.lblConfigRev.AutoEllipsis = true;
			this.lblConfigRev.AutoSize = true;
			this.lblConfigRev.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblConfigRev.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblConfigRev.Location = new System.Drawing.Point(111, 40);
			this.lblConfigRev.Name = "lblConfigRev";
			this.lblConfigRev.Size = new System.Drawing.Size(110, 20);
			this.lblConfigRev.TabIndex = 5;
			this.lblConfigRev.Text = "0";
			this.lblConfigRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblConfigRevDesc
			// 
			this.lblConfigRevDesc.AutoSize = true;
			this.lblConfigRevDesc.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblConfigRevDesc.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblConfigRevDesc.Location = new System.Drawing.Point(11, 40);
			this.lblConfigRevDesc.MinimumSize = new System.Drawing.Size(50, 20);
			this.lblConfigRevDesc.Name = "lblConfigRevDesc";
			this.lblConfigRevDesc.Size = new System.Drawing.Size(94, 20);
			this.lblConfigRevDesc.TabIndex = 4;
			this.lblConfigRevDesc.Text = "Config Rev:";
			this.lblConfigRevDesc.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblType
			// 
			this.lblType.AutoSize = true;
			this.lblType.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblType.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblType.Location = new System.Drawing.Point(111, 20);
			this.lblType.Name = "lblType";
			this.lblType.Size = new System.Drawing.Size(110, 20);
			this.lblType.TabIndex = 3;
			this.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblTypeDesc
			// 
			this.lblTypeDesc.AutoSize = true;
			this.lblTypeDesc.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblTypeDesc.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblTypeDesc.Location = new System.Drawing.Point(11, 20);
			this.lblTypeDesc.MinimumSize = new System.Drawing.Size(50, 20);
			this.lblTypeDesc.Name = "lblTypeDesc";
			this.lblTypeDesc.Size = new System.Drawing.Size(94, 20);
			this.lblTypeDesc.TabIndex = 2;
			this.lblTypeDesc.Text = "Type:";
			this.lblTypeDesc.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// lblIEDName
			// 
			this.lblIEDName.AutoEllipsis = true;
			this.lblIEDName.AutoSize = true;
			this.lblIEDName.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblIEDName.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblIEDName.Location = new System.Drawing.Point(111, 0);
			this.lblIEDName.Name = "lblIEDName";
			this.lblIEDName.Size = new System.Drawing.Size(110, 20);
			this.lblIEDName.TabIndex = 1;
			this.lblIEDName.Text = "TEMPLATE";
			this.lblIEDName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblIEDNameDesc
			// 
			this.lblIEDNameDesc.AutoSize = true;
			this.lblIEDNameDesc.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblIEDNameDesc.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblIEDNameDesc.Location = new System.Drawing.Point(11, 0);
			this.lblIEDNameDesc.MinimumSize = new System.Drawing.Size(50, 20);
			this.lblIEDNameDesc.Name = "lblIEDNameDesc";
			this.lblIEDNameDesc.Size = new System.Drawing.Size(94, 20);
			this.lblIEDNameDesc.TabIndex = 0;
			this.lblIEDNameDesc.Text = "IED Name:";
			this.lblIEDNameDesc.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// GCollapsableGroupBoxFilter
			// 
			this.GCollapsableGroupBoxFilter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.GCollapsableGroupBoxFilter.BackColor = System.Drawing.Color.Transparent;
			this.GCollapsableGroupBoxFilter.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("GCollapsableGroupBoxFilter.BackgroundImage")));
			this.GCollapsableGroupBoxFilter.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
			this.GCollapsableGroupBoxFilter.BorderStyle = System.Windows.Forms.Border3DStyle.Flat;
			this.GCollapsableGroupBoxFilter.CaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.GCollapsableGroupBoxFilter.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap;
			this.GCollapsableGroupBoxFilter.CaptionHeight = 20;
			this.GCollapsableGroupBoxFilter.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal;
			this.GCollapsableGroupBoxFilter.CaptionText = "Filtering";
			this.GCollapsableGroupBoxFilter.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Right;
			this.GCollapsableGroupBoxFilter.CollapsedHighlightImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxFilter.CollapsedHighlightImage")));
			this.GCollapsableGroupBoxFilter.CollapsedImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxFilter.CollapsedImage")));
			this.GCollapsableGroupBoxFilter.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.PlusMinus;
			this.GCollapsableGroupBoxFilter.Controls.Add(this.tableLayoutPanelFilter);
			this.GCollapsableGroupBoxFilter.Dock = System.Windows.Forms.DockStyle.Fill;
			this.GCollapsableGroupBoxFilter.DynamicControl = false;
			this.GCollapsableGroupBoxFilter.ExpandedHighlightImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxFilter.ExpandedHighlightImage")));
			this.GCollapsableGroupBoxFilter.ExpandedImage = ((System.Drawing.Bitmap)(resources.GetObject("GCollapsableGroupBoxFilter.ExpandedImage")));
			this.GCollapsableGroupBoxFilter.Location = new System.Drawing.Point(8, 230);
			this.GCollapsableGroupBoxFilter.Margin = new System.Windows.Forms.Padding(8);
			this.GCollapsableGroupBoxFilter.Name = "GCollapsableGroupBoxFilter";
			this.GCollapsableGroupBoxFilter.Padding = new System.Windows.Forms.Padding(0, 20, 0, 0);
			this.GCollapsableGroupBoxFilter.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.Professional;
			this.GCollapsableGroupBoxFilter.PaneUsesGradient = true;
			this.GCollapsableGroupBoxFilter.ShowTooltips = false;
			this.GCollapsableGroupBoxFilter.Size = new System.Drawing.Size(232, 140);
			this.GCollapsableGroupBoxFilter.TabIndex = 7;
			this.GCollapsableGroupBoxFilter.Tag = "";
			this.GCollapsableGroupBoxFilter.TooltipText = "";
			// 
			// tableLayoutPanelFilter
			// 
			this.tableLayoutPanelFilter.AutoSize = true;
			this.tableLayoutPanelFilter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.tableLayoutPanelFilter.ColumnCount = 3;
			this.tableLayoutPanelFilter.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8F));
			this.tableLayoutPanelFilter.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanelFilter.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 8F));
			this.tableLayoutPanelFilter.Controls.Add(this.tblVirtualIEDData, 1, 0);
			this.tableLayoutPanelFilter.Controls.Add(this.rbtMatchingDevices, 1, 1);
			this.tableLayoutPanelFilter.Controls.Add(this.rbtAllDevices, 1, 2);
			this.tableLayoutPanelFilter.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tableLayoutPanelFilter.Location = new System.Drawing.Point(0, 20);
			this.tableLayoutPanelFilter.Name = "tableLayoutPanelFilter";
			this.tableLayoutPanelFilter.RowCount = 4;
			this.tableLayoutPanelFilter.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelFilter.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelFilter.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelFilter.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelFilter.Size = new System.Drawing.Size(232, 120);
			this.tableLayoutPanelFilter.TabIndex = 3;
			// 
			// tblVirtualIEDData
			// 
			this.tblVirtualIEDData.AutoSize = true;
			this.tblVirtualIEDData.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.tblVirtualIEDData.ColumnCount = 2;
			this.tblVirtualIEDData.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100F));
			this.tblVirtualIEDData.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tblVirtualIEDData.Controls.Add(this.lblVirtualIEDDesc, 0, 0);
			this.tblVirtualIEDData.Controls.Add(this.lblVirtualIED, 1, 0);
			this.tblVirtualIEDData.Controls.Add(this.Label1, 0, 1);
			this.tblVirtualIEDData.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tblVirtualIEDData.Location = new System.Drawing.Point(8, 0);
			this.tblVirtualIEDData.Margin = new System.Windows.Forms.Padding(0);
			this.tblVirtualIEDData.Name = "tblVirtualIEDData";
			this.tblVirtualIEDData.RowCount = 2;
			this.tblVirtualIEDData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblVirtualIEDData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tblVirtualIEDData.Size = new System.Drawing.Size(216, 33);
			this.tblVirtualIEDData.TabIndex = 2;
			// 
			// lblVirtualIEDDesc
			// 
			this.lblVirtualIEDDesc.AutoSize = true;
			this.lblVirtualIEDDesc.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblVirtualIEDDesc.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblVirtualIEDDesc.Location = new System.Drawing.Point(3, 0);
			this.lblVirtualIEDDesc.MinimumSize = new System.Drawing.Size(50, 20);
			this.lblVirtualIEDDesc.Name = "lblVirtualIEDDesc";
			this.lblVirtualIEDDesc.Size = new System.Drawing.Size(94, 20);
			this.lblVirtualIEDDesc.TabIndex = 6;
			this.lblVirtualIEDDesc.Tag = "";
			this.lblVirtualIEDDesc.Text = "Virtual IED Name:";
			this.lblVirtualIEDDesc.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
			// 
			// lblVirtualIED
			// 
			this.lblVirtualIED.AutoEllipsis = true;
			this.lblVirtualIED.AutoSize = true;
			this.lblVirtualIED.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lblVirtualIED.Location = new System.Drawing.Point(103, 0);
			this.lblVirtualIED.Name = "lblVirtualIED";
			this.lblVirtualIED.Size = new System.Drawing.Size(110, 20);
			this.lblVirtualIED.TabIndex = 7;
			this.lblVirtualIED.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
			// 
			// Label1
			// 
			this.Label1.AutoSize = true;
			this.Label1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.Label1.Location = new System.Drawing.Point(3, 20);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(94, 13);
			this.Label1.TabIndex = 8;
			this.Label1.Text = "(mapped in FPN)";
			// 
			// rbtMatchingDevices
			// 
			this.rbtMatchingDevices.AutoSize = true;
			this.rbtMatchingDevices.Checked = true;
			this.rbtMatchingDevices.Location = new System.Drawing.Point(11, 36);
			this.rbtMatchingDevices.MinimumSize = new System.Drawing.Size(50, 40);
			this.rbtMatchingDevices.Name = "rbtMatchingDevices";
			this.rbtMatchingDevices.Size = new System.Drawing.Size(210, 40);
			this.rbtMatchingDevices.TabIndex = 0;
			this.rbtMatchingDevices.TabStop = true;
			this.rbtMatchingDevices.Text = "Show only IEDs identical with Virtual IED used in FPN Project";
			this.rbtMatchingDevices.UseVisualStyleBackColor = true;
			// 
			// rbtAllDevices
			// 
			this.rbtAllDevices.AutoSize = true;
			this.rbtAllDevices.Location = new System.Drawing.Point(11, 82);
			this.rbtAllDevices.MinimumSize = new System.Drawing.Size(50, 20);
			this.rbtAllDevices.Name = "rbtAllDevices";
			this.rbtAllDevices.Size = new System.Drawing.Size(91, 20);
			this.rbtAllDevices.TabIndex = 1;
			this.rbtAllDevices.Text = "Show all IEDs";
			this.rbtAllDevices.UseVisualStyleBackColor = true;
			// 
			// _lstExplorer
			// 
			this._lstExplorer.AllowColumnReorder = true;
			this._lstExplorer.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this._lstExplorer.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName,
            this.colSubNetwork,
            this.colDescription});
			this._lstExplorer.ContextMenuStrip = this.mnuView;
			this._lstExplorer.Dock = System.Windows.Forms.DockStyle.Fill;
			this._lstExplorer.FullRowSelect = true;
			this._lstExplorer.HideSelection = false;
			this._lstExplorer.LargeImageList = this.imgLarge;
			this._lstExplorer.Location = new System.Drawing.Point(0, 0);
			this._lstExplorer.Margin = new System.Windows.Forms.Padding(13, 13, 13, 10);
			this._lstExplorer.Name = "_lstExplorer";
			this._lstExplorer.Size = new System.Drawing.Size(446, 446);
			this._lstExplorer.SmallImageList = this.imgSmall;
			this._lstExplorer.TabIndex = 1;
			this._lstExplorer.UseCompatibleStateImageBehavior = false;
			this._lstExplorer.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.lstExplorer_ItemSelectionChanged);
			this._lstExplorer.DoubleClick += new System.EventHandler(this._lstExplorer_DoubleClick);
			this._lstExplorer.KeyDown += new System.Windows.Forms.KeyEventHandler(this.lstExplorer_KeyDown);
			// 
			// colName
			// 
			this.colName.Text = "Name";
			this.colName.Width = 100;
			// 
			// colSubNetwork
			// 
			this.colSubNetwork.Text = "Subnetwork";
			this.colSubNetwork.Width = 100;
			// 
			// colDescription
			// 
			this.colDescription.Text = "Description";
			this.colDescription.Width = 300;
			// 
			// pnlNoMatchingIEDs
			// 
			this.pnlNoMatchingIEDs.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.pnlNoMatchingIEDs.Controls.Add(this.lblNoMatchingIEDs);
			this.pnlNoMatchingIEDs.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlNoMatchingIEDs.Location = new System.Drawing.Point(0, 0);
			this.pnlNoMatchingIEDs.Name = "pnlNoMatchingIEDs";
			this.pnlNoMatchingIEDs.Size = new System.Drawing.Size(446, 446);
			this.pnlNoMatchingIEDs.TabIndex = 2;
			// 
			// lblNoMatchingIEDs
			// 
			this.lblNoMatchingIEDs.AutoSize = true;
			this.lblNoMatchingIEDs.Location = new System.Drawing.Point(187, 210);
			this.lblNoMatchingIEDs.Name = "lblNoMatchingIEDs";
			this.lblNoMatchingIEDs.Size = new System.Drawing.Size(131, 13);
			this.lblNoMatchingIEDs.TabIndex = 0;
			this.lblNoMatchingIEDs.Text = "No compatible IEDs found";
			this.lblNoMatchingIEDs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// FlowLayoutPanel1
			// 
			this.FlowLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.FlowLayoutPanel1.AutoSize = true;
			this.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
			this.FlowLayoutPanel1.Controls.Add(this._btnOk);
			this.FlowLayoutPanel1.Controls.Add(this._btnCancel);
			this.FlowLayoutPanel1.Location = new System.Drawing.Point(494, 452);
			this.FlowLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
			this.FlowLayoutPanel1.Name = "FlowLayoutPanel1";
			this.FlowLayoutPanel1.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.FlowLayoutPanel1.Size = new System.Drawing.Size(210, 29);
			this.FlowLayoutPanel1.TabIndex = 8;
			// 
			// _btnOk
			// 
			this._btnOk.Enabled = false;
			this._btnOk.Location = new System.Drawing.Point(3, 3);
			this._btnOk.MinimumSize = new System.Drawing.Size(99, 23);
			this._btnOk.Name = "_btnOk";
			this._btnOk.Size = new System.Drawing.Size(99, 23);
			this._btnOk.TabIndex = 4;
			this._btnOk.Text = "OK";
			this._btnOk.UseVisualStyleBackColor = true;
			this._btnOk.Click += new System.EventHandler(this.OK_Button_Click);
			// 
			// _btnCancel
			// 
			this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this._btnCancel.Location = new System.Drawing.Point(108, 3);
			this._btnCancel.MinimumSize = new System.Drawing.Size(99, 23);
			this._btnCancel.Name = "_btnCancel";
			this._btnCancel.Size = new System.Drawing.Size(99, 23);
			this._btnCancel.TabIndex = 5;
			this._btnCancel.Text = "Cancel";
			this._btnCancel.UseVisualStyleBackColor = true;
			this._btnCancel.Click += new System.EventHandler(this.Cancel_Button_Click);
			// 
			// frmSCDExplorer
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(704, 481);
			this.Controls.Add(this.tblMainTable);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(720, 520);
			this.Name = "frmSCDExplorer";
			this.Text = "Select Virtual IEDs";
			this.mnuView.ResumeLayout(false);
			this.tblMainTable.ResumeLayout(false);
			this.tblMainTable.PerformLayout();
			this.splitContainerMain.Panel1.ResumeLayout(false);
			this.splitContainerMain.Panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.splitContainerMain)).EndInit();
			this.splitContainerMain.ResumeLayout(false);
			this.GCollapsableGroupBoxList1.ResumeLayout(false);
			this.GCollapsableGroupBoxList1.PerformLayout();
			this.tblCollapsablePanels.ResumeLayout(false);
			this.GCollapsableGroupBoxSCLDetails.ResumeLayout(false);
			this.GCollapsableGroupBoxSCLDetails.PerformLayout();
			this.tblSCLDetails.ResumeLayout(false);
			this.tblSCLDetails.PerformLayout();
			this.GCollapsableGroupBoxIEDDetails.ResumeLayout(false);
			this.GCollapsableGroupBoxIEDDetails.PerformLayout();
			this.tblIEDDetails.ResumeLayout(false);
			this.tblIEDDetails.PerformLayout();
			this.GCollapsableGroupBoxFilter.ResumeLayout(false);
			this.GCollapsableGroupBoxFilter.PerformLayout();
			this.tableLayoutPanelFilter.ResumeLayout(false);
			this.tableLayoutPanelFilter.PerformLayout();
			this.tblVirtualIEDData.ResumeLayout(false);
			this.tblVirtualIEDData.PerformLayout();
			this.pnlNoMatchingIEDs.ResumeLayout(false);
			this.pnlNoMatchingIEDs.PerformLayout();
			this.FlowLayoutPanel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#endregion
	}
}
