using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Drawing;
using System.ComponentModel;
using System.Resources;
using System.Runtime;
using System.Runtime.Serialization.Formatters;
using System.Windows.Forms;
using P746RHMI.InitCS;
using Syncfusion.Windows.Forms.Diagram;
using Syncfusion.Windows.Forms.Diagram.Controls;
using Syncfusion.Windows.Forms.Tools.XPMenus;
using Syncfusion.Windows.Forms.Tools;


namespace Syncfusion.Windows.Forms.Diagram.MelbeZo
{
	public partial class MainForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Designer-built layout: measurement rows and the status bar are placed by explicit row
		/// and column indices, so adding a control means shifting those indices.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
			Syncfusion.Windows.Forms.Tools.CaptionButtonsCollection captionButtonsCollection1 = new Syncfusion.Windows.Forms.Tools.CaptionButtonsCollection();
			Syncfusion.Windows.Forms.Tools.CaptionButtonsCollection captionButtonsCollection2 = new Syncfusion.Windows.Forms.Tools.CaptionButtonsCollection();
			this.DockingManager = new Syncfusion.Windows.Forms.Tools.DockingManager(this.components);
			this.toolBox = new Syncfusion.Windows.Forms.Diagram.Controls.PaletteGroupBar(this.components);
			this.grpCommonData = new System.Windows.Forms.Panel();
			this.tlpMeasData = new System.Windows.Forms.TableLayoutPanel();
			this.lblActiveZonePhaseC = new System.Windows.Forms.Label();
			this.lblActiveZonePhaseB = new System.Windows.Forms.Label();
			this.lblZoneMeasurements = new System.Windows.Forms.Label();
			this.lblP746Mode = new System.Windows.Forms.Label();
			this.lblActiveZonePhaseA = new System.Windows.Forms.Label();
			this.lblProtectionStatus = new System.Windows.Forms.Label();
			this.lblTripStatus = new System.Windows.Forms.Label();
			this.lblBlockedZone = new System.Windows.Forms.Label();
			this.lblTripZone = new System.Windows.Forms.Label();
			this.lblAlarmSignals = new System.Windows.Forms.Label();
			this.tableLayoutPanelProtectionStatus = new System.Windows.Forms.TableLayoutPanel();
			this.lblProtectionStatusPhaseA = new System.Windows.Forms.Label();
			this.lblProtectionStatusPhaseB = new System.Windows.Forms.Label();
			this.lblProtectionStatusPhaseC = new System.Windows.Forms.Label();
			this.lbl87BBProtStatusPhaseA = new System.Windows.Forms.Label();
			this.lbl87BBProtStatusPhaseB = new System.Windows.Forms.Label();
			this.lbl87BBProtStatusPhaseC = new System.Windows.Forms.Label();
			this.lbl50BFProtStatusPhaseA = new System.Windows.Forms.Label();
			this.lbl50BFProtStatusPhaseB = new System.Windows.Forms.Label();
			this.lbl50BFProtStatusPhaseC = new System.Windows.Forms.Label();
			this.tableLayoutPanelTripStatus = new System.Windows.Forms.TableLayoutPanel();
			this.lblTripStatusPhaseA = new System.Windows.Forms.Label();
			this.lblTripStatusPhaseB = new System.Windows.Forms.Label();
			this.lblTripStatusPhaseC = new System.Windows.Forms.Label();
			this.lbl87BBTripStatusPhaseA = new System.Windows.Forms.Label();
			this.lbl87BBTripStatusPhaseB = new System.Windows.Forms.Label();
			this.lbl87BBTripStatusPhaseC = new System.Windows.Forms.Label();
			this.lbl50BFTripStatusPhaseA = new System.Windows.Forms.Label();
			this.lbl50BFTripStatusPhaseB = new System.Windows.Forms.Label();
			this.lbl50BFTripStatusPhaseC = new System.Windows.Forms.Label();
			this.tableLayoutPanelBlockedZone = new System.Windows.Forms.TableLayoutPanel();
			this.lblBlockedZonePhaseC = new System.Windows.Forms.Label();
			this.lblBlockedZonePhaseA = new System.Windows.Forms.Label();
			this.lblBlockedZonePhaseB = new System.Windows.Forms.Label();
			this.lblCZBlockedStatusPhaseA = new System.Windows.Forms.Label();
			this.lblCZBlockedStatusPhaseB = new System.Windows.Forms.Label();
			this.lblCZBlockedStatusPhaseC = new System.Windows.Forms.Label();
			this.lblZ1BlockedStatusPhaseA = new System.Windows.Forms.Label();
			this.lblZ1BlockedStatusPhaseC = new System.Windows.Forms.Label();
			this.lblZ2BlockedStatusPhaseB = new System.Windows.Forms.Label();
			this.lblZ1BlockedStatusPhaseB = new System.Windows.Forms.Label();
			this.lblZ2BlockedStatusPhaseC = new System.Windows.Forms.Label();
			this.lblZ2BlockedStatusPhaseA = new System.Windows.Forms.Label();
			this.lblZ3BlockedStatusPhaseC = new System.Windows.Forms.Label();
			this.lblZ4BlockedStatusPhaseC = new System.Windows.Forms.Label();
			this.lblZ3BlockedStatusPhaseB = new System.Windows.Forms.Label();
			this.lblZ4BlockedStatusPhaseB = new System.Windows.Forms.Label();
			this.lblZ4BlockedStatusPhaseA = new System.Windows.Forms.Label();
			this.lblZ3BlockedStatusPhaseA = new System.Windows.Forms.Label();
			this.tableLayoutPanelTripZone = new System.Windows.Forms.TableLayoutPanel();
			this.lblTripZonePhaseC = new System.Windows.Forms.Label();
			this.lblTripZonePhaseA = new System.Windows.Forms.Label();
			this.lblTripZonePhaseB = new System.Windows.Forms.Label();
			this.lblZ1TripStatusPhaseC = new System.Windows.Forms.Label();
			this.lblZ2TripStatusPhaseC = new System.Windows.Forms.Label();
			this.lblZ3TripStatusPhaseC = new System.Windows.Forms.Label();
			this.lblZ4TripStatusPhaseC = new System.Windows.Forms.Label();
			this.lblZ1TripStatusPhaseA = new System.Windows.Forms.Label();
			this.lblZ2TripStatusPhaseA = new System.Windows.Forms.Label();
			this.lblZ3TripStatusPhaseA = new System.Windows.Forms.Label();
			this.lblZ1TripStatusPhaseB = new System.Windows.Forms.Label();
			this.lblZ2TripStatusPhaseB = new System.Windows.Forms.Label();
			this.lblZ3TripStatusPhaseB = new System.Windows.Forms.Label();
			this.lblZ4TripStatusPhaseB = new System.Windows.Forms.Label();
			this.lblZ4TripStatusPhaseA = new System.Windows.Forms.Label();
			this.tableLayoutPanelAlarm = new System.Windows.Forms.TableLayoutPanel();
			this.lblAlarmPhaseC = new System.Windows.Forms.Label();
			this.lblAlarmPhaseA = new System.Windows.Forms.Label();
			this.lblAlarmPhaseB = new System.Windows.Forms.Label();
			this.lblAlarmStatusPhaseA = new System.Windows.Forms.Label();
			this.lblAlarmStatusPhaseB = new System.Windows.Forms.Label();
			this.lblAlarmStatusPhaseC = new System.Windows.Forms.Label();
			this.cboAlarmSignalsPhaseA = new System.Windows.Forms.ComboBox();
			this.cboAlarmSignalsPhaseB = new System.Windows.Forms.ComboBox();
			this.cboAlarmSignalsPhaseC = new System.Windows.Forms.ComboBox();
			this.lvZonePhaseValues = new System.Windows.Forms.ListView();
			this.clmName = new System.Windows.Forms.ColumnHeader();
			this.clmCzValues = new System.Windows.Forms.ColumnHeader();
			this.clmZ1Values = new System.Windows.Forms.ColumnHeader();
			this.clmZ2Values = new System.Windows.Forms.ColumnHeader();
			this.clmZ3Values = new System.Windows.Forms.ColumnHeader();
			this.clmZ4Values = new System.Windows.Forms.ColumnHeader();
			this.smallImageList = new System.Windows.Forms.ImageList(this.components);
			this.smBarItemImages = new System.Windows.Forms.ImageList(this.components);
			this.MenuandToolbarManager = new Syncfusion.Windows.Forms.Tools.XPMenus.MainFrameBarManager(this);
			this.MainMenu = new Syncfusion.Windows.Forms.Tools.XPMenus.Bar(this.MenuandToolbarManager, "Main Menu");
			this.mnuFile = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuFileNew = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFileOpen = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFileSave = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFileSaveAs = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFileClose = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFilePageSetup = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFilePrint = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFilePrintPreview = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFileExit = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuEdit = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuEditUndo = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuEditRedo = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuEditCut = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuEditCopy = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuEditPaste = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuEditSelectAll = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuEditClear = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuEditClearAll = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuView = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuViewToolbar = new Syncfusion.Windows.Forms.Tools.XPMenus.ToolbarListBarItem();
			this.mnuViewStatusBar = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFormatZoom = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuViewZoomIn = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuViewZoomOut = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuViewGrid = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuViewGridProperties = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFormat = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuFormatAlign = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuFormatAlignTop = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFormatAlignBottom = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFormatNudge = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuFormatNudgeUp = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFormatNudgeDown = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFormatNudgeLeft = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuFormatNudgeRight = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuDevice = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuDeviceCommSetup = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuDeviceConnectToP746 = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuDeviceGetDevData = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuDeviceSetTripLatchPeriod = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuDeviceSetPollTmr = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuDeviceStartStopPolling = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuMode = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuModeSwitchBwSeAndDs = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuLanguage = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuLanguageEnglish = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuLanguageFrench = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuLanguageSpanish = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuLanguageGerman = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuLanguageRussian = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuLanguageChinese = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuHelp = new Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem();
			this.mnuHelpAboutMelbeZo = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.mnuHelpUserGuide = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.tlbStandard = new Syncfusion.Windows.Forms.Tools.XPMenus.Bar(this.MenuandToolbarManager, "Standard");
			this.tlbFormatting = new Syncfusion.Windows.Forms.Tools.XPMenus.Bar(this.MenuandToolbarManager, "Formatting");
			this.cboZoomToPercent = new Syncfusion.Windows.Forms.Tools.XPMenus.ComboBoxBarItem();
			this.mnuActivateTxtTool = new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem();
			this.ofdOpenScheme = new System.Windows.Forms.OpenFileDialog();
			this.sfdSaveScheme = new System.Windows.Forms.SaveFileDialog();
			this.lblDevPhaseAStatus = new System.Windows.Forms.Label();
			this.lblComSettingStatus = new System.Windows.Forms.Label();
			this.pnlDeviceAddrStatus = new System.Windows.Forms.Panel();
			this.lblDevAddrStatus = new System.Windows.Forms.Label();
			this.picDevicePhaseAStatus = new System.Windows.Forms.PictureBox();
			this.imgLstFeederGroups = new System.Windows.Forms.ImageList(this.components);
			this.imgLstBusbars = new System.Windows.Forms.ImageList(this.components);
			this.imgLstBusbarGroups = new System.Windows.Forms.ImageList(this.components);
			this.dlgPageSetup = new System.Windows.Forms.PageSetupDialog();
			this.pnlStatusBar = new System.Windows.Forms.TableLayoutPanel();
			this.pnlDevPhaseAStatus = new System.Windows.Forms.TableLayoutPanel();
			this.pnlDevPhaseBStatus = new System.Windows.Forms.TableLayoutPanel();
			this.picDevicePhaseBStatus = new System.Windows.Forms.PictureBox();
			this.lblDevPhaseBStatus = new System.Windows.Forms.Label();
			this.pnlDevPhaseCStatus = new System.Windows.Forms.TableLayoutPanel();
			this.picDevicePhaseCStatus = new System.Windows.Forms.PictureBox();
			this.lblDevPhaseCStatus = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.DockingManager)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.toolBox)).BeginInit();
			this.grpCommonData.SuspendLayout();
			this.tlpMeasData.SuspendLayout();
			this.tableLayoutPanelProtectionStatus.SuspendLayout();
			this.tableLayoutPanelTripStatus.SuspendLayout();
			this.tableLayoutPanelBlockedZone.SuspendLayout();
			this.tableLayoutPanelTripZone.SuspendLayout();
			this.tableLayoutPanelAlarm.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.MenuandToolbarManager)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboZoomToPercent)).BeginInit();
			this.pnlDeviceAddrStatus.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.picDevicePhaseAStatus)).BeginInit();
			this.pnlStatusBar.SuspendLayout();
			this.pnlDevPhaseAStatus.SuspendLayout();
			this.pnlDevPhaseBStatus.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.picDevicePhaseBStatus)).BeginInit();
			this.pnlDevPhaseCStatus.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.picDevicePhaseCStatus)).BeginInit();
			this.SuspendLayout();
			// 
			// DockingManager
			// 
			this.DockingManager.ActiveCaptionFont = new System.Drawing.Font("Segoe UI", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World);
			this.DockingManager.AutoHideTabFont = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.DockingManager.DockLayoutStream = ((System.IO.MemoryStream)(resources.GetObject("DockingManager.DockLayoutStream")));
			this.DockingManager.DockTabFont = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.DockingManager.EnableContextMenu = false;
			this.DockingManager.HostControl = this;
			this.DockingManager.InActiveCaptionFont = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.DockingManager.InActiveCaptionForeGround = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
			this.DockingManager.DragAllow += new Syncfusion.Windows.Forms.Tools.DragAllowEventHandler(this.DockingManager_DragAllow);
			this.DockingManager.CaptionButtons.Add(new Syncfusion.Windows.Forms.Tools.CaptionButton(Syncfusion.Windows.Forms.Tools.CaptionButtonType.Pin, "PinButton"));
			this.DockingManager.SetDockLabel(this.toolBox, "Toolbox");
			captionButtonsCollection1.MergeWith(this.DockingManager.CaptionButtons, false);
			this.DockingManager.SetCustomCaptionButtons(this.toolBox, captionButtonsCollection1);
			this.DockingManager.SetDockLabel(this.grpCommonData, "Measurements Data");
			captionButtonsCollection2.MergeWith(this.DockingManager.CaptionButtons, false);
			this.DockingManager.SetCustomCaptionButtons(this.grpCommonData, captionButtonsCollection2);
			// 
			// toolBox
			// 
			this.toolBox.AllowDrop = true;
			this.toolBox.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
			this.toolBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.toolBox.EditMode = false;
			this.DockingManager.SetEnableDocking(this.toolBox, true);
			this.toolBox.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold);
			this.toolBox.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(33)))), ((int)(((byte)(77)))), ((int)(((byte)(140)))));
			this.toolBox.Location = new System.Drawing.Point(1, 24);
			this.toolBox.Name = "toolBox";
			this.toolBox.PopupClientSize = new System.Drawing.Size(0, 0);
			this.toolBox.Size = new System.Drawing.Size(178, 611);
			this.toolBox.TabIndex = 12;
			this.toolBox.Text = "paletteGroupBar1";
			this.toolBox.VisualStyle = Syncfusion.Windows.Forms.VisualStyle.Office2007;
			// 
			// grpCommonData
			// 
			this.grpCommonData.AutoScroll = true;
			this.grpCommonData.AutoScrollMinSize = new System.Drawing.Size(250, 250);
			this.grpCommonData.Controls.Add(this.tlpMeasData);
			this.DockingManager.SetEnableDocking(this.grpCommonData, true);
			this.grpCommonData.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.grpCommonData.Location = new System.Drawing.Point(1, 24);
			this.grpCommonData.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
			this.grpCommonData.Name = "grpCommonData";
			this.grpCommonData.Padding = new System.Windows.Forms.Padding(3, 4, 3, 4);
			this.grpCommonData.Size = new System.Drawing.Size(416, 611);
			this.grpCommonData.TabIndex = 13;
			// 
			// tlpMeasData
			// 
			this.tlpMeasData.AutoSize = true;
			this.tlpMeasData.ColumnCount = 1;
			this.tlpMeasData.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tlpMeasData.Controls.Add(this.lblActiveZonePhaseC, 0, 3);
			this.tlpMeasData.Controls.Add(this.lblActiveZonePhaseB, 0, 2);
			this.tlpMeasData.Controls.Add(this.lblZoneMeasurements, 0, 4);
			this.tlpMeasData.Controls.Add(this.lblP746Mode, 0, 0);
			this.tlpMeasData.Controls.Add(this.lblActiveZonePhaseA, 0, 1);
			this.tlpMeasData.Controls.Add(this.lblProtectionStatus, 0, 6);
			this.tlpMeasData.Controls.Add(this.lblTripStatus, 0, 8);
			this.tlpMeasData.Controls.Add(this.lblBlockedZone, 0, 10);
			this.tlpMeasData.Controls.Add(this.lblTripZone, 0, 12);
			this.tlpMeasData.Controls.Add(this.lblAlarmSignals, 0, 14);
			this.tlpMeasData.Controls.Add(this.tableLayoutPanelProtectionStatus, 0, 7);
			this.tlpMeasData.Controls.Add(this.tableLayoutPanelTripStatus, 0, 9);
			this.tlpMeasData.Controls.Add(this.tableLayoutPanelBlockedZone, 0, 11);
			this.tlpMeasData.Controls.Add(this.tableLayoutPanelTripZone, 0, 13);
			this.tlpMeasData.Controls.Add(this.tableLayoutPanelAlarm, 0, 15);
			this.tlpMeasData.Controls.Add(this.lvZonePhaseValues, 0, 5);
			this.tlpMeasData.Location = new System.Drawing.Point(3, 4);
			this.tlpMeasData.Margin = new System.Windows.Forms.Padding(0);
			this.tlpMeasData.Name = "tlpMeasData";
			this.tlpMeasData.RowCount = 17;
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tlpMeasData.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tlpMeasData.Size = new System.Drawing.Size(396, 1008);
			this.tlpMeasData.TabIndex = 39;
			// 
			// lblActiveZonePhaseC
			// 
			this.lblActiveZonePhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.lblActiveZonePhaseC.BackColor = System.Drawing.Color.Gainsboro;
			this.lblActiveZonePhaseC.Location = new System.Drawing.Point(7, 92);
			this.lblActiveZonePhaseC.Margin = new System.Windows.Forms.Padding(7, 8, 7, 0);
			this.lblActiveZonePhaseC.Name = "lblActiveZonePhaseC";
			this.lblActiveZonePhaseC.Size = new System.Drawing.Size(382, 20);
			this.lblActiveZonePhaseC.TabIndex = 41;
			this.lblActiveZonePhaseC.Text = "VT Connected to: ------";
			this.lblActiveZonePhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblActiveZonePhaseB
			// 
			this.lblActiveZonePhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.lblActiveZonePhaseB.BackColor = System.Drawing.Color.Gainsboro;
			this.lblActiveZonePhaseB.Location = new System.Drawing.Point(7, 64);
			this.lblActiveZonePhaseB.Margin = new System.Windows.Forms.Padding(7, 8, 7, 0);
			this.lblActiveZonePhaseB.Name = "lblActiveZonePhaseB";
			this.lblActiveZonePhaseB.Size = new System.Drawing.Size(382, 20);
			this.lblActiveZonePhaseB.TabIndex = 40;
			this.lblActiveZonePhaseB.Text = "VT Connected to: ------";
			this.lblActiveZonePhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblZoneMeasurements
			// 
			this.lblZoneMeasurements.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZoneMeasurements.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
			this.lblZoneMeasurements.Location = new System.Drawing.Point(7, 130);
			this.lblZoneMeasurements.Margin = new System.Windows.Forms.Padding(7, 18, 7, 3);
			this.lblZoneMeasurements.Name = "lblZoneMeasurements";
			this.lblZoneMeasurements.Size = new System.Drawing.Size(382, 16);
			this.lblZoneMeasurements.TabIndex = 36;
			this.lblZoneMeasurements.Text = "Zone Measurements";
			this.lblZoneMeasurements.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblP746Mode
			// 
			this.lblP746Mode.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.lblP746Mode.BackColor = System.Drawing.Color.Gainsboro;
			this.lblP746Mode.Location = new System.Drawing.Point(7, 8);
			this.lblP746Mode.Margin = new System.Windows.Forms.Padding(7, 8, 7, 0);
			this.lblP746Mode.Name = "lblP746Mode";
			this.lblP746Mode.Size = new System.Drawing.Size(382, 20);
			this.lblP746Mode.TabIndex = 35;
			this.lblP746Mode.Text = "P746 Mode: ------";
			this.lblP746Mode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblActiveZonePhaseA
			// 
			this.lblActiveZonePhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.lblActiveZonePhaseA.BackColor = System.Drawing.Color.Gainsboro;
			this.lblActiveZonePhaseA.Location = new System.Drawing.Point(7, 36);
			this.lblActiveZonePhaseA.Margin = new System.Windows.Forms.Padding(7, 8, 7, 0);
			this.lblActiveZonePhaseA.Name = "lblActiveZonePhaseA";
			this.lblActiveZonePhaseA.Size = new System.Drawing.Size(382, 20);
			this.lblActiveZonePhaseA.TabIndex = 37;
			this.lblActiveZonePhaseA.Text = "VT Connected to: ------";
			this.lblActiveZonePhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lblProtectionStatus
			// 
			this.lblProtectionStatus.AutoSize = true;
			this.lblProtectionStatus.Location = new System.Drawing.Point(3, 393);
			this.lblProtectionStatus.Name = "lblProtectionStatus";
			this.lblProtectionStatus.Size = new System.Drawing.Size(103, 15);
			this.lblProtectionStatus.TabIndex = 42;
			this.lblProtectionStatus.Text = "ProtectionStatus";
			// 
			// lblTripStatus
			// 
			this.lblTripStatus.AutoSize = true;
			this.lblTripStatus.Location = new System.Drawing.Point(3, 516);
			this.lblTripStatus.Name = "lblTripStatus";
			this.lblTripStatus.Size = new System.Drawing.Size(28, 15);
			this.lblTripStatus.TabIndex = 43;
			this.lblTripStatus.Text = "Trip";
			// 
			// lblBlockedZone
			// 
			this.lblBlockedZone.AutoSize = true;
			this.lblBlockedZone.Location = new System.Drawing.Point(3, 639);
			this.lblBlockedZone.Name = "lblBlockedZone";
			this.lblBlockedZone.Size = new System.Drawing.Size(84, 15);
			this.lblBlockedZone.TabIndex = 44;
			this.lblBlockedZone.Text = "Blocked Zone";
			// 
			// lblTripZone
			// 
			this.lblTripZone.AutoSize = true;
			this.lblTripZone.Location = new System.Drawing.Point(3, 762);
			this.lblTripZone.Name = "lblTripZone";
			this.lblTripZone.Size = new System.Drawing.Size(59, 15);
			this.lblTripZone.TabIndex = 45;
			this.lblTripZone.Text = "Trip Zone";
			// 
			// lblAlarmSignals
			// 
			this.lblAlarmSignals.AutoSize = true;
			this.lblAlarmSignals.Location = new System.Drawing.Point(3, 885);
			this.lblAlarmSignals.Name = "lblAlarmSignals";
			this.lblAlarmSignals.Size = new System.Drawing.Size(41, 15);
			this.lblAlarmSignals.TabIndex = 46;
			this.lblAlarmSignals.Text = "Alarm";
			// 
			// tableLayoutPanelProtectionStatus
			// 
			this.tableLayoutPanelProtectionStatus.AutoSize = true;
			this.tableLayoutPanelProtectionStatus.BackColor = System.Drawing.Color.Gainsboro;
			this.tableLayoutPanelProtectionStatus.ColumnCount = 5;
			this.tableLayoutPanelProtectionStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelProtectionStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanelProtectionStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelProtectionStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelProtectionStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.tableLayoutPanelProtectionStatus.Controls.Add(this.lblProtectionStatusPhaseA, 0, 0);
			this.tableLayoutPanelProtectionStatus.Controls.Add(this.lblProtectionStatusPhaseB, 0, 1);
			this.tableLayoutPanelProtectionStatus.Controls.Add(this.lblProtectionStatusPhaseC, 0, 2);
			this.tableLayoutPanelProtectionStatus.Controls.Add(this.lbl87BBProtStatusPhaseA, 2, 0);
			this.tableLayoutPanelProtectionStatus.Controls.Add(this.lbl87BBProtStatusPhaseB, 2, 1);
			this.tableLayoutPanelProtectionStatus.Controls.Add(this.lbl87BBProtStatusPhaseC, 2, 2);
			this.tableLayoutPanelProtectionStatus.Controls.Add(this.lbl50BFProtStatusPhaseA, 3, 0);
			this.tableLayoutPanelProtectionStatus.Controls.Add(this.lbl50BFProtStatusPhaseB, 3, 1);
			this.tableLayoutPanelProtectionStatus.Controls.Add(this.lbl50BFProtStatusPhaseC, 3, 2);
			this.tableLayoutPanelProtectionStatus.Dock = System.Windows.Forms.DockStyle.Top;
			this.tableLayoutPanelProtectionStatus.Location = new System.Drawing.Point(3, 411);
			this.tableLayoutPanelProtectionStatus.Name = "tableLayoutPanelProtectionStatus";
			this.tableLayoutPanelProtectionStatus.RowCount = 3;
			this.tableLayoutPanelProtectionStatus.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelProtectionStatus.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelProtectionStatus.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelProtectionStatus.Size = new System.Drawing.Size(390, 102);
			this.tableLayoutPanelProtectionStatus.TabIndex = 47;
			// 
			// lblProtectionStatusPhaseA
			// 
			this.lblProtectionStatusPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblProtectionStatusPhaseA.AutoSize = true;
			this.lblProtectionStatusPhaseA.Location = new System.Drawing.Point(3, 9);
			this.lblProtectionStatusPhaseA.Name = "lblProtectionStatusPhaseA";
			this.lblProtectionStatusPhaseA.Size = new System.Drawing.Size(54, 15);
			this.lblProtectionStatusPhaseA.TabIndex = 0;
			this.lblProtectionStatusPhaseA.Text = "Phase A";
			// 
			// lblProtectionStatusPhaseB
			// 
			this.lblProtectionStatusPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblProtectionStatusPhaseB.AutoSize = true;
			this.lblProtectionStatusPhaseB.Location = new System.Drawing.Point(3, 43);
			this.lblProtectionStatusPhaseB.Name = "lblProtectionStatusPhaseB";
			this.lblProtectionStatusPhaseB.Size = new System.Drawing.Size(54, 15);
			this.lblProtectionStatusPhaseB.TabIndex = 1;
			this.lblProtectionStatusPhaseB.Text = "Phase B";
			// 
			// lblProtectionStatusPhaseC
			// 
			this.lblProtectionStatusPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblProtectionStatusPhaseC.AutoSize = true;
			this.lblProtectionStatusPhaseC.Location = new System.Drawing.Point(3, 77);
			this.lblProtectionStatusPhaseC.Name = "lblProtectionStatusPhaseC";
			this.lblProtectionStatusPhaseC.Size = new System.Drawing.Size(54, 15);
			this.lblProtectionStatusPhaseC.TabIndex = 2;
			this.lblProtectionStatusPhaseC.Text = "Phase C";
			// 
			// lbl87BBProtStatusPhaseA
			// 
			this.lbl87BBProtStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl87BBProtStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lbl87BBProtStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl87BBProtStatusPhaseA.ForeColor = System.Drawing.SystemColors.ControlText;
			this.lbl87BBProtStatusPhaseA.Location = new System.Drawing.Point(270, 3);
			this.lbl87BBProtStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lbl87BBProtStatusPhaseA.Name = "lbl87BBProtStatusPhaseA";
			this.lbl87BBProtStatusPhaseA.Size = new System.Drawing.Size(48, 28);
			this.lbl87BBProtStatusPhaseA.TabIndex = 21;
			this.lbl87BBProtStatusPhaseA.Text = "87BB";
			this.lbl87BBProtStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lbl87BBProtStatusPhaseB
			// 
			this.lbl87BBProtStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl87BBProtStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lbl87BBProtStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl87BBProtStatusPhaseB.ForeColor = System.Drawing.SystemColors.ControlText;
			this.lbl87BBProtStatusPhaseB.Location = new System.Drawing.Point(270, 37);
			this.lbl87BBProtStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lbl87BBProtStatusPhaseB.Name = "lbl87BBProtStatusPhaseB";
			this.lbl87BBProtStatusPhaseB.Size = new System.Drawing.Size(48, 28);
			this.lbl87BBProtStatusPhaseB.TabIndex = 22;
			this.lbl87BBProtStatusPhaseB.Text = "87BB";
			this.lbl87BBProtStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lbl87BBProtStatusPhaseC
			// 
			this.lbl87BBProtStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl87BBProtStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lbl87BBProtStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl87BBProtStatusPhaseC.ForeColor = System.Drawing.SystemColors.ControlText;
			this.lbl87BBProtStatusPhaseC.Location = new System.Drawing.Point(270, 71);
			this.lbl87BBProtStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lbl87BBProtStatusPhaseC.Name = "lbl87BBProtStatusPhaseC";
			this.lbl87BBProtStatusPhaseC.Size = new System.Drawing.Size(48, 28);
			this.lbl87BBProtStatusPhaseC.TabIndex = 23;
			this.lbl87BBProtStatusPhaseC.Text = "87BB";
			this.lbl87BBProtStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lbl50BFProtStatusPhaseA
			// 
			this.lbl50BFProtStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl50BFProtStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lbl50BFProtStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl50BFProtStatusPhaseA.Location = new System.Drawing.Point(324, 3);
			this.lbl50BFProtStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lbl50BFProtStatusPhaseA.Name = "lbl50BFProtStatusPhaseA";
			this.lbl50BFProtStatusPhaseA.Size = new System.Drawing.Size(48, 28);
			this.lbl50BFProtStatusPhaseA.TabIndex = 24;
			this.lbl50BFProtStatusPhaseA.Text = "50BF";
			this.lbl50BFProtStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lbl50BFProtStatusPhaseB
			// 
			this.lbl50BFProtStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl50BFProtStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lbl50BFProtStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl50BFProtStatusPhaseB.Location = new System.Drawing.Point(324, 37);
			this.lbl50BFProtStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lbl50BFProtStatusPhaseB.Name = "lbl50BFProtStatusPhaseB";
			this.lbl50BFProtStatusPhaseB.Size = new System.Drawing.Size(48, 28);
			this.lbl50BFProtStatusPhaseB.TabIndex = 25;
			this.lbl50BFProtStatusPhaseB.Text = "50BF";
			this.lbl50BFProtStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lbl50BFProtStatusPhaseC
			// 
			this.lbl50BFProtStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl50BFProtStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lbl50BFProtStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl50BFProtStatusPhaseC.Location = new System.Drawing.Point(324, 71);
			this.lbl50BFProtStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lbl50BFProtStatusPhaseC.Name = "lbl50BFProtStatusPhaseC";
			this.lbl50BFProtStatusPhaseC.Size = new System.Drawing.Size(48, 28);
			this.lbl50BFProtStatusPhaseC.TabIndex = 26;
			this.lbl50BFProtStatusPhaseC.Text = "50BF";
			this.lbl50BFProtStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// tableLayoutPanelTripStatus
			// 
			this.tableLayoutPanelTripStatus.AutoSize = true;
			this.tableLayoutPanelTripStatus.BackColor = System.Drawing.Color.Gainsboro;
			this.tableLayoutPanelTripStatus.ColumnCount = 5;
			this.tableLayoutPanelTripStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTripStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanelTripStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTripStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTripStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.tableLayoutPanelTripStatus.Controls.Add(this.lblTripStatusPhaseA, 0, 0);
			this.tableLayoutPanelTripStatus.Controls.Add(this.lblTripStatusPhaseB, 0, 1);
			this.tableLayoutPanelTripStatus.Controls.Add(this.lblTripStatusPhaseC, 0, 2);
			this.tableLayoutPanelTripStatus.Controls.Add(this.lbl87BBTripStatusPhaseA, 2, 0);
			this.tableLayoutPanelTripStatus.Controls.Add(this.lbl87BBTripStatusPhaseB, 2, 1);
			this.tableLayoutPanelTripStatus.Controls.Add(this.lbl87BBTripStatusPhaseC, 2, 2);
			this.tableLayoutPanelTripStatus.Controls.Add(this.lbl50BFTripStatusPhaseA, 3, 0);
			this.tableLayoutPanelTripStatus.Controls.Add(this.lbl50BFTripStatusPhaseB, 3, 1);
			this.tableLayoutPanelTripStatus.Controls.Add(this.lbl50BFTripStatusPhaseC, 3, 2);
			this.tableLayoutPanelTripStatus.Dock = System.Windows.Forms.DockStyle.Top;
			this.tableLayoutPanelTripStatus.Location = new System.Drawing.Point(3, 534);
			this.tableLayoutPanelTripStatus.Name = "tableLayoutPanelTripStatus";
			this.tableLayoutPanelTripStatus.RowCount = 3;
			this.tableLayoutPanelTripStatus.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelTripStatus.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelTripStatus.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelTripStatus.Size = new System.Drawing.Size(390, 102);
			this.tableLayoutPanelTripStatus.TabIndex = 48;
			// 
			// lblTripStatusPhaseA
			// 
			this.lblTripStatusPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblTripStatusPhaseA.AutoSize = true;
			this.lblTripStatusPhaseA.Location = new System.Drawing.Point(3, 9);
			this.lblTripStatusPhaseA.Name = "lblTripStatusPhaseA";
			this.lblTripStatusPhaseA.Size = new System.Drawing.Size(54, 15);
			this.lblTripStatusPhaseA.TabIndex = 1;
			this.lblTripStatusPhaseA.Text = "Phase A";
			// 
			// lblTripStatusPhaseB
			// 
			this.lblTripStatusPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblTripStatusPhaseB.AutoSize = true;
			this.lblTripStatusPhaseB.Location = new System.Drawing.Point(3, 43);
			this.lblTripStatusPhaseB.Name = "lblTripStatusPhaseB";
			this.lblTripStatusPhaseB.Size = new System.Drawing.Size(54, 15);
			this.lblTripStatusPhaseB.TabIndex = 2;
			this.lblTripStatusPhaseB.Text = "Phase B";
			// 
			// lblTripStatusPhaseC
			// 
			this.lblTripStatusPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblTripStatusPhaseC.AutoSize = true;
			this.lblTripStatusPhaseC.Location = new System.Drawing.Point(3, 77);
			this.lblTripStatusPhaseC.Name = "lblTripStatusPhaseC";
			this.lblTripStatusPhaseC.Size = new System.Drawing.Size(54, 15);
			this.lblTripStatusPhaseC.TabIndex = 3;
			this.lblTripStatusPhaseC.Text = "Phase C";
			// 
			// lbl87BBTripStatusPhaseA
			// 
			this.lbl87BBTripStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl87BBTripStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lbl87BBTripStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl87BBTripStatusPhaseA.ForeColor = System.Drawing.SystemColors.ControlText;
			this.lbl87BBTripStatusPhaseA.Location = new System.Drawing.Point(270, 3);
			this.lbl87BBTripStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lbl87BBTripStatusPhaseA.Name = "lbl87BBTripStatusPhaseA";
			this.lbl87BBTripStatusPhaseA.Size = new System.Drawing.Size(48, 28);
			this.lbl87BBTripStatusPhaseA.TabIndex = 21;
			this.lbl87BBTripStatusPhaseA.Text = "87BB";
			this.lbl87BBTripStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lbl87BBTripStatusPhaseB
			// 
			this.lbl87BBTripStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl87BBTripStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lbl87BBTripStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl87BBTripStatusPhaseB.ForeColor = System.Drawing.SystemColors.ControlText;
			this.lbl87BBTripStatusPhaseB.Location = new System.Drawing.Point(270, 37);
			this.lbl87BBTripStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lbl87BBTripStatusPhaseB.Name = "lbl87BBTripStatusPhaseB";
			this.lbl87BBTripStatusPhaseB.Size = new System.Drawing.Size(48, 28);
			this.lbl87BBTripStatusPhaseB.TabIndex = 22;
			this.lbl87BBTripStatusPhaseB.Text = "87BB";
			this.lbl87BBTripStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lbl87BBTripStatusPhaseC
			// 
			this.lbl87BBTripStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl87BBTripStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lbl87BBTripStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl87BBTripStatusPhaseC.ForeColor = System.Drawing.SystemColors.ControlText;
			this.lbl87BBTripStatusPhaseC.Location = new System.Drawing.Point(270, 71);
			this.lbl87BBTripStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lbl87BBTripStatusPhaseC.Name = "lbl87BBTripStatusPhaseC";
			this.lbl87BBTripStatusPhaseC.Size = new System.Drawing.Size(48, 28);
			this.lbl87BBTripStatusPhaseC.TabIndex = 23;
			this.lbl87BBTripStatusPhaseC.Text = "87BB";
			this.lbl87BBTripStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lbl50BFTripStatusPhaseA
			// 
			this.lbl50BFTripStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl50BFTripStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lbl50BFTripStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl50BFTripStatusPhaseA.Location = new System.Drawing.Point(324, 3);
			this.lbl50BFTripStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lbl50BFTripStatusPhaseA.Name = "lbl50BFTripStatusPhaseA";
			this.lbl50BFTripStatusPhaseA.Size = new System.Drawing.Size(48, 28);
			this.lbl50BFTripStatusPhaseA.TabIndex = 24;
			this.lbl50BFTripStatusPhaseA.Text = "50BF";
			this.lbl50BFTripStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lbl50BFTripStatusPhaseB
			// 
			this.lbl50BFTripStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl50BFTripStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lbl50BFTripStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl50BFTripStatusPhaseB.Location = new System.Drawing.Point(324, 37);
			this.lbl50BFTripStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lbl50BFTripStatusPhaseB.Name = "lbl50BFTripStatusPhaseB";
			this.lbl50BFTripStatusPhaseB.Size = new System.Drawing.Size(48, 28);
			this.lbl50BFTripStatusPhaseB.TabIndex = 25;
			this.lbl50BFTripStatusPhaseB.Text = "50BF";
			this.lbl50BFTripStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lbl50BFTripStatusPhaseC
			// 
			this.lbl50BFTripStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lbl50BFTripStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lbl50BFTripStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lbl50BFTripStatusPhaseC.Location = new System.Drawing.Point(324, 71);
			this.lbl50BFTripStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lbl50BFTripStatusPhaseC.Name = "lbl50BFTripStatusPhaseC";
			this.lbl50BFTripStatusPhaseC.Size = new System.Drawing.Size(48, 28);
			this.lbl50BFTripStatusPhaseC.TabIndex = 26;
			this.lbl50BFTripStatusPhaseC.Text = "50BF";
			this.lbl50BFTripStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// tableLayoutPanelBlockedZone
			// 
			this.tableLayoutPanelBlockedZone.AutoSize = true;
			this.tableLayoutPanelBlockedZone.BackColor = System.Drawing.Color.Gainsboro;
			this.tableLayoutPanelBlockedZone.ColumnCount = 8;
			this.tableLayoutPanelBlockedZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelBlockedZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanelBlockedZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelBlockedZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelBlockedZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelBlockedZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelBlockedZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelBlockedZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblBlockedZonePhaseC, 0, 2);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblBlockedZonePhaseA, 0, 0);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblBlockedZonePhaseB, 0, 1);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblCZBlockedStatusPhaseA, 2, 0);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblCZBlockedStatusPhaseB, 2, 1);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblCZBlockedStatusPhaseC, 2, 2);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ1BlockedStatusPhaseA, 3, 0);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ1BlockedStatusPhaseC, 3, 2);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ2BlockedStatusPhaseB, 4, 1);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ1BlockedStatusPhaseB, 3, 1);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ2BlockedStatusPhaseC, 4, 2);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ2BlockedStatusPhaseA, 4, 0);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ3BlockedStatusPhaseC, 5, 2);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ4BlockedStatusPhaseC, 6, 2);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ3BlockedStatusPhaseB, 5, 1);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ4BlockedStatusPhaseB, 6, 1);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ4BlockedStatusPhaseA, 6, 0);
			this.tableLayoutPanelBlockedZone.Controls.Add(this.lblZ3BlockedStatusPhaseA, 5, 0);
			this.tableLayoutPanelBlockedZone.Dock = System.Windows.Forms.DockStyle.Top;
			this.tableLayoutPanelBlockedZone.Location = new System.Drawing.Point(3, 657);
			this.tableLayoutPanelBlockedZone.Name = "tableLayoutPanelBlockedZone";
			this.tableLayoutPanelBlockedZone.RowCount = 3;
			this.tableLayoutPanelBlockedZone.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelBlockedZone.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelBlockedZone.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelBlockedZone.Size = new System.Drawing.Size(390, 102);
			this.tableLayoutPanelBlockedZone.TabIndex = 49;
			// 
			// lblBlockedZonePhaseC
			// 
			this.lblBlockedZonePhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblBlockedZonePhaseC.AutoSize = true;
			this.lblBlockedZonePhaseC.Location = new System.Drawing.Point(3, 77);
			this.lblBlockedZonePhaseC.Name = "lblBlockedZonePhaseC";
			this.lblBlockedZonePhaseC.Size = new System.Drawing.Size(54, 15);
			this.lblBlockedZonePhaseC.TabIndex = 4;
			this.lblBlockedZonePhaseC.Text = "Phase C";
			// 
			// lblBlockedZonePhaseA
			// 
			this.lblBlockedZonePhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblBlockedZonePhaseA.AutoSize = true;
			this.lblBlockedZonePhaseA.Location = new System.Drawing.Point(3, 9);
			this.lblBlockedZonePhaseA.Name = "lblBlockedZonePhaseA";
			this.lblBlockedZonePhaseA.Size = new System.Drawing.Size(54, 15);
			this.lblBlockedZonePhaseA.TabIndex = 2;
			this.lblBlockedZonePhaseA.Text = "Phase A";
			// 
			// lblBlockedZonePhaseB
			// 
			this.lblBlockedZonePhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblBlockedZonePhaseB.AutoSize = true;
			this.lblBlockedZonePhaseB.Location = new System.Drawing.Point(3, 43);
			this.lblBlockedZonePhaseB.Name = "lblBlockedZonePhaseB";
			this.lblBlockedZonePhaseB.Size = new System.Drawing.Size(54, 15);
			this.lblBlockedZonePhaseB.TabIndex = 3;
			this.lblBlockedZonePhaseB.Text = "Phase B";
			// 
			// lblCZBlockedStatusPhaseA
			// 
			this.lblCZBlockedStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblCZBlockedStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lblCZBlockedStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblCZBlockedStatusPhaseA.Location = new System.Drawing.Point(138, 3);
			this.lblCZBlockedStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lblCZBlockedStatusPhaseA.Name = "lblCZBlockedStatusPhaseA";
			this.lblCZBlockedStatusPhaseA.Size = new System.Drawing.Size(42, 28);
			this.lblCZBlockedStatusPhaseA.TabIndex = 35;
			this.lblCZBlockedStatusPhaseA.Text = "CZ";
			this.lblCZBlockedStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblCZBlockedStatusPhaseB
			// 
			this.lblCZBlockedStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblCZBlockedStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lblCZBlockedStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblCZBlockedStatusPhaseB.Location = new System.Drawing.Point(138, 37);
			this.lblCZBlockedStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lblCZBlockedStatusPhaseB.Name = "lblCZBlockedStatusPhaseB";
			this.lblCZBlockedStatusPhaseB.Size = new System.Drawing.Size(42, 28);
			this.lblCZBlockedStatusPhaseB.TabIndex = 36;
			this.lblCZBlockedStatusPhaseB.Text = "CZ";
			this.lblCZBlockedStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblCZBlockedStatusPhaseC
			// 
			this.lblCZBlockedStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblCZBlockedStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lblCZBlockedStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblCZBlockedStatusPhaseC.Location = new System.Drawing.Point(138, 71);
			this.lblCZBlockedStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lblCZBlockedStatusPhaseC.Name = "lblCZBlockedStatusPhaseC";
			this.lblCZBlockedStatusPhaseC.Size = new System.Drawing.Size(42, 28);
			this.lblCZBlockedStatusPhaseC.TabIndex = 37;
			this.lblCZBlockedStatusPhaseC.Text = "CZ";
			this.lblCZBlockedStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ1BlockedStatusPhaseA
			// 
			this.lblZ1BlockedStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ1BlockedStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lblZ1BlockedStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ1BlockedStatusPhaseA.Location = new System.Drawing.Point(186, 3);
			this.lblZ1BlockedStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ1BlockedStatusPhaseA.Name = "lblZ1BlockedStatusPhaseA";
			this.lblZ1BlockedStatusPhaseA.Size = new System.Drawing.Size(42, 28);
			this.lblZ1BlockedStatusPhaseA.TabIndex = 38;
			this.lblZ1BlockedStatusPhaseA.Text = "1";
			this.lblZ1BlockedStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ1BlockedStatusPhaseC
			// 
			this.lblZ1BlockedStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ1BlockedStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lblZ1BlockedStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ1BlockedStatusPhaseC.Location = new System.Drawing.Point(186, 71);
			this.lblZ1BlockedStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ1BlockedStatusPhaseC.Name = "lblZ1BlockedStatusPhaseC";
			this.lblZ1BlockedStatusPhaseC.Size = new System.Drawing.Size(42, 28);
			this.lblZ1BlockedStatusPhaseC.TabIndex = 39;
			this.lblZ1BlockedStatusPhaseC.Text = "1";
			this.lblZ1BlockedStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ2BlockedStatusPhaseB
			// 
			this.lblZ2BlockedStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ2BlockedStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lblZ2BlockedStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ2BlockedStatusPhaseB.Location = new System.Drawing.Point(234, 37);
			this.lblZ2BlockedStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ2BlockedStatusPhaseB.Name = "lblZ2BlockedStatusPhaseB";
			this.lblZ2BlockedStatusPhaseB.Size = new System.Drawing.Size(42, 28);
			this.lblZ2BlockedStatusPhaseB.TabIndex = 40;
			this.lblZ2BlockedStatusPhaseB.Text = "2";
			this.lblZ2BlockedStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ1BlockedStatusPhaseB
			// 
			this.lblZ1BlockedStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ1BlockedStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lblZ1BlockedStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ1BlockedStatusPhaseB.Location = new System.Drawing.Point(186, 37);
			this.lblZ1BlockedStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ1BlockedStatusPhaseB.Name = "lblZ1BlockedStatusPhaseB";
			this.lblZ1BlockedStatusPhaseB.Size = new System.Drawing.Size(42, 28);
			this.lblZ1BlockedStatusPhaseB.TabIndex = 41;
			this.lblZ1BlockedStatusPhaseB.Text = "1";
			this.lblZ1BlockedStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ2BlockedStatusPhaseC
			// 
			this.lblZ2BlockedStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ2BlockedStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lblZ2BlockedStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ2BlockedStatusPhaseC.Location = new System.Drawing.Point(234, 71);
			this.lblZ2BlockedStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ2BlockedStatusPhaseC.Name = "lblZ2BlockedStatusPhaseC";
			this.lblZ2BlockedStatusPhaseC.Size = new System.Drawing.Size(42, 28);
			this.lblZ2BlockedStatusPhaseC.TabIndex = 42;
			this.lblZ2BlockedStatusPhaseC.Text = "2";
			this.lblZ2BlockedStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ2BlockedStatusPhaseA
			// 
			this.lblZ2BlockedStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ2BlockedStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lblZ2BlockedStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ2BlockedStatusPhaseA.Location = new System.Drawing.Point(234, 3);
			this.lblZ2BlockedStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ2BlockedStatusPhaseA.Name = "lblZ2BlockedStatusPhaseA";
			this.lblZ2BlockedStatusPhaseA.Size = new System.Drawing.Size(42, 28);
			this.lblZ2BlockedStatusPhaseA.TabIndex = 43;
			this.lblZ2BlockedStatusPhaseA.Text = "2";
			this.lblZ2BlockedStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ3BlockedStatusPhaseC
			// 
			this.lblZ3BlockedStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ3BlockedStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lblZ3BlockedStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ3BlockedStatusPhaseC.Location = new System.Drawing.Point(282, 71);
			this.lblZ3BlockedStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ3BlockedStatusPhaseC.Name = "lblZ3BlockedStatusPhaseC";
			this.lblZ3BlockedStatusPhaseC.Size = new System.Drawing.Size(42, 28);
			this.lblZ3BlockedStatusPhaseC.TabIndex = 44;
			this.lblZ3BlockedStatusPhaseC.Text = "3";
			this.lblZ3BlockedStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ4BlockedStatusPhaseC
			// 
			this.lblZ4BlockedStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ4BlockedStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lblZ4BlockedStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ4BlockedStatusPhaseC.Location = new System.Drawing.Point(330, 71);
			this.lblZ4BlockedStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ4BlockedStatusPhaseC.Name = "lblZ4BlockedStatusPhaseC";
			this.lblZ4BlockedStatusPhaseC.Size = new System.Drawing.Size(42, 28);
			this.lblZ4BlockedStatusPhaseC.TabIndex = 45;
			this.lblZ4BlockedStatusPhaseC.Text = "4";
			this.lblZ4BlockedStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ3BlockedStatusPhaseB
			// 
			this.lblZ3BlockedStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ3BlockedStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lblZ3BlockedStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ3BlockedStatusPhaseB.Location = new System.Drawing.Point(282, 37);
			this.lblZ3BlockedStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ3BlockedStatusPhaseB.Name = "lblZ3BlockedStatusPhaseB";
			this.lblZ3BlockedStatusPhaseB.Size = new System.Drawing.Size(42, 28);
			this.lblZ3BlockedStatusPhaseB.TabIndex = 46;
			this.lblZ3BlockedStatusPhaseB.Text = "3";
			this.lblZ3BlockedStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ4BlockedStatusPhaseB
			// 
			this.lblZ4BlockedStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ4BlockedStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lblZ4BlockedStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ4BlockedStatusPhaseB.Location = new System.Drawing.Point(330, 37);
			this.lblZ4BlockedStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ4BlockedStatusPhaseB.Name = "lblZ4BlockedStatusPhaseB";
			this.lblZ4BlockedStatusPhaseB.Size = new System.Drawing.Size(42, 28);
			this.lblZ4BlockedStatusPhaseB.TabIndex = 47;
			this.lblZ4BlockedStatusPhaseB.Text = "4";
			this.lblZ4BlockedStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ4BlockedStatusPhaseA
			// 
			this.lblZ4BlockedStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ4BlockedStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lblZ4BlockedStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ4BlockedStatusPhaseA.Location = new System.Drawing.Point(330, 3);
			this.lblZ4BlockedStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ4BlockedStatusPhaseA.Name = "lblZ4BlockedStatusPhaseA";
			this.lblZ4BlockedStatusPhaseA.Size = new System.Drawing.Size(42, 28);
			this.lblZ4BlockedStatusPhaseA.TabIndex = 48;
			this.lblZ4BlockedStatusPhaseA.Text = "4";
			this.lblZ4BlockedStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ3BlockedStatusPhaseA
			// 
			this.lblZ3BlockedStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ3BlockedStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lblZ3BlockedStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ3BlockedStatusPhaseA.Location = new System.Drawing.Point(282, 3);
			this.lblZ3BlockedStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ3BlockedStatusPhaseA.Name = "lblZ3BlockedStatusPhaseA";
			this.lblZ3BlockedStatusPhaseA.Size = new System.Drawing.Size(42, 28);
			this.lblZ3BlockedStatusPhaseA.TabIndex = 49;
			this.lblZ3BlockedStatusPhaseA.Text = "3";
			this.lblZ3BlockedStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// tableLayoutPanelTripZone
			// 
			this.tableLayoutPanelTripZone.AutoSize = true;
			this.tableLayoutPanelTripZone.BackColor = System.Drawing.Color.Gainsboro;
			this.tableLayoutPanelTripZone.ColumnCount = 7;
			this.tableLayoutPanelTripZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTripZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanelTripZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTripZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTripZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTripZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelTripZone.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.tableLayoutPanelTripZone.Controls.Add(this.lblTripZonePhaseC, 0, 2);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblTripZonePhaseA, 0, 0);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblTripZonePhaseB, 0, 1);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ1TripStatusPhaseC, 2, 2);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ2TripStatusPhaseC, 3, 2);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ3TripStatusPhaseC, 4, 2);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ4TripStatusPhaseC, 5, 2);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ1TripStatusPhaseA, 2, 0);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ2TripStatusPhaseA, 3, 0);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ3TripStatusPhaseA, 4, 0);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ1TripStatusPhaseB, 2, 1);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ2TripStatusPhaseB, 3, 1);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ3TripStatusPhaseB, 4, 1);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ4TripStatusPhaseB, 5, 1);
			this.tableLayoutPanelTripZone.Controls.Add(this.lblZ4TripStatusPhaseA, 5, 0);
			this.tableLayoutPanelTripZone.Dock = System.Windows.Forms.DockStyle.Top;
			this.tableLayoutPanelTripZone.Location = new System.Drawing.Point(3, 780);
			this.tableLayoutPanelTripZone.Name = "tableLayoutPanelTripZone";
			this.tableLayoutPanelTripZone.RowCount = 3;
			this.tableLayoutPanelTripZone.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelTripZone.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelTripZone.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelTripZone.Size = new System.Drawing.Size(390, 102);
			this.tableLayoutPanelTripZone.TabIndex = 50;
			// 
			// lblTripZonePhaseC
			// 
			this.lblTripZonePhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblTripZonePhaseC.AutoSize = true;
			this.lblTripZonePhaseC.Location = new System.Drawing.Point(3, 77);
			this.lblTripZonePhaseC.Name = "lblTripZonePhaseC";
			this.lblTripZonePhaseC.Size = new System.Drawing.Size(54, 15);
			this.lblTripZonePhaseC.TabIndex = 5;
			this.lblTripZonePhaseC.Text = "Phase C";
			// 
			// lblTripZonePhaseA
			// 
			this.lblTripZonePhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblTripZonePhaseA.AutoSize = true;
			this.lblTripZonePhaseA.Location = new System.Drawing.Point(3, 9);
			this.lblTripZonePhaseA.Name = "lblTripZonePhaseA";
			this.lblTripZonePhaseA.Size = new System.Drawing.Size(54, 15);
			this.lblTripZonePhaseA.TabIndex = 3;
			this.lblTripZonePhaseA.Text = "Phase A";
			// 
			// lblTripZonePhaseB
			// 
			this.lblTripZonePhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblTripZonePhaseB.AutoSize = true;
			this.lblTripZonePhaseB.Location = new System.Drawing.Point(3, 43);
			this.lblTripZonePhaseB.Name = "lblTripZonePhaseB";
			this.lblTripZonePhaseB.Size = new System.Drawing.Size(54, 15);
			this.lblTripZonePhaseB.TabIndex = 4;
			this.lblTripZonePhaseB.Text = "Phase B";
			// 
			// lblZ1TripStatusPhaseC
			// 
			this.lblZ1TripStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ1TripStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lblZ1TripStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ1TripStatusPhaseC.Location = new System.Drawing.Point(186, 71);
			this.lblZ1TripStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ1TripStatusPhaseC.Name = "lblZ1TripStatusPhaseC";
			this.lblZ1TripStatusPhaseC.Size = new System.Drawing.Size(42, 28);
			this.lblZ1TripStatusPhaseC.TabIndex = 30;
			this.lblZ1TripStatusPhaseC.Text = "1";
			this.lblZ1TripStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ2TripStatusPhaseC
			// 
			this.lblZ2TripStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ2TripStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lblZ2TripStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ2TripStatusPhaseC.Location = new System.Drawing.Point(234, 71);
			this.lblZ2TripStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ2TripStatusPhaseC.Name = "lblZ2TripStatusPhaseC";
			this.lblZ2TripStatusPhaseC.Size = new System.Drawing.Size(42, 28);
			this.lblZ2TripStatusPhaseC.TabIndex = 31;
			this.lblZ2TripStatusPhaseC.Text = "2";
			this.lblZ2TripStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ3TripStatusPhaseC
			// 
			this.lblZ3TripStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ3TripStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lblZ3TripStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ3TripStatusPhaseC.Location = new System.Drawing.Point(282, 71);
			this.lblZ3TripStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ3TripStatusPhaseC.Name = "lblZ3TripStatusPhaseC";
			this.lblZ3TripStatusPhaseC.Size = new System.Drawing.Size(42, 28);
			this.lblZ3TripStatusPhaseC.TabIndex = 32;
			this.lblZ3TripStatusPhaseC.Text = "3";
			this.lblZ3TripStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ4TripStatusPhaseC
			// 
			this.lblZ4TripStatusPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ4TripStatusPhaseC.BackColor = System.Drawing.Color.Silver;
			this.lblZ4TripStatusPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ4TripStatusPhaseC.Location = new System.Drawing.Point(330, 71);
			this.lblZ4TripStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ4TripStatusPhaseC.Name = "lblZ4TripStatusPhaseC";
			this.lblZ4TripStatusPhaseC.Size = new System.Drawing.Size(42, 28);
			this.lblZ4TripStatusPhaseC.TabIndex = 33;
			this.lblZ4TripStatusPhaseC.Text = "4";
			this.lblZ4TripStatusPhaseC.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ1TripStatusPhaseA
			// 
			this.lblZ1TripStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ1TripStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lblZ1TripStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ1TripStatusPhaseA.Location = new System.Drawing.Point(186, 3);
			this.lblZ1TripStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ1TripStatusPhaseA.Name = "lblZ1TripStatusPhaseA";
			this.lblZ1TripStatusPhaseA.Size = new System.Drawing.Size(42, 28);
			this.lblZ1TripStatusPhaseA.TabIndex = 34;
			this.lblZ1TripStatusPhaseA.Text = "1";
			this.lblZ1TripStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ2TripStatusPhaseA
			// 
			this.lblZ2TripStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ2TripStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lblZ2TripStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ2TripStatusPhaseA.Location = new System.Drawing.Point(234, 3);
			this.lblZ2TripStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ2TripStatusPhaseA.Name = "lblZ2TripStatusPhaseA";
			this.lblZ2TripStatusPhaseA.Size = new System.Drawing.Size(42, 28);
			this.lblZ2TripStatusPhaseA.TabIndex = 35;
			this.lblZ2TripStatusPhaseA.Text = "2";
			this.lblZ2TripStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ3TripStatusPhaseA
			// 
			this.lblZ3TripStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ3TripStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lblZ3TripStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ3TripStatusPhaseA.Location = new System.Drawing.Point(282, 3);
			this.lblZ3TripStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ3TripStatusPhaseA.Name = "lblZ3TripStatusPhaseA";
			this.lblZ3TripStatusPhaseA.Size = new System.Drawing.Size(42, 28);
			this.lblZ3TripStatusPhaseA.TabIndex = 36;
			this.lblZ3TripStatusPhaseA.Text = "3";
			this.lblZ3TripStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ1TripStatusPhaseB
			// 
			this.lblZ1TripStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ1TripStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lblZ1TripStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ1TripStatusPhaseB.Location = new System.Drawing.Point(186, 37);
			this.lblZ1TripStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ1TripStatusPhaseB.Name = "lblZ1TripStatusPhaseB";
			this.lblZ1TripStatusPhaseB.Size = new System.Drawing.Size(42, 28);
			this.lblZ1TripStatusPhaseB.TabIndex = 37;
			this.lblZ1TripStatusPhaseB.Text = "1";
			this.lblZ1TripStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ2TripStatusPhaseB
			// 
			this.lblZ2TripStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ2TripStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lblZ2TripStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ2TripStatusPhaseB.Location = new System.Drawing.Point(234, 37);
			this.lblZ2TripStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ2TripStatusPhaseB.Name = "lblZ2TripStatusPhaseB";
			this.lblZ2TripStatusPhaseB.Size = new System.Drawing.Size(42, 28);
			this.lblZ2TripStatusPhaseB.TabIndex = 38;
			this.lblZ2TripStatusPhaseB.Text = "2";
			this.lblZ2TripStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ3TripStatusPhaseB
			// 
			this.lblZ3TripStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ3TripStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lblZ3TripStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ3TripStatusPhaseB.Location = new System.Drawing.Point(282, 37);
			this.lblZ3TripStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ3TripStatusPhaseB.Name = "lblZ3TripStatusPhaseB";
			this.lblZ3TripStatusPhaseB.Size = new System.Drawing.Size(42, 28);
			this.lblZ3TripStatusPhaseB.TabIndex = 39;
			this.lblZ3TripStatusPhaseB.Text = "3";
			this.lblZ3TripStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ4TripStatusPhaseB
			// 
			this.lblZ4TripStatusPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ4TripStatusPhaseB.BackColor = System.Drawing.Color.Silver;
			this.lblZ4TripStatusPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ4TripStatusPhaseB.Location = new System.Drawing.Point(330, 37);
			this.lblZ4TripStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ4TripStatusPhaseB.Name = "lblZ4TripStatusPhaseB";
			this.lblZ4TripStatusPhaseB.Size = new System.Drawing.Size(42, 28);
			this.lblZ4TripStatusPhaseB.TabIndex = 40;
			this.lblZ4TripStatusPhaseB.Text = "4";
			this.lblZ4TripStatusPhaseB.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// lblZ4TripStatusPhaseA
			// 
			this.lblZ4TripStatusPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.lblZ4TripStatusPhaseA.BackColor = System.Drawing.Color.Silver;
			this.lblZ4TripStatusPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblZ4TripStatusPhaseA.Location = new System.Drawing.Point(330, 3);
			this.lblZ4TripStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lblZ4TripStatusPhaseA.Name = "lblZ4TripStatusPhaseA";
			this.lblZ4TripStatusPhaseA.Size = new System.Drawing.Size(42, 28);
			this.lblZ4TripStatusPhaseA.TabIndex = 41;
			this.lblZ4TripStatusPhaseA.Text = "4";
			this.lblZ4TripStatusPhaseA.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// tableLayoutPanelAlarm
			// 
			this.tableLayoutPanelAlarm.AutoSize = true;
			this.tableLayoutPanelAlarm.BackColor = System.Drawing.Color.Gainsboro;
			this.tableLayoutPanelAlarm.ColumnCount = 5;
			this.tableLayoutPanelAlarm.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelAlarm.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanelAlarm.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelAlarm.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.tableLayoutPanelAlarm.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15F));
			this.tableLayoutPanelAlarm.Controls.Add(this.lblAlarmPhaseC, 0, 2);
			this.tableLayoutPanelAlarm.Controls.Add(this.lblAlarmPhaseA, 0, 0);
			this.tableLayoutPanelAlarm.Controls.Add(this.lblAlarmPhaseB, 0, 1);
			this.tableLayoutPanelAlarm.Controls.Add(this.lblAlarmStatusPhaseA, 2, 0);
			this.tableLayoutPanelAlarm.Controls.Add(this.lblAlarmStatusPhaseB, 2, 1);
			this.tableLayoutPanelAlarm.Controls.Add(this.lblAlarmStatusPhaseC, 2, 2);
			this.tableLayoutPanelAlarm.Controls.Add(this.cboAlarmSignalsPhaseA, 3, 0);
			this.tableLayoutPanelAlarm.Controls.Add(this.cboAlarmSignalsPhaseB, 3, 1);
			this.tableLayoutPanelAlarm.Controls.Add(this.cboAlarmSignalsPhaseC, 3, 2);
			this.tableLayoutPanelAlarm.Dock = System.Windows.Forms.DockStyle.Top;
			this.tableLayoutPanelAlarm.Location = new System.Drawing.Point(3, 903);
			this.tableLayoutPanelAlarm.Name = "tableLayoutPanelAlarm";
			this.tableLayoutPanelAlarm.RowCount = 3;
			this.tableLayoutPanelAlarm.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelAlarm.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelAlarm.RowStyles.Add(new System.Windows.Forms.RowStyle());
			this.tableLayoutPanelAlarm.Size = new System.Drawing.Size(390, 102);
			this.tableLayoutPanelAlarm.TabIndex = 51;
			// 
			// lblAlarmPhaseC
			// 
			this.lblAlarmPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblAlarmPhaseC.AutoSize = true;
			this.lblAlarmPhaseC.Location = new System.Drawing.Point(3, 77);
			this.lblAlarmPhaseC.Name = "lblAlarmPhaseC";
			this.lblAlarmPhaseC.Size = new System.Drawing.Size(54, 15);
			this.lblAlarmPhaseC.TabIndex = 6;
			this.lblAlarmPhaseC.Text = "Phase C";
			// 
			// lblAlarmPhaseA
			// 
			this.lblAlarmPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblAlarmPhaseA.AutoSize = true;
			this.lblAlarmPhaseA.Location = new System.Drawing.Point(3, 9);
			this.lblAlarmPhaseA.Name = "lblAlarmPhaseA";
			this.lblAlarmPhaseA.Size = new System.Drawing.Size(54, 15);
			this.lblAlarmPhaseA.TabIndex = 4;
			this.lblAlarmPhaseA.Text = "Phase A";
			// 
			// lblAlarmPhaseB
			// 
			this.lblAlarmPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblAlarmPhaseB.AutoSize = true;
			this.lblAlarmPhaseB.Location = new System.Drawing.Point(3, 43);
			this.lblAlarmPhaseB.Name = "lblAlarmPhaseB";
			this.lblAlarmPhaseB.Size = new System.Drawing.Size(54, 15);
			this.lblAlarmPhaseB.TabIndex = 5;
			this.lblAlarmPhaseB.Text = "Phase B";
			// 
			// lblAlarmStatusPhaseA
			// 
			this.lblAlarmStatusPhaseA.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.lblAlarmStatusPhaseA.BackColor = System.Drawing.Color.Gainsboro;
			this.lblAlarmStatusPhaseA.Location = new System.Drawing.Point(196, 3);
			this.lblAlarmStatusPhaseA.Margin = new System.Windows.Forms.Padding(3);
			this.lblAlarmStatusPhaseA.Name = "lblAlarmStatusPhaseA";
			this.lblAlarmStatusPhaseA.Size = new System.Drawing.Size(30, 28);
			this.lblAlarmStatusPhaseA.TabIndex = 35;
			// 
			// lblAlarmStatusPhaseB
			// 
			this.lblAlarmStatusPhaseB.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.lblAlarmStatusPhaseB.BackColor = System.Drawing.Color.Gainsboro;
			this.lblAlarmStatusPhaseB.Location = new System.Drawing.Point(196, 37);
			this.lblAlarmStatusPhaseB.Margin = new System.Windows.Forms.Padding(3);
			this.lblAlarmStatusPhaseB.Name = "lblAlarmStatusPhaseB";
			this.lblAlarmStatusPhaseB.Size = new System.Drawing.Size(30, 28);
			this.lblAlarmStatusPhaseB.TabIndex = 36;
			// 
			// lblAlarmStatusPhaseC
			// 
			this.lblAlarmStatusPhaseC.Anchor = System.Windows.Forms.AnchorStyles.Right;
			this.lblAlarmStatusPhaseC.BackColor = System.Drawing.Color.Gainsboro;
			this.lblAlarmStatusPhaseC.Location = new System.Drawing.Point(196, 71);
			this.lblAlarmStatusPhaseC.Margin = new System.Windows.Forms.Padding(3);
			this.lblAlarmStatusPhaseC.Name = "lblAlarmStatusPhaseC";
			this.lblAlarmStatusPhaseC.Size = new System.Drawing.Size(30, 28);
			this.lblAlarmStatusPhaseC.TabIndex = 37;
			// 
			// cboAlarmSignalsPhaseA
			// 
			this.cboAlarmSignalsPhaseA.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.cboAlarmSignalsPhaseA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboAlarmSignalsPhaseA.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cboAlarmSignalsPhaseA.FormattingEnabled = true;
			this.cboAlarmSignalsPhaseA.Location = new System.Drawing.Point(232, 4);
			this.cboAlarmSignalsPhaseA.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
			this.cboAlarmSignalsPhaseA.Name = "cboAlarmSignalsPhaseA";
			this.cboAlarmSignalsPhaseA.Size = new System.Drawing.Size(140, 23);
			this.cboAlarmSignalsPhaseA.TabIndex = 38;
			// 
			// cboAlarmSignalsPhaseB
			// 
			this.cboAlarmSignalsPhaseB.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.cboAlarmSignalsPhaseB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboAlarmSignalsPhaseB.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cboAlarmSignalsPhaseB.FormattingEnabled = true;
			this.cboAlarmSignalsPhaseB.Location = new System.Drawing.Point(232, 38);
			this.cboAlarmSignalsPhaseB.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
			this.cboAlarmSignalsPhaseB.Name = "cboAlarmSignalsPhaseB";
			this.cboAlarmSignalsPhaseB.Size = new System.Drawing.Size(140, 23);
			this.cboAlarmSignalsPhaseB.TabIndex = 39;
			// 
			// cboAlarmSignalsPhaseC
			// 
			this.cboAlarmSignalsPhaseC.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.cboAlarmSignalsPhaseC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboAlarmSignalsPhaseC.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cboAlarmSignalsPhaseC.FormattingEnabled = true;
			this.cboAlarmSignalsPhaseC.Location = new System.Drawing.Point(232, 72);
			this.cboAlarmSignalsPhaseC.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
			this.cboAlarmSignalsPhaseC.Name = "cboAlarmSignalsPhaseC";
			this.cboAlarmSignalsPhaseC.Size = new System.Drawing.Size(140, 23);
			this.cboAlarmSignalsPhaseC.TabIndex = 40;
			// 
			// lvZonePhaseValues
			// 
			this.lvZonePhaseValues.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
			this.lvZonePhaseValues.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
				this.clmName,
				this.clmCzValues,
				this.clmZ1Values,
				this.clmZ2Values,
				this.clmZ3Values,
				this.clmZ4Values});
			this.lvZonePhaseValues.FullRowSelect = true;
			this.lvZonePhaseValues.GridLines = true;
			this.lvZonePhaseValues.Location = new System.Drawing.Point(7, 152);
			this.lvZonePhaseValues.Margin = new System.Windows.Forms.Padding(7, 3, 5, 3);
			this.lvZonePhaseValues.MultiSelect = false;
			this.lvZonePhaseValues.Name = "lvZonePhaseValues";
			this.lvZonePhaseValues.Size = new System.Drawing.Size(381, 238);
			this.lvZonePhaseValues.TabIndex = 18;
			this.lvZonePhaseValues.UseCompatibleStateImageBehavior = false;
			this.lvZonePhaseValues.View = System.Windows.Forms.View.Details;
			// 
			// clmName
			// 
			this.clmName.Text = "";
			// 
			// clmCzValues
			// 
			this.clmCzValues.Text = "CZ     ";
			this.clmCzValues.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// clmZ1Values
			// 
			this.clmZ1Values.Text = "Z1      ";
			this.clmZ1Values.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// clmZ2Values
			// 
			this.clmZ2Values.Text = "Z2       ";
			this.clmZ2Values.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// clmZ3Values
			// 
			this.clmZ3Values.Text = "Z3       ";
			this.clmZ3Values.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// clmZ4Values
			// 
			this.clmZ4Values.Text = "Z4       ";
			this.clmZ4Values.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// smallImageList
			// 
			this.smallImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("smallImageList.ImageStream")));
			this.smallImageList.TransparentColor = System.Drawing.Color.Fuchsia;
			this.smallImageList.Images.SetKeyName(0, "");
			this.smallImageList.Images.SetKeyName(1, "");
			this.smallImageList.Images.SetKeyName(2, "");
			this.smallImageList.Images.SetKeyName(3, "");
			this.smallImageList.Images.SetKeyName(4, "");
			this.smallImageList.Images.SetKeyName(5, "");
			this.smallImageList.Images.SetKeyName(6, "");
			this.smallImageList.Images.SetKeyName(7, "");
			this.smallImageList.Images.SetKeyName(8, "");
			this.smallImageList.Images.SetKeyName(9, "");
			this.smallImageList.Images.SetKeyName(10, "");
			this.smallImageList.Images.SetKeyName(11, "");
			this.smallImageList.Images.SetKeyName(12, "");
			this.smallImageList.Images.SetKeyName(13, "");
			this.smallImageList.Images.SetKeyName(14, "");
			this.smallImageList.Images.SetKeyName(15, "");
			this.smallImageList.Images.SetKeyName(16, "");
			this.smallImageList.Images.SetKeyName(17, "");
			this.smallImageList.Images.SetKeyName(18, "");
			this.smallImageList.Images.SetKeyName(19, "");
			this.smallImageList.Images.SetKeyName(20, "");
			this.smallImageList.Images.SetKeyName(21, "");
			this.smallImageList.Images.SetKeyName(22, "");
			this.smallImageList.Images.SetKeyName(23, "");
			this.smallImageList.Images.SetKeyName(24, "");
			this.smallImageList.Images.SetKeyName(25, "");
			this.smallImageList.Images.SetKeyName(26, "");
			this.smallImageList.Images.SetKeyName(27, "");
			this.smallImageList.Images.SetKeyName(28, "");
			this.smallImageList.Images.SetKeyName(29, "");
			this.smallImageList.Images.SetKeyName(30, "");
			this.smallImageList.Images.SetKeyName(31, "");
			this.smallImageList.Images.SetKeyName(32, "");
			this.smallImageList.Images.SetKeyName(33, "");
			// 
			// smBarItemImages
			// 
			this.smBarItemImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("smBarItemImages.ImageStream")));
			this.smBarItemImages.TransparentColor = System.Drawing.Color.Fuchsia;
			this.smBarItemImages.Images.SetKeyName(0, "");
			this.smBarItemImages.Images.SetKeyName(1, "");
			this.smBarItemImages.Images.SetKeyName(2, "");
			this.smBarItemImages.Images.SetKeyName(3, "");
			this.smBarItemImages.Images.SetKeyName(4, "");
			this.smBarItemImages.Images.SetKeyName(5, "");
			this.smBarItemImages.Images.SetKeyName(6, "");
			this.smBarItemImages.Images.SetKeyName(7, "");
			this.smBarItemImages.Images.SetKeyName(8, "");
			this.smBarItemImages.Images.SetKeyName(9, "");
			this.smBarItemImages.Images.SetKeyName(10, "");
			this.smBarItemImages.Images.SetKeyName(11, "");
			this.smBarItemImages.Images.SetKeyName(12, "");
			this.smBarItemImages.Images.SetKeyName(13, "");
			this.smBarItemImages.Images.SetKeyName(14, "");
			this.smBarItemImages.Images.SetKeyName(15, "");
			this.smBarItemImages.Images.SetKeyName(16, "");
			this.smBarItemImages.Images.SetKeyName(17, "");
			this.smBarItemImages.Images.SetKeyName(18, "");
			this.smBarItemImages.Images.SetKeyName(19, "");
			this.smBarItemImages.Images.SetKeyName(20, "");
			this.smBarItemImages.Images.SetKeyName(21, "");
			this.smBarItemImages.Images.SetKeyName(22, "");
			this.smBarItemImages.Images.SetKeyName(23, "");
			this.smBarItemImages.Images.SetKeyName(24, "");
			this.smBarItemImages.Images.SetKeyName(25, "");
			this.smBarItemImages.Images.SetKeyName(26, "");
			this.smBarItemImages.Images.SetKeyName(27, "");
			this.smBarItemImages.Images.SetKeyName(28, "");
			this.smBarItemImages.Images.SetKeyName(29, "");
			this.smBarItemImages.Images.SetKeyName(30, "");
			this.smBarItemImages.Images.SetKeyName(31, "");
			this.smBarItemImages.Images.SetKeyName(32, "");
			this.smBarItemImages.Images.SetKeyName(33, "");
			this.smBarItemImages.Images.SetKeyName(34, "");
			this.smBarItemImages.Images.SetKeyName(35, "");
			this.smBarItemImages.Images.SetKeyName(36, "");
			this.smBarItemImages.Images.SetKeyName(37, "");
			this.smBarItemImages.Images.SetKeyName(38, "");
			this.smBarItemImages.Images.SetKeyName(39, "");
			this.smBarItemImages.Images.SetKeyName(40, "");
			this.smBarItemImages.Images.SetKeyName(41, "");
			this.smBarItemImages.Images.SetKeyName(42, "");
			this.smBarItemImages.Images.SetKeyName(43, "");
			this.smBarItemImages.Images.SetKeyName(44, "");
			this.smBarItemImages.Images.SetKeyName(45, "");
			this.smBarItemImages.Images.SetKeyName(46, "");
			this.smBarItemImages.Images.SetKeyName(47, "");
			this.smBarItemImages.Images.SetKeyName(48, "");
			this.smBarItemImages.Images.SetKeyName(49, "");
			this.smBarItemImages.Images.SetKeyName(50, "");
			this.smBarItemImages.Images.SetKeyName(51, "");
			this.smBarItemImages.Images.SetKeyName(52, "");
			this.smBarItemImages.Images.SetKeyName(53, "");
			this.smBarItemImages.Images.SetKeyName(54, "");
			this.smBarItemImages.Images.SetKeyName(55, "");
			this.smBarItemImages.Images.SetKeyName(56, "");
			this.smBarItemImages.Images.SetKeyName(57, "");
			this.smBarItemImages.Images.SetKeyName(58, "");
			this.smBarItemImages.Images.SetKeyName(59, "");
			this.smBarItemImages.Images.SetKeyName(60, "");
			this.smBarItemImages.Images.SetKeyName(61, "");
			this.smBarItemImages.Images.SetKeyName(62, "");
			this.smBarItemImages.Images.SetKeyName(63, "");
			this.smBarItemImages.Images.SetKeyName(64, "");
			this.smBarItemImages.Images.SetKeyName(65, "");
			this.smBarItemImages.Images.SetKeyName(66, "");
			this.smBarItemImages.Images.SetKeyName(67, "");
			this.smBarItemImages.Images.SetKeyName(68, "");
			this.smBarItemImages.Images.SetKeyName(69, "");
			this.smBarItemImages.Images.SetKeyName(70, "");
			this.smBarItemImages.Images.SetKeyName(71, "");
			this.smBarItemImages.Images.SetKeyName(72, "");
			this.smBarItemImages.Images.SetKeyName(73, "");
			this.smBarItemImages.Images.SetKeyName(74, "");
			this.smBarItemImages.Images.SetKeyName(75, "");
			this.smBarItemImages.Images.SetKeyName(76, "");
			this.smBarItemImages.Images.SetKeyName(77, "");
			this.smBarItemImages.Images.SetKeyName(78, "Status_Green.png");
			// 
			// MenuandToolbarManager
			// 
			this.MenuandToolbarManager.BarPositionInfo = ((System.IO.MemoryStream)(resources.GetObject("MenuandToolbarManager.BarPositionInfo")));
			this.MenuandToolbarManager.Bars.Add(this.MainMenu);
			this.MenuandToolbarManager.Bars.Add(this.tlbStandard);
			this.MenuandToolbarManager.Bars.Add(this.tlbFormatting);
			this.MenuandToolbarManager.Categories.Add("Sub Menus");
			this.MenuandToolbarManager.Categories.Add("File");
			this.MenuandToolbarManager.Categories.Add("Edit");
			this.MenuandToolbarManager.Categories.Add("View");
			this.MenuandToolbarManager.Categories.Add("Format");
			this.MenuandToolbarManager.Categories.Add("Device");
			this.MenuandToolbarManager.Categories.Add("Mode");
			this.MenuandToolbarManager.Categories.Add("Help");
			this.MenuandToolbarManager.Categories.Add("Zoom");
			this.MenuandToolbarManager.Categories.Add("Align");
			this.MenuandToolbarManager.Categories.Add("Nudge");
			this.MenuandToolbarManager.Categories.Add("Language");
			this.MenuandToolbarManager.Categories.Add("Text Tool");
			this.MenuandToolbarManager.CurrentBaseFormType = "System.Windows.Forms.Form";
			this.MenuandToolbarManager.EnableCustomizing = false;
			this.MenuandToolbarManager.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.MenuandToolbarManager.Form = this;
			this.MenuandToolbarManager.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuFileNew,
				this.mnuFile,
				this.mnuFileOpen,
				this.mnuEdit,
				this.mnuFileSave,
				this.mnuView,
				this.mnuFileSaveAs,
				this.mnuFormat,
				this.mnuFileClose,
				this.mnuDevice,
				this.mnuFilePageSetup,
				this.mnuMode,
				this.mnuFilePrint,
				this.mnuHelp,
				this.mnuFilePrintPreview,
				this.mnuFormatAlign,
				this.mnuFileExit,
				this.mnuFormatNudge,
				this.mnuEditUndo,
				this.mnuEditRedo,
				this.mnuEditCut,
				this.mnuEditCopy,
				this.mnuEditPaste,
				this.mnuEditSelectAll,
				this.mnuEditClear,
				this.mnuEditClearAll,
				this.mnuViewToolbar,
				this.mnuViewStatusBar,
				this.mnuViewGrid,
				this.mnuViewGridProperties,
				this.mnuFormatZoom,
				this.mnuViewZoomIn,
				this.mnuViewZoomOut,
				this.mnuFormatAlignTop,
				this.mnuFormatAlignBottom,
				this.mnuFormatNudgeUp,
				this.mnuFormatNudgeDown,
				this.mnuFormatNudgeLeft,
				this.mnuFormatNudgeRight,
				this.mnuDeviceCommSetup,
				this.mnuDeviceConnectToP746,
				this.mnuDeviceSetPollTmr,
				this.mnuDeviceStartStopPolling,
				this.mnuModeSwitchBwSeAndDs,
				this.mnuHelpAboutMelbeZo,
				this.mnuHelpUserGuide,
				this.cboZoomToPercent,
				this.mnuDeviceGetDevData,
				this.mnuLanguage,
				this.mnuLanguageEnglish,
				this.mnuLanguageFrench,
				this.mnuLanguageSpanish,
				this.mnuLanguageGerman,
				this.mnuLanguageRussian,
				this.mnuLanguageChinese,
				this.mnuActivateTxtTool,
				this.mnuDeviceSetTripLatchPeriod});
			this.MenuandToolbarManager.Office2007Theme = Syncfusion.Windows.Forms.Office2007Theme.Black;
			this.MenuandToolbarManager.ResetCustomization = false;
			this.MenuandToolbarManager.Style = Syncfusion.Windows.Forms.VisualStyle.Default;
			// 
			// MainMenu
			// 
			this.MainMenu.BarName = "Main Menu";
			this.MainMenu.BarStyle = ((Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle)(((Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle.IsMainMenu | Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle.RotateWhenVertical) | Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle.Visible)));
			this.MainMenu.Caption = "Main Menu";
			this.MainMenu.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuFile,
				this.mnuEdit,
				this.mnuView,
				this.mnuFormat,
				this.mnuDevice,
				this.mnuMode,
				this.mnuLanguage,
				this.mnuHelp});
			this.MainMenu.Manager = this.MenuandToolbarManager;
			// 
			// mnuFile
			// 
			this.mnuFile.CategoryIndex = 0;
			this.mnuFile.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFile.ID = "File";
			this.mnuFile.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuFileNew,
				this.mnuFileOpen,
				this.mnuFileSave,
				this.mnuFileSaveAs,
				this.mnuFileClose,
				this.mnuFilePageSetup,
				this.mnuFilePrint,
				this.mnuFilePrintPreview,
				this.mnuFileExit});
			this.mnuFile.Text = "&File";
			// 
			// mnuFileNew
			// 
			this.mnuFileNew.CategoryIndex = 1;
			this.mnuFileNew.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFileNew.ID = "New";
			this.mnuFileNew.ImageIndex = 0;
			this.mnuFileNew.ImageList = this.smallImageList;
			this.mnuFileNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN;
			this.mnuFileNew.Text = "&New";
			this.mnuFileNew.Click += new System.EventHandler(this.mnuFileNew_Click);
			// 
			// mnuFileOpen
			// 
			this.mnuFileOpen.CategoryIndex = 1;
			this.mnuFileOpen.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFileOpen.ID = "Open";
			this.mnuFileOpen.ImageIndex = 1;
			this.mnuFileOpen.ImageList = this.smallImageList;
			this.mnuFileOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO;
			this.mnuFileOpen.Text = "&Open";
			this.mnuFileOpen.Click += new System.EventHandler(this.mnuFileOpen_Click);
			// 
			// mnuFileSave
			// 
			this.mnuFileSave.CategoryIndex = 1;
			this.mnuFileSave.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFileSave.ID = "Save";
			this.mnuFileSave.ImageIndex = 2;
			this.mnuFileSave.ImageList = this.smallImageList;
			this.mnuFileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS;
			this.mnuFileSave.Text = "&Save";
			this.mnuFileSave.Click += new System.EventHandler(this.mnuFileSave_Click);
			// 
			// mnuFileSaveAs
			// 
			this.mnuFileSaveAs.CategoryIndex = 1;
			this.mnuFileSaveAs.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFileSaveAs.ID = "Save As...";
			this.mnuFileSaveAs.Text = "Save As...";
			this.mnuFileSaveAs.Click += new System.EventHandler(this.mnuFileSaveAs_Click);
			// 
			// mnuFileClose
			// 
			this.mnuFileClose.CategoryIndex = 1;
			this.mnuFileClose.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFileClose.ID = "Close";
			this.mnuFileClose.Text = "Close";
			this.mnuFileClose.Click += new System.EventHandler(this.mnuFileClose_Click);
			// 
			// mnuFilePageSetup
			// 
			this.mnuFilePageSetup.CategoryIndex = 1;
			this.mnuFilePageSetup.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFilePageSetup.ID = "Page Setup";
			this.mnuFilePageSetup.ImageIndex = 5;
			this.mnuFilePageSetup.ImageList = this.smallImageList;
			this.mnuFilePageSetup.Text = "Page Setup";
			this.mnuFilePageSetup.Click += new System.EventHandler(this.mnuFilePageSetup_Click);
			// 
			// mnuFilePrint
			// 
			this.mnuFilePrint.CategoryIndex = 1;
			this.mnuFilePrint.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFilePrint.ID = "Print";
			this.mnuFilePrint.ImageIndex = 6;
			this.mnuFilePrint.ImageList = this.smallImageList;
			this.mnuFilePrint.Text = "Print";
			this.mnuFilePrint.Click += new System.EventHandler(this.mnuFilePrint_Click);
			// 
			// mnuFilePrintPreview
			// 
			this.mnuFilePrintPreview.CategoryIndex = 1;
			this.mnuFilePrintPreview.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFilePrintPreview.ID = "Print Preview";
			this.mnuFilePrintPreview.ImageIndex = 3;
			this.mnuFilePrintPreview.ImageList = this.smallImageList;
			this.mnuFilePrintPreview.Text = "Print Preview";
			this.mnuFilePrintPreview.Click += new System.EventHandler(this.mnuFilePrintPreview_Click);
			// 
			// mnuFileExit
			// 
			this.mnuFileExit.CategoryIndex = 1;
			this.mnuFileExit.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFileExit.ID = "Exit";
			this.mnuFileExit.Text = "Exit";
			this.mnuFileExit.Click += new System.EventHandler(this.mnuFileExit_Click);
			// 
			// mnuEdit
			// 
			this.mnuEdit.CategoryIndex = 0;
			this.mnuEdit.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuEdit.ID = "Edit";
			this.mnuEdit.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuEditUndo,
				this.mnuEditRedo,
				this.mnuEditCut,
				this.mnuEditCopy,
				this.mnuEditPaste,
				this.mnuEditSelectAll,
				this.mnuEditClear,
				this.mnuEditClearAll});
			this.mnuEdit.Text = "Edit";
			// 
			// mnuEditUndo
			// 
			this.mnuEditUndo.CategoryIndex = 2;
			this.mnuEditUndo.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuEditUndo.ID = "Undo";
			this.mnuEditUndo.ImageIndex = 10;
			this.mnuEditUndo.ImageList = this.smallImageList;
			this.mnuEditUndo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ;
			this.mnuEditUndo.Text = "&Undo";
			this.mnuEditUndo.Click += new System.EventHandler(this.mnuEditUndo_Click);
			// 
			// mnuEditRedo
			// 
			this.mnuEditRedo.CategoryIndex = 2;
			this.mnuEditRedo.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuEditRedo.ID = "Redo";
			this.mnuEditRedo.ImageIndex = 11;
			this.mnuEditRedo.ImageList = this.smallImageList;
			this.mnuEditRedo.Shortcut = System.Windows.Forms.Shortcut.CtrlY;
			this.mnuEditRedo.Text = "&Redo";
			this.mnuEditRedo.Click += new System.EventHandler(this.mnuEditRedo_Click);
			// 
			// mnuEditCut
			// 
			this.mnuEditCut.CategoryIndex = 2;
			this.mnuEditCut.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuEditCut.ID = "Cut";
			this.mnuEditCut.ImageIndex = 8;
			this.mnuEditCut.ImageList = this.smallImageList;
			this.mnuEditCut.Shortcut = System.Windows.Forms.Shortcut.CtrlX;
			this.mnuEditCut.Text = "C&ut";
			this.mnuEditCut.Click += new System.EventHandler(this.mnuEditCut_Click);
			// 
			// mnuEditCopy
			// 
			this.mnuEditCopy.CategoryIndex = 2;
			this.mnuEditCopy.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuEditCopy.ID = "Copy";
			this.mnuEditCopy.ImageIndex = 7;
			this.mnuEditCopy.ImageList = this.smallImageList;
			this.mnuEditCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC;
			this.mnuEditCopy.Text = "&Copy";
			this.mnuEditCopy.Click += new System.EventHandler(this.mnuEditCopy_Click);
			// 
			// mnuEditPaste
			// 
			this.mnuEditPaste.CategoryIndex = 2;
			this.mnuEditPaste.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuEditPaste.ID = "Paste";
			this.mnuEditPaste.ImageIndex = 9;
			this.mnuEditPaste.ImageList = this.smallImageList;
			this.mnuEditPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV;
			this.mnuEditPaste.Text = "&Paste";
			this.mnuEditPaste.Click += new System.EventHandler(this.mnuEditPaste_Click);
			// 
			// mnuEditSelectAll
			// 
			this.mnuEditSelectAll.CategoryIndex = 2;
			this.mnuEditSelectAll.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuEditSelectAll.ID = "Select All";
			this.mnuEditSelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA;
			this.mnuEditSelectAll.Text = "Select &All";
			this.mnuEditSelectAll.Click += new System.EventHandler(this.mnuEditSelectAll_Click);
			// 
			// mnuEditClear
			// 
			this.mnuEditClear.CategoryIndex = 2;
			this.mnuEditClear.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuEditClear.ID = "Clear";
			this.mnuEditClear.ImageIndex = 12;
			this.mnuEditClear.ImageList = this.smallImageList;
			this.mnuEditClear.Shortcut = System.Windows.Forms.Shortcut.Del;
			this.mnuEditClear.Text = "&Clear";
			this.mnuEditClear.Click += new System.EventHandler(this.mnuEditClear_Click);
			// 
			// mnuEditClearAll
			// 
			this.mnuEditClearAll.CategoryIndex = 2;
			this.mnuEditClearAll.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuEditClearAll.ID = "Clear All";
			this.mnuEditClearAll.Text = "Clear All";
			this.mnuEditClearAll.Click += new System.EventHandler(this.mnuEditClearAll_Click);
			// 
			// mnuView
			// 
			this.mnuView.CategoryIndex = 0;
			this.mnuView.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuView.ID = "View";
			this.mnuView.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuViewToolbar,
				this.mnuViewStatusBar,
				this.mnuFormatZoom,
				this.mnuViewGrid,
				this.mnuViewGridProperties});
			this.mnuView.Text = "View";
			// 
			// mnuViewToolbar
			// 
			this.mnuViewToolbar.CategoryIndex = 3;
			this.mnuViewToolbar.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuViewToolbar.ID = "Tool Bar";
			this.mnuViewToolbar.Text = "Tool Bar";
			// 
			// mnuViewStatusBar
			// 
			this.mnuViewStatusBar.CategoryIndex = 3;
			this.mnuViewStatusBar.Checked = true;
			this.mnuViewStatusBar.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuViewStatusBar.ID = "Status Bar";
			this.mnuViewStatusBar.Text = "Status Bar";
			this.mnuViewStatusBar.Visible = false;
			// 
			// mnuFormatZoom
			// 
			this.mnuFormatZoom.CategoryIndex = 0;
			this.mnuFormatZoom.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFormatZoom.ID = "Zoom";
			this.mnuFormatZoom.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuViewZoomIn,
				this.mnuViewZoomOut});
			this.mnuFormatZoom.Style = Syncfusion.Windows.Forms.VisualStyle.Office2007;
			this.mnuFormatZoom.Text = "Zoom";
			// 
			// mnuViewZoomIn
			// 
			this.mnuViewZoomIn.CategoryIndex = 8;
			this.mnuViewZoomIn.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuViewZoomIn.ID = "Zoom In";
			this.mnuViewZoomIn.ImageIndex = 76;
			this.mnuViewZoomIn.ImageList = this.smBarItemImages;
			this.mnuViewZoomIn.Text = "Zoom In";
			this.mnuViewZoomIn.Click += new System.EventHandler(this.mnuViewZoomIn_Click);
			// 
			// mnuViewZoomOut
			// 
			this.mnuViewZoomOut.CategoryIndex = 8;
			this.mnuViewZoomOut.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuViewZoomOut.ID = "Zoom Out";
			this.mnuViewZoomOut.ImageIndex = 77;
			this.mnuViewZoomOut.ImageList = this.smBarItemImages;
			this.mnuViewZoomOut.Text = "Zoom Out";
			this.mnuViewZoomOut.Click += new System.EventHandler(this.mnuViewZoomOut_Click);
			// 
			// mnuViewGrid
			// 
			this.mnuViewGrid.CategoryIndex = 3;
			this.mnuViewGrid.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuViewGrid.ID = "Grid";
			this.mnuViewGrid.Text = "Grid";
			this.mnuViewGrid.Click += new System.EventHandler(this.mnuViewGrid_Click);
			// 
			// mnuViewGridProperties
			// 
			this.mnuViewGridProperties.CategoryIndex = 3;
			this.mnuViewGridProperties.Checked = true;
			this.mnuViewGridProperties.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuViewGridProperties.ID = "Grid Properties";
			this.mnuViewGridProperties.Text = "Grid Properties";
			this.mnuViewGridProperties.Visible = false;
			// 
			// mnuFormat
			// 
			this.mnuFormat.CategoryIndex = 0;
			this.mnuFormat.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFormat.ID = "Format";
			this.mnuFormat.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuFormatAlign,
				this.mnuFormatNudge});
			this.mnuFormat.Text = "Format";
			// 
			// mnuFormatAlign
			// 
			this.mnuFormatAlign.CategoryIndex = 0;
			this.mnuFormatAlign.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFormatAlign.ID = "Align";
			this.mnuFormatAlign.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuFormatAlignTop,
				this.mnuFormatAlignBottom});
			this.mnuFormatAlign.Style = Syncfusion.Windows.Forms.VisualStyle.Office2007;
			this.mnuFormatAlign.Text = "Align";
			// 
			// mnuFormatAlignTop
			// 
			this.mnuFormatAlignTop.CategoryIndex = 9;
			this.mnuFormatAlignTop.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFormatAlignTop.ID = "Align Top";
			this.mnuFormatAlignTop.ImageIndex = 73;
			this.mnuFormatAlignTop.ImageList = this.smBarItemImages;
			this.mnuFormatAlignTop.Text = "Align Top";
			this.mnuFormatAlignTop.Visible = false;
			this.mnuFormatAlignTop.Click += new System.EventHandler(this.mnuFormatAlignTop_Click);
			// 
			// mnuFormatAlignBottom
			// 
			this.mnuFormatAlignBottom.CategoryIndex = 9;
			this.mnuFormatAlignBottom.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFormatAlignBottom.ID = "Align Bottom";
			this.mnuFormatAlignBottom.ImageIndex = 26;
			this.mnuFormatAlignBottom.ImageList = this.smBarItemImages;
			this.mnuFormatAlignBottom.Text = "Align Bottom";
			this.mnuFormatAlignBottom.Visible = false;
			this.mnuFormatAlignBottom.Click += new System.EventHandler(this.mnuFormatAlignBottom_Click);
			// 
			// mnuFormatNudge
			// 
			this.mnuFormatNudge.CategoryIndex = 0;
			this.mnuFormatNudge.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFormatNudge.ID = "Nudge";
			this.mnuFormatNudge.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuFormatNudgeUp,
				this.mnuFormatNudgeDown,
				this.mnuFormatNudgeLeft,
				this.mnuFormatNudgeRight});
			this.mnuFormatNudge.Style = Syncfusion.Windows.Forms.VisualStyle.Office2007;
			this.mnuFormatNudge.Text = "Nudge";
			// 
			// mnuFormatNudgeUp
			// 
			this.mnuFormatNudgeUp.CategoryIndex = 10;
			this.mnuFormatNudgeUp.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFormatNudgeUp.ID = "Nudge Up";
			this.mnuFormatNudgeUp.ImageIndex = 21;
			this.mnuFormatNudgeUp.ImageList = this.smBarItemImages;
			this.mnuFormatNudgeUp.Text = "Nudge Up";
			this.mnuFormatNudgeUp.Visible = false;
			this.mnuFormatNudgeUp.Click += new System.EventHandler(this.mnuFormatNudgeUp_Click);
			// 
			// mnuFormatNudgeDown
			// 
			this.mnuFormatNudgeDown.CategoryIndex = 10;
			this.mnuFormatNudgeDown.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFormatNudgeDown.ID = "Nudge Down";
			this.mnuFormatNudgeDown.ImageIndex = 22;
			this.mnuFormatNudgeDown.ImageList = this.smBarItemImages;
			this.mnuFormatNudgeDown.Text = "Nudge Down";
			this.mnuFormatNudgeDown.Visible = false;
			this.mnuFormatNudgeDown.Click += new System.EventHandler(this.mnuFormatNudgeDown_Click);
			// 
			// mnuFormatNudgeLeft
			// 
			this.mnuFormatNudgeLeft.CategoryIndex = 10;
			this.mnuFormatNudgeLeft.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFormatNudgeLeft.ID = "Nudge Left";
			this.mnuFormatNudgeLeft.ImageIndex = 19;
			this.mnuFormatNudgeLeft.ImageList = this.smBarItemImages;
			this.mnuFormatNudgeLeft.Text = "Nudge Left";
			this.mnuFormatNudgeLeft.Visible = false;
			this.mnuFormatNudgeLeft.Click += new System.EventHandler(this.mnuFormatNudgeLeft_Click);
			// 
			// mnuFormatNudgeRight
			// 
			this.mnuFormatNudgeRight.CategoryIndex = 10;
			this.mnuFormatNudgeRight.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuFormatNudgeRight.ID = "Nudge Right";
			this.mnuFormatNudgeRight.ImageIndex = 20;
			this.mnuFormatNudgeRight.ImageList = this.smBarItemImages;
			this.mnuFormatNudgeRight.Text = "Nudge Right";
			this.mnuFormatNudgeRight.Visible = false;
			this.mnuFormatNudgeRight.Click += new System.EventHandler(this.mnuFormatNudgeRight_Click);
			// 
			// mnuDevice
			// 
			this.mnuDevice.CategoryIndex = 0;
			this.mnuDevice.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuDevice.ID = "Device";
			this.mnuDevice.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuDeviceCommSetup,
				this.mnuDeviceConnectToP746,
				this.mnuDeviceGetDevData,
				this.mnuDeviceSetTripLatchPeriod,
				this.mnuDeviceSetPollTmr,
				this.mnuDeviceStartStopPolling});
			this.mnuDevice.Text = "Device";
			// 
			// mnuDeviceCommSetup
			// 
			this.mnuDeviceCommSetup.CategoryIndex = 5;
			this.mnuDeviceCommSetup.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuDeviceCommSetup.ID = "Communication Setup";
			this.mnuDeviceCommSetup.Text = "Communication Setup";
			this.mnuDeviceCommSetup.Click += new System.EventHandler(this.mnuDeviceCommSetup_Click);
			// 
			// mnuDeviceConnectToP746
			// 
			this.mnuDeviceConnectToP746.CategoryIndex = 5;
			this.mnuDeviceConnectToP746.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuDeviceConnectToP746.ID = "Connect to P746";
			this.mnuDeviceConnectToP746.Text = "Connect to P746";
			this.mnuDeviceConnectToP746.Click += new System.EventHandler(this.mnuDeviceConnectToP746_Click);
			// 
			// mnuDeviceGetDevData
			// 
			this.mnuDeviceGetDevData.CategoryIndex = 5;
			this.mnuDeviceGetDevData.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuDeviceGetDevData.ID = "Get Device Data";
			this.mnuDeviceGetDevData.Text = "Get Device Data";
			this.mnuDeviceGetDevData.Click += new System.EventHandler(this.mnuDeviceGetDevData_Click);
			// 
			// mnuDeviceSetTripLatchPeriod
			// 
			this.mnuDeviceSetTripLatchPeriod.CategoryIndex = 5;
			this.mnuDeviceSetTripLatchPeriod.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuDeviceSetTripLatchPeriod.ID = "Set Trip Latch Period";
			this.mnuDeviceSetTripLatchPeriod.Text = "Set Trip Latch Period";
			this.mnuDeviceSetTripLatchPeriod.Click += new System.EventHandler(this.mnuDeviceSetTripLatchPeriod_Click);
			// 
			// mnuDeviceSetPollTmr
			// 
			this.mnuDeviceSetPollTmr.CategoryIndex = 5;
			this.mnuDeviceSetPollTmr.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuDeviceSetPollTmr.ID = "Polling Timer";
			this.mnuDeviceSetPollTmr.Text = "Set Polling Timer";
			this.mnuDeviceSetPollTmr.Click += new System.EventHandler(this.mnuDeviceSetPollTmr_Click);
			// 
			// mnuDeviceStartStopPolling
			// 
			this.mnuDeviceStartStopPolling.CategoryIndex = 5;
			this.mnuDeviceStartStopPolling.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuDeviceStartStopPolling.ID = "Start/Stop Polling";
			this.mnuDeviceStartStopPolling.Text = "Start/Stop Polling";
			this.mnuDeviceStartStopPolling.Click += new System.EventHandler(this.mnuDeviceStartStopPolling_Click);
			// 
			// mnuMode
			// 
			this.mnuMode.CategoryIndex = 0;
			this.mnuMode.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuMode.ID = "Mode";
			this.mnuMode.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuModeSwitchBwSeAndDs});
			this.mnuMode.Text = "Mode";
			// 
			// mnuModeSwitchBwSeAndDs
			// 
			this.mnuModeSwitchBwSeAndDs.CategoryIndex = 6;
			this.mnuModeSwitchBwSeAndDs.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuModeSwitchBwSeAndDs.ID = "Switch to Scheme Editor/Dynamic Synoptic";
			this.mnuModeSwitchBwSeAndDs.Text = "Switch to Scheme Editor/Dynamic Synoptic";
			this.mnuModeSwitchBwSeAndDs.Click += new System.EventHandler(this.mnuModeSwitchBwSeAndDs_Click);
			// 
			// mnuLanguage
			// 
			this.mnuLanguage.CategoryIndex = 0;
			this.mnuLanguage.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuLanguage.ID = "Language";
			this.mnuLanguage.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuLanguageEnglish,
				this.mnuLanguageFrench,
				this.mnuLanguageSpanish,
				this.mnuLanguageGerman,
				this.mnuLanguageRussian,
				this.mnuLanguageChinese});
			this.mnuLanguage.Text = "Language";
			// 
			// mnuLanguageEnglish
			// 
			this.mnuLanguageEnglish.CategoryIndex = 11;
			this.mnuLanguageEnglish.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuLanguageEnglish.ID = "English";
			this.mnuLanguageEnglish.Text = "English";
			this.mnuLanguageEnglish.Click += new System.EventHandler(this.mnuLanguageEnglish_Click);
			// 
			// mnuLanguageFrench
			// 
			this.mnuLanguageFrench.CategoryIndex = 11;
			this.mnuLanguageFrench.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuLanguageFrench.ID = "French";
			this.mnuLanguageFrench.Text = "Français";
			this.mnuLanguageFrench.Click += new System.EventHandler(this.mnuLanguageFrench_Click);
			// 
			// mnuLanguageSpanish
			// 
			this.mnuLanguageSpanish.CategoryIndex = 11;
			this.mnuLanguageSpanish.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuLanguageSpanish.ID = "Spanish";
			this.mnuLanguageSpanish.Text = "Español";
			this.mnuLanguageSpanish.Click += new System.EventHandler(this.mnuLanguageSpanish_Click);
			// 
			// mnuLanguageGerman
			// 
			this.mnuLanguageGerman.CategoryIndex = 11;
			this.mnuLanguageGerman.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuLanguageGerman.ID = "German";
			this.mnuLanguageGerman.Text = "Deutsch";
			this.mnuLanguageGerman.Click += new System.EventHandler(this.mnuLanguageGerman_Click);
			// 
			// mnuLanguageRussian
			// 
			this.mnuLanguageRussian.CategoryIndex = 11;
			this.mnuLanguageRussian.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuLanguageRussian.ID = "Russian";
			this.mnuLanguageRussian.Text = "Русский";
			this.mnuLanguageRussian.Click += new System.EventHandler(this.mnuLanguageRussian_Click);
			// 
			// mnuLanguageChinese
			// 
			this.mnuLanguageChinese.CategoryIndex = 11;
			this.mnuLanguageChinese.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuLanguageChinese.ID = "Chinese";
			this.mnuLanguageChinese.Text = "简体中文";
			this.mnuLanguageChinese.Click += new System.EventHandler(this.mnuLanguageChinese_Click);
			// 
			// mnuHelp
			// 
			this.mnuHelp.CategoryIndex = 0;
			this.mnuHelp.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuHelp.ID = "Help";
			this.mnuHelp.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuHelpAboutMelbeZo,
				this.mnuHelpUserGuide});
			this.mnuHelp.Text = "Help";
			// 
			// mnuHelpAboutMelbeZo
			// 
			this.mnuHelpAboutMelbeZo.CategoryIndex = 7;
			this.mnuHelpAboutMelbeZo.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuHelpAboutMelbeZo.ID = "About Melrovex P746 HMI";
			this.mnuHelpAboutMelbeZo.Image = ((Syncfusion.Windows.Forms.Tools.XPMenus.ImageExt)(resources.GetObject("mnuHelpAboutMelbeZo.Image")));
			this.mnuHelpAboutMelbeZo.Text = "About P746 HMI";
			this.mnuHelpAboutMelbeZo.Click += new System.EventHandler(this.mnuHelpAboutMelbeZo_Click);
			// 
			// mnuHelpUserGuide
			// 
			this.mnuHelpUserGuide.CategoryIndex = 7;
			this.mnuHelpUserGuide.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuHelpUserGuide.ID = "User Guide";
			this.mnuHelpUserGuide.Shortcut = System.Windows.Forms.Shortcut.F1;
			this.mnuHelpUserGuide.Text = "User Guide";
			this.mnuHelpUserGuide.Click += new System.EventHandler(this.mnuHelpUserGuide_Click);
			// 
			// tlbStandard
			// 
			this.tlbStandard.BarName = "Standard";
			this.tlbStandard.BarStyle = ((Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle)(((Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle.RotateWhenVertical | Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle.Visible) | Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle.DrawDragBorder)));
			this.tlbStandard.Caption = "Standard";
			this.tlbStandard.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuFileNew,
				this.mnuFileOpen,
				this.mnuFileSave,
				this.mnuEditCut,
				this.mnuEditCopy,
				this.mnuEditPaste,
				this.mnuEditUndo,
				this.mnuEditRedo,
				this.mnuHelpAboutMelbeZo});
			this.tlbStandard.Manager = this.MenuandToolbarManager;
			// 
			// tlbFormatting
			// 
			this.tlbFormatting.BarName = "Formatting";
			this.tlbFormatting.BarStyle = ((Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle)(((Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle.RotateWhenVertical | Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle.Visible) | Syncfusion.Windows.Forms.Tools.XPMenus.BarStyle.DrawDragBorder)));
			this.tlbFormatting.Caption = "Formatting";
			this.tlbFormatting.Items.AddRange(new Syncfusion.Windows.Forms.Tools.XPMenus.BarItem[] {
				this.mnuViewZoomIn,
				this.mnuViewZoomOut,
				this.cboZoomToPercent,
				this.mnuActivateTxtTool,
				this.mnuFormatAlignTop,
				this.mnuFormatAlignBottom,
				this.mnuFormatNudgeUp,
				this.mnuFormatNudgeDown,
				this.mnuFormatNudgeLeft,
				this.mnuFormatNudgeRight});
			this.tlbFormatting.Manager = this.MenuandToolbarManager;
			// 
			// cboZoomToPercent
			// 
			this.cboZoomToPercent.CategoryIndex = 8;
			this.cboZoomToPercent.ChoiceList.AddRange(new string[] {
				"25%",
				"50%",
				"75%",
				"100%",
				"125%",
				"150%",
				"175%",
				"200%"});
			this.cboZoomToPercent.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cboZoomToPercent.Editable = false;
			this.cboZoomToPercent.ID = "Zoom_1";
			this.cboZoomToPercent.MinWidth = 60;
			this.cboZoomToPercent.Text = "Zoom";
			this.cboZoomToPercent.TextBoxValueChange += new Syncfusion.Windows.Forms.Tools.XPMenus.TextBoxValueChangeEventHandler(this.cboZoomToPercent_TextBoxValueChange);
			// 
			// mnuActivateTxtTool
			// 
			this.mnuActivateTxtTool.CategoryIndex = 12;
			this.mnuActivateTxtTool.CustomTextFont = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.mnuActivateTxtTool.ID = "Activate Text Tool";
			this.mnuActivateTxtTool.ImageIndex = 12;
			this.mnuActivateTxtTool.ImageList = this.smBarItemImages;
			this.mnuActivateTxtTool.Text = "Activate Text Tool";
			this.mnuActivateTxtTool.Click += new System.EventHandler(this.mnuActivateTxtTool_Click);
			// 
			// ofdOpenScheme
			// 
			this.ofdOpenScheme.Filter = "Scheme Files|*.edd";
			// 
			// sfdSaveScheme
			// 
			this.sfdSaveScheme.Filter = "Scheme files|*.edd";
			// 
			// lblDevPhaseAStatus
			// 
			this.lblDevPhaseAStatus.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblDevPhaseAStatus.AutoSize = true;
			this.lblDevPhaseAStatus.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblDevPhaseAStatus.Location = new System.Drawing.Point(3, 3);
			this.lblDevPhaseAStatus.Name = "lblDevPhaseAStatus";
			this.lblDevPhaseAStatus.Size = new System.Drawing.Size(173, 15);
			this.lblDevPhaseAStatus.TabIndex = 1;
			this.lblDevPhaseAStatus.Text = "Device Status : P746 Phase A";
			// 
			// lblComSettingStatus
			// 
			this.lblComSettingStatus.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblComSettingStatus.AutoSize = true;
			this.lblComSettingStatus.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblComSettingStatus.Location = new System.Drawing.Point(3, 6);
			this.lblComSettingStatus.Name = "lblComSettingStatus";
			this.lblComSettingStatus.Size = new System.Drawing.Size(97, 15);
			this.lblComSettingStatus.TabIndex = 0;
			this.lblComSettingStatus.Text = "Comm Settings:";
			this.lblComSettingStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// pnlDeviceAddrStatus
			// 
			this.pnlDeviceAddrStatus.AutoSize = true;
			this.pnlDeviceAddrStatus.Controls.Add(this.lblDevAddrStatus);
			this.pnlDeviceAddrStatus.Location = new System.Drawing.Point(116, 3);
			this.pnlDeviceAddrStatus.Name = "pnlDeviceAddrStatus";
			this.pnlDeviceAddrStatus.Size = new System.Drawing.Size(105, 18);
			this.pnlDeviceAddrStatus.TabIndex = 15;
			// 
			// lblDevAddrStatus
			// 
			this.lblDevAddrStatus.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblDevAddrStatus.AutoSize = true;
			this.lblDevAddrStatus.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblDevAddrStatus.Location = new System.Drawing.Point(3, 3);
			this.lblDevAddrStatus.Name = "lblDevAddrStatus";
			this.lblDevAddrStatus.Size = new System.Drawing.Size(99, 15);
			this.lblDevAddrStatus.TabIndex = 14;
			this.lblDevAddrStatus.Text = "Device Address:";
			this.lblDevAddrStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// picDevicePhaseAStatus
			// 
			this.picDevicePhaseAStatus.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.picDevicePhaseAStatus.BackgroundImage = global::MelbeZo.Properties.Resources.Status_Green;
			this.picDevicePhaseAStatus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
			this.picDevicePhaseAStatus.Location = new System.Drawing.Point(182, 3);
			this.picDevicePhaseAStatus.Name = "picDevicePhaseAStatus";
			this.picDevicePhaseAStatus.Size = new System.Drawing.Size(16, 16);
			this.picDevicePhaseAStatus.TabIndex = 15;
			this.picDevicePhaseAStatus.TabStop = false;
			// 
			// imgLstFeederGroups
			// 
			this.imgLstFeederGroups.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgLstFeederGroups.ImageStream")));
			this.imgLstFeederGroups.TransparentColor = System.Drawing.Color.Transparent;
			this.imgLstFeederGroups.Images.SetKeyName(0, "Feeder Group 1.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(1, "Feeder Group 2.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(2, "Feeder Group 3.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(3, "Feeder Group 4.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(4, "Feeder Group 5.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(5, "Feeder Group 6.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(6, "Feeder Group 7.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(7, "Feeder Group 8.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(8, "Feeder Group 9.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(9, "Feeder Group 10.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(10, "Feeder Group 11.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(11, "Feeder Group 12.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(12, "Feeder Group 13.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(13, "Feeder Group 14.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(14, "Feeder Group 15.bmp");
			this.imgLstFeederGroups.Images.SetKeyName(15, "Feeder Group 16.bmp");
			// 
			// imgLstBusbars
			// 
			this.imgLstBusbars.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgLstBusbars.ImageStream")));
			this.imgLstBusbars.TransparentColor = System.Drawing.Color.Transparent;
			this.imgLstBusbars.Images.SetKeyName(0, "Busbar.bmp");
			this.imgLstBusbars.Images.SetKeyName(1, "Busbar Link.bmp");
			// 
			// imgLstBusbarGroups
			// 
			this.imgLstBusbarGroups.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgLstBusbarGroups.ImageStream")));
			this.imgLstBusbarGroups.TransparentColor = System.Drawing.Color.Transparent;
			this.imgLstBusbarGroups.Images.SetKeyName(0, "Busbar Group 1.bmp");
			this.imgLstBusbarGroups.Images.SetKeyName(1, "Busbar Group 2.bmp");
			this.imgLstBusbarGroups.Images.SetKeyName(2, "Busbar Group 3.bmp");
			this.imgLstBusbarGroups.Images.SetKeyName(3, "Busbar Group 4.bmp");
			this.imgLstBusbarGroups.Images.SetKeyName(4, "Busbar Group 5.bmp");
			this.imgLstBusbarGroups.Images.SetKeyName(5, "Busbar Group 6.bmp");
			// 
			// pnlStatusBar
			// 
			this.pnlStatusBar.ColumnCount = 9;
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10F));
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10F));
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10F));
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.pnlStatusBar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
			this.pnlStatusBar.Controls.Add(this.pnlDeviceAddrStatus, 2, 0);
			this.pnlStatusBar.Controls.Add(this.lblComSettingStatus, 0, 0);
			this.pnlStatusBar.Controls.Add(this.pnlDevPhaseAStatus, 5, 0);
			this.pnlStatusBar.Controls.Add(this.pnlDevPhaseBStatus, 6, 0);
			this.pnlStatusBar.Controls.Add(this.pnlDevPhaseCStatus, 7, 0);
			this.pnlStatusBar.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlStatusBar.Location = new System.Drawing.Point(0, 688);
			this.pnlStatusBar.Name = "pnlStatusBar";
			this.pnlStatusBar.RowCount = 1;
			this.pnlStatusBar.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.pnlStatusBar.Size = new System.Drawing.Size(1016, 28);
			this.pnlStatusBar.TabIndex = 0;
			// 
			// pnlDevPhaseAStatus
			// 
			this.pnlDevPhaseAStatus.AutoSize = true;
			this.pnlDevPhaseAStatus.ColumnCount = 2;
			this.pnlDevPhaseAStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.pnlDevPhaseAStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 24F));
			this.pnlDevPhaseAStatus.Controls.Add(this.picDevicePhaseAStatus, 1, 0);
			this.pnlDevPhaseAStatus.Controls.Add(this.lblDevPhaseAStatus, 0, 0);
			this.pnlDevPhaseAStatus.Location = new System.Drawing.Point(536, 3);
			this.pnlDevPhaseAStatus.Name = "pnlDevPhaseAStatus";
			this.pnlDevPhaseAStatus.RowCount = 1;
			this.pnlDevPhaseAStatus.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.pnlDevPhaseAStatus.Size = new System.Drawing.Size(203, 22);
			this.pnlDevPhaseAStatus.TabIndex = 16;
			// 
			// pnlDevPhaseBStatus
			// 
			this.pnlDevPhaseBStatus.AutoSize = true;
			this.pnlDevPhaseBStatus.ColumnCount = 2;
			this.pnlDevPhaseBStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.pnlDevPhaseBStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 24F));
			this.pnlDevPhaseBStatus.Controls.Add(this.picDevicePhaseBStatus, 1, 0);
			this.pnlDevPhaseBStatus.Controls.Add(this.lblDevPhaseBStatus, 0, 0);
			this.pnlDevPhaseBStatus.Location = new System.Drawing.Point(745, 3);
			this.pnlDevPhaseBStatus.Name = "pnlDevPhaseBStatus";
			this.pnlDevPhaseBStatus.RowCount = 1;
			this.pnlDevPhaseBStatus.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.pnlDevPhaseBStatus.Size = new System.Drawing.Size(126, 22);
			this.pnlDevPhaseBStatus.TabIndex = 17;
			// 
			// picDevicePhaseBStatus
			// 
			this.picDevicePhaseBStatus.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.picDevicePhaseBStatus.BackgroundImage = global::MelbeZo.Properties.Resources.Status_Green;
			this.picDevicePhaseBStatus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
			this.picDevicePhaseBStatus.Location = new System.Drawing.Point(105, 3);
			this.picDevicePhaseBStatus.Name = "picDevicePhaseBStatus";
			this.picDevicePhaseBStatus.Size = new System.Drawing.Size(16, 16);
			this.picDevicePhaseBStatus.TabIndex = 15;
			this.picDevicePhaseBStatus.TabStop = false;
			// 
			// lblDevPhaseBStatus
			// 
			this.lblDevPhaseBStatus.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblDevPhaseBStatus.AutoSize = true;
			this.lblDevPhaseBStatus.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblDevPhaseBStatus.Location = new System.Drawing.Point(13, 3);
			this.lblDevPhaseBStatus.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
			this.lblDevPhaseBStatus.Name = "lblDevPhaseBStatus";
			this.lblDevPhaseBStatus.Size = new System.Drawing.Size(86, 15);
			this.lblDevPhaseBStatus.TabIndex = 1;
			this.lblDevPhaseBStatus.Text = "P746 Phase B";
			// 
			// pnlDevPhaseCStatus
			// 
			this.pnlDevPhaseCStatus.AutoSize = true;
			this.pnlDevPhaseCStatus.ColumnCount = 2;
			this.pnlDevPhaseCStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
			this.pnlDevPhaseCStatus.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 24F));
			this.pnlDevPhaseCStatus.Controls.Add(this.picDevicePhaseCStatus, 1, 0);
			this.pnlDevPhaseCStatus.Controls.Add(this.lblDevPhaseCStatus, 0, 0);
			this.pnlDevPhaseCStatus.Location = new System.Drawing.Point(877, 3);
			this.pnlDevPhaseCStatus.Name = "pnlDevPhaseCStatus";
			this.pnlDevPhaseCStatus.RowCount = 1;
			this.pnlDevPhaseCStatus.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.pnlDevPhaseCStatus.Size = new System.Drawing.Size(126, 22);
			this.pnlDevPhaseCStatus.TabIndex = 18;
			// 
			// picDevicePhaseCStatus
			// 
			this.picDevicePhaseCStatus.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.picDevicePhaseCStatus.BackgroundImage = global::MelbeZo.Properties.Resources.Status_Green;
			this.picDevicePhaseCStatus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
			this.picDevicePhaseCStatus.Location = new System.Drawing.Point(105, 3);
			this.picDevicePhaseCStatus.Name = "picDevicePhaseCStatus";
			this.picDevicePhaseCStatus.Size = new System.Drawing.Size(16, 16);
			this.picDevicePhaseCStatus.TabIndex = 15;
			this.picDevicePhaseCStatus.TabStop = false;
			// 
			// lblDevPhaseCStatus
			// 
			this.lblDevPhaseCStatus.Anchor = System.Windows.Forms.AnchorStyles.Left;
			this.lblDevPhaseCStatus.AutoSize = true;
			this.lblDevPhaseCStatus.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblDevPhaseCStatus.Location = new System.Drawing.Point(13, 3);
			this.lblDevPhaseCStatus.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
			this.lblDevPhaseCStatus.Name = "lblDevPhaseCStatus";
			this.lblDevPhaseCStatus.Size = new System.Drawing.Size(86, 15);
			this.lblDevPhaseCStatus.TabIndex = 1;
			this.lblDevPhaseCStatus.Text = "P746 Phase C";
			// 
			// MainForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 16F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(238)))), ((int)(((byte)(238)))), ((int)(((byte)(238)))));
			this.ClientSize = new System.Drawing.Size(1016, 716);
			this.Controls.Add(this.pnlStatusBar);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.ForeColor = System.Drawing.Color.Black;
			this.Icon = global::MelbeZo.Properties.Resources.FennoZa_P746_Remote_HMI;
			this.IsMdiContainer = true;
			this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
			this.Name = "MainForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "FennoZa P746 Remote HMI V2.0.0";
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
			this.Load += new System.EventHandler(this.MainForm_Load);
			((System.ComponentModel.ISupportInitialize)(this.DockingManager)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.toolBox)).EndInit();
			this.grpCommonData.ResumeLayout(false);
			this.grpCommonData.PerformLayout();
			this.tlpMeasData.ResumeLayout(false);
			this.tlpMeasData.PerformLayout();
			this.tableLayoutPanelProtectionStatus.ResumeLayout(false);
			this.tableLayoutPanelProtectionStatus.PerformLayout();
			this.tableLayoutPanelTripStatus.ResumeLayout(false);
			this.tableLayoutPanelTripStatus.PerformLayout();
			this.tableLayoutPanelBlockedZone.ResumeLayout(false);
			this.tableLayoutPanelBlockedZone.PerformLayout();
			this.tableLayoutPanelTripZone.ResumeLayout(false);
			this.tableLayoutPanelTripZone.PerformLayout();
			this.tableLayoutPanelAlarm.ResumeLayout(false);
			this.tableLayoutPanelAlarm.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.MenuandToolbarManager)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboZoomToPercent)).EndInit();
			this.pnlDeviceAddrStatus.ResumeLayout(false);
			this.pnlDeviceAddrStatus.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.picDevicePhaseAStatus)).EndInit();
			this.pnlStatusBar.ResumeLayout(false);
			this.pnlStatusBar.PerformLayout();
			this.pnlDevPhaseAStatus.ResumeLayout(false);
			this.pnlDevPhaseAStatus.PerformLayout();
			this.pnlDevPhaseBStatus.ResumeLayout(false);
			this.pnlDevPhaseBStatus.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.picDevicePhaseBStatus)).EndInit();
			this.pnlDevPhaseCStatus.ResumeLayout(false);
			this.pnlDevPhaseCStatus.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.picDevicePhaseCStatus)).EndInit();
			this.ResumeLayout(false);

		}
	}

}
