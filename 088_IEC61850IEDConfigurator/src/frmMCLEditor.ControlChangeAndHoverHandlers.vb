Imports System.Xml.Serialization

Imports AlphaGradientPanel.AlphaGradientPanel
Imports CollapsibleControlsLib
Imports CollapsibleControlsLib.CollapsibleControl1.Collapsible_Control
Imports CollapsibleControlsLib.My.Resources
Imports CommonsLib
Imports CommonsLib.cCommon
Imports CommonsLib.My.Resources
Imports CommonsLib.Network_related
Imports CommonsLib.Non_blocking_timer
Imports CommonsLib.Progress
Imports CommonsLib.Stopwatch_functions
Imports CommsLib
Imports CommsLib.File_transfer.CommsTransfer
Imports CommsLib.cCustomFrameProcess
Imports ControlLib
Imports ControlLib.ToggleSwitch
Imports ErrorHandler.clsErrorHandler
Imports gBAR.GradientProgressBar_Numeric
Imports gCollapsableGroupBox
Imports gCollapsableGroupBox.CollapsibleGroupBox
Imports gMdiTabStrip
Imports gPanelManager.Controls
Imports gPanelManager.Controls.gManagedPanel
Imports gWatermarkTextBox
Imports Helper_database_functions.Com_all_files
Imports Helper_database_functions.Com_Structures_and_enums

Imports ICSharpCode.SharpZipLib.Zip

Imports IEC61850_IED_Configurator.ApplyFPNFunctions
Imports IEC61850_IED_Configurator.CommsTransfer_other_function.cTransferCB
Imports IEC61850_IED_Configurator.CommsTransfer_other_function.INT_and_BitState_specific
Imports IEC61850_IED_Configurator.CommsTransfer_other_function.Tag_related
Imports IEC61850_IED_Configurator.CommsTransfer_other_function.Timestamp_functions
Imports IEC61850_IED_Configurator.Common_Browser_and_data_sync_functions
Imports IEC61850_IED_Configurator.CommsTransfer_other_function
Imports IEC61850_IED_Configurator.ConstantStrings
Imports IEC61850_IED_Configurator.Common_error_vld_functions
Imports IEC61850_IED_Configurator.Common_edit_functions
Imports IEC61850_IED_Configurator.Data_validator_
Imports IEC61850_IED_Configurator.Download_checker
Imports IEC61850_IED_Configurator.HelpProcessor
Imports IEC61850_IED_Configurator.ORM_CommonFunctions
Imports IEC61850_IED_Configurator.Screen_Capture_Function
Imports IEC61850_IED_Configurator.SCL_Handler
Imports IEC61850_IED_Configurator.ScratchPad_sync

Imports MCLLib
Imports MCLLib.cConf_DA
Imports MCLLib.cDataset
Imports MCLLib.cEnumCodes
Imports MCLLib.cIED_Port
Imports MCLLib.cMCL
Imports MCLLib.cMCL.Files_for_association
Imports MCLLib.cMCL.MCL_Replace_source_def
Imports MCLLib.cMCLTags
Imports MCLLib.cProtection_setting
Imports MCLLib.cTP_Mask
Imports MCLLib.Extract_from_ICD
Imports MCLLib.Extract_from_SCL
Imports MCLLib.cScrollableTreeview

Imports SCLLib
Imports SCLLib.cRegExpressions
Imports SCLLib.Module_versioning
Imports SCLLib.SCL_Schema
Imports SCLLib.SCL_TextFile.SCL_Report

Imports System.ComponentModel

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

#Region "Event handlers"
    Private Sub SomethingHasChanged_ControlBlock_Dataset(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    cmbPublishDataset.TextChanged
        ' Static local, so it keeps its value between calls on this form. It holds the dataset
        ' name from the previous pass and is only updated at the end of the handler. The
        ' comparisons below therefore see the old name. It starts empty, so the first user change
        ' always counts as a change.
        Static currentDatasetName As String = String.Empty ' Holds the currently selected dataset for combobox cmbPublishDataset
        Dim Inc_conf_REV As UInt32 = CONF_REV_INCREMENT_GCB_ED_1

        ' Clear the Dataset error indication when the user selects a new dataset
        ' Note that an error indication will be regenerated if it is re-selected.
        If m_GOOSE_Dataset_error IsNot Nothing Then m_GOOSE_Dataset_error.Clear_and_dispose()

        ' While the marker is set, the revision bump and the pre-config warning are skipped. The
        ' size check, the stored name and the resynchronisation below still run. A later user edit
        ' is therefore compared against the name that was loaded.
        If Not m_BlockChangeMarker Then
            ' Mark a change in data. Do not resynchronise the comboboxes
            ' This could cause an endless loop

            ' If any field in a GoID has changed, the configRev must be updated
            ' Do this only if the source dataset has actually changed
            If Not currentDatasetName.Equals(cmbPublishDataset.Text) Then
                If Not m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1 Then
                    Inc_conf_REV = CONF_REV_INCREMENT_GCB_ED_2

                    ' Generate a pre-config GOOSE warning if the following are true
                    ' - An IEC61850 edition 2 device
                    ' - A P40 device
                    ' - The pre-config GOOSE (GCB01) is configured
                    ' - The GOOSE dataset is changed to something other than the pre-configured dataset "HighPerformGOOSE"
                    If m_IsP40 AndAlso Not String.IsNullOrEmpty(currentDatasetName) Then
                        ' Find the nominated pre-configured GOOSE control block
                        Dim T_CB As cService = Nothing
                        ' Strips the distinct publishing suffix, and everything after it, from the
                        ' selected node text to leave the control block name.
                        Dim CB_Name As String = ReplaceLastOccurrence(tvPages.SelectedNode.Text, PB_GOOSE_PUBLISHING_DISTINCT, "")

                        For Each Svc As cService In m_MCLDataScratchPad.Publishing.Services
                            ' T_CB is set only to the service whose GCB name matches.
                            If String.Equals(Svc.GCBName, CB_Name) Then T_CB = Svc : Exit For
                        Next
                        ' Should the pre-configured dataset have been replaced, show the warning message
                        Dim defaultDatasetName As String = m_MCLDataScratchPad.IEDDetails.IEDName & "System/LLN0$HighPerformGOOSE"
                        If T_CB IsNot Nothing Then
                            ' currentDatasetName still holds the previous selection here, so this
                            ' fires when the dataset is being changed away from the default. With
                            ' IED name "IED1", the default is "IED1System/LLN0$HighPerformGOOSE".
                            If T_CB.OriName = "gcb01" AndAlso currentDatasetName = defaultDatasetName Then
                                ' Show the GOOSE warning
                                cApplicationMessageBox.Show(My.Resources.WARNING_PRE_CONF_DATASET_REF_CHANGE,
                                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        End If
                    End If
                End If

                ' Edition 1 adds 1 per dataset change and later editions add 10000. For example,
                ' 20001 becomes 30001 in edition 2, and 5 becomes 6 in edition 1. A value
                ' that would pass the control's maximum wraps to 1 instead.
                If numPublishConfigRev.Value + Inc_conf_REV > numPublishConfigRev.Maximum And Inc_conf_REV > 0 Then
                    numPublishConfigRev.Value = 1
                Else
                    numPublishConfigRev.Value += Inc_conf_REV
                End If
            End If
        End If
        ' ####################################################################################
        ' Do not remove; the following code was inserted to warn of datasets that are too large

        Dim Dataset_size As Integer = 0 'The size of the selected dataset
        ' Check the Dataset size is within size limits and is otherwise valid
        ' Indicate an error if the size is > maximum_dataset_size
        If Calculate_dataset_size_for_GOOSE(CStr(cmbPublishDataset.SelectedItem), Dataset_size) > Maximum_dataset_size AndAlso Allow_GOOSE_Dataset_error_indication() Then
            ' The marker was cleared at the top of this handler, so it reflects only the current
            ' selection.
            Show_error_marker(m_GOOSE_Dataset_error, cmbPublishDataset,
                              cMCL_ErrorProvider.Error_type.Dataset_too_large)
        End If
        ' ####################################################################################
        currentDatasetName = cmbPublishDataset.Text ' Store the dataset name selected
        ' Runs even while change marking is blocked, so the comboboxes stay in step after
        ' programmatic loads.
        SomethingHasChanged(sender, e)  ' synchronise comboboxes
    End Sub

    Private Sub SomethingHasChanged_ControlObj(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles _
    cmbControl_ctlModel.TextChanged
        If Not m_BlockChangeMarker Then
            ' The control model picks the edit mode for the selected node before the change is
            ' synchronised.
            Configure_Control_edit_mode(tvPages.SelectedNode.Text)
            SomethingHasChanged(Sender, e)  ' synchronise comboboxes
        End If
    End Sub

    Private Sub SomethingHasChanged_ExtRef(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    cmbExtRefDataType.TextChanged, cmbExtRefDataType.SelectedIndexChanged, txtExtRefSrcPath.TextChanged, _
    cmbExtRefExpression.TextChanged, txtExtRefSrcCbName.TextChanged, numExtRefDataIndex.ValueChanged, _
    chkExtRef_AssignQuality.CheckStateChanged, chkExtRef_QualInvalid.CheckStateChanged, chkExtRef_QualSource.CheckStateChanged, _
    chkExtRef_QualTest.CheckStateChanged, chkExtRef_QualOpBlocked.CheckStateChanged
        If Not m_Init Then
            ' Calculate and update the quality flags
            Dim new_Q As New cQuality(txtExtRefQual_BitString.Text)
            'Determine the datatype is a complex data
            Dim External_datatype As MCLLib.enumGSEBaseType = Get_enum_value_from_description_attr(cmbExtRefDataType.Text, GetType(MCLLib.enumGSEBaseType))
            ' The instance is only used to call Is_complex_datatype.
            Dim MCL As New cMCL(String.Empty) 'Used as a method repository
            Dim IsComplexDatatype As Boolean = MCL.Is_complex_datatype(External_datatype)

            If External_datatype = MCLLib.enumGSEBaseType.Unknown OrElse
               (chkExtRef_AssignQuality.Checked AndAlso Not chkExtRef_AssignQuality.Enabled AndAlso In_Manual_edit_mode() AndAlso Not IsComplexDatatype) Then
                '==========================================================================================
                ' Restore the default settings on disabling and clearing the ExtRef quality settings for 
                ' no data type or for the simple non-manual data
                chkExtRef_AssignQuality.Checked = False
                ' Setting these controls raises their change events and re-enters this handler.
                ' WinForms raises them only when the value actually changes, so the nesting stops
                ' once every control holds its default.
                numExtRefQualObjIdx.Value = 1
                numExtRefQualElmIdx.Value = 1
                chkExtRef_QualInvalid.Checked = False
                chkExtRef_QualSource.Checked = False
                chkExtRef_QualTest.Checked = False
                chkExtRef_QualOpBlocked.Checked = False
                ' Set all detailed quality flags false
                new_Q.ResetAll()
            Else
                ' For complex data, initialise the controls associated with quality to autogenerate the 'Quality' tag in the MCL
                ' and derive the context from the ExtRef index
                If IsComplexDatatype Then
                    ' Complex data always carries quality. Its object index follows the data index
                    ' and its element index is fixed at 2.
                    chkExtRef_AssignQuality.Checked = True
                    numExtRefQualObjIdx.Value = numExtRefDataIndex.Value
                    numExtRefQualElmIdx.Value = 2
                End If

                ' Define quality
                new_Q.InvalidQuestionable = chkExtRef_QualInvalid.Checked ' Invalid/questionable
                new_Q.Source = chkExtRef_QualSource.Checked ' Source
                new_Q.Test = chkExtRef_QualTest.Checked ' Test
                new_Q.OperatorBlocked = chkExtRef_QualOpBlocked.Checked ' Operator blocked

                ' DEFINE MORE DETAILED QUALITY
                ' Determine whether the sender button is located on the popup which, if so,
                ' will be more detailed quality parameters
                ' Post modification; set all the more detailed bits if sender is from the popup
                If TypeOf CType(sender, Control).Parent Is Popup_ExtRef_Qual Then
                    ' Detailed flags are only read from the popup. For a main-screen sender, new_Q
                    ' was built from the current bitstring, so the detailed bits it already holds
                    ' are kept.
                    With CType(CType(sender, Control).Parent, Popup_ExtRef_Qual)
                        new_Q.Overflow = .chkOverflow.Checked ' Overflow
                        new_Q.OutOfRange = .chkOutOfRange.Checked ' Out of range
                        new_Q.BadReference = .chkBadRef.Checked ' Bad reference
                        new_Q.Oscillatory = .chkOscillatory.Checked ' Oscilatory
                        new_Q.Failure = .chkFailure.Checked ' Failure
                        new_Q.OldData = .chkOldData.Checked ' Old data
                        new_Q.Inconsistent = .chkInconsistent.Checked ' Incosistent
                        new_Q.Inaccurate = .chkInaccurate.Checked ' Inaccurate
                    End With
                End If

            End If
            ' The bitstring is rewritten on every pass. After the reset branch, every flag is
            ' cleared.
            txtExtRefQual_BitString.Text = new_Q.ToString ' Generate the bitstring for the new quality flags
            '==========================================================================================

            ' Save the source CB name to detect a change
            m_ExtRefGooseName = txtExtRefSrcCbName.Text
            'The associated MCL configuration may have to be changed so update that to with the new source
            Configure_ExtRef_edit_mode()
            ' Popup controls are not on the main form. The main-screen invalid checkbox is passed
            ' instead, so the resynchronisation works on a main-form control.
            If TypeOf CType(sender, Control).Parent Is Popup_ExtRef_Qual Then
                ' Sync this button with those on the main screen
                SomethingHasChanged(chkExtRef_QualInvalid, e)  ' synchronise comboboxes
            Else
                SomethingHasChanged(sender, e)  ' synchronise comboboxes
            End If
        End If
    End Sub

    Private Sub SomethingHasChanged_UnmappedExtRef(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    cmbGSEUnmapped_assignment.SelectedValueChanged, cmdGSEUnmapped_Assign.Click
        If sender Is cmbGSEUnmapped_assignment Then
            If Not m_Init Then
                If Not m_BlockChangeMarker Then
                    ' Flag the assignment button
                    cmdGSEUnmapped_Assign.Enabled = True
                End If
            End If

        ElseIf sender Is cmdGSEUnmapped_Assign Then
            ' The key is the LD text, a backslash, then the chosen item. SelectedItem must be set;
            ' the button is only enabled after a selection change.
            Dim UnMapped_extref As String = txtGSEUnmapped_LD.Text & "\" & cmbGSEUnmapped_assignment.SelectedItem.ToString
            ' Disabled before assigning so the same assignment cannot be repeated until a new item
            ' is chosen.
            cmdGSEUnmapped_Assign.Enabled = False

            ' Assign the unmapped item to a specified MCL tag in the tree node
            Assign_unmapped_ExternalBinding(tvPages.SelectedNode, UnMapped_extref, True)

            Flag_data_changed(sender)
        End If
    End Sub

    ''' <summary>
    ''' Despite its name, strTo is never used. This returns the text before the last occurrence of
    ''' strFrom, or the whole string when strFrom is absent. For example, "abcXdefXg" with "X" gives
    ''' "abcXdef".
    ''' </summary>
    Private Function ReplaceLastOccurrence(ByVal str As String, ByVal strFrom As String, ByVal strTo As String) As String
        Dim pos As Integer = str.LastIndexOf(strFrom)
        If pos < 0 Then
            Return str
        Else
            Return str.Substring(0, pos)
        End If
    End Function

    Private Sub SomethingHasChanged_Measurements(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    cmbMeas_Multiplier.SelectedIndexChanged
        Flag_data_changed(sender)
        ' The change is always flagged, but the range is only refreshed on user edits.
        If Not m_BlockChangeMarker Then Refresh_Measurement_range()
    End Sub
#End Region

#Region "Tooltip handlers"
    Private Sub TextControl_MouseEnter(sender As Object, e As EventArgs) Handles _
            txtSubstationID.MouseEnter, txtSubstationVersion.MouseEnter, txtIED_ICDTemplate.MouseEnter, txtIEDDescription.MouseEnter, txtIEDName.MouseEnter,
            txtIEDType.MouseEnter, txtIEDConfigRev.MouseEnter, txtControls_Dataset.MouseEnter, txtControls_SrcPath.MouseEnter, txtControls_GoID.MouseEnter,
            txtExtRefGoID.MouseEnter, txtExtRefSrcCbName.MouseEnter, txtExtRefDataset.MouseEnter, txtExtRefSrcPath.MouseEnter,
            txtPublishGoID.MouseEnter, txtSNTPAPName.MouseEnter, txtSNTPSubNetwork.MouseEnter, txtEthernetSubNetwork.MouseEnter, txtEthernetSubNetwork2.MouseEnter,
            txtAnIpGosID.MouseEnter, txtAnIpDSRef.MouseEnter, txtAnIpSrcPath.MouseEnter

        ' Every control wired here is a TextBox. Its full text becomes the tooltip so long values
        ' can be read.
        Show_a_tooltip(String.Empty, CType(sender, TextBox).Text, sender)
    End Sub

    Private Sub DatasetControl_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPublishDataset.MouseEnter
        ' Show the tooltip in real time if the mouse cursor is hovering on top of a combobox with a dataset

        Dim FCDA As String = String.Empty
        Dim FCDA_item_number As Integer = 0

        If TypeOf sender Is ComboBox Then
            If m_MCLDataScratchPad.Dataset.Are_configurable Then
                With CType(sender, ComboBox)
                    ' Determine whether the value is selected or if it is a subset of the current text
                    Dim Dataset_name_with_IED_Prefix As String = String.Empty
                    If .SelectedItem IsNot Nothing Then
                        Dataset_name_with_IED_Prefix = CStr(.SelectedItem)
                    ElseIf Not String.IsNullOrEmpty(.Text) Then
                        Dataset_name_with_IED_Prefix = CStr(.Text)
                    End If

                    ' Find the corresponding dataset list which should match the name selected
                    If String.IsNullOrEmpty(Dataset_name_with_IED_Prefix) = False Then
                        For Each Ds As cDataset In m_MCLDataScratchPad.Dataset.Definitions
                            ' Combobox entries carry the current IED name as a prefix, so they are
                            ' matched against the IED name box plus the dataset's MMS name.
                            If String.Equals(Dataset_name_with_IED_Prefix, txtIEDName.Text & Ds.Full_MMS_Dataset_name) Then
                                For Each item As String In Ds.FCDA_Elements
                                    ' Append each line in the tooltip to the current content with line separators
                                    FCDA &= vbTab & item & "        " & vbNewLine
                                    FCDA_item_number += 1
                                    ' At most 17 elements are listed, followed by "...".
                                    If FCDA_item_number > 16 Then
                                        FCDA &= vbTab & "..." & vbNewLine
                                        Exit For
                                    End If
                                Next

                                ' A matching dataset with no elements still shows a line saying
                                ' so.
                                If String.IsNullOrEmpty(FCDA) Then FCDA = vbTab & My.Resources.TOOLTIP_DATASET_HAS_NO_FCDA
                            End If
                        Next

                        ' Display the tooltip
                        Show_a_tooltip(Dataset_name_with_IED_Prefix, FCDA, sender)
                    End If
                End With
            End If
        End If
    End Sub

    Private Sub DatasetControl_MouseClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPublishDataset.Click
        ' A click removes the hover tooltip so it does not stay over the opened list.
        Clear_tooltip(sender)
    End Sub

    Private Sub Quality_Details_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblQualDetail.MouseEnter
        ' Create the quality determination string
        Dim extref_quality As New cQuality(txtExtRefQual_BitString.Text)
        ' Starts with a line break so the list sits below the title. Only flags that are set add a
        ' line.
        Dim More_detailed_quality As String = vbNewLine & _
           IIf(extref_quality.Overflow, "        - Overflow" & vbNewLine, "") & _
           IIf(extref_quality.OutOfRange, "        - Out of Range" & vbNewLine, "") & _
           IIf(extref_quality.BadReference, "        - Bad Reference" & vbNewLine, "") & _
           IIf(extref_quality.Oscillatory, "        - Oscillatory" & vbNewLine, "") & _
           IIf(extref_quality.Failure, "        - Failure" & vbNewLine, "") & _
           IIf(extref_quality.OldData, "        - Old Data" & vbNewLine, "") & _
           IIf(extref_quality.Inconsistent, "        - Inconsistent" & vbNewLine, "") & _
           IIf(extref_quality.Inaccurate, "        - Inaccurate" & vbNewLine, "")
        ' Show the quality in real time as a tooltip
        Show_a_tooltip("Configured Quality Detail:", More_detailed_quality, sender)
    End Sub

    Private Sub Deadband_MouseEnter(sender As Object, e As EventArgs)
        ' Any exception ends the handler silently, so hovering never raises an error. No tooltip
        ' is shown when it fails before the display call.
        Try
            ' Create the display for the dead band
            Dim min As Single = 0 : ReadWriteHelper.ReadNumberValue(numMeas_min, min)
            Dim Range As Single = 0 : ReadWriteHelper.ReadNumberValue(numMeas_max, Range)
            Dim Uncert As Single = 0 : ReadWriteHelper.ReadNumberValue(numMeas_Deadband, Uncert)

            Dim Multiplier_string As String = String.Empty

            ' A zero deadband is reported as instantaneous reporting for the selected node rather
            ' than as a value.
            If Uncert = 0 Then
                Show_a_tooltip(My.Resources.TITLE_DEADBAND, My.Resources.VALIDATION_MEAS_INSTANTANEOUS.Replace("%s", "    " & tvPages.SelectedNode.Text), numMeas_Deadband)
            Else
                Dim Range_units As Single = Range - min
                If Range_units > 0 Then
                    ' This equals Uncert × span / 100000. For example, min 0, max 200 and deadband
                    ' 500 give 500 / (100000 / 200) = 1. A span of zero or less shows no tooltip.
                    Dim Deadband_pu As Single = Uncert / (100000 / Range_units)
                    ' Define the multiplier, if applicable.
                    If cmbMeas_Multiplier.SelectedItem IsNot Nothing AndAlso Not cmbMeas_Multiplier.SelectedItem.ToString().Equals(My.Resources.VALUE_NOT_CONFIGURABLE) Then
                        ' The combobox Tag carries the enumeration. The ordinal of the displayed
                        ' text selects the tag string used as the unit.
                        Dim Multiplier_set As cConf_DA.cEnumValues = TryCast(cmbMeas_Multiplier.Tag, cConf_DA.cEnumValues)
                        Dim Multiplier_Index As Integer = Multiplier_set.GetOrdinal(cmbMeas_Multiplier.SelectedItem.ToString())
                        Multiplier_string = Multiplier_set.GetTag(Multiplier_Index)
                    End If

                    ' The resource text carries the %db, %abs and %unit placeholders filled here.
                    Dim Tooltip_str As String = My.Resources.TOOTLIP_DEADBAND _
                                               .Replace("%db", Uncert.ToString()) _
                                               .Replace("%abs", Deadband_pu.ToString()) _
                                               .Replace("%unit", Multiplier_string)

                    Show_a_tooltip(My.Resources.TITLE_DEADBAND, Tooltip_str, numMeas_Deadband)
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub AnyControl_MouseLeave(sender As Object, e As EventArgs) Handles _
    txtIEDName.MouseLeave, txtSubstationVersion.MouseLeave, txtSubstationID.MouseLeave, txtIED_ICDTemplate.MouseLeave, txtIEDDescription.MouseLeave,
            txtIEDType.MouseLeave, txtIEDConfigRev.MouseLeave, cmbPublishDataset.MouseLeave, txtControls_Dataset.MouseLeave, txtControls_SrcPath.MouseLeave, txtControls_GoID.MouseLeave,
            txtExtRefSrcCbName.MouseLeave, txtExtRefDataset.MouseLeave, txtExtRefSrcPath.MouseLeave, txtExtRefGoID.MouseLeave,
            txtPublishGoID.MouseLeave, txtSNTPAPName.MouseLeave, txtSNTPSubNetwork.MouseLeave, txtEthernetSubNetwork.MouseLeave, txtEthernetSubNetwork2.MouseLeave,
            txtAnIpGosID.MouseLeave, txtAnIpDSRef.MouseLeave, txtAnIpSrcPath.MouseLeave,
            agpExtRefQualDetail.MouseLeave, lblQualDetail.MouseLeave

        Clear_tooltip(sender)
    End Sub
#End Region

#Region "Validation event handlers"
    Private Sub ctlValidation_Entry_double_clicked(ByVal Category As String, ByVal Group As String, ByVal Description As String) Handles ctlValidation.Entry_double_clicked
        ' Entries of the INFORMATION category do not navigate.
        If Not Category.Equals("INFORMATION") Then

            Dim matching_node As TreeNode = Nothing
            Select Case Group
                Case My.Resources.SECTION_IED_DETAILS, My.Resources.SECTION_COMMS
                    matching_node = Find_Browser_treeview_Node(tvPages.Nodes, Group, False)
                Case My.Resources.SECTION_MEASUREMENTS
                    ' Measurements are located by the entry description rather than by group.
                    matching_node = Find_Browser_treeview_MeasNode(tvPages.Nodes, Description, True)
                Case My.Resources.SECTION_GOOSE_PUBLISHING
                    Dim GooseSectioNode As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, Group, True)
                    If GooseSectioNode IsNot Nothing Then
                        matching_node = Find_Browser_treeview_Node(GooseSectioNode.Nodes, Description, False, True)
                    Else
                        ' Might be addressed in another section if a SCL export/import has been conducted
                        GooseSectioNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_GOOSE_PUBLISHING_SB, True)
                        If GooseSectioNode IsNot Nothing Then
                            matching_node = Find_Browser_treeview_Node(GooseSectioNode.Nodes, Description, False, True)
                            If matching_node Is Nothing Then
                                ' Tried only when the first alternate section exists but holds no
                                ' match.
                                GooseSectioNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_GOOSE_PUBLISHING_PB, True)
                                If GooseSectioNode IsNot Nothing Then
                                    matching_node = Find_Browser_treeview_Node(GooseSectioNode.Nodes, Description, False, True)
                                End If
                            End If
                        End If
                    End If
                Case Else
                    Dim BrowserGroup As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, Group, True)
                    If BrowserGroup IsNot Nothing Then
                        matching_node = Find_Browser_treeview_Node(BrowserGroup.Nodes, Description, False, True)
                    End If
            End Select

            ' If a matching node has been found, bring it into view and select it
            If matching_node IsNot Nothing Then
                matching_node.EnsureVisible()
                tvPages.SelectedNode = matching_node
            End If
        End If
    End Sub

    Private Sub ctlValidation_Validation_required() Handles ctlValidation.Validation_required
        ' The manager is updated first so validation sees the current screen edits.
        UpdateMCL_Manager()
        ctlValidation.Validate_MCL(m_IED, m_MCLDataScratchPad, m_Source_SCL_filename)
        ' Set only after validation has run.
        m_CusValidated = True
    End Sub
#End Region

#Region "IED name update"
    Private Sub txtIEDName_Enter(sender As Object, e As System.EventArgs) _
        Handles txtIEDName.Enter
        ' Save the last IED name should a duplication have been detected
        m_LastIEDName = txtIEDName.Text
    End Sub

    Private Sub txtIEDName_Leave(sender As Object, e As System.EventArgs) _
        Handles txtIEDName.Leave
        ' To enable the creation of new MCLs, the IED name cannot be blanked for editions other than first
        If Not m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1 AndAlso String.IsNullOrEmpty(txtIEDName.Text) Then
            ' Blanking the name in editions after the first restores the name held on entry.
            txtIEDName.Text = m_LastIEDName
        End If

        ' Propagation runs on every change, including to an empty name in edition 1.
        If Not String.Equals(m_LastIEDName, txtIEDName.Text) Then
            ' Replace instances of the earlier IED name anywhere in the tree node
            Refresh_Browser_treeview_IED_name(tvPages.Nodes, m_LastIEDName, txtIEDName.Text)
            ' Holds the old IED name in all Dataset edit fields
            UpdateScratchPad_GOOSEPublishing_GoID_IED_name_change(m_LastIEDName, txtIEDName.Text)
            ' Change in IED names edition 2 buffered and non-buffered
            UpdateScratchPad_RCB_RptID_IED_name_change(m_LastIEDName, txtIEDName.Text)
            ' The rename is applied to the tree, GoIDs, report IDs and control block dataset
            ' choices, so every reference follows the new prefix.
            Refresh_ControlBlock_IED_Dataset_selection(m_LastIEDName, txtIEDName.Text)
        End If
    End Sub
#End Region

#Region "Dataset name update"
    Private Sub txtDatSet_Name_Enter(sender As Object, e As System.EventArgs) _
        Handles txtDatSet_Name.Enter
        ' Save the last dataset name should a duplication have been detected
        m_LastDatSetName = txtDatSet_Name.Text
    End Sub


    ' For P40 devices other than edition 1, the pre-configured "HighPerformGOOSE" GOOSE control block source dataset cannot be renamed to or deleted
    Private Sub txtDatSet_Name_Leave(sender As Object, e As System.EventArgs) _
      Handles txtDatSet_Name.Leave
        ' An empty name is restored to the name held on entry before any checks run.
        If String.IsNullOrEmpty(txtDatSet_Name.Text) Then txtDatSet_Name.Text = m_LastDatSetName

        If Not txtDatSet_Name.Text.Equals(m_LastDatSetName) Then
            ' A dataset cannot be renamed to the name of the pre-configured dataset "HighPerformGOOSE"
            If Not m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1 AndAlso
                    m_IsP40 AndAlso txtDatSet_Name.Text.ToUpper().Equals("HighPerformGOOSE".ToUpper()) Then
                cApplicationMessageBox.Show(My.Resources.ERROR_DATASET_NAME_TO_HPG, MessageBoxButtons.OK, MessageBoxIcon.Error)
                txtDatSet_Name.Text = m_LastDatSetName
                txtDatSet_Name.Select()
            Else
                ' Check that the dataset name does not already exist
                If CheckScratchPad_Dataset_Name_exists(tvPages.SelectedNode.Text, txtDatSet_Name.Text) Then
                    ' The LN shown is the node text before its last backslash. The node text is
                    ' the LN path followed by the dataset name.
                    cApplicationMessageBox.Show(Replace(Replace(My.Resources.ERROR_DATASET_ALREADY_EXISTS_IN_LN,
                                                               "%DS%", txtDatSet_Name.Text),
                                                    "%LN%", tvPages.SelectedNode.Text.Substring(0, tvPages.SelectedNode.Text.LastIndexOf("\"))),
                                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtDatSet_Name.Text = m_LastDatSetName
                Else
                    ' Saves the current dataset edits prior to renaming
                    Update_MCL_Component_data(tvPages.SelectedNode)

                    '================================================================================================
                    'Update the configuration revision
                    Dim DatSetName As String = (m_IED.IEDName & tvPages.SelectedNode.Text.Substring(0, tvPages.SelectedNode.Text.LastIndexOf("\")) &
                                                "$" & m_LastDatSetName).Replace("\", "/")
                    Dim NewDatSetName As String = (m_IED.IEDName & tvPages.SelectedNode.Text.Substring(0, tvPages.SelectedNode.Text.LastIndexOf("\")) &
                                                "$" & txtDatSet_Name.Text).Replace("\", "/")

                    '================================================================================================
                    ' Renaming text on the node
                    tvPages.SelectedNode.Text = ReplaceLastName(tvPages.SelectedNode.Text, m_LastDatSetName, txtDatSet_Name.Text)
                    cglDataset.Title = ReplaceLastName(cglDataset.Title, m_LastDatSetName, txtDatSet_Name.Text)

                    ' Finds any publishing control block associated with this dataset and updates their fields
                    Refresh_ControlBlock_Dataset_selection(DatSetName, NewDatSetName)

                    ' Runs after the control block references have been moved to the new name, so
                    ' the revision is recorded against the new reference.
                    UpdateScratchPad_Dataset_ConfRev(NewDatSetName, False)
                End If
            End If
        End If
    End Sub

    ' Replaces only the last occurrence of strFrom in str with strTo
    Private Function ReplaceLastName(ByVal str As String, ByVal strFrom As String, ByVal strTo As String) As String
        Dim pos As Integer = str.LastIndexOf(strFrom)
        If pos < 0 Then Return str
        Return str.Substring(0, pos) & strTo & str.Substring(pos + strFrom.Length)
    End Function

    Private Sub txtDatSet_Name_KeyPress(sender As Object, e As System.EventArgs) _
       Handles txtDatSet_Name.TextChanged
        If m_BlockChangeMarker Then Exit Sub
        ' Named for key presses but runs on every text change. The marker stays while the text is
        ' invalid and is disposed once it passes.
        If Not IsAlphaNumeric(txtDatSet_Name.Text, True) Then
            Show_error_marker(m_Dataset_name_error, txtDatSet_Name, cMCL_ErrorProvider.Error_type.Dataset_name_invalid)
        Else
            If m_Dataset_name_error IsNot Nothing Then m_Dataset_name_error.Dispose()
        End If
    End Sub
#End Region

#Region "Dataset location"
    ' Moves the selected dataset to another logical node location
    Private Sub DatSetLocation_Button_Click(sender As Object, e As EventArgs) Handles DatSetLocation_Button.Click
        Dim Popup As Popup_Datset_Location = Nothing

        ' With an associated ICD file, locations come from that file; otherwise they come from the
        ' scratchpad.
        If Not String.IsNullOrEmpty(m_Associated_ICD_file) Then
            ' Generate the SCL source data (ICD) based popup to find the current dataset location
            Popup = New Popup_Datset_Location(m_IED, m_Associated_ICD_file)
        Else
            ' Generate the scratchpad based popup to find the current dataset location
            Popup = New Popup_Datset_Location(m_IED, m_MCLDataScratchPad)
        End If

        If Popup IsNot Nothing Then
            ' When pre-processing fails for the current location, no popup is shown and nothing
            ' moves.
            If Nothing IsNot Popup AndAlso Popup.PerformPreProcessing(txtDatset_Location.Text, True) Then
                Dim gp As gPopup.gPopup
                gp = New gPopup.gPopup(Popup, sender)
                gp.AnimationSpeed = 0
                gp.UseFading = True
                gp.ShowShadow = True
                gp.HorizontalPlacement = gPopup.gPopup.enumPlacement.Bottom
                gp.ShowDialog()

                ' Change dataset location
                If Not Popup.Cancelled AndAlso Not Popup.Dataset_Location.Equals(txtDatset_Location.Text) Then
                    ' Check that the dataset name does not already exist
                    If CheckScratchPad_Dataset_Name_exists(Popup.Dataset_Location & "\" & txtDatSet_Name.Text, txtDatSet_Name.Text) Then
                        cApplicationMessageBox.Show(My.Resources.ERROR_DATASET_ALREADY_EXISTS_IN_LN.Replace("%DS%", txtDatSet_Name.Text) _
                                                                                                  .Replace("%LN%", Popup.Dataset_Location),
                                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        ' Updates the current dataset edits prior to move
                        Dim oldLocation As String = txtDatset_Location.Text
                        ' The location box is updated before saving so the saved dataset takes the
                        ' new location.
                        txtDatset_Location.Text = Popup.Dataset_Location
                        Dim newLocation As String = txtDatset_Location.Text
                        Update_MCL_Component_data(tvPages.SelectedNode)

                        '================================================================================================
                        ' Relocate the dataset node text
                        tvPages.SelectedNode.Text = tvPages.SelectedNode.Text.Replace(oldLocation, newLocation)
                        cglDataset.Title = cglDataset.Title.Replace(oldLocation, newLocation)
                        ' Removes branches at the same level that are now empty
                        Dim DatasetNode As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_DATASETS, True)

                        If DatasetNode IsNot Nothing Then
                            Dim DataSet As TreeNode = tvPages.SelectedNode
                            With DataSet
                                ' Removing the dataset may leave its LN branch empty. That branch
                                ' is removed too so no bare LN remains.
                                Dim LN As TreeNode = .Parent
                                .Remove()
                                If LN.Nodes.Count = 0 Then LN.Remove()

                                ' Create the new dataset location in the browser
                                LN = Initialise_LogicalNode_entry(DatasetNode, Popup.Dataset_Location, gmpDataset_Summary)
                                ' Move the dataset node to the new location
                                LN.Nodes.Add(DataSet)
                                DataSet.EnsureVisible()
                                ' Removing the node cleared the selection. Reselecting the same
                                ' node object keeps its tag and children.
                                tvPages.SelectedNode = DataSet
                            End With
                        End If
                    End If
                End If
            End If
        End If
    End Sub
#End Region

    Private Sub lvDatSet_FCDA_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles lvDatSet_FCDA.KeyDown
        If In_Manual_edit_mode() AndAlso lvDatSet_FCDA.SelectedItems.Count > 0 Then
            ' Delete acts only in manual edit mode with a selection, and reuses the menu command.
            If e.KeyCode = Keys.Delete Then Dataset_DeleteFCDA_MenuItem.PerformClick()
        End If
    End Sub

    ' In the datasets screen the column width follows the width of the list view
    Private Sub lvDatSet_FCDA_SizeChanged(sender As Object, e As System.EventArgs) Handles lvDatSet_FCDA.SizeChanged
        ' Allow 30 pixels for the scroll bar
        colFCDA_Name.Width = IIf(lvDatSet_FCDA.Width < Maximum_dataset_size, Maximum_dataset_size, lvDatSet_FCDA.Width - 30)
    End Sub

#Region "Dataset controls"
    Private Sub DeleteDataset_Button_Click(sender As Object, e As EventArgs) Handles DeleteDataset_Button.Click
        Dim DeletedDatasetName As String = String.Empty
        If lvDatasetSummary.SelectedItems.Count > 0 Then
            ' Obtain the full MMS dataset name from the node tag field
            DeletedDatasetName = (lvDatasetSummary.SelectedItems(0).Tag).ToString
        End If
        ' The screen is reloaded and the change flagged only when the deletion reports success.
        If Not String.IsNullOrEmpty(DeletedDatasetName) AndAlso Delete_dataset(DeletedDatasetName, False) Then
            Read_MCL_Component_data(tvPages.SelectedNode)
            Flag_data_changed(sender)
        End If
    End Sub

    Private Sub DeleteAllDatasets_Button_Click(sender As Object, e As EventArgs) Handles DeleteAllDatasets_Button.Click
        Dim DatasetNode As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_DATASETS, True)
        If DatasetNode IsNot Nothing Then
            ' For P40 devices other than edition 1, the preconfigured GOOSE dataset remains
            If Not m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1 AndAlso m_IsP40 AndAlso DatasetNode.Nodes.Count = 1 AndAlso
               DatasetNode.Nodes(0).Nodes.Count = 1 Then
                ' Only one LD
                Dim Single_dataset As cDataset = GetDataSet(DatasetNode.Nodes(0).Nodes(0).Text)
                If Not Single_dataset Is Nothing AndAlso Single_dataset.Name.ToUpper() = "HighPerformGOOSE".ToUpper() Then
                    ' Prevent deletion of a singular pre-conf dataset HighPerformGOOSE
                    Dim Err As String = My.Resources.ERROR_PRE_CONF_GOOSE_DATASET_DEL
                    cApplicationMessageBox.Show(Err, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            End If

            If cApplicationMessageBox.Show(My.Resources.MSGBOX_DELETE_DATASETS, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Dim Row As Integer
                Dim Column As Integer
                ' Remove all datasets (sets of addresses and their associated FCDA) in the MCL definition
                For Row = DatasetNode.Nodes.Count - 1 To 0 Step -1
                    For Column = DatasetNode.Nodes(Row).Nodes.Count - 1 To 0 Step -1
                        Dim Current_dataset As cDataset = GetDataSet(DatasetNode.Nodes(Row).Nodes(Column).Text)
                        ' The pre-configured dataset is skipped, so a confirmed delete-all still
                        ' leaves it in place.
                        If Not m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1 AndAlso m_IsP40 AndAlso Current_dataset.Name.ToUpper() = "HighPerformGOOSE".ToUpper() Then
                            ' do not remove the preconfigured dataset for P40 devices
                        Else
                            Delete_dataset(DatasetNode.Nodes(Row).Nodes(Column).Text, True)
                        End If
                    Next
                Next
                Read_MCL_Component_data(tvPages.SelectedNode)
                Flag_data_changed(sender)
            End If
        End If
    End Sub
#End Region


#Region "Support to prevent any key disabling"
    Private Sub Handle_Dataset_key_press_Suppression(sender As Object, e As KeyEventArgs) _
      Handles cmbPublishDataset.KeyDown
        Dim Dataset_combobox As ComboBox = CType(sender, Control)
        ' Only allow the left and right arrow keys when a combobox is shown
        ' Any other key sequence suppress key entries to avoid any key disabling the combobox
        ' Note that if the first key to be depressed disables the combobox, subsequent key entries
        ' are trapped without requiring this code however the first key entry is messed up without it
        If e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right Then
            ' These keys are allowed
        ElseIf e.KeyCode = Keys.Delete Then
            ' Delete is kept only when the whole text is highlighted. Left and Right pass through,
            ' and every other key is suppressed.
            If Not String.Equals(Dataset_combobox.SelectedText, Dataset_combobox.Text) Then
                ' Only allow the text highlighted and selected to be deleted
                e.SuppressKeyPress = True
            End If
        Else
            ' Any other key sequence suppress key entries to avoid any key disabling the combobox
            e.SuppressKeyPress = True
        End If
    End Sub
#End Region

End Class
