Imports IEC61850_IED_Configurator.CommunicationsDataConfig
Imports IEC61850_IED_Configurator.IED_AddressConfig
Imports IEC61850_IED_Configurator.IEDCommonIncludes
Imports IEC61850_IED_Configurator.MCLDataConfiguration
Imports MCLLib
Imports MCLLib.MCLDataCommon

Imports System.ComponentModel

Imports SCLLib
Imports SCLLib.SCLConsts
Imports SCLLib.SCLIdentifiers
Imports SCLLib.SCLEnums
Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

    Private Sub ctxCBDatset_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) _
        Handles ctxCBDatset.Opening

        'Examine the control that caused the context menu to appear
        Dim ctxMenu As ContextMenuStrip = DirectCast(sender,  _
                                            System.Windows.Forms.ContextMenuStrip)
        Dim ctrl As Control = ctxMenu.SourceControl

        'Do not permit the context menu to appear if IED details cannot be edited
        If In_Manual_edit_mode() = False Then
            ' Cancelling stops the menu from opening at all.
            e.Cancel = True
            Exit Sub
        End If

        'Remove any existing tooltip
        Clear_tooltip(ctrl)

        'Disable all menu items
        For Each oItem As ToolStripItem In ctxMenu.Items
            ' Every item is reset first so that only items matching the current combo state end up
            ' enabled.
            Handle_MenuItem_state(oItem, True, False)
        Next

        'Update the menu items according to context
        If TypeOf ctrl Is ComboBox Then
            Dim cbo As ComboBox = DirectCast(ctrl, ComboBox)
            Dim oItem As ToolStripItem

            ' Create is offered only for an empty combo and Delete only for a non-empty one, so
            ' the two are never enabled together. Typed text with no matching item enables Delete
            ' but not Edit.
            If cbo.SelectedItem Is Nothing _
            AndAlso String.IsNullOrEmpty(cbo.Text) Then
                'Create dataset menu item should be available only if
                'nothing is selected in the comboBrx
                oItem = ctxCBDatset_CreateNew
                Handle_MenuItem_state(oItem, True, True)
                ctxCBDatset_CreateNew = DirectCast(oItem, ToolStripMenuItem)
            End If

            If Not String.IsNullOrEmpty(cbo.Text) Then
                'Delete assignment menu item should be available if
                'a dataset was previously assigned
                oItem = ctxCBDatset_DeleteAssignment
                Handle_MenuItem_state(oItem, True, True)
                ctxCBDatset_DeleteAssignment = DirectCast(oItem, ToolStripMenuItem)
            End If

            If Not cbo.SelectedItem Is Nothing Then
                'Edit dataset menu item should be aviable if
                'a dataset is selected
                oItem = ctxCBDatset_EditDataset
                Handle_MenuItem_state(oItem, True, True)
                ctxCBDatset_EditDataset = DirectCast(oItem, ToolStripMenuItem)
            End If
        End If

    End Sub

    Private Sub ctxCBDatset_CreateNew_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles ctxCBDatset_CreateNew.Click

        Dim strLocn, strDSName As String
        Dim intP As Integer
        strLocn = tvPages.SelectedNode.Text
        ' The selected node text must contain a "\" or "/". A "\" takes precedence, and the part
        ' before the last separator is the location, e.g. "System\LLN0\DS1" gives "System\LLN0".
        intP = IIf(strLocn.LastIndexOf("\") <> -1, strLocn.LastIndexOf("\"), strLocn.LastIndexOf("/"))
        strLocn = strLocn.Substring(0, intP)

        strDSName = Derive_dataset_name(strLocn)

        Dim strDssplit() As String = strDSName.Split(New Char() {"\"c, "/"c})
        ' A failure while filling in the combo text is ignored, so the dataset is still created.
        Try
            Dim ctrl As Control = DirectCast(DirectCast(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl
            If strDssplit.Length = 3 Then
                ' Builds the reference the combo displays, e.g. IED name "IED1" and
                ' "System\LLN0\DS1" give "IED1System/LLN0$DS1". Names that do not split into
                ' exactly three parts leave the combo text unchanged.
                Dim strRefer As String = m_IED.IEDName & strDssplit(0) & "/" & strDssplit(1) & "$" & strDssplit(2)
                If TypeOf ctrl Is ComboBox Then
                    DirectCast(ctrl, ComboBox).Text = strRefer
                End If
            End If
        Catch ex As Exception
        End Try

        Call Create_Dataset(sender, strLocn, strDSName)


    End Sub

    Private Sub ctxCBDatset_DeleteAssignment_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles ctxCBDatset_DeleteAssignment.Click

        Dim ctrl As Control

        Try
            ctrl = DirectCast(DirectCast(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl
            If TypeOf ctrl Is ComboBox Then
                DirectCast(ctrl, ComboBox).SelectedItem = Nothing
                DirectCast(ctrl, ComboBox).Text = String.Empty
            End If
        Catch
        End Try

    End Sub

    Private Sub ctxCBDatset_EditDataset_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles ctxCBDatset_EditDataset.Click

        Dim configNode As TreeNode = Nothing

        Dim strDS As String
        Try
            strDS = DirectCast(DirectCast(sender, ToolStripMenuItem).Owner, ContextMenuStrip).SourceControl.Text
            ' Reverses the combo format built on creation, e.g. "IED1System/LLN0$DS1" becomes
            ' "System\LLN0\DS1", the path used by the datasets branch of the tree.
            If strDS.StartsWith(m_IED.IEDName) Then strDS = strDS.Substring(m_IED.IEDName.Length)
            'Replace "$" and "/" with "\"
            strDS = strDS.Replace("$", "\").Replace("/", "\")
            configNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_DATASETS, True)

            Find_and_select_MCL_TreeNode(configNode, strDS)

        Catch ex As Exception

        End Try

    End Sub

    Private Sub DatasetMenuStrip_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) _
        Handles DatasetMenuStrip.Opening

        'Examine the control that caused the context menu to appear
        Dim ctxMenu As ContextMenuStrip = DirectCast(sender,  _
                                            System.Windows.Forms.ContextMenuStrip)
        Dim ctrl As Control = ctxMenu.SourceControl

        'Do not permit the context menu to appear if IED details cannot be edited
        If In_Manual_edit_mode() = False Then
            e.Cancel = True
            Exit Sub
        End If

        'Disable all menu items
        For Each oItem As ToolStripItem In ctxMenu.Items
            Handle_MenuItem_state(oItem, False, False)
        Next

        'Update the menu items according to context
        If ctrl Is lvDatSet_FCDA _
        Then
            Dim oItem As ToolStripItem

            oItem = Dataset_AddFCDA_MenuItem
            Handle_MenuItem_state(oItem, True, FCDA_Add_ToolStripButton.Enabled)
            Dataset_AddFCDA_MenuItem = DirectCast(oItem, ToolStripMenuItem)

            oItem = Dataset_DeleteFCDA_MenuItem
            Handle_MenuItem_state(oItem, True, FCDA_Delete_ToolStripButton.Enabled)
            Dataset_DeleteFCDA_MenuItem = DirectCast(oItem, ToolStripMenuItem)

        ElseIf ctrl Is tvPages Then
            Dim oItem As ToolStripItem

            oItem = Dataset_AddNewDataset_MenuItem
            Handle_MenuItem_state(oItem, True, _PanelManager.SelectedPanel Is gmpDataset_Summary)
            Dataset_AddNewDataset_MenuItem = DirectCast(oItem, ToolStripMenuItem)

            ' For editions other than 1, Delete is re-enabled only on the dataset panel. Elsewhere
            ' it stays disabled by the loop above.
            If (m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1) Then
                oItem = Dataset_DeleteDataset_MenuItem
                Handle_MenuItem_state(oItem, True, _PanelManager.SelectedPanel Is gmpDataset)
                Dataset_DeleteDataset_MenuItem = DirectCast(oItem, ToolStripMenuItem)
            ElseIf _PanelManager.SelectedPanel Is gmpDataset Then
                Dim bEnable As Boolean = True
                Dim FullDSName() As String = tvPages.SelectedNode.Text.Split("\"c)
                If FullDSName.Length > 0 Then
                    ' The name is compared case-insensitively against the last "\" segment of the
                    ' node text. Only P40 devices block deleting this dataset.
                    If m_IsP40 AndAlso FullDSName(FullDSName.Length - 1).ToUpper = "HighPerformGOOSE".ToUpper Then
                        bEnable = False ' this is part of the pre-configured GOOSE dataset
                    End If
                End If

                oItem = Dataset_DeleteDataset_MenuItem
                Handle_MenuItem_state(oItem, True, bEnable)
                Dataset_DeleteDataset_MenuItem = DirectCast(oItem, ToolStripMenuItem)
            End If

        End If

    End Sub

    Private Sub Dataset_AddNewDataset_MenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles Dataset_AddNewDataset_MenuItem.Click, AddDataset_Button.Click

        Dim dlgDatasetPopup As Popup_Datset_Location = Nothing

        ' The location dialog is used only for edition 1 or when FPN support is set. Otherwise
        ' every new dataset goes to System\LLN0. An associated ICD file is preferred as the source
        ' of locations.
        If (m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1) _
            Or (Not String.IsNullOrEmpty(m_MCLDataScratchPad.IEDDetails.FpnSupport)) _
            Then
            If Not String.IsNullOrEmpty(m_Associated_ICD_file) _
                Then dlgDatasetPopup = New Popup_Datset_Location(m_IED, m_Associated_ICD_file) _
                Else dlgDatasetPopup = New Popup_Datset_Location(m_IED, m_MCLDataScratchPad)
        End If

        If Not dlgDatasetPopup Is Nothing Then
            Dim strDefaultLocn As String
            strDefaultLocn = tvPages.SelectedNode.Text
            ' From the datasets root node, the dialog starts at System\LLN0.
            If strDefaultLocn.Equals(My.Resources.SECTION_DATASETS) Then
                strDefaultLocn = "System\LLN0"
            End If
            If dlgDatasetPopup.PerformPreProcessing(strDefaultLocn, False) Then
                Dim ctrl As Control = Nothing

                ' A button click anchors the popup on the button. A menu item is not a Control, so
                ' its click anchors the popup on the form.
                If TypeOf (sender) Is Control Then
                    ctrl = DirectCast(sender, Control)
                ElseIf TypeOf (sender) Is ContextMenuStrip Then
                    ctrl = DirectCast(sender, ContextMenuStrip).SourceControl
                Else
                    ctrl = Me
                End If
                Dim PopupDialog As New gPopup.gPopup(dlgDatasetPopup, ctrl) With {.AnimationSpeed = 0, _
                                                        .UseFading = True, _
                                                        .ShowShadow = True, _
                                                        .HorizontalPlacement = gPopup.gPopup.enumPlacement.Bottom}

                PopupDialog.ShowDialog()
                If dlgDatasetPopup.Cancelled = False Then Call Create_Dataset(sender, dlgDatasetPopup.Dataset_Location, "")
            End If

        Else

            Call Create_Dataset(sender, "System\LLN0", "")
        End If

    End Sub

    Private Sub Dataset_DeleteDataset_MenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles Dataset_DeleteDataset_MenuItem.Click

        ' The node is captured before the selection moves to the datasets root, because the
        ' deletion needs the dataset's own node text.
        Dim CurrentNode As TreeNode = tvPages.SelectedNode
        Dim DSetParentNode As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_DATASETS, True)
        If DSetParentNode IsNot Nothing Then
            DSetParentNode.EnsureVisible()
            tvPages.SelectedNode = DSetParentNode
        End If
        If Delete_dataset(CurrentNode.Text, False) = True Then
            Read_MCL_Component_data(DSetParentNode)
            Call Flag_data_changed(sender)
        End If

    End Sub

    Private Sub DatasetToolStrip_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) _
    Handles DatasetToolStrip.ItemClicked
        ' Giving the tool strip focus makes the field that had focus raise its Leave event.
        DatasetToolStrip.Focus()
    End Sub

    Private Sub Set_FCDA_Toolbar_button_states(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) _
        Handles lvDatSet_FCDA.ItemSelectionChanged

        'This procedure is triggered whenever an FCDA is selected
        'It updates the toolbar buttons related to the FCDA list according
        'to the content and selection state of the list

        Dim bIsFCRef As Boolean = False
        Dim nSelectedIndex As Integer = -1

        'Set nSelectedIndex to the row index of the selected FCDA
        If lvDatSet_FCDA.SelectedItems.Count > 0 _
            Then nSelectedIndex = lvDatSet_FCDA.SelectedItems(0).Index

        ' An FC reference is recognised only when it is the sole entry. While it is present,
        ' adding more entries is blocked.
        If lvDatSet_FCDA.Items.Count = 1 Then bIsFCRef = FCDA_is_an_FC_reference(lvDatSet_FCDA.Items(0).Text)

        FCDA_Delete_ToolStripButton.Enabled = In_Manual_edit_mode() _
                                            AndAlso lvDatSet_FCDA.SelectedItems.Count > 0

        ' With no selection nSelectedIndex is -1, but the single-selection test keeps both move
        ' buttons disabled.
        FCDA_MoveDown_ToolStripButton.Enabled = In_Manual_edit_mode() _
                                              AndAlso nSelectedIndex < lvDatSet_FCDA.Items.Count - 1 _
                                              AndAlso lvDatSet_FCDA.SelectedItems.Count = 1

        FCDA_MoveUp_ToolStripButton.Enabled = In_Manual_edit_mode() _
                                              AndAlso nSelectedIndex > 0 _
                                              AndAlso lvDatSet_FCDA.SelectedItems.Count = 1

        If m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1 Then
            FCDA_Add_ToolStripButton.Enabled = In_Manual_edit_mode() _
                                               AndAlso Not bIsFCRef
        Else
            ' Editions other than 1 also cap the dataset at Max_Attributes attributes.
            FCDA_Add_ToolStripButton.Enabled = In_Manual_edit_mode() _
                                               AndAlso Not bIsFCRef _
                                               AndAlso GetDataSetAttrCount() < m_MCLDataScratchPad.Dataset.Max_Attributes
        End If

    End Sub

    Private Sub FCDA_Add_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles Dataset_AddFCDA_MenuItem.Click, FCDA_Add_ToolStripButton.Click

        ' Without an associated ICD file there is nothing to pick from, so the command does
        ' nothing.
        If String.IsNullOrEmpty(m_Associated_ICD_file) Then Exit Sub ' unable to proceed

        Dim CurrentDS As cDataset = Nothing
        ' For edition 1 the picker is given the number of list entries. For other editions it gets
        ' the dataset's attribute count when the dataset is found.
        Dim TargetCount As UInt32 = CType(lvDatSet_FCDA.Items.Count, UInt32)

        If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
            CurrentDS = GetDataSet()

            If CurrentDS IsNot Nothing Then
                If m_IsP40 Then
                    If CurrentDS.Name.ToUpper = "HighPerformGOOSE".ToUpper Then
                        ' Changing the pre-configured P40 GOOSE dataset needs explicit
                        ' confirmation. No aborts the add.
                        If cApplicationMessageBox.Show(My.Resources.WARNING_PRE_CONF_DATASET_MODIFY + vbCrLf + vbCrLf + My.Resources.MSGBOX_WISH_TO_CONTINUE, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                            Exit Sub
                        End If
                    End If
                End If
                TargetCount = CurrentDS.nAttrCount
            End If
        End If

        Dim FCDAPicker As New frmDatasetPicker(m_Associated_ICD_file, TargetCount)
        If FCDAPicker.PerformPreProcessing(m_IED.IEDName) = True Then
            If lvDatSet_FCDA.SelectedItems.Count = 1 Then
                ' The selected entry's text must contain at least one "." here. E.g. "X.1.Y" gives
                ' class "X" and instance "1".
                Dim LN_Class As String = lvDatSet_FCDA.SelectedItems(0).Text.Split("."c)(0)
                Dim LN_inst As String = lvDatSet_FCDA.SelectedItems(0).Text.Split("."c)(1)
                FCDAPicker.Preselect_LN_Instance(LN_Class, LN_inst)
            End If
            FCDAPicker.ShowDialog()

            If FCDAPicker.Cancelled = False Then
                'Populate lvDatSet_FCDA with the items picked by the user
                If FCDAPicker.SelectedItems.Length > 0 Then
                    Dim nInsertPoint As Integer = -1
                    If lvDatSet_FCDA.SelectedItems.Count = 1 Then
                        ' Picked entries go directly after the selected entry, and the insert
                        ' point advances so they keep the picker's order. With no selection they
                        ' are appended.
                        nInsertPoint = lvDatSet_FCDA.Items.IndexOf(lvDatSet_FCDA.SelectedItems(0)) + 1
                    End If

                    For Each Selected As String In FCDAPicker.SelectedItems
                        Dim ExpandList As String() = Expand_FC_Dataset_definition(Selected)
                        For Each DsEntry As String In ExpandList
                            ' The entry text is also the item key, so an entry already in the list
                            ' is skipped instead of duplicated.
                            If Not lvDatSet_FCDA.Items.ContainsKey(DsEntry) Then
                                If nInsertPoint = -1 Then
                                    Call lvDatSet_FCDA.Items.Add(DsEntry, DsEntry, "FCDA")
                                Else
                                    Call lvDatSet_FCDA.Items.Insert(nInsertPoint, DsEntry, DsEntry, "FCDA")
                                    nInsertPoint += 1
                                End If

                                If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
                                    ' For editions other than 1, every added entry needs a data
                                    ' attribute index from the picker's map, keyed by the same
                                    ' text. An existing mapping is kept.
                                    If Not CurrentDS.FcdaToDAMapList.ContainsKey(DsEntry) Then
                                        Dim DaIndex As UInt32 = FCDAPicker.m_FcdaToDAMapList.Item(DsEntry)
                                        CurrentDS.FcdaToDAMapList.Add(DsEntry, DaIndex)
                                    End If
                                End If
                            End If
                        Next

                    Next
                    ' The refresh button stays disabled unless the dataset is assigned to a
                    ' control block. It is re-evaluated at the end.
                    FCDA_Refresh_ToolStripButton.Enabled = False

                    'Refresh MCL Data Scratchpad
                    Call Update_MCL_Component_data(tvPages.SelectedNode)
                    Dim strMMSRef As String = Generate_MMS_Dataset_name(tvPages.SelectedNode.Text)
                    Call Refresh_GOOSE_Capacity_meter(strMMSRef, True)

                    'Update Fcda count label and buttons
                    If (m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1) Then
                        Set_Dataset_FCDA_count()
                    Else
                        Set_Dataset_FCDA_count(m_MCLDataScratchPad.Dataset.Max_Attributes)
                    End If
                    FCDA_Refresh_ToolStripButton.Enabled = CheckScratchPad_Dataset_assigned_to_ControlBlock(strMMSRef)
                    Call Set_FCDA_Toolbar_button_states(lvDatSet_FCDA, Nothing)
                    Call Flag_data_changed(sender)
                End If
            End If
        End If

        ' Reached on every path after the picker is created, including a cancelled picker.
        FCDAPicker.Dispose()

    End Sub

    Private Sub FCDA_Delete_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles Dataset_DeleteFCDA_MenuItem.Click, FCDA_Delete_ToolStripButton.Click

        If (m_MCLDataScratchPad.IEC_Ed <> SCLLib.IEC_Edition.Edition_1) AndAlso m_IsP40 Then
            Dim CurrentDS As cDataset = GetDataSet()
            If CurrentDS IsNot Nothing Then
                If CurrentDS.Name.ToUpper = "HighPerformGOOSE".ToUpper Then
                    If cApplicationMessageBox.Show(My.Resources.WARNING_PRE_CONF_DATASET_MODIFY + vbCrLf + vbCrLf + My.Resources.MSGBOX_WISH_TO_CONTINUE, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' The message resource holds %DS% and %FCDA% placeholders for the dataset name and the
        ' list of entries.
        Dim strMessagePrefix As String = My.Resources.MSGBOX_DELETE_DATASET_FCDA.Replace("%DS%", tvPages.SelectedNode.Text)
        Dim FCDA_list As String = String.Empty
        ' The selected items are copied first because removing them from the list view changes
        ' SelectedItems, which would break a loop run over it directly.
        Dim SelectedList As New ArrayList

        For Each FcdaItem As ListViewItem In lvDatSet_FCDA.SelectedItems
            FCDA_list &= vbCrLf & vbTab & FcdaItem.Text
            SelectedList.Add(FcdaItem)
        Next

        strMessagePrefix = strMessagePrefix.Replace("%FCDA%", FCDA_list)
        strMessagePrefix &= vbCrLf & vbCrLf & My.Resources.MSGBOX_WISH_TO_CONTINUE

        Dim bdelete As DialogResult = DialogResult.No
        ' The "do not show again" choice is saved only when the user answers Yes with the box
        ' checked.
        If My.Settings.Always_delete_dataset_FCDA Then
            bdelete = DialogResult.Yes
        Else
            Dim ActionLaterCheckState As CheckState = CheckState.Unchecked
            bdelete = cApplicationMessageBox.Show(strMessagePrefix, MessageBoxButtons.YesNo,
                            MessageBoxIcon.Question,
                            My.Resources.MSGBOX_DO_NOT_SHOW_AGAIN,
                            CheckState.Unchecked,
                            ActionLaterCheckState)

            If bdelete = DialogResult.Yes AndAlso ActionLaterCheckState = CheckState.Checked Then
                My.Settings.Always_delete_dataset_FCDA = True
                My.Settings.Save()
            End If
        End If

        If bdelete = DialogResult.Yes Then
            Dim nIndex As Integer = 0
            Dim strMMSReference As String = Generate_MMS_Dataset_name(tvPages.SelectedNode.Text)
            Dim CurrentDS As cDataset = GetDataSet()

            For Each OlvItm As ListViewItem In SelectedList
                ' nIndex ends as the position of the last removed item, and the item now at that
                ' position gets the selection. E.g. with 5 entries, deleting entries 3 and 4
                ' leaves nIndex = 3, which is then clamped to 2. An empty list gives -1 and
                ' selects nothing.
                nIndex = OlvItm.Index
                lvDatSet_FCDA.Items.Remove(OlvItm)

                If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
                    Dim DAIndex As UInt32 = 0
                    If CurrentDS.FcdaToDAMapList.TryGetValue(OlvItm.Text, DAIndex) Then
                        ' The map entry is dropped only if no remaining list entry still uses the
                        ' same key.
                        If Not lvDatSet_FCDA.Items.ContainsKey(OlvItm.Text) Then
                            CurrentDS.FcdaToDAMapList.Remove(OlvItm.Text)
                        End If
                    End If
                End If
            Next

            If nIndex >= lvDatSet_FCDA.Items.Count Then nIndex = lvDatSet_FCDA.Items.Count - 1
            If nIndex >= 0 Then
                lvDatSet_FCDA.Items(nIndex).Selected = True
                lvDatSet_FCDA.Items(nIndex).EnsureVisible()
                lvDatSet_FCDA.Focus()
            End If

            FCDA_Refresh_ToolStripButton.Enabled = False
            'Refresh MCL Data Scratchpad
            Call Update_MCL_Component_data(tvPages.SelectedNode)
            'Update Fcda count label and buttons
            Call Refresh_GOOSE_Capacity_meter(strMMSReference, True)
            If (m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1) Then
                Set_Dataset_FCDA_count()
            Else
                Set_Dataset_FCDA_count(m_MCLDataScratchPad.Dataset.Max_Attributes)
            End If
            FCDA_Refresh_ToolStripButton.Enabled = CheckScratchPad_Dataset_assigned_to_ControlBlock(strMMSReference)
            Call Set_FCDA_Toolbar_button_states(lvDatSet_FCDA, Nothing)
            Call Flag_data_changed(sender)
        End If

    End Sub

    Private Sub FCDA_Expand_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles Dataset_ExpandDataset_MenuItem.Click, FCDA_Expand_ToolStripButton.Click

        ' Requires at least one list entry. The first entry is expanded and replaces the whole
        ' list, and an empty expansion leaves the list unchanged.
        Dim strFCDAList() As String = Expand_FC_Dataset_definition(lvDatSet_FCDA.Items(0).Text)

        If strFCDAList.Length > 0 Then
            Dim CurrentDS As cDataset = GetDataSet()
            lvDatSet_FCDA.Items.Clear()

            For Each strFCDA As String In strFCDAList
                Call lvDatSet_FCDA.Items.Add(strFCDA, strFCDA, "FCDA")
            Next

            Dim strMMSReference As String = Generate_MMS_Dataset_name(tvPages.SelectedNode.Text)
            'Update Fcda count label and buttons
            If (m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1) Then
                Set_Dataset_FCDA_count()
            Else
                Set_Dataset_FCDA_count(m_MCLDataScratchPad.Dataset.Max_Attributes)
            End If
            FCDA_Refresh_ToolStripButton.Enabled = CheckScratchPad_Dataset_assigned_to_ControlBlock(strMMSReference)

            Call Set_FCDA_Toolbar_button_states(lvDatSet_FCDA, Nothing)

            Call Flag_data_changed(sender)
        End If

    End Sub

    Private Sub FCDA_Move_ToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FCDA_MoveUp_ToolStripButton.Click, FCDA_MoveDown_ToolStripButton.Click

        Dim nDirection As Integer = 1

        If DirectCast(sender, ToolStripButton).Name.Equals(Me.FCDA_MoveUp_ToolStripButton.Name) Then _
            nDirection = -1

        Dim strMMSReference As String
        With lvDatSet_FCDA
            ' Needs one selected entry, which the move button states guarantee when they are
            ' enabled.
            Dim nFcdaIndex As Integer = .SelectedItems(0).Index
            If (nDirection = -1 AndAlso nFcdaIndex = 0) Or
                (nDirection = 1 AndAlso nFcdaIndex = lvDatSet_FCDA.Items.Count - 1) Then
                Exit Sub
            End If

            ' Only the texts of the two rows are swapped. The ListViewItem objects stay in place,
            ' and the selection is then moved to the row that now holds the moved text.
            For nsubItem As Integer = 0 To .Items(nFcdaIndex).SubItems.Count - 1
                Dim strTemp As String = .Items(nFcdaIndex + nDirection).SubItems(nsubItem).Text
                .Items(nFcdaIndex + nDirection).SubItems(nsubItem).Text = .Items(nFcdaIndex).SubItems(nsubItem).Text
                .Items(nFcdaIndex).SubItems(nsubItem).Text = strTemp
            Next
            .SelectedItems.Clear()
            With .Items(nFcdaIndex + nDirection)
                .Selected = True
                .Focused = True
                .EnsureVisible()
            End With
            .Refresh()
            .Focus()
        End With
        strMMSReference = Generate_MMS_Dataset_name(tvPages.SelectedNode.Text)

        FCDA_Refresh_ToolStripButton.Enabled = CheckScratchPad_Dataset_assigned_to_ControlBlock(strMMSReference)

    End Sub

    Private Sub FCDA_Refresh_ToolStripButton_Click(sender As Object, e As EventArgs) Handles FCDA_Refresh_ToolStripButton.Click
        Dim strDataset As String = Generate_MMS_Dataset_name(tvPages.SelectedNode.Text)
        ' Updates the ConfRev linked to this dataset. The button is then disabled until the list
        ' is changed again.
        UpdateScratchPad_Dataset_ConfRev(strDataset, True)
        FCDA_Refresh_ToolStripButton.Enabled = False
    End Sub

    'SNTP
    '----
    Private Sub cmbSNTP_QuickPick_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSNTP_Name.SelectedValueChanged
        If cmbSNTP_Name.SelectedItem IsNot Nothing Then
            ' The previous flag is restored rather than cleared, so a block set by an outer caller
            ' stays in force. The change is flagged once after all three fields are filled.
            Dim Old_Blockflag As Boolean = m_BlockChangeMarker
            With DirectCast(cmbSNTP_Name.SelectedItem, cTimeServer)
                m_BlockChangeMarker = True
                txtSNTPAPName.Text = .APName
                txtSNTPSubNetwork.Text = .SubnetName
                ipcSNTPIPAddress.Text = .IPAddress
                m_BlockChangeMarker = Old_Blockflag
                Call Flag_data_changed(sender)
            End With
        End If


    End Sub

    Private Sub SetAnyCastSNTP_Button_Click(sender As Object, e As EventArgs) Handles SetAnyCastSNTP_Button.Click
        Dim SubNetMask As UInt32 = DecodeIPAddressAsUInt32(m_MCLDataScratchPad.CommunicationsConfig.Addresses.SubNetMask)
        Dim GateWay As UInt32 = DecodeIPAddressAsUInt32(m_MCLDataScratchPad.CommunicationsConfig.Addresses.IPAddress)
        Dim SNTPAddress As UInt32 = (Not SubNetMask) Or GateWay
        ' Writes the 32-bit value as a dotted quad, most significant byte first.
        ipcSNTPIPAddress.Text = CStr((SNTPAddress >> 24) And 255) + "." + CStr((SNTPAddress >> 16) And 255) + "." + CStr((SNTPAddress >> 8) And 255) + "." + CStr((SNTPAddress) And 255)

        ' The address no longer matches a listed time server, so the server name and its fields
        ' are cleared. The SelectedValueChanged handler skips a null selection, so it leaves the
        ' address just set in place.
        cmbSNTP_Name.SelectedItem = Nothing
        txtSNTPSubNetwork.Text = String.Empty
        txtSNTPAPName.Text = String.Empty
    End Sub

    'Handling CTRL+c key
    '===================
    Public Sub CopyableControlHasEnter(ByVal sender As Object, ByVal e As EventArgs) _
        Handles _
                txtSubstationVersion.Enter, _
                txtSubstationID.Enter, _
                txtIEDDescription.Enter, _
                txtIEDType.Enter, _
                txtIEDConfigRev.Enter, _
                txtIEDName.Enter, _
                txtExtRefDataset.Enter, _
                txtExtRefGoID.Enter, _
                txtPublishGoID.Enter, _
                macPubInterfaceMACAddress.Enter, _
                numPubInterfaceVlanPriority.Enter, _
                numPubInterfaceVlanId.Enter, _
                numPubInterfaceAppID.Enter, _
                txtSNTPSubNetwork.Enter, _
                txtSNTPAPName.Enter, _
                ipcSNTPIPAddress.Enter, _
                txtEthernetSubNetwork.Enter, _
                txtExtRefSrcPath.Enter, _
                txtControls_SrcPath.Enter, _
                txtDatset_Location.Enter, _
                txtDatSet_Name.Enter, _
                numMeas_max.Enter, _
                numMeas_min.Enter, _
                txtEthernetSubNetwork2.Enter, _
                txtAnIpSrcPath.Enter, _
                txtAnIpGosID.Enter, _
                numAnIpConfRev.Enter, _
                txtAnIpDSRef.Enter, _
                numEthernetDBLockTimeout.Enter, _
                numEthernetTCPKeepAlive.Enter, _
                numExtRefTargetValue.Enter, _
                numExtRefDataIndex.Enter, _
                numExtRefAppID.Enter, _
                numExtRefConfigRev.Enter, _
                numPublishConfigRev.Enter, _
                numMeas_Deadband.Enter, _
                numAnIpDataIdx.Enter, _
                numAnIpAppID.Enter, _
                numExtRefElmIndex.Enter, _
                numAnIpElmIdx.Enter, _
                ethInterface1Control.TextControlEnter, _
                ethInterface2Control.TextControlEnter, _
                txtExtRefSrcCbName.Enter

        ' Cut, Copy and Paste act on m_CopyControl. The Leave handler must list the same controls
        ' as this one, or the commands stay enabled after focus leaves a field.
        m_CopyControl = DirectCast(sender, Control)
        mnuMain_Edit_Copy.Enabled = True
        tbrToolBar_Copy.Enabled = True
        mnuMain_Edit_Cut.Enabled = True
        tbrToolBar_Cut.Enabled = True
        mnuMain_Edit_Paste.Enabled = True
        tbrToolBar_Paste.Enabled = True

    End Sub
    Public Sub CopyableControlHasLeave(ByVal sender As Object, ByVal e As EventArgs) _
        Handles _
            txtSubstationVersion.Leave, _
                txtSubstationID.Leave, _
                txtIEDDescription.Leave, _
                txtIEDType.Leave, _
                txtIEDConfigRev.Leave, _
                txtIEDName.Leave, _
                txtExtRefDataset.Leave, _
                txtExtRefGoID.Leave, _
                txtPublishGoID.Leave, _
                macPubInterfaceMACAddress.Leave, _
                numPubInterfaceVlanPriority.Leave, _
                numPubInterfaceVlanId.Leave, _
                numPubInterfaceAppID.Leave, _
                txtSNTPSubNetwork.Leave, _
                txtSNTPAPName.Leave, _
                ipcSNTPIPAddress.Leave, _
                txtEthernetSubNetwork.Leave, _
                txtExtRefSrcPath.Leave, _
                txtControls_SrcPath.Leave, _
                txtDatset_Location.Leave, _
                txtDatSet_Name.Leave, _
                numMeas_max.Leave, _
                numMeas_min.Leave, _
                txtEthernetSubNetwork2.Leave, _
                txtAnIpSrcPath.Leave, _
                txtAnIpGosID.Leave, _
                numAnIpConfRev.Leave, _
                txtAnIpDSRef.Leave, _
                numEthernetDBLockTimeout.Leave, _
                numEthernetTCPKeepAlive.Leave, _
                numExtRefTargetValue.Leave, _
                numExtRefDataIndex.Leave, _
                numExtRefAppID.Leave, _
                numExtRefConfigRev.Leave, _
                numPublishConfigRev.Leave, _
                numMeas_Deadband.Leave, _
                numAnIpDataIdx.Leave, _
                numAnIpAppID.Leave, _
                numExtRefElmIndex.Leave, _
                numAnIpElmIdx.Leave, _
                ethInterface1Control.TextControlLeave, _
                ethInterface2Control.TextControlLeave, _
                txtExtRefSrcCbName.Leave

        m_CopyControl = Nothing
        mnuMain_Edit_Copy.Enabled = False
        tbrToolBar_Copy.Enabled = False
        mnuMain_Edit_Cut.Enabled = False
        tbrToolBar_Cut.Enabled = False
        mnuMain_Edit_Paste.Enabled = False
        tbrToolBar_Paste.Enabled = False

    End Sub

    'DeadBand
    '========
    Private Sub ctxDeadband_Opening(ByVal sender As Object, _
                          ByVal e As CancelEventArgs) _
                          Handles ctxDeadband.Opening

        ' Outside manual edit mode the menu still opens, but its set-all items are disabled.
        If In_Manual_edit_mode() = False Then
            ctxDeadband_SetAllDbMenuItem.Enabled = False
            ctxDeadband_SetAllRangeMenuItem.Enabled = False
            ctxDeadband_SetAllDbRngMenuItem.Enabled = False
            Exit Sub
        End If
    End Sub
    Private Sub SetAllDeadbandsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxDeadband_SetAllDbMenuItem.Click

        Dim popup As New Popup_SetMeasValues(Popup_SetMeasValues.Mode.Deadband_only)
        Dim dlg As New gPopup.gPopup(popup, tvPages)
        dlg.AnimationSpeed = 0
        dlg.UseFading = True
        dlg.ShowShadow = True
        dlg.HorizontalPlacement = gPopup.gPopup.enumPlacement.Bottom
        ' 1000 is only the value the popup starts with.
        popup.Deadband = 1000

        dlg.ShowDialog()
        If popup.Cancelled = False Then
            ' The deadband is applied to the group under the selected tree node, and the page is
            ' then reloaded to show the stored values.
            Call UpdateScratchPad_MeasDA_DeadbandGroup(tvPages.SelectedNode, popup.Deadband)

            Call Flag_data_changed(sender)
            Call Read_MCL_Component_data(tvPages.SelectedNode)
        End If

    End Sub


    Private Sub ctxDeadband_SetAllRangeMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ctxDeadband_SetAllRangeMenuItem.Click

        Dim popup As New Popup_SetMeasValues(Popup_SetMeasValues.Mode.Range_only)
        Dim dlg As New gPopup.gPopup(popup, tvPages)
        dlg.AnimationSpeed = 0
        dlg.UseFading = True
        dlg.ShowShadow = True
        dlg.HorizontalPlacement = gPopup.gPopup.enumPlacement.Bottom
        Dim Multipliers As cConf_DA.cEnumValues = ReadScratchPad_MeasDA_multiplier_enum()

        If (Multipliers IsNot Nothing) Then
            popup.Multipliers = Multipliers
            ' The popup starts at the multiplier with ordinal 0 and a 0 to 100 range.
            popup.SelectedMultiplier = Multipliers.GetTagWithOrdinal(0)
        End If

        popup.Range_min = 0
        popup.Range_max = 100

        dlg.ShowDialog()
        If popup.Cancelled = False Then
            ' Without a multiplier enumeration, ordinal 0 is stored.
            Dim nMultiplier As Integer = 0

            If Multipliers IsNot Nothing Then
                nMultiplier = Multipliers.GetOrdinal(popup.SelectedMultiplier)
            End If

            Call UpdateScratchPad_MeasDA_RangeGroup(tvPages.SelectedNode, popup.Range_min, popup.Range_max, nMultiplier)
            Call Flag_data_changed(sender)
            Call Read_MCL_Component_data(tvPages.SelectedNode)
        End If

    End Sub
End Class
