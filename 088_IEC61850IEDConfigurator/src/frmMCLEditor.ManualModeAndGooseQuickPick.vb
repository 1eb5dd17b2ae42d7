#Region "Imports"

Imports MCLLib
Imports MCLLib.cMCB
Imports SCLLib
Imports SCLLib.cDA_Functional_const
Imports System.IO
Imports System.Linq

#End Region

Partial Public Class frmMCLEditor
    Inherits Form

	''' <summary>
	''' Applies one range, multiplier and deadband to all measurement DAs of the selected node.
	''' Nothing is written when the popup is cancelled.
	''' </summary>
	Private Sub ctxDeadband_SetAllDbRngMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctxDeadband_SetAllDbRngMenuItem.Click
		' OBJECTIVE: Sets the deadband and range values for all MX.$units and MX.Instmag.c.instCval.mag.f data attributes mapped to schematic node.

		Dim m_PopupContainer As New Popup_SetMeasValues(Popup_SetMeasValues.Mode.Both)
		Dim m_Popup_Container = New gPopup.gPopup(m_PopupContainer, tvPages)
		Dim m_dlgresult As DialogResult

		' Set animation
		m_Popup_Container.AnimationSpeed = 0
		m_Popup_Container.UseFading = True
		m_Popup_Container.ShowShadow = True
		m_Popup_Container.HorizontalPlacement = gPopup.gPopup.enumPlacement.Left

		' Update values from current logical node
		Dim m_multiplier_enum As cConf_DA.cEnumValues = ReadScratchPad_MeasDA_multiplier_enum()
		If m_multiplier_enum IsNot Nothing Then
			m_PopupContainer.Multipliers = m_multiplier_enum
			' The first multiplier tag, ordinal 0, is preselected.
			m_PopupContainer.SelectedMultiplier = m_multiplier_enum.GetTagWithOrdinal(0)
		End If

        ' Set values
        m_PopupContainer.Range_min = 0.0F
        m_PopupContainer.Range_max = 100.0F
        m_PopupContainer.Deadband = 1000

		' Show config window
		m_Popup_Container.ShowDialog()

		If Not m_PopupContainer.Cancelled Then
			' Set new values into scratchpad
			Dim ord As Integer = 0
			If m_multiplier_enum IsNot Nothing Then
				ord = m_multiplier_enum.GetOrdinal(m_PopupContainer.SelectedMultiplier)
			End If
			UpdateScratchPad_MeasDA_RangeGroup(tvPages.SelectedNode, m_PopupContainer.Range_min, m_PopupContainer.Range_max, ord)
            UpdateScratchPad_MeasDA_DeadbandGroup(tvPages.SelectedNode, m_PopupContainer.Deadband)

            ' Update GUI and data
            Flag_data_changed(sender)
            ' Reloaded so the panel shows the values now held in the scratchpad.
            Read_MCL_Component_data(tvPages.SelectedNode)
        End If

    End Sub

    ''' <summary>
    ''' Runs on every text change. A valid name has 1 to 32 characters, starts with a letter and
    ''' passes IsAlphaNumeric. A valid name disposes the error marker.
    ''' </summary>
    Private Sub txtGCB_Name_KeyPress(sender As Object, e As System.EventArgs) Handles txtPublishGName.TextChanged
        ' OBJECTIVE: perform data validation on textbox content
        Dim m_Name As String = txtPublishGName.Text

        If String.IsNullOrEmpty(m_Name) Or (m_Name.Length > 32) Then
            Show_error_marker(m_GCB_name_error, txtPublishGName, cMCL_ErrorProvider.Error_type.GCB_name_length_incorrect)

        ElseIf (Not cRegExpressions.IsAlpha(m_Name.Chars(0))) Or (Not cRegExpressions.IsAlphaNumeric(m_Name, True)) Then
            Show_error_marker(m_GCB_name_error, txtPublishGName, cMCL_ErrorProvider.Error_type.GCB_name_invalid)

        Else
            If m_GCB_name_error IsNot Nothing Then
                m_GCB_name_error.Dispose()
            End If
        End If

    End Sub

    Private Sub txtGOOSE_Name_Leave(sender As Object, e As System.EventArgs) Handles txtPublishGName.Leave

        Dim m_gcb As cService = Nothing
        Dim m_Node_name As String = tvPages.SelectedNode.Text
        Dim m_gcb_name As String = txtPublishGName.Text

        ' Get GCB name from SCL
        m_Node_name = ReplaceLastOccurrence(m_Node_name, PB_GOOSE_PUBLISHING_DISTINCT, "")

        ' Exit For leaves m_gcb on the service whose GCBName equals the node text without its PB
        ' suffix.
        For Each m_gcb In m_MCLDataScratchPad.Publishing.Services
            If String.Equals(m_gcb.GCBName, m_Node_name) Then
                Exit For
            End If
        Next

        ' Update GOOSE name
        If String.IsNullOrEmpty(m_gcb_name) Then
            ' An empty name reverts to the stored name rather than being saved.
            txtPublishGName.Text = m_gcb.Name

        ElseIf Not String.Equals(m_gcb_name, m_gcb.Name, StringComparison.OrdinalIgnoreCase) Then
            ' Check GOOSE name doesn't already exist in same LN as current GOOSE
            ' else revert back to original name.

            If CheckScratchPadForModGCBName(m_gcb, m_gcb_name) Then
                ' The message placeholders are filled in order: %CB% with the control block type,
                ' %NAME% with the rejected name, and %LN% with the control block location.
                cApplicationMessageBox.Show(My.Resources.ERROR_CB_ALREADY_EXISTS_IN_LN.Replace("%CB%", My.Resources.VALUE_GCB).Replace("%NAME%", txtPublishGName.Text).Replace("%LN%", m_gcb.SCL_ControlBlock_Location), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtPublishGName.Text = m_gcb.Name

            Else
                ' Modify GOOSE GOID as well, if it has default value from SCL (based on MCL name).
                ' Check end of original GOOSE GoID string for original GOOSE Name.
                Dim m_Original_GooseID_substring As String = m_gcb.Name
                Dim m_GoID_current_value As String = txtPublishGoID.Text

                If Not String.IsNullOrEmpty(m_Original_GooseID_substring) AndAlso m_GoID_current_value.EndsWith(m_Original_GooseID_substring) Then
                    Dim index = m_GoID_current_value.LastIndexOf("$")
                    If index >= 0 Then
                        ' Example: GoID "LD0/LLN0$GO$gcb01" with old name "gcb01" and new name
                        ' "gcbA" becomes "LD0/LLN0$GO$gcbA". The old name is cut from the end
                        ' of the GoID and the new name is appended. The GoID is left alone when
                        ' it doesn't end with the old name or has no "$".
                        m_gcb.GoID = m_GoID_current_value.Remove(m_GoID_current_value.Length - m_Original_GooseID_substring.Length) + m_gcb_name
                        txtPublishGoID.Text = m_gcb.GoID
                    End If
                End If

                ' GCBName must stay "Location\Name", because the lookup above finds this service
                ' by comparing the node text, minus the PB suffix, with GCBName.
                m_gcb.GCBName = String.Concat(m_gcb.SCL_ControlBlock_Location, "\", m_gcb_name)
                m_gcb.Name = m_gcb_name

                If m_gcb.IsPBSignal Then
                    ' PB signals keep the distinct suffix on the node text, so the suffix can
                    ' later be stripped to recover GCBName.
                    tvPages.SelectedNode.Text = String.Concat(m_gcb.GCBName, PB_GOOSE_PUBLISHING_DISTINCT)
                    cglGOOSEPub.Title = String.Concat(m_gcb.GCBName, PB_GOOSE_PUBLISHING_DISTINCT)
                Else
                    tvPages.SelectedNode.Text = m_gcb.GCBName
                    cglGOOSEPub.Title = m_gcb.GCBName
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The value is trimmed on entry, so the value restored on leave carries no surrounding
    ''' whitespace.
    ''' </summary>
    Private Sub txtSubstationID_Enter(sender As Object, e As System.EventArgs) Handles txtSubstationID.Enter

        ' Store last value of Substation ID
        m_LastSubstationID = txtSubstationID.Text.Trim()
    End Sub

    Private Sub txtSubstationID_Leave(sender As Object, e As System.EventArgs) Handles txtSubstationID.Leave
        ' Restore last value if no whitespaces needed to be removed
        If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
            ' For editions other than Edition 1, whitespace is trimmed. Text that is blank after
            ' trimming reverts to the value held on entry. Edition 1 text is left untouched.
            If Not String.Equals(txtSubstationID.Text, txtSubstationID.Text.Trim()) Then
                txtSubstationID.Text = txtSubstationID.Text.Trim()
            End If

            If String.IsNullOrEmpty(txtSubstationID.Text) Then
                txtSubstationID.Text = m_LastSubstationID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies legacy interface 1 settings into the current publishing interface fields as text.
    ''' </summary>
    Private Sub btnOldPubInterface1Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOldPubInterface1Copy.Click
		macPubInterfaceMACAddress.Text = macOldPubInterface1MACAddress.Text
		numPubInterfaceAppID.Text = numOldPubInterface1AppID.Text
		numPubInterfaceVlanId.Text = numOldPubInterface1VlanId.Text
		numPubInterfaceVlanPriority.Text = numOldPubInterface1VlanPriority.Text
	End Sub
	Private Sub btnOldPubInterface2Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOldPubInterface2Copy.Click
		macPubInterfaceMACAddress.Text = macOldPubInterface2MACAddress.Text
		numPubInterfaceAppID.Text = numOldPubInterface2AppID.Text
		numPubInterfaceVlanId.Text = numOldPubInterface2VlanId.Text
		numPubInterfaceVlanPriority.Text = numOldPubInterface2VlanPriority.Text
	End Sub

    Private Sub txtUniqueID_Leave(sender As Object, e As System.EventArgs) Handles txtUniqueID.Leave

        ' Ignored unless the box is visible and enabled. Empty text reverts to the stored ID, so
        ' the stored Unique ID is never set to empty.
        If txtUniqueID.Visible AndAlso txtUniqueID.Enabled Then
            If Not String.IsNullOrEmpty(txtUniqueID.Text) Then
                m_MCLDataScratchPad.IEDDetails.UniqueID = txtUniqueID.Text
            Else
                txtUniqueID.Text = m_MCLDataScratchPad.IEDDetails.UniqueID
            End If
        End If

    End Sub

    ''' <summary>
    ''' Also called with a Nothing sender after an MCL version change, to re-enable version-specific
    ''' controls. The body never uses sender, so this call must keep working without one.
    ''' </summary>
    Private Sub tbrToolBar_EnterManualMode_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles tbrToolBar_EnterManualMode.Click, mnuMain_View_EnterManualMode.Click, Edit_IEDMenuStrip.Click
		' OBJECTIVE: setup the screen for manual editing

        Dim m_cMCL_ver_validator = New cMCL_version_validator(m_MCLDataScratchPad)


        ' Deactivate any browser controls that support manual editing
        tbrToolBar_EnterManualMode.Enabled = False
        mnuMain_View_EnterManualMode.Enabled = False
        Configure_Browser_state(tvPages.Nodes, False)

        ' Activate edit IED name and unique ID text box
        ReadWriteHelper.SetTextBox_Edit(txtSubstationID)
        ReadWriteHelper.SetTextBox_Edit(txtSubstationVersion)
        ReadWriteHelper.SetTextBox_Edit(txtIEDName)
        ReadWriteHelper.SetTextBox_Edit(MCL_version_textbox)
        ReadWriteHelper.SetTextBox_Edit(txtUniqueID)

        EnableCommunicationControls(True)
        radEthernetFibre.Enabled = True
        radEthernetCopper.Enabled = True
        numEthernetDBLockTimeout.Enabled = True
        numEthernetTCPKeepAlive.Enabled = True

        If m_cMCL_ver_validator.Version_supports_Comms_APName_and_Subnetwork Then
            ' Subnetwork names stay read-only for .SCD files; the extension is compared
            ' case-insensitively.
            If Not Path.GetExtension(m_IED.Filename).ToUpperInvariant.Equals(".SCD") Then
                ReadWriteHelper.SetTextBox_Edit(txtEthernetSubNetwork)
                ReadWriteHelper.SetTextBox_Edit(txtEthernetSubNetwork2)
			End If
		End If

		chkSNTP_IsClockSrc.Enabled = True

		ipcSNTPIPAddress.Enabled = True
		numSNTPPollRate.Enabled = True
		' AnyCast SNTP needs both a non-zero IP address and a non-zero subnet mask.
		SetAnyCastSNTP_Button.Enabled = DecodeIPAddressAsUInt32(m_MCLDataScratchPad.CommunicationsConfig.Addresses.IPAddress) <> 0 And
			DecodeIPAddressAsUInt32(m_MCLDataScratchPad.CommunicationsConfig.Addresses.SubNetMask) <> 0

		' An empty SNTP name list stays disabled.
		If cmbSNTP_Name.Items.Count > 0 Then
			cmbSNTP_Name.Enabled = True
			cmbSNTP_Name.BackColor = Color.White
		End If

		' Without the enable-interface combo, the publishing address fields are always editable.
		' With it, they are enabled only for a non-zero selection and otherwise keep their current
		' state.
		If Not cmbPubInterfaceEnbInterface.Visible Then
			macPubInterfaceMACAddress.Enabled = True
			numPubInterfaceAppID.Enabled = True
			numPubInterfaceVlanId.Enabled = True
			numPubInterfaceVlanPriority.Enabled = True
		Else
			If cmbPubInterfaceEnbInterface.SelectedValue IsNot Nothing AndAlso CInt(cmbPubInterfaceEnbInterface.SelectedValue) <> 0 Then
				macPubInterfaceMACAddress.Enabled = True
				numPubInterfaceAppID.Enabled = True
				numPubInterfaceVlanId.Enabled = True
				numPubInterfaceVlanPriority.Enabled = True
			End If
		End If

		' This controls can be enabled legacy
		btnOldPubInterface1Copy.Enabled = True
		btnOldPubInterface2Copy.Enabled = True

		' Only allow edit if is a GOOSE pub tab
        If tvPages IsNot Nothing AndAlso tvPages.SelectedNode IsNot Nothing AndAlso
            tvPages.SelectedNode.Tag Is gmpGOOSEPublish Then

            ' Update PB dist tab
            UpdateScratchPad_GOOSEPublishing_full(tvPages.SelectedNode.Text)
        End If

        numPublishIncrement.Enabled = True

        ReadWriteHelper.SetTextBox_Edit(txtPublishGoID)

        numPublishConfigRev.Enabled = True
        cmbPubInterfaceEnbInterface.Enabled = True

        ' GOOSE names are editable only for editions other than Edition 1, matching the rename
        ' handling in txtGOOSE_Name_Leave.
        If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
            ReadWriteHelper.SetTextBox_Edit(txtPublishGName)
            ReadWriteHelper.SetTextBox_Edit(txtExtRefSrcCbName)
        End If

        If m_MCLDataScratchPad.Publishing.Configurable_datasets Then
            cmbPublishDataset.Enabled = True
            cmbPublishDataset.BackColor = Color.White
        End If

        btnClearGOOSEPub.Enabled = True

        macExtRefMACAddress.Enabled = m_cMCL_ver_validator.Version_supports_ExtRef_MAC_Address()

        numExtRefAppID.Enabled = True
        ReadWriteHelper.SetTextBox_Edit(txtExtRefGoID)
        ReadWriteHelper.SetTextBox_Edit(txtExtRefDataset)
        numExtRefConfigRev.Enabled = True
        cmbExtRefDataType.Enabled = True
        cmbExtRefDataType.BackColor = Color.White
        numExtRefDataIndex.Enabled = True
        numExtRefElmIndex.Enabled = True
        cmbExtRefExpression.Enabled = True
        cmbExtRefExpression.BackColor = Color.White
        cmbExtRefDefault.Enabled = True
        cmbExtRefDefault.BackColor = Color.White
        VI_Goose_QuickPick_button.Enabled = True
        Configure_ExtRef_edit_mode()

        If m_cMCL_ver_validator.Version_supports_ExtRef_SrcPath() Then
            ReadWriteHelper.SetTextBox_Edit(txtExtRefSrcPath)
        Else
            SetTextBox_NonEdit(txtExtRefSrcPath)
        End If

        ' Only allow edit if is a SMV tab
        If tvPages.SelectedNode IsNot Nothing AndAlso
                tvPages.SelectedNode.Tag Is gmpSMV_ChannelInformation Then
            UpdateSampleValueSubscribingTab(tvPages.SelectedNode.Text)
        End If

        cmbGSEUnmapped_assignment.BackColor = Color.White
        cmbGSEUnmapped_assignment.Enabled = True

        ' Make dataset controls active when any dataset items are configurable
        If m_MCLDataScratchPad.Dataset.Are_configurable Then
            txtDatset_Location.ForeColor = SystemColors.WindowText
            lvDatSet_FCDA.BackColor = Color.White
            Set_FCDA_Toolbar_button_states(lvDatSet_FCDA, Nothing)

            If m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1 Then
                DatSetLocation_Button.Enabled = True
                ReadWriteHelper.SetTextBox_Edit(txtDatSet_Name)

                ' In Edition 1, adding FCDAs needs an associated template.
                FCDA_Add_ToolStripButton.Enabled = Not String.IsNullOrEmpty(m_Associated_ICD_file)

                DeleteDataset_Button.Enabled = lvDatasetSummary.SelectedItems.Count > 0
            Else
                DatSetLocation_Button.Visible = False

                If lvDatasetSummary.SelectedItems.Count > 0 Then
                    Dim m_Dataset = GetDataSet(lvDatasetSummary.SelectedItems.Item(0).Tag.ToString)

                    If m_Dataset IsNot Nothing Then
                        ' Can't delete HighPerformGOOSE on P40 IED
                        If m_IsP40 AndAlso m_Dataset.Name.ToUpper = "HighPerformGOOSE".ToUpper Then
                            DeleteDataset_Button.Enabled = False
                        Else
                            DeleteDataset_Button.Enabled = True
                        End If
                    End If
                Else
                    ' Can't edit dataset name on P40 IED when adding new dataset if it's the HighPerformGOOSE
                    If m_IsP40 AndAlso txtDatSet_Name.Text.ToUpper = "HighPerformGOOSE".ToUpper Then
                        SetTextBox_NonEdit(txtDatSet_Name)
                    Else
                        ReadWriteHelper.SetTextBox_Edit(txtDatSet_Name)
                    End If

                    ' A new FCDA can be added only while the dataset is below Max_Attributes and a
                    ' template file is associated.
                    FCDA_Add_ToolStripButton.Enabled = GetDataSetAttrCount() < m_MCLDataScratchPad.Dataset.Max_Attributes AndAlso
                        Not String.IsNullOrEmpty(m_Associated_ICD_file)
                End If
            End If

            AddDataset_Button.Enabled = Not String.IsNullOrEmpty(m_Associated_ICD_file)
            DeleteAllDatasets_Button.Enabled = lvDatasetSummary.Items.Count > 0
        Else
            ' Till at least 1 dataset gets configured, add support to turn off the checkbox and the controls that shouldn't be enabled
            Dim nd = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_DATASETS, True)

            If nd IsNot Nothing Then
                nd.Checked = True
                Configure_Browser_state(nd.Nodes, True)
            End If
        End If

        ' **************  Enable ReportControlBlock
        If (m_MCLDataScratchPad.ReportControlBlock.Are_configurable) Then
            cglReports.EnableEdit()

            If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then

                If (IsSelNodeRptEblRCB) Then
                    cglReports.EnableRptEblControls()
                End If
            End If

        Else
            ' Same handling as for datasets: the RCB node is checked and its children are
            ' configured as checked.
            Dim m_Rcb_Node = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_RCB, True)

            If (m_Rcb_Node IsNot Nothing) Then
                ' Set the current RCB Component as checked
                m_Rcb_Node.Checked = True

                ' This is implicit in setting an RCB checked - now we need to invoke the code that covers setting
                ' an RCB as checked
                Configure_Browser_state(m_Rcb_Node.Nodes, True)
            End If
        End If
        ' **************  End ReportControlBlock enable code ***************

		' This kind of node has control blocks and can be manually edited
		If _PanelManager.SelectedPanel Is gmpControlObj Then Configure_Control_edit_mode(tvPages.SelectedNode.Text)
		maControlMACAddress.Enabled = True
		numControls_AppID.Enabled = True
		ReadWriteHelper.SetTextBox_Edit(txtControls_GoID)
		ReadWriteHelper.SetTextBox_Edit(txtControls_Dataset)
		numControls_ConfigRev.Enabled = True
		numControls_DataIndex.Enabled = True
		numCtrlElmIndex.Enabled = True
		Controls_Goose_QuickPick_button.Enabled = True
		cmbControlOrdRun_Def_value.Enabled = True
		cmbControlOrdRun_Def_value.BackColor = Color.White

        macAnIpMACAddr.Enabled = True
        numAnIpAppID.Enabled = True
        ReadWriteHelper.SetTextBox_Edit(txtAnIpGosID)
        ReadWriteHelper.SetTextBox_Edit(txtAnIpDSRef)
        numAnIpConfRev.Enabled = True
        numAnIpDataIdx.Enabled = True
        numAnIpElmIdx.Enabled = True
        btnAnIpQuickPick.Enabled = True
        cmbAnIpMultiplier.Enabled = True
        cmbAnIpMultiplier.BackColor = Color.White
        cmbAnIpSIUnit.Enabled = True
        cmbAnIpSIUnit.BackColor = Color.White

        'Don't allow to edit text boxes for SCD files
        If Not String.Equals(Path.GetExtension(m_IED.Filename).ToUpperInvariant, ".SCD") Then
            ReadWriteHelper.SetTextBox_Edit(txtControls_SrcPath)
            ReadWriteHelper.SetTextBox_Edit(txtAnIpSrcPath)
        End If

        ' This kind of node has control blocks and can be manually edited
        If _PanelManager.SelectedPanel Is gmpConfDA AndAlso tvPages.SelectedNode IsNot Nothing Then Configure_ConfDA_edit_mode(tvPages.SelectedNode.Text)

		' This kind of node has measurement DAs and can be manually edited
		If _PanelManager.SelectedPanel Is gmpMeas Then Configure_MeasDA_edit_mode(Get_MeasDA_SCL_Ref(tvPages.SelectedNode))

		' Update browser context menus
		Handle_Browser_treeview_CtxMenu(tvPages.SelectedNode)

		' Refresh runs last, so the sections reflect every control state set above.
		RefreshVLANSection()
		RefreshPortAssignmentSection()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Edition 1 accepts only text of at least 3 characters with a "." after the first character;
    ''' anything else is replaced by the stored version. Edition 2 stores the text unchecked as the
    ''' SCL revision.
    ''' </summary>
    Private Sub MCL_version_textbox_Leave(sender As Object, e As System.EventArgs) Handles MCL_version_textbox.Leave
        ' Handle version change for IED Edition 2
        ' Must be validated first by handler immediately above

        If m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1 Then
            ' Handle IED Edition 1
            ' Versioon string is invalidated when the length is less than 3 and no given dot position, set back to previouse value.
            If MCL_version_textbox.Text.Length >= 3 AndAlso MCL_version_textbox.Text.IndexOf(".") > 0 Then
                ' Get version values
                Dim ver_str As String() = MCL_version_textbox.Text.Split(".")

                ' Exit When data Is Missing
                If ver_str.Length < 2 Then
                    Display_MCL_Version()
                    Exit Sub
                End If

                ' Update the version data
                Try
                    ' Non-numeric parts or parts above 255 make Convert.ToByte throw. The
                    ' exception is swallowed, and Finally then shows the stored version again.
                    ' Example: "2.5" gives major 2 and minor 5, and any further dot-separated
                    ' parts are ignored.
                    Dim m_Major As MCL_Version = CType(Convert.ToByte(ver_str(0)), MCL_Version)
                    Dim m_Minor As Byte = Convert.ToByte(ver_str(1))
                    m_MCLDataScratchPad.Version.Major_version = m_Major
                    m_MCLDataScratchPad.Version.Minor_version = m_Minor

                Catch ex As Exception

                Finally
                    ' Restore validated value in case above conversio Is invalid, should only Is needed In case ver_str has enough elements.
                    Display_MCL_Version()

                    ' Call the version changed handler
                    Configure_for_MCL_Version(m_MCLDataScratchPad.Version)

                    ' If the user was manaully editing, the change MCBspecific manual controls must be re-enabled
                    If In_Manual_edit_mode() Then tbrToolBar_EnterManualMode_Click(Nothing, e)

                End Try
            Else
                ' Restore validated value in case Is invalid.
                Display_MCL_Version()
            End If

        Else
            ' Handle IED Edition 2
            ' Do not need to restore in case Is invalid.
            m_MCLDataScratchPad.IEDDetails.SCLRevision_ed2 = MCL_version_textbox.Text
        End If


    End Sub

    Private Sub Goose_QuickPick_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles VI_Goose_QuickPick_button.Click, Controls_Goose_QuickPick_button.Click, VIQual_Goose_QuickPick_button.Click, btnAnIpQuickPick.Click
        ' OBJECTIVE: Pick a GOOSE substation configuration file and allow user to select an item of data
        Dim m_QuickPickForm As frmQuickPick = Nothing
        ' Every handled control is a Button; the button name decides which base types are offered.
        Dim m_QuickPick_button = DirectCast(sender, Button)
        Dim m_arrListGSEBaseTypes As New ArrayList
        Dim m_IsValidQuality As Boolean
        Dim m_BasicType As MCLLib.enumGSEBaseType

        ' Create a list base types to be populated into the quick pick table
        If String.Equals(m_QuickPick_button.Name, VI_Goose_QuickPick_button.Name) Then
            ' For quick picking value, initialize list of possible basic types available
            For Each m_Basic_type_item As Object In cmbExtRefDataType.Items
                ' Each combo item is an enum description text mapped back to its enumGSEBaseType.
                ' Undefined and Quality are excluded from value picking.
                m_BasicType = CType(Get_enum_value_from_description_attr(DirectCast(m_Basic_type_item, String), m_BasicType.GetType()), MCLLib.enumGSEBaseType)

                If m_BasicType <> MCLLib.enumGSEBaseType.Unknown And m_BasicType <> MCLLib.enumGSEBaseType.Quality Then
                    m_arrListGSEBaseTypes.Add(m_BasicType)
                End If
            Next

        ElseIf String.Equals(m_QuickPick_button.Name, Controls_Goose_QuickPick_button.Name) Then
            ' For quick picking control only, add structure as the only compatible basic type 
            m_arrListGSEBaseTypes.Add(MCLLib.enumGSEBaseType.SPC)

        ElseIf String.Equals(m_QuickPick_button.Name, btnAnIpQuickPick.Name) Then
            m_arrListGSEBaseTypes.Add(MCLLib.enumGSEBaseType.Float32)

        ElseIf String.Equals(m_QuickPick_button.Name, VIQual_Goose_QuickPick_button.Name) Then
            ' For quick picking quality value, only add quality as the allowed basic type
            m_arrListGSEBaseTypes.Add(MCLLib.enumGSEBaseType.Quality)

        End If

        ' .SCD files quick-pick from their own file. Other files first offer the other open
        ' editors, then a file.
        If Not Path.GetExtension(m_IED.Filename).ToUpperInvariant.Equals(".SCD") Then
            ' More than one child is needed, because this editor is itself among the MDI children.
            If MyParentControl.TheMDIChildren.Length > 1 Then
                Dim m_MCLs_data() As frmQuickPick.cMCL_Scratchpad_data = New frmQuickPick.cMCL_Scratchpad_data() {}

                For Each m_Form As Form In MyParentControl.TheMDIChildren
                    ' Only other editors are collected; this editor and other window types are
                    ' skipped.
                    If (TypeOf m_Form Is frmMCLEditor) AndAlso m_Form IsNot Me Then
                        Dim m_Idx As Integer = m_MCLs_data.Length
                        Array.Resize(m_MCLs_data, m_Idx + 1)
                        m_MCLs_data(m_Idx) = New frmQuickPick.cMCL_Scratchpad_data

                        DirectCast(m_Form, frmMCLEditor).UpdateMCL_Manager()

                        ' Filling an array of cMCL_Scratchpad_data with data from each MCLEditor instance
                        m_MCLs_data(m_Idx).Scratchpad = DirectCast(DirectCast(m_Form, frmMCLEditor).m_MCLDataScratchPad.Clone, cMCLData)
                        m_MCLs_data(m_Idx).Associated_Template = DirectCast(m_Form, frmMCLEditor).m_Associated_ICD_file

                        For Each m_Dataset As cDataset In m_MCLs_data(m_Idx).Scratchpad.Dataset.Definitions
                            'Making the data from the background MCLEditor in the popup frmQuickPick similar to the data in the background MCLEditor. 
                            'For Ex: a.b.c is expanded to the three FCDAs and displayed in the frmQuickPick.
                            If m_Dataset.FCDA_Elements.Length = 1 AndAlso FCDA_is_an_FC_reference(m_Dataset.FCDA_Elements(0)) Then
                                Dim i As Integer = 0
                                Dim expanded_FC_FCDAs() As String = DirectCast(m_Form, frmMCLEditor).Expand_FC_Dataset_definition(m_Dataset.FCDA_Elements(0))

                                'Assign each of the expanded_fcda to the FCDA_Element
                                If expanded_FC_FCDAs.Length > 0 Then
                                    Array.Resize(m_Dataset.FCDA_Elements, expanded_FC_FCDAs.Length)
                                    For Each fc_fcda As String In expanded_FC_FCDAs
                                        m_Dataset.FCDA_Elements(i) = fc_fcda
                                        i = i + 1
                                    Next
                                End If
                            End If
                        Next
                    End If

                Next

                ' Ask the operator whether they want to use the data from a MCLEditor and open quickpick popup
                If m_MCLs_data.Length > 0 AndAlso
                    cApplicationMessageBox.Show(My.Resources.MSGBOX_QUICKPICK_FROM_MCL_DIALOGS, MessageBoxButtons.YesNo, MessageBoxIcon.Question) =
                        DialogResult.Yes Then
                    m_QuickPickForm = New frmQuickPick(m_MCLs_data, m_IED.GetSubnetNames(), m_IED.IEDName)
                End If
            End If

            ' If the operator hasn't selected to use the data from a MCLEditor, then prompt user for file from which to quick pick
            If m_QuickPickForm Is Nothing Then
                ' If operator chooses to continue then prompt for file from which to quick pick
                Dim m_Filename As String = Show_GOOSE_QuickPick_DialogBox()

                ' A cancelled dialog gives an empty name, which lands in Case Else and shows no
                ' error.
                Select Case Path.GetExtension(m_Filename).ToUpperInvariant
                    Case ".SCD", ".IID", ".CID"
                        Dim m_Transformed_file As String = String.Empty
                        Dim m_IsTransformationSuccessful As Boolean = False

                        ' Any exception from the transformer aborts the quick pick. A
                        ' transformation that returns False without throwing falls back to the
                        ' original file.
                        Try
                            m_IsTransformationSuccessful = CommonsLib.SclMngWrapper.SclMngTransformer.ToInternal(m_Filename,
                                                                                                                m_Transformed_file)
                        Catch ex As CommonsLib.SclMngWrapper.SclMngTransfromerException

                            cApplicationMessageBox.Show(
                                $"{My.Resources.SclFileTransformationFailed}.{vbNewLine}{My.Resources.ERROR_OPERATION_TERMINATED}",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
                            Exit Sub
                        Catch ex As Exception
                            Trace.WriteLine(String.Format("SclMngTransformer.ToInternal() failed. Exception occured: {0}", ex.ToString()))
                            cApplicationMessageBox.Show(
                                $"{My.Resources.PreparingFileToSclTransformationFailed}.{vbNewLine}{My.Resources.ERROR_OPERATION_TERMINATED}",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error)
                            Exit Sub
                        End Try

                        If m_IsTransformationSuccessful Then
                            m_Filename = m_Transformed_file
                        End If

                        m_QuickPickForm = New frmQuickPick(m_Filename, m_IED.GetSubnetNames(), m_IED.IEDName)

                    Case ".MCL"
                        Dim m_MCB = New cMCB
                        Dim m_MCL_Data = New frmQuickPick.cMCL_Scratchpad_data
                        Dim iedDetails = New cIEDIdentification

                        ' Check if we have MCL data for MICS item selection
                        If m_MCB.DecodeMCLFromMCB(m_Filename, m_MCL_Data.Scratchpad, iedDetails) Then
                            Dim m_use_default_ied_for_template = False
                            Dim m_auto_accept_template = False

                            m_MCL_Data.Associated_Template = Get_associated_ICD_Filename(
                                My.Resources.TITLE_BROWSE_ICD,
                                m_MCL_Data.Scratchpad.IEDDetails.UniqueID,
                                m_use_default_ied_for_template,
                                m_auto_accept_template)

                            If Not String.IsNullOrEmpty(m_MCL_Data.Associated_Template) Then
                                Dim tmp_ied = New cSCL(m_MCL_Data.Associated_Template).GenerateIEDSummary()(0)
                                Dim tmp_mcl = New cMCL(m_MCL_Data.Associated_Template).GenerateMCLFromSCL(tmp_ied)

                                ' Merge loaded scratchpad and the selected scratchpad from quickpick list
                                MergeMCLDataStructures(iedDetails, m_MCL_Data.Scratchpad, tmp_ied, tmp_mcl)

                                m_QuickPickForm = New frmQuickPick(m_MCL_Data, m_IED.GetSubnetNames(), m_IED.IEDName)
                            End If
                        End If

                    Case Else
                        If Not String.IsNullOrEmpty(m_Filename) Then
                            ' "The file you selected is not a supported format."
                            cApplicationMessageBox.Show(My.Resources.ERROR_UNSUPPORTED_FILE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        ' Do nothing
                End Select
            End If
        Else
            ' quickpick from the current file
            m_QuickPickForm = New frmQuickPick(m_IED.Filename, m_IED.GetSubnetNames(), m_IED.IEDName)
        End If

        If m_QuickPickForm IsNot Nothing Then
            ' Start GOOSE quick pick

            ' Determine if a valid quality is being selected (only this one should make use of a provided valid_quality parameter)
            m_IsValidQuality = String.Equals(m_QuickPick_button.Name, VIQual_Goose_QuickPick_button.Name)

            If m_QuickPickForm.PerformPreProcessing(m_arrListGSEBaseTypes, m_IsValidQuality) Then

                If m_IsValidQuality Then

                    ' Filter out resulting data selection from quickpick.
                    ' Filter on the remainder of existing definition Subscription path

                    Dim m_search_Goosepath As String = String.Empty

                    ' The search path is the part of the source path before the first "\". It
                    ' stays empty when there is no "\" or the text starts with one.
                    If txtExtRefSrcPath.Text.IndexOf("\") > 0 Then
                        m_search_Goosepath = txtExtRefSrcPath.Text.Substring(0, txtExtRefSrcPath.Text.IndexOf("\"))
                    End If

                    If Not m_QuickPickForm.Limit_selection(m_search_Goosepath, txtExtRefGoID.Text, My.Resources.ERROR_FATAL_QUAL_QUICKPICK_FAIL) Then
                        m_QuickPickForm.Dispose()
                        Exit Sub
                    End If

                End If

                ' Display the Form
                If m_QuickPickForm.ShowDialog() = DialogResult.OK Then
                    ' Bound controls change only when the user confirms with OK.
                    UpdateBndCtrlsBasedOnQuickPickBtn(m_QuickPick_button, m_QuickPickForm)
                End If

            End If

            m_QuickPickForm.Dispose()

        End If

    End Sub

End Class
