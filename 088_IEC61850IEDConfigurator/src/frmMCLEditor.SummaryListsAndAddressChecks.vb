Imports System.ComponentModel
Imports System.Net.NetworkInformation
Imports System.Windows.Forms.ListViewItem
Imports gPopup
Imports IEC61850_IED_Configurator.frmMCLEditor
Imports IEDCommon
Imports Microsoft.Win32
Imports MCLLib
Imports MCLLib.cMCLFilter
Imports SCLLib

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

#Region " ExtRef  controls "

    Private Sub ExtRef_QualDetailButton_Click(sender As Object, e As EventArgs) Handles ExtRef_QualDetailButton.Click

        Dim quality As New Popup_ExtRef_Qual
        Dim popup As New gPopup.gPopup(quality, sender)
        popup.AnimationSpeed = 0
        popup.UseFading = True
        popup.ShowShadow = True
        popup.HorizontalPlacement = gPopup.gPopup.enumPlacement.Right

        Dim extref_q As New cQuality(txtExtRefQual_BitString.Text)

        ' The boxes are filled before any handler is attached, so loading the stored quality does
        ' not mark the binding as changed.
        quality.chkOverflow.Checked = extref_q.Overflow
        quality.chkOutOfRange.Checked = extref_q.OutOfRange
        quality.chkBadRef.Checked = extref_q.BadReference
        quality.chkOscillatory.Checked = extref_q.Oscillatory
        quality.chkFailure.Checked = extref_q.Failure
        quality.chkOldData.Checked = extref_q.OldData
        quality.chkInconsistent.Checked = extref_q.Inconsistent
        quality.chkInaccurate.Checked = extref_q.Inaccurate


        ' The change handlers are attached only for the life of this dialog. Each tick made in the
        ' popup then flags the binding as edited.
        AddHandler quality.chkOverflow.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        AddHandler quality.chkBadRef.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        AddHandler quality.chkFailure.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        AddHandler quality.chkInaccurate.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        AddHandler quality.chkInconsistent.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        AddHandler quality.chkOldData.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        AddHandler quality.chkOscillatory.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        AddHandler quality.chkOutOfRange.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef


        popup.ShowDialog()

        ' ShowDialog blocks until the popup closes, so the handlers come off here. Each click adds
        ' a new popup, and none keeps a hook into the form.
        RemoveHandler quality.chkOverflow.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        RemoveHandler quality.chkBadRef.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        RemoveHandler quality.chkFailure.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        RemoveHandler quality.chkInaccurate.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        RemoveHandler quality.chkInconsistent.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        RemoveHandler quality.chkOldData.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        RemoveHandler quality.chkOscillatory.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef
        RemoveHandler quality.chkOutOfRange.CheckStateChanged, AddressOf SomethingHasChanged_ExtRef


    End Sub

#End Region

#Region "ContextMenu"

    Private Sub IEDMenuStrip_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles IEDMenuStrip.Opening
        Dim featSupported As New cIEDFeaturesSupported(m_IED)

        ' The menu is suppressed only when download, edit and export are all unavailable.
        ' Otherwise each item is enabled by itself.
        If featSupported.DownloadSupported = False AndAlso featSupported.EditSupported = False AndAlso Export_IEDMenuStrip.Enabled = False Then
            e.Cancel = True
        Else
            Me.Download_IEDMenuStrip.Enabled = featSupported.DownloadSupported
            ' Edit stays disabled while manual edit mode is active, even if the device supports
            ' editing.
            Me.Edit_IEDMenuStrip.Enabled = If(In_Manual_edit_mode(), False, featSupported.EditSupported)
        End If
    End Sub

#End Region

#Region "Create external bindings"

    Private Sub ExtRef_UnmapButton_Click(sender As Object, e As EventArgs) Handles ExtRef_UnmapButton.Click

        Dim currentNodeName As String = tvPages.SelectedNode.Text
        ' The page's pending edits are saved into the component data before the unmapped scratch
        ' pad is built from it.
        Update_MCL_Component_data(tvPages.SelectedNode)

        CreateScratchPad_ExternalBinding_Unmapped(currentNodeName)

        Dim root_node As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_GOOSE_SUBSCRIBE, True)
        root_node.Tag = gmpGOOSESubCombined_Summary

        ' The Unmapped group is created on demand, the first time anything is unmapped.
        Dim parent_node As TreeNode = Find_Browser_treeview_Node(root_node.Nodes, TV_PAGE_EXTREF_UNMAPPED, True)
        If parent_node Is Nothing Then
            parent_node = Initialise_ExternalBinding_Unmapped_Node(root_node)
        End If

        Dim node_to_focus As TreeNode = Initialise_ExternalBinding_Create_Unmapped_entry(parent_node, txtExtRefSrcPath.Text)
        node_to_focus.EnsureVisible()
        tvPages.SelectedNode = node_to_focus
        ' The old scratch pad is deleted only after the new entry exists and is selected.
        DeleteScratchPad_ExternalBinding(currentNodeName)

    End Sub

#End Region

#Region "Meas configuration"

    ''' <summary>
    ''' The current multiplier is saved when the user opens the list, scrolls it or presses a key.
    ''' That is before the selection changes, so the previous value is still available. It is empty
    ''' when nothing was selected.
    ''' </summary>
    Private Sub cmbMeas_Multiplier_DropDown(sender As Object, e As EventArgs) Handles cmbMeas_Multiplier.DropDown, cmbMeas_Multiplier.MouseWheel, cmbMeas_Multiplier.KeyDown
        If cmbMeas_Multiplier.SelectedItem IsNot Nothing Then
            m_LastMultiplier = CType(cmbMeas_Multiplier.SelectedItem, String)
        Else
            m_LastMultiplier = String.Empty
        End If
    End Sub

    Private Sub cmdMeas_SetDeadband_Click(sender As Object, e As EventArgs) Handles cmdMeas_SetDeadband.Click

        Dim deadband As New Popup_CalcDeadband
        Dim popup As New gPopup.gPopup(deadband, sender)
        popup.AnimationSpeed = 0
        popup.UseFading = True
        popup.ShowShadow = True
        popup.HorizontalPlacement = gPopup.gPopup.enumPlacement.Right

        ' Only the units of the minimum field are passed. The maximum is assumed to use the same
        ' multiplier.
        deadband.Multiplier = numMeas_min.Units
        deadband.Range_min = CType(numMeas_min.Value, Single)
        deadband.Range_max = CType(numMeas_max.Value, Single)
        deadband.Deadband = CType(numMeas_Deadband.Value, Single)

        popup.ShowDialog()

        ' The deadband is written back only when the popup was closed without cancelling.
        ' Otherwise the field keeps its old value.
        If deadband.Cancelled = False Then
            ReadWriteHelper.WriteNumberValue(numMeas_Deadband, deadband.Deadband, Nothing)
        End If
    End Sub

#End Region

#Region " Summary appearance "

    Private Sub lvSummary_DoubleClick(sender As Object, e As EventArgs) Handles lvSummary.DoubleClick
        If lvSummary.SelectedItems.Count > 0 Then
            Dim selectedObject As TreeNode = Nothing

            Dim selected_lvi As ListViewItem = lvSummary.SelectedItems(0)
            ' The item's Tag holds the text used to find the tree node. It must not be Nothing,
            ' because ToString is called on it.
            selectedObject = Find_Browser_treeview_Node(Me.tvPages.Nodes, selected_lvi.Tag.ToString, True)

            If selectedObject IsNot Nothing Then
                selectedObject.EnsureVisible()
                Me.tvPages.SelectedNode = selectedObject
            End If
        End If
    End Sub

    Private Sub lvSummary_KeyUp(sender As Object, e As KeyEventArgs) Handles lvSummary.KeyUp
        If e.KeyCode = Keys.Enter Then
            ' Enter reuses the double-click path. Handled stops the key from being processed
            ' further, and focus moves to the tree so the opened page can be used at once.
            lvSummary_DoubleClick(sender, New EventArgs())
            Me.tvPages.Focus()
            e.Handled = True
        End If
    End Sub


#End Region

#Region " SNTP "

    Private Sub lvSNTPSummary_DoubleClick(sender As Object, e As EventArgs) Handles lvSNTPSummary.DoubleClick
        Dim root_node As TreeNode = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_SNTP, True)
        Find_and_select_MCL_TreeNode(root_node, Me.lvSNTPSummary.SelectedItems(0).Text, Nothing)
    End Sub
#End Region

#Region " GOOSE "

    Private Sub lvGOOSEPubSummary_DoubleClick(sender As Object, e As EventArgs) Handles lvGOOSEPubSummary.DoubleClick
        Dim root_node As TreeNode = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_GOOSE_PUBLISHING, True)

        ' Some devices have no single publishing section, only the PB and SB sections. The section
        ' is then taken from the selected node or from its parent. If neither matches, root_node
        ' stays Nothing.
        If root_node Is Nothing Then
            Dim sel As TreeNode = Me.tvPages.SelectedNode
            If sel IsNot Nothing Then
                If sel.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_PB) Then
                    root_node = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_GOOSE_PUBLISHING_PB, True)
                ElseIf sel.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_SB) Then
                    root_node = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_GOOSE_PUBLISHING_SB, True)
                Else
                    ' The parent is read without a null check, so this branch expects the selected
                    ' node to sit below a section node.
                    sel = Me.tvPages.SelectedNode.Parent
                    If sel.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_PB) Then
                        root_node = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_GOOSE_PUBLISHING_PB, True)
                    ElseIf sel.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_SB) Then
                        root_node = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_GOOSE_PUBLISHING_SB, True)
                    End If
                End If
            End If
        End If

        Find_and_select_MCL_TreeNode(root_node, Me.lvGOOSEPubSummary.SelectedItems(0).Text, Nothing)

    End Sub

    Private Sub lvGOOSESubSummary_DoubleClick(sender As Object, e As EventArgs) Handles lvGOOSESubSummary.DoubleClick, lvGOOSESubCmb_UnMapped.DoubleClick, lvGOOSESubCmb_Mapped.DoubleClick

        Dim sel_lv As ListView = CType(sender, ListView)

        Dim root_node As TreeNode = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_GOOSE_SUBSCRIBE, True)
        Find_and_select_MCL_TreeNode(root_node, sel_lv.SelectedItems(0).Text, Nothing)

    End Sub

#End Region

#Region " RCB "

    Private Sub lvRCB_Summary_DoubleClick(sender As Object, e As EventArgs) Handles lvRCBSummary.DoubleClick
        Dim root_node As TreeNode = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_RCB, True)
        Find_and_select_MCL_TreeNode(root_node, Me.lvRCBSummary.SelectedItems(0).Text, Nothing)

    End Sub

#End Region

#Region " Control Objects "

    Private Sub lvControlObjSummary_DoubleClick(sender As Object, e As EventArgs) Handles lvControlObjSummary.DoubleClick, lvCtlSummary_Objs.DoubleClick
        Dim sel_lv As ListView = CType(sender, ListView)
        Dim root_node As TreeNode = Find_Browser_treeview_Node(Me.tvPages.Nodes, TV_PAGE_CTL_OBJ, True)
        Find_and_select_MCL_TreeNode(root_node, sel_lv.SelectedItems(0).Text, Nothing)
    End Sub

#End Region

#Region "Control Sequence Run"

    Private Sub lvCtlOrdRunSummary_DoubleClick(sender As Object, e As EventArgs) Handles lvCtlOrdRunSummary.DoubleClick, lvCtlSummary_OrdRun.DoubleClick
        Dim sel_lv As ListView = CType(sender, ListView)
        Dim root_node As TreeNode = Find_Browser_treeview_Node(Me.tvPages.Nodes, TV_PAGE_CTL_ORDRUN, True)
        Find_and_select_MCL_TreeNode(root_node, sel_lv.SelectedItems(0).Text, Nothing)
    End Sub

#End Region

#Region " Datasets "

    Private Sub lvDatasetSummary_DoubleClick(sender As Object, e As EventArgs) Handles lvDatasetSummary.DoubleClick
        Dim root_node As TreeNode = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_DATASETS, True)
        Find_and_select_MCL_TreeNode(root_node, Me.lvDatasetSummary.SelectedItems(0).Text, Nothing)
    End Sub

    Private Sub lvDatasetSummary_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lvDatasetSummary.ItemSelectionChanged

        ' In Edition 2 the button follows the selection both ways. In other editions only a
        ' selection changes it, so deselecting leaves the button as it was.
        If m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_2 Then
            Me.DeleteDataset_Button.Enabled = If(e.IsSelected AndAlso In_Manual_edit_mode(), True, False)
        ElseIf e.IsSelected Then
            Dim ds As cDataset = Me.GetDataSet(e.Item.Tag.ToString)

            If m_IsP40 Then
                ' On P40 devices the HighPerformGOOSE dataset can never be deleted. The name is
                ' compared without regard to case.
                If ds.Name.ToUpper = "HighPerformGOOSE".ToUpper Then
                    Me.DeleteDataset_Button.Enabled = False
                Else
                    Me.DeleteDataset_Button.Enabled = If(In_Manual_edit_mode(), True, False)
                End If
            Else
                Me.DeleteDataset_Button.Enabled = If(In_Manual_edit_mode(), True, False)
            End If
        End If

    End Sub

#End Region

#Region " Configured DAs "

    Private Sub lvConfDA_Summary_DoubleClick(sender As Object, e As EventArgs) Handles lvConfDA_Summary.DoubleClick
        Dim root_node As TreeNode = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_CONF_DA, True)
        Find_and_select_MCL_TreeNode(root_node, Me.lvConfDA_Summary.SelectedItems(0).Text, Nothing)
    End Sub

#End Region

#Region " Measurements "

    Private Sub lvMeas_Summary_DoubleClick(sender As Object, e As EventArgs) Handles lvMeas_Summary.DoubleClick
        Dim parent_node As TreeNode = Find_Browser_treeview_Node(Me.tvPages.Nodes, My.Resources.SECTION_MEASUREMENTS, True)
        If parent_node IsNot Nothing Then
            ' Measurement nodes are searched only among the children of the Measurements section.
            Dim meas_node As TreeNode = Find_Browser_treeview_MeasNode(parent_node.Nodes, Me.lvMeas_Summary.SelectedItems(0).Text, False)
            If meas_node IsNot Nothing Then
                meas_node.EnsureVisible()
                Me.tvPages.SelectedNode = meas_node
            End If
        End If
    End Sub

#End Region

#Region " Context menu for summary listviews "

    Private Sub ctxMenuSummary_Opening(sender As Object, e As CancelEventArgs) Handles ctxMenuSummary.Opening
        Dim lv As Control = CType(sender, ContextMenuStrip).SourceControl
        Dim bindingsUsedVis As Boolean = False
        Dim bindingsUnmappedVis As Boolean = False
        Dim configUsedVis As Boolean = False

        If TypeOf lv Is ListView Then
            Dim lv_X As ListView = CType(lv, ListView)
            ' The unmapped combined list is not included here. It falls to the last branch, which
            ' offers only Open.
            Dim IsGooseSubSummary As Boolean = If(lv Is lvGOOSESubSummary Or lv Is lvGOOSESubCmb_Mapped, True, False)
            Dim IsCtrlSequence As Boolean = If(lv Is lvCtlSummary_OrdRun Or lv Is lvCtlOrdRunSummary, True, False)
            Dim IsGooseSubPubList As Boolean = If(lv Is lvGOOSEPubSummary, True, False)

            If IsGooseSubSummary Or IsCtrlSequence Then
                ' The key stays empty when nothing is selected. The per-item checks then run on an
                ' empty reference, while the whole-list checks still see every item.
                Dim bindStr As String = String.Empty

                If lv_X.SelectedItems.Count > 0 Then
                    bindStr = Get_GOOSE_binding_extref_from_summary(lv_X.SelectedItems(0))
                End If

                Dim configAnyBindingsUsed As Boolean = CheckScratchPad_ExtRef_configured(bindStr, False, Nothing)
                Dim configAllBindingsUsed As Boolean = Any_binding_used_summary(lv_X, False)
                ' Control sequence lists never offer Unmap, only Clear.
                Dim unmapAnyBindingsUsed As Boolean = CheckScratchPad_ExtRef_configured(bindStr, True, Nothing) And Not IsCtrlSequence
                Dim unmapAllBindingsUsed As Boolean = Any_binding_used_summary(lv_X, True) And Not IsCtrlSequence

                Me.OpenSummaryMenuItem.Enabled = If(lv_X.SelectedItems.Count > 0, True, False)

                Me.ClearToolStripMenuItem.Enabled = configAnyBindingsUsed
                Me.UnmapSelectedToolStripMenuItem.Enabled = unmapAnyBindingsUsed

                Me.ClearAllMappingsToolStripMenuItem.Enabled = configAllBindingsUsed
                Me.UnmapAllToolStripMenuItem.Enabled = unmapAllBindingsUsed

                bindingsUsedVis = configAnyBindingsUsed Or configAllBindingsUsed
                bindingsUnmappedVis = unmapAnyBindingsUsed Or unmapAllBindingsUsed

            ElseIf IsGooseSubPubList Then
                Dim configAny As Boolean = CalculateSelectedConfigurationUsed(lv_X)
                Dim configAll As Boolean = CalculateAllConfigurationsUsed(lv_X)

                Me.OpenSummaryMenuItem.Enabled = If(lv_X.SelectedItems.Count > 0, True, False)
                Me.ClearSelectedConfigurationToolStripMenuItem.Enabled = configAny
                Me.ClearAllConfigurationToolStripMenuItem.Enabled = configAll

                configUsedVis = configAny Or configAll
            Else
                'smp summary not editable so cancel this 
                If lv_X.SelectedItems.Count = 0 Then
                    e.Cancel = True
                    Exit Sub
                Else
                    Me.OpenSummaryMenuItem.Enabled = True
                End If

            End If
        End If

        Me.gseSubSepBar.Visible = bindingsUsedVis Or bindingsUnmappedVis
        Me.ClearMappingToolStripMenuItem.Visible = bindingsUsedVis
        Me.UnmapMappingToolStripMenuItem.Visible = bindingsUnmappedVis

        Me.gsePubSepBar.Visible = configUsedVis
        Me.ClearConfigurationToolStripMenuItem.Visible = configUsedVis

        ' The click handlers below have no sender list, so they read the source list view from
        ' this Tag.
        Me.ctxMenuSummary.Tag = lv

    End Sub

    ''' <summary>
    ''' True as soon as any item's control block is used by this IED. Items whose Tag is not a
    ''' cService are ignored.
    ''' </summary>
    Private Function CalculateAllConfigurationsUsed(ByRef lv As ListView) As Boolean
        Dim filter As New cMCLFilter
        For Each itm As ListViewItem In lv.Items
            Dim goCB As cService = TryCast(itm.Tag, cService)
            If goCB IsNot Nothing Then
                If filter.GoCB_Used(goCB, m_MCLDataScratchPad.IEDDetails.IEDName) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same test as above, limited to the selected items.
    ''' </summary>
    Private Function CalculateSelectedConfigurationUsed(ByRef lv As ListView) As Boolean
        Dim filter As New cMCLFilter
        For Each itm As ListViewItem In lv.SelectedItems
            Dim goCB As cService = TryCast(itm.Tag, cService)
            If goCB IsNot Nothing Then
                If filter.GoCB_Used(goCB, m_MCLDataScratchPad.IEDDetails.IEDName) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    Private Sub OpenSummaryMenuItem_Click(sender As Object, e As EventArgs) Handles OpenSummaryMenuItem.Click

        If Me.ctxMenuSummary.Tag IsNot Nothing Then
            If Me.ctxMenuSummary.Tag Is lvSummary Then
                lvSummary_DoubleClick(lvSummary, e)
            ElseIf Me.ctxMenuSummary.Tag Is lvSNTPSummary Then
                lvSNTPSummary_DoubleClick(lvSNTPSummary, e)
            ElseIf Me.ctxMenuSummary.Tag Is lvGOOSEPubSummary Then
                lvGOOSEPubSummary_DoubleClick(lvGOOSEPubSummary, e)
            ElseIf Me.ctxMenuSummary.Tag Is lvGOOSESubSummary Or Me.ctxMenuSummary.Tag Is lvGOOSESubCmb_Mapped Or Me.ctxMenuSummary.Tag Is lvGOOSESubCmb_UnMapped Then
                ' The Tag is passed as sender because that handler casts sender to a ListView to
                ' find its selection.
                lvGOOSESubSummary_DoubleClick(Me.ctxMenuSummary.Tag, e)
            ElseIf Me.ctxMenuSummary.Tag Is lvRCBSummary Then
                lvRCB_Summary_DoubleClick(lvRCBSummary, e)
            ElseIf Me.ctxMenuSummary.Tag Is lvControlObjSummary Or Me.ctxMenuSummary.Tag Is lvCtlSummary_Objs Then
                lvControlObjSummary_DoubleClick(Me.ctxMenuSummary.Tag, e)
            ElseIf Me.ctxMenuSummary.Tag Is lvCtlOrdRunSummary Or Me.ctxMenuSummary.Tag Is lvCtlSummary_OrdRun Then
                lvCtlOrdRunSummary_DoubleClick(Me.ctxMenuSummary.Tag, e)
            ElseIf Me.ctxMenuSummary.Tag Is lvDatasetSummary Then
                lvDatasetSummary_DoubleClick(lvDatasetSummary, e)
            ElseIf Me.ctxMenuSummary.Tag Is lvConfDA_Summary Then
                lvConfDA_Summary_DoubleClick(lvConfDA_Summary, e)
            ElseIf Me.ctxMenuSummary.Tag Is lvMeas_Summary Then
                lvMeas_Summary_DoubleClick(lvMeas_Summary, e)
            End If
        End If
    End Sub

    Private Sub ClearToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearToolStripMenuItem.Click
        Dim lv As ListView = CType(Me.ctxMenuSummary.Tag, ListView)

        Dim sel As ListViewItem = lv.SelectedItems(0)
        Clear_GOOSE_binding_summary(lv, sel, True)

        Me.SetDataChangeMarkerEd2()
    End Sub

    Private Sub ClearAllMappingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearAllMappingsToolStripMenuItem.Click
        Dim lv As ListView = CType(Me.ctxMenuSummary.Tag, ListView)

        If cApplicationMessageBox.Show(CStr(IIf(lv Is lvGOOSESubSummary Or lv Is lvGOOSESubCmb_Mapped, My.Resources.MSGBOX_CLEAR_ALL_BINDINGS, My.Resources.MSGBOX_CLEAR_ALL_ORDRUN)), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            For Each itm As ListViewItem In lv.Items
                ' The last argument is True only for the final item, as in the single-item path.
                ' Whatever that flag triggers runs once per pass, not once per row.
                Clear_GOOSE_binding_summary(lv, itm, itm.Index = lv.Items.Count - 1)
            Next
            Me.SetDataChangeMarkerEd2()
        End If
    End Sub

    Private Sub UnmapSelectedToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UnmapSelectedToolStripMenuItem.Click
        Dim lv As ListView = CType(Me.ctxMenuSummary.Tag, ListView)

        Dim sel As ListViewItem = lv.SelectedItems(0)
        Unmap_GOOSE_binding_summary(lv, sel, True)

        Me.SetDataChangeMarkerEd2()
    End Sub

    Private Sub UnmapAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles UnmapAllToolStripMenuItem.Click
        Dim lv As ListView = CType(Me.ctxMenuSummary.Tag, ListView)

        If cApplicationMessageBox.Show(My.Resources.MSGBOX_UNMAP_ALL_BINDINGS, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            For Each itm As ListViewItem In lv.Items
                Unmap_GOOSE_binding_summary(lv, itm, itm.Index = lv.Items.Count - 1)
            Next
            Me.SetDataChangeMarkerEd2()
        End If
    End Sub

    Private Sub ClearSelectedConfigurationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearSelectedConfigurationToolStripMenuItem.Click
        For Each itm As ListViewItem In Me.lvGOOSEPubSummary.SelectedItems
            ' The item text must contain a space. The id is the text before the first space, so
            ' "GoCB01 (used)" gives "GoCB01". Text with no space makes IndexOf return -1 and
            ' Substring throw.
            Dim id As String = itm.Text.Substring(0, itm.Text.IndexOf(" "))
            ClearPublisherGoCB(id, True)
        Next

        ' With no tree selection the summary is not refreshed, but the control blocks are still
        ' cleared.
        If Me.tvPages.SelectedNode IsNot Nothing Then
            Update_Publishing_Summary(Me.tvPages.SelectedNode)
        End If

        Me.SetDataChangeMarkerEd2()
    End Sub

    Private Sub ClearAllConfigurationToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ClearAllConfigurationToolStripMenuItem.Click

        If cApplicationMessageBox.Show(My.Resources.MSGBOX_CLEAR_ALL_PUBLISHERS, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            For Each itm As ListViewItem In Me.lvGOOSEPubSummary.Items
                Dim id As String = itm.Text.Substring(0, itm.Text.IndexOf(" "))
                ClearPublisherGoCB(id, True)
            Next

            If Me.tvPages.SelectedNode IsNot Nothing Then
                Update_Publishing_Summary(Me.tvPages.SelectedNode)
            End If

            Me.SetDataChangeMarkerEd2()
        End If
    End Sub

#End Region

#Region " GOOSE scratchpad buttons "

    Private Sub btnClearGOOSEPub_Click(sender As Object, e As EventArgs) Handles btnClearGOOSEPub.Click
        Dim current As String = String.Empty

        If Me.tvPages.SelectedNode IsNot Nothing Then
            current = Me.tvPages.SelectedNode.Text
        End If

        ' With no tree selection an empty name is passed on to both calls.
        ClearPublisherGoCB(current, False)
        ReadScratchPad_GOOSEPublishing(current)

    End Sub

#End Region

#Region "IP Validation"

    Private Function IsVLANsHaveAddressesEqual(first As VLANControl, second As VLANControl) As Boolean
        If AreIPAddressesEquals(first.IpAddress, second.IpAddress) Then
            Return True
        End If

        Return False
    End Function

    Private Function IsPhysicalAndVLANHaveIPAddressesEqual(first As PhysicalInterfaceData, second As VLANControl) As Boolean
        If AreIPAddressesEquals(first.IpAddress, second.IpAddress) Then
            Return True
        End If

        Return False
    End Function

    Private Function IsPhysicalsHaveIPAddressesEqual(first As PhysicalInterfaceData, second As PhysicalInterfaceData) As Boolean
        If AreIPAddressesEquals(first.IpAddress, second.IpAddress) Then
            Return True
        End If

        Return False
    End Function

    Private Function IsVLANsHaveTheSameSubnet(first As VLANControl, second As VLANControl) As Boolean
        ' A blank mask means the subnet is not set, so no clash is reported.
        If String.IsNullOrEmpty(first.SubnetMask) OrElse String.IsNullOrEmpty(second.SubnetMask) Then
            Return False
        End If

        If String.Equals(first.SubnetMask, "0.0.0.0") OrElse String.Equals(second.SubnetMask, "0.0.0.0") Then
            Return False
        End If

        If cMCLValidation.AreIPsInSameSubNet(first.IpAddress, first.SubnetMask, second.IpAddress, second.SubnetMask) Then
            Return True
        End If

        Return False
    End Function

    Private Function IsPhysicalAndVLANHasTheSameSubnet(first As PhysicalInterfaceData, second As VLANControl) As Boolean
        If String.IsNullOrEmpty(first.SubnetMask) OrElse String.IsNullOrEmpty(second.SubnetMask) Then
            Return False
        End If

        If String.Equals(first.SubnetMask, "0.0.0.0") OrElse String.Equals(second.SubnetMask, "0.0.0.0") Then
            Return False
        End If

        If cMCLValidation.AreIPsInSameSubNet(first.IpAddress, first.SubnetMask, second.IpAddress, second.SubnetMask) Then
            Return True
        End If

        Return False
    End Function

    Private Function IsPhysicalsHaveTheSameSubnet(first As PhysicalInterfaceData, second As PhysicalInterfaceData) As Boolean
        If String.IsNullOrEmpty(first.SubnetMask) OrElse String.IsNullOrEmpty(second.SubnetMask) Then
            Return False
        End If

        If String.Equals(first.SubnetMask, "0.0.0.0") OrElse String.Equals(second.SubnetMask, "0.0.0.0") Then
            Return False
        End If

        If cMCLValidation.AreIPsInSameSubNet(first.IpAddress, first.SubnetMask, second.IpAddress, second.SubnetMask) Then
            Return True
        End If

        Return False
    End Function

    Private Function IsVLANHasTheSameId(first As VLANControl, second As VLANControl) As Boolean
        ' VLAN ids are compared by value.
        Return first.VLANId = second.VLANId
    End Function

    ''' <summary>
    ''' The position in collectionToSearch is compared with elementIndex, so a VLAN never matches
    ''' itself. Every control in the collection must be a VLANControl, or the typed For Each throws.
    ''' No match returns Nothing, not an empty array, so callers must test for Nothing.
    ''' </summary>
    Private Function FindElementInVLANs(element As VLANControl, elementIndex As Integer, collectionToSearch As Control.ControlCollection, comparator As IsVLANEqualDelegate) As VLANControl()
        Dim Result As List(Of VLANControl) = Nothing
        Dim currentIndex = 0

        For Each item As VLANControl In collectionToSearch
            If Not currentIndex = elementIndex AndAlso comparator.Invoke(element, item) Then
                If Result Is Nothing Then Result = New List(Of VLANControl)
                Result.Add(item)
            End If

            currentIndex += 1
        Next

        If Result Is Nothing Then Return Nothing

        Return Result.ToArray()
    End Function

    ''' <summary>
    ''' No index is skipped here, because a physical interface is never one of the VLAN controls it
    ''' is compared against. No match returns Nothing.
    ''' </summary>
    Private Function FindElementInVLANs(element As PhysicalInterfaceData, collectionToSearch As Control.ControlCollection, comparator As IsMixedEqualDelegate) As VLANControl()
        Dim Result As List(Of VLANControl) = Nothing

        For Each item As VLANControl In collectionToSearch
            If comparator.Invoke(element, item) Then
                If Result Is Nothing Then Result = New List(Of VLANControl)
                Result.Add(item)
            End If
        Next

        If Result Is Nothing Then Return Nothing

        Return Result.ToArray()
    End Function

#End Region

End Class
