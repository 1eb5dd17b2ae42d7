' Shows the IEDs of one SCL file in a list view, lets the user sort, group and switch views, and
' starts editing, downloading, validating or configuration generation for the selected IEDs. The
' form's Tag carries the SCL file path, and every worker receives it. PerformPreProcessing must
' run after construction: it restores the saved layout, loads the template IDs and then fills the
' list from the SCL content. Each list item's Tag holds a cloned cIEDIdentification, which the
' selection, menu and action handlers read through cIEDFeaturesSupported. Layout changes are
' written back to My.Settings unless a restore is in progress.
Imports System.ComponentModel
Imports System.IO
Imports CommonsLib
Imports SCLLib
Imports CommonsLib.Dialogs.Progress
Imports CommonsLib.WinFormsUtils
Public Class frmExplorer
	''' <summary>
	''' Header that currently carries the sort prefix, or Nothing when no column sort is active; its
	''' caption text holds the current sort direction.
	''' </summary>
	Private m_SortingColumn As ColumnHeader = Nothing
	''' <summary>
	''' Cleared by PerformPreProcessing on platforms where the check there fails; while False, the
	''' view handlers leave the ShowInGroups menu item hidden.
	''' </summary>
	Private m_GroupsSupportedOnOS As Boolean = True
	''' <summary>
	''' True only while RestoreDefaultLookAndFeel runs, so that events raised by restoring the
	''' layout do not save a half-restored layout.
	''' </summary>
	Private m_InitDefaultLookAndFeel As Boolean = False
	Private m_SCL_Schema_ver As String
	Private m_SchemaErr As String = String.Empty
	''' <summary>
	''' Both prefixes are two characters long; the prefix stripping in the column-click and group
	''' handlers relies on that equal length.
	''' </summary>
	Private Const SORTING_ASCENDING As String = "> "
	Private Const SORTING_DESCENDING As String = "< "
	''' <summary>
	''' Folder last chosen in the generation dialog, reused as that dialog's starting path for the
	''' life of this form.
	''' </summary>
	Private m_LastSelectedDirectory As String = String.Empty
	Public OriginalSCDFileFolder As String = String.Empty
	''' <summary>
	''' Unique IDs read from the template files, filled by LoadTemplatesIDs and used by the
	''' select-all-supported link.
	''' </summary>
	Private m_TemplateIDs As New List(Of String)
	''' <summary>
	''' Column sorting applies only when groups are off. Example: the first click on Type gives
	''' "&gt; Type", ascending; a second click finds the "&gt; " prefix and gives "&lt; Type",
	''' descending; clicking Name next strips Type back to "Type" and gives "&gt; Name".
	''' </summary>
	Private Sub lstExplorer_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstExplorer.ColumnClick
		If Not lstExplorer.ShowGroups Then
			Dim clickedCol As ColumnHeader = lstExplorer.Columns(e.Column)
			Dim SortOrder As SortOrder
			' With no column sorted yet, no prefix exists to strip, so the first sort is always
			' ascending.
			If m_SortingColumn Is Nothing Then
				SortOrder = SortOrder.Ascending
			Else
				If clickedCol.Equals(m_SortingColumn) Then
					If m_SortingColumn.Text.StartsWith(SORTING_ASCENDING) Then
						SortOrder = SortOrder.Descending
					Else
						SortOrder = SortOrder.Ascending
					End If
				Else
					SortOrder = SortOrder.Ascending
				End If
				' Removes the old two-character prefix before the new header is marked, so that
				' only one header carries a prefix at a time.
				m_SortingColumn.Text = m_SortingColumn.Text.Substring(2)
			End If
			m_SortingColumn = clickedCol
			If SortOrder = SortOrder.Ascending Then
				m_SortingColumn.Text = SORTING_ASCENDING & m_SortingColumn.Text
			Else
				m_SortingColumn.Text = SORTING_DESCENDING & m_SortingColumn.Text
			End If
			' Assigning a new comparer makes the list view sort again with the chosen column and
			' direction.
			lstExplorer.ListViewItemSorter = New cListViewComparer(e.Column, SortOrder)
		End If
	End Sub
	Private Sub lstExplorer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstExplorer.Resize
		' Tile width follows the control width minus 50, with 50 as the floor: a width of 400
		' gives 350, and a width of 30 gives 50.
		lstExplorer.TileSize = New Size(CInt(IIf(lstExplorer.Width > 50, lstExplorer.Width - 50, 50)), 100)
	End Sub
	''' <summary>
	''' A left double-click on an item shows its details and then opens it for editing; a
	''' double-click on empty space does nothing.
	''' </summary>
	Private Sub lstExplorer_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstExplorer.MouseDoubleClick
		Dim lvItem As ListViewItem = lstExplorer.GetItemAt(e.X, e.Y)
		If Not lvItem Is Nothing Then
			If e.Button = Windows.Forms.MouseButtons.Left Then
				Show_IED_Details(lvItem)
				EditIEDConfiguration(lvItem)
			End If
		End If
	End Sub
	''' <summary>
	''' A link stays enabled only if every selected IED supports the action; generating
	''' configurations depends on edit support.
	''' </summary>
	Private Sub lstExplorer_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lstExplorer.ItemSelectionChanged
		If lstExplorer.SelectedItems.Count = 0 Then
			lnklblEdit.Enabled = False
			lnklblSend2Device.Enabled = False
			lnklblValidate.Enabled = False
			lnklblGenerateConfigs.Enabled = False
			Show_IED_Details(Nothing)
		Else
			lnklblEdit.Enabled = True
			lnklblSend2Device.Enabled = True
			lnklblValidate.Enabled = True
			lnklblGenerateConfigs.Enabled = True
			' Starts from enabled and lets any selected item without support turn the link off.
			For Each lvItem As ListViewItem In lstExplorer.SelectedItems
				Dim Features As New cIEDFeaturesSupported(CType(lvItem.Tag, cIEDIdentification))
				If Not Features.EditSupported Then lnklblEdit.Enabled = False
				If Not Features.DownloadSupported Then lnklblSend2Device.Enabled = False
				If Not Features.ValidationSupported Then lnklblValidate.Enabled = False
				If Not Features.EditSupported Then lnklblGenerateConfigs.Enabled = False
			Next
			' Details follow the item that was just selected; when one item of several is
			' deselected, the panel keeps its current content.
			If e.IsSelected Then Show_IED_Details(e.Item)
		End If
	End Sub
	Private Sub mnuItem_EditConfiguration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItem_EditConfig.Click
		Dim lvItem As ListViewItem
		For Each lvItem In lstExplorer.SelectedItems
			EditIEDConfiguration(lvItem)
		Next
	End Sub
	''' <summary>
	''' A right-click on empty space opens the view menu, and a right-click on an item opens the
	''' item menu.
	''' </summary>
	Private Sub lstExplorer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstExplorer.MouseUp
		If e.Button = MouseButtons.Right Then
			Dim lvItem As ListViewItem = lstExplorer.GetItemAt(e.X, e.Y)
			If lvItem Is Nothing Then
				mnuView.Show(lstExplorer, e.X, e.Y)
			Else
				mnuItem.Show(lstExplorer, e.X, e.Y)
			End If
		End If
	End Sub

	''' <summary>
	''' Large-icon view leaves the visibility of the ShowInGroups item as it was.
	''' </summary>
	Private Sub mnuView_View_Icons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_View_Icons.Click
		TurnOffAllViewCheckMarks()
        lstExplorer.View = System.Windows.Forms.View.LargeIcon
		mnuView_View_Icons.Checked = True
	End Sub

	Private Sub mnuView_View_Tiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_View_Tiles.Click
		TurnOffAllViewCheckMarks()
        lstExplorer.View = System.Windows.Forms.View.Tile
		If m_GroupsSupportedOnOS Then mnuView_ShowInGroups.Visible = True
		mnuView_View_Tiles.Checked = True
	End Sub

	Private Sub mnuView_View_List_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_View_List.Click
		TurnOffAllViewCheckMarks()
        lstExplorer.View = System.Windows.Forms.View.List
		' Grouping is not offered in list view, so its menu item is hidden.
		If m_GroupsSupportedOnOS Then mnuView_ShowInGroups.Visible = False
		mnuView_View_List.Checked = True
	End Sub

	Private Sub mnuView_View_Details_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_View_Details.Click
		TurnOffAllViewCheckMarks()
        lstExplorer.View = System.Windows.Forms.View.Details
		If m_GroupsSupportedOnOS Then mnuView_ShowInGroups.Visible = True
		mnuView_View_Details.Checked = True
	End Sub

	''' <summary>
	''' When grouping is switched on, the sort prefix is stripped and the sort column is forgotten,
	''' because column clicks do not sort while groups are shown.
	''' </summary>
	Private Sub mnuView_ShowInGroups_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuView_ShowInGroups.Click
		lstExplorer.ShowGroups = mnuView_ShowInGroups.Checked
		If lstExplorer.ShowGroups AndAlso Not m_SortingColumn Is Nothing Then
			m_SortingColumn.Text = m_SortingColumn.Text.Remove(0, SORTING_ASCENDING.Length)
			m_SortingColumn = Nothing
		End If
	End Sub

	''' <summary>
	''' Merges this form's menu into the parent menu strip on each activation; Deactivate undoes the
	''' merge so that only the active explorer's items appear.
	''' </summary>
	Private Sub ExplorerForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
		ToolStripManager.Merge(mnuMain, MyParentControl.TheMenuStrip)
		Icon = DirectCast(MdiParent, IMainForm).TheIcon
	End Sub
	Private Sub ExplorerForm_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
		ToolStripManager.RevertMerge(MyParentControl.TheMenuStrip)
	End Sub
	''' <summary>
	''' An SCL viewer belongs to this explorer when its Tag string equals this form's Tag (the SCL
	''' path). The layout is saved and the settings are persisted after those viewers are closed.
	''' </summary>
	Private Sub frmExplorer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		For Each MdiKid As Form In MyParentControl.TheMDIChildren
			If MdiKid.GetType Is GetType(frmSCLViewer) Then
				If String.Equals(CType(MdiKid, frmSCLViewer).Tag.ToString, Me.Tag.ToString) Then ' Close SCL Viewer (if any) that corresponds to this SCL.
					MdiKid.Close()
				End If
			End If
		Next
		SaveDefaultLookAndFeel()
		My.Settings.Save()
	End Sub
	''' <summary>
	''' Saves the layout after each move or resize; the save is skipped while a restore is in
	''' progress.
	''' </summary>
	Private Sub frmExplorer_LocationChanged_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged, Me.ResizeEnd
		SaveDefaultLookAndFeel()
	End Sub

	Private Sub mnuView_SCLFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMain_Tools_ViewSCLFile.Click
		Try
			Dim vSCL As New cViewSCL(MyParentControl, DirectCast(Me.Tag, String))
			vSCL.Execute()
		Catch ex As Exception
			cApplicationMessageBox.Show(ex.Message & ControlChars.CrLf & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub mnuItem_Download_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuItem_Download.Click
		Try
			' Downloads run one IED after another; an exception stops the loop, so the remaining
			' selected IEDs are not processed.
			For Each lvItem As ListViewItem In lstExplorer.SelectedItems
				Dim Download As New cDownloadConfiguration(MyParentControl, DirectCast(Me.Tag, String), CType(lvItem.Tag, cIEDIdentification))
				Download.Execute()
			Next
		Catch ex As Exception
			cApplicationMessageBox.Show(ex.Message & ControlChars.CrLf & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub
	Private Sub mnuItem_GenerateConfiguration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItem_GenerateConfiguration.Click
		GenerateConfigurationClick()
	End Sub
	''' <summary>
	''' Shared by the menu item and the link label; it collects the identifications of all selected
	''' IEDs and hands them to a worker that runs under a modal progress dialog.
	''' </summary>
	Private Sub GenerateConfigurationClick()
		Try
			Dim LIEDs As New List(Of cIEDIdentification)
			For Each lvItem As ListViewItem In lstExplorer.SelectedItems
				LIEDs.Add(CType(lvItem.Tag, cIEDIdentification))
			Next
			' With no selection, no folder dialog is shown.
			If LIEDs.Count = 0 Then Exit Sub ' Nothing else to do, just exit this sub immediately

			Using FBD_Wrapper As New System.Windows.Forms.FolderBrowserDialog
				FBD_Wrapper.RootFolder = System.Environment.SpecialFolder.Desktop
				FBD_Wrapper.ShowNewFolderButton = True
				' Starts at the previously chosen folder; on the first use the path is empty.
				FBD_Wrapper.SelectedPath = m_LastSelectedDirectory
				If FBD_Wrapper.ShowDialog() <> DialogResult.OK Then Exit Sub	' Nothing else to do, just exit this sub immediately

				m_LastSelectedDirectory = FBD_Wrapper.SelectedPath	' Save location for further possible use of FolderBrowserDialog

				' Instantiate the worker class passing the list of devices to genrate IID/CID files for.
				Dim Worker As New cGenerateConfigurationWorker(LIEDs, FBD_Wrapper.SelectedPath, Me.OriginalSCDFileFolder, Me.MyParentControl, DirectCast(Me.Tag, String), Me.m_SCL_Schema_ver, Me.m_SchemaErr)
				' Now show the generic progress form passing to it the Worker instance created in the previos line of code.
				Using ProgressDlg As Form = ProgressDialog.Create(My.Resources.REQ10_GenerateConfiguration, My.Resources.REQ10_GenerateConfiguration, Worker)
					' The modal call returns only after the worker's dialog closes, so both Using
					' blocks dispose the dialogs after the work is done.
					ProgressDlg.ShowDialog(Me.MyParentControl)	' This is a MODAL form -- call is not returned until form is closed.
				End Using
			End Using

		Catch ex As Exception
			cApplicationMessageBox.Show(ex.Message & ControlChars.CrLf & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	Private Sub mnuItem_ValidateConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItem_ValidateConfig.Click
		Try
			For Each lvItem As ListViewItem In lstExplorer.SelectedItems
				Dim Validator As New cValidateConfiguration(MyParentControl, DirectCast(Me.Tag, String), CType(lvItem.Tag, cIEDIdentification))
				Validator.Execute()
			Next
		Catch ex As Exception
			cApplicationMessageBox.Show(ex.Message & ControlChars.CrLf & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	''' <summary>
	''' Uses the same rule as the selection handler: a menu item is disabled if any selected IED
	''' lacks support for its action.
	''' </summary>
	Private Sub mnuItem_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuItem.Opening
		' Disable Edit, Download & Validate options if multiple items were selected and
		' at least one of the selected IEDs does not support the intended activity.
		mnuItem_EditConfig.Enabled = True
		mnuItem_ValidateConfig.Enabled = True
		mnuItem_Download.Enabled = True
		mnuItem_GenerateConfiguration.Enabled = True
		For Each lvItem As ListViewItem In lstExplorer.SelectedItems
			Dim Features As New cIEDFeaturesSupported(CType(lvItem.Tag, cIEDIdentification))
			If Not Features.EditSupported Then mnuItem_EditConfig.Enabled = False
			If Not Features.DownloadSupported Then mnuItem_Download.Enabled = False
			If Not Features.ValidationSupported Then mnuItem_ValidateConfig.Enabled = False
			If Not Features.EditSupported Then mnuItem_GenerateConfiguration.Enabled = False
		Next
	End Sub

	Private Sub lnklblEdit_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblEdit.LinkClicked
		mnuItem_EditConfig.PerformClick()
	End Sub

	Private Sub lnklblSend2Device_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblSend2Device.LinkClicked
		mnuItem_Download.PerformClick()
	End Sub

	''' <summary>
	''' Calls the shared routine directly rather than clicking the menu item.
	''' </summary>
	Private Sub lnklblGenerateConfigs_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblGenerateConfigs.LinkClicked
		GenerateConfigurationClick()
	End Sub
	''' <summary>
	''' Selects each item that supports editing and whose unique ID matches a loaded template ID,
	''' and deselects every other item.
	''' </summary>
	Private Sub lnklblSelectAllSupported_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblSelectAllSupported.LinkClicked
		For Each lvItem As ListViewItem In lstExplorer.Items
			Dim Features As New cIEDFeaturesSupported(CType(lvItem.Tag, cIEDIdentification))
			lvItem.Selected = Features.EditSupported AndAlso m_TemplateIDs.Contains(CType(lvItem.Tag, cIEDIdentification).UniqueID)
		Next
	End Sub
	Private Sub lnklblValidate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblValidate.LinkClicked
		mnuItem_ValidateConfig.PerformClick()
	End Sub

	Private Sub lnklblViewSCL_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblViewSCL.LinkClicked
		mnuMain_Tools_ViewSCLFile.PerformClick()
	End Sub

	''' <summary>
	''' The help file path is the application start-up folder joined with the HelpFile resource.
	''' </summary>
	Public Sub New()
		InitializeComponent()
		MyHelpProvider.HelpNamespace = System.Windows.Forms.Application.StartupPath & My.Resources.HelpFile
	End Sub

	''' <summary>
	''' Stores the schema version and schema error text; both are passed on to the editor and the
	''' generation worker.
	''' </summary>
	Public Sub New(ByVal Associated_SCL_Schema_ver As String, ByVal AssocSchemaErr As String)
		Me.New()
		m_SCL_Schema_ver = Associated_SCL_Schema_ver
		m_SchemaErr = AssocSchemaErr
	End Sub
	''' <summary>
	''' Must be called once after construction. It restores the layout before the grouping check, so
	''' the check can override a saved group state. Template IDs are loaded before the list is
	''' filled. It returns True on every path that returns normally.
	''' </summary>
	Public Function PerformPreProcessing() As Boolean
		mnuMain.AllowMerge = True
		MyParentControl.UpdatePrimaryStatus(My.Resources.STATUS_MANIPULATING_SCL)
		' Runs before the list is filled, so the restored view and group state apply when the
		' items are added.
		RestoreDefaultLookAndFeel()
		' Edition 1 labels the action as CID generation and edition 2 as IID generation; any other
		' value keeps the designer text.
		If My.Settings.IEC_Edition = 1 Then
			lnklblGenerateConfigs.Text = My.Resources.REQ10_GenerateCIDFiles
			mnuItem_GenerateConfiguration.Text = My.Resources.REQ10_GenerateCIDFiles
		ElseIf My.Settings.IEC_Edition = 2 Then
			lnklblGenerateConfigs.Text = My.Resources.REQ10_GenerateIIDFiles
			mnuItem_GenerateConfiguration.Text = My.Resources.REQ10_GenerateIIDFiles
		End If
		' Grouping is disabled on non-NT platforms and on NT versions below 5.1. For example, 5.0
		' fails the minor check, while 5.1 and 6.0 pass.
		If System.Environment.OSVersion.Platform <> PlatformID.Win32NT Or _
		  (System.Environment.OSVersion.Version.Major < 5 Or (System.Environment.OSVersion.Version.Major = 5 And System.Environment.OSVersion.Version.Minor < 1)) Then
			m_GroupsSupportedOnOS = False
			lstExplorer.ShowGroups = False
			mnuView_ShowInGroups.Visible = False
		End If

		' Moves this window 20 pixels down and right if another MDI child sits at exactly the same
		' location; it shifts at most once, so a window already at the new spot is not checked.
		For Each mdiKid As Form In MyParentControl.TheMDIChildren
			If mdiKid.Location = Me.Location And mdiKid IsNot Me Then
				Dim newPoint As Point = New Point(Me.Location.X + 20, Me.Location.Y + 20)
				Me.Location = newPoint
				Exit For
			End If
		Next
		' Gives every control without a help keyword the form's own keyword.
		Register_controls_help_keyword(Me.Controls, MyHelpProvider.GetHelpKeyword(Me))
		' Template IDs must be loaded before the select-all link is used.
		LoadTemplatesIDs()
		ProcessSCLContent()
		' The select-all link is enabled if at least one listed IED supports editing.
		Dim OneEditSupported As Boolean = False
		For Each lvItem As ListViewItem In lstExplorer.Items
			Dim Features As New cIEDFeaturesSupported(CType(lvItem.Tag, cIEDIdentification))
			If Features.EditSupported Then OneEditSupported = True : Exit For
		Next
		lnklblSelectAllSupported.Enabled = OneEditSupported
		Return True
	End Function
	''' <summary>
	''' Rebuilds the template ID list from scratch on each call. It has no error handling of its
	''' own, so exceptions from the file search or parsing reach the caller of PerformPreProcessing.
	''' </summary>
	Private Sub LoadTemplatesIDs()
		m_TemplateIDs.Clear()
		' Searches the template folder for the current edition for .icd files, including all
		' subfolders.
		For Each TemplateFilePath As String In IO.Directory.GetFiles(CTemplateFromRegistry.GetTemplateFromRegistry(SettingsPropertyProxy.IEC_Edition, False), "*.icd", IO.SearchOption.AllDirectories)
			Dim uniqueID As String = New cSCL(TemplateFilePath).GetUniqueID("TEMPLATE").Trim
			' IDs are trimmed; empty IDs are skipped and duplicate IDs are stored once.
			If Not String.IsNullOrEmpty(uniqueID) AndAlso Not m_TemplateIDs.Contains(uniqueID) Then m_TemplateIDs.Add(uniqueID)
		Next
	End Sub
	Public Overloads Function GetFormText() As String
		Return Me.Text
	End Function
	''' <summary>
	''' Resolves to the MDI parent when this form is an MDI child and to the plain Parent otherwise;
	''' either one must implement IMainForm.
	''' </summary>
	Private ReadOnly Property MyParentControl() As IMainForm
		Get
			Return CType(IIf(Me.IsMdiChild, Me.MdiParent, Me.Parent), IMainForm)
		End Get
	End Property
	''' <summary>
	''' Fills the list from the SCL summary and updates the counters. Any exception is shown in a
	''' message box, and the items added before the failure stay in the list.
	''' </summary>
	Private Sub ProcessSCLContent()
		Try
			' Reset all counters to zero
			Dim IEDCount As Integer = 0

			lblSchemaVer.Text = m_SCL_Schema_ver
			' The summary is read from the file whose path is stored in the form's Tag.
			Dim IEDs() As cIEDIdentification = CType(New cSCL(CStr(Me.Tag)).GenerateIEDSummary, cIEDIdentification())
			' The total counts every IED in the summary, including those that are not added to the
			' list.
			lblTotalIEDs.Text = IEDs.Length.ToString
			Me.Text = New cFormTitles(Me.Tag.ToString).CompileFormTitle(cFormTitles.MyFormType.Explorer)
			' Only connected IEDs are listed. Each goes into the group keyed by its sub-network
			' name, which is created the first time that name appears.
			For Each anIED As cIEDIdentification In IEDs
				If anIED.Connected Then
					' Add new group for Sub-Network (if needed)
					Dim lvGroup As ListViewGroup = lstExplorer.Groups(anIED.SubNetworkName)
					If lvGroup Is Nothing Then lvGroup = lstExplorer.Groups.Add(anIED.SubNetworkName, My.Resources.VALUE_SUBNETWORK & ": " & anIED.SubNetworkName)

					' Please note image list is case sensitive
					Dim Img_N_ID As String = "UnSupported"
					' The counter and the supported image apply only to IEDs that have this flag
					' set. The item key is SubNetwork:IED:AccessPoint, so the same IED on two
					' access points gives two items.
					If anIED.MelrovexIED Then IEDCount += 1 : Img_N_ID = My.Resources.VALUE_SUPPORTED

					' Create new lstExplorer item
					Dim newItem As ListViewItem = lstExplorer.Items.Add(anIED.SubNetworkName & ":" & anIED.IEDName & ":" & anIED.APName, anIED.IEDName, Img_N_ID)

					' Set subitems values based on current available columns
					'  Positions must match order of columns:
					'  0: IED Name, 1: Sub-Network, 2: Description, 3: Type, 4: Cfg Rev, 5: Clock Source
					newItem.SubItems.Add(anIED.SubNetworkName)
					' The sub-item order must match the column order, because Show_IED_Details
					' reads indexes 3, 4 and 5 and SaveDefaultLookAndFeel addresses columns 0 to
					' 4.
					newItem.SubItems.Add(anIED.IEDDescription)
					newItem.SubItems.Add(anIED.IEDType)
					newItem.SubItems.Add(anIED.ConfigRev)
					newItem.SubItems.Add(anIED.ClockSource.ToString)

					' Flagged IEDs are shown in bold, and all others in grey text.
					If anIED.MelrovexIED Then
						newItem.Font = New Font(newItem.Font, FontStyle.Bold)
					Else
						newItem.ForeColor = System.Drawing.SystemColors.GrayText
					End If
					' Adding the item to the group after it has been added to the list is what
					' places it under its sub-network heading.
					lvGroup.Items.Add(newItem)
					' Stores a clone, so later changes to the item's identification do not reach
					' the summary array.
					newItem.Tag = anIED.Clone
				End If
			Next
			' Counts only the flagged IEDs among the connected ones.
			lblNumMelrovexIEDs.Text = IEDCount.ToString
		Catch ex As Exception
			cApplicationMessageBox.Show(ex.Message & ControlChars.CrLf & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	''' <summary>
	''' Clears the check marks on the view menu items and on one level of their sub-items, so the
	''' handler that calls it can then check only its own item.
	''' </summary>
	Private Sub TurnOffAllViewCheckMarks()
		For Each item1 As ToolStripMenuItem In mnuView_View.DropDownItems
			item1.Checked = False
			If item1.DropDownItems.Count > 0 Then
				For Each item2 As ToolStripMenuItem In item1.DropDownItems
					item2.Checked = False
				Next
			End If
		Next
	End Sub
	''' <summary>
	''' Stores the group state, the view, the splitter position, and the widths and display order of
	''' the first five columns; the clock source column is not saved.
	''' </summary>
	Private Sub SaveDefaultLookAndFeel()
		' Skipped during a restore, since restoring the size and view raises events that would
		' otherwise save values before all of them are restored.
		If Not m_InitDefaultLookAndFeel Then
			My.Settings.Explorer_GroupState = lstExplorer.ShowGroups
			My.Settings.Explorer_View = lstExplorer.View
			My.Settings.Explorer_ColumnNameWidth = lstExplorer.Columns(0).Width
			My.Settings.Explorer_ColumnSubNetworkWidth = lstExplorer.Columns(1).Width
			My.Settings.Explorer_ColumnDescriptionWidth = lstExplorer.Columns(2).Width
			My.Settings.Explorer_ColumnTypeWidth = lstExplorer.Columns(3).Width
			My.Settings.Explorer_ColumnConfigRevWidth = lstExplorer.Columns(4).Width
			My.Settings.Explorer_ColumnNameDisplayIndex = lstExplorer.Columns(0).DisplayIndex
			My.Settings.Explorer_ColumnSubNetworkDisplayIndex = lstExplorer.Columns(1).DisplayIndex
			My.Settings.Explorer_ColumnDescriptionDisplayIndex = lstExplorer.Columns(2).DisplayIndex
			My.Settings.Explorer_ColumnTypeDisplayIndex = lstExplorer.Columns(3).DisplayIndex
			My.Settings.Explorer_ColumnConfigRevDisplayIndex = lstExplorer.Columns(4).DisplayIndex
            My.Settings.Explorer_Split = Me.ExplorerSplitContainer.SplitterDistance
		End If
	End Sub
	''' <summary>
	''' The guard flag is set at the start and cleared at the end, so SaveDefaultLookAndFeel ignores
	''' the events that these assignments raise.
	''' </summary>
	Private Sub RestoreDefaultLookAndFeel()
		m_InitDefaultLookAndFeel = True

		' Sizes the form to fill the parent's client area.
		Me.Size = CType(Me.MyParentControl, Form).ClientSize
		lstExplorer.ShowGroups = My.Settings.Explorer_GroupState
		mnuView_ShowInGroups.Checked = lstExplorer.ShowGroups
        lstExplorer.View = My.Settings.Explorer_View
		' Calling the view handlers syncs the check marks and the ShowInGroups visibility with the
		' restored view; only Details, List and Tile are handled here.
		Select Case lstExplorer.View
            Case System.Windows.Forms.View.Details : mnuView_View_Details_Click(Me, New System.EventArgs)
            Case System.Windows.Forms.View.List : mnuView_View_List_Click(Me, New System.EventArgs)
            Case System.Windows.Forms.View.Tile : mnuView_View_Tiles_Click(Me, New System.EventArgs)
		End Select
		' The saved values are applied to the columns in the same order in which
		' SaveDefaultLookAndFeel stores them.
		lstExplorer.Columns(0).Width = My.Settings.Explorer_ColumnNameWidth
		lstExplorer.Columns(1).Width = My.Settings.Explorer_ColumnSubNetworkWidth
		lstExplorer.Columns(2).Width = My.Settings.Explorer_ColumnDescriptionWidth
		lstExplorer.Columns(3).Width = My.Settings.Explorer_ColumnTypeWidth
		lstExplorer.Columns(4).Width = My.Settings.Explorer_ColumnConfigRevWidth
		lstExplorer.Columns(0).DisplayIndex = My.Settings.Explorer_ColumnNameDisplayIndex
		lstExplorer.Columns(1).DisplayIndex = My.Settings.Explorer_ColumnSubNetworkDisplayIndex
		lstExplorer.Columns(2).DisplayIndex = My.Settings.Explorer_ColumnDescriptionDisplayIndex
		lstExplorer.Columns(3).DisplayIndex = My.Settings.Explorer_ColumnTypeDisplayIndex
		lstExplorer.Columns(4).DisplayIndex = My.Settings.Explorer_ColumnConfigRevDisplayIndex
        Me.ExplorerSplitContainer.SplitterDistance = My.Settings.Explorer_Split

		' From here on, layout changes are saved again.
		m_InitDefaultLookAndFeel = False
	End Sub
	''' <summary>
	''' Shows the wait cursor while the editor opens. Finally always resets the status and cursor,
	''' including after an error message or when editing is not supported.
	''' </summary>
	Private Sub EditIEDConfiguration(ByVal lvItem As ListViewItem)
		MyParentControl.SetWaitCursor(True)
		Try
            Dim Features As New cIEDFeaturesSupported(CType(lvItem.Tag, cIEDIdentification))
            ' IEDs without edit support are skipped without any message, since a double-click
            ' reaches this routine without the link checks.
            If Features.EditSupported Then
                Dim cED As New cMCLEditorFromSCDFile(MyParentControl, DirectCast(Me.Tag, String), cFormTitles.MyFormType.MCLEDITOR_SCL, CType(lvItem.Tag, cIEDIdentification), m_SCL_Schema_ver, m_SchemaErr)
                cED.OriginalSCDFileFolder = Me.OriginalSCDFileFolder
                cED.Execute()
            End If
		Catch ex As Exception
			cApplicationMessageBox.Show(ex.Message & ControlChars.CrLf & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			' Runs on success and on failure, so the parent never keeps the wait cursor.
			MyParentControl.ResetStatus()
			MyParentControl.SetWaitCursor(False)
		End Try
	End Sub
	''' <summary>
	''' Passing Nothing hides the details panel. Otherwise the type, configuration revision and
	''' clock source are read from sub-items 3, 4 and 5, and the manufacturer from the item's Tag.
	''' </summary>
	Private Sub Show_IED_Details(ByVal lvItem As ListViewItem)
		If lvItem Is Nothing Then
			tlpIEDDetails.Visible = False
		Else
			Dim lvIEDIDs As cIEDIdentification = TryCast(lvItem.Tag, cIEDIdentification)
			lblIEDName.Text = lvItem.Text
			lblIEDType.Text = lvItem.SubItems(3).Text
			lblConfRev.Text = lvItem.SubItems(4).Text
			lblIEDManf.Text = lvIEDIDs.IEDManufacturer
			lblIEDClockSource.Text = lvItem.SubItems(5).Text
			tlpIEDDetails.Visible = True
		End If
	End Sub

    ''' <summary>
    ''' Walks the control tree depth-first and gives every control without a help keyword the given
    ''' keyword with topic navigation.
    ''' </summary>
    Private Sub Register_controls_help_keyword(ByRef Parent As Object, ByVal HelpKeyword As String)
        For Each RegisteringControlhst As Control In CType(Parent, IEnumerable)
            ' Controls that already have a keyword keep it; only empty ones are filled.
            If String.IsNullOrEmpty(MyHelpProvider.GetHelpKeyword(RegisteringControlhst)) Then
                MyHelpProvider.SetHelpKeyword(RegisteringControlhst, HelpKeyword)
                MyHelpProvider.SetHelpNavigator(RegisteringControlhst, HelpNavigator.Topic)
            End If
            ' Recurses into child controls so that nested controls inside panels and containers
            ' are covered too.
            If RegisteringControlhst.Controls.Count > 0 Then Register_controls_help_keyword(RegisteringControlhst.Controls, HelpKeyword)
        Next
    End Sub

End Class
