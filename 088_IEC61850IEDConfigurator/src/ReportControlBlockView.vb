' Provides the editor panel for one report control block. ReadScratchPad copies a
' cReport_Control_Block into the controls and keeps the sibling reports, datasets, edition and IED
' name for later handlers. UpdateScratchPad copies the controls back into a block object. Optional
' attributes such as buffer time, integrity period, trigger options and optional fields are shown
' only when the report defines them, and they are written back only while their control is
' visible. Editions after 1 add a report name, an instance count and a report-client grid, edited
' row by row through a context menu and per-column key filters. Edits go to the owning
' frmMCLEditor, and error providers mark invalid report IDs, names and dataset references.
Option Explicit On
Option Infer Off
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports MCLLib
Imports SCLLib

''' <summary>
''' The class depends on the frmMCLEditor passed to New for data-change marking, the manual edit
''' mode flag, the selected tree node text and the SCL file used for IP lookups.
''' </summary>
Public Class ReportControlBlockView

#Region "Variable Declarations"
    ''' <summary>
    ''' Each error provider field holds the marker currently shown for its control. ShowErrorMarker
    ''' replaces it through ByRef, and the validation handlers dispose it once the input is
    ''' accepted.
    ''' </summary>
    Private DatasetReferenceErrorProvider As cMCL_ErrorProvider = Nothing
    Private ReportIdErrorProvider As cMCL_ErrorProvider = Nothing
    Private ReportNameErrorProvider As cMCL_ErrorProvider = Nothing
    ''' <summary>
    ''' Holds the cell value captured in CellBeginEdit. CellEndEdit restores it when an edited IED
    ''' name, LD instance or LN class is rejected.
    ''' </summary>
    Private lastReportClientData As String = String.Empty
    ''' <summary>
    ''' Holds the instance count captured when InstancesNumericUpDown gains focus. It is restored if
    ''' the user declines to delete surplus clients on Leave, and it is reset to zero after every
    ''' Leave.
    ''' </summary>
    Private lastReportClientInstances As Decimal = Decimal.Zero
    ''' <summary>
    ''' Holds the report name captured when the name box is entered. Leave compares the new text
    ''' against it to detect a rename, and restores it on empty or duplicate input.
    ''' </summary>
    Private lastReportName As String = String.Empty
    Private mainContainer As frmMCLEditor
    ''' <summary>
    ''' ReadScratchPad stores these values, and the later event handlers read them. Edition checks
    ''' compare against Edition_1, so every other edition takes the edition 2 paths.
    ''' </summary>
    Private iecEdition As MCLLib.IEC_Edition = Nothing
    Private isScdFile As Boolean
    Private iedName As String
    ''' <summary>
    ''' Holds every report control block passed to ReadScratchPad. The rename handlers search it by
    ''' SCL_Name, and search it by location for duplicate names.
    ''' </summary>
    Private reports As cReport_Control_Block()
    Private datasets As cDataset()
    Private areDatasetsConfigurable As Boolean
    Private toolTip As New gPopup.gToolTip
    ''' <summary>
    ''' Sets the configuration revision step applied when the dataset reference changes. Editions
    ''' after 1 use 10000. The edition 1 path keeps the dataset handler's initial step of 1.
    ''' </summary>
    Private Const CONF_REV_INCREMENT_RCB_ED_2 As Integer = 10000
    Private Const CONF_REV_INCREMENT_RCB_ED_1 As Integer = 1
#End Region 'Variable Declaration


#Region "New Instance"

    ''' <summary>
    ''' The owning editor is stored before InitializeComponent, so handlers that fire while the
    ''' designer sets properties can already reach it. The shared pop-up tooltip is then set to
    ''' fade, use a gradient, stay for a display time of 8000 and sit at the top right.
    ''' </summary>
    Public Sub New(ByVal parent As frmMCLEditor)
        mainContainer = parent
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        toolTip.UseFading = True
        toolTip.UseGradientBackground = True
        toolTip.DisplayTime = 8000
        toolTip.Placement = gPopup.gPopup.enumPlacement.TopRight

    End Sub

    ''' <summary>
    ''' The caller supplies the menu; this view only attaches it to the dataset reference combo box.
    ''' </summary>
    Public Sub SetDatasetContextMenuStrip(ByVal contextMenu As ContextMenuStrip)
        DatasetReferenceComboBox.ContextMenuStrip = contextMenu
    End Sub

    Public Property Title() As String
        Get
            Return PanelGroup.Title
        End Get
        Set(ByVal NewTitle As String)
            PanelGroup.Title = NewTitle
        End Set
    End Property

    ''' <summary>
    ''' Sizes the scroll area to the panel group's preferred size at load. The user control then
    ''' shows scroll bars rather than clipping the panel.
    ''' </summary>
    Private Sub ReportControlBlockView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.AutoScrollMinSize = PanelGroup.PreferredSize
    End Sub

    ''' <summary>
    ''' Resizes the scroll area again whenever the panel group's minimum size changes, for example
    ''' when a collapsible panel opens or closes.
    ''' </summary>
    Private Sub PanelGroup_MinSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PanelGroup.MinSizeChanged
        Me.AutoScrollMinSize = PanelGroup.PreferredSize
    End Sub

#End Region 'New Instance

#Region "Read from scratchpad"

    ''' <summary>
    ''' Loads one report in a fixed order. The dataset list is filled first so the stored reference
    ''' can be matched, followed by the ID, type and revision. The fields for editions after 1 come
    ''' next, then the optional numeric attributes, and finally the trigger options and optional
    ''' fields.
    ''' </summary>
    Public Sub ReadScratchPad(ByVal report As cReport_Control_Block, ByVal reports As cReport_Control_Block(), ByVal datasets As cDataset(), ByVal areDatasetsConfigurable As Boolean, ByVal iedName As String, ByVal iecEdition As MCLLib.IEC_Edition, ByVal isScdFile As Boolean)
        Me.iecEdition = iecEdition
        Me.isScdFile = isScdFile
        Me.iedName = iedName

        Me.datasets = datasets
        Me.reports = reports
        Me.areDatasetsConfigurable = areDatasetsConfigurable

        ' Disposes the markers left by the previously shown report, so they do not stay on this
        ' one.
        If DatasetReferenceErrorProvider IsNot Nothing Then
            DatasetReferenceErrorProvider.Dispose()
        End If
        If ReportIdErrorProvider IsNot Nothing Then
            ReportIdErrorProvider.Dispose()
        End If

        ' Clears both the selection and the text before refilling the list, so a reference from
        ' the last report cannot remain in the editable text.
        DatasetReferenceComboBox.SelectedItem = Nothing
        DatasetReferenceComboBox.Text = String.Empty
        InitializeDatasetsReferenceComboBox(report, datasets, iedName, report.SCL_Name)

        ReportIdTextBox.Text = report.Report_id

        ' These strings must match the combo box items exactly. UpdateScratchPad reads the type
        ' back by comparing the selection with "Buffered".
        ReportTypeComboBox.SelectedItem = IIf(report.Buffered, "Buffered", "Unbuffered")

        ' If report.Dataset is not among the items built for this control block's location,
        ' SelectedItem stays Nothing. The check below uses that to flag the reference as invalid.
        DatasetReferenceComboBox.SelectedItem = report.Dataset
        ' The revision is written after the dataset selection. The dataset change handler raises
        ' the revision on text changes unless the editor's IsBlockChangeMarker is set.
        ReadWriteHelper.WriteNumberValue(ConfigurationRevisionNumericUpDown, report.ConfRev)
        ' Called directly so the ID is validated on every load. When the new report's ID equals
        ' the previous one, TextChanged does not fire and would not run the check.
        ProcessReportIDForErrors(ReportIdTextBox, New System.EventArgs)

        If Not String.IsNullOrEmpty(report.Dataset) AndAlso DatasetReferenceComboBox.SelectedItem Is Nothing Then
            'Display an error message if the dataset reference is invalid
            DatasetReferenceComboBox.Text = report.Dataset
            ShowErrorMarker(DatasetReferenceErrorProvider, DatasetReferenceComboBox, cMCL_ErrorProvider.Error_type.Dataset_ref_invalid)
        End If

        If Not iecEdition = MCLLib.IEC_Edition.Edition_1 Then
            ReportNameTextBox.Text = report.Name

            ' An undefined RptEnabled disables the instance count and client grid. A defined one
            ' enables them only in manual edit mode; otherwise their state is left as it was.
            If report.RptEnabled_ed2.IsDefined Then
                If mainContainer.In_Manual_edit_mode Then
                    EnableRptEblControls()
                End If
            Else
                DisableRptEblControls()
            End If

            'Update clients list
            ReportClientsDataGridView.ColumnCount = 10
            ' The ten columns are filled in a fixed order: IED name, access point, LD instance, LN
            ' prefix, LN class, LN instance, description, IP address, subnet mask and gateway.
            ' UpdateScratchPad reads them back by the same indices, so both methods must change
            ' together.
            ReportClientsDataGridView.Rows.Clear()
            Dim defaultClientName As String = My.Resources.VALUE_REPORT_CLIENT
            For Each client As cReport_ClientLN In report.RptEnabled_ed2.ReportClients
                Dim row_index As Integer = ReportClientsDataGridView.Rows.Add
                ' Row headers are numbered from 1, so the row at index 2 shows the client resource
                ' text followed by 3.
                ReportClientsDataGridView.Rows(row_index).HeaderCell.Value = defaultClientName & (row_index + 1).ToString
                ReportClientsDataGridView.Item(0, row_index).Value = client.IEDName
                ReportClientsDataGridView.Item(1, row_index).Value = client.APRef
                ReportClientsDataGridView.Item(2, row_index).Value = client.LD_inst
                ReportClientsDataGridView.Item(3, row_index).Value = client.LN_prefix
                ReportClientsDataGridView.Item(4, row_index).Value = client.LN_class
                ReportClientsDataGridView.Item(5, row_index).Value = client.LN_inst
                ReportClientsDataGridView.Item(6, row_index).Value = client.Description
                ReportClientsDataGridView.Item(7, row_index).Value = client.Address.IPAddress
                ReportClientsDataGridView.Item(8, row_index).Value = client.Address.SubNetMask
                ReportClientsDataGridView.Item(9, row_index).Value = client.Address.Gateway
                ' Grey marks a locked row. Modify and Add turn a row white, and RowLeave or
                ' leaving the grid turns it grey again.
                ReportClientsDataGridView.Rows(row_index).DefaultCellStyle.BackColor = Color.LightGray
            Next

            'Update instances
            InstancesNumericUpDown.Maximum = IIf(report.Buffered, 4, 8)
            ' The maximum was set just above from the report type: 4 instances for a buffered
            ' report and 8 for an unbuffered one.
            ReadWriteHelper.WriteNumberValue(InstancesNumericUpDown, report.RptEnabled_ed2.Max)

        End If

        ' Integrity period and buffer time are shown only when the report defines them, and hidden
        ' controls are zeroed. UpdateScratchPad writes these values only while the control is
        ' visible, so an undefined value is not added on save.
        If report.IntgPd.HasValue Then
            IntegrityPeriodNumericUpDown.Visible = True
            IntegrityPeriodLabel.Visible = True
            IntegrityPeriodNumericUpDown.Value = report.IntgPd.Value
        Else
            IntegrityPeriodNumericUpDown.Visible = False
            IntegrityPeriodLabel.Visible = False
            IntegrityPeriodNumericUpDown.Value = Decimal.Zero
        End If

        If report.BufTime.HasValue Then
            BufferTimeNumericUpDown.Visible = True
            BufferTimeLabel.Visible = True
            BufferTimeNumericUpDown.Value = report.BufTime.Value
        Else
            BufferTimeNumericUpDown.Visible = False
            BufferTimeLabel.Visible = False
            BufferTimeNumericUpDown.Value = Decimal.Zero
        End If
        ReadScratchPadForTriggerOptions(report.Trigger_options)
        ReadScratchPadForOptionalFields(report.Option_fields)
        ' This must follow ReadScratchPadForTriggerOptions because that call sets PeriodCheckBox.
        ' If the report defines the period trigger option and the box was already unchecked, no
        ' CheckedChanged fires, so the integrity period is disabled and zeroed here explicitly.
        If report.Trigger_options IsNot Nothing AndAlso report.Trigger_options.Integrity_period.HasValue AndAlso PeriodCheckBox.Checked = False Then
            IntegrityPeriodNumericUpDown.Enabled = False
            IntegrityPeriodNumericUpDown.Value = Decimal.Zero
        End If
    End Sub

    ''' <summary>
    ''' Shows one checkbox for each trigger option the report defines, ticked to its value, and
    ''' hides the undefined ones. The panel is hidden first and shown again only if at least one
    ''' option was defined. A Nothing argument leaves the panel hidden and returns before any
    ''' checkbox is touched.
    ''' </summary>
    Private Sub ReadScratchPadForTriggerOptions(ByVal triggerOptions As cReport_Trig_ops)
        Dim somethingIsDefined As Boolean = False
        TriggerOptionsCollapsiblePanel.Visible = False

        If triggerOptions Is Nothing Then
            Exit Sub
        End If

        If triggerOptions.Data_change.HasValue Then
            DataChangeCheckBox.Visible = True
            DataChangeCheckBox.Checked = triggerOptions.Data_change.Value
            somethingIsDefined = True
        Else
            DataChangeCheckBox.Visible = False
        End If

        If triggerOptions.Quality_change.HasValue Then
            QualityChangeCheckBox.Visible = True
            QualityChangeCheckBox.Checked = triggerOptions.Quality_change.Value
            somethingIsDefined = True
        Else
            QualityChangeCheckBox.Visible = False
        End If

        If triggerOptions.Data_update.HasValue Then
            DataUpdateCheckBox.Visible = True
            DataUpdateCheckBox.Checked = triggerOptions.Data_update.Value
            somethingIsDefined = True
        Else
            DataUpdateCheckBox.Visible = False
        End If

        If triggerOptions.Integrity_period.HasValue Then
            PeriodCheckBox.Visible = True
            PeriodCheckBox.Checked = triggerOptions.Integrity_period.Value
            somethingIsDefined = True
        Else
            PeriodCheckBox.Visible = False
        End If

        If triggerOptions.General_interrogation.HasValue Then
            GeneralInterrogationCheckBox.Visible = True
            GeneralInterrogationCheckBox.Checked = triggerOptions.General_interrogation.Value
            somethingIsDefined = True
        Else
            GeneralInterrogationCheckBox.Visible = False
        End If

        If somethingIsDefined Then
            TriggerOptionsCollapsiblePanel.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Applies the trigger-option pattern to the eight optional fields. Each defined field gets a
    ''' visible checkbox set to its value, and the panel reappears only when at least one field was
    ''' defined. A Nothing argument returns with the panel hidden.
    ''' </summary>
    Private Sub ReadScratchPadForOptionalFields(ByVal optFields As cReport_Opt_fields)

        Dim somethingIsDefined As Boolean = False
        OptionalFieldsCollapsiblePanel.Visible = False

        If optFields Is Nothing Then
            Exit Sub
        End If

        If optFields.Seq_num_included.HasValue Then
            SequenceNumberCheckBox.Visible = True
            SequenceNumberCheckBox.Checked = optFields.Seq_num_included.Value
            somethingIsDefined = True
        Else
            SequenceNumberCheckBox.Visible = False
        End If

        If optFields.Timestamp_included.HasValue Then
            TimestampCheckBox.Visible = True
            TimestampCheckBox.Checked = optFields.Timestamp_included.Value
            somethingIsDefined = True
        Else
            TimestampCheckBox.Visible = False
        End If

        If optFields.Reason_code_included.HasValue Then
            ReasonCodeCheckBox.Visible = True
            ReasonCodeCheckBox.Checked = optFields.Reason_code_included.Value
            somethingIsDefined = True
        Else
            ReasonCodeCheckBox.Visible = False
        End If

        If optFields.Dataset_included.HasValue Then
            DatasetCheckBox.Visible = True
            DatasetCheckBox.Checked = optFields.Dataset_included.Value
            somethingIsDefined = True
        Else
            DatasetCheckBox.Visible = False
        End If

        If optFields.DataRef_included.HasValue Then
            DatasetReferenceCheckBox.Visible = True
            DatasetReferenceCheckBox.Checked = optFields.DataRef_included.Value
            somethingIsDefined = True
        Else
            DatasetReferenceCheckBox.Visible = False
        End If

        If optFields.Config_revision_included.HasValue Then
            ConfigReferenceCheckBox.Visible = True
            ConfigReferenceCheckBox.Checked = optFields.Config_revision_included.Value
            somethingIsDefined = True
        Else
            ConfigReferenceCheckBox.Visible = False
        End If

        If optFields.EntryID_included.HasValue Then
            EntryIdCheckBox.Visible = True
            EntryIdCheckBox.Checked = optFields.EntryID_included.Value
            somethingIsDefined = True
        Else
            EntryIdCheckBox.Visible = False
        End If

        If optFields.Buffer_overflow_included.HasValue Then
            BufferOverflowCheckBox.Visible = True
            BufferOverflowCheckBox.Checked = optFields.Buffer_overflow_included.Value
            somethingIsDefined = True
        Else
            BufferOverflowCheckBox.Visible = False
        End If

        If somethingIsDefined Then
            OptionalFieldsCollapsiblePanel.Visible = True
        End If
    End Sub

#End Region 'Read from scratchpad

#Region "Enable/Disable RptEnbl controls"

    ''' <summary>
    ''' Unlocks the instance count and the client grid. ReadScratchPad calls this only for a defined
    ''' RptEnabled in manual edit mode. Individual rows stay locked until Modify or Add unlocks
    ''' them.
    ''' </summary>
    Public Sub EnableRptEblControls()
        InstancesNumericUpDown.Enabled = True
        ReportClientsDataGridView.Enabled = True
    End Sub

    Private Sub DisableRptEblControls()
        InstancesNumericUpDown.Enabled = False
        ReportClientsDataGridView.Enabled = False
    End Sub

#End Region

#Region "Update scratchpad"

    ''' <summary>
    ''' Writes the controls into Report, the reverse of ReadScratchPad. Most values are copied as
    ''' they stand. Buffer time and integrity period are written only while visible. For editions
    ''' after 1, the name is stored, and the client list is rebuilt from the grid only when
    ''' RptEnabled is defined.
    ''' </summary>
    Public Sub UpdateScratchPad(ByVal Report As cReport_Control_Block)

        ' For edition 2, an empty ID is stored as Nothing. For edition 1, and for any other
        ' edition, the empty text is stored as it stands.
        If String.IsNullOrEmpty(ReportIdTextBox.Text) AndAlso iecEdition = MCLLib.IEC_Edition.Edition_2 Then
            Report.Report_id = Nothing
        Else
            Report.Report_id = ReportIdTextBox.Text
        End If

        If BufferTimeNumericUpDown.Visible Then
            ' Convert.ToUInt32 rounds the control's decimal to a whole number using banker's
            ' rounding, so 2.5 becomes 2 and 3.5 becomes 4.
            Report.BufTime = Convert.ToUInt32(BufferTimeNumericUpDown.Value)
        End If

        If IntegrityPeriodNumericUpDown.Visible Then
            Report.IntgPd = Convert.ToUInt32(IntegrityPeriodNumericUpDown.Value)
        End If


        ' The type is set to buffered only when the selected item is exactly "Buffered", the text
        ' ReadScratchPad selects for buffered reports.
        Report.Buffered = (ReportTypeComboBox.SelectedItem.ToString = "Buffered")

        Report.Dataset = CType(DatasetReferenceComboBox.SelectedItem, String)

        ReadWriteHelper.ReadNumberValue(ConfigurationRevisionNumericUpDown, Report.ConfRev)

        ' A reference outside the list leaves SelectedItem Nothing, so the combo box text is
        ' stored instead. This keeps a reference that ReadScratchPad flagged as invalid rather
        ' than blanking it.
        If String.IsNullOrEmpty(Report.Dataset) Then
            Report.Dataset = DatasetReferenceComboBox.Text
        End If

        If Not iecEdition = MCLLib.IEC_Edition.Edition_1 Then
            Report.Name = ReportNameTextBox.Text

            If Report.RptEnabled_ed2.IsDefined Then
                ReadWriteHelper.ReadNumberValue(InstancesNumericUpDown, Report.RptEnabled_ed2.Max)

                Dim i, numberOfClients As Integer
                Dim row As DataGridViewRow

                ' Holds the last row index, not the count. With 3 rows, the loop below runs for i
                ' = 0, 1 and 2.
                numberOfClients = ReportClientsDataGridView.Rows.Count - 1
                i = -1

                ' The list is cleared and rebuilt in grid order, so deleted rows disappear and
                ' list index i always matches row index i.
                Report.RptEnabled_ed2.ReportClients.Clear()
                For i = 0 To numberOfClients
                    row = ReportClientsDataGridView.Rows(i)
                    Report.RptEnabled_ed2.ReportClients.Add(New cReport_ClientLN)
                    ' Cells are read by the same column indices ReadScratchPad wrote. A cell whose
                    ' value is Nothing stores Nothing in the client.
                    Report.RptEnabled_ed2.ReportClients(i).IEDName = CType(row.Cells(0).Value, String)
                    Report.RptEnabled_ed2.ReportClients(i).APRef = CType(row.Cells(1).Value, String)
                    Report.RptEnabled_ed2.ReportClients(i).LD_inst = CType(row.Cells(2).Value, String)
                    Report.RptEnabled_ed2.ReportClients(i).LN_prefix = CType(row.Cells(3).Value, String)
                    Report.RptEnabled_ed2.ReportClients(i).LN_class = CType(row.Cells(4).Value, String)
                    Report.RptEnabled_ed2.ReportClients(i).LN_inst = CType(row.Cells(5).Value, String)
                    Report.RptEnabled_ed2.ReportClients(i).Description = CType(row.Cells(6).Value, String)
                    Report.RptEnabled_ed2.ReportClients(i).Address.IPAddress = CType(row.Cells(7).Value, String)
                    Report.RptEnabled_ed2.ReportClients(i).Address.SubNetMask = CType(row.Cells(8).Value, String)
                    Report.RptEnabled_ed2.ReportClients(i).Address.Gateway = CType(row.Cells(9).Value, String)
                    row = Nothing
                Next
            End If
        End If

        ' Trigger options and optional fields are written last. Each creates its container object
        ' only when one of its checkboxes is visible.
        UpdateScratchPadTriggerOptions(Report)
        UpdateScratchPadOptionalFields(Report)
    End Sub

    ''' <summary>
    ''' Writes each visible trigger checkbox into Trigger_options, creating the object the first
    ''' time it is needed. A hidden checkbox leaves its option untouched, so an option absent on
    ''' read is not added on save.
    ''' </summary>
    Private Sub UpdateScratchPadTriggerOptions(ByVal Report As cReport_Control_Block)
        If DataChangeCheckBox.Visible Then
            If Report.Trigger_options Is Nothing Then
                Report.Trigger_options = New cReport_Trig_ops
            End If
            Report.Trigger_options.Data_change = DataChangeCheckBox.Checked
        End If

        If QualityChangeCheckBox.Visible Then
            If Report.Trigger_options Is Nothing Then
                Report.Trigger_options = New cReport_Trig_ops
            End If
            Report.Trigger_options.Quality_change = QualityChangeCheckBox.Checked
        End If

        If DataUpdateCheckBox.Visible Then
            If Report.Trigger_options Is Nothing Then
                Report.Trigger_options = New cReport_Trig_ops
            End If
            Report.Trigger_options.Data_update = DataUpdateCheckBox.Checked
        End If

        If PeriodCheckBox.Visible Then
            If Report.Trigger_options Is Nothing Then
                Report.Trigger_options = New cReport_Trig_ops
            End If
            Report.Trigger_options.Integrity_period = PeriodCheckBox.Checked
        End If

        If GeneralInterrogationCheckBox.Visible Then
            If Report.Trigger_options Is Nothing Then
                Report.Trigger_options = New cReport_Trig_ops
            End If
            Report.Trigger_options.General_interrogation = GeneralInterrogationCheckBox.Checked
        End If
    End Sub

    ''' <summary>
    ''' Uses the same rule for the eight optional fields. Only visible checkboxes are written, and
    ''' Option_fields is created on first need.
    ''' </summary>
    Private Sub UpdateScratchPadOptionalFields(ByVal Report As cReport_Control_Block)
        If SequenceNumberCheckBox.Visible Then
            If Report.Option_fields Is Nothing Then
                Report.Option_fields = New cReport_Opt_fields
            End If
            Report.Option_fields.Seq_num_included = SequenceNumberCheckBox.Checked
        End If

        If TimestampCheckBox.Visible Then
            If Report.Option_fields Is Nothing Then
                Report.Option_fields = New cReport_Opt_fields
            End If
            Report.Option_fields.Timestamp_included = TimestampCheckBox.Checked
        End If

        If ReasonCodeCheckBox.Visible Then
            If Report.Option_fields Is Nothing Then
                Report.Option_fields = New cReport_Opt_fields
            End If
            Report.Option_fields.Reason_code_included = ReasonCodeCheckBox.Checked
        End If

        If DatasetCheckBox.Visible Then
            If Report.Option_fields Is Nothing Then
                Report.Option_fields = New cReport_Opt_fields
            End If
            Report.Option_fields.Dataset_included = DatasetCheckBox.Checked
        End If

        If DatasetReferenceCheckBox.Visible Then
            If Report.Option_fields Is Nothing Then
                Report.Option_fields = New cReport_Opt_fields
            End If
            Report.Option_fields.DataRef_included = DatasetReferenceCheckBox.Checked
        End If

        If ConfigReferenceCheckBox.Visible Then
            If Report.Option_fields Is Nothing Then
                Report.Option_fields = New cReport_Opt_fields
            End If
            Report.Option_fields.Config_revision_included = ConfigReferenceCheckBox.Checked
        End If

        If EntryIdCheckBox.Visible Then
            If Report.Option_fields Is Nothing Then
                Report.Option_fields = New cReport_Opt_fields
            End If
            Report.Option_fields.EntryID_included = EntryIdCheckBox.Checked
        End If

        If BufferOverflowCheckBox.Visible Then
            If Report.Option_fields Is Nothing Then
                Report.Option_fields = New cReport_Opt_fields
            End If
            Report.Option_fields.Buffer_overflow_included = BufferOverflowCheckBox.Checked
        End If
    End Sub

#End Region 'Update scratchpad

#Region "Datasets"
    ''' <summary>
    ''' Fills the list only with datasets whose SCL_Dataset_Location equals the report's
    ''' SCL_ControlBlock_Location, each prefixed with iedNamePrefix. DatasetControl_MouseEnter finds
    ''' a dataset by rebuilding the same iedName plus Full_MMS_Dataset_name string.
    ''' </summary>
    Private Sub InitializeDatasetsReferenceComboBox(ByVal Report As cReport_Control_Block, ByVal datasetList() As cDataset, ByVal iedNamePrefix As String, ByVal ControlBlockName As String)
        DatasetReferenceComboBox.Items.Clear()

        For Each dataset_item As cDataset In datasetList
            If String.Equals(dataset_item.SCL_Dataset_Location, Report.SCL_ControlBlock_Location) Then
                DatasetReferenceComboBox.Items.Add(iedNamePrefix + dataset_item.Full_MMS_Dataset_name)
            End If
        Next
    End Sub
#End Region

#Region "Instances/Clients datagird"

    ''' <summary>
    ''' Remembers the count on entry so Leave can put it back.
    ''' </summary>
    Private Sub InstancesNumericUpDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles InstancesNumericUpDown.Enter
        lastReportClientInstances = InstancesNumericUpDown.Value
    End Sub

    ''' <summary>
    ''' Reconciles the instance count with the client rows when the box loses focus. For example, a
    ''' value of 2 with 4 rows asks to delete 2 rows; Yes removes indices 3 and 2, and No restores
    ''' the value saved on Enter. A value of 5 with 3 rows asks to add clients; Yes calls
    ''' AddDefaultClient for i = 3 and 4.
    ''' </summary>
    Private Sub InstancesNumericUpDown_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles InstancesNumericUpDown.Leave
        Dim numericUpDownControl As NumericUpDown = CType(sender, NumericUpDown)

        If numericUpDownControl.Value < ReportClientsDataGridView.RowCount Then
            Dim msg As String = String.Format(My.Resources.MSGBOX_CLIENTS_EXCEED_INSTANCES, (ReportClientsDataGridView.RowCount - numericUpDownControl.Value))
            Dim delRow As Boolean = (System.Windows.Forms.DialogResult.Yes = cApplicationMessageBox.Show(msg, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation))
            If delRow Then
                ' Rows are removed from the end backwards, so the indices of rows still to be
                ' removed do not shift.
                For i As Integer = ReportClientsDataGridView.RowCount - 1 To CInt(numericUpDownControl.Value) Step -1
                    ReportClientsDataGridView.Rows.RemoveAt(i)
                Next
            Else
                ' ValueChanged is detached while the old value is restored, so the restore is not
                ' flagged as a data change.
                RemoveHandler InstancesNumericUpDown.ValueChanged, AddressOf SomethingHasChanged
                numericUpDownControl.Value = lastReportClientInstances
                AddHandler InstancesNumericUpDown.ValueChanged, AddressOf SomethingHasChanged
            End If
        ElseIf numericUpDownControl.Value > ReportClientsDataGridView.RowCount Then
            Dim msg As String = My.Resources.NumberOfInstancesExceedsNumberOfClientEntries
            Dim addRow As Boolean = (System.Windows.Forms.DialogResult.Yes = cApplicationMessageBox.Show(msg, MessageBoxButtons.YesNo, MessageBoxIcon.Question))
            If addRow Then
                For i As Integer = ReportClientsDataGridView.RowCount To CInt(numericUpDownControl.Value - 1)
                    AddDefaultClient()
                Next
            End If
        End If
        ' Assigning Nothing to the Decimal field resets it to zero until the next Enter.
        lastReportClientInstances = Nothing
    End Sub
#End Region 'Instances/Clients datagird

#Region "Controls : datachanged/Cut-Copy-paste"
    ''' <summary>
    ''' Acts as the single sink for plain edits. Changes in every listed control, and key presses in
    ''' the three numeric boxes, go to the editor's Flag_data_changed with the control as sender.
    ''' </summary>
    Private Sub SomethingHasChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataChangeCheckBox.CheckedChanged, QualityChangeCheckBox.CheckedChanged, DataUpdateCheckBox.CheckedChanged, GeneralInterrogationCheckBox.CheckedChanged, SequenceNumberCheckBox.CheckedChanged, TimestampCheckBox.CheckedChanged, ReasonCodeCheckBox.CheckedChanged, DatasetCheckBox.CheckedChanged, DatasetReferenceCheckBox.CheckedChanged, ConfigReferenceCheckBox.CheckedChanged, EntryIdCheckBox.CheckedChanged, BufferOverflowCheckBox.CheckedChanged, PeriodCheckBox.CheckedChanged, ConfigurationRevisionNumericUpDown.ValueChanged, ReportNameTextBox.TextChanged, BufferTimeNumericUpDown.ValueChanged, BufferTimeNumericUpDown.KeyPress, IntegrityPeriodNumericUpDown.ValueChanged, IntegrityPeriodNumericUpDown.KeyPress, ReportIdTextBox.TextChanged, InstancesNumericUpDown.ValueChanged, InstancesNumericUpDown.KeyPress
        mainContainer.Flag_data_changed(sender)
    End Sub

    ''' <summary>
    ''' Unchecking the period trigger disables the integrity period and sets it to zero. Checking it
    ''' re-enables the value only while the checkbox itself is enabled, so a read-only view keeps
    ''' the period locked. The same event also reaches SomethingHasChanged.
    ''' </summary>
    Private Sub PeriodCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PeriodCheckBox.CheckedChanged
        If PeriodCheckBox.Checked Then
            If PeriodCheckBox.Enabled Then
                IntegrityPeriodNumericUpDown.Enabled = True
            End If
        Else
            IntegrityPeriodNumericUpDown.Enabled = False
            IntegrityPeriodNumericUpDown.Value = Decimal.Zero
        End If
    End Sub

    ''' <summary>
    ''' InstancesNumericUpDown.Enter and Leave are also handled by the instance-count handlers
    ''' above, so both handlers run on each of these events.
    ''' </summary>
    Private Sub CopyableControlHasEnter(ByVal sender As Object, ByVal e As EventArgs) Handles ConfigurationRevisionNumericUpDown.Enter, InstancesNumericUpDown.Enter
        mainContainer.CopyableControlHasEnter(sender, e)
    End Sub

    Private Sub CopyableControlHasLeave(ByVal sender As Object, ByVal e As EventArgs) Handles ConfigurationRevisionNumericUpDown.Leave, InstancesNumericUpDown.Leave
        mainContainer.CopyableControlHasLeave(sender, e)
    End Sub

#End Region 'Controls : datachanged/Cut-Copy-paste

#Region "DataGridView -Tooltip"

    ''' <summary>
    ''' Decides the grid's menu on each right-click. A column header (row -1, column 0 or more) gets
    ''' no menu. A cell or a row header gets the menu and selects that row. The top-left corner (row
    ''' and column -1) gets the menu but clears the selection.
    ''' </summary>
    Private Sub ReportClientsDataGridView_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles ReportClientsDataGridView.CellMouseDown
        If e.Button = MouseButtons.Right Then
            Dim dataGridView As DataGridView = CType(sender, DataGridView)

            Dim clickedOnCell As Boolean = Not e.RowIndex = -1
            Dim clickedOnHeader As Boolean = e.ColumnIndex = -1

            If Not clickedOnCell AndAlso Not clickedOnHeader Then
                dataGridView.ContextMenuStrip = Nothing
                Exit Sub
            End If

            dataGridView.ContextMenuStrip = ReportControlBlockContextMenuStrip

            If clickedOnCell Then
                Dim selectedColumnIndex As UInt16
                ' A row header reports column -1, which is not a valid cell index, so column 0 is
                ' used instead.
                selectedColumnIndex = CUShort(IIf(clickedOnHeader, 0, e.ColumnIndex))

                dataGridView.CurrentCell = dataGridView.Rows(e.RowIndex).Cells(selectedColumnIndex)
                dataGridView.Rows(e.RowIndex).Selected = True
            Else
                dataGridView.CurrentCell = Nothing
                For Each selectedRow As DataGridViewRow In dataGridView.SelectedRows
                    selectedRow.Selected = False
                Next
            End If
            dataGridView.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Any row the user leaves returns to read-only grey, so a row unlocked by Modify or Add stays
    ''' editable only until focus moves to another row.
    ''' </summary>
    Private Sub ReportClientsDataGridView_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ReportClientsDataGridView.RowLeave
        Dim dataGridView As DataGridView = CType(sender, DataGridView)

        dataGridView.Rows(e.RowIndex).ReadOnly = True
        dataGridView.Rows(e.RowIndex).DefaultCellStyle.BackColor = Color.LightGray
    End Sub

    ''' <summary>
    ''' Checks the finished cell by its header text, so these rules depend on the header captions.
    ''' IED name and LD instance revert to the pre-edit value when left as Nothing. LN class must be
    ''' exactly four characters, so XC reverts. An LN instance of Nothing becomes an empty string.
    ''' </summary>
    Private Sub ReportClientsDataGridView_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ReportClientsDataGridView.CellEndEdit
        Dim dataGridView As DataGridView = CType(sender, DataGridView)
        Dim curColumnHeaderText As String = dataGridView.Columns(e.ColumnIndex).HeaderText

        Select Case curColumnHeaderText
            Case "IED Name", "LD Instance"

                If dataGridView.Item(e.ColumnIndex, e.RowIndex).Value Is Nothing Then
                    dataGridView.Item(e.ColumnIndex, e.RowIndex).Value = lastReportClientData
                End If

            Case "LN Class"

                If dataGridView.Item(e.ColumnIndex, e.RowIndex).Value Is Nothing Then
                    dataGridView.Item(e.ColumnIndex, e.RowIndex).Value = lastReportClientData
                ElseIf dataGridView.Item(e.ColumnIndex, e.RowIndex).Value.ToString.Length <> 4 Then
                    dataGridView.Item(e.ColumnIndex, e.RowIndex).Value = lastReportClientData
                End If

            Case "LN Instance"

                If dataGridView.Item(e.ColumnIndex, e.RowIndex).Value Is Nothing Then
                    dataGridView.Item(e.ColumnIndex, e.RowIndex).Value = String.Empty
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Saves the cell's value before editing so CellEndEdit can restore it.
    ''' </summary>
    Private Sub ReportClientsDataGridView_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles ReportClientsDataGridView.CellBeginEdit
        Dim dataGridView As DataGridView = CType(sender, DataGridView)

        lastReportClientData = CType(dataGridView.Item(e.ColumnIndex, e.RowIndex).Value, String)
    End Sub

    ''' <summary>
    ''' Filters characters typed into a client cell by column and caret position, and setting
    ''' Handled drops the key. At position 0, IED name and LN prefix need a letter, access point and
    ''' LD instance need an alphanumeric, LN class needs an uppercase A to Z, and LN instance must
    ''' pass IsNaturalNumber. Backspace always passes.
    ''' </summary>
    Private Sub ReportClientsDataGridView_TBKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ReportClientsDataGridView.KeyPress
        ' The grid's own KeyPress also arrives here but fails this test. The filtering takes
        ' effect through the handler attached in EditingControlShowing.
        If TypeOf sender Is DataGridViewTextBoxEditingControl Then
            Dim tmpTB As DataGridViewTextBoxEditingControl = CType(sender, DataGridViewTextBoxEditingControl)
            Dim dataGridView As DataGridView = tmpTB.EditingControlDataGridView

            Dim curColumnHeaderText As String = dataGridView.Columns(dataGridView.CurrentCell.ColumnIndex).HeaderText

            If e.KeyChar = ControlChars.Back Then
                Exit Sub
            End If

            If tmpTB.SelectionStart = 0 Then
                Select Case curColumnHeaderText
                    Case "IED Name", "LN Prefix"
                        If Not cRegExpressions.IsAlpha(e.KeyChar) Then
                            e.Handled = True
                        End If
                    Case "Access Point", "LD Instance"
                        If Not cRegExpressions.IsAlphaNumeric(e.KeyChar, False) Then
                            e.Handled = True
                        End If
                    Case "LN Class"
                        If Not Regex.IsMatch(e.KeyChar, "[A-Z]") Then
                            e.Handled = True
                        End If
                    Case "LN Instance"
                        If Not cRegExpressions.IsNaturalNumber(e.KeyChar) Then
                            e.Handled = True
                        End If
                End Select
            Else
                Select Case curColumnHeaderText
                    Case "IED Name", "LN Prefix"
                        If Not cRegExpressions.IsAlphaNumeric(e.KeyChar, True) Then
                            e.Handled = True
                        End If
                    Case "Access Point", "LD Instance"
                        If Not cRegExpressions.IsAlphaNumeric(e.KeyChar, True) Then
                            e.Handled = True
                        End If
                    Case "LN Class"
                        ' After the first character, LN class accepts uppercase letters. It
                        ' accepts the digit 0 only when the text so far is exactly LLN, so LLN0
                        ' can be typed but XCB0 cannot.
                        If Not Regex.IsMatch(e.KeyChar, "[A-Z]|0") OrElse (e.KeyChar = "0" And tmpTB.Text <> "LLN") Then
                            e.Handled = True
                        End If
                    Case "LN Instance"
                        If Not cRegExpressions.IsWholeNumber(e.KeyChar) Then
                            e.Handled = True
                        End If
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' The grid reuses its editing text box across cells, so the handler is removed before it is
    ''' added. This keeps exactly one subscription and stops each key being checked twice.
    ''' </summary>
    Private Sub ReportClientsDataGridView_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles ReportClientsDataGridView.EditingControlShowing
        If TypeOf e.Control Is TextBox Then
            RemoveHandler CType(e.Control, TextBox).KeyPress, AddressOf ReportClientsDataGridView_TBKeyPress
            AddHandler CType(e.Control, TextBox).KeyPress, AddressOf ReportClientsDataGridView_TBKeyPress
        End If
    End Sub

    Private Sub ReportClientsDataGridView_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportClientsDataGridView.Enter
        Dim dataGridView As DataGridView = CType(sender, DataGridView)
        dataGridView.Focus()
    End Sub

    ''' <summary>
    ''' Leaving the grid clears the selection, relocks and greys the current row, and drops the
    ''' current cell, which ends any Modify or Add edit.
    ''' </summary>
    Private Sub ReportClientsDataGridView_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportClientsDataGridView.Leave
        Dim dataGridView As DataGridView = CType(sender, DataGridView)

        For Each selectedRow As DataGridViewRow In dataGridView.SelectedRows
            selectedRow.Selected = False
        Next

        If dataGridView.CurrentCell IsNot Nothing Then
            dataGridView.CurrentRow.ReadOnly = True
            dataGridView.CurrentRow.DefaultCellStyle.BackColor = Color.LightGray
            dataGridView.CurrentCell = Nothing
        End If
    End Sub

#End Region

#Region "Contextmenustrip (DataGridView)"

    ''' <summary>
    ''' Opens the client menu only for editions after 1 in manual edit mode. Every item is hidden
    ''' and disabled first. For an SCD file only the IP lookup is shown. Otherwise Add is enabled
    ''' while rows are fewer than the instance count (2 rows and 3 instances, for example), and
    ''' Delete and Modify need a selected row.
    ''' </summary>
    Private Sub ReportControlBlockContextMenuStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ReportControlBlockContextMenuStrip.Opening
        Dim ContextMenu As ContextMenuStrip = CType(sender, ContextMenuStrip)
        Dim sourceControl As Control = ContextMenu.SourceControl

        If iecEdition = MCLLib.IEC_Edition.Edition_1 Or Not mainContainer.In_Manual_edit_mode Then
            e.Cancel = True
            Exit Sub
        End If

        For Each menuItem As ToolStripItem In ContextMenu.Items
            Handle_MenuItem_state(menuItem, False, False)
        Next

        If ReferenceEquals(sourceControl, ReportClientsDataGridView) Then
            Dim itemsAreSelected As Boolean = Not ReportClientsDataGridView.SelectedRows.Count = 0
            If isScdFile Then
                Handle_MenuItem_state(GetIPDetailsReportClientToolStripMenuItem, True, itemsAreSelected)
            Else
                Handle_MenuItem_state(AddReportClientToolStripMenuItem, True, (ReportClientsDataGridView.Rows.Count < InstancesNumericUpDown.Value))
                Handle_MenuItem_state(DeleteReportClientToolStripMenuItem, True, itemsAreSelected)
                Handle_MenuItem_state(ModifyReportClientToolStripMenuItem, True, itemsAreSelected)
            End If

            ' Cleared so that the next CellMouseDown decides again whether the grid shows a menu.
            ReportClientsDataGridView.ContextMenuStrip = Nothing
        End If
    End Sub

    Private Sub Handle_MenuItem_state(ByRef Menu_item As ToolStripItem, ByVal Is_visible As Boolean, ByVal Is_enabled As Boolean)
        Menu_item.Visible = Is_visible
        Menu_item.Enabled = Is_enabled
    End Sub

    ''' <summary>
    ''' Deletes the current row and renumbers only the rows after it. Deleting index 1 of 4 rows
    ''' relabels the former clients 3 and 4 as clients 2 and 3. Client edits are marked through
    ''' SetDataChangeMarkerEd2.
    ''' </summary>
    Private Sub DeleteReportClientToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteReportClientToolStripMenuItem.Click
        Dim currentIndex As Integer = ReportClientsDataGridView.CurrentRow.Index
        Dim i As Integer = -1
        Dim defaultClientName As String = My.Resources.VALUE_REPORT_CLIENT

        ReportClientsDataGridView.Rows.RemoveAt(currentIndex)

        For i = currentIndex To ReportClientsDataGridView.Rows.Count - 1
            ReportClientsDataGridView.Rows(i).HeaderCell.Value = defaultClientName & (i + 1).ToString
        Next
        ReportClientsDataGridView.CurrentCell = Nothing
        mainContainer.SetDataChangeMarkerEd2()
    End Sub

    ''' <summary>
    ''' Unlocks the current row for editing and paints it white. RowLeave or leaving the grid locks
    ''' it again.
    ''' </summary>
    Private Sub ModifyReportClientToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModifyReportClientToolStripMenuItem.Click
        Dim currentIndex As Integer = ReportClientsDataGridView.CurrentRow.Index
        ReportClientsDataGridView.Rows(currentIndex).ReadOnly = False
        ReportClientsDataGridView.Rows(currentIndex).DefaultCellStyle.BackColor = Color.White
        ReportClientsDataGridView.CurrentCell.Selected = True
        mainContainer.SetDataChangeMarkerEd2()
    End Sub

    Private Sub AddReportClientToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddReportClientToolStripMenuItem.Click
        AddDefaultClient()
    End Sub

    ''' <summary>
    ''' Appends a row that is unlocked, white and current, and fills it with default values. The
    ''' client number is the new row count. The description template gets %d replaced by that number
    ''' and # by the current report name. With 2 existing rows, the new row is index 2 and is
    ''' labelled and described as client 3.
    ''' </summary>
    Private Sub AddDefaultClient()
        Dim curRowIndex As Integer = -1
        Dim clientNumber As UInt16 = 0

        ReportClientsDataGridView.Rows.Add()
        curRowIndex = ReportClientsDataGridView.Rows.Count - 1
        ReportClientsDataGridView.Rows(curRowIndex).ReadOnly = False
        ReportClientsDataGridView.Rows(curRowIndex).DefaultCellStyle.BackColor = Color.White
        ReportClientsDataGridView.CurrentCell = ReportClientsDataGridView.Rows(curRowIndex).Cells(0)

        clientNumber = CUShort(curRowIndex + 1)

        ReportClientsDataGridView.Rows(curRowIndex).HeaderCell.Value = My.Resources.VALUE_REPORT_CLIENT & clientNumber.ToString
        ReportClientsDataGridView.Item(IEDNameTextBoxColumn.Name, curRowIndex).Value = My.Resources.VALUE_DEFAULT_CLIENT_IEDNAME
        ReportClientsDataGridView.Item(AccessPointTextBoxColumn.Name, curRowIndex).Value = My.Resources.VALUE_DEFAULT_CLIENT_APREF
        ReportClientsDataGridView.Item(LDInstanceTextBoxColumn.Name, curRowIndex).Value = My.Resources.VALUE_DEFAULT_CLIENT_LDINST
        ReportClientsDataGridView.Item(LNClassTextBoxColumn.Name, curRowIndex).Value = My.Resources.VALUE_DEFAULT_CLIENT_LNCLASS
        ReportClientsDataGridView.Item(LNPrefixTextBoxColumn.Name, curRowIndex).Value = String.Empty
        ReportClientsDataGridView.Item(LNInstanceTextBoxColumn.Name, curRowIndex).Value = String.Empty
        ReportClientsDataGridView.Item(DescriptionTextBoxColumn.Name, curRowIndex).Value = My.Resources.VALUE_DEFAULT_CLIENT_DESC.Replace("%d", clientNumber.ToString).Replace("#", ReportNameTextBox.Text)
        ReportClientsDataGridView.Item(IPAddressIPAddressColumn.Name, curRowIndex).Value = cIPAddress.DefaultAddress
        ReportClientsDataGridView.Item(SubNetMaskIPAddressColumn.Name, curRowIndex).Value = cIPAddress.DefaultAddress
        ReportClientsDataGridView.Item(GatewayIPAddressColumn.Name, curRowIndex).Value = cIPAddress.DefaultAddress
        mainContainer.SetDataChangeMarkerEd2()
    End Sub

    ''' <summary>
    ''' Asks the SCL file for the addresses of the current row's IED name and access point. The IP,
    ''' subnet and gateway cells change, and the data is marked changed, only when GetIPDetails
    ''' returns True.
    ''' </summary>
    Private Sub GetIPDetailsReportClientToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GetIPDetailsReportClientToolStripMenuItem.Click
        Dim ied_name As String = ""
        Dim ip_addr As cIPAddress = Nothing
        Dim currentIndex As Integer = ReportClientsDataGridView.CurrentRow.Index

        ied_name = CType(ReportClientsDataGridView.Item(IEDNameTextBoxColumn.Name, currentIndex).Value, String)

        With mainContainer.GetSclFile()
            If .GetIPDetails(CType(ReportClientsDataGridView.Item(IEDNameTextBoxColumn.Name, currentIndex).Value, String), CType(ReportClientsDataGridView.Item(AccessPointTextBoxColumn.Name, currentIndex).Value, String), ip_addr) Then
                ReportClientsDataGridView.Item(IPAddressIPAddressColumn.Name, currentIndex).Value = ip_addr.IPAddress
                ReportClientsDataGridView.Item(SubNetMaskIPAddressColumn.Name, currentIndex).Value = ip_addr.SubNetMask
                ReportClientsDataGridView.Item(GatewayIPAddressColumn.Name, currentIndex).Value = ip_addr.Gateway
                mainContainer.SetDataChangeMarkerEd2()
            End If
        End With
    End Sub

#End Region 'Contextmenustrip (DataGridView)

#Region "ReportID and Error Provider"

#Region "Report ID"

    ''' <summary>
    ''' Validates the ID on every text change. An empty ID, or one longer than 65 characters in
    ''' edition 1 or 129 in later editions, shows a marker; otherwise the current marker is
    ''' disposed. For example, a 100-character ID is flagged in edition 1 but accepted in edition 2.
    ''' </summary>
    Private Sub ProcessReportIDForErrors(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportIdTextBox.TextChanged
        Dim maxLength As UInt32 = 65
        If Not iecEdition = MCLLib.IEC_Edition.Edition_1 Then
            maxLength = 129
        End If

        If String.IsNullOrEmpty(ReportIdTextBox.Text) Then
            ShowErrorMarker(ReportIdErrorProvider, ReportIdTextBox, cMCL_ErrorProvider.Error_type.Report_ID_null)
        ElseIf (ReportIdTextBox.Text.Length > maxLength) Then
            ShowErrorMarker(ReportIdErrorProvider, ReportIdTextBox, cMCL_ErrorProvider.Error_type.Report_ID_too_long)
        Else
            If ReportIdErrorProvider IsNot Nothing Then
                ReportIdErrorProvider.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces any marker held in the caller's field with a new one of the given type. ByRef puts
    ''' the new provider into that field, so later checks dispose the current marker rather than an
    ''' old one.
    ''' </summary>
    Private Sub ShowErrorMarker(ByRef Error_Provider As cMCL_ErrorProvider, ByRef Associated_control As Control, ByVal ErrorType As cMCL_ErrorProvider.Error_type)

        If Error_Provider IsNot Nothing Then
            Error_Provider.Clear_and_dispose()
        End If
        Error_Provider = New cMCL_ErrorProvider(ErrorType, Associated_control)
        Error_Provider.Show()
    End Sub

#End Region

#Region "Report Name"

    ''' <summary>
    ''' Runs on every text change. The name must be 1 to 30 characters, begin with a character
    ''' accepted by IsAlpha, and pass IsAlphaNumeric with its second argument True. Otherwise a
    ''' length or content marker is shown.
    ''' </summary>
    Private Sub ReportNameTextBox_KeyPress(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportNameTextBox.TextChanged
        If String.IsNullOrEmpty(ReportNameTextBox.Text) Or ReportNameTextBox.Text.Length > 30 Then
            ShowErrorMarker(ReportNameErrorProvider, ReportNameTextBox, cMCL_ErrorProvider.Error_type.Report_name_length_incorrect)
        Else
            If Not cRegExpressions.IsAlpha(ReportNameTextBox.Text.Chars(0)) Or Not cRegExpressions.IsAlphaNumeric(ReportNameTextBox.Text, True) Then
                ShowErrorMarker(ReportNameErrorProvider, ReportNameTextBox, cMCL_ErrorProvider.Error_type.Report_name_invalid)
            Else
                If ReportNameErrorProvider IsNot Nothing Then
                    ReportNameErrorProvider.Dispose()
                End If
            End If
        End If

    End Sub

    Private Sub ReportNameTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportNameTextBox.Enter
        lastReportName = ReportNameTextBox.Text
    End Sub

    ''' <summary>
    ''' Commits a rename when the box loses focus, and an empty name is reverted. The edited report
    ''' is the one whose SCL_Name equals the tree's selected node text. A changed name is refused
    ''' with a message when CheckScratchPad_Report_Name_exists finds it in the same location.
    ''' </summary>
    Private Sub ReportNameTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportNameTextBox.Leave
        Dim new_name As String = ReportNameTextBox.Text
        Dim RCB_reference As Object = mainContainer.TreeSelectedNodeText
        Dim updated_RCB_ref As String
        Dim Modified_RCB As cReport_Control_Block = Nothing

        If String.IsNullOrEmpty(new_name) Then
            ReportNameTextBox.Text = lastReportName : Exit Sub
        End If

        For Each Modified_RCB In reports
            If Object.Equals(Modified_RCB.SCL_Name, RCB_reference) Then
                Exit For
            End If
        Next 'all RCB's

        ' The case-insensitive test sends a case-only change to the Else branch. That branch still
        ' stores the new spelling but skips the duplicate check and the ID rewrite.
        If Not String.Equals(lastReportName, new_name, StringComparison.CurrentCultureIgnoreCase) Then
            If CheckScratchPad_Report_Name_exists(mainContainer.TreeSelectedNodeText, new_name) Then
                ' The LN placed in the message is the selected node text up to its last backslash.
                ' The %CB%, %NAME% and %LN% placeholders are filled before the message is shown.
                cApplicationMessageBox.Show(Replace(Replace(Replace(My.Resources.ERROR_CB_ALREADY_EXISTS_IN_LN, "%CB%", My.Resources.RCB, 1), "%NAME%", new_name, 1), "%LN%", mainContainer.TreeSelectedNodeText.Substring(0, mainContainer.TreeSelectedNodeText.LastIndexOf("\")), 1), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ReportNameTextBox.Text = lastReportName
                Exit Sub
            End If

            updated_RCB_ref = ReportIdTextBox.Text

            ' If the ID ends with the old name, that suffix is swapped for the new one. For
            ' example, old name Rpt1, new name Rpt2 and ID Dev/Rpt1 give Dev/Rpt2. Changing the ID
            ' text revalidates it through TextChanged.
            If Not String.IsNullOrEmpty(lastReportName) AndAlso updated_RCB_ref.EndsWith(lastReportName, StringComparison.CurrentCultureIgnoreCase) Then
                ReportIdTextBox.Text = updated_RCB_ref.Remove(updated_RCB_ref.LastIndexOf(lastReportName, StringComparison.CurrentCultureIgnoreCase), lastReportName.Length) + new_name
            End If

            Modified_RCB.Name = new_name
            ' The tree node text and this control's Text become the control block location, a
            ' backslash and the new name.
            updated_RCB_ref = Modified_RCB.SCL_ControlBlock_Location + "\" + new_name
            mainContainer.TreeSelectedNodeText = updated_RCB_ref
            Me.Text = updated_RCB_ref
        Else
            Modified_RCB.Name = new_name
            updated_RCB_ref = Modified_RCB.SCL_ControlBlock_Location + "\" + new_name
            mainContainer.TreeSelectedNodeText = updated_RCB_ref
            Me.Text = updated_RCB_ref
        End If
    End Sub

    ''' <summary>
    ''' Finds the report whose SCL_Name equals Modified_RCB_ref, and returns False if there is none.
    ''' Otherwise it returns True when any report in that report's SCL_ControlBlock_Location has a
    ''' Name equal to New_name, ignoring case.
    ''' </summary>
    Private Function CheckScratchPad_Report_Name_exists(ByVal Modified_RCB_ref As String, ByVal New_name As String) As Boolean
        Dim Modified_RCB As cReport_Control_Block = Nothing
        Dim RCB_found As Boolean = False
        For Each rcb As cReport_Control_Block In reports
            If rcb.SCL_Name.Equals(Modified_RCB_ref) Then
                Modified_RCB = rcb
                RCB_found = True
                Exit For
            End If
        Next 'rcb
        If Not RCB_found Then
            Return False
        End If

        For Each rcb As cReport_Control_Block In reports
            If rcb.SCL_ControlBlock_Location.Equals(Modified_RCB.SCL_ControlBlock_Location) Then
                If rcb.Name.Equals(New_name, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            End If
        Next 'rcb

        Return False
    End Function

#End Region

#End Region

#Region "ToolTip functions"

    ''' <summary>
    ''' Shows the text box's own content as the tooltip, so the full ID or name can be read. An
    ''' empty box shows nothing.
    ''' </summary>
    Private Sub TextControl_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportIdTextBox.MouseEnter, ReportNameTextBox.MouseEnter
        ShowTooltip(String.Empty, CType(sender, TextBox).Text, sender)
    End Sub

    ''' <summary>
    ''' Always hides the current tooltip first, so an empty text simply hides it. A missing or
    ''' disposed target is ignored.
    ''' </summary>
    Private Sub ShowTooltip(ByVal Title As String, ByVal tooltipText As String, ByVal targetControl As Object)
        If targetControl Is Nothing OrElse CType(targetControl, Control).IsDisposed Then
            Exit Sub
        End If

        toolTip.HideTooltip()

        If String.IsNullOrEmpty(tooltipText) Then
            Exit Sub
        End If

        toolTip.Tooltip_Title = Title
        toolTip.Tooltip_Text = tooltipText
        toolTip.ShowTooltip(CType(targetControl, Control))
    End Sub

    Private Sub AnyControl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DatasetReferenceComboBox.MouseLeave, ReportIdTextBox.MouseLeave, ReportNameTextBox.MouseLeave
        ClearTooltip(sender)
    End Sub

    ''' <summary>
    ''' Hides the tooltip and clears its title, so a later dataset tooltip does not inherit an old
    ''' title.
    ''' </summary>
    Private Sub ClearTooltip(ByVal targetControl As Object)
        If targetControl Is Nothing OrElse CType(targetControl, Control).IsDisposed Then
            Exit Sub
        End If

        toolTip.HideTooltip()
        toolTip.Tooltip_Title = String.Empty
    End Sub

#End Region 'ToolTip functions 

#Region "Switch ED1 View to ED2 View and vice-versa"

    ''' <summary>
    ''' Hides the controls used only by later editions and caps the ID at 65 characters, the same
    ''' limit ProcessReportIDForErrors applies to edition 1.
    ''' </summary>
    Public Sub SwitchViewToEd1()
        ReportNameLabel.Visible = False
        ReportNameTextBox.Visible = False
        ReportIdTextBox.MaxLength = 65
        InstancesLabel.Visible = False
        InstancesNumericUpDown.Visible = False
        ReportClientsCollapsiblePanel.Visible = False
    End Sub

    Public Sub SwitchViewToEd2()
        ReportNameLabel.Visible = True
        ReportNameTextBox.Visible = True
        ReportIdTextBox.MaxLength = 129
        InstancesLabel.Visible = True
        InstancesNumericUpDown.Visible = True
        ' Controls(1) is the NumericUpDown's inner edit box. Limiting it to two characters stops
        ' typing beyond two digits.
        CType(InstancesNumericUpDown.Controls(1), TextBox).MaxLength = 2
        ReportClientsCollapsiblePanel.Visible = True
    End Sub

#End Region 'Switch ED1 View to ED2 View and vice-versa

#Region "Enable edit"
    ''' <summary>
    ''' Unlocks every editable field. The integrity period is unlocked only while its trigger is
    ''' checked, matching PeriodCheckBox_CheckedChanged. The client grid and its rows are not
    ''' unlocked here.
    ''' </summary>
    Public Sub EnableEdit()
        ReadWriteHelper.SetTextBox_Edit(ReportNameTextBox)

        ReadWriteHelper.SetTextBox_Edit(ReportIdTextBox)

        DatasetReferenceComboBox.Enabled = True
        DatasetReferenceComboBox.BackColor = Color.White
        ConfigurationRevisionNumericUpDown.Enabled = True
        InstancesNumericUpDown.Enabled = True
        BufferTimeNumericUpDown.Enabled = True
        If PeriodCheckBox.Checked Then
            IntegrityPeriodNumericUpDown.Enabled = True
        End If
        DataChangeCheckBox.Enabled = True
        QualityChangeCheckBox.Enabled = True
        DataUpdateCheckBox.Enabled = True
        PeriodCheckBox.Enabled = True
        GeneralInterrogationCheckBox.Enabled = True
        SequenceNumberCheckBox.Enabled = True
        TimestampCheckBox.Enabled = True
        ReasonCodeCheckBox.Enabled = True
        DatasetCheckBox.Enabled = True
        DatasetReferenceCheckBox.Enabled = True
        ConfigReferenceCheckBox.Enabled = True
        EntryIdCheckBox.Enabled = True
        BufferOverflowCheckBox.Enabled = True
    End Sub

    ''' <summary>
    ''' Raises the configuration revision when the reference text differs from the last seen value,
    ''' by 1 for edition 1 and 10000 otherwise. This is skipped while the editor's
    ''' IsBlockChangeMarker is set. SelectedValueChanged and TextChanged both land here, and the
    ''' static previous value makes the second event for the same text do nothing. For example,
    ''' 20000 becomes 30000 in edition 2.
    ''' </summary>
    Private Sub SomethingHasChanged_ControlBlock_Dataset(ByVal sender As Object, ByVal e As System.EventArgs) Handles DatasetReferenceComboBox.SelectedValueChanged, DatasetReferenceComboBox.TextChanged
        Static Dataset_previous_value As String = String.Empty
        Dim Numeric_increment As UInt32 = 1

        If DatasetReferenceErrorProvider IsNot Nothing Then
            DatasetReferenceErrorProvider.Dispose()
        End If

        If Not iecEdition = MCLLib.IEC_Edition.Edition_1 Then
            Numeric_increment = CONF_REV_INCREMENT_RCB_ED_2
        End If

        If Not mainContainer.IsBlockChangeMarker Then
            If Not Dataset_previous_value.Equals(DatasetReferenceComboBox.Text) Then
                ' The revision wraps to 1 when raising it would pass its maximum, which is the
                ' UInt32 limit set in the designer. Any other value is simply raised by the
                ' increment.
                If ConfigurationRevisionNumericUpDown.Value + Numeric_increment > ConfigurationRevisionNumericUpDown.Maximum And Numeric_increment > 0 Then
                    ConfigurationRevisionNumericUpDown.Value = 1
                Else
                    ConfigurationRevisionNumericUpDown.Value += Numeric_increment
                End If
            End If
        End If
        ' Updated even while IsBlockChangeMarker is set, so text loaded then does not count as a
        ' change later.
        Dataset_previous_value = DatasetReferenceComboBox.Text

        SomethingHasChanged(sender, e)
    End Sub

    Private Sub DatasetControl_MouseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DatasetReferenceComboBox.Click
        ClearTooltip(sender)
    End Sub

    ''' <summary>
    ''' Makes the box pick-only from the keyboard. Left and Right still move the caret. Delete
    ''' passes only when the whole text is selected, which clears it. Every other key is suppressed.
    ''' </summary>
    Private Sub Handle_Dataset_key_press_Suppression(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DatasetReferenceComboBox.KeyDown
        Dim DatasetComboBox As ComboBox = CType(CType(sender, Control), ComboBox)

        If Not (e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right) Then    'Cursor left or right
            If e.KeyCode = Keys.Delete Then
                If Not String.Equals(DatasetComboBox.SelectedText, DatasetComboBox.Text) Then
                    e.SuppressKeyPress = True
                End If
            Else
                e.SuppressKeyPress = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows a tooltip titled with the hovered dataset's reference that lists its FCDA elements,
    ''' but only when datasets are configurable. The selection, or else the typed text, is matched
    ''' against iedName plus each dataset's full MMS name. After the 17th element an ellipsis line
    ''' ends the list. A match with no elements shows the no-FCDA text, and no match leaves the text
    ''' empty, which hides the tooltip.
    ''' </summary>
    Private Sub DatasetControl_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DatasetReferenceComboBox.MouseEnter
        Dim MaxEntries As Integer = 0

        If TypeOf sender Is ComboBox AndAlso areDatasetsConfigurable Then
            Dim Datasets_comboBox As ComboBox = CType(sender, ComboBox)
            Dim tooltipText As String = String.Empty
            Dim Selected_dataset As String = String.Empty

            If Datasets_comboBox.SelectedItem IsNot Nothing Then
                Selected_dataset = CType(Datasets_comboBox.SelectedItem, String)
            ElseIf Not String.IsNullOrEmpty(Datasets_comboBox.Text) Then
                Selected_dataset = Datasets_comboBox.Text
            End If

            If String.IsNullOrEmpty(Selected_dataset) Then
                Exit Sub
            End If

            For Each dataset_item As cDataset In datasets
                If String.Equals(Selected_dataset, iedName + dataset_item.Full_MMS_Dataset_name) Then
                    For Each fcda As String In dataset_item.FCDA_Elements
                        tooltipText += vbTab & fcda & "        " & vbCrLf
                        MaxEntries += 1

                        If MaxEntries > 16 Then
                            tooltipText += vbTab & "..." & vbCrLf
                            Exit For
                        End If
                    Next
                    If String.IsNullOrEmpty(tooltipText) Then
                        tooltipText = vbTab & My.Resources.TOOLTIP_DATASET_HAS_NO_FCDA
                    End If
                End If

            Next

            ShowTooltip(Selected_dataset, tooltipText, sender)
        End If
    End Sub

#End Region 'Enable Edit
End Class
