Partial Class frmMCLEditor

    ''' <summary>
    ''' Makes the editor's controls: the page tree on the left and the panel manager on the right,
    ''' each configuration page a managed panel holding its group box list, group boxes, tables and
    ''' fields in that order; the menu (merged into the main window's), the tool bar and the
    ''' context menus.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        ' The controls' own set-up raises no change marks (their BeginInit does the same on Windows).
        m_BlockChangeMarker = True
        Me.components = New System.ComponentModel.Container()
        Me.imgTabs = New ImageList(Me.components)
        Me.mnuMain = New MenuStrip()
        Me.mnuMain_Edit = New ToolStripMenuItem()
        Me.mnuMain_Edit_Copy = New ToolStripMenuItem()
        Me.mnuMain_Edit_Paste = New ToolStripMenuItem()
        Me.mnuMain_Configuration = New ToolStripMenuItem()
        Me.mnuMain_Device_Download = New ToolStripMenuItem()
        Me.mnuMain_File = New ToolStripMenuItem()
        Me.FileMain_Save_Seperator = New ToolStripSeparator()
        Me.mnuMain_File_Save = New ToolStripMenuItem()
        Me.tbrToolBar = New ToolStrip()
        Me.tbrToolBar_Save = New ToolStripButton()
        Me.tbrToolBar_Cut = New ToolStripButton()
        Me.tbrToolBar_Copy = New ToolStripButton()
        Me.tbrToolBar_Paste = New ToolStripButton()
        Me.mnuMain_File_SaveAs = New ToolStripMenuItem()
        Me.tbrToolBar_Download = New ToolStripButton()
        Me.mnuMain_View = New ToolStripMenuItem()
        Me.mnuMain_Device_Validate = New ToolStripMenuItem()
        Me.tbrToolBar_Validate = New ToolStripButton()
        Me.lblEthernetDBLockTimeoutUnits = New Label()
        Me.radEthernetCopper = New RadioButton()
        Me.radEthernetFibre = New RadioButton()
        Me.lblEthernetDBLockTimeout = New Label()
        Me.chkVLANEnabled = New CheckBox()
        Me.tltpVLANs = New ToolTip(Me.components)
        Me.chkPortAssignmentEnabled = New CheckBox()
        Me.lblEthernetDefaultMedia = New Label()
        Me.pnlEthernetVLANAndPortAssgignmentsCheckboxes = New FlowLayoutPanel()
        Me.pnlEthernetFieldsLabels = New TableLayoutPanel()
        Me.lblEthernetGatewayAddress = New Label()
        Me.lblEthernetSubNetMask = New Label()
        Me.lblVLANId = New Label()
        Me.lblEthernetIPAddress = New Label()
        Me.lblSubstationVersion = New Label()
        Me.txtSubstationVersion = New TextBox()
        Me.txtSubstationID = New TextBox()
        Me.lblSubstationID = New Label()
        Me.lblIEDSupportedModelNumbers = New Label()
        Me.lblIEDDescription = New Label()
        Me.txtIEDDescription = New TextBox()
        Me.lblIEDType = New Label()
        Me.txtIEDType = New TextBox()
        Me.lblIEDConfigRev = New Label()
        Me.txtIEDConfigRev = New TextBox()
        Me.txtIEDName = New TextBox()
        Me.lblIEDName = New Label()
        Me.tbrToolBar_EnterManualMode = New ToolStripButton()
        Me.mnuMain_View_EnterManualMode = New ToolStripMenuItem()
        Me.mnuMain_Edit_Cut = New ToolStripMenuItem()
        Me.lblEthernetTCPKeepAliveUnits = New Label()
        Me.lblEthernetTCPKeepAlive = New Label()
        Me.ToolStripSeparator1 = New ToolStripSeparator()
        Me.mnuMain_File_Close = New ToolStripMenuItem()
        Me.tbrToolBar_Close = New ToolStripButton()
        Me.cmbExtRefDefault = New ComboBox()
        Me.lblExtRefDefault = New Label()
        Me.cmbExtRefExpression = New ComboBox()
        Me.lblExtRefExpression = New Label()
        Me.lblExtRefSrcPath = New Label()
        Me.lblExtRefDataObjectIndex = New Label()
        Me.cmbExtRefDataType = New ComboBox()
        Me.lblExtRefAppID = New Label()
        Me.txtExtRefDataset = New TextBox()
        Me.lblExtRefDataset = New Label()
        Me.lblExtRefConfigRev = New Label()
        Me.txtExtRefGoID = New TextBox()
        Me.lblExtRefGoID = New Label()
        Me.lblPublishDataset = New Label()
        Me.lblPublishConfigRev = New Label()
        Me.txtPublishGoID = New TextBox()
        Me.lblPublishGoID = New Label()
        Me.macPubInterfaceMACAddress = New MyControlLib.MACAddressControl()
        Me.macOldPubInterface1MACAddress = New MyControlLib.MACAddressControl()
        Me.macOldPubInterface2MACAddress = New MyControlLib.MACAddressControl()
        Me.numPubInterfaceVlanPriority = New NumericUpDownBase()
        Me.numOldPubInterface1VlanPriority = New NumericUpDownBase()
        Me.numOldPubInterface2VlanPriority = New NumericUpDownBase()
        Me.numPubInterfaceVlanId = New NumericUpDownBase()
        Me.numOldPubInterface1VlanId = New NumericUpDownBase()
        Me.numOldPubInterface2VlanId = New NumericUpDownBase()
        Me.numPubInterfaceAppID = New NumericUpDownBase()
        Me.numOldPubInterface1AppID = New NumericUpDownBase()
        Me.numOldPubInterface2AppID = New NumericUpDownBase()
        Me.btnOldPubInterface1Copy = New Button()
        Me.btnOldPubInterface2Copy = New Button()
        Me.lblPubInterfaceVlanPriority = New Label()
        Me.lblPubInterfaceVlanId = New Label()
        Me.lblPubInterfaceAppID = New Label()
        Me.lblPubInterfaceMACAddress = New Label()
        Me.lblOldPubInterfaceVlanPriority = New Label()
        Me.lblOldPubInterface1 = New Label()
        Me.lblOldPubInterface2 = New Label()
        Me.lblOldPubInterfaceVlanId = New Label()
        Me.lblOldPubInterfaceAppID = New Label()
        Me.lblOldPubInterfaceMACAddress = New Label()
        Me.txtSNTPSubNetwork = New TextBox()
        Me.lblSNTPSubNetwork = New Label()
        Me.txtSNTPAPName = New TextBox()
        Me.lblSNTPAPName = New Label()
        Me.ipcSNTPIPAddress = New MyControlLib.IPAddressControl()
        Me.lblSNTPIPAddress = New Label()
        Me.lblPublishIncrement = New Label()
        Me.lblPublishMaxTimeUnits = New Label()
        Me.lblPublishMinTimeUnits = New Label()
        Me.lblPublishMaxTime = New Label()
        Me.lblPublishMinTime = New Label()
        Me.mnuMain_Tools = New ToolStripMenuItem()
        Me.mnuMain_Tools_ExportConfigSummary = New ToolStripMenuItem()
        Me.DatasetMenuStrip = New ContextMenuStrip(Me.components)
        Me.Dataset_AddNewDataset_MenuItem = New ToolStripMenuItem()
        Me.Dataset_DeleteFCDA_MenuItem = New ToolStripMenuItem()
        Me.Dataset_DeleteDataset_MenuItem = New ToolStripMenuItem()
        Me.cmbPublishDataset = New ComboBox()
        Me.TextBox1 = New TextBox()
        Me.Label6 = New Label()
        Me.Label7 = New Label()
        Me.ComboBox1 = New ComboBox()
        Me.Label8 = New Label()
        Me.Label9 = New Label()
        Me.TextBox2 = New TextBox()
        Me.Label10 = New Label()
        Me.Label11 = New Label()
        Me.TextBox3 = New TextBox()
        Me.Label12 = New Label()
        Me.MCL_version_textbox = New TextBox()
        Me.lblMCL_Version = New Label()
        Me.Dataset_ExpandDataset_MenuItem = New ToolStripMenuItem()
        Me.TableLayoutPanel1 = New gTLP()
        Me.TableLayoutPanel4 = New gTLP()
        Me.TableLayoutPanel8 = New gTLP()
        Me.VI_Goose_QuickPick_button = New Button()
        Me.TableLayoutPanel14 = New gTLP()
        Me.Label18 = New Label()
        Me.cmbControl_ctlModel = New ComboBox()
        Me.Label20 = New Label()
        Me.Label19 = New Label()
        Me.TableLayoutPanel15 = New gTLP()
        Me.lblCtrlDataIdx = New Label()
        Me.txtControls_GoID = New TextBox()
        Me.Label24 = New Label()
        Me.numControls_ConfigRev = New NumericUpDown()
        Me.Label25 = New Label()
        Me.Label26 = New Label()
        Me.txtControls_Dataset = New TextBox()
        Me.Label27 = New Label()
        Me.Label28 = New Label()
        Me.Controls_Goose_QuickPick_button = New Button()
        Me.Label23 = New Label()
        Me.macExtRefMACAddress = New MyControlLib.MACAddressControl()
        Me.maControlMACAddress = New MyControlLib.MACAddressControl()
        Me.Label31 = New Label()
        Me.TableLayoutPanel18 = New gTLP()
        Me.lblSubNwk = New Label()
        Me.txtEthernetSubNetwork = New TextBox()
        Me.txtExtRefSrcPath = New gWatermarkTextBox.WatermarkTextbox()
        Me.mnuMain_Tools_ExportConfigSCL = New ToolStripMenuItem()
        Me.txtIED_ICDTemplate = New TextBox()
        Me.Label33 = New Label()
        Me.cglGOOSESub = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.cglGOOSEPub = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.lblNoteGCB = New Label()
        Me.cglSNTP = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.cglComms = New gCollapsableGroupBox.gDynamicCollapsableGroupBoxList()
        Me.cTableLayoutPanel = New gTLP()
        Me.cglIEDDetails = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.cglSMVChannelInformation = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.cglDataset_Summary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.cglReports = New ReportControlBlockView(Me)
        Me.cglCtlObj = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.cgbSCLDetails = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cgbSMVPanel = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cgbSMVMUInformation = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cgBoxIED_Template_details = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GCollapsableGroupBox3 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.TableLayoutPanel28 = New gTLP()
        Me.TableLayoutPanel27 = New gTLP()
        Me.SMVMainControlPanel = New gTLP()
        Me.GCBTableLayoutPanel = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.CtrlMUConfiguration = New ctlMUConfiguration()
        Me.GCollapsableGroupBox2 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GCollapsableGroupBox6 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GCollapsableGroupBox5 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cgBoxPublish_Net_params = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cgBoxPublish_Old_Net_params = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GCollapsableGroupBox4 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GCollapsableGroupBox10 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GCollapsableGroupBox9 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GCollapsableGroupBox8 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cglDatasetSummary_Tasks = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GCollapsableGroupBox16 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cgBoxExtRefSrcParams = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cgBoxExtRef_Net_params = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cgBoxControl_Net_params = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GCollapsableGroupBox17 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.TableLayoutPanel5 = New gTLP()
        Me.MCLSplitContainer = New SplitContainer()
        Me.tvPages = New TreeView()
        Me.gmpIED_Details = New gPanelManager.Controls.gManagedPanel()
        Me.gmpSMV_ChannelInformation = New gPanelManager.Controls.gManagedPanel()
        Me.gmpCommunications = New gPanelManager.Controls.gManagedPanel()
        Me.gmpDataset_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.gmpGOOSEPublish = New gPanelManager.Controls.gManagedPanel()
        Me.gmpSNTP = New gPanelManager.Controls.gManagedPanel()
        Me.gmpReporting = New gPanelManager.Controls.gManagedPanel()
        Me.gmpGOOSESubscribe = New gPanelManager.Controls.gManagedPanel()
        Me.gmpControlObj = New gPanelManager.Controls.gManagedPanel()
        Me.gmpControlUniqueness = New gPanelManager.Controls.gManagedPanel()
        Me._PanelManager = New gPanelManager.Controls.gPanelManager()
        Me.gmpBlank = New gPanelManager.Controls.gManagedPanel()
        Me.GCollapsableGroupBoxList10 = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.gmpValidation = New gPanelManager.Controls.gManagedPanel()
        Me.cglSummaryVal = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.GCollapsableGroupBox1 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GCollapsableGroupBox14 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.ctlValidation = New ctlValidationLog()
        Me.lvSummary = New ListView()
        Me.colMain = New ColumnHeader()
        Me.TableLayoutPanel7 = New gTLP()
        Me.cglCtlUniqueness = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.SetAnyCastSNTP_Button = New Button()
        Me.ctxMenuSummary = New ContextMenuStrip(Me.components)
        Me.OpenSummaryMenuItem = New ToolStripMenuItem()
        Me.gmpSNTP_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.cglSNTP_Summary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.txtSupportedModels = New TextBox()
        Me.tlpSNTP_Summary = New gTLP()
        Me.lvSNTPSummary = New ListView()
        Me.colSNTPSummary_Details = New ColumnHeader()
        Me.imgTabLarge = New ImageList(Me.components)
        Me.gmpGOOSEPublish_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.TableLayoutPanel11 = New gTLP()
        Me.ListView1 = New ListView()
        Me.ColumnHeader1 = New ColumnHeader()
        Me.cglGOOSEPub_Summary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.TableLayoutPanel13 = New gTLP()
        Me.lvGOOSEPubSummary = New ListView()
        Me.ColumnHeader2 = New ColumnHeader()
        Me.gmpGOOSESubscribe_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.cglGOOSESub_Summary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.TableLayoutPanel19 = New gTLP()
        Me.lvGOOSESubSummary = New ListView()
        Me.ColumnHeader3 = New ColumnHeader()
        Me.gmpRCB_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.cglRCB_Summary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.TableLayoutPanel20 = New gTLP()
        Me.lvRCBSummary = New ListView()
        Me.ColumnHeader4 = New ColumnHeader()
        Me.gmpControlObj_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.cglCtlObj_Summary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.TableLayoutPanel21 = New gTLP()
        Me.lvControlObjSummary = New ListView()
        Me.ColumnHeader5 = New ColumnHeader()
        Me.gmpCtlOrdRun_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.cglCtlOrdRun_Summary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.TableLayoutPanel22 = New gTLP()
        Me.lvCtlOrdRunSummary = New ListView()
        Me.ColumnHeader6 = New ColumnHeader()
        Me.GCollapsableGroupBox18 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cmbControlOrdRun_Def_value = New ComboBox()
        Me.Label3 = New Label()
        Me.FCDA_Delete_ToolStripButton = New ToolStripButton()
        Me.ToolStripSeparator5 = New ToolStripSeparator()
        Me.FCDA_Expand_ToolStripButton = New ToolStripButton()
        Me.FCDA_Refresh_ToolStripButton = New ToolStripButton()
        Me.FCDA_Count_ToolStripLabel = New ToolStripLabel()
        Me.AddDataset_Button = New Button()
        Me.DeleteDataset_Button = New Button()
        Me.DeleteAllDatasets_Button = New Button()
        Me.IEDMenuStrip = New ContextMenuStrip(Me.components)
        Me.Download_IEDMenuStrip = New ToolStripMenuItem()
        Me.Edit_IEDMenuStrip = New ToolStripMenuItem()
        Me.ToolStripSeparator2 = New ToolStripSeparator()
        Me.imgBrowser_State = New ImageList(Me.components)
        Me.cmbSNTP_Name = New ComboBox()
        Me.lblSNTPName = New Label()
        Me.ToolStripSeparator3 = New ToolStripSeparator()
        Me.Export_IEDMenuStrip = New ToolStripMenuItem()
        Me.gmpConfDA = New gPanelManager.Controls.gManagedPanel()
        Me.cglConfDA = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.GCollapsableGroupBox7 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.gtlpConfDA = New gTLP()
        Me.Label4 = New Label()
        Me.Label17 = New Label()
        Me.txtConfDA_DataType = New TextBox()
        Me.gmpConfDA_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.cglConfDA_Summary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.GTLP1 = New gTLP()
        Me.lvConfDA_Summary = New ListView()
        Me.ColumnHeader8 = New ColumnHeader()
        Me.gmpControl_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.cglControlSummary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.gtlpCtlSummary = New gTLP()
        Me.lvCtlSummary_Objs = New ListView()
        Me.ColumnHeader9 = New ColumnHeader()
        Me.lvCtlSummary_OrdRun = New ListView()
        Me.ColumnHeader10 = New ColumnHeader()
        Me.ctxCBDatset = New ContextMenuStrip(Me.components)
        Me.ctxCBDatset_EditDataset = New ToolStripMenuItem()
        Me.ctxCBDatset_DeleteAssignment = New ToolStripMenuItem()
        Me.ctxCBDatset_CreateNew = New ToolStripMenuItem()
        Me.ToolStripSeparator6 = New ToolStripSeparator()
        Me.gmpSNTP_General = New gPanelManager.Controls.gManagedPanel()
        Me.cglSNTP_General = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.cgBoxSNTP_GenCfg = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.TableLayoutPanel17 = New gTLP()
        Me.cmbSNTP_Stratum = New ComboBox()
        Me.lblSNTPPollRate = New Label()
        Me.Label32 = New Label()
        Me.lblSNTP_IsClkSrc = New Label()
        Me.chkSNTP_IsClockSrc = New CheckBox()
        Me.cgbSNTPServerOp = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GTLP2 = New gTLP()
        Me.Label21 = New Label()
        Me.ctxDeadband = New ContextMenuStrip(Me.components)
        Me.UnmapAllToolStripMenuItem = New ToolStripMenuItem()
        Me.gsePubSepBar = New ToolStripSeparator()
        Me.ClearConfigurationToolStripMenuItem = New ToolStripMenuItem()
        Me.ClearSelectedConfigurationToolStripMenuItem = New ToolStripMenuItem()
        Me.ClearAllConfigurationToolStripMenuItem = New ToolStripMenuItem()
        Me.btnClearGOOSEPub = New Button()
        Me.TableLayoutPanel6 = New gTLP()
        Me.TableLayoutPanel16 = New gTLP()
        Me.Label34 = New Label()
        Me.txtEthernetAPName = New TextBox()
        Me.txtEthernetSubNetwork2 = New TextBox()
        Me.lblSubNwk2 = New Label()
        Me.pnlEthernet2 = New Panel()
        Me.pnlEthernet2VLANs = New gTLP()
        Me.pnlEthernet2VLANsNames = New gTLP()
        Me.pnlVLANsEthernet2 = New Panel()
        Me.lblEthernet2 = New Label()
        Me.lblEthernet2Tooltip = New ToolTip(Me.components)
        Me.pnlEthernet = New Panel()
        Me.pnlEthernetVLANs = New gTLP()
        Me.pnlEthernetVLANsNames = New gTLP()
        Me.pnlVLANsEthernet = New Panel()
        Me.lblEthernet = New Label()
        Me.lblEthernetTooltip = New ToolTip(Me.components)
        Me.pnlPubInterface = New Panel()
        Me.pnlOldPubInterface1 = New Panel()
        Me.pnlOldPubInterface2 = New Panel()
        Me.pnlLabelsOldPubInterface = New gTLP()
        Me.lblPubInterfaceEnb = New Label()
        Me.cmbPubInterfaceEnbInterface = New ComboBox()
        Me.TableLayoutPanel25 = New gTLP()
        Me.tlp_BoxPublish_Old_Net_params = New gTLP()
        Me.gmpAnalogGOOSE = New gPanelManager.Controls.gManagedPanel()
        Me.cglAnalogGoose = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.GCollapsableGroupBox22 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.cmbAnIpMultiplier = New ComboBox()
        Me.Label35 = New Label()
        Me.GCollapsableGroupBox23 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GTLP9 = New gTLP()
        Me.txtAnIpSrcPath = New gWatermarkTextBox.WatermarkTextbox()
        Me.txtAnIpGosID = New TextBox()
        Me.Label52 = New Label()
        Me.numAnIpConfRev = New NumericUpDown()
        Me.Label53 = New Label()
        Me.Label54 = New Label()
        Me.txtAnIpDSRef = New TextBox()
        Me.Label55 = New Label()
        Me.btnAnIpQuickPick = New Button()
        Me.lblAnIpDataIdx = New Label()
        Me.GCollapsableGroupBox24 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GTLP10 = New gTLP()
        Me.macAnIpMACAddr = New MyControlLib.MACAddressControl()
        Me.Label57 = New Label()
        Me.Label58 = New Label()
        Me.Label59 = New Label()
        Me.cmbAnIpSIUnit = New ComboBox()
        Me.TableLayoutPanel26 = New gTLP()
        Me.lblPublishGName = New Label()
        Me.txtPublishGName = New TextBox()
        Me.DataGridViewTextBoxColumn1 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New DataGridViewTextBoxColumn()
        Me.DataGridViewIPAddressColumn1 = New DataGridViewIPAddressColumn()
        Me.DataGridViewIPAddressColumn2 = New DataGridViewIPAddressColumn()
        Me.DataGridViewIPAddressColumn3 = New DataGridViewIPAddressColumn()
        Me.numEthernetDBLockTimeout = New NumericUpDownBase()
        Me.numEthernetTCPKeepAlive = New NumericUpDownBase()
        Me.numExtRefTargetValue = New NumericUpDownBase()
        Me.numExtRefDataIndex = New NumericUpDownBase()
        Me.numExtRefAppID = New NumericUpDownBase()
        Me.numExtRefConfigRev = New NumericUpDownBase()
        Me.numPublishConfigRev = New NumericUpDownBase()
        Me.numPublishIncrement = New NumericUpDownBase()
        Me.numPublishMaxTime = New NumericUpDownBase()
        Me.numPublishMinTime = New NumericUpDownBase()
        Me.NumericUpDown1 = New NumericUpDownBase()
        Me.NumericUpDown2 = New NumericUpDownBase()
        Me.NumericUpDown3 = New NumericUpDownBase()
        Me.numControl_sboTimeout = New NumericUpDownBase()
        Me.numControls_DataIndex = New NumericUpDownBase()
        Me.numControls_AppID = New NumericUpDownBase()
        Me.numExtRefQualObjIdx = New NumericUpDownBase()
        Me.numSNTPPollRate = New NumericUpDownBase()
        Me.numMeas_Deadband = New NumericUpDownBase()
        Me.lblMissing_Deadband = New Label()
        Me.numAnIpDataIdx = New NumericUpDownBase()
        Me.numAnIpAppID = New NumericUpDownBase()
        Me.numExtRefQualElmIdx = New NumericUpDownBase()
        Me.numExtRefElmIndex = New NumericUpDownBase()
        Me.numAnIpElmIdx = New NumericUpDownBase()
        Me.numCtrlElmIndex = New NumericUpDownBase()
        Me.ethInterface1Control = New EthernetInterfaceControl()
        Me.TableLayoutPanel10 = New gTLP()
        Me.TableLayoutPanel3 = New gTLP()
        Me.TableLayoutPanel23 = New gTLP()
        Me.ctxDeadband_SetAllDbMenuItem = New ToolStripMenuItem()
        Me.gmpGOOSESubCombined_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.gtlpGOOSESubCombinedSummary = New gTLP()
        Me.lvGOOSESubCmb_UnMapped = New ListView()
        Me.ColumnHeader11 = New ColumnHeader()
        Me.lvGOOSESubCmb_Mapped = New ListView()
        Me.ColumnHeader12 = New ColumnHeader()
        Me.cglGOOSESubCombined_Summary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.gmpGOOSESub_Unmapped = New gPanelManager.Controls.gManagedPanel()
        Me.cglGOOSESub_Unmapped = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.GCollapsableGroupBox11 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GTLP3 = New gTLP()
        Me.Label38 = New Label()
        Me.Label36 = New Label()
        Me.txtGSEUnmapped_LD = New TextBox()
        Me.cmbGSEUnmapped_assignment = New ComboBox()
        Me.cmdGSEUnmapped_Assign = New Button()
        Me.ExtRef_UnmapButton = New Button()
        Me.UpdateConfigurationTemplateToolStripMenuItem = New ToolStripMenuItem()
        Me.ToolStripSeparator7 = New ToolStripSeparator()
        Me.gmpMeas = New gPanelManager.Controls.gManagedPanel()
        Me.cglMeas = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.GCollapsableGroupBox19 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GTLP5 = New gTLP()
        Me.cmbMeas_Multiplier = New ComboBox()
        Me.Label39 = New Label()
        Me.GCollapsableGroupBox12 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GTLP4 = New gTLP()
        Me.Label29 = New Label()
        Me.Label40 = New Label()
        Me.Label37 = New Label()
        Me.Label41 = New Label()
        Me.numMeas_max = New NumericUpDownEx()
        Me.numMeas_min = New NumericUpDownEx()
        Me.GCollapsableGroupBox20 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.GTLP6 = New gTLP()
        Me.cmdMeas_SetDeadband = New Button()
        Me.gmpMeas_Summary = New gPanelManager.Controls.gManagedPanel()
        Me.cglMeas_Summary = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.GTLP7 = New gTLP()
        Me.lvMeas_Summary = New ListView()
        Me.ColumnHeader13 = New ColumnHeader()
        Me.ctxDeadband_SetAllRangeMenuItem = New ToolStripMenuItem()
        Me.ToolStripSeparator8 = New ToolStripSeparator()
        Me.ctxDeadband_SetAllDbRngMenuItem = New ToolStripMenuItem()
        Me.ColumnHeader14 = New ColumnHeader()
        Me.ColumnHeader15 = New ColumnHeader()
        Me.ColumnHeader16 = New ColumnHeader()
        Me.gseSubSepBar = New ToolStripSeparator()
        Me.ClearMappingToolStripMenuItem = New ToolStripMenuItem()
        Me.ClearToolStripMenuItem = New ToolStripMenuItem()
        Me.ClearAllMappingsToolStripMenuItem = New ToolStripMenuItem()
        Me.UnmapMappingToolStripMenuItem = New ToolStripMenuItem()
        Me.UnmapSelectedToolStripMenuItem = New ToolStripMenuItem()
        Me.ethInterface2Control = New EthernetInterfaceControl()
        Me.txtExtRefSrcCbName = New TextBox()
        Me.lblExtRefSrcCbName = New Label()
        Me.txtControls_SrcPath = New gWatermarkTextBox.WatermarkTextbox()
        Me.txtUniqueID = New TextBox()
        Me.lblUniqueID = New Label()
        Me.chkExtRef_AssignQuality = New CheckBox()
        Me.agpExtRefQual = New BlueActivity.Controls.AlphaGradientPanel()
        Me.lblErrorText = New Label()
        Me.ColorWithAlpha1 = New BlueActivity.Controls.ColorWithAlpha()
        Me.ColorWithAlpha2 = New BlueActivity.Controls.ColorWithAlpha()
        Me.VIQual_Goose_QuickPick_button = New Button()
        Me.lblExtRefQualBits = New Label()
        Me.chkExtRef_QualOpBlocked = New CheckBox()
        Me.chkExtRef_QualTest = New CheckBox()
        Me.chkExtRef_QualSource = New CheckBox()
        Me.chkExtRef_QualInvalid = New CheckBox()
        Me.ExtRef_QualDetailButton = New Button()
        Me.agpExtRefQualDetail = New BlueActivity.Controls.AlphaGradientPanel()
        Me.lblQualDetail = New Label()
        Me.txtExtRefQual_BitString = New TextBox()
        Me.ColorWithAlpha3 = New BlueActivity.Controls.ColorWithAlpha()
        Me.ColorWithAlpha4 = New BlueActivity.Controls.ColorWithAlpha()
        Me.txtSCLSchemaVersion = New TextBox()
        Me.lblSCL_SchemaVersion = New Label()
        Me.MyHelpProvider = New HelpProvider()
        Me.gmpDataset = New gPanelManager.Controls.gManagedPanel()
        Me.cglDataset = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.GCollapsableGroupBox15 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.TableLayoutPanel9 = New gTLP()
        Me.txtDatset_Location = New TextBox()
        Me.Label1 = New Label()
        Me.DatSetLocation_Button = New Button()
        Me.txtDatSet_Name = New TextBox()
        Me.Label2 = New Label()
        Me.Label5 = New Label()
        Me.lvDatSet_FCDA = New ListView()
        Me.colFCDA_Name = New ColumnHeader()
        Me.imgDataset = New ImageList(Me.components)
        Me.TableLayoutPanel24 = New gTLP()
        Me.gBarDataSet_GOOSE_Capacity2 = New gBAR.ProgressBar()
        Me.Label14 = New Label()
        Me.Dataset_AddFCDA_MenuItem = New ToolStripMenuItem()
        Me.TableLayoutPanel2 = New gTLP()
        Me.lvDatasetSummary = New ListView()
        Me.ColumnHeader7 = New ColumnHeader()
        Me.DatasetToolStrip = New ToolStrip()
        Me.FCDA_MoveUp_ToolStripButton = New ToolStripButton()
        Me.FCDA_MoveDown_ToolStripButton = New ToolStripButton()
        Me.ToolStripSeparator4 = New ToolStripSeparator()
        Me.FCDA_Add_ToolStripButton = New ToolStripButton()
        Me.m_ToolTip = New gPopup.gToolTip()
        Me.SuspendLayout()
        ' the columns and rows of the pages' tables, before their cells are filled
        Me.TableLayoutPanel26.ColumnCount = 3
        Me.TableLayoutPanel26.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel26.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel26.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel26.RowCount = 9
        Me.TableLayoutPanel26.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel26.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel26.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel26.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel26.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel26.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel26.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel26.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel26.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel25.ColumnCount = 2
        Me.TableLayoutPanel25.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel25.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel25.RowCount = 5
        Me.TableLayoutPanel25.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel25.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel25.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel25.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel25.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlp_BoxPublish_Old_Net_params.ColumnCount = 3
        Me.tlp_BoxPublish_Old_Net_params.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlp_BoxPublish_Old_Net_params.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_BoxPublish_Old_Net_params.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlp_BoxPublish_Old_Net_params.RowCount = 6
        Me.tlp_BoxPublish_Old_Net_params.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlp_BoxPublish_Old_Net_params.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlp_BoxPublish_Old_Net_params.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlp_BoxPublish_Old_Net_params.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlp_BoxPublish_Old_Net_params.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlp_BoxPublish_Old_Net_params.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.ColumnCount = 5
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.RowCount = 8
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.ColumnCount = 3
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowCount = 7
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel23.ColumnCount = 4
        Me.TableLayoutPanel23.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel23.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel23.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel23.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel23.RowCount = 1
        Me.TableLayoutPanel23.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel18.ColumnCount = 2
        Me.TableLayoutPanel18.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel18.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel18.RowCount = 2
        Me.TableLayoutPanel18.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel18.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP3.ColumnCount = 3
        Me.GTLP3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GTLP3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP3.RowCount = 2
        Me.GTLP3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP9.ColumnCount = 5
        Me.GTLP9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GTLP9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP9.RowCount = 5
        Me.GTLP9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP10.ColumnCount = 2
        Me.GTLP10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP10.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GTLP10.RowCount = 2
        Me.GTLP10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP10.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel27.ColumnCount = 2
        Me.TableLayoutPanel27.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel27.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel27.RowCount = 2
        Me.TableLayoutPanel27.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel27.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel14.ColumnCount = 3
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel14.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel14.RowCount = 2
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel14.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.ColumnCount = 5
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel15.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.RowCount = 6
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel15.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel5.ColumnCount = 2
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel5.RowCount = 2
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel28.ColumnCount = 3
        Me.TableLayoutPanel28.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel28.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel28.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel28.RowCount = 4
        Me.TableLayoutPanel28.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel28.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel28.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel28.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel17.ColumnCount = 2
        Me.TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel17.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel17.RowCount = 2
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel17.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP2.ColumnCount = 2
        Me.GTLP2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GTLP2.RowCount = 1
        Me.GTLP2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.ColumnCount = 3
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel9.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.RowCount = 5
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel9.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel24.ColumnCount = 3
        Me.TableLayoutPanel24.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel24.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel24.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel24.RowCount = 1
        Me.TableLayoutPanel24.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP6.ColumnCount = 3
        Me.GTLP6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP6.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP6.RowCount = 1
        Me.GTLP6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpSNTP_Summary.ColumnCount = 1
        Me.tlpSNTP_Summary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSNTP_Summary.RowCount = 1
        Me.tlpSNTP_Summary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel13.ColumnCount = 1
        Me.TableLayoutPanel13.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel13.RowCount = 1
        Me.TableLayoutPanel13.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel19.ColumnCount = 1
        Me.TableLayoutPanel19.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel19.RowCount = 1
        Me.TableLayoutPanel19.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.gtlpGOOSESubCombinedSummary.ColumnCount = 1
        Me.gtlpGOOSESubCombinedSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.gtlpGOOSESubCombinedSummary.RowCount = 2
        Me.gtlpGOOSESubCombinedSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.gtlpGOOSESubCombinedSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel20.ColumnCount = 1
        Me.TableLayoutPanel20.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel20.RowCount = 1
        Me.TableLayoutPanel20.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel21.ColumnCount = 1
        Me.TableLayoutPanel21.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel21.RowCount = 1
        Me.TableLayoutPanel21.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel22.ColumnCount = 1
        Me.TableLayoutPanel22.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel22.RowCount = 1
        Me.TableLayoutPanel22.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GTLP1.ColumnCount = 1
        Me.GTLP1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GTLP1.RowCount = 1
        Me.GTLP1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.gtlpCtlSummary.ColumnCount = 1
        Me.gtlpCtlSummary.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.gtlpCtlSummary.RowCount = 2
        Me.gtlpCtlSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.gtlpCtlSummary.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.GTLP7.ColumnCount = 1
        Me.GTLP7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GTLP7.RowCount = 1
        Me.GTLP7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.mnuMain.Items.Add(Me.mnuMain_Edit)
        Me.mnuMain_Edit.Name = "mnuMain_Edit"
        Me.mnuMain_Edit.Text = "Edit"
        Me.mnuMain_Edit.DropDownItems.Add(Me.mnuMain_Edit_Copy)
        Me.mnuMain_Edit_Copy.Name = "mnuMain_Edit_Copy"
        Me.mnuMain_Edit_Copy.Text = "Copy"
        Me.mnuMain_Edit.DropDownItems.Add(Me.mnuMain_Edit_Paste)
        Me.mnuMain_Edit_Paste.Name = "mnuMain_Edit_Paste"
        Me.mnuMain_Edit_Paste.Text = "Paste"
        Me.mnuMain.Items.Add(Me.mnuMain_Configuration)
        Me.mnuMain_Configuration.Name = "mnuMain_Configuration"
        Me.mnuMain_Configuration.Text = "Configuration"
        Me.mnuMain_Configuration.DropDownItems.Add(Me.mnuMain_Device_Download)
        Me.mnuMain_Device_Download.Name = "mnuMain_Device_Download"
        Me.mnuMain_Device_Download.Text = "Download"
        Me.mnuMain.Items.Add(Me.mnuMain_File)
        Me.mnuMain_File.Name = "mnuMain_File"
        Me.mnuMain_File.Text = "File"
        Me.mnuMain_File.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.mnuMain_File.DropDownItems.Add(Me.FileMain_Save_Seperator)
        Me.FileMain_Save_Seperator.Name = "FileMain_Save_Seperator"
        Me.mnuMain_File.DropDownItems.Add(Me.mnuMain_File_Save)
        Me.mnuMain_File_Save.Name = "mnuMain_File_Save"
        Me.mnuMain_File_Save.Text = "Save"
        Me.tbrToolBar.Items.Add(Me.tbrToolBar_Save)
        Me.tbrToolBar_Save.Name = "tbrToolBar_Save"
        Me.tbrToolBar_Save.Text = "Save"
        Me.tbrToolBar.Items.Add(Me.tbrToolBar_Cut)
        Me.tbrToolBar_Cut.Name = "tbrToolBar_Cut"
        Me.tbrToolBar_Cut.Text = "Cut"
        Me.tbrToolBar.Items.Add(Me.tbrToolBar_Copy)
        Me.tbrToolBar_Copy.Name = "tbrToolBar_Copy"
        Me.tbrToolBar_Copy.Text = "Copy"
        Me.tbrToolBar.Items.Add(Me.tbrToolBar_Paste)
        Me.tbrToolBar_Paste.Name = "tbrToolBar_Paste"
        Me.tbrToolBar_Paste.Text = "Paste"
        Me.mnuMain_File.DropDownItems.Add(Me.mnuMain_File_SaveAs)
        Me.mnuMain_File_SaveAs.Name = "mnuMain_File_SaveAs"
        Me.mnuMain_File_SaveAs.Text = "Save as"
        Me.tbrToolBar.Items.Add(Me.tbrToolBar_Download)
        Me.tbrToolBar_Download.Name = "tbrToolBar_Download"
        Me.tbrToolBar_Download.Text = "Download"
        Me.mnuMain.Items.Add(Me.mnuMain_View)
        Me.mnuMain_View.Name = "mnuMain_View"
        Me.mnuMain_View.Text = "View"
        Me.mnuMain_View.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.mnuMain_Configuration.DropDownItems.Add(Me.mnuMain_Device_Validate)
        Me.mnuMain_Device_Validate.Name = "mnuMain_Device_Validate"
        Me.mnuMain_Device_Validate.Text = "Validate"
        Me.tbrToolBar.Items.Add(Me.tbrToolBar_Validate)
        Me.tbrToolBar_Validate.Name = "tbrToolBar_Validate"
        Me.tbrToolBar_Validate.Text = "Validate"
        Me.tbrToolBar.Items.Add(Me.tbrToolBar_EnterManualMode)
        Me.tbrToolBar_EnterManualMode.Name = "tbrToolBar_EnterManualMode"
        Me.tbrToolBar_EnterManualMode.Text = "Enter manual mode"
        Me.mnuMain_View.DropDownItems.Add(Me.mnuMain_View_EnterManualMode)
        Me.mnuMain_View_EnterManualMode.Name = "mnuMain_View_EnterManualMode"
        Me.mnuMain_View_EnterManualMode.Text = "Enter manual mode"
        Me.mnuMain_Edit.DropDownItems.Add(Me.mnuMain_Edit_Cut)
        Me.mnuMain_Edit_Cut.Name = "mnuMain_Edit_Cut"
        Me.mnuMain_Edit_Cut.Text = "Cut"
        Me.mnuMain_File.DropDownItems.Add(Me.ToolStripSeparator1)
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.mnuMain_File.DropDownItems.Add(Me.mnuMain_File_Close)
        Me.mnuMain_File_Close.Name = "mnuMain_File_Close"
        Me.mnuMain_File_Close.Text = "Close"
        Me.tbrToolBar.Items.Add(Me.tbrToolBar_Close)
        Me.tbrToolBar_Close.Name = "tbrToolBar_Close"
        Me.tbrToolBar_Close.Text = "Close"
        Me.mnuMain.Items.Add(Me.mnuMain_Tools)
        Me.mnuMain_Tools.Name = "mnuMain_Tools"
        Me.mnuMain_Tools.Text = "Tools"
        Me.mnuMain_Tools.MergeAction = System.Windows.Forms.MergeAction.MatchOnly
        Me.mnuMain_Tools.DropDownItems.Add(Me.mnuMain_Tools_ExportConfigSummary)
        Me.mnuMain_Tools_ExportConfigSummary.Name = "mnuMain_Tools_ExportConfigSummary"
        Me.mnuMain_Tools_ExportConfigSummary.Text = "Export config summary"
        Me.DatasetMenuStrip.Items.Add(Me.Dataset_AddNewDataset_MenuItem)
        Me.Dataset_AddNewDataset_MenuItem.Name = "Dataset_AddNewDataset_MenuItem"
        Me.Dataset_AddNewDataset_MenuItem.Text = "New dataset"
        Me.DatasetMenuStrip.Items.Add(Me.Dataset_DeleteFCDA_MenuItem)
        Me.Dataset_DeleteFCDA_MenuItem.Name = "Dataset_DeleteFCDA_MenuItem"
        Me.Dataset_DeleteFCDA_MenuItem.Text = "Delete members"
        Me.DatasetMenuStrip.Items.Add(Me.Dataset_DeleteDataset_MenuItem)
        Me.Dataset_DeleteDataset_MenuItem.Name = "Dataset_DeleteDataset_MenuItem"
        Me.Dataset_DeleteDataset_MenuItem.Text = "Delete dataset"
        Me.DatasetMenuStrip.Items.Add(Me.Dataset_ExpandDataset_MenuItem)
        Me.Dataset_ExpandDataset_MenuItem.Name = "Dataset_ExpandDataset_MenuItem"
        Me.Dataset_ExpandDataset_MenuItem.Text = "Expand"
        Me.mnuMain_Tools.DropDownItems.Add(Me.mnuMain_Tools_ExportConfigSCL)
        Me.mnuMain_Tools_ExportConfigSCL.Name = "mnuMain_Tools_ExportConfigSCL"
        Me.mnuMain_Tools_ExportConfigSCL.Text = "Export config SCL"
        Me.ctxMenuSummary.Items.Add(Me.OpenSummaryMenuItem)
        Me.OpenSummaryMenuItem.Name = "OpenSummaryMenuItem"
        Me.OpenSummaryMenuItem.Text = "Open summary"
        Me.DatasetToolStrip.Items.Add(Me.FCDA_Delete_ToolStripButton)
        Me.FCDA_Delete_ToolStripButton.Name = "FCDA_Delete_ToolStripButton"
        Me.FCDA_Delete_ToolStripButton.Text = "Delete"
        Me.DatasetToolStrip.Items.Add(Me.ToolStripSeparator5)
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.DatasetToolStrip.Items.Add(Me.FCDA_Expand_ToolStripButton)
        Me.FCDA_Expand_ToolStripButton.Name = "FCDA_Expand_ToolStripButton"
        Me.FCDA_Expand_ToolStripButton.Text = "Expand"
        Me.DatasetToolStrip.Items.Add(Me.FCDA_Refresh_ToolStripButton)
        Me.FCDA_Refresh_ToolStripButton.Name = "FCDA_Refresh_ToolStripButton"
        Me.FCDA_Refresh_ToolStripButton.Text = "Refresh"
        Me.DatasetToolStrip.Items.Add(Me.FCDA_Count_ToolStripLabel)
        Me.FCDA_Count_ToolStripLabel.Name = "FCDA_Count_ToolStripLabel"
        Me.FCDA_Count_ToolStripLabel.Text = ""
        Me.IEDMenuStrip.Items.Add(Me.Download_IEDMenuStrip)
        Me.Download_IEDMenuStrip.Name = "Download_IEDMenuStrip"
        Me.Download_IEDMenuStrip.Text = "IED menu strip"
        Me.IEDMenuStrip.Items.Add(Me.Edit_IEDMenuStrip)
        Me.Edit_IEDMenuStrip.Name = "Edit_IEDMenuStrip"
        Me.Edit_IEDMenuStrip.Text = "IED menu strip"
        Me.IEDMenuStrip.Items.Add(Me.ToolStripSeparator2)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.IEDMenuStrip.Items.Add(Me.ToolStripSeparator3)
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.IEDMenuStrip.Items.Add(Me.Export_IEDMenuStrip)
        Me.Export_IEDMenuStrip.Name = "Export_IEDMenuStrip"
        Me.Export_IEDMenuStrip.Text = "IED menu strip"
        Me.ctxCBDatset.Items.Add(Me.ctxCBDatset_EditDataset)
        Me.ctxCBDatset_EditDataset.Name = "ctxCBDatset_EditDataset"
        Me.ctxCBDatset_EditDataset.Text = "Edit dataset"
        Me.ctxCBDatset.Items.Add(Me.ctxCBDatset_DeleteAssignment)
        Me.ctxCBDatset_DeleteAssignment.Name = "ctxCBDatset_DeleteAssignment"
        Me.ctxCBDatset_DeleteAssignment.Text = "Delete assignment"
        Me.ctxCBDatset.Items.Add(Me.ctxCBDatset_CreateNew)
        Me.ctxCBDatset_CreateNew.Name = "ctxCBDatset_CreateNew"
        Me.ctxCBDatset_CreateNew.Text = "Create new"
        Me.ctxCBDatset.Items.Add(Me.ToolStripSeparator6)
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ctxMenuSummary.Items.Add(Me.UnmapAllToolStripMenuItem)
        Me.UnmapAllToolStripMenuItem.Name = "UnmapAllToolStripMenuItem"
        Me.UnmapAllToolStripMenuItem.Text = "Unmap all"
        Me.ctxMenuSummary.Items.Add(Me.gsePubSepBar)
        Me.gsePubSepBar.Name = "gsePubSepBar"
        Me.ctxMenuSummary.Items.Add(Me.ClearConfigurationToolStripMenuItem)
        Me.ClearConfigurationToolStripMenuItem.Name = "ClearConfigurationToolStripMenuItem"
        Me.ClearConfigurationToolStripMenuItem.Text = "Clear configuration"
        Me.ctxMenuSummary.Items.Add(Me.ClearSelectedConfigurationToolStripMenuItem)
        Me.ClearSelectedConfigurationToolStripMenuItem.Name = "ClearSelectedConfigurationToolStripMenuItem"
        Me.ClearSelectedConfigurationToolStripMenuItem.Text = "Clear selected configuration"
        Me.ctxMenuSummary.Items.Add(Me.ClearAllConfigurationToolStripMenuItem)
        Me.ClearAllConfigurationToolStripMenuItem.Name = "ClearAllConfigurationToolStripMenuItem"
        Me.ClearAllConfigurationToolStripMenuItem.Text = "Clear all configuration"
        Me.ctxDeadband.Items.Add(Me.ctxDeadband_SetAllDbMenuItem)
        Me.ctxDeadband_SetAllDbMenuItem.Name = "ctxDeadband_SetAllDbMenuItem"
        Me.ctxDeadband_SetAllDbMenuItem.Text = "Set all db"
        Me.ctxMenuSummary.Items.Add(Me.UpdateConfigurationTemplateToolStripMenuItem)
        Me.UpdateConfigurationTemplateToolStripMenuItem.Name = "UpdateConfigurationTemplateToolStripMenuItem"
        Me.UpdateConfigurationTemplateToolStripMenuItem.Text = "Update configuration template"
        Me.ctxMenuSummary.Items.Add(Me.ToolStripSeparator7)
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ctxDeadband.Items.Add(Me.ctxDeadband_SetAllRangeMenuItem)
        Me.ctxDeadband_SetAllRangeMenuItem.Name = "ctxDeadband_SetAllRangeMenuItem"
        Me.ctxDeadband_SetAllRangeMenuItem.Text = "Set all range"
        Me.ctxDeadband.Items.Add(Me.ToolStripSeparator8)
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ctxDeadband.Items.Add(Me.ctxDeadband_SetAllDbRngMenuItem)
        Me.ctxDeadband_SetAllDbRngMenuItem.Name = "ctxDeadband_SetAllDbRngMenuItem"
        Me.ctxDeadband_SetAllDbRngMenuItem.Text = "Set all db rng"
        Me.ctxMenuSummary.Items.Add(Me.gseSubSepBar)
        Me.gseSubSepBar.Name = "gseSubSepBar"
        Me.ctxMenuSummary.Items.Add(Me.ClearMappingToolStripMenuItem)
        Me.ClearMappingToolStripMenuItem.Name = "ClearMappingToolStripMenuItem"
        Me.ClearMappingToolStripMenuItem.Text = "Clear mapping"
        Me.ctxMenuSummary.Items.Add(Me.ClearToolStripMenuItem)
        Me.ClearToolStripMenuItem.Name = "ClearToolStripMenuItem"
        Me.ClearToolStripMenuItem.Text = "Clear"
        Me.ctxMenuSummary.Items.Add(Me.ClearAllMappingsToolStripMenuItem)
        Me.ClearAllMappingsToolStripMenuItem.Name = "ClearAllMappingsToolStripMenuItem"
        Me.ClearAllMappingsToolStripMenuItem.Text = "Clear all mappings"
        Me.ctxMenuSummary.Items.Add(Me.UnmapMappingToolStripMenuItem)
        Me.UnmapMappingToolStripMenuItem.Name = "UnmapMappingToolStripMenuItem"
        Me.UnmapMappingToolStripMenuItem.Text = "Unmap mapping"
        Me.ctxMenuSummary.Items.Add(Me.UnmapSelectedToolStripMenuItem)
        Me.UnmapSelectedToolStripMenuItem.Name = "UnmapSelectedToolStripMenuItem"
        Me.UnmapSelectedToolStripMenuItem.Text = "Unmap selected"
        Me.DatasetMenuStrip.Items.Add(Me.Dataset_AddFCDA_MenuItem)
        Me.Dataset_AddFCDA_MenuItem.Name = "Dataset_AddFCDA_MenuItem"
        Me.Dataset_AddFCDA_MenuItem.Text = "Add members"
        Me.DatasetToolStrip.Items.Add(Me.FCDA_MoveUp_ToolStripButton)
        Me.FCDA_MoveUp_ToolStripButton.Name = "FCDA_MoveUp_ToolStripButton"
        Me.FCDA_MoveUp_ToolStripButton.Text = "Up"
        Me.DatasetToolStrip.Items.Add(Me.FCDA_MoveDown_ToolStripButton)
        Me.FCDA_MoveDown_ToolStripButton.Name = "FCDA_MoveDown_ToolStripButton"
        Me.FCDA_MoveDown_ToolStripButton.Text = "Down"
        Me.DatasetToolStrip.Items.Add(Me.ToolStripSeparator4)
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.DatasetToolStrip.Items.Add(Me.FCDA_Add_ToolStripButton)
        Me.FCDA_Add_ToolStripButton.Name = "FCDA_Add_ToolStripButton"
        Me.FCDA_Add_ToolStripButton.Text = "Add"
        Me.lvSummary.View = System.Windows.Forms.View.Details
        Me.lvSummary.FullRowSelect = True
        Me.lvSummary.Columns.Add(Me.colMain)
        Me.colMain.Width = 300
        Me.lvSNTPSummary.View = System.Windows.Forms.View.Details
        Me.lvSNTPSummary.FullRowSelect = True
        Me.lvSNTPSummary.Columns.Add(Me.colSNTPSummary_Details)
        Me.colSNTPSummary_Details.Width = 300
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.FullRowSelect = True
        Me.ListView1.Columns.Add(Me.ColumnHeader1)
        Me.ColumnHeader1.Width = 300
        Me.lvGOOSEPubSummary.View = System.Windows.Forms.View.Details
        Me.lvGOOSEPubSummary.FullRowSelect = True
        Me.lvGOOSEPubSummary.Columns.Add(Me.ColumnHeader2)
        Me.ColumnHeader2.Width = 300
        Me.lvGOOSESubSummary.View = System.Windows.Forms.View.Details
        Me.lvGOOSESubSummary.FullRowSelect = True
        Me.lvGOOSESubSummary.Columns.Add(Me.ColumnHeader3)
        Me.ColumnHeader3.Width = 300
        Me.lvRCBSummary.View = System.Windows.Forms.View.Details
        Me.lvRCBSummary.FullRowSelect = True
        Me.lvRCBSummary.Columns.Add(Me.ColumnHeader4)
        Me.ColumnHeader4.Width = 300
        Me.lvControlObjSummary.View = System.Windows.Forms.View.Details
        Me.lvControlObjSummary.FullRowSelect = True
        Me.lvControlObjSummary.Columns.Add(Me.ColumnHeader5)
        Me.ColumnHeader5.Width = 300
        Me.lvCtlOrdRunSummary.View = System.Windows.Forms.View.Details
        Me.lvCtlOrdRunSummary.FullRowSelect = True
        Me.lvCtlOrdRunSummary.Columns.Add(Me.ColumnHeader6)
        Me.ColumnHeader6.Width = 300
        Me.lvConfDA_Summary.View = System.Windows.Forms.View.Details
        Me.lvConfDA_Summary.FullRowSelect = True
        Me.lvConfDA_Summary.Columns.Add(Me.ColumnHeader8)
        Me.ColumnHeader8.Width = 300
        Me.lvCtlSummary_Objs.View = System.Windows.Forms.View.Details
        Me.lvCtlSummary_Objs.FullRowSelect = True
        Me.lvCtlSummary_Objs.Columns.Add(Me.ColumnHeader9)
        Me.ColumnHeader9.Width = 300
        Me.lvCtlSummary_OrdRun.View = System.Windows.Forms.View.Details
        Me.lvCtlSummary_OrdRun.FullRowSelect = True
        Me.lvCtlSummary_OrdRun.Columns.Add(Me.ColumnHeader10)
        Me.ColumnHeader10.Width = 300
        Me.lvGOOSESubCmb_UnMapped.View = System.Windows.Forms.View.Details
        Me.lvGOOSESubCmb_UnMapped.FullRowSelect = True
        Me.lvGOOSESubCmb_UnMapped.Columns.Add(Me.ColumnHeader11)
        Me.ColumnHeader11.Width = 300
        Me.lvGOOSESubCmb_Mapped.View = System.Windows.Forms.View.Details
        Me.lvGOOSESubCmb_Mapped.FullRowSelect = True
        Me.lvGOOSESubCmb_Mapped.Columns.Add(Me.ColumnHeader12)
        Me.ColumnHeader12.Width = 300
        Me.lvMeas_Summary.View = System.Windows.Forms.View.Details
        Me.lvMeas_Summary.FullRowSelect = True
        Me.lvMeas_Summary.Columns.Add(Me.ColumnHeader13)
        Me.ColumnHeader13.Width = 300
        Me.lvMeas_Summary.Columns.Add(Me.ColumnHeader14)
        Me.ColumnHeader14.Width = 300
        Me.lvMeas_Summary.Columns.Add(Me.ColumnHeader15)
        Me.ColumnHeader15.Width = 300
        Me.lvMeas_Summary.Columns.Add(Me.ColumnHeader16)
        Me.ColumnHeader16.Width = 300
        Me.lvDatSet_FCDA.View = System.Windows.Forms.View.Details
        Me.lvDatSet_FCDA.FullRowSelect = True
        Me.lvDatSet_FCDA.Columns.Add(Me.colFCDA_Name)
        Me.colFCDA_Name.Width = 300
        Me.lvDatasetSummary.View = System.Windows.Forms.View.Details
        Me.lvDatasetSummary.FullRowSelect = True
        Me.lvDatasetSummary.Columns.Add(Me.ColumnHeader7)
        Me.ColumnHeader7.Width = 300
        Me.MCLSplitContainer.Name = "MCLSplitContainer"
        Me.tvPages.Name = "tvPages"
        Me._PanelManager.Name = "_PanelManager"
        Me.mnuMain.Name = "mnuMain"
        Me.tbrToolBar.Name = "tbrToolBar"
        Me.MCLSplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvPages.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvPages.HideSelection = False
        Me.MCLSplitContainer.Panel1.Controls.Add(Me.tvPages)
        Me._PanelManager.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MCLSplitContainer.Panel2.Controls.Add(Me._PanelManager)
        Me.lblEthernetDBLockTimeoutUnits.Text = "Ethernet DB lock timeout units"
        Me.lblEthernetDBLockTimeoutUnits.AutoSize = True
        Me.lblEthernetDBLockTimeoutUnits.Name = "lblEthernetDBLockTimeoutUnits"
        Me.cTableLayoutPanel.Controls.Add(Me.lblEthernetDBLockTimeoutUnits, 2, 6)
        Me.radEthernetCopper.Text = "Ethernet copper"
        Me.radEthernetCopper.AutoSize = True
        Me.radEthernetCopper.Name = "radEthernetCopper"
        Me.cTableLayoutPanel.Controls.Add(Me.radEthernetCopper, 2, 4)
        Me.radEthernetFibre.Text = "Ethernet fibre"
        Me.radEthernetFibre.AutoSize = True
        Me.radEthernetFibre.Name = "radEthernetFibre"
        Me.cTableLayoutPanel.Controls.Add(Me.radEthernetFibre, 1, 4)
        Me.lblEthernetDBLockTimeout.Text = "Ethernet DB lock timeout"
        Me.lblEthernetDBLockTimeout.AutoSize = True
        Me.lblEthernetDBLockTimeout.Name = "lblEthernetDBLockTimeout"
        Me.cTableLayoutPanel.Controls.Add(Me.lblEthernetDBLockTimeout, 0, 6)
        Me.chkVLANEnabled.Text = "VLAN enabled"
        Me.chkVLANEnabled.AutoSize = True
        Me.chkVLANEnabled.Name = "chkVLANEnabled"
        Me.pnlEthernetVLANAndPortAssgignmentsCheckboxes.Controls.Add(Me.chkVLANEnabled)
        Me.chkPortAssignmentEnabled.Text = "Port assignment enabled"
        Me.chkPortAssignmentEnabled.AutoSize = True
        Me.chkPortAssignmentEnabled.Name = "chkPortAssignmentEnabled"
        Me.pnlEthernetVLANAndPortAssgignmentsCheckboxes.Controls.Add(Me.chkPortAssignmentEnabled)
        Me.lblEthernetDefaultMedia.Text = "Ethernet default media"
        Me.lblEthernetDefaultMedia.AutoSize = True
        Me.lblEthernetDefaultMedia.Name = "lblEthernetDefaultMedia"
        Me.cTableLayoutPanel.Controls.Add(Me.lblEthernetDefaultMedia, 0, 4)
        Me.pnlEthernetVLANAndPortAssgignmentsCheckboxes.AutoSize = True
        Me.pnlEthernetVLANAndPortAssgignmentsCheckboxes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEthernetVLANAndPortAssgignmentsCheckboxes.Name = "pnlEthernetVLANAndPortAssgignmentsCheckboxes"
        Me.cTableLayoutPanel.Controls.Add(Me.pnlEthernetVLANAndPortAssgignmentsCheckboxes, 0, 5)
        Me.pnlEthernetFieldsLabels.AutoSize = True
        Me.pnlEthernetFieldsLabels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEthernetFieldsLabels.Name = "pnlEthernetFieldsLabels"
        Me.TableLayoutPanel6.Controls.Add(Me.pnlEthernetFieldsLabels, 0, 3)
        Me.lblEthernetGatewayAddress.Text = "Ethernet gateway address"
        Me.lblEthernetGatewayAddress.AutoSize = True
        Me.lblEthernetGatewayAddress.Name = "lblEthernetGatewayAddress"
        Me.pnlEthernetFieldsLabels.Controls.Add(Me.lblEthernetGatewayAddress, 0, 3)
        Me.lblEthernetSubNetMask.Text = "Ethernet sub net mask"
        Me.lblEthernetSubNetMask.AutoSize = True
        Me.lblEthernetSubNetMask.Name = "lblEthernetSubNetMask"
        Me.pnlEthernetFieldsLabels.Controls.Add(Me.lblEthernetSubNetMask, 0, 2)
        Me.lblVLANId.Text = "VLAN id"
        Me.lblVLANId.AutoSize = True
        Me.lblVLANId.Name = "lblVLANId"
        Me.pnlEthernetFieldsLabels.Controls.Add(Me.lblVLANId, 0, 0)
        Me.lblEthernetIPAddress.Text = "Ethernet IP address"
        Me.lblEthernetIPAddress.AutoSize = True
        Me.lblEthernetIPAddress.Name = "lblEthernetIPAddress"
        Me.pnlEthernetFieldsLabels.Controls.Add(Me.lblEthernetIPAddress, 0, 1)
        Me.lblSubstationVersion.Text = "Substation version"
        Me.lblSubstationVersion.AutoSize = True
        Me.lblSubstationVersion.Name = "lblSubstationVersion"
        Me.TableLayoutPanel1.Controls.Add(Me.lblSubstationVersion, 0, 6)
        Me.txtSubstationVersion.Name = "txtSubstationVersion"
        Me.txtSubstationVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Controls.Add(Me.txtSubstationVersion, 1, 6)
        Me.txtSubstationID.Name = "txtSubstationID"
        Me.txtSubstationID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Controls.Add(Me.txtSubstationID, 1, 5)
        Me.lblSubstationID.Text = "Substation ID"
        Me.lblSubstationID.AutoSize = True
        Me.lblSubstationID.Name = "lblSubstationID"
        Me.TableLayoutPanel1.Controls.Add(Me.lblSubstationID, 0, 5)
        Me.lblIEDSupportedModelNumbers.Text = "IED supported model numbers"
        Me.lblIEDSupportedModelNumbers.AutoSize = True
        Me.lblIEDSupportedModelNumbers.Name = "lblIEDSupportedModelNumbers"
        Me.TableLayoutPanel4.Controls.Add(Me.lblIEDSupportedModelNumbers, 0, 1)
        Me.lblIEDDescription.Text = "IED description"
        Me.lblIEDDescription.AutoSize = True
        Me.lblIEDDescription.Name = "lblIEDDescription"
        Me.TableLayoutPanel1.Controls.Add(Me.lblIEDDescription, 0, 1)
        Me.txtIEDDescription.Name = "txtIEDDescription"
        Me.txtIEDDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Controls.Add(Me.txtIEDDescription, 1, 1)
        Me.lblIEDType.Text = "IED type"
        Me.lblIEDType.AutoSize = True
        Me.lblIEDType.Name = "lblIEDType"
        Me.TableLayoutPanel1.Controls.Add(Me.lblIEDType, 0, 2)
        Me.txtIEDType.Name = "txtIEDType"
        Me.txtIEDType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Controls.Add(Me.txtIEDType, 1, 2)
        Me.lblIEDConfigRev.Text = "IED config rev"
        Me.lblIEDConfigRev.AutoSize = True
        Me.lblIEDConfigRev.Name = "lblIEDConfigRev"
        Me.TableLayoutPanel1.Controls.Add(Me.lblIEDConfigRev, 0, 3)
        Me.txtIEDConfigRev.Name = "txtIEDConfigRev"
        Me.txtIEDConfigRev.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Controls.Add(Me.txtIEDConfigRev, 1, 3)
        Me.txtIEDName.Name = "txtIEDName"
        Me.txtIEDName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Controls.Add(Me.txtIEDName, 1, 0)
        Me.lblIEDName.Text = "IED name"
        Me.lblIEDName.AutoSize = True
        Me.lblIEDName.Name = "lblIEDName"
        Me.TableLayoutPanel1.Controls.Add(Me.lblIEDName, 0, 0)
        Me.lblEthernetTCPKeepAliveUnits.Text = "Ethernet TCP keep alive units"
        Me.lblEthernetTCPKeepAliveUnits.AutoSize = True
        Me.lblEthernetTCPKeepAliveUnits.Name = "lblEthernetTCPKeepAliveUnits"
        Me.cTableLayoutPanel.Controls.Add(Me.lblEthernetTCPKeepAliveUnits, 2, 7)
        Me.lblEthernetTCPKeepAlive.Text = "Ethernet TCP keep alive"
        Me.lblEthernetTCPKeepAlive.AutoSize = True
        Me.lblEthernetTCPKeepAlive.Name = "lblEthernetTCPKeepAlive"
        Me.cTableLayoutPanel.Controls.Add(Me.lblEthernetTCPKeepAlive, 0, 7)
        Me.cmbExtRefDefault.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExtRefDefault.Name = "cmbExtRefDefault"
        Me.cmbExtRefDefault.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Controls.Add(Me.cmbExtRefDefault, 1, 2)
        Me.lblExtRefDefault.Text = "Default value"
        Me.lblExtRefDefault.AutoSize = True
        Me.lblExtRefDefault.Name = "lblExtRefDefault"
        Me.TableLayoutPanel3.Controls.Add(Me.lblExtRefDefault, 0, 2)
        Me.cmbExtRefExpression.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExtRefExpression.Name = "cmbExtRefExpression"
        Me.cmbExtRefExpression.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Controls.Add(Me.cmbExtRefExpression, 1, 0)
        Me.lblExtRefExpression.Text = "Expression"
        Me.lblExtRefExpression.AutoSize = True
        Me.lblExtRefExpression.Name = "lblExtRefExpression"
        Me.TableLayoutPanel3.Controls.Add(Me.lblExtRefExpression, 0, 0)
        Me.lblExtRefSrcPath.Text = "Source"
        Me.lblExtRefSrcPath.AutoSize = True
        Me.lblExtRefSrcPath.Name = "lblExtRefSrcPath"
        Me.TableLayoutPanel10.Controls.Add(Me.lblExtRefSrcPath, 0, 0)
        Me.lblExtRefDataObjectIndex.Text = "Data obj / elm index / type"
        Me.lblExtRefDataObjectIndex.AutoSize = True
        Me.lblExtRefDataObjectIndex.Name = "lblExtRefDataObjectIndex"
        Me.TableLayoutPanel10.Controls.Add(Me.lblExtRefDataObjectIndex, 0, 5)
        Me.cmbExtRefDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbExtRefDataType.Name = "cmbExtRefDataType"
        Me.cmbExtRefDataType.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Controls.Add(Me.cmbExtRefDataType, 3, 5)
        Me.lblExtRefAppID.Text = "App ID"
        Me.lblExtRefAppID.AutoSize = True
        Me.lblExtRefAppID.Name = "lblExtRefAppID"
        Me.TableLayoutPanel18.Controls.Add(Me.lblExtRefAppID, 0, 1)
        Me.txtExtRefDataset.Name = "txtExtRefDataset"
        Me.txtExtRefDataset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Controls.Add(Me.txtExtRefDataset, 1, 3)
        Me.TableLayoutPanel10.SetColumnSpan(Me.txtExtRefDataset, 3)
        Me.lblExtRefDataset.Text = "Dataset"
        Me.lblExtRefDataset.AutoSize = True
        Me.lblExtRefDataset.Name = "lblExtRefDataset"
        Me.TableLayoutPanel10.Controls.Add(Me.lblExtRefDataset, 0, 3)
        Me.lblExtRefConfigRev.Text = "Configuration revision"
        Me.lblExtRefConfigRev.AutoSize = True
        Me.lblExtRefConfigRev.Name = "lblExtRefConfigRev"
        Me.TableLayoutPanel10.Controls.Add(Me.lblExtRefConfigRev, 0, 4)
        Me.txtExtRefGoID.Name = "txtExtRefGoID"
        Me.txtExtRefGoID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Controls.Add(Me.txtExtRefGoID, 1, 2)
        Me.TableLayoutPanel10.SetColumnSpan(Me.txtExtRefGoID, 3)
        Me.lblExtRefGoID.Text = "GoID"
        Me.lblExtRefGoID.AutoSize = True
        Me.lblExtRefGoID.Name = "lblExtRefGoID"
        Me.TableLayoutPanel10.Controls.Add(Me.lblExtRefGoID, 0, 2)
        Me.lblPublishDataset.Text = "Dataset"
        Me.lblPublishDataset.AutoSize = True
        Me.lblPublishDataset.Name = "lblPublishDataset"
        Me.TableLayoutPanel26.Controls.Add(Me.lblPublishDataset, 0, 2)
        Me.lblPublishConfigRev.Text = "Configuration revision"
        Me.lblPublishConfigRev.AutoSize = True
        Me.lblPublishConfigRev.Name = "lblPublishConfigRev"
        Me.TableLayoutPanel26.Controls.Add(Me.lblPublishConfigRev, 0, 3)
        Me.txtPublishGoID.Name = "txtPublishGoID"
        Me.txtPublishGoID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel26.Controls.Add(Me.txtPublishGoID, 1, 1)
        Me.TableLayoutPanel26.SetColumnSpan(Me.txtPublishGoID, 2)
        Me.lblPublishGoID.Text = "GoID"
        Me.lblPublishGoID.AutoSize = True
        Me.lblPublishGoID.Name = "lblPublishGoID"
        Me.TableLayoutPanel26.Controls.Add(Me.lblPublishGoID, 0, 1)
        Me.macPubInterfaceMACAddress.Name = "macPubInterfaceMACAddress"
        Me.macPubInterfaceMACAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel25.Controls.Add(Me.macPubInterfaceMACAddress, 1, 1)
        Me.macOldPubInterface1MACAddress.Name = "macOldPubInterface1MACAddress"
        Me.macOldPubInterface1MACAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.macOldPubInterface1MACAddress, 1, 1)
        Me.macOldPubInterface2MACAddress.Name = "macOldPubInterface2MACAddress"
        Me.macOldPubInterface2MACAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.macOldPubInterface2MACAddress, 2, 1)
        Me.numPubInterfaceVlanPriority.Maximum = 4294967295D
        Me.numPubInterfaceVlanPriority.Name = "numPubInterfaceVlanPriority"
        Me.TableLayoutPanel25.Controls.Add(Me.numPubInterfaceVlanPriority, 1, 4)
        Me.numOldPubInterface1VlanPriority.Maximum = 4294967295D
        Me.numOldPubInterface1VlanPriority.Name = "numOldPubInterface1VlanPriority"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.numOldPubInterface1VlanPriority, 1, 4)
        Me.numOldPubInterface2VlanPriority.Maximum = 4294967295D
        Me.numOldPubInterface2VlanPriority.Name = "numOldPubInterface2VlanPriority"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.numOldPubInterface2VlanPriority, 2, 4)
        Me.numPubInterfaceVlanId.Maximum = 4294967295D
        Me.numPubInterfaceVlanId.Name = "numPubInterfaceVlanId"
        Me.TableLayoutPanel25.Controls.Add(Me.numPubInterfaceVlanId, 1, 3)
        Me.numOldPubInterface1VlanId.Maximum = 4294967295D
        Me.numOldPubInterface1VlanId.Name = "numOldPubInterface1VlanId"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.numOldPubInterface1VlanId, 1, 3)
        Me.numOldPubInterface2VlanId.Maximum = 4294967295D
        Me.numOldPubInterface2VlanId.Name = "numOldPubInterface2VlanId"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.numOldPubInterface2VlanId, 2, 3)
        Me.numPubInterfaceAppID.Maximum = 4294967295D
        Me.numPubInterfaceAppID.Name = "numPubInterfaceAppID"
        Me.TableLayoutPanel25.Controls.Add(Me.numPubInterfaceAppID, 1, 2)
        Me.numOldPubInterface1AppID.Maximum = 4294967295D
        Me.numOldPubInterface1AppID.Name = "numOldPubInterface1AppID"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.numOldPubInterface1AppID, 1, 2)
        Me.numOldPubInterface2AppID.Maximum = 4294967295D
        Me.numOldPubInterface2AppID.Name = "numOldPubInterface2AppID"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.numOldPubInterface2AppID, 2, 2)
        Me.btnOldPubInterface1Copy.Text = "Copy"
        Me.btnOldPubInterface1Copy.Name = "btnOldPubInterface1Copy"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.btnOldPubInterface1Copy, 1, 5)
        Me.btnOldPubInterface2Copy.Text = "Copy"
        Me.btnOldPubInterface2Copy.Name = "btnOldPubInterface2Copy"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.btnOldPubInterface2Copy, 2, 5)
        Me.lblPubInterfaceVlanPriority.Text = "VLAN priority"
        Me.lblPubInterfaceVlanPriority.AutoSize = True
        Me.lblPubInterfaceVlanPriority.Name = "lblPubInterfaceVlanPriority"
        Me.TableLayoutPanel25.Controls.Add(Me.lblPubInterfaceVlanPriority, 0, 4)
        Me.lblPubInterfaceVlanId.Text = "VLAN ID"
        Me.lblPubInterfaceVlanId.AutoSize = True
        Me.lblPubInterfaceVlanId.Name = "lblPubInterfaceVlanId"
        Me.TableLayoutPanel25.Controls.Add(Me.lblPubInterfaceVlanId, 0, 3)
        Me.lblPubInterfaceAppID.Text = "App ID"
        Me.lblPubInterfaceAppID.AutoSize = True
        Me.lblPubInterfaceAppID.Name = "lblPubInterfaceAppID"
        Me.TableLayoutPanel25.Controls.Add(Me.lblPubInterfaceAppID, 0, 2)
        Me.lblPubInterfaceMACAddress.Text = "MAC address"
        Me.lblPubInterfaceMACAddress.AutoSize = True
        Me.lblPubInterfaceMACAddress.Name = "lblPubInterfaceMACAddress"
        Me.TableLayoutPanel25.Controls.Add(Me.lblPubInterfaceMACAddress, 0, 1)
        Me.lblOldPubInterfaceVlanPriority.Text = "VLAN priority"
        Me.lblOldPubInterfaceVlanPriority.AutoSize = True
        Me.lblOldPubInterfaceVlanPriority.Name = "lblOldPubInterfaceVlanPriority"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.lblOldPubInterfaceVlanPriority, 0, 4)
        Me.lblOldPubInterface1.Text = "Interface 1"
        Me.lblOldPubInterface1.AutoSize = True
        Me.lblOldPubInterface1.Name = "lblOldPubInterface1"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.lblOldPubInterface1, 1, 0)
        Me.lblOldPubInterface2.Text = "Interface 2"
        Me.lblOldPubInterface2.AutoSize = True
        Me.lblOldPubInterface2.Name = "lblOldPubInterface2"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.lblOldPubInterface2, 2, 0)
        Me.lblOldPubInterfaceVlanId.Text = "VLAN ID"
        Me.lblOldPubInterfaceVlanId.AutoSize = True
        Me.lblOldPubInterfaceVlanId.Name = "lblOldPubInterfaceVlanId"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.lblOldPubInterfaceVlanId, 0, 3)
        Me.lblOldPubInterfaceAppID.Text = "App ID"
        Me.lblOldPubInterfaceAppID.AutoSize = True
        Me.lblOldPubInterfaceAppID.Name = "lblOldPubInterfaceAppID"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.lblOldPubInterfaceAppID, 0, 2)
        Me.lblOldPubInterfaceMACAddress.Text = "MAC address"
        Me.lblOldPubInterfaceMACAddress.AutoSize = True
        Me.lblOldPubInterfaceMACAddress.Name = "lblOldPubInterfaceMACAddress"
        Me.tlp_BoxPublish_Old_Net_params.Controls.Add(Me.lblOldPubInterfaceMACAddress, 0, 1)
        Me.txtSNTPSubNetwork.Name = "txtSNTPSubNetwork"
        Me.txtSNTPSubNetwork.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel28.Controls.Add(Me.txtSNTPSubNetwork, 1, 3)
        Me.TableLayoutPanel28.SetColumnSpan(Me.txtSNTPSubNetwork, 2)
        Me.lblSNTPSubNetwork.Text = "Subnetwork"
        Me.lblSNTPSubNetwork.AutoSize = True
        Me.lblSNTPSubNetwork.Name = "lblSNTPSubNetwork"
        Me.TableLayoutPanel28.Controls.Add(Me.lblSNTPSubNetwork, 0, 3)
        Me.txtSNTPAPName.Name = "txtSNTPAPName"
        Me.txtSNTPAPName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel28.Controls.Add(Me.txtSNTPAPName, 1, 2)
        Me.TableLayoutPanel28.SetColumnSpan(Me.txtSNTPAPName, 2)
        Me.lblSNTPAPName.Text = "Access point"
        Me.lblSNTPAPName.AutoSize = True
        Me.lblSNTPAPName.Name = "lblSNTPAPName"
        Me.TableLayoutPanel28.Controls.Add(Me.lblSNTPAPName, 0, 2)
        Me.ipcSNTPIPAddress.Name = "ipcSNTPIPAddress"
        Me.ipcSNTPIPAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel28.Controls.Add(Me.ipcSNTPIPAddress, 1, 1)
        Me.lblSNTPIPAddress.Text = "IP address"
        Me.lblSNTPIPAddress.AutoSize = True
        Me.lblSNTPIPAddress.Name = "lblSNTPIPAddress"
        Me.TableLayoutPanel28.Controls.Add(Me.lblSNTPIPAddress, 0, 1)
        Me.lblPublishIncrement.Text = "Increment"
        Me.lblPublishIncrement.AutoSize = True
        Me.lblPublishIncrement.Name = "lblPublishIncrement"
        Me.TableLayoutPanel26.Controls.Add(Me.lblPublishIncrement, 0, 6)
        Me.lblPublishMaxTimeUnits.Text = "s"
        Me.lblPublishMaxTimeUnits.AutoSize = True
        Me.lblPublishMaxTimeUnits.Name = "lblPublishMaxTimeUnits"
        Me.TableLayoutPanel26.Controls.Add(Me.lblPublishMaxTimeUnits, 2, 5)
        Me.lblPublishMinTimeUnits.Text = "ms"
        Me.lblPublishMinTimeUnits.AutoSize = True
        Me.lblPublishMinTimeUnits.Name = "lblPublishMinTimeUnits"
        Me.TableLayoutPanel26.Controls.Add(Me.lblPublishMinTimeUnits, 2, 4)
        Me.lblPublishMaxTime.Text = "Maximum time"
        Me.lblPublishMaxTime.AutoSize = True
        Me.lblPublishMaxTime.Name = "lblPublishMaxTime"
        Me.TableLayoutPanel26.Controls.Add(Me.lblPublishMaxTime, 0, 5)
        Me.lblPublishMinTime.Text = "Minimum time"
        Me.lblPublishMinTime.AutoSize = True
        Me.lblPublishMinTime.Name = "lblPublishMinTime"
        Me.TableLayoutPanel26.Controls.Add(Me.lblPublishMinTime, 0, 4)
        Me.cmbPublishDataset.Name = "cmbPublishDataset"
        Me.cmbPublishDataset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel26.Controls.Add(Me.cmbPublishDataset, 1, 2)
        Me.TableLayoutPanel26.SetColumnSpan(Me.cmbPublishDataset, 2)
        Me.TextBox1.Name = "TextBox1"
        Me.gmpBlank.Controls.Add(Me.TextBox1)
        Me.Label6.AutoSize = True
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Target value"
        Me.TableLayoutPanel3.Controls.Add(Me.Label6, 0, 1)
        Me.Label7.AutoSize = True
        Me.Label7.Name = "Label7"
        Me.gmpBlank.Controls.Add(Me.Label7)
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Name = "ComboBox1"
        Me.gmpBlank.Controls.Add(Me.ComboBox1)
        Me.Label8.AutoSize = True
        Me.Label8.Name = "Label8"
        Me.gmpBlank.Controls.Add(Me.Label8)
        Me.Label9.AutoSize = True
        Me.Label9.Name = "Label9"
        Me.gmpBlank.Controls.Add(Me.Label9)
        Me.TextBox2.Name = "TextBox2"
        Me.gmpBlank.Controls.Add(Me.TextBox2)
        Me.Label10.AutoSize = True
        Me.Label10.Name = "Label10"
        Me.gmpBlank.Controls.Add(Me.Label10)
        Me.Label11.AutoSize = True
        Me.Label11.Name = "Label11"
        Me.gmpBlank.Controls.Add(Me.Label11)
        Me.TextBox3.Name = "TextBox3"
        Me.gmpBlank.Controls.Add(Me.TextBox3)
        Me.Label12.AutoSize = True
        Me.Label12.Name = "Label12"
        Me.gmpBlank.Controls.Add(Me.Label12)
        Me.MCL_version_textbox.Name = "MCL_version_textbox"
        Me.MCL_version_textbox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Controls.Add(Me.MCL_version_textbox, 1, 7)
        Me.lblMCL_Version.Text = "Version"
        Me.lblMCL_Version.AutoSize = True
        Me.lblMCL_Version.Name = "lblMCL_Version"
        Me.TableLayoutPanel1.Controls.Add(Me.lblMCL_Version, 0, 7)
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.cgbSCLDetails.Controls.Add(Me.TableLayoutPanel1)
        Me.TableLayoutPanel4.AutoSize = True
        Me.TableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.cgBoxIED_Template_details.Controls.Add(Me.TableLayoutPanel4)
        Me.TableLayoutPanel8.AutoSize = True
        Me.TableLayoutPanel8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel8.Name = "TableLayoutPanel8"
        Me.gmpBlank.Controls.Add(Me.TableLayoutPanel8)
        Me.VI_Goose_QuickPick_button.Text = "..."
        Me.VI_Goose_QuickPick_button.Name = "VI_Goose_QuickPick_button"
        Me.TableLayoutPanel10.Controls.Add(Me.VI_Goose_QuickPick_button, 4, 0)
        Me.TableLayoutPanel14.AutoSize = True
        Me.TableLayoutPanel14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel14.Name = "TableLayoutPanel14"
        Me.GCollapsableGroupBox3.Controls.Add(Me.TableLayoutPanel14)
        Me.Label18.AutoSize = True
        Me.Label18.Name = "Label18"
        Me.Label18.Text = "Control model"
        Me.TableLayoutPanel14.Controls.Add(Me.Label18, 0, 0)
        Me.cmbControl_ctlModel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbControl_ctlModel.Name = "cmbControl_ctlModel"
        Me.cmbControl_ctlModel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel14.Controls.Add(Me.cmbControl_ctlModel, 1, 0)
        Me.TableLayoutPanel14.SetColumnSpan(Me.cmbControl_ctlModel, 2)
        Me.Label20.AutoSize = True
        Me.Label20.Name = "Label20"
        Me.Label20.Text = "ms"
        Me.TableLayoutPanel14.Controls.Add(Me.Label20, 2, 1)
        Me.Label19.AutoSize = True
        Me.Label19.Name = "Label19"
        Me.Label19.Text = "SBO timeout"
        Me.TableLayoutPanel14.Controls.Add(Me.Label19, 0, 1)
        Me.TableLayoutPanel15.AutoSize = True
        Me.TableLayoutPanel15.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel15.Name = "TableLayoutPanel15"
        Me.GCollapsableGroupBox2.Controls.Add(Me.TableLayoutPanel15)
        Me.lblCtrlDataIdx.Text = "Data obj / elm index"
        Me.lblCtrlDataIdx.AutoSize = True
        Me.lblCtrlDataIdx.Name = "lblCtrlDataIdx"
        Me.TableLayoutPanel15.Controls.Add(Me.lblCtrlDataIdx, 0, 4)
        Me.txtControls_GoID.Name = "txtControls_GoID"
        Me.txtControls_GoID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel15.Controls.Add(Me.txtControls_GoID, 1, 1)
        Me.TableLayoutPanel15.SetColumnSpan(Me.txtControls_GoID, 3)
        Me.Label24.AutoSize = True
        Me.Label24.Name = "Label24"
        Me.Label24.Text = "Source"
        Me.TableLayoutPanel15.Controls.Add(Me.Label24, 0, 0)
        Me.numControls_ConfigRev.Maximum = 4294967295D
        Me.numControls_ConfigRev.Name = "numControls_ConfigRev"
        Me.TableLayoutPanel15.Controls.Add(Me.numControls_ConfigRev, 1, 3)
        Me.Label25.AutoSize = True
        Me.Label25.Name = "Label25"
        Me.Label25.Text = "GoID"
        Me.TableLayoutPanel15.Controls.Add(Me.Label25, 0, 1)
        Me.Label26.AutoSize = True
        Me.Label26.Name = "Label26"
        Me.Label26.Text = "Dataset"
        Me.TableLayoutPanel15.Controls.Add(Me.Label26, 0, 2)
        Me.txtControls_Dataset.Name = "txtControls_Dataset"
        Me.txtControls_Dataset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel15.Controls.Add(Me.txtControls_Dataset, 1, 2)
        Me.TableLayoutPanel15.SetColumnSpan(Me.txtControls_Dataset, 3)
        Me.Label27.AutoSize = True
        Me.Label27.Name = "Label27"
        Me.Label27.Text = "Configuration revision"
        Me.TableLayoutPanel15.Controls.Add(Me.Label27, 0, 3)
        Me.Label28.AutoSize = True
        Me.Label28.Name = "Label28"
        Me.Label28.Text = "MAC address"
        Me.TableLayoutPanel5.Controls.Add(Me.Label28, 0, 0)
        Me.Controls_Goose_QuickPick_button.Text = "..."
        Me.Controls_Goose_QuickPick_button.Name = "Controls_Goose_QuickPick_button"
        Me.TableLayoutPanel15.Controls.Add(Me.Controls_Goose_QuickPick_button, 4, 0)
        Me.Label23.AutoSize = True
        Me.Label23.Name = "Label23"
        Me.Label23.Text = "MAC address"
        Me.TableLayoutPanel18.Controls.Add(Me.Label23, 0, 0)
        Me.macExtRefMACAddress.Name = "macExtRefMACAddress"
        Me.macExtRefMACAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel18.Controls.Add(Me.macExtRefMACAddress, 1, 0)
        Me.maControlMACAddress.Name = "maControlMACAddress"
        Me.maControlMACAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Controls.Add(Me.maControlMACAddress, 1, 0)
        Me.Label31.AutoSize = True
        Me.Label31.Name = "Label31"
        Me.Label31.Text = "App ID"
        Me.TableLayoutPanel5.Controls.Add(Me.Label31, 0, 1)
        Me.TableLayoutPanel18.AutoSize = True
        Me.TableLayoutPanel18.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel18.Name = "TableLayoutPanel18"
        Me.cgBoxExtRef_Net_params.Controls.Add(Me.TableLayoutPanel18)
        Me.lblSubNwk.Text = "Sub nwk"
        Me.lblSubNwk.AutoSize = True
        Me.lblSubNwk.Name = "lblSubNwk"
        Me.cTableLayoutPanel.Controls.Add(Me.lblSubNwk, 0, 0)
        Me.txtEthernetSubNetwork.Name = "txtEthernetSubNetwork"
        Me.cTableLayoutPanel.Controls.Add(Me.txtEthernetSubNetwork, 1, 0)
        Me.txtExtRefSrcPath.Name = "txtExtRefSrcPath"
        Me.txtExtRefSrcPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Controls.Add(Me.txtExtRefSrcPath, 1, 0)
        Me.TableLayoutPanel10.SetColumnSpan(Me.txtExtRefSrcPath, 3)
        Me.txtIED_ICDTemplate.Name = "txtIED_ICDTemplate"
        Me.txtIED_ICDTemplate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Controls.Add(Me.txtIED_ICDTemplate, 1, 0)
        Me.Label33.Text = "ICD template"
        Me.Label33.AutoSize = True
        Me.Label33.Name = "Label33"
        Me.TableLayoutPanel4.Controls.Add(Me.Label33, 0, 0)
        Me.cglGOOSESub.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglGOOSESub.Name = "cglGOOSESub"
        Me.gmpGOOSESubscribe.Controls.Add(Me.cglGOOSESub)
        Me.cglGOOSEPub.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglGOOSEPub.Name = "cglGOOSEPub"
        Me.gmpGOOSEPublish.Controls.Add(Me.cglGOOSEPub)
        Me.lblNoteGCB.Text = "Note GCB"
        Me.lblNoteGCB.AutoSize = True
        Me.lblNoteGCB.Name = "lblNoteGCB"
        Me.TableLayoutPanel26.Controls.Add(Me.lblNoteGCB, 0, 7)
        Me.TableLayoutPanel26.SetColumnSpan(Me.lblNoteGCB, 3)
        Me.cglSNTP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglSNTP.Name = "cglSNTP"
        Me.gmpSNTP.Controls.Add(Me.cglSNTP)
        Me.cglComms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglComms.Name = "cglComms"
        Me.gmpCommunications.Controls.Add(Me.cglComms)
        Me.cTableLayoutPanel.AutoSize = True
        Me.cTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.cTableLayoutPanel.Name = "cTableLayoutPanel"
        Me.cTableLayoutPanel.SetColumnSpan(Me.TableLayoutPanel6, 3)
        Me.cTableLayoutPanel.SetColumnSpan(Me.pnlEthernetVLANAndPortAssgignmentsCheckboxes, 3)
        Me.cglComms.Controls.Add(Me.cTableLayoutPanel)
        Me.cglIEDDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglIEDDetails.Name = "cglIEDDetails"
        Me.gmpIED_Details.Controls.Add(Me.cglIEDDetails)
        Me.cglSMVChannelInformation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglSMVChannelInformation.Name = "cglSMVChannelInformation"
        Me.gmpSMV_ChannelInformation.Controls.Add(Me.cglSMVChannelInformation)
        Me.cglDataset_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglDataset_Summary.Name = "cglDataset_Summary"
        Me.gmpDataset_Summary.Controls.Add(Me.cglDataset_Summary)
        Me.cglReports.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglReports.Name = "cglReports"
        Me.gmpReporting.Controls.Add(Me.cglReports)
        Me.cglCtlObj.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglCtlObj.Name = "cglCtlObj"
        Me.gmpControlObj.Controls.Add(Me.cglCtlObj)
        Me.cgbSCLDetails.CaptionText = "SCL details"
        Me.cgbSCLDetails.Location = New System.Drawing.Point(20, 10)
        Me.cgbSCLDetails.Height = 255
        Me.cgbSCLDetails.Name = "cgbSCLDetails"
        Me.cglIEDDetails.Controls.Add(Me.cgbSCLDetails)
        Me.cgbSMVPanel.CaptionText = "Channels"
        Me.cgbSMVPanel.Name = "cgbSMVPanel"
        Me.cglSMVChannelInformation.Controls.Add(Me.cgbSMVPanel)
        Me.cgbSMVMUInformation.CaptionText = "Merging unit"
        Me.cgbSMVMUInformation.Name = "cgbSMVMUInformation"
        Me.cgbSMVMUInformation.Height = 200
        Me.cglSMVChannelInformation.Controls.Add(Me.cgbSMVMUInformation)
        Me.cgBoxIED_Template_details.CaptionText = "Details"
        Me.cgBoxIED_Template_details.Location = New System.Drawing.Point(20, 275)
        Me.cgBoxIED_Template_details.Height = 130
        Me.cgBoxIED_Template_details.Name = "cgBoxIED_Template_details"
        Me.cglIEDDetails.Controls.Add(Me.cgBoxIED_Template_details)
        Me.GCollapsableGroupBox3.CaptionText = "Control"
        Me.GCollapsableGroupBox3.Name = "GCollapsableGroupBox3"
        Me.GCollapsableGroupBox3.Location = New System.Drawing.Point(20, 10)
        Me.GCollapsableGroupBox3.Height = 100
        Me.cglCtlObj.Controls.Add(Me.GCollapsableGroupBox3)
        Me.TableLayoutPanel28.AutoSize = True
        Me.TableLayoutPanel28.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel28.Name = "TableLayoutPanel28"
        Me.GCollapsableGroupBox4.Controls.Add(Me.TableLayoutPanel28)
        Me.TableLayoutPanel27.AutoSize = True
        Me.TableLayoutPanel27.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel27.Name = "TableLayoutPanel27"
        Me.GCollapsableGroupBox22.Controls.Add(Me.TableLayoutPanel27)
        Me.SMVMainControlPanel.AutoSize = True
        Me.SMVMainControlPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SMVMainControlPanel.Name = "SMVMainControlPanel"
        Me.cgbSMVPanel.Controls.Add(Me.SMVMainControlPanel)
        Me.GCBTableLayoutPanel.CaptionText = "GOOSE control block"
        Me.GCBTableLayoutPanel.Name = "GCBTableLayoutPanel"
        Me.GCBTableLayoutPanel.Location = New System.Drawing.Point(20, 10)
        Me.GCBTableLayoutPanel.Height = 260
        Me.cglGOOSEPub.Controls.Add(Me.GCBTableLayoutPanel)
        Me.CtrlMUConfiguration.Name = "CtrlMUConfiguration"
        Me.CtrlMUConfiguration.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cgbSMVMUInformation.Controls.Add(Me.CtrlMUConfiguration)
        Me.GCollapsableGroupBox2.CaptionText = "Source"
        Me.GCollapsableGroupBox2.Name = "GCollapsableGroupBox2"
        Me.GCollapsableGroupBox2.Location = New System.Drawing.Point(20, 10)
        Me.GCollapsableGroupBox2.Height = 220
        Me.cglCtlUniqueness.Controls.Add(Me.GCollapsableGroupBox2)
        Me.GCollapsableGroupBox6.CaptionText = "G collapsable group box 6"
        Me.GCollapsableGroupBox6.Name = "GCollapsableGroupBox6"
        Me.GCollapsableGroupBoxList10.Controls.Add(Me.GCollapsableGroupBox6)
        Me.GCollapsableGroupBox5.CaptionText = "G collapsable group box 5"
        Me.GCollapsableGroupBox5.Name = "GCollapsableGroupBox5"
        Me.GCollapsableGroupBoxList10.Controls.Add(Me.GCollapsableGroupBox5)
        Me.cgBoxPublish_Net_params.CaptionText = "Network parameters"
        Me.cgBoxPublish_Net_params.Name = "cgBoxPublish_Net_params"
        Me.cgBoxPublish_Net_params.Location = New System.Drawing.Point(20, 280)
        Me.cgBoxPublish_Net_params.Height = 175
        Me.cglGOOSEPub.Controls.Add(Me.cgBoxPublish_Net_params)
        Me.cgBoxPublish_Old_Net_params.CaptionText = "Former network parameters"
        Me.cgBoxPublish_Old_Net_params.Name = "cgBoxPublish_Old_Net_params"
        Me.cgBoxPublish_Old_Net_params.Location = New System.Drawing.Point(20, 465)
        Me.cgBoxPublish_Old_Net_params.Height = 210
        ' nothing reads a GCB's former interfaces into these fields, so their box stays hidden
        Me.cgBoxPublish_Old_Net_params.Visible = False
        Me.cglGOOSEPub.Controls.Add(Me.cgBoxPublish_Old_Net_params)
        Me.GCollapsableGroupBox4.CaptionText = "Time server"
        Me.GCollapsableGroupBox4.Name = "GCollapsableGroupBox4"
        Me.GCollapsableGroupBox4.Location = New System.Drawing.Point(20, 10)
        Me.GCollapsableGroupBox4.Height = 160
        Me.cglSNTP.Controls.Add(Me.GCollapsableGroupBox4)
        Me.GCollapsableGroupBox10.CaptionText = "G collapsable group box 10"
        Me.GCollapsableGroupBox10.Name = "GCollapsableGroupBox10"
        Me.GCollapsableGroupBoxList10.Controls.Add(Me.GCollapsableGroupBox10)
        Me.GCollapsableGroupBox9.CaptionText = "G collapsable group box 9"
        Me.GCollapsableGroupBox9.Name = "GCollapsableGroupBox9"
        Me.GCollapsableGroupBoxList10.Controls.Add(Me.GCollapsableGroupBox9)
        Me.GCollapsableGroupBox8.CaptionText = "G collapsable group box 8"
        Me.GCollapsableGroupBox8.Name = "GCollapsableGroupBox8"
        Me.GCollapsableGroupBoxList10.Controls.Add(Me.GCollapsableGroupBox8)
        Me.cglDatasetSummary_Tasks.CaptionText = "Tasks"
        Me.cglDatasetSummary_Tasks.Name = "cglDatasetSummary_Tasks"
        Me.cglDatasetSummary_Tasks.Location = New System.Drawing.Point(20, 320)
        Me.cglDatasetSummary_Tasks.Height = 70
        Me.cglDataset_Summary.Controls.Add(Me.cglDatasetSummary_Tasks)
        Me.GCollapsableGroupBox16.CaptionText = "Value"
        Me.GCollapsableGroupBox16.Name = "GCollapsableGroupBox16"
        Me.GCollapsableGroupBox16.Location = New System.Drawing.Point(20, 290)
        Me.GCollapsableGroupBox16.Height = 200
        Me.cglGOOSESub.Controls.Add(Me.GCollapsableGroupBox16)
        Me.cgBoxExtRefSrcParams.CaptionText = "Source"
        Me.cgBoxExtRefSrcParams.Name = "cgBoxExtRefSrcParams"
        Me.cgBoxExtRefSrcParams.Location = New System.Drawing.Point(20, 10)
        Me.cgBoxExtRefSrcParams.Height = 270
        Me.cglGOOSESub.Controls.Add(Me.cgBoxExtRefSrcParams)
        Me.cgBoxExtRef_Net_params.CaptionText = "Network parameters"
        Me.cgBoxExtRef_Net_params.Name = "cgBoxExtRef_Net_params"
        Me.cgBoxExtRef_Net_params.Location = New System.Drawing.Point(20, 500)
        Me.cgBoxExtRef_Net_params.Height = 100
        Me.cglGOOSESub.Controls.Add(Me.cgBoxExtRef_Net_params)
        Me.cgBoxControl_Net_params.CaptionText = "Network parameters"
        Me.cgBoxControl_Net_params.Name = "cgBoxControl_Net_params"
        Me.cgBoxControl_Net_params.Location = New System.Drawing.Point(20, 240)
        Me.cgBoxControl_Net_params.Height = 100
        Me.cglCtlUniqueness.Controls.Add(Me.cgBoxControl_Net_params)
        Me.GCollapsableGroupBox17.CaptionText = "Datasets"
        Me.GCollapsableGroupBox17.Name = "GCollapsableGroupBox17"
        Me.GCollapsableGroupBox17.Location = New System.Drawing.Point(20, 10)
        Me.GCollapsableGroupBox17.Height = 300
        Me.cglDataset_Summary.Controls.Add(Me.GCollapsableGroupBox17)
        Me.TableLayoutPanel5.AutoSize = True
        Me.TableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.cgBoxControl_Net_params.Controls.Add(Me.TableLayoutPanel5)
        Me.gmpIED_Details.Name = "gmpIED_Details"
        Me._PanelManager.ManagedPanels.Add(Me.gmpIED_Details)
        Me.gmpSMV_ChannelInformation.Name = "gmpSMV_ChannelInformation"
        Me._PanelManager.ManagedPanels.Add(Me.gmpSMV_ChannelInformation)
        Me.gmpCommunications.Name = "gmpCommunications"
        Me._PanelManager.ManagedPanels.Add(Me.gmpCommunications)
        Me.gmpDataset_Summary.Name = "gmpDataset_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpDataset_Summary)
        Me.gmpGOOSEPublish.Name = "gmpGOOSEPublish"
        Me._PanelManager.ManagedPanels.Add(Me.gmpGOOSEPublish)
        Me.gmpSNTP.Name = "gmpSNTP"
        Me._PanelManager.ManagedPanels.Add(Me.gmpSNTP)
        Me.gmpReporting.Name = "gmpReporting"
        Me._PanelManager.ManagedPanels.Add(Me.gmpReporting)
        Me.gmpGOOSESubscribe.Name = "gmpGOOSESubscribe"
        Me._PanelManager.ManagedPanels.Add(Me.gmpGOOSESubscribe)
        Me.gmpControlObj.Name = "gmpControlObj"
        Me._PanelManager.ManagedPanels.Add(Me.gmpControlObj)
        Me.gmpControlUniqueness.Name = "gmpControlUniqueness"
        Me._PanelManager.ManagedPanels.Add(Me.gmpControlUniqueness)
        Me.gmpBlank.Name = "gmpBlank"
        Me._PanelManager.ManagedPanels.Add(Me.gmpBlank)
        Me.GCollapsableGroupBoxList10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GCollapsableGroupBoxList10.Name = "GCollapsableGroupBoxList10"
        Me.gmpBlank.Controls.Add(Me.GCollapsableGroupBoxList10)
        Me.gmpValidation.Name = "gmpValidation"
        Me._PanelManager.ManagedPanels.Add(Me.gmpValidation)
        Me.cglSummaryVal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglSummaryVal.Name = "cglSummaryVal"
        Me.gmpValidation.Controls.Add(Me.cglSummaryVal)
        Me.GCollapsableGroupBox1.CaptionText = "Summary"
        Me.GCollapsableGroupBox1.Name = "GCollapsableGroupBox1"
        Me.GCollapsableGroupBox1.Location = New System.Drawing.Point(20, 10)
        Me.GCollapsableGroupBox1.Height = 250
        Me.cglSummaryVal.Controls.Add(Me.GCollapsableGroupBox1)
        Me.GCollapsableGroupBox14.CaptionText = "Validation"
        Me.GCollapsableGroupBox14.Name = "GCollapsableGroupBox14"
        Me.GCollapsableGroupBox14.Location = New System.Drawing.Point(20, 270)
        Me.GCollapsableGroupBox14.Height = 300
        Me.cglSummaryVal.Controls.Add(Me.GCollapsableGroupBox14)
        Me.ctlValidation.Name = "ctlValidation"
        Me.ctlValidation.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GCollapsableGroupBox14.Controls.Add(Me.ctlValidation)
        Me.lvSummary.Name = "lvSummary"
        Me.lvSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GCollapsableGroupBox1.Controls.Add(Me.lvSummary)
        Me.TableLayoutPanel7.AutoSize = True
        Me.TableLayoutPanel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel7.Name = "TableLayoutPanel7"
        Me.gmpBlank.Controls.Add(Me.TableLayoutPanel7)
        Me.cglCtlUniqueness.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglCtlUniqueness.Name = "cglCtlUniqueness"
        Me.gmpControlUniqueness.Controls.Add(Me.cglCtlUniqueness)
        Me.SetAnyCastSNTP_Button.Text = "Anycast"
        Me.SetAnyCastSNTP_Button.Name = "SetAnyCastSNTP_Button"
        Me.TableLayoutPanel28.Controls.Add(Me.SetAnyCastSNTP_Button, 2, 1)
        Me.gmpSNTP_Summary.Name = "gmpSNTP_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpSNTP_Summary)
        Me.cglSNTP_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglSNTP_Summary.Name = "cglSNTP_Summary"
        Me.gmpSNTP_Summary.Controls.Add(Me.cglSNTP_Summary)
        Me.txtSupportedModels.Multiline = True
        Me.txtSupportedModels.Height = 60
        Me.txtSupportedModels.Name = "txtSupportedModels"
        Me.txtSupportedModels.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel4.Controls.Add(Me.txtSupportedModels, 1, 1)
        Me.tlpSNTP_Summary.AutoSize = False
        Me.tlpSNTP_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSNTP_Summary.Name = "tlpSNTP_Summary"
        Me.cglSNTP_Summary.Controls.Add(Me.tlpSNTP_Summary)
        Me.lvSNTPSummary.Name = "lvSNTPSummary"
        Me.lvSNTPSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpSNTP_Summary.Controls.Add(Me.lvSNTPSummary, 0, 0)
        Me.gmpGOOSEPublish_Summary.Name = "gmpGOOSEPublish_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpGOOSEPublish_Summary)
        Me.TableLayoutPanel11.AutoSize = True
        Me.TableLayoutPanel11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel11.Name = "TableLayoutPanel11"
        Me.gmpBlank.Controls.Add(Me.TableLayoutPanel11)
        Me.ListView1.Name = "ListView1"
        Me.TableLayoutPanel11.Controls.Add(Me.ListView1)
        Me.cglGOOSEPub_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglGOOSEPub_Summary.Name = "cglGOOSEPub_Summary"
        Me.gmpGOOSEPublish_Summary.Controls.Add(Me.cglGOOSEPub_Summary)
        Me.TableLayoutPanel13.AutoSize = False
        Me.TableLayoutPanel13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel13.Name = "TableLayoutPanel13"
        Me.cglGOOSEPub_Summary.Controls.Add(Me.TableLayoutPanel13)
        Me.lvGOOSEPubSummary.Name = "lvGOOSEPubSummary"
        Me.lvGOOSEPubSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel13.Controls.Add(Me.lvGOOSEPubSummary, 0, 0)
        Me.gmpGOOSESubscribe_Summary.Name = "gmpGOOSESubscribe_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpGOOSESubscribe_Summary)
        Me.cglGOOSESub_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglGOOSESub_Summary.Name = "cglGOOSESub_Summary"
        Me.gmpGOOSESubscribe_Summary.Controls.Add(Me.cglGOOSESub_Summary)
        Me.TableLayoutPanel19.AutoSize = False
        Me.TableLayoutPanel19.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel19.Name = "TableLayoutPanel19"
        Me.cglGOOSESub_Summary.Controls.Add(Me.TableLayoutPanel19)
        Me.lvGOOSESubSummary.Name = "lvGOOSESubSummary"
        Me.lvGOOSESubSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel19.Controls.Add(Me.lvGOOSESubSummary, 0, 0)
        Me.gmpRCB_Summary.Name = "gmpRCB_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpRCB_Summary)
        Me.cglRCB_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglRCB_Summary.Name = "cglRCB_Summary"
        Me.gmpRCB_Summary.Controls.Add(Me.cglRCB_Summary)
        Me.TableLayoutPanel20.AutoSize = False
        Me.TableLayoutPanel20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel20.Name = "TableLayoutPanel20"
        Me.cglRCB_Summary.Controls.Add(Me.TableLayoutPanel20)
        Me.lvRCBSummary.Name = "lvRCBSummary"
        Me.lvRCBSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel20.Controls.Add(Me.lvRCBSummary, 0, 0)
        Me.gmpControlObj_Summary.Name = "gmpControlObj_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpControlObj_Summary)
        Me.cglCtlObj_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglCtlObj_Summary.Name = "cglCtlObj_Summary"
        Me.gmpControlObj_Summary.Controls.Add(Me.cglCtlObj_Summary)
        Me.TableLayoutPanel21.AutoSize = False
        Me.TableLayoutPanel21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel21.Name = "TableLayoutPanel21"
        Me.cglCtlObj_Summary.Controls.Add(Me.TableLayoutPanel21)
        Me.lvControlObjSummary.Name = "lvControlObjSummary"
        Me.lvControlObjSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel21.Controls.Add(Me.lvControlObjSummary, 0, 0)
        Me.gmpCtlOrdRun_Summary.Name = "gmpCtlOrdRun_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpCtlOrdRun_Summary)
        Me.cglCtlOrdRun_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglCtlOrdRun_Summary.Name = "cglCtlOrdRun_Summary"
        Me.gmpCtlOrdRun_Summary.Controls.Add(Me.cglCtlOrdRun_Summary)
        Me.TableLayoutPanel22.AutoSize = False
        Me.TableLayoutPanel22.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel22.Name = "TableLayoutPanel22"
        Me.cglCtlOrdRun_Summary.Controls.Add(Me.TableLayoutPanel22)
        Me.lvCtlOrdRunSummary.Name = "lvCtlOrdRunSummary"
        Me.lvCtlOrdRunSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel22.Controls.Add(Me.lvCtlOrdRunSummary, 0, 0)
        Me.GCollapsableGroupBox18.CaptionText = "G collapsable group box 18"
        Me.GCollapsableGroupBox18.Name = "GCollapsableGroupBox18"
        Me.GCollapsableGroupBoxList10.Controls.Add(Me.GCollapsableGroupBox18)
        Me.cmbControlOrdRun_Def_value.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbControlOrdRun_Def_value.Name = "cmbControlOrdRun_Def_value"
        Me.cmbControlOrdRun_Def_value.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel15.Controls.Add(Me.cmbControlOrdRun_Def_value, 1, 5)
        Me.TableLayoutPanel15.SetColumnSpan(Me.cmbControlOrdRun_Def_value, 3)
        Me.Label3.AutoSize = True
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Default value"
        Me.TableLayoutPanel15.Controls.Add(Me.Label3, 0, 5)
        Me.AddDataset_Button.Text = "Add"
        Me.AddDataset_Button.Name = "AddDataset_Button"
        Me.TableLayoutPanel24.Controls.Add(Me.AddDataset_Button, 0, 0)
        Me.DeleteDataset_Button.Text = "Delete"
        Me.DeleteDataset_Button.Name = "DeleteDataset_Button"
        Me.TableLayoutPanel24.Controls.Add(Me.DeleteDataset_Button, 1, 0)
        Me.DeleteAllDatasets_Button.Text = "Delete all"
        Me.DeleteAllDatasets_Button.Name = "DeleteAllDatasets_Button"
        Me.TableLayoutPanel24.Controls.Add(Me.DeleteAllDatasets_Button, 2, 0)
        Me.cmbSNTP_Name.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSNTP_Name.Name = "cmbSNTP_Name"
        Me.cmbSNTP_Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel28.Controls.Add(Me.cmbSNTP_Name, 1, 0)
        Me.TableLayoutPanel28.SetColumnSpan(Me.cmbSNTP_Name, 2)
        Me.lblSNTPName.Text = "Time server"
        Me.lblSNTPName.AutoSize = True
        Me.lblSNTPName.Name = "lblSNTPName"
        Me.TableLayoutPanel28.Controls.Add(Me.lblSNTPName, 0, 0)
        Me.gmpConfDA.Name = "gmpConfDA"
        Me._PanelManager.ManagedPanels.Add(Me.gmpConfDA)
        Me.cglConfDA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglConfDA.Name = "cglConfDA"
        Me.gmpConfDA.Controls.Add(Me.cglConfDA)
        Me.GCollapsableGroupBox7.CaptionText = "G collapsable group box 7"
        Me.GCollapsableGroupBox7.Name = "GCollapsableGroupBox7"
        Me.cglConfDA.Controls.Add(Me.GCollapsableGroupBox7)
        Me.gtlpConfDA.AutoSize = True
        Me.gtlpConfDA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gtlpConfDA.Name = "gtlpConfDA"
        Me.GCollapsableGroupBox7.Controls.Add(Me.gtlpConfDA)
        Me.Label4.AutoSize = True
        Me.Label4.Name = "Label4"
        Me.gtlpConfDA.Controls.Add(Me.Label4)
        Me.Label17.AutoSize = True
        Me.Label17.Name = "Label17"
        Me.gtlpConfDA.Controls.Add(Me.Label17)
        Me.txtConfDA_DataType.Name = "txtConfDA_DataType"
        Me.gtlpConfDA.Controls.Add(Me.txtConfDA_DataType)
        Me.gmpConfDA_Summary.Name = "gmpConfDA_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpConfDA_Summary)
        Me.cglConfDA_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglConfDA_Summary.Name = "cglConfDA_Summary"
        Me.gmpConfDA_Summary.Controls.Add(Me.cglConfDA_Summary)
        Me.GTLP1.AutoSize = False
        Me.GTLP1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP1.Name = "GTLP1"
        Me.cglConfDA_Summary.Controls.Add(Me.GTLP1)
        Me.lvConfDA_Summary.Name = "lvConfDA_Summary"
        Me.lvConfDA_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP1.Controls.Add(Me.lvConfDA_Summary, 0, 0)
        Me.gmpControl_Summary.Name = "gmpControl_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpControl_Summary)
        Me.cglControlSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglControlSummary.Name = "cglControlSummary"
        Me.gmpControl_Summary.Controls.Add(Me.cglControlSummary)
        Me.gtlpCtlSummary.AutoSize = False
        Me.gtlpCtlSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gtlpCtlSummary.Name = "gtlpCtlSummary"
        Me.cglControlSummary.Controls.Add(Me.gtlpCtlSummary)
        Me.lvCtlSummary_Objs.Name = "lvCtlSummary_Objs"
        Me.lvCtlSummary_Objs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gtlpCtlSummary.Controls.Add(Me.lvCtlSummary_Objs, 0, 0)
        Me.lvCtlSummary_OrdRun.Name = "lvCtlSummary_OrdRun"
        Me.lvCtlSummary_OrdRun.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gtlpCtlSummary.Controls.Add(Me.lvCtlSummary_OrdRun, 0, 1)
        Me.gmpSNTP_General.Name = "gmpSNTP_General"
        Me._PanelManager.ManagedPanels.Add(Me.gmpSNTP_General)
        Me.cglSNTP_General.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglSNTP_General.Name = "cglSNTP_General"
        Me.gmpSNTP_General.Controls.Add(Me.cglSNTP_General)
        Me.cgBoxSNTP_GenCfg.CaptionText = "General"
        Me.cgBoxSNTP_GenCfg.Name = "cgBoxSNTP_GenCfg"
        Me.cgBoxSNTP_GenCfg.Location = New System.Drawing.Point(20, 10)
        Me.cgBoxSNTP_GenCfg.Height = 100
        Me.cglSNTP_General.Controls.Add(Me.cgBoxSNTP_GenCfg)
        Me.TableLayoutPanel17.AutoSize = True
        Me.TableLayoutPanel17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel17.Name = "TableLayoutPanel17"
        Me.cgBoxSNTP_GenCfg.Controls.Add(Me.TableLayoutPanel17)
        Me.cmbSNTP_Stratum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSNTP_Stratum.Name = "cmbSNTP_Stratum"
        Me.cmbSNTP_Stratum.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel17.Controls.Add(Me.cmbSNTP_Stratum, 1, 0)
        Me.lblSNTPPollRate.Text = "Poll rate"
        Me.lblSNTPPollRate.AutoSize = True
        Me.lblSNTPPollRate.Name = "lblSNTPPollRate"
        Me.TableLayoutPanel17.Controls.Add(Me.lblSNTPPollRate, 0, 1)
        Me.Label32.AutoSize = True
        Me.Label32.Name = "Label32"
        Me.Label32.Text = "Accepted stratum"
        Me.TableLayoutPanel17.Controls.Add(Me.Label32, 0, 0)
        Me.lblSNTP_IsClkSrc.Text = "Time server for other devices"
        Me.lblSNTP_IsClkSrc.AutoSize = True
        Me.lblSNTP_IsClkSrc.Name = "lblSNTP_IsClkSrc"
        Me.GTLP2.Controls.Add(Me.lblSNTP_IsClkSrc, 0, 0)
        Me.chkSNTP_IsClockSrc.Text = ""
        Me.chkSNTP_IsClockSrc.AutoSize = True
        Me.chkSNTP_IsClockSrc.Name = "chkSNTP_IsClockSrc"
        Me.GTLP2.Controls.Add(Me.chkSNTP_IsClockSrc, 1, 0)
        Me.cgbSNTPServerOp.CaptionText = "Time server operation"
        Me.cgbSNTPServerOp.Name = "cgbSNTPServerOp"
        Me.cgbSNTPServerOp.Location = New System.Drawing.Point(20, 120)
        Me.cgbSNTPServerOp.Height = 75
        Me.cglSNTP_General.Controls.Add(Me.cgbSNTPServerOp)
        Me.GTLP2.AutoSize = True
        Me.GTLP2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP2.Name = "GTLP2"
        Me.cgbSNTPServerOp.Controls.Add(Me.GTLP2)
        Me.Label21.AutoSize = True
        Me.Label21.Name = "Label21"
        Me.gmpBlank.Controls.Add(Me.Label21)
        Me.btnClearGOOSEPub.Text = "Clear"
        Me.btnClearGOOSEPub.Name = "btnClearGOOSEPub"
        Me.TableLayoutPanel26.Controls.Add(Me.btnClearGOOSEPub, 1, 8)
        Me.TableLayoutPanel6.AutoSize = True
        Me.TableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel6.Name = "TableLayoutPanel6"
        Me.cTableLayoutPanel.Controls.Add(Me.TableLayoutPanel6, 0, 3)
        Me.TableLayoutPanel16.AutoSize = True
        Me.TableLayoutPanel16.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel16.Name = "TableLayoutPanel16"
        Me.gmpBlank.Controls.Add(Me.TableLayoutPanel16)
        Me.Label34.Text = "Access point"
        Me.Label34.AutoSize = True
        Me.Label34.Name = "Label34"
        Me.cTableLayoutPanel.Controls.Add(Me.Label34, 0, 1)
        Me.txtEthernetAPName.Name = "txtEthernetAPName"
        Me.cTableLayoutPanel.Controls.Add(Me.txtEthernetAPName, 1, 1)
        Me.txtEthernetSubNetwork2.Name = "txtEthernetSubNetwork2"
        Me.cTableLayoutPanel.Controls.Add(Me.txtEthernetSubNetwork2, 1, 2)
        Me.lblSubNwk2.Text = "Sub nwk 2"
        Me.lblSubNwk2.AutoSize = True
        Me.lblSubNwk2.Name = "lblSubNwk2"
        Me.cTableLayoutPanel.Controls.Add(Me.lblSubNwk2, 0, 2)
        Me.pnlEthernet2.AutoSize = True
        Me.pnlEthernet2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEthernet2.Name = "pnlEthernet2"
        Me.TableLayoutPanel6.Controls.Add(Me.pnlEthernet2, 3, 3)
        Me.pnlEthernet2VLANs.AutoSize = True
        Me.pnlEthernet2VLANs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEthernet2VLANs.Name = "pnlEthernet2VLANs"
        Me.TableLayoutPanel6.Controls.Add(Me.pnlEthernet2VLANs, 4, 3)
        Me.pnlEthernet2VLANsNames.AutoSize = True
        Me.pnlEthernet2VLANsNames.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEthernet2VLANsNames.Name = "pnlEthernet2VLANsNames"
        Me.TableLayoutPanel6.Controls.Add(Me.pnlEthernet2VLANsNames, 4, 2)
        Me.pnlVLANsEthernet2.AutoSize = True
        Me.pnlVLANsEthernet2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlVLANsEthernet2.Name = "pnlVLANsEthernet2"
        Me.TableLayoutPanel6.Controls.Add(Me.pnlVLANsEthernet2, 3, 0)
        Me.lblEthernet2.Text = "Ethernet 2"
        Me.lblEthernet2.AutoSize = True
        Me.lblEthernet2.Name = "lblEthernet2"
        Me.pnlVLANsEthernet2.Controls.Add(Me.lblEthernet2)
        Me.pnlEthernet.AutoSize = True
        Me.pnlEthernet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEthernet.Name = "pnlEthernet"
        Me.TableLayoutPanel6.Controls.Add(Me.pnlEthernet, 1, 3)
        Me.pnlEthernetVLANs.AutoSize = True
        Me.pnlEthernetVLANs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEthernetVLANs.Name = "pnlEthernetVLANs"
        Me.TableLayoutPanel6.Controls.Add(Me.pnlEthernetVLANs, 2, 3)
        Me.pnlEthernetVLANsNames.AutoSize = True
        Me.pnlEthernetVLANsNames.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlEthernetVLANsNames.Name = "pnlEthernetVLANsNames"
        Me.TableLayoutPanel6.Controls.Add(Me.pnlEthernetVLANsNames, 2, 2)
        Me.pnlVLANsEthernet.AutoSize = True
        Me.pnlVLANsEthernet.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlVLANsEthernet.Name = "pnlVLANsEthernet"
        Me.TableLayoutPanel6.Controls.Add(Me.pnlVLANsEthernet, 1, 0)
        Me.lblEthernet.Text = "Ethernet"
        Me.lblEthernet.AutoSize = True
        Me.lblEthernet.Name = "lblEthernet"
        Me.pnlVLANsEthernet.Controls.Add(Me.lblEthernet)
        Me.pnlPubInterface.AutoSize = True
        Me.pnlPubInterface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPubInterface.Name = "pnlPubInterface"
        Me.gmpBlank.Controls.Add(Me.pnlPubInterface)
        Me.pnlOldPubInterface1.AutoSize = True
        Me.pnlOldPubInterface1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlOldPubInterface1.Name = "pnlOldPubInterface1"
        Me.gmpBlank.Controls.Add(Me.pnlOldPubInterface1)
        Me.pnlOldPubInterface2.AutoSize = True
        Me.pnlOldPubInterface2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlOldPubInterface2.Name = "pnlOldPubInterface2"
        Me.gmpBlank.Controls.Add(Me.pnlOldPubInterface2)
        Me.pnlLabelsOldPubInterface.AutoSize = True
        Me.pnlLabelsOldPubInterface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlLabelsOldPubInterface.Name = "pnlLabelsOldPubInterface"
        Me.gmpBlank.Controls.Add(Me.pnlLabelsOldPubInterface)
        Me.lblPubInterfaceEnb.Text = "Publish on"
        Me.lblPubInterfaceEnb.AutoSize = True
        Me.lblPubInterfaceEnb.Name = "lblPubInterfaceEnb"
        ' the interface choice shows for a rejuvenated IED only (RejuvBasedInitControls)
        Me.lblPubInterfaceEnb.Visible = False
        Me.TableLayoutPanel25.Controls.Add(Me.lblPubInterfaceEnb, 0, 0)
        Me.cmbPubInterfaceEnbInterface.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPubInterfaceEnbInterface.Name = "cmbPubInterfaceEnbInterface"
        Me.cmbPubInterfaceEnbInterface.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbPubInterfaceEnbInterface.Visible = False
        Me.TableLayoutPanel25.Controls.Add(Me.cmbPubInterfaceEnbInterface, 1, 0)
        Me.TableLayoutPanel25.AutoSize = True
        Me.TableLayoutPanel25.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel25.Name = "TableLayoutPanel25"
        Me.cgBoxPublish_Net_params.Controls.Add(Me.TableLayoutPanel25)
        Me.tlp_BoxPublish_Old_Net_params.AutoSize = True
        Me.tlp_BoxPublish_Old_Net_params.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_BoxPublish_Old_Net_params.Name = "tlp_BoxPublish_Old_Net_params"
        Me.cgBoxPublish_Old_Net_params.Controls.Add(Me.tlp_BoxPublish_Old_Net_params)
        Me.gmpAnalogGOOSE.Name = "gmpAnalogGOOSE"
        Me._PanelManager.ManagedPanels.Add(Me.gmpAnalogGOOSE)
        Me.cglAnalogGoose.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglAnalogGoose.Name = "cglAnalogGoose"
        Me.gmpAnalogGOOSE.Controls.Add(Me.cglAnalogGoose)
        Me.GCollapsableGroupBox22.CaptionText = "Units"
        Me.GCollapsableGroupBox22.Name = "GCollapsableGroupBox22"
        Me.GCollapsableGroupBox22.Location = New System.Drawing.Point(20, 320)
        Me.GCollapsableGroupBox22.Height = 100
        Me.cglAnalogGoose.Controls.Add(Me.GCollapsableGroupBox22)
        Me.cmbAnIpMultiplier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAnIpMultiplier.Name = "cmbAnIpMultiplier"
        Me.cmbAnIpMultiplier.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel27.Controls.Add(Me.cmbAnIpMultiplier, 1, 0)
        Me.Label35.AutoSize = True
        Me.Label35.Name = "Label35"
        Me.Label35.Text = "Multiplier"
        Me.TableLayoutPanel27.Controls.Add(Me.Label35, 0, 0)
        Me.GCollapsableGroupBox23.CaptionText = "Source"
        Me.GCollapsableGroupBox23.Name = "GCollapsableGroupBox23"
        Me.GCollapsableGroupBox23.Location = New System.Drawing.Point(20, 10)
        Me.GCollapsableGroupBox23.Height = 190
        Me.cglAnalogGoose.Controls.Add(Me.GCollapsableGroupBox23)
        Me.GTLP9.AutoSize = True
        Me.GTLP9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP9.Name = "GTLP9"
        Me.GCollapsableGroupBox23.Controls.Add(Me.GTLP9)
        Me.txtAnIpSrcPath.Name = "txtAnIpSrcPath"
        Me.txtAnIpSrcPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP9.Controls.Add(Me.txtAnIpSrcPath, 1, 0)
        Me.GTLP9.SetColumnSpan(Me.txtAnIpSrcPath, 3)
        Me.txtAnIpGosID.Name = "txtAnIpGosID"
        Me.txtAnIpGosID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP9.Controls.Add(Me.txtAnIpGosID, 1, 1)
        Me.GTLP9.SetColumnSpan(Me.txtAnIpGosID, 3)
        Me.Label52.AutoSize = True
        Me.Label52.Name = "Label52"
        Me.Label52.Text = "Source"
        Me.GTLP9.Controls.Add(Me.Label52, 0, 0)
        Me.numAnIpConfRev.Maximum = 4294967295D
        Me.numAnIpConfRev.Name = "numAnIpConfRev"
        Me.GTLP9.Controls.Add(Me.numAnIpConfRev, 1, 3)
        Me.Label53.AutoSize = True
        Me.Label53.Name = "Label53"
        Me.Label53.Text = "GoID"
        Me.GTLP9.Controls.Add(Me.Label53, 0, 1)
        Me.Label54.AutoSize = True
        Me.Label54.Name = "Label54"
        Me.Label54.Text = "Dataset"
        Me.GTLP9.Controls.Add(Me.Label54, 0, 2)
        Me.txtAnIpDSRef.Name = "txtAnIpDSRef"
        Me.txtAnIpDSRef.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP9.Controls.Add(Me.txtAnIpDSRef, 1, 2)
        Me.GTLP9.SetColumnSpan(Me.txtAnIpDSRef, 3)
        Me.Label55.AutoSize = True
        Me.Label55.Name = "Label55"
        Me.Label55.Text = "Configuration revision"
        Me.GTLP9.Controls.Add(Me.Label55, 0, 3)
        Me.btnAnIpQuickPick.Text = "..."
        Me.btnAnIpQuickPick.Name = "btnAnIpQuickPick"
        Me.GTLP9.Controls.Add(Me.btnAnIpQuickPick, 4, 0)
        Me.lblAnIpDataIdx.Text = "Data obj / elm index"
        Me.lblAnIpDataIdx.AutoSize = True
        Me.lblAnIpDataIdx.Name = "lblAnIpDataIdx"
        Me.GTLP9.Controls.Add(Me.lblAnIpDataIdx, 0, 4)
        Me.GCollapsableGroupBox24.CaptionText = "Network parameters"
        Me.GCollapsableGroupBox24.Name = "GCollapsableGroupBox24"
        Me.GCollapsableGroupBox24.Location = New System.Drawing.Point(20, 210)
        Me.GCollapsableGroupBox24.Height = 100
        Me.cglAnalogGoose.Controls.Add(Me.GCollapsableGroupBox24)
        Me.GTLP10.AutoSize = True
        Me.GTLP10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP10.Name = "GTLP10"
        Me.GCollapsableGroupBox24.Controls.Add(Me.GTLP10)
        Me.macAnIpMACAddr.Name = "macAnIpMACAddr"
        Me.macAnIpMACAddr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP10.Controls.Add(Me.macAnIpMACAddr, 1, 0)
        Me.Label57.AutoSize = True
        Me.Label57.Name = "Label57"
        Me.Label57.Text = "MAC address"
        Me.GTLP10.Controls.Add(Me.Label57, 0, 0)
        Me.Label58.AutoSize = True
        Me.Label58.Name = "Label58"
        Me.Label58.Text = "App ID"
        Me.GTLP10.Controls.Add(Me.Label58, 0, 1)
        Me.Label59.AutoSize = True
        Me.Label59.Name = "Label59"
        Me.Label59.Text = "SI unit"
        Me.TableLayoutPanel27.Controls.Add(Me.Label59, 0, 1)
        Me.cmbAnIpSIUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbAnIpSIUnit.Name = "cmbAnIpSIUnit"
        Me.cmbAnIpSIUnit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel27.Controls.Add(Me.cmbAnIpSIUnit, 1, 1)
        Me.TableLayoutPanel26.AutoSize = True
        Me.TableLayoutPanel26.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel26.Name = "TableLayoutPanel26"
        Me.GCBTableLayoutPanel.Controls.Add(Me.TableLayoutPanel26)
        Me.lblPublishGName.Text = "GCB name"
        Me.lblPublishGName.AutoSize = True
        Me.lblPublishGName.Name = "lblPublishGName"
        Me.TableLayoutPanel26.Controls.Add(Me.lblPublishGName, 0, 0)
        Me.txtPublishGName.Name = "txtPublishGName"
        Me.txtPublishGName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel26.Controls.Add(Me.txtPublishGName, 1, 0)
        Me.TableLayoutPanel26.SetColumnSpan(Me.txtPublishGName, 2)
        Me.numEthernetDBLockTimeout.Maximum = 4294967295D
        Me.numEthernetDBLockTimeout.Name = "numEthernetDBLockTimeout"
        Me.cTableLayoutPanel.Controls.Add(Me.numEthernetDBLockTimeout, 1, 6)
        Me.numEthernetTCPKeepAlive.Maximum = 4294967295D
        Me.numEthernetTCPKeepAlive.Name = "numEthernetTCPKeepAlive"
        Me.cTableLayoutPanel.Controls.Add(Me.numEthernetTCPKeepAlive, 1, 7)
        Me.numExtRefTargetValue.Maximum = 4294967295D
        Me.numExtRefTargetValue.Name = "numExtRefTargetValue"
        Me.TableLayoutPanel3.Controls.Add(Me.numExtRefTargetValue, 1, 1)
        Me.numExtRefDataIndex.Maximum = 4294967295D
        Me.numExtRefDataIndex.Name = "numExtRefDataIndex"
        Me.TableLayoutPanel10.Controls.Add(Me.numExtRefDataIndex, 1, 5)
        Me.numExtRefAppID.Maximum = 4294967295D
        Me.numExtRefAppID.Name = "numExtRefAppID"
        Me.TableLayoutPanel18.Controls.Add(Me.numExtRefAppID, 1, 1)
        Me.numExtRefConfigRev.Maximum = 4294967295D
        Me.numExtRefConfigRev.Name = "numExtRefConfigRev"
        Me.TableLayoutPanel10.Controls.Add(Me.numExtRefConfigRev, 1, 4)
        Me.numPublishConfigRev.Maximum = 4294967295D
        Me.numPublishConfigRev.Name = "numPublishConfigRev"
        Me.TableLayoutPanel26.Controls.Add(Me.numPublishConfigRev, 1, 3)
        Me.numPublishIncrement.Maximum = 4294967295D
        Me.numPublishIncrement.Name = "numPublishIncrement"
        Me.TableLayoutPanel26.Controls.Add(Me.numPublishIncrement, 1, 6)
        Me.numPublishMaxTime.Maximum = 4294967295D
        Me.numPublishMaxTime.Name = "numPublishMaxTime"
        Me.TableLayoutPanel26.Controls.Add(Me.numPublishMaxTime, 1, 5)
        Me.numPublishMinTime.Maximum = 4294967295D
        Me.numPublishMinTime.Name = "numPublishMinTime"
        Me.TableLayoutPanel26.Controls.Add(Me.numPublishMinTime, 1, 4)
        Me.NumericUpDown1.Maximum = 4294967295D
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.gmpBlank.Controls.Add(Me.NumericUpDown1)
        Me.NumericUpDown2.Maximum = 4294967295D
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.gmpBlank.Controls.Add(Me.NumericUpDown2)
        Me.NumericUpDown3.Maximum = 4294967295D
        Me.NumericUpDown3.Name = "NumericUpDown3"
        Me.gmpBlank.Controls.Add(Me.NumericUpDown3)
        Me.numControl_sboTimeout.Maximum = 4294967295D
        Me.numControl_sboTimeout.Name = "numControl_sboTimeout"
        Me.TableLayoutPanel14.Controls.Add(Me.numControl_sboTimeout, 1, 1)
        Me.numControls_DataIndex.Maximum = 4294967295D
        Me.numControls_DataIndex.Name = "numControls_DataIndex"
        Me.TableLayoutPanel15.Controls.Add(Me.numControls_DataIndex, 1, 4)
        Me.numControls_AppID.Maximum = 4294967295D
        Me.numControls_AppID.Name = "numControls_AppID"
        Me.TableLayoutPanel5.Controls.Add(Me.numControls_AppID, 1, 1)
        Me.numExtRefQualObjIdx.Maximum = 4294967295D
        Me.numExtRefQualObjIdx.Name = "numExtRefQualObjIdx"
        Me.TableLayoutPanel10.Controls.Add(Me.numExtRefQualObjIdx, 1, 6)
        Me.numSNTPPollRate.Maximum = 4294967295D
        Me.numSNTPPollRate.Name = "numSNTPPollRate"
        Me.TableLayoutPanel17.Controls.Add(Me.numSNTPPollRate, 1, 1)
        Me.numMeas_Deadband.Minimum = -1000000000D
        Me.numMeas_Deadband.Maximum = 1000000000D
        Me.numMeas_Deadband.DecimalPlaces = 3
        Me.numMeas_Deadband.Name = "numMeas_Deadband"
        Me.GTLP6.Controls.Add(Me.numMeas_Deadband, 1, 0)
        Me.lblMissing_Deadband.Text = "Deadband"
        Me.lblMissing_Deadband.AutoSize = True
        Me.lblMissing_Deadband.Name = "lblMissing_Deadband"
        Me.GTLP6.Controls.Add(Me.lblMissing_Deadband, 0, 0)
        Me.numAnIpDataIdx.Maximum = 4294967295D
        Me.numAnIpDataIdx.Name = "numAnIpDataIdx"
        Me.GTLP9.Controls.Add(Me.numAnIpDataIdx, 1, 4)
        Me.numAnIpAppID.Maximum = 4294967295D
        Me.numAnIpAppID.Name = "numAnIpAppID"
        Me.GTLP10.Controls.Add(Me.numAnIpAppID, 1, 1)
        Me.numExtRefQualElmIdx.Maximum = 4294967295D
        Me.numExtRefQualElmIdx.Name = "numExtRefQualElmIdx"
        Me.TableLayoutPanel10.Controls.Add(Me.numExtRefQualElmIdx, 2, 6)
        Me.numExtRefElmIndex.Maximum = 4294967295D
        Me.numExtRefElmIndex.Name = "numExtRefElmIndex"
        Me.TableLayoutPanel10.Controls.Add(Me.numExtRefElmIndex, 2, 5)
        Me.numAnIpElmIdx.Maximum = 4294967295D
        Me.numAnIpElmIdx.Name = "numAnIpElmIdx"
        Me.GTLP9.Controls.Add(Me.numAnIpElmIdx, 2, 4)
        Me.numCtrlElmIndex.Maximum = 4294967295D
        Me.numCtrlElmIndex.Name = "numCtrlElmIndex"
        Me.TableLayoutPanel15.Controls.Add(Me.numCtrlElmIndex, 2, 4)
        Me.ethInterface1Control.Name = "ethInterface1Control"
        Me.pnlEthernet.Controls.Add(Me.ethInterface1Control)
        Me.TableLayoutPanel10.AutoSize = True
        Me.TableLayoutPanel10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Name = "TableLayoutPanel10"
        Me.cgBoxExtRefSrcParams.Controls.Add(Me.TableLayoutPanel10)
        Me.TableLayoutPanel3.AutoSize = True
        Me.TableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.GCollapsableGroupBox16.Controls.Add(Me.TableLayoutPanel3)
        Me.TableLayoutPanel23.AutoSize = True
        Me.TableLayoutPanel23.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel23.Name = "TableLayoutPanel23"
        Me.TableLayoutPanel3.Controls.Add(Me.TableLayoutPanel23, 1, 4)
        Me.TableLayoutPanel3.SetColumnSpan(Me.TableLayoutPanel23, 2)
        Me.gmpGOOSESubCombined_Summary.Name = "gmpGOOSESubCombined_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpGOOSESubCombined_Summary)
        Me.gtlpGOOSESubCombinedSummary.AutoSize = False
        Me.gtlpGOOSESubCombinedSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gtlpGOOSESubCombinedSummary.Name = "gtlpGOOSESubCombinedSummary"
        Me.cglGOOSESubCombined_Summary.Controls.Add(Me.gtlpGOOSESubCombinedSummary)
        Me.lvGOOSESubCmb_UnMapped.Name = "lvGOOSESubCmb_UnMapped"
        Me.lvGOOSESubCmb_UnMapped.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gtlpGOOSESubCombinedSummary.Controls.Add(Me.lvGOOSESubCmb_UnMapped, 0, 1)
        Me.lvGOOSESubCmb_Mapped.Name = "lvGOOSESubCmb_Mapped"
        Me.lvGOOSESubCmb_Mapped.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gtlpGOOSESubCombinedSummary.Controls.Add(Me.lvGOOSESubCmb_Mapped, 0, 0)
        Me.cglGOOSESubCombined_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglGOOSESubCombined_Summary.Name = "cglGOOSESubCombined_Summary"
        Me.gmpGOOSESubCombined_Summary.Controls.Add(Me.cglGOOSESubCombined_Summary)
        Me.gmpGOOSESub_Unmapped.Name = "gmpGOOSESub_Unmapped"
        Me._PanelManager.ManagedPanels.Add(Me.gmpGOOSESub_Unmapped)
        Me.cglGOOSESub_Unmapped.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglGOOSESub_Unmapped.Name = "cglGOOSESub_Unmapped"
        Me.gmpGOOSESub_Unmapped.Controls.Add(Me.cglGOOSESub_Unmapped)
        Me.GCollapsableGroupBox11.CaptionText = "Assignment"
        Me.GCollapsableGroupBox11.Name = "GCollapsableGroupBox11"
        Me.GCollapsableGroupBox11.Location = New System.Drawing.Point(20, 10)
        Me.GCollapsableGroupBox11.Height = 100
        Me.cglGOOSESub_Unmapped.Controls.Add(Me.GCollapsableGroupBox11)
        Me.GTLP3.AutoSize = True
        Me.GTLP3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP3.Name = "GTLP3"
        Me.GCollapsableGroupBox11.Controls.Add(Me.GTLP3)
        Me.Label38.AutoSize = True
        Me.Label38.Name = "Label38"
        Me.Label38.Text = "Input"
        Me.GTLP3.Controls.Add(Me.Label38, 0, 1)
        Me.Label36.AutoSize = True
        Me.Label36.Name = "Label36"
        Me.Label36.Text = "Logical device"
        Me.GTLP3.Controls.Add(Me.Label36, 0, 0)
        Me.txtGSEUnmapped_LD.Name = "txtGSEUnmapped_LD"
        Me.txtGSEUnmapped_LD.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP3.Controls.Add(Me.txtGSEUnmapped_LD, 1, 0)
        Me.cmbGSEUnmapped_assignment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGSEUnmapped_assignment.Name = "cmbGSEUnmapped_assignment"
        Me.cmbGSEUnmapped_assignment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP3.Controls.Add(Me.cmbGSEUnmapped_assignment, 1, 1)
        Me.cmdGSEUnmapped_Assign.Text = "Assign"
        Me.cmdGSEUnmapped_Assign.Name = "cmdGSEUnmapped_Assign"
        Me.GTLP3.Controls.Add(Me.cmdGSEUnmapped_Assign, 2, 1)
        Me.ExtRef_UnmapButton.Text = "Unmap"
        Me.ExtRef_UnmapButton.Name = "ExtRef_UnmapButton"
        Me.TableLayoutPanel10.Controls.Add(Me.ExtRef_UnmapButton, 1, 7)
        Me.gmpMeas.Name = "gmpMeas"
        Me._PanelManager.ManagedPanels.Add(Me.gmpMeas)
        Me.cglMeas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglMeas.Name = "cglMeas"
        Me.gmpMeas.Controls.Add(Me.cglMeas)
        Me.GCollapsableGroupBox19.CaptionText = "G collapsable group box 19"
        Me.GCollapsableGroupBox19.Name = "GCollapsableGroupBox19"
        Me.cglMeas.Controls.Add(Me.GCollapsableGroupBox19)
        Me.GTLP5.AutoSize = True
        Me.GTLP5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP5.Name = "GTLP5"
        Me.GCollapsableGroupBox19.Controls.Add(Me.GTLP5)
        Me.cmbMeas_Multiplier.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMeas_Multiplier.Name = "cmbMeas_Multiplier"
        Me.GTLP5.Controls.Add(Me.cmbMeas_Multiplier)
        Me.Label39.AutoSize = True
        Me.Label39.Name = "Label39"
        Me.GTLP5.Controls.Add(Me.Label39)
        Me.GCollapsableGroupBox12.CaptionText = "G collapsable group box 12"
        Me.GCollapsableGroupBox12.Name = "GCollapsableGroupBox12"
        Me.cglMeas.Controls.Add(Me.GCollapsableGroupBox12)
        Me.GTLP4.AutoSize = True
        Me.GTLP4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP4.Name = "GTLP4"
        Me.GCollapsableGroupBox12.Controls.Add(Me.GTLP4)
        Me.Label29.AutoSize = True
        Me.Label29.Name = "Label29"
        Me.GTLP4.Controls.Add(Me.Label29)
        Me.Label40.AutoSize = True
        Me.Label40.Name = "Label40"
        Me.GTLP4.Controls.Add(Me.Label40)
        Me.Label37.AutoSize = True
        Me.Label37.Name = "Label37"
        Me.GTLP4.Controls.Add(Me.Label37)
        Me.Label41.AutoSize = True
        Me.Label41.Name = "Label41"
        Me.GTLP4.Controls.Add(Me.Label41)
        Me.numMeas_max.Minimum = -1000000000D
        Me.numMeas_max.Maximum = 1000000000D
        Me.numMeas_max.DecimalPlaces = 3
        Me.numMeas_max.Name = "numMeas_max"
        Me.GTLP4.Controls.Add(Me.numMeas_max)
        Me.numMeas_min.Minimum = -1000000000D
        Me.numMeas_min.Maximum = 1000000000D
        Me.numMeas_min.DecimalPlaces = 3
        Me.numMeas_min.Name = "numMeas_min"
        Me.GTLP4.Controls.Add(Me.numMeas_min)
        Me.GCollapsableGroupBox20.CaptionText = "Deadband"
        Me.GCollapsableGroupBox20.Name = "GCollapsableGroupBox20"
        Me.cglMeas.Controls.Add(Me.GCollapsableGroupBox20)
        Me.GTLP6.AutoSize = True
        Me.GTLP6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP6.Name = "GTLP6"
        Me.GCollapsableGroupBox20.Controls.Add(Me.GTLP6)
        Me.cmdMeas_SetDeadband.Text = "Set deadband"
        Me.cmdMeas_SetDeadband.Name = "cmdMeas_SetDeadband"
        Me.GTLP6.Controls.Add(Me.cmdMeas_SetDeadband, 2, 0)
        Me.gmpMeas_Summary.Name = "gmpMeas_Summary"
        Me._PanelManager.ManagedPanels.Add(Me.gmpMeas_Summary)
        Me.cglMeas_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglMeas_Summary.Name = "cglMeas_Summary"
        Me.gmpMeas_Summary.Controls.Add(Me.cglMeas_Summary)
        Me.GTLP7.AutoSize = False
        Me.GTLP7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP7.Name = "GTLP7"
        Me.cglMeas_Summary.Controls.Add(Me.GTLP7)
        Me.lvMeas_Summary.Name = "lvMeas_Summary"
        Me.lvMeas_Summary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GTLP7.Controls.Add(Me.lvMeas_Summary, 0, 0)
        Me.ethInterface2Control.Name = "ethInterface2Control"
        Me.pnlEthernet2.Controls.Add(Me.ethInterface2Control)
        Me.txtExtRefSrcCbName.Name = "txtExtRefSrcCbName"
        Me.txtExtRefSrcCbName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel10.Controls.Add(Me.txtExtRefSrcCbName, 1, 1)
        Me.TableLayoutPanel10.SetColumnSpan(Me.txtExtRefSrcCbName, 3)
        Me.lblExtRefSrcCbName.Text = "Source control block"
        Me.lblExtRefSrcCbName.AutoSize = True
        Me.lblExtRefSrcCbName.Name = "lblExtRefSrcCbName"
        Me.TableLayoutPanel10.Controls.Add(Me.lblExtRefSrcCbName, 0, 1)
        Me.txtControls_SrcPath.Name = "txtControls_SrcPath"
        Me.txtControls_SrcPath.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel15.Controls.Add(Me.txtControls_SrcPath, 1, 0)
        Me.TableLayoutPanel15.SetColumnSpan(Me.txtControls_SrcPath, 3)
        Me.txtUniqueID.Name = "txtUniqueID"
        Me.txtUniqueID.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Controls.Add(Me.txtUniqueID, 1, 4)
        Me.lblUniqueID.Text = "Unique ID"
        Me.lblUniqueID.AutoSize = True
        Me.lblUniqueID.Name = "lblUniqueID"
        Me.TableLayoutPanel1.Controls.Add(Me.lblUniqueID, 0, 4)
        Me.chkExtRef_AssignQuality.Text = "Quality obj / elm index"
        Me.chkExtRef_AssignQuality.AutoSize = True
        Me.chkExtRef_AssignQuality.Name = "chkExtRef_AssignQuality"
        Me.TableLayoutPanel10.Controls.Add(Me.chkExtRef_AssignQuality, 0, 6)
        Me.agpExtRefQual.Name = "agpExtRefQual"
        Me.agpExtRefQual.Dock = System.Windows.Forms.DockStyle.Fill
        Me.agpExtRefQual.Height = 24
        Me.TableLayoutPanel3.Controls.Add(Me.agpExtRefQual, 1, 5)
        Me.TableLayoutPanel3.SetColumnSpan(Me.agpExtRefQual, 2)
        Me.lblErrorText.Text = "The quality is the data object's own (q)."
        Me.lblErrorText.AutoSize = True
        Me.lblErrorText.Name = "lblErrorText"
        Me.lblErrorText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.agpExtRefQual.Controls.Add(Me.lblErrorText)
        Me.VIQual_Goose_QuickPick_button.Text = "..."
        Me.VIQual_Goose_QuickPick_button.Name = "VIQual_Goose_QuickPick_button"
        Me.TableLayoutPanel10.Controls.Add(Me.VIQual_Goose_QuickPick_button, 3, 6)
        Me.lblExtRefQualBits.Text = "Quality"
        Me.lblExtRefQualBits.AutoSize = True
        Me.lblExtRefQualBits.Name = "lblExtRefQualBits"
        Me.TableLayoutPanel3.Controls.Add(Me.lblExtRefQualBits, 0, 3)
        Me.chkExtRef_QualOpBlocked.Text = "Operator blocked"
        Me.chkExtRef_QualOpBlocked.AutoSize = True
        Me.chkExtRef_QualOpBlocked.Name = "chkExtRef_QualOpBlocked"
        Me.TableLayoutPanel23.Controls.Add(Me.chkExtRef_QualOpBlocked, 3, 0)
        Me.chkExtRef_QualTest.Text = "Test"
        Me.chkExtRef_QualTest.AutoSize = True
        Me.chkExtRef_QualTest.Name = "chkExtRef_QualTest"
        Me.TableLayoutPanel23.Controls.Add(Me.chkExtRef_QualTest, 1, 0)
        Me.chkExtRef_QualSource.Text = "Substituted"
        Me.chkExtRef_QualSource.AutoSize = True
        Me.chkExtRef_QualSource.Name = "chkExtRef_QualSource"
        Me.TableLayoutPanel23.Controls.Add(Me.chkExtRef_QualSource, 2, 0)
        Me.chkExtRef_QualInvalid.Text = "Invalid"
        Me.chkExtRef_QualInvalid.AutoSize = True
        Me.chkExtRef_QualInvalid.Name = "chkExtRef_QualInvalid"
        Me.TableLayoutPanel23.Controls.Add(Me.chkExtRef_QualInvalid, 0, 0)
        Me.ExtRef_QualDetailButton.Text = "..."
        Me.ExtRef_QualDetailButton.Name = "ExtRef_QualDetailButton"
        Me.TableLayoutPanel3.Controls.Add(Me.ExtRef_QualDetailButton, 2, 3)
        Me.agpExtRefQualDetail.Name = "agpExtRefQualDetail"
        Me.agpExtRefQualDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.agpExtRefQualDetail.Height = 24
        Me.TableLayoutPanel3.Controls.Add(Me.agpExtRefQualDetail, 1, 6)
        Me.TableLayoutPanel3.SetColumnSpan(Me.agpExtRefQualDetail, 2)
        Me.lblQualDetail.Text = "Detail quality bits are set."
        Me.lblQualDetail.AutoSize = True
        Me.lblQualDetail.Name = "lblQualDetail"
        Me.lblQualDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.agpExtRefQualDetail.Controls.Add(Me.lblQualDetail)
        Me.txtExtRefQual_BitString.Name = "txtExtRefQual_BitString"
        Me.txtExtRefQual_BitString.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel3.Controls.Add(Me.txtExtRefQual_BitString, 1, 3)
        Me.txtSCLSchemaVersion.Name = "txtSCLSchemaVersion"
        Me.txtSCLSchemaVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Controls.Add(Me.txtSCLSchemaVersion, 1, 8)
        Me.lblSCL_SchemaVersion.Text = "Schema version"
        Me.lblSCL_SchemaVersion.AutoSize = True
        Me.lblSCL_SchemaVersion.Name = "lblSCL_SchemaVersion"
        Me.TableLayoutPanel1.Controls.Add(Me.lblSCL_SchemaVersion, 0, 8)
        Me.gmpDataset.Name = "gmpDataset"
        Me._PanelManager.ManagedPanels.Add(Me.gmpDataset)
        Me.cglDataset.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cglDataset.Name = "cglDataset"
        Me.gmpDataset.Controls.Add(Me.cglDataset)
        Me.GCollapsableGroupBox15.CaptionText = "Dataset"
        Me.GCollapsableGroupBox15.Name = "GCollapsableGroupBox15"
        Me.GCollapsableGroupBox15.Location = New System.Drawing.Point(20, 10)
        Me.GCollapsableGroupBox15.Height = 420
        Me.cglDataset.Controls.Add(Me.GCollapsableGroupBox15)
        Me.TableLayoutPanel9.AutoSize = True
        Me.TableLayoutPanel9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel9.Name = "TableLayoutPanel9"
        Me.GCollapsableGroupBox15.Controls.Add(Me.TableLayoutPanel9)
        Me.txtDatset_Location.Name = "txtDatset_Location"
        Me.txtDatset_Location.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel9.Controls.Add(Me.txtDatset_Location, 1, 1)
        Me.Label1.AutoSize = True
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Location"
        Me.TableLayoutPanel9.Controls.Add(Me.Label1, 0, 1)
        Me.DatSetLocation_Button.Text = "..."
        Me.DatSetLocation_Button.Name = "DatSetLocation_Button"
        Me.TableLayoutPanel9.Controls.Add(Me.DatSetLocation_Button, 2, 1)
        Me.txtDatSet_Name.Name = "txtDatSet_Name"
        Me.txtDatSet_Name.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel9.Controls.Add(Me.txtDatSet_Name, 1, 0)
        Me.TableLayoutPanel9.SetColumnSpan(Me.txtDatSet_Name, 2)
        Me.Label2.AutoSize = True
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Name"
        Me.TableLayoutPanel9.Controls.Add(Me.Label2, 0, 0)
        Me.Label5.AutoSize = True
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Members"
        Me.TableLayoutPanel9.Controls.Add(Me.Label5, 0, 2)
        Me.lvDatSet_FCDA.Name = "lvDatSet_FCDA"
        Me.lvDatSet_FCDA.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvDatSet_FCDA.Height = 220
        Me.TableLayoutPanel9.Controls.Add(Me.lvDatSet_FCDA, 0, 3)
        Me.TableLayoutPanel9.SetColumnSpan(Me.lvDatSet_FCDA, 3)
        Me.TableLayoutPanel24.AutoSize = True
        Me.TableLayoutPanel24.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel24.Name = "TableLayoutPanel24"
        Me.cglDatasetSummary_Tasks.Controls.Add(Me.TableLayoutPanel24)
        Me.gBarDataSet_GOOSE_Capacity2.Name = "gBarDataSet_GOOSE_Capacity2"
        Me.gBarDataSet_GOOSE_Capacity2.Dock = System.Windows.Forms.DockStyle.Top
        Me.gBarDataSet_GOOSE_Capacity2.Height = 20
        Me.TableLayoutPanel9.Controls.Add(Me.gBarDataSet_GOOSE_Capacity2, 1, 4)
        Me.TableLayoutPanel9.SetColumnSpan(Me.gBarDataSet_GOOSE_Capacity2, 2)
        Me.Label14.AutoSize = True
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "GOOSE capacity"
        Me.TableLayoutPanel9.Controls.Add(Me.Label14, 0, 4)
        Me.TableLayoutPanel2.AutoSize = True
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.GCollapsableGroupBox17.Controls.Add(Me.TableLayoutPanel2)
        Me.lvDatasetSummary.Name = "lvDatasetSummary"
        Me.lvDatasetSummary.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvDatasetSummary.Height = 240
        Me.TableLayoutPanel2.Controls.Add(Me.lvDatasetSummary, 0, 0)
        Me.DatasetToolStrip.Name = "DatasetToolStrip"
        Me.DatasetToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel9.Controls.Add(Me.DatasetToolStrip, 1, 2)
        Me.TableLayoutPanel9.SetColumnSpan(Me.DatasetToolStrip, 2)
        Me.pnlEthernetFieldsLabels.ColumnCount = 2
        Me.pnlEthernetFieldsLabels.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlEthernetFieldsLabels.RowCount = 44
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetFieldsLabels.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowCount = 9
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowCount = 2
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel8.ColumnCount = 2
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel8.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel8.RowCount = 2
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel8.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.cTableLayoutPanel.ColumnCount = 3
        Me.cTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.cTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.cTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.cTableLayoutPanel.RowCount = 8
        Me.cTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.cTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SMVMainControlPanel.ColumnCount = 2
        Me.SMVMainControlPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SMVMainControlPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.SMVMainControlPanel.RowCount = 2
        Me.SMVMainControlPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.SMVMainControlPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel7.ColumnCount = 2
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel7.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel7.RowCount = 2
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel7.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel11.ColumnCount = 2
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel11.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel11.RowCount = 2
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel11.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.gtlpConfDA.ColumnCount = 2
        Me.gtlpConfDA.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.gtlpConfDA.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.gtlpConfDA.RowCount = 3
        Me.gtlpConfDA.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.gtlpConfDA.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.gtlpConfDA.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel6.ColumnCount = 5
        Me.TableLayoutPanel6.RowCount = 4
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel6.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel16.ColumnCount = 2
        Me.TableLayoutPanel16.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel16.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel16.RowCount = 3
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.TableLayoutPanel16.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernet2VLANs.ColumnCount = 2
        Me.pnlEthernet2VLANs.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernet2VLANs.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlEthernet2VLANs.RowCount = 2
        Me.pnlEthernet2VLANs.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernet2VLANs.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernet2VLANsNames.ColumnCount = 2
        Me.pnlEthernet2VLANsNames.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernet2VLANsNames.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlEthernet2VLANsNames.RowCount = 2
        Me.pnlEthernet2VLANsNames.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernet2VLANsNames.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetVLANs.ColumnCount = 2
        Me.pnlEthernetVLANs.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetVLANs.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlEthernetVLANs.RowCount = 2
        Me.pnlEthernetVLANs.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetVLANs.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetVLANsNames.ColumnCount = 2
        Me.pnlEthernetVLANsNames.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetVLANsNames.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlEthernetVLANsNames.RowCount = 2
        Me.pnlEthernetVLANsNames.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlEthernetVLANsNames.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlLabelsOldPubInterface.ColumnCount = 2
        Me.pnlLabelsOldPubInterface.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlLabelsOldPubInterface.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.pnlLabelsOldPubInterface.RowCount = 2
        Me.pnlLabelsOldPubInterface.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.pnlLabelsOldPubInterface.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP5.ColumnCount = 2
        Me.GTLP5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GTLP5.RowCount = 2
        Me.GTLP5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP4.ColumnCount = 2
        Me.GTLP4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.GTLP4.RowCount = 4
        Me.GTLP4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.GTLP4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.cmbPubInterfaceEnbInterface.DisplayMember = "Value"
        Me.cmbPubInterfaceEnbInterface.ValueMember = "Key"
        Me.cmbPubInterfaceEnbInterface.DataSource = New List(Of KeyValuePair(Of Integer, String)) From {New KeyValuePair(Of Integer, String)(0, My.Resources.VALUE_NOT_CONFIGURED), New KeyValuePair(Of Integer, String)(1, My.Resources.VALUE_INTERFACE_1), New KeyValuePair(Of Integer, String)(2, My.Resources.VALUE_INTERFACE_2), New KeyValuePair(Of Integer, String)(3, My.Resources.VALUE_INTERFACE_1 & " + " & My.Resources.VALUE_INTERFACE_2)}
        ' the page tree's pictures, one for each kind of page
        For Each Key As String In New String() {"RELAY", "IEDDetails", "Communications", "SNTP", "SNTP_General", "SNTP_Server", "Datasets", "Dataset", "GOOSEPublish", "GoCB", "GOOSESubscribe", "VirtualInput", "VirtualInput_Unmapped", "Reporting", "RCB", "Controls", "Control", "Meas", "MeasObj", "ConfDA", "ConfDA_Item", "LN"}
            Me.imgTabs.Images.Add(Key, My.Resources.SCLFile)
            Me.imgTabLarge.Images.Add(Key, My.Resources.SCLFile)
        Next
        Me.imgTabLarge.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgBrowser_State.Images.AddRange(New System.Drawing.Image() {New System.Drawing.Bitmap(16, 16), My.Resources.Validate})
        Me.tvPages.ImageList = Me.imgTabs
        ' the quality bits of an external binding start all clear
        Me.txtExtRefQual_BitString.Text = New cQuality(0UI).ToString()
        Me.mnuMain.Visible = False
        Me.Controls.Add(Me.MCLSplitContainer)
        Me.Controls.Add(Me.tbrToolBar)
        Me.Controls.Add(Me.mnuMain)
        Me.MainMenuStrip = Me.mnuMain
        Me.ClientSize = New System.Drawing.Size(1000, 700)
        Me.Name = "frmMCLEditor"
        m_BlockChangeMarker = False
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
