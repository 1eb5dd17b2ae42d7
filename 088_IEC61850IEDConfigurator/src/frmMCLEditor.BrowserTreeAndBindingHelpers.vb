' Supports the MCL editor form by validating port-assignment checkbox counts against occurrence
' limits, managing GOOSE binding summary entries, flagging edits, and choosing tree context menus.
' It also drives the GOOSE dataset capacity meter and its error marker, shows and hides tooltips,
' searches the browser tree recursively, and sizes summary list tiles. Most methods share
' m_MCLDataScratchPad, the tvPages browser tree, _PanelManager and m_ToolTip. Binding edits follow
' a fixed order: the scratch pad is changed first, then the selected tree node is re-read with
' Read_MCL_Component_data to rebuild the summary list, and finally the earlier list selection is
' restored by matching a text prefix.
Imports IEC61850_IED_Configurator.SupportingEnums
Imports MCLLib
Imports SCLLib
Imports gMCL_controls
Imports ErrorHandler

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

#Region "Private methods"
    ''' <summary>
    ''' Returns True straight away unless VLAN support is on and port assignment is enabled.
    ''' Otherwise, for each port assignment presentation index i, it counts how many checkbox number
    ''' i are ticked across the Ethernet controls currently in use, checks that count against the
    ''' presentation's MinOccurs/MaxOccurs, and stops at the first presentation that fails.
    ''' </summary>
    Private Function PrevalidatePortAssignments() As Boolean
        '-----------------------------------------------------------------------------------------------------
        ' Perform prevalidation tests for Port Assignments
        '   Returns "False" when error detected otherwise "True"
        '-----------------------------------------------------------------------------------------------------
        PrevalidatePortAssignments = True
        If (m_MCLDataScratchPad.IEDDetails.VLANSupport = True) AndAlso (chkPortAssignmentEnabled.Checked = True) Then
            For i As Integer = 0 To m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations.Length - 1
                Dim pa_pres As MCLLib.cPortAssignmentPresent = m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(i)
                ' The count is reset for each presentation, so each limit applies only to checkbox
                ' i of every interface or VLAN control.
                Dim int_count As Integer = 0
                '------------------------------------------------------------------------------------------------------------------------
                If (m_MCLDataScratchPad.IsRejuvenated = True) Then
                    '------------------------------------------------------------------------------------------------------------------------
                    If (chkVLANEnabled.Checked = True) Then
                        ' With a rejuvenated IED, two Ethernet interfaces count. Each interface
                        ' adds the ticks from all its VLAN controls when it has VLAN configs, or
                        ' else the single tick of its plain interface control. Example: Eth1 has
                        ' three VLANs with port i ticked on two of them, and Eth2 has no VLANs but
                        ' its box is ticked; the count is 3.
                        If (DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs) = True) Then
                            If (DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs) = True) Then
                                ' Each child of the VLAN panels is converted to VLANControl, so
                                ' these panels must hold only VLANControl children. Each control's
                                ' checkbox array must have at least as many entries as there are
                                ' presentations.
                                For Each vlancntl As VLANControl In pnlEthernetVLANs.Controls
                                    If vlancntl.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                                Next
                                For Each vlancntl As VLANControl In pnlEthernet2VLANs.Controls
                                    If vlancntl.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                                Next
                            Else
                                For Each vlancntl As VLANControl In pnlEthernetVLANs.Controls
                                    If vlancntl.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                                Next
                                If ethInterface2Control.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                            End If

                        Else
                            If (DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs) = True) Then
                                For Each vlancntl As VLANControl In pnlEthernet2VLANs.Controls
                                    If vlancntl.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                                Next
                                If ethInterface1Control.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                            Else
                                If ethInterface1Control.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                                If ethInterface2Control.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                            End If
                        End If
                    Else
                        ' With VLANs switched off, only the two plain interface controls are
                        ' counted, even if VLAN configs exist in the scratch pad.
                        If ethInterface1Control.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                        If ethInterface2Control.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                    End If
                    '------------------------------------------------------------------------------------------------------------------------
                Else
                    '------------------------------------------------------------------------------------------------------------------------
                    If (chkVLANEnabled.Checked = True) Then
                        ' A non-rejuvenated IED counts only the first Ethernet interface, either
                        ' its VLAN controls or its plain control.
                        If (DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs) = True) Then

                            For Each vlancntl As VLANControl In pnlEthernetVLANs.Controls
                                If vlancntl.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                            Next
                        Else
                            If ethInterface1Control.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                        End If
                    Else
                        If ethInterface1Control.PortAssignmentCheckboxes(i).Checked Then int_count += 1
                    End If
                    '------------------------------------------------------------------------------------------------------------------------
                End If
                ' The limits are text and may not be numeric. Whichever side fails to parse is
                ' simply not checked.
                Dim min_occurs As Integer
                Dim max_occurs As Integer
                ' Both limits numeric and different gives a range check; both equal gives an exact
                ' check; only min numeric gives a minimum check; only max numeric gives a maximum
                ' check; neither gives no check. Example: min "1", max "2" and a count of 3 gives
                ' the range message, while min "1" with a non-numeric max and a count of 0 gives
                ' the minimum message.
                If Integer.TryParse(pa_pres.MinOccurs, min_occurs) Then
                    If Integer.TryParse(pa_pres.MaxOccurs, max_occurs) Then
                        If min_occurs <> max_occurs Then
                            If ((int_count < min_occurs) Or (int_count > max_occurs)) Then
                                Dim msg_detail As String = String.Format("{0} ({1})", m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(i).Name, m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(i).CommDetail)
                                cApplicationMessageBox.Show(String.Format("{0}.", String.Format(My.Resources.ThereShouldBeMinumumAndMaximum, min_occurs, max_occurs, msg_detail)), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                PrevalidatePortAssignments = False
                            End If
                        Else
                            If (int_count <> min_occurs) Then
                                Dim msg_detail As String = String.Format("{0} ({1})", m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(i).Name, m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(i).CommDetail)
                                cApplicationMessageBox.Show(String.Format("{0}.", String.Format(My.Resources.ThereShouldBeExactly, min_occurs, msg_detail)), MessageBoxButtons.OK, MessageBoxIcon.Error)
                                PrevalidatePortAssignments = False
                            End If
                        End If
                    Else
                        If (int_count < min_occurs) Then
                            Dim msg_detail As String = String.Format("{0} ({1})", m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(i).Name, m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(i).CommDetail)
                            cApplicationMessageBox.Show(String.Format("{0}.", String.Format(My.Resources.ThereShouldBeMinimum, min_occurs, msg_detail)), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            PrevalidatePortAssignments = False
                        End If
                    End If
                Else
                    If Integer.TryParse(pa_pres.MaxOccurs, max_occurs) Then
                        If int_count > max_occurs Then
                            Dim msg_detail As String = String.Format("{0} ({1})", m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(i).Name, m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(i).CommDetail)
                            cApplicationMessageBox.Show(String.Format("{0}.", String.Format(My.Resources.ThereShouldBeMaximum, max_occurs, msg_detail)), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            PrevalidatePortAssignments = False
                        End If
                    End If
                End If
                ' Leaving here after the first failure means the user sees one error message per
                ' validation run, not one per bad presentation.
                If PrevalidatePortAssignments = False Then Exit Function
            Next
        End If
    End Function

    ''' <summary>
    ''' A null or empty list becomes just the element; otherwise the element is appended after a
    ''' comma and a space, so "A" plus "B" gives "A, B".
    ''' </summary>
    Private Function AddToCommaSeparatedList(ListString As String, ElementString As String) As String
        '------------------------------------------------------------------------
        'Adds an element to a comma separated list
        '------------------------------------------------------------------------
        If String.IsNullOrEmpty(ListString) Then
            ListString = ElementString
        Else
            ListString = String.Format("{0}, {1}", ListString, ElementString)
        End If
        Return ListString
    End Function

    ''' <summary>
    ''' A Nothing array and an empty array both count as having no VLANs, so callers never need
    ''' their own null check.
    ''' </summary>
    Private Function DoesVLANsExists(collection As cVLANConfig()) As Boolean
        If ((collection IsNot Nothing) AndAlso (collection.Length > 0)) Then
            Return True
        End If
        Return False
    End Function

    Private Function AreIPAddressesEquals(IpAddress As String, IpAddressToCompare As String) As Boolean
        If ((String.IsNullOrEmpty(IpAddress)) OrElse (String.IsNullOrEmpty(IpAddressToCompare))) Then
            Return False
        End If
        If (String.Equals(IpAddress, "0.0.0.0") OrElse (String.Equals(IpAddressToCompare, "0.0.0.0"))) Then
            Return False
        End If
        If (String.Equals(IpAddress, IpAddressToCompare)) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns True at the first summary row whose ExtRef resolves from the tree and is configured
    ''' in the scratch pad. Rows whose ExtRef cannot be resolved are skipped. ForUnmapping is passed
    ''' straight through to the configuration check.
    ''' </summary>
    Private Function Any_binding_used_summary(ByRef Summary As ListView, ByVal ForUnmapping As Boolean) As Boolean
        '--------------------------------------------------------------------------
        'When no bindings are used return a "False". Bindings used when exists at least one binding configured
        'in at least GOOSE node
        '--------------------------------------------------------------------------
        For Each item As ListViewItem In Summary.Items
            Dim ext_ref As String = Get_GOOSE_binding_extref_from_summary(item)
            If Not String.IsNullOrEmpty(ext_ref) Then
                If CheckScratchPad_ExtRef_configured(ext_ref, ForUnmapping, Nothing) Then
                    Return True
                End If
            End If
        Next item

        '--------------------------------------------------------------------------

        Return False
    End Function

    ''' <summary>
    ''' Looks for the row's ExtRef first under the GOOSE subscribe section and then under the
    ''' control ordering section, and returns an empty string when neither has a match. Matching
    ''' uses description mode, so a leaf matches when its text appears anywhere in the row's text.
    ''' </summary>
    Private Function Get_GOOSE_binding_extref_from_summary(SummaryItem As ListViewItem) As String
        '--------------------------------------------------------------------------
        'Return the ExtRef name that is shown in the GOOSE summary table. The function tries to write the 
        'Extref using the GOOSE subscribe node text, as the GOOSE subscribe node text should be the SRC DA path (SCL part 4 and part of the text in the summary table,
        'columns 2, 3 and 4) but when the GOOSE subscription is excluded due to binding then the text is taken
        'from the GOOSE control ordering node, as the GOOSE node text is the same as the CTL ordering text.
        '--------------------------------------------------------------------------
        Get_GOOSE_binding_extref_from_summary = String.Empty

        ' Ignore_children is True here because both section headings have children and would not
        ' match otherwise.
        Dim TV_subnode As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_GOOSE_SUBSCRIBE, True)
        Dim TV_subnode_ctl As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, TV_PAGE_CTL_ORDRUN, True)

        If TV_subnode IsNot Nothing Then
            ' Ignore_children False with description mode means only leaf nodes whose text is
            ' contained in the summary row text can match.
            Dim TV_node As TreeNode = Find_Browser_treeview_Node(TV_subnode.Nodes, SummaryItem.Text, False, True)
            If TV_node IsNot Nothing Then Get_GOOSE_binding_extref_from_summary = TV_node.Text
        End If
        If String.IsNullOrEmpty(Get_GOOSE_binding_extref_from_summary) AndAlso (TV_subnode_ctl IsNot Nothing) Then
            Dim TV_node As TreeNode = Find_Browser_treeview_Node(TV_subnode_ctl.Nodes, SummaryItem.Text, False, True)
            If TV_node IsNot Nothing Then Get_GOOSE_binding_extref_from_summary = TV_node.Text
        End If
    End Function

    Private Sub Clear_GOOSE_binding_summary(ByRef List As ListView, ByRef Element As ListViewItem, Optional ByVal Perform_Reselection As Boolean = True)
        '--------------------------------------------------------------------------
        'Clear the GOOSE binding
        '--------------------------------------------------------------------------
        Dim Prev_selection As ListViewItem = Nothing
        ' The selected row is captured before the binding is deleted because re-reading the node
        ' rebuilds the list, and the old ListViewItem objects no longer belong to it.
        If List.SelectedItems.Count > 0 Then Prev_selection = List.SelectedItems.Item(0)
        ' The ExtRef is resolved from the tree before deletion; the scratch-pad binding with that
        ' name is then removed.
        Dim load_ExtRef As String = Get_GOOSE_binding_extref_from_summary(Element)

        '--------------------------------------------------------------------------
        'Clear GOOSE binding
        '--------------------------------------------------------------------------
        DeleteScratchPad_ExternalBinding(load_ExtRef)

#Region "Reselect current node so that all GOOSE bindings are re-read and summarised."
        '--------------------------------------------------------------------------
        'Reselect current node so that all GOOSE bindings are re-read and summarised.
        '--------------------------------------------------------------------------
        If Perform_Reselection Then
            With tvPages
                Dim TV_selection As TreeNode = .SelectedNode
                ' Re-reading the selected node rebuilds the summary from the changed scratch pad.
                ' Reassigning SelectedNode afterwards keeps the tree pointing at the same page.
                Read_MCL_Component_data(TV_selection)
                .SelectedNode = TV_selection

                If Prev_selection IsNot Nothing Then
                    For Each lvitem As ListViewItem In List.Items
                        ' The old row object is gone, so the selection is restored to the first
                        ' new row that starts with the old row's text up to its first space.
                        ' Example: an old row "GO1 Trip" selects the first row beginning "GO1".
                        ' The old row's text must contain a space for the cut-off to work.
                        If (lvitem.Text.StartsWith(Prev_selection.Text.Substring(0, Prev_selection.Text.IndexOf(" ")))) Then
                            lvitem.Selected = True
                            List.EnsureVisible(lvitem.Index)
                            Exit For
                        End If
                    Next
                End If
            End With
        End If
#End Region
    End Sub

    ''' <summary>
    ''' Moves a configured binding to the unmapped area. Steps: record the unmapped binding in the
    ''' scratch pad, switch the GOOSE subscribe node to the combined summary panel, make sure an
    ''' unmapped child node exists, add an entry for SCL_DA, and only then delete the original
    ''' binding.
    ''' </summary>
    Private Sub Unmap_GOOSE_binding_summary(ByRef List As ListView, ByRef Element As ListViewItem, Optional ByVal Perform_Reselection As Boolean = True)
        '--------------------------------------------------------------------------
        'Write unmapped binding data to scratch pad
        '--------------------------------------------------------------------------
        Dim Prev_selection As ListViewItem = Nothing
        If List.SelectedItems.Count > 0 Then Prev_selection = List.SelectedItems.Item(0)
        ' The GOOSE subscribe section must exist whenever the binding is configured, because its
        ' Tag and children are used below without a null check.
        Dim tn_GOOSE As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_GOOSE_SUBSCRIBE, True)
        Dim load_ExtRef As String = Get_GOOSE_binding_extref_from_summary(Element)
        Dim SCL_DA As String = String.Empty

        ' SCL_DA starts empty and is passed to the check with ForUnmapping True. The same variable
        ' then becomes the text of the new unmapped tree entry.
        If CheckScratchPad_ExtRef_configured(load_ExtRef, True, SCL_DA) Then

            CreateScratchPad_ExternalBinding_Unmapped(load_ExtRef)
            tn_GOOSE.Tag = gmpGOOSESubCombined_Summary
            ' The unmapped node is reused if it already exists, so repeated unmaps add entries
            ' under one node rather than creating duplicate nodes.
            Dim tn_unmapped As TreeNode = Find_Browser_treeview_Node(tn_GOOSE.Nodes, TV_PAGE_EXTREF_UNMAPPED, True)
            If tn_unmapped Is Nothing Then tn_unmapped = Initialise_ExternalBinding_Unmapped_Node(tn_GOOSE)
            Initialise_ExternalBinding_Create_Unmapped_entry(tn_unmapped, SCL_DA)
            DeleteScratchPad_ExternalBinding(load_ExtRef)
        End If

#Region "Reselect current node so that all GOOSE bindings are re-read and summarised."
        '--------------------------------------------------------------------------
        'Reselect current node so that all GOOSE bindings are re-read and summarised.
        '--------------------------------------------------------------------------
        If Perform_Reselection Then
            With tvPages
                ' The panel manager is pointed at the selected node's panel before re-reading. The
                ' GOOSE section's Tag may have just been changed to the combined summary, and this
                ' keeps the shown panel in step with it.
                _PanelManager.SelectedPanel = CType(.SelectedNode.Tag, gPanelManager.Controls.gManagedPanel)
                Dim TV_selection As TreeNode = .SelectedNode
                Read_MCL_Component_data(TV_selection)
                .SelectedNode = TV_selection

                If Prev_selection IsNot Nothing Then
                    For Each lvitem As ListViewItem In List.Items
                        ' Selection is restored by the same prefix rule used when clearing a
                        ' binding.
                        If (lvitem.Text.StartsWith(Prev_selection.Text.Substring(0, Prev_selection.Text.IndexOf(" ")))) Then
                            lvitem.Selected = True
                            List.EnsureVisible(lvitem.Index)
                            Exit For
                        End If
                    Next
                End If
            End With
        End If
#End Region
    End Sub

    ''' <summary>
    ''' Clears the tooltip of controls whose exact type is TextBox. Unless change marking is
    ''' blocked, it may mark the change as SCD-related and then always raises the data-changed
    ''' marker. Nothing here sets m_ChangeIsSCDRelated back to False.
    ''' </summary>
    Public Sub Flag_data_changed(Sender As Object)
        If Sender.GetType Is GetType(TextBox) Then Clear_tooltip(Sender)
        If m_BlockChangeMarker = False Then
            ' For a file whose extension is ".scd" in any letter case, only edits to the source
            ' path and subnetwork fields count as SCD-related.
            If (String.Equals(System.IO.Path.GetExtension(m_IED.Filename).ToUpperInvariant, ".SCD")) AndAlso ((Sender Is txtExtRefSrcPath) Or (Sender Is txtControls_SrcPath) Or (Sender Is txtAnIpSrcPath) Or (Sender Is txtEthernetSubNetwork) Or (Sender Is txtEthernetSubNetwork2)) Then
                m_ChangeIsSCDRelated = True
            Else
                ' In every other case, any sender outside this exclusion list counts as
                ' SCD-related. The five SCD-only fields are in the list, so for a non-SCD file
                ' they never set the flag.
                If Not (Sender Is numEthernetTCPKeepAlive) AndAlso
                Not (Sender Is numSNTPPollRate) AndAlso
                Not (Sender Is cmbSNTP_Stratum) AndAlso
                Not (Sender Is cmbExtRefExpression) AndAlso
                Not (Sender Is cmbExtRefDefault) AndAlso
                Not (Sender Is numExtRefTargetValue) AndAlso
                Not (Sender Is txtExtRefSrcPath) AndAlso
                Not (Sender Is txtControls_SrcPath) AndAlso
                Not (Sender Is txtAnIpSrcPath) AndAlso
                Not (Sender Is txtEthernetSubNetwork) AndAlso
                Not (Sender Is txtEthernetSubNetwork2) AndAlso
                Not (Sender Is chkExtRef_AssignQuality) AndAlso
                Not (Sender Is chkExtRef_QualInvalid) AndAlso
                Not (Sender Is chkExtRef_QualOpBlocked) AndAlso
                Not (Sender Is chkExtRef_QualSource) AndAlso
                Not (Sender Is chkExtRef_QualTest) Then
                    m_ChangeIsSCDRelated = True
                End If
            End If
            ' The marker is raised whether or not the change was classed as SCD-related.
            SetDataChangeMarkerState(True)
        End If
    End Sub

    Private Sub Handle_MenuItem_state(ByRef Menu_item As ToolStripItem, ByVal Is_visible As Boolean, ByVal Is_enabled As Boolean)
        '----------------------------------------------------------------------------------------
        'Sets the visible and enable state of a menu item
        '----------------------------------------------------------------------------------------
        Menu_item.Visible = Is_visible
        ' The ByRef parameter is only read, so the caller's reference is not replaced.
        Menu_item.Enabled = Is_enabled
    End Sub

    ''' <summary>
    ''' The tree's menu is cleared first, so any node whose Tag matches none of the panel objects
    ''' below gets no context menu. Tags are compared by reference with each panel instance.
    ''' </summary>
    Private Sub Handle_Browser_treeview_CtxMenu(ByVal Selected_item As TreeNode)
        '----------------------------------------------------------------------------------------
        'Set up the context menu (if any) to be associated with the treeview node
        '----------------------------------------------------------------------------------------
        tvPages.ContextMenuStrip = Nothing
        If Selected_item IsNot Nothing Then
            If Selected_item.Tag Is gmpDataset Or Selected_item.Tag Is gmpDataset_Summary Then
                '-------------------------------------------------------------------------
                'Select DataSets context menu (used for edit create copy and delete)
                '-------------------------------------------------------------------------
                tvPages.ContextMenuStrip = DatasetMenuStrip

            ElseIf Selected_item.Tag Is gmpValidation Then
                tvPages.ContextMenuStrip = IEDMenuStrip

            ElseIf Selected_item.Tag Is gmpConfDA_Summary Then
                '-------------------------------------------------------------------------
                'Select a Parent node name for a selected configurable data attribute node
                '-------------------------------------------------------------------------
                Dim Parent_name As String = String.Empty
                If Selected_item.Parent IsNot Nothing Then Parent_name = Selected_item.Parent.Text

            ElseIf Selected_item.Tag Is gmpMeas_Summary Then
                '-------------------------------------------------------------------------
                'Context menu only offered when Measurement summary is selected with a node level of 3, e.g. at LDevice level and when the 
                'LDevice have children (Measurement node for LDevice)
                '-------------------------------------------------------------------------
                tvPages.ContextMenuStrip = ctxDeadband
                ctxDeadband_SetAllDbMenuItem.Enabled = True 'Always enabled for measurements
                ' Zero-based Level greater than 2 means the fourth tree level or deeper. The
                ' AndAlso chain means the configurability scan only runs when the node has
                ' children.
                ctxDeadband_SetAllRangeMenuItem.Enabled = IIf((Selected_item.Level > 2) AndAlso (Selected_item.Nodes.Count > 0) AndAlso AnyMesurementsNodesConfigurable(Selected_item.Nodes), True, False)
                ' Set all deadband and range is enabled only when both of the separate items are
                ' enabled. With the first always on, it follows the range item.
                ctxDeadband_SetAllDbRngMenuItem.Enabled = ctxDeadband_SetAllDbMenuItem.Enabled And ctxDeadband_SetAllRangeMenuItem.Enabled
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True at the first scratch-pad measurement definition that has a node in the given
    ''' subtree and a configurable minimum, maximum or multiplier. Definitions without a node in the
    ''' subtree are ignored.
    ''' </summary>
    Private Function AnyMesurementsNodesConfigurable(ByRef Nodes As TreeNodeCollection) As Boolean
        '---------------------------------------------------------------------------------------
        ' Loop through all the measurement objects for the IED and look for the object in the treeview.
        ' If the specified measurement object node is found then check whether any of the range
        ' parameters and multiplier are configurable
        '---------------------------------------------------------------------------------------
        AnyMesurementsNodesConfigurable = False
        For Each meas As cMeas_object In m_MCLDataScratchPad.Measurements.Definitions
            ' The lookup matches by the node's derived SCL reference, not its display text.
            If Find_Browser_treeview_MeasNode(Nodes, meas.SCL_Name) IsNot Nothing AndAlso
                (meas.Range_min.Is_configurable Or
                meas.Range_max.Is_configurable Or
                meas.Multiplier.Is_configurable) Then
                AnyMesurementsNodesConfigurable = True
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Renaming a dataset is carried into both GOOSE publishing and report control block entries in
    ''' the scratch pad, so neither is left pointing at the old name.
    ''' </summary>
    Private Sub Refresh_ControlBlock_Dataset_selection(ByVal Old_dataset_name As String, ByVal New_dataset_name As String)
        '-------------------------------------------------------
        'Update GOOSE/RCB data scratchpad dataset names
        '-------------------------------------------------------
        UpdateScratchPad_GOOSEPublishing_dataset(Old_dataset_name, New_dataset_name)
        UpdateScratchPad_RCB_dataset(Old_dataset_name, New_dataset_name)
    End Sub

    ''' <summary>
    ''' The same propagation for an IED rename, which changes the IED part of dataset references.
    ''' </summary>
    Private Sub Refresh_ControlBlock_IED_Dataset_selection(ByVal Old_IED_name As String, ByVal New_IED_name As String)
        '-------------------------------------------------------
        'Update GOOSE/RCB data scratchpad dataset names
        '-------------------------------------------------------
        UpdateScratchPad_GOOSEPublishing_dataset_IED_name_change(Old_IED_name, New_IED_name)
        UpdateScratchPad_RCB_dataset_IED_name_change(Old_IED_name, New_IED_name)
    End Sub

    Private Sub Refresh_ControlBlock_Dataset_capacity_error_provider(ByVal Dataset_name As String)
        '-----------------------------------------------------
        'Clear down first
        '-----------------------------------------------------
        If m_RCB_Dataset_error IsNot Nothing Then m_RCB_Dataset_error.Dispose(cMCL_ErrorProvider.Error_type.Dataset_too_large)
        ' Both too-large markers are removed first; only the GOOSE marker can be shown again
        ' below. A stale RCB marker is therefore cleared each time this runs.
        If m_GOOSE_Dataset_error IsNot Nothing Then m_GOOSE_Dataset_error.Dispose(cMCL_ErrorProvider.Error_type.Dataset_too_large)

        '-----------------------------------------------------
        'Check if an over-capacity error needs to be flagged
        '-----------------------------------------------------
        With cmbPublishDataset
            ' The marker is considered only when the publish combo's selection equals this dataset
            ' name. Object.Equals needs the selected item to be a String with the same text.
            If .SelectedItem IsNot Nothing AndAlso Object.Equals(.SelectedItem, Dataset_name) Then
                Dim ds_name As String = Dataset_name
                Dim ds_FCDA_count As Integer = 0
                ' The size is always computed, but the permission check runs only when the size is
                ' strictly over the maximum. At exactly the maximum no marker is shown.
                If Calculate_dataset_size_for_GOOSE(ds_name, ds_FCDA_count) > Maximum_dataset_size AndAlso Allow_GOOSE_Dataset_error_indication() Then
                    Show_error_marker(m_GOOSE_Dataset_error, cmbPublishDataset, cMCL_ErrorProvider.Error_type.Dataset_too_large)
                End If
            End If
        End With
    End Sub

    Private Sub Refresh_GOOSE_Capacity_meter(ByVal Dataset_ref As String, ByVal WarnIfExceeded As Boolean)
        '-----------------------------------------------------------------------------------------------------------------------------------------------------
        ' Calculates the dataset capacity
        '-----------------------------------------------------------------------------------------------------------------------------------------------------
        If Not String.IsNullOrEmpty(Dataset_ref) Then
            ' The count variable is passed to the size calculation; the value it holds afterwards
            ' is stored in the bar's Tag alongside the size.
            Dim fcda_count As Integer = 0
            'Flag error when GOOSE dataset is too large
            gBarDataSet_GOOSE_Capacity2.Value = Calculate_dataset_size_for_GOOSE(Dataset_ref, fcda_count)
            gBarDataSet_GOOSE_Capacity2.Tag = fcda_count

            'Refresh GOOSE publish data capacity error provider
            Refresh_ControlBlock_Dataset_capacity_error_provider(Dataset_ref)

            ' The warning uses >=, while the error marker needs a size strictly greater than the
            ' maximum. A dataset exactly at the maximum can therefore show the warning box without
            ' the marker.
            If gBarDataSet_GOOSE_Capacity2.Value >= Maximum_dataset_size Then
                If WarnIfExceeded Then
                    cApplicationMessageBox.Show(String.Format("{0}. {1}.", My.Resources.DatasetSizeExceededTheLimit, My.Resources.PleaseSplitDownDatasetInto2Smaller), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        Else
            ' An empty reference resets the meter to its minimum and drops the stored count.
            gBarDataSet_GOOSE_Capacity2.Value = gBarDataSet_GOOSE_Capacity2.Minimum
            gBarDataSet_GOOSE_Capacity2.Tag = Nothing
        End If
    End Sub

    Private Sub Show_a_tooltip(ByVal Title As String, ByVal Tooltip As String, Control As Object)
        '------------------------------------------------
        'Displays an explanatory tooltip
        '------------------------------------------------
        If Control IsNot Nothing AndAlso Not CType(Control, System.Windows.Forms.Control).IsDisposed Then
            ' Any tooltip already showing is hidden first. An empty text therefore leaves nothing
            ' on screen rather than the previous tip.
            m_ToolTip.HideTooltip()
            If Not String.IsNullOrEmpty(Tooltip) Then
                m_ToolTip.Tooltip_Title = Title
                m_ToolTip.Tooltip_Text = Tooltip
                m_ToolTip.ShowTooltip(CType(Control, System.Windows.Forms.Control))
            End If
        End If
    End Sub

    Private Sub Clear_tooltip(Control As Object)
        '--------------------------------------------
        'Clears the tooltip
        '--------------------------------------------
        If Control IsNot Nothing AndAlso Not CType(Control, System.Windows.Forms.Control).IsDisposed Then
            m_ToolTip.HideTooltip()
            ' Only the title is reset; the previous text stays until the next tip replaces it.
            m_ToolTip.Tooltip_Title = String.Empty
        End If
    End Sub

    Private Sub Refresh_Browser_treeview_IED_name(ByVal Parent As TreeNodeCollection, ByVal Oldname As String, ByVal NewName As String)
        '-------------------------------------------------------------
        'Called when the IED has been renamed.
        '-------------------------------------------------------------
        For Each node As TreeNode In Parent
            ' Only a root node (no parent) with exactly the old name is renamed. Exit Sub ends
            ' only the current level of the recursion.
            If node.Text.Equals(Oldname) AndAlso node.Parent Is Nothing Then
                node.Text = NewName
                Exit Sub
            ElseIf node.Nodes.Count > 0 Then
                Refresh_Browser_treeview_IED_name(node.Nodes, Oldname, NewName)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search that returns the first match in tree order. With Ignore_children True any
    ''' node with equal text matches. With False only leaf nodes can match, so a heading with the
    ''' same text as a leaf is skipped and its subtree searched instead.
    ''' </summary>
    Private Function Find_Browser_treeview_Node(ByVal Parent As TreeNodeCollection, ByVal Name As String, ByVal Ignore_children As Boolean) As TreeNode
        '-----------------------------------------------------
        'Performs a recursive search through the treeview
        'for the 1st matching named node.
        'When "Ignore_children" if True then children of the
        'matching named node are ignored.
        '-----------------------------------------------------
        For Each Node As TreeNode In Parent
            ' IIf evaluates both arguments, which is harmless here since both are plain values.
            Dim Discard_node As Boolean = IIf(Ignore_children, False, (Node.Nodes.Count > 0))
            If Node.Text.Equals(Name) AndAlso Not Discard_node Then
                Return Node
            ElseIf Node.Nodes.Count > 0 Then
                Dim tv_node As TreeNode = Find_Browser_treeview_Node(Node.Nodes, Name, Ignore_children)
                If tv_node IsNot Nothing Then Return tv_node
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' In description mode the test is reversed: a node matches when its text appears inside Name.
    ''' Example: Name "ABC (x)" matches a node "ABC". A node with empty text is contained in every
    ''' string, so it would match any name.
    ''' </summary>
    Private Function Find_Browser_treeview_Node(ByVal Parent As TreeNodeCollection, ByVal Name As String, ByVal Ignore_children As Boolean, ByVal Name_is_description As Boolean) As TreeNode
        '-----------------------------------------------------
        'Performs a recursive search through the treeview
        'for the 1st matching named node.
        'When "Ignore_children" if True then children of the
        'matching named node are ignored.
        '-----------------------------------------------------
        For Each Node As TreeNode In Parent
            Dim Discard_node As Boolean = IIf(Ignore_children, False, (Node.Nodes.Count > 0))
            ' IIf evaluates both Contains and Equals before choosing, so Name must not be Nothing
            ' in either mode.
            If (IIf(Name_is_description, Name.Contains(Node.Text), Node.Text.Equals(Name)) AndAlso Not Discard_node) Then
                Return Node
            ElseIf Node.Nodes.Count > 0 Then
                Dim tv_node As TreeNode = Find_Browser_treeview_Node(Node.Nodes, Name, Ignore_children, Name_is_description)
                If tv_node IsNot Nothing Then Return tv_node
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on the measurement SCL reference derived from each node, not on its text. By name, a
    ''' node at any level may match. In description mode only leaf nodes whose reference appears
    ''' inside Name match. Each node is tested before its children, so the shallowest match along a
    ''' branch wins.
    ''' </summary>
    Private Function Find_Browser_treeview_MeasNode(ByVal Parent As TreeNodeCollection, ByVal Name As String, Optional ByVal Is_description As Boolean = False) As TreeNode
        '-----------------------------------------------------
        'Performs a recursive search through the treeview
        'for a measurement object node that matches the
        'specified name ("Is_description" = False) or to an
        'extracted DA path from the text ("Is_description" =
        'True). To enable measurement pages to be searched 
        'for more efficiently the lowest node containg the
        'SDI name must be selected. This information extracted
        'from the description text ("Is_description" = False)
        'only when the node has no child nodes.
        '-----------------------------------------------------
        For Each Node As TreeNode In Parent
            Dim Matched_child_node As TreeNode = Nothing
            If Not Is_description Then
                If Get_MeasDA_SCL_Ref(Node).Equals(Name) Then Return Node
            Else
                If (Name.Contains(Get_MeasDA_SCL_Ref(Node)) AndAlso Node.Nodes.Count = 0) Then Return Node
            End If
            ' Children are searched only after the node itself fails, and the first child match
            ' found is returned at once.
            If Node.Nodes.Count > 0 Then Matched_child_node = Find_Browser_treeview_MeasNode(Node.Nodes, Name, Is_description)
            If Matched_child_node IsNot Nothing Then Return Matched_child_node
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the same tile width rule to every summary list after a resize or restore.
    ''' </summary>
    Private Sub Resize_Controls()
        '-------------------------------------------------------------
        'Resize the controls when the GUI has been restored or resized
        '-------------------------------------------------------------
        Set_TileSize(lvSummary)
        Set_TileSize(lvSNTPSummary)
        Set_TileSize(lvGOOSEPubSummary)
        Set_TileSize(lvGOOSESubSummary)
        Set_TileSize(lvRCBSummary)
        Set_TileSize(lvControlObjSummary)
        Set_TileSize(lvCtlOrdRunSummary)
        Set_TileSize(lvDatasetSummary)
        Set_TileSize(lvConfDA_Summary)
        Set_TileSize(lvCtlSummary_Objs)
        Set_TileSize(lvCtlSummary_OrdRun)
        Set_TileSize(lvGOOSESubCmb_Mapped)
        Set_TileSize(lvGOOSESubCmb_UnMapped)
        Set_TileSize(lvMeas_Summary)
    End Sub

    Private Sub Set_TileSize(ByRef ParentLV As ListView)
        '-------------------------------------------------
        'Set the supplied listview tilesize
        '-------------------------------------------------
        If Not ParentLV.TileSize.IsEmpty Then
            ' The width is the distance between the selected panel's width and
            ' Maximum_dataset_size, plus one, with a floor of 200. Example: a panel 150 wider than
            ' that value gives 151, which is raised to 200.
            Dim Width As Integer = Math.Abs(_PanelManager.SelectedPanel.Width - Maximum_dataset_size) + 1
            If Width < 200 Then Width = 200
            ParentLV.TileSize = New Size(Width, ParentLV.TileSize.Height)
        End If
    End Sub

    ''' <summary>
    ''' Selects the first leaf, in tree order, whose text appears inside Search_string. Found is
    ''' passed back to the caller, so the outer levels stop once a nested call has already made the
    ''' selection.
    ''' </summary>
    Private Sub Find_and_select_MCL_TreeNode(Parent As TreeNode, Search_string As String, Optional ByRef Found As Boolean = False)
        '---------------------------------------------------------------------------
        'Performs a drill-down search for a treenode matching the exact text
        '---------------------------------------------------------------------------
        Dim TV_node As TreeNode = Nothing

        If Parent IsNot Nothing Then
            For Each tn As TreeNode In Parent.Nodes
                ' Only leaf nodes may match, so the search always lands on the data attribute page
                ' itself and never on a grouping node.
                If Search_string.Contains(tn.Text) AndAlso (tn.Nodes.Count = 0) Then
                    '---------------------------------------------------------------------
                    'Search must be drilled down to Data attribute level otherwise the 
                    ' page cannot be found quickly.
                    '---------------------------------------------------------------------
                    TV_node = tn
                    Found = True
                    Exit For
                ElseIf tn.Nodes.Count > 0 Then
                    Dim TN_found As Boolean = False
                    ' The nested call selects the node itself, so here the loop only needs to stop
                    ' and report success upward.
                    Find_and_select_MCL_TreeNode(tn, Search_string, TN_found)
                    If TN_found Then
                        Found = True
                        Exit Sub
                    End If
                End If
            Next
        End If

        ' Selection happens only at the level where the leaf was found. EnsureVisible expands its
        ' ancestors first so the selected node is on screen.
        If TV_node IsNot Nothing Then
            TV_node.EnsureVisible()
            tvPages.SelectedNode = TV_node
        End If
    End Sub
#End Region

End Class
