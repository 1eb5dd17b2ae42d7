<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportControlBlockView
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ReportControlBlockContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddReportClientToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteReportClientToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ModifyReportClientToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GetIPDetailsReportClientToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelGroup = New CollapsibleControlsLib.CollapsiblePanelGroup()
        Me.ReportControlBlockTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportParametersCollapsiblePanel = New CollapsibleControlsLib.CollapsiblePanel()
        Me.ReportParametersTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportNameLabel = New System.Windows.Forms.Label()
        Me.ReportTypeLabel = New System.Windows.Forms.Label()
        Me.ReportIdLabel = New System.Windows.Forms.Label()
        Me.DatasetReferenceLabel = New System.Windows.Forms.Label()
        Me.ConfigurationRevisionLabel = New System.Windows.Forms.Label()
        Me.InstancesLabel = New System.Windows.Forms.Label()
        Me.BufferTimeLabel = New System.Windows.Forms.Label()
        Me.IntegrityPeriodLabel = New System.Windows.Forms.Label()
        Me.ReportNameTextBox = New System.Windows.Forms.TextBox()
        Me.ReportIdTextBox = New System.Windows.Forms.TextBox()
        Me.ReportTypeComboBox = New System.Windows.Forms.ComboBox()
        Me.DatasetReferenceComboBox = New System.Windows.Forms.ComboBox()
        Me.ConfigurationRevisionNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.InstancesNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.BufferTimeNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.IntegrityPeriodNumericUpDown = New System.Windows.Forms.NumericUpDown()
        Me.TriggerOptionsCollapsiblePanel = New CollapsibleControlsLib.CollapsiblePanel()
        Me.TriggerOptionsTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.DataChangeCheckBox = New System.Windows.Forms.CheckBox()
        Me.QualityChangeCheckBox = New System.Windows.Forms.CheckBox()
        Me.DataUpdateCheckBox = New System.Windows.Forms.CheckBox()
        Me.PeriodCheckBox = New System.Windows.Forms.CheckBox()
        Me.GeneralInterrogationCheckBox = New System.Windows.Forms.CheckBox()
        Me.OptionalFieldsCollapsiblePanel = New CollapsibleControlsLib.CollapsiblePanel()
        Me.OptionalFieldsTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.SequenceNumberCheckBox = New System.Windows.Forms.CheckBox()
        Me.TimestampCheckBox = New System.Windows.Forms.CheckBox()
        Me.ReasonCodeCheckBox = New System.Windows.Forms.CheckBox()
        Me.DatasetCheckBox = New System.Windows.Forms.CheckBox()
        Me.DatasetReferenceCheckBox = New System.Windows.Forms.CheckBox()
        Me.ConfigReferenceCheckBox = New System.Windows.Forms.CheckBox()
        Me.EntryIdCheckBox = New System.Windows.Forms.CheckBox()
        Me.BufferOverflowCheckBox = New System.Windows.Forms.CheckBox()
        Me.ReportClientsCollapsiblePanel = New CollapsibleControlsLib.CollapsiblePanel()
        Me.ReportClientsTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.ReportClientsDataGridView = New System.Windows.Forms.DataGridView()
        Me.IEDNameTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.AccessPointTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LDInstanceTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LNPrefixTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LNClassTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LNInstanceTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DescriptionTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.IPAddressIPAddressColumn = New IEC61850_IED_Configurator.DataGridViewIPAddressColumn()
        Me.SubNetMaskIPAddressColumn = New IEC61850_IED_Configurator.DataGridViewIPAddressColumn()
        Me.GatewayIPAddressColumn = New IEC61850_IED_Configurator.DataGridViewIPAddressColumn()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewIPAddressColumn1 = New IEC61850_IED_Configurator.DataGridViewIPAddressColumn()
        Me.DataGridViewIPAddressColumn2 = New IEC61850_IED_Configurator.DataGridViewIPAddressColumn()
        Me.DataGridViewIPAddressColumn3 = New IEC61850_IED_Configurator.DataGridViewIPAddressColumn()
        Me.ReportControlBlockContextMenuStrip.SuspendLayout()
        Me.PanelGroup.ContentPanel.SuspendLayout()
        Me.ReportControlBlockTableLayoutPanel.SuspendLayout()
        Me.ReportParametersCollapsiblePanel.ContentPanel.SuspendLayout()
        Me.ReportParametersTableLayoutPanel.SuspendLayout()
        CType(Me.ConfigurationRevisionNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InstancesNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BufferTimeNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IntegrityPeriodNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.SuspendLayout()
        Me.TriggerOptionsTableLayoutPanel.SuspendLayout()
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.SuspendLayout()
        Me.OptionalFieldsTableLayoutPanel.SuspendLayout()
        Me.ReportClientsCollapsiblePanel.ContentPanel.SuspendLayout()
        Me.ReportClientsTableLayoutPanel.SuspendLayout()
        CType(Me.ReportClientsDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ReportControlBlockContextMenuStrip
        '
        Me.ReportControlBlockContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddReportClientToolStripMenuItem, Me.DeleteReportClientToolStripMenuItem, Me.ModifyReportClientToolStripMenuItem, Me.GetIPDetailsReportClientToolStripMenuItem})
        Me.ReportControlBlockContextMenuStrip.Name = "ReportControlBlockContextMenuStrip"
        Me.ReportControlBlockContextMenuStrip.Size = New System.Drawing.Size(147, 92)
        '
        'AddReportClientToolStripMenuItem
        '
        Me.AddReportClientToolStripMenuItem.Name = "AddReportClientToolStripMenuItem"
        Me.AddReportClientToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.AddReportClientToolStripMenuItem.Text = "Add Client"
        Me.AddReportClientToolStripMenuItem.Visible = False
        '
        'DeleteReportClientToolStripMenuItem
        '
        Me.DeleteReportClientToolStripMenuItem.Name = "DeleteReportClientToolStripMenuItem"
        Me.DeleteReportClientToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.DeleteReportClientToolStripMenuItem.Text = "Delete Client"
        Me.DeleteReportClientToolStripMenuItem.Visible = False
        '
        'ModifyReportClientToolStripMenuItem
        '
        Me.ModifyReportClientToolStripMenuItem.Name = "ModifyReportClientToolStripMenuItem"
        Me.ModifyReportClientToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.ModifyReportClientToolStripMenuItem.Text = "Modify Client"
        Me.ModifyReportClientToolStripMenuItem.Visible = False
        '
        'GetIPDetailsReportClientToolStripMenuItem
        '
        Me.GetIPDetailsReportClientToolStripMenuItem.Name = "GetIPDetailsReportClientToolStripMenuItem"
        Me.GetIPDetailsReportClientToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.GetIPDetailsReportClientToolStripMenuItem.Text = "Get IP Details"
        Me.GetIPDetailsReportClientToolStripMenuItem.Visible = False
        '
        'PanelGroup
        '
        Me.PanelGroup.AutoSize = True
        Me.PanelGroup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        '
        'PanelGroup.ContentPanel
        '
        Me.PanelGroup.ContentPanel.AutoSize = True
        Me.PanelGroup.ContentPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.PanelGroup.ContentPanel.BackColor = System.Drawing.SystemColors.Control
        Me.PanelGroup.ContentPanel.Controls.Add(Me.ReportControlBlockTableLayoutPanel)
        Me.PanelGroup.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelGroup.ContentPanel.Enabled = True
        Me.PanelGroup.ContentPanel.Location = New System.Drawing.Point(0, 20)
        Me.PanelGroup.ContentPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelGroup.ContentPanel.MinimumSize = New System.Drawing.Size(405, 40)
        Me.PanelGroup.ContentPanel.Name = "ContentPanel"
        Me.PanelGroup.ContentPanel.Padding = New System.Windows.Forms.Padding(6, 0, 6, 0)
        Me.PanelGroup.ContentPanel.Size = New System.Drawing.Size(680, 783)
        Me.PanelGroup.ContentPanel.TabIndex = 2
        Me.PanelGroup.ContentPanel.Visible = True
        Me.PanelGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelGroup.Location = New System.Drawing.Point(0, 0)
        Me.PanelGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.PanelGroup.Name = "PanelGroup"
        Me.PanelGroup.Size = New System.Drawing.Size(674, 803)
        Me.PanelGroup.TabIndex = 0
        Me.PanelGroup.Title = "Text"
        '
        'ReportControlBlockTableLayoutPanel
        '
        Me.ReportControlBlockTableLayoutPanel.AutoSize = True
        Me.ReportControlBlockTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportControlBlockTableLayoutPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ReportControlBlockTableLayoutPanel.ColumnCount = 1
        Me.ReportControlBlockTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.ReportControlBlockTableLayoutPanel.Controls.Add(Me.ReportParametersCollapsiblePanel, 0, 0)
        Me.ReportControlBlockTableLayoutPanel.Controls.Add(Me.TriggerOptionsCollapsiblePanel, 0, 1)
        Me.ReportControlBlockTableLayoutPanel.Controls.Add(Me.OptionalFieldsCollapsiblePanel, 0, 2)
        Me.ReportControlBlockTableLayoutPanel.Controls.Add(Me.ReportClientsCollapsiblePanel, 0, 3)
        Me.ReportControlBlockTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportControlBlockTableLayoutPanel.Location = New System.Drawing.Point(6, 0)
        Me.ReportControlBlockTableLayoutPanel.Name = "ReportControlBlockTableLayoutPanel"
        Me.ReportControlBlockTableLayoutPanel.RowCount = 5
        Me.ReportControlBlockTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportControlBlockTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportControlBlockTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportControlBlockTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportControlBlockTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportControlBlockTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ReportControlBlockTableLayoutPanel.Size = New System.Drawing.Size(668, 783)
        Me.ReportControlBlockTableLayoutPanel.TabIndex = 0
        '
        'ReportParametersCollapsiblePanel
        '
        Me.ReportParametersCollapsiblePanel.AutoSize = True
        Me.ReportParametersCollapsiblePanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportParametersCollapsiblePanel.BackColor = System.Drawing.Color.Transparent
        '
        'ReportParametersCollapsiblePanel.ContentPanel
        '
        Me.ReportParametersCollapsiblePanel.ContentPanel.AutoSize = True
        Me.ReportParametersCollapsiblePanel.ContentPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportParametersCollapsiblePanel.ContentPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ReportParametersCollapsiblePanel.ContentPanel.Controls.Add(Me.ReportParametersTableLayoutPanel)
        Me.ReportParametersCollapsiblePanel.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportParametersCollapsiblePanel.ContentPanel.Enabled = True
        Me.ReportParametersCollapsiblePanel.ContentPanel.Location = New System.Drawing.Point(0, 25)
        Me.ReportParametersCollapsiblePanel.ContentPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportParametersCollapsiblePanel.ContentPanel.MinimumSize = New System.Drawing.Size(200, 100)
        Me.ReportParametersCollapsiblePanel.ContentPanel.Name = "contentPanel"
        Me.ReportParametersCollapsiblePanel.ContentPanel.Padding = New System.Windows.Forms.Padding(12, 6, 6, 6)
        Me.ReportParametersCollapsiblePanel.ContentPanel.Size = New System.Drawing.Size(668, 222)
        Me.ReportParametersCollapsiblePanel.ContentPanel.TabIndex = 3
        Me.ReportParametersCollapsiblePanel.ContentPanel.Visible = True
        Me.ReportParametersCollapsiblePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportParametersCollapsiblePanel.Location = New System.Drawing.Point(0, 3)
        Me.ReportParametersCollapsiblePanel.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ReportParametersCollapsiblePanel.Name = "ReportParametersCollapsiblePanel"
        Me.ReportParametersCollapsiblePanel.Size = New System.Drawing.Size(668, 247)
        Me.ReportParametersCollapsiblePanel.TabIndex = 0
        Me.ReportParametersCollapsiblePanel.Title = "Report Parameters"
        '
        'ReportParametersTableLayoutPanel
        '
        Me.ReportParametersTableLayoutPanel.AutoSize = True
        Me.ReportParametersTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportParametersTableLayoutPanel.BackColor = System.Drawing.Color.Transparent
        Me.ReportParametersTableLayoutPanel.ColumnCount = 2
        Me.ReportParametersTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.ReportParametersTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.ReportNameLabel, 0, 0)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.ReportTypeLabel, 0, 1)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.ReportIdLabel, 0, 2)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.DatasetReferenceLabel, 0, 3)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.ConfigurationRevisionLabel, 0, 4)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.InstancesLabel, 0, 5)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.BufferTimeLabel, 0, 6)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.IntegrityPeriodLabel, 0, 7)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.ReportNameTextBox, 1, 0)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.ReportIdTextBox, 1, 2)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.ReportTypeComboBox, 1, 1)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.DatasetReferenceComboBox, 1, 3)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.ConfigurationRevisionNumericUpDown, 1, 4)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.InstancesNumericUpDown, 1, 5)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.BufferTimeNumericUpDown, 1, 6)
        Me.ReportParametersTableLayoutPanel.Controls.Add(Me.IntegrityPeriodNumericUpDown, 1, 7)
        Me.ReportParametersTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportParametersTableLayoutPanel.Location = New System.Drawing.Point(12, 6)
        Me.ReportParametersTableLayoutPanel.Margin = New System.Windows.Forms.Padding(12, 6, 6, 6)
        Me.ReportParametersTableLayoutPanel.Name = "ReportParametersTableLayoutPanel"
        Me.ReportParametersTableLayoutPanel.RowCount = 8
        Me.ReportParametersTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportParametersTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportParametersTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportParametersTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportParametersTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportParametersTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportParametersTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportParametersTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.ReportParametersTableLayoutPanel.Size = New System.Drawing.Size(650, 210)
        Me.ReportParametersTableLayoutPanel.TabIndex = 0
        '
        'ReportNameLabel
        '
        Me.ReportNameLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportNameLabel.AutoSize = True
        Me.ReportNameLabel.Location = New System.Drawing.Point(46, 0)
        Me.ReportNameLabel.Name = "ReportNameLabel"
        Me.ReportNameLabel.Size = New System.Drawing.Size(73, 26)
        Me.ReportNameLabel.TabIndex = 0
        Me.ReportNameLabel.Text = "Report Name:"
        Me.ReportNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ReportTypeLabel
        '
        Me.ReportTypeLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportTypeLabel.AutoSize = True
        Me.ReportTypeLabel.Location = New System.Drawing.Point(50, 26)
        Me.ReportTypeLabel.Name = "ReportTypeLabel"
        Me.ReportTypeLabel.Size = New System.Drawing.Size(69, 27)
        Me.ReportTypeLabel.TabIndex = 1
        Me.ReportTypeLabel.Text = "Report Type:"
        Me.ReportTypeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ReportIdLabel
        '
        Me.ReportIdLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReportIdLabel.AutoSize = True
        Me.ReportIdLabel.Location = New System.Drawing.Point(63, 53)
        Me.ReportIdLabel.Name = "ReportIdLabel"
        Me.ReportIdLabel.Size = New System.Drawing.Size(56, 26)
        Me.ReportIdLabel.TabIndex = 2
        Me.ReportIdLabel.Text = "Report ID:"
        Me.ReportIdLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DatasetReferenceLabel
        '
        Me.DatasetReferenceLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DatasetReferenceLabel.AutoSize = True
        Me.DatasetReferenceLabel.Location = New System.Drawing.Point(19, 79)
        Me.DatasetReferenceLabel.Name = "DatasetReferenceLabel"
        Me.DatasetReferenceLabel.Size = New System.Drawing.Size(100, 27)
        Me.DatasetReferenceLabel.TabIndex = 3
        Me.DatasetReferenceLabel.Text = "Dataset Reference:"
        Me.DatasetReferenceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ConfigurationRevisionLabel
        '
        Me.ConfigurationRevisionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ConfigurationRevisionLabel.AutoSize = True
        Me.ConfigurationRevisionLabel.Location = New System.Drawing.Point(3, 106)
        Me.ConfigurationRevisionLabel.Name = "ConfigurationRevisionLabel"
        Me.ConfigurationRevisionLabel.Size = New System.Drawing.Size(116, 26)
        Me.ConfigurationRevisionLabel.TabIndex = 4
        Me.ConfigurationRevisionLabel.Text = "Configuration Revision:"
        Me.ConfigurationRevisionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'InstancesLabel
        '
        Me.InstancesLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InstancesLabel.AutoSize = True
        Me.InstancesLabel.Location = New System.Drawing.Point(63, 132)
        Me.InstancesLabel.Name = "InstancesLabel"
        Me.InstancesLabel.Size = New System.Drawing.Size(56, 26)
        Me.InstancesLabel.TabIndex = 5
        Me.InstancesLabel.Text = "Instances:"
        Me.InstancesLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BufferTimeLabel
        '
        Me.BufferTimeLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BufferTimeLabel.AutoSize = True
        Me.BufferTimeLabel.Location = New System.Drawing.Point(55, 158)
        Me.BufferTimeLabel.Name = "BufferTimeLabel"
        Me.BufferTimeLabel.Size = New System.Drawing.Size(64, 26)
        Me.BufferTimeLabel.TabIndex = 6
        Me.BufferTimeLabel.Text = "Buffer Time:"
        Me.BufferTimeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'IntegrityPeriodLabel
        '
        Me.IntegrityPeriodLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IntegrityPeriodLabel.AutoSize = True
        Me.IntegrityPeriodLabel.Location = New System.Drawing.Point(39, 184)
        Me.IntegrityPeriodLabel.Name = "IntegrityPeriodLabel"
        Me.IntegrityPeriodLabel.Size = New System.Drawing.Size(80, 26)
        Me.IntegrityPeriodLabel.TabIndex = 7
        Me.IntegrityPeriodLabel.Text = "Integrity Period:"
        Me.IntegrityPeriodLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ReportNameTextBox
        '
        Me.ReportNameTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.ReportNameTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportNameTextBox.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ReportNameTextBox.Location = New System.Drawing.Point(125, 3)
        Me.ReportNameTextBox.MaxLength = 30
        Me.ReportNameTextBox.Name = "ReportNameTextBox"
        Me.ReportNameTextBox.ReadOnly = True
        Me.ReportNameTextBox.Size = New System.Drawing.Size(522, 20)
        Me.ReportNameTextBox.TabIndex = 8
        '
        'ReportIdTextBox
        '
        Me.ReportIdTextBox.BackColor = System.Drawing.SystemColors.Control
        Me.ReportIdTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportIdTextBox.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ReportIdTextBox.Location = New System.Drawing.Point(125, 56)
        Me.ReportIdTextBox.MaxLength = 65
        Me.ReportIdTextBox.Name = "ReportIdTextBox"
        Me.ReportIdTextBox.ReadOnly = True
        Me.ReportIdTextBox.Size = New System.Drawing.Size(522, 20)
        Me.ReportIdTextBox.TabIndex = 9
        '
        'ReportTypeComboBox
        '
        Me.ReportTypeComboBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportTypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ReportTypeComboBox.Enabled = False
        Me.ReportTypeComboBox.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ReportTypeComboBox.FormattingEnabled = True
        Me.ReportTypeComboBox.Items.AddRange(New Object() {"Buffered", "Unbuffered"})
        Me.ReportTypeComboBox.Location = New System.Drawing.Point(125, 29)
        Me.ReportTypeComboBox.Name = "ReportTypeComboBox"
        Me.ReportTypeComboBox.Size = New System.Drawing.Size(522, 21)
        Me.ReportTypeComboBox.Sorted = True
        Me.ReportTypeComboBox.TabIndex = 10
        '
        'DatasetReferenceComboBox
        '
        Me.DatasetReferenceComboBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DatasetReferenceComboBox.Enabled = False
        Me.DatasetReferenceComboBox.FormattingEnabled = True
        Me.DatasetReferenceComboBox.Location = New System.Drawing.Point(125, 82)
        Me.DatasetReferenceComboBox.Name = "DatasetReferenceComboBox"
        Me.DatasetReferenceComboBox.Size = New System.Drawing.Size(522, 21)
        Me.DatasetReferenceComboBox.TabIndex = 11
        '
        'ConfigurationRevisionNumericUpDown
        '
        Me.ConfigurationRevisionNumericUpDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConfigurationRevisionNumericUpDown.Enabled = False
        Me.ConfigurationRevisionNumericUpDown.Location = New System.Drawing.Point(125, 109)
        Me.ConfigurationRevisionNumericUpDown.Maximum = New Decimal(New Integer() {-1, 0, 0, 0})
        Me.ConfigurationRevisionNumericUpDown.Name = "ConfigurationRevisionNumericUpDown"
        Me.ConfigurationRevisionNumericUpDown.Size = New System.Drawing.Size(522, 20)
        Me.ConfigurationRevisionNumericUpDown.TabIndex = 12
        '
        'InstancesNumericUpDown
        '
        Me.InstancesNumericUpDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InstancesNumericUpDown.Enabled = False
        Me.InstancesNumericUpDown.Location = New System.Drawing.Point(125, 135)
        Me.InstancesNumericUpDown.Maximum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.InstancesNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.InstancesNumericUpDown.Name = "InstancesNumericUpDown"
        Me.InstancesNumericUpDown.Size = New System.Drawing.Size(522, 20)
        Me.InstancesNumericUpDown.TabIndex = 13
        Me.InstancesNumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'BufferTimeNumericUpDown
        '
        Me.BufferTimeNumericUpDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BufferTimeNumericUpDown.Enabled = False
        Me.BufferTimeNumericUpDown.Location = New System.Drawing.Point(125, 161)
        Me.BufferTimeNumericUpDown.Maximum = New Decimal(New Integer() {3600000, 0, 0, 0})
        Me.BufferTimeNumericUpDown.Name = "BufferTimeNumericUpDown"
        Me.BufferTimeNumericUpDown.Size = New System.Drawing.Size(522, 20)
        Me.BufferTimeNumericUpDown.TabIndex = 14
        '
        'IntegrityPeriodNumericUpDown
        '
        Me.IntegrityPeriodNumericUpDown.Dock = System.Windows.Forms.DockStyle.Fill
        Me.IntegrityPeriodNumericUpDown.Enabled = False
        Me.IntegrityPeriodNumericUpDown.Location = New System.Drawing.Point(125, 187)
        Me.IntegrityPeriodNumericUpDown.Maximum = New Decimal(New Integer() {-1, 0, 0, 0})
        Me.IntegrityPeriodNumericUpDown.Name = "IntegrityPeriodNumericUpDown"
        Me.IntegrityPeriodNumericUpDown.Size = New System.Drawing.Size(522, 20)
        Me.IntegrityPeriodNumericUpDown.TabIndex = 15
        '
        'TriggerOptionsCollapsiblePanel
        '
        Me.TriggerOptionsCollapsiblePanel.AutoSize = True
        Me.TriggerOptionsCollapsiblePanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TriggerOptionsCollapsiblePanel.BackColor = System.Drawing.Color.Transparent
        '
        'TriggerOptionsCollapsiblePanel.ContentPanel
        '
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.AutoSize = True
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.BackColor = System.Drawing.SystemColors.Control
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.Controls.Add(Me.TriggerOptionsTableLayoutPanel)
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.Enabled = True
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.Location = New System.Drawing.Point(0, 25)
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.MinimumSize = New System.Drawing.Size(200, 100)
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.Name = "contentPanel"
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.Padding = New System.Windows.Forms.Padding(12, 6, 6, 6)
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.Size = New System.Drawing.Size(668, 127)
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.TabIndex = 3
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.Visible = True
        Me.TriggerOptionsCollapsiblePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TriggerOptionsCollapsiblePanel.Location = New System.Drawing.Point(0, 253)
        Me.TriggerOptionsCollapsiblePanel.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.TriggerOptionsCollapsiblePanel.Name = "TriggerOptionsCollapsiblePanel"
        Me.TriggerOptionsCollapsiblePanel.Size = New System.Drawing.Size(668, 152)
        Me.TriggerOptionsCollapsiblePanel.TabIndex = 1
        Me.TriggerOptionsCollapsiblePanel.Title = "Trigger Options"
        '
        'TriggerOptionsTableLayoutPanel
        '
        Me.TriggerOptionsTableLayoutPanel.AutoSize = True
        Me.TriggerOptionsTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TriggerOptionsTableLayoutPanel.BackColor = System.Drawing.Color.Transparent
        Me.TriggerOptionsTableLayoutPanel.ColumnCount = 1
        Me.TriggerOptionsTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TriggerOptionsTableLayoutPanel.Controls.Add(Me.DataChangeCheckBox, 0, 0)
        Me.TriggerOptionsTableLayoutPanel.Controls.Add(Me.QualityChangeCheckBox, 0, 1)
        Me.TriggerOptionsTableLayoutPanel.Controls.Add(Me.DataUpdateCheckBox, 0, 2)
        Me.TriggerOptionsTableLayoutPanel.Controls.Add(Me.PeriodCheckBox, 0, 3)
        Me.TriggerOptionsTableLayoutPanel.Controls.Add(Me.GeneralInterrogationCheckBox, 0, 4)
        Me.TriggerOptionsTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TriggerOptionsTableLayoutPanel.Location = New System.Drawing.Point(12, 6)
        Me.TriggerOptionsTableLayoutPanel.Margin = New System.Windows.Forms.Padding(12, 6, 6, 6)
        Me.TriggerOptionsTableLayoutPanel.Name = "TriggerOptionsTableLayoutPanel"
        Me.TriggerOptionsTableLayoutPanel.RowCount = 5
        Me.TriggerOptionsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TriggerOptionsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TriggerOptionsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TriggerOptionsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TriggerOptionsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TriggerOptionsTableLayoutPanel.Size = New System.Drawing.Size(650, 115)
        Me.TriggerOptionsTableLayoutPanel.TabIndex = 0
        '
        'DataChangeCheckBox
        '
        Me.DataChangeCheckBox.AutoSize = True
        Me.DataChangeCheckBox.Enabled = False
        Me.DataChangeCheckBox.Location = New System.Drawing.Point(3, 3)
        Me.DataChangeCheckBox.Name = "DataChangeCheckBox"
        Me.DataChangeCheckBox.Size = New System.Drawing.Size(89, 17)
        Me.DataChangeCheckBox.TabIndex = 5
        Me.DataChangeCheckBox.Text = "Data Change"
        Me.DataChangeCheckBox.UseVisualStyleBackColor = True
        '
        'QualityChangeCheckBox
        '
        Me.QualityChangeCheckBox.AutoSize = True
        Me.QualityChangeCheckBox.Enabled = False
        Me.QualityChangeCheckBox.Location = New System.Drawing.Point(3, 26)
        Me.QualityChangeCheckBox.Name = "QualityChangeCheckBox"
        Me.QualityChangeCheckBox.Size = New System.Drawing.Size(98, 17)
        Me.QualityChangeCheckBox.TabIndex = 6
        Me.QualityChangeCheckBox.Text = "Quality Change"
        Me.QualityChangeCheckBox.UseVisualStyleBackColor = True
        '
        'DataUpdateCheckBox
        '
        Me.DataUpdateCheckBox.AutoSize = True
        Me.DataUpdateCheckBox.Enabled = False
        Me.DataUpdateCheckBox.Location = New System.Drawing.Point(3, 49)
        Me.DataUpdateCheckBox.Name = "DataUpdateCheckBox"
        Me.DataUpdateCheckBox.Size = New System.Drawing.Size(87, 17)
        Me.DataUpdateCheckBox.TabIndex = 7
        Me.DataUpdateCheckBox.Text = "Data Update"
        Me.DataUpdateCheckBox.UseVisualStyleBackColor = True
        '
        'PeriodCheckBox
        '
        Me.PeriodCheckBox.AutoSize = True
        Me.PeriodCheckBox.Enabled = False
        Me.PeriodCheckBox.Location = New System.Drawing.Point(3, 72)
        Me.PeriodCheckBox.Name = "PeriodCheckBox"
        Me.PeriodCheckBox.Size = New System.Drawing.Size(56, 17)
        Me.PeriodCheckBox.TabIndex = 8
        Me.PeriodCheckBox.Text = "Period"
        Me.PeriodCheckBox.UseVisualStyleBackColor = True
        '
        'GeneralInterrogationCheckBox
        '
        Me.GeneralInterrogationCheckBox.AutoSize = True
        Me.GeneralInterrogationCheckBox.Enabled = False
        Me.GeneralInterrogationCheckBox.Location = New System.Drawing.Point(3, 95)
        Me.GeneralInterrogationCheckBox.Name = "GeneralInterrogationCheckBox"
        Me.GeneralInterrogationCheckBox.Size = New System.Drawing.Size(125, 17)
        Me.GeneralInterrogationCheckBox.TabIndex = 9
        Me.GeneralInterrogationCheckBox.Text = "General Interrogation"
        Me.GeneralInterrogationCheckBox.UseVisualStyleBackColor = True
        '
        'OptionalFieldsCollapsiblePanel
        '
        Me.OptionalFieldsCollapsiblePanel.AutoSize = True
        Me.OptionalFieldsCollapsiblePanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.OptionalFieldsCollapsiblePanel.BackColor = System.Drawing.Color.Transparent
        '
        'OptionalFieldsCollapsiblePanel.ContentPanel
        '
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.AutoSize = True
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.BackColor = System.Drawing.SystemColors.Control
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.Controls.Add(Me.OptionalFieldsTableLayoutPanel)
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.Enabled = True
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.Location = New System.Drawing.Point(0, 25)
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.MinimumSize = New System.Drawing.Size(200, 100)
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.Name = "contentPanel"
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.Padding = New System.Windows.Forms.Padding(12, 6, 6, 6)
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.Size = New System.Drawing.Size(668, 196)
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.TabIndex = 3
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.Visible = True
        Me.OptionalFieldsCollapsiblePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionalFieldsCollapsiblePanel.Location = New System.Drawing.Point(0, 408)
        Me.OptionalFieldsCollapsiblePanel.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.OptionalFieldsCollapsiblePanel.Name = "OptionalFieldsCollapsiblePanel"
        Me.OptionalFieldsCollapsiblePanel.Size = New System.Drawing.Size(668, 221)
        Me.OptionalFieldsCollapsiblePanel.TabIndex = 2
        Me.OptionalFieldsCollapsiblePanel.Title = "Optional Fields"
        '
        'OptionalFieldsTableLayoutPanel
        '
        Me.OptionalFieldsTableLayoutPanel.AutoSize = True
        Me.OptionalFieldsTableLayoutPanel.BackColor = System.Drawing.Color.Transparent
        Me.OptionalFieldsTableLayoutPanel.ColumnCount = 1
        Me.OptionalFieldsTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.OptionalFieldsTableLayoutPanel.Controls.Add(Me.SequenceNumberCheckBox, 0, 0)
        Me.OptionalFieldsTableLayoutPanel.Controls.Add(Me.TimestampCheckBox, 0, 1)
        Me.OptionalFieldsTableLayoutPanel.Controls.Add(Me.ReasonCodeCheckBox, 0, 2)
        Me.OptionalFieldsTableLayoutPanel.Controls.Add(Me.DatasetCheckBox, 0, 3)
        Me.OptionalFieldsTableLayoutPanel.Controls.Add(Me.DatasetReferenceCheckBox, 0, 4)
        Me.OptionalFieldsTableLayoutPanel.Controls.Add(Me.ConfigReferenceCheckBox, 0, 5)
        Me.OptionalFieldsTableLayoutPanel.Controls.Add(Me.EntryIdCheckBox, 0, 6)
        Me.OptionalFieldsTableLayoutPanel.Controls.Add(Me.BufferOverflowCheckBox, 0, 7)
        Me.OptionalFieldsTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionalFieldsTableLayoutPanel.Location = New System.Drawing.Point(12, 6)
        Me.OptionalFieldsTableLayoutPanel.Name = "OptionalFieldsTableLayoutPanel"
        Me.OptionalFieldsTableLayoutPanel.RowCount = 8
        Me.OptionalFieldsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.OptionalFieldsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.OptionalFieldsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.OptionalFieldsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.OptionalFieldsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.OptionalFieldsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.OptionalFieldsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.OptionalFieldsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.OptionalFieldsTableLayoutPanel.Size = New System.Drawing.Size(650, 184)
        Me.OptionalFieldsTableLayoutPanel.TabIndex = 0
        '
        'SequenceNumberCheckBox
        '
        Me.SequenceNumberCheckBox.AutoSize = True
        Me.SequenceNumberCheckBox.Enabled = False
        Me.SequenceNumberCheckBox.Location = New System.Drawing.Point(3, 3)
        Me.SequenceNumberCheckBox.Name = "SequenceNumberCheckBox"
        Me.SequenceNumberCheckBox.Size = New System.Drawing.Size(115, 17)
        Me.SequenceNumberCheckBox.TabIndex = 0
        Me.SequenceNumberCheckBox.Text = "Sequence Number"
        Me.SequenceNumberCheckBox.UseVisualStyleBackColor = True
        '
        'TimestampCheckBox
        '
        Me.TimestampCheckBox.AutoSize = True
        Me.TimestampCheckBox.Enabled = False
        Me.TimestampCheckBox.Location = New System.Drawing.Point(3, 26)
        Me.TimestampCheckBox.Name = "TimestampCheckBox"
        Me.TimestampCheckBox.Size = New System.Drawing.Size(77, 17)
        Me.TimestampCheckBox.TabIndex = 1
        Me.TimestampCheckBox.Text = "Timestamp"
        Me.TimestampCheckBox.UseVisualStyleBackColor = True
        '
        'ReasonCodeCheckBox
        '
        Me.ReasonCodeCheckBox.AutoSize = True
        Me.ReasonCodeCheckBox.Enabled = False
        Me.ReasonCodeCheckBox.Location = New System.Drawing.Point(3, 49)
        Me.ReasonCodeCheckBox.Name = "ReasonCodeCheckBox"
        Me.ReasonCodeCheckBox.Size = New System.Drawing.Size(91, 17)
        Me.ReasonCodeCheckBox.TabIndex = 2
        Me.ReasonCodeCheckBox.Text = "Reason Code"
        Me.ReasonCodeCheckBox.UseVisualStyleBackColor = True
        '
        'DatasetCheckBox
        '
        Me.DatasetCheckBox.AutoSize = True
        Me.DatasetCheckBox.Enabled = False
        Me.DatasetCheckBox.Location = New System.Drawing.Point(3, 72)
        Me.DatasetCheckBox.Name = "DatasetCheckBox"
        Me.DatasetCheckBox.Size = New System.Drawing.Size(63, 17)
        Me.DatasetCheckBox.TabIndex = 3
        Me.DatasetCheckBox.Text = "Dataset"
        Me.DatasetCheckBox.UseVisualStyleBackColor = True
        '
        'DatasetReferenceCheckBox
        '
        Me.DatasetReferenceCheckBox.AutoSize = True
        Me.DatasetReferenceCheckBox.Enabled = False
        Me.DatasetReferenceCheckBox.Location = New System.Drawing.Point(3, 95)
        Me.DatasetReferenceCheckBox.Name = "DatasetReferenceCheckBox"
        Me.DatasetReferenceCheckBox.Size = New System.Drawing.Size(102, 17)
        Me.DatasetReferenceCheckBox.TabIndex = 4
        Me.DatasetReferenceCheckBox.Text = "Data Reference"
        Me.DatasetReferenceCheckBox.UseVisualStyleBackColor = True
        '
        'ConfigReferenceCheckBox
        '
        Me.ConfigReferenceCheckBox.AutoSize = True
        Me.ConfigReferenceCheckBox.Enabled = False
        Me.ConfigReferenceCheckBox.Location = New System.Drawing.Point(3, 118)
        Me.ConfigReferenceCheckBox.Name = "ConfigReferenceCheckBox"
        Me.ConfigReferenceCheckBox.Size = New System.Drawing.Size(109, 17)
        Me.ConfigReferenceCheckBox.TabIndex = 5
        Me.ConfigReferenceCheckBox.Text = "Config Reference"
        Me.ConfigReferenceCheckBox.UseVisualStyleBackColor = True
        '
        'EntryIdCheckBox
        '
        Me.EntryIdCheckBox.AutoSize = True
        Me.EntryIdCheckBox.Enabled = False
        Me.EntryIdCheckBox.Location = New System.Drawing.Point(3, 141)
        Me.EntryIdCheckBox.Name = "EntryIdCheckBox"
        Me.EntryIdCheckBox.Size = New System.Drawing.Size(64, 17)
        Me.EntryIdCheckBox.TabIndex = 6
        Me.EntryIdCheckBox.Text = "Entry ID"
        Me.EntryIdCheckBox.UseVisualStyleBackColor = True
        '
        'BufferOverflowCheckBox
        '
        Me.BufferOverflowCheckBox.AutoSize = True
        Me.BufferOverflowCheckBox.Enabled = False
        Me.BufferOverflowCheckBox.Location = New System.Drawing.Point(3, 164)
        Me.BufferOverflowCheckBox.Name = "BufferOverflowCheckBox"
        Me.BufferOverflowCheckBox.Size = New System.Drawing.Size(99, 17)
        Me.BufferOverflowCheckBox.TabIndex = 7
        Me.BufferOverflowCheckBox.Text = "Buffer Overflow"
        Me.BufferOverflowCheckBox.UseVisualStyleBackColor = True
        '
        'ReportClientsCollapsiblePanel
        '
        Me.ReportClientsCollapsiblePanel.AutoSize = True
        Me.ReportClientsCollapsiblePanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportClientsCollapsiblePanel.BackColor = System.Drawing.Color.Transparent
        '
        'ReportClientsCollapsiblePanel.ContentPanel
        '
        Me.ReportClientsCollapsiblePanel.ContentPanel.AutoSize = True
        Me.ReportClientsCollapsiblePanel.ContentPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ReportClientsCollapsiblePanel.ContentPanel.BackColor = System.Drawing.SystemColors.Control
        Me.ReportClientsCollapsiblePanel.ContentPanel.Controls.Add(Me.ReportClientsTableLayoutPanel)
        Me.ReportClientsCollapsiblePanel.ContentPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportClientsCollapsiblePanel.ContentPanel.Enabled = True
        Me.ReportClientsCollapsiblePanel.ContentPanel.Location = New System.Drawing.Point(0, 25)
        Me.ReportClientsCollapsiblePanel.ContentPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.ReportClientsCollapsiblePanel.ContentPanel.MinimumSize = New System.Drawing.Size(200, 100)
        Me.ReportClientsCollapsiblePanel.ContentPanel.Name = "contentPanel"
        Me.ReportClientsCollapsiblePanel.ContentPanel.Padding = New System.Windows.Forms.Padding(12, 6, 6, 6)
        Me.ReportClientsCollapsiblePanel.ContentPanel.Size = New System.Drawing.Size(668, 218)
        Me.ReportClientsCollapsiblePanel.ContentPanel.TabIndex = 3
        Me.ReportClientsCollapsiblePanel.ContentPanel.Visible = True
        Me.ReportClientsCollapsiblePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportClientsCollapsiblePanel.Location = New System.Drawing.Point(0, 632)
        Me.ReportClientsCollapsiblePanel.Margin = New System.Windows.Forms.Padding(0, 3, 0, 0)
        Me.ReportClientsCollapsiblePanel.Name = "ReportClientsCollapsiblePanel"
        Me.ReportClientsCollapsiblePanel.Size = New System.Drawing.Size(668, 243)
        Me.ReportClientsCollapsiblePanel.TabIndex = 3
        Me.ReportClientsCollapsiblePanel.Title = "Report Clients"
        '
        'ReportClientsTableLayoutPanel
        '
        Me.ReportClientsTableLayoutPanel.AutoSize = True
        Me.ReportClientsTableLayoutPanel.ColumnCount = 1
        Me.ReportClientsTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportClientsTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ReportClientsTableLayoutPanel.Controls.Add(Me.ReportClientsDataGridView, 0, 0)
        Me.ReportClientsTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportClientsTableLayoutPanel.Location = New System.Drawing.Point(12, 6)
        Me.ReportClientsTableLayoutPanel.Name = "ReportClientsTableLayoutPanel"
        Me.ReportClientsTableLayoutPanel.RowCount = 1
        Me.ReportClientsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ReportClientsTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.ReportClientsTableLayoutPanel.Size = New System.Drawing.Size(650, 206)
        Me.ReportClientsTableLayoutPanel.TabIndex = 0
        '
        'ReportClientsDataGridView
        '
        Me.ReportClientsDataGridView.AllowUserToAddRows = False
        Me.ReportClientsDataGridView.AllowUserToDeleteRows = False
        Me.ReportClientsDataGridView.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ReportClientsDataGridView.BackgroundColor = System.Drawing.Color.WhiteSmoke
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ReportClientsDataGridView.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.ReportClientsDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ReportClientsDataGridView.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IEDNameTextBoxColumn, Me.AccessPointTextBoxColumn, Me.LDInstanceTextBoxColumn, Me.LNPrefixTextBoxColumn, Me.LNClassTextBoxColumn, Me.LNInstanceTextBoxColumn, Me.DescriptionTextBoxColumn, Me.IPAddressIPAddressColumn, Me.SubNetMaskIPAddressColumn, Me.GatewayIPAddressColumn})
        Me.ReportClientsDataGridView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReportClientsDataGridView.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.ReportClientsDataGridView.GridColor = System.Drawing.SystemColors.Control
        Me.ReportClientsDataGridView.Location = New System.Drawing.Point(3, 3)
        Me.ReportClientsDataGridView.MinimumSize = New System.Drawing.Size(0, 200)
        Me.ReportClientsDataGridView.MultiSelect = False
        Me.ReportClientsDataGridView.Name = "ReportClientsDataGridView"
        Me.ReportClientsDataGridView.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.ReportClientsDataGridView.RowTemplate.DefaultCellStyle.BackColor = System.Drawing.Color.White
        Me.ReportClientsDataGridView.RowTemplate.ReadOnly = True
        Me.ReportClientsDataGridView.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ReportClientsDataGridView.Size = New System.Drawing.Size(644, 200)
        Me.ReportClientsDataGridView.TabIndex = 1
        '
        'IEDNameTextBoxColumn
        '
        Me.IEDNameTextBoxColumn.HeaderText = "IED Name"
        Me.IEDNameTextBoxColumn.Name = "IEDNameTextBoxColumn"
        '
        'AccessPointTextBoxColumn
        '
        Me.AccessPointTextBoxColumn.HeaderText = "Access Point"
        Me.AccessPointTextBoxColumn.Name = "AccessPointTextBoxColumn"
        '
        'LDInstanceTextBoxColumn
        '
        Me.LDInstanceTextBoxColumn.HeaderText = "LD Instance"
        Me.LDInstanceTextBoxColumn.Name = "LDInstanceTextBoxColumn"
        '
        'LNPrefixTextBoxColumn
        '
        Me.LNPrefixTextBoxColumn.HeaderText = "LN Prefix"
        Me.LNPrefixTextBoxColumn.Name = "LNPrefixTextBoxColumn"
        '
        'LNClassTextBoxColumn
        '
        Me.LNClassTextBoxColumn.HeaderText = "LN Class"
        Me.LNClassTextBoxColumn.Name = "LNClassTextBoxColumn"
        '
        'LNInstanceTextBoxColumn
        '
        Me.LNInstanceTextBoxColumn.HeaderText = "LN Instance"
        Me.LNInstanceTextBoxColumn.Name = "LNInstanceTextBoxColumn"
        '
        'DescriptionTextBoxColumn
        '
        Me.DescriptionTextBoxColumn.HeaderText = "Description"
        Me.DescriptionTextBoxColumn.Name = "DescriptionTextBoxColumn"
        '
        'IPAddressIPAddressColumn
        '
        Me.IPAddressIPAddressColumn.HeaderText = "IP Address"
        Me.IPAddressIPAddressColumn.Name = "IPAddressIPAddressColumn"
        '
        'SubNetMaskIPAddressColumn
        '
        Me.SubNetMaskIPAddressColumn.HeaderText = "SubNet Mask"
        Me.SubNetMaskIPAddressColumn.Name = "SubNetMaskIPAddressColumn"
        '
        'GatewayIPAddressColumn
        '
        Me.GatewayIPAddressColumn.HeaderText = "Gateway"
        Me.GatewayIPAddressColumn.Name = "GatewayIPAddressColumn"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "IED Name"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 62
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Access Point"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.Width = 62
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "LD Instance"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.Width = 62
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "LN Prefix"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.Width = 62
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.HeaderText = "LN Class"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.Width = 62
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "LN Instance"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.Width = 63
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.HeaderText = "Description"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.Width = 62
        '
        'DataGridViewIPAddressColumn1
        '
        Me.DataGridViewIPAddressColumn1.HeaderText = "IP Address"
        Me.DataGridViewIPAddressColumn1.Name = "DataGridViewIPAddressColumn1"
        Me.DataGridViewIPAddressColumn1.Width = 62
        '
        'DataGridViewIPAddressColumn2
        '
        Me.DataGridViewIPAddressColumn2.HeaderText = "SubNet Mask"
        Me.DataGridViewIPAddressColumn2.Name = "DataGridViewIPAddressColumn2"
        Me.DataGridViewIPAddressColumn2.Width = 62
        '
        'DataGridViewIPAddressColumn3
        '
        Me.DataGridViewIPAddressColumn3.HeaderText = "Gateway"
        Me.DataGridViewIPAddressColumn3.Name = "DataGridViewIPAddressColumn3"
        Me.DataGridViewIPAddressColumn3.Width = 62
        '
        'ReportControlBlockView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.PanelGroup)
        Me.Name = "ReportControlBlockView"
        Me.Size = New System.Drawing.Size(674, 803)
        Me.ReportControlBlockContextMenuStrip.ResumeLayout(False)
        Me.PanelGroup.ContentPanel.ResumeLayout(False)
        Me.PanelGroup.ContentPanel.PerformLayout()
        Me.ReportControlBlockTableLayoutPanel.ResumeLayout(False)
        Me.ReportControlBlockTableLayoutPanel.PerformLayout()
        Me.ReportParametersCollapsiblePanel.ContentPanel.ResumeLayout(False)
        Me.ReportParametersCollapsiblePanel.ContentPanel.PerformLayout()
        Me.ReportParametersTableLayoutPanel.ResumeLayout(False)
        Me.ReportParametersTableLayoutPanel.PerformLayout()
        CType(Me.ConfigurationRevisionNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InstancesNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BufferTimeNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IntegrityPeriodNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.ResumeLayout(False)
        Me.TriggerOptionsCollapsiblePanel.ContentPanel.PerformLayout()
        Me.TriggerOptionsTableLayoutPanel.ResumeLayout(False)
        Me.TriggerOptionsTableLayoutPanel.PerformLayout()
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.ResumeLayout(False)
        Me.OptionalFieldsCollapsiblePanel.ContentPanel.PerformLayout()
        Me.OptionalFieldsTableLayoutPanel.ResumeLayout(False)
        Me.OptionalFieldsTableLayoutPanel.PerformLayout()
        Me.ReportClientsCollapsiblePanel.ContentPanel.ResumeLayout(False)
        Me.ReportClientsCollapsiblePanel.ContentPanel.PerformLayout()
        Me.ReportClientsTableLayoutPanel.ResumeLayout(False)
        CType(Me.ReportClientsDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PanelGroup As CollapsibleControlsLib.CollapsiblePanelGroup
    Friend WithEvents ReportControlBlockTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReportParametersCollapsiblePanel As CollapsibleControlsLib.CollapsiblePanel
    Friend WithEvents TriggerOptionsCollapsiblePanel As CollapsibleControlsLib.CollapsiblePanel
    Friend WithEvents OptionalFieldsCollapsiblePanel As CollapsibleControlsLib.CollapsiblePanel
    Friend WithEvents ReportClientsCollapsiblePanel As CollapsibleControlsLib.CollapsiblePanel
    Friend WithEvents ReportParametersTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReportNameLabel As System.Windows.Forms.Label
    Friend WithEvents ReportTypeLabel As System.Windows.Forms.Label
    Friend WithEvents ReportIdLabel As System.Windows.Forms.Label
    Friend WithEvents DatasetReferenceLabel As System.Windows.Forms.Label
    Friend WithEvents ConfigurationRevisionLabel As System.Windows.Forms.Label
    Friend WithEvents InstancesLabel As System.Windows.Forms.Label
    Friend WithEvents BufferTimeLabel As System.Windows.Forms.Label
    Friend WithEvents IntegrityPeriodLabel As System.Windows.Forms.Label
    Friend WithEvents ReportNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportIdTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ReportTypeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DatasetReferenceComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ConfigurationRevisionNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents InstancesNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents BufferTimeNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents IntegrityPeriodNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents TriggerOptionsTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DataChangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents QualityChangeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DataUpdateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PeriodCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents GeneralInterrogationCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents OptionalFieldsTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents SequenceNumberCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TimestampCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReasonCodeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DatasetCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents DatasetReferenceCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ConfigReferenceCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents EntryIdCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents BufferOverflowCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReportControlBlockContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddReportClientToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ModifyReportClientToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteReportClientToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GetIPDetailsReportClientToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn7 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewIPAddressColumn1 As DataGridViewIPAddressColumn
    Friend WithEvents DataGridViewIPAddressColumn2 As DataGridViewIPAddressColumn
    Friend WithEvents DataGridViewIPAddressColumn3 As DataGridViewIPAddressColumn
    Friend WithEvents ReportClientsTableLayoutPanel As TableLayoutPanel
    Friend WithEvents ReportClientsDataGridView As DataGridView
    Friend WithEvents IEDNameTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents AccessPointTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents LDInstanceTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents LNPrefixTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents LNClassTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents LNInstanceTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents DescriptionTextBoxColumn As DataGridViewTextBoxColumn
    Friend WithEvents IPAddressIPAddressColumn As DataGridViewIPAddressColumn
    Friend WithEvents SubNetMaskIPAddressColumn As DataGridViewIPAddressColumn
    Friend WithEvents GatewayIPAddressColumn As DataGridViewIPAddressColumn
End Class
