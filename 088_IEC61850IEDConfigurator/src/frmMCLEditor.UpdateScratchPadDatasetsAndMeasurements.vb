Imports System.ComponentModel

Imports DifferenceLib
Imports gPanelManager
Imports gCollapsableGroupBox
Imports gWatermarkTextBox
Imports BlueActivity.Controls
Imports MyControlLib
Imports FPNLib
Imports MCLLib
Imports MCLLib.cMCLData
Imports MCLLib.cSignal
Imports MCLLib.cFile_IED_Interface
Imports MCLLib.cFile_IED_Interface.cIED_Details
Imports SCLLib
Imports SCLLib.cSCL
Imports CIDLib
Imports IEDCommon
Imports SCDLib
Imports SCDLib.enumTBackForeColor

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

    Private Sub UpdateExtBndQualDetails(ByRef ExtRef As MCLLib.cSignal, ByRef FncUpdateQualAttr As DUpdateQualAttr)
        If (chkExtRef_AssignQuality.Checked = True) Then
            ExtRef.QualObjectFlag = True
            ' When the quality panel is visible, quality is taken from the q attribute of the same
            ' data object. Otherwise the user-entered object index is used, and the delegate sets
            ' the attribute index.
            If agpExtRefQual.Visible = True Then
                ExtRef.QualObjectIndex = ExtRef.DataObjectIndex
                ExtRef.QualAttributeIndex = 2
            Else
                ReadWriteHelper.ReadNumberValue(numExtRefQualObjIdx, ExtRef.QualObjectIndex)

                FncUpdateQualAttr(ExtRef.QualAttributeIndex)
            End If
            Dim CtlQuality As New cQuality(txtExtRefQual_BitString.Text)
            ExtRef.Quality_mask = CtlQuality.ToPackedValue
        Else
            ExtRef.QualObjectFlag = False
            ExtRef.QualObjectIndex = 0
            ExtRef.QualAttributeIndex = 0
            ExtRef.Quality_mask = 0
        End If
    End Sub
#Region "Update MCL Data Scratch pad values - START"
    Private Sub UpdateScratchPad_AnalogGOOSE(ByVal ObjRef As String)
        'Analog inputs = GOOSE subscription
        'Has to find an object
        If (m_MCLDataScratchPad.ExternalBinding.Mapped_signals.Length > 0) Then
            Dim FoundExtRef As cSignal = Nothing
            ' Exit For leaves FoundExtRef on the first signal whose DestPath equals ObjRef, and
            ' the With block below writes to that signal. The Length guard matters because with no
            ' signals the variable stays Nothing.
            For Each FoundExtRef In m_MCLDataScratchPad.ExternalBinding.Mapped_signals
                If (String.Equals(FoundExtRef.DestPath, ObjRef) = True) Then
                    Exit For
                End If
            Next
            With FoundExtRef
                .SrcPath = txtAnIpSrcPath.Text
                .MACAddress = macAnIpMACAddr.Text

                ReadWriteHelper.ReadNumberValue(numAnIpAppID, .AppID)
                .GoID = txtAnIpGosID.Text
                ' GoName comes from m_ExtRefGooseName and not from a control on this page.
                .GoName = m_ExtRefGooseName

                .DataSet = txtAnIpDSRef.Text

                ReadWriteHelper.ReadNumberValue(numAnIpConfRev, .ConfRev)

                ReadWriteHelper.ReadNumberValue(numAnIpDataIdx, .DataObjectIndex)

                'No need to retrieve the .DataType as that is defined by other means like the description

                .Multiplier = m_MultiplierEnum.GetTag(cmbAnIpMultiplier.Text)
                .SIUnit = m_SIUnitEnum.GetTag(cmbAnIpSIUnit.Text)

                ReadWriteHelper.ReadNumberValue(numAnIpElmIdx, .DataAttributeIndex)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Copies the addressing and quality indexes from CopyFrom. QualObjectFlag, Quality_mask,
    ''' Multiplier and SIUnit keep the target's own values.
    ''' </summary>
    Private Sub UpdateScratchPad_ExternalBinding_Copy(ByVal ObjRef As String, ByVal CopyFrom As cSignal)
        'Analog inputs = GOOSE subscription
        'Has to find an object
        Dim FoundExtRef As cSignal = Nothing
        For Each FoundExtRef In m_MCLDataScratchPad.ExternalBinding.Mapped_signals
            If (String.Equals(FoundExtRef.DestPath, ObjRef) = True) Then
                Exit For
            End If
        Next
        With FoundExtRef
            .AppID = CopyFrom.AppID
            .ConfRev = CopyFrom.ConfRev
            .DataAttributeIndex = CopyFrom.DataAttributeIndex
            .DataObjectIndex = CopyFrom.DataObjectIndex
            .DataSet = CopyFrom.DataSet
            .DataType = CopyFrom.DataType
            .GoID = CopyFrom.GoID
            .GoName = CopyFrom.GoName
            .MACAddress = CopyFrom.MACAddress
            .SrcPath = CopyFrom.SrcPath
            .QualAttributeIndex = CopyFrom.QualAttributeIndex
            .QualObjectIndex = CopyFrom.QualObjectIndex
        End With
    End Sub
#Region "Dataset definitions"

    Private Sub UpdateScratchPad_Dataset(ByVal Dataset_ref As String)
        'Datasets
        'Find the appropriate Dataset
        Dim FoundDataset As cDataset = Nothing
        For Each FoundDataset In m_MCLDataScratchPad.Dataset.Definitions
            If (FoundDataset.SCL_Name.Equals(Dataset_ref) = True) Then
                Exit For
            End If
        Next
        ' The location is split on either slash, and the first two parts are used, so "LD1/LLN0"
        ' gives LD_inst "LD1" and LN_inst "LLN0". Text with no separator has no second part and
        ' gives an empty LN_inst.
        Dim Location() As String = txtDatset_Location.Text.Split(New Char() {"/"c, "\"c})
        With FoundDataset
            .Name = txtDatSet_Name.Text
            .LD_inst = Location(0)
            .LN_inst = If(Location.Length > 1, Location(1), String.Empty)
            ' With an empty list view the upper bound is -1, which gives an empty array. Preserved
            ' entries are overwritten by the loop below, so the list view order becomes the FCDA
            ' order.
            ReDim Preserve .FCDA_Elements(lvDatSet_FCDA.Items.Count - 1)
            Dim i As Integer = 0
            For Each lvFCDA As ListViewItem In lvDatSet_FCDA.Items
                .FCDA_Elements(i) = lvFCDA.Text
                i += 1
            Next
        End With
    End Sub

    Private Sub UpdateScratchPad_Dataset_ConfRev(ByVal Dataset_name As String, ByVal Optional Force_update As Boolean = False)
        Dim Continue_processing As Boolean = CheckScratchPad_Dataset_assigned_to_ControlBlock(Dataset_name)
        If (Continue_processing = True) Then
            ' chkstate only leaves Indeterminate when the dialog reports the do-not-show-again
            ' box. Without the dialog the settings below are not saved.
            Dim chkstate As Windows.Forms.CheckState = CheckState.Indeterminate
            ' The stored preference is the answer when no dialog is shown. Force_update always
            ' overrides it with Yes.
            Dim dlgRetVal As DialogResult = IIf(My.Settings.MCLEditor_Always_increment_dataset_confrev = True, DialogResult.Yes, DialogResult.No)
            If (Force_update = True) Then
                dlgRetVal = DialogResult.Yes
            Else
                If (My.Settings.MCLEditor_Ask_for_dataset_confrev_change = True) Then
                    dlgRetVal = cApplicationMessageBox.Show(My.Resources.WARNING_DATASET_ASSIGNED_TO_CONTROL_BLOCK, MessageBoxButtons.YesNo,
                                                            MessageBoxIcon.Question, My.Resources.MSGBOX_DO_NOT_SHOW_AGAIN,
                                                            CheckState.Unchecked, chkstate)
                End If
            End If

            'This could result in modification of ConfRev for RCB as well as for GOOSE PublishingConfRev
            'Modify the conf revision for the Control blocks
            If (dlgRetVal = DialogResult.Yes) Then
                UpdateScratchPad_RCB_ConfRev(Dataset_name)

                'Modify the conf revision for GOOSE publishing
                UpdateScratchPad_GOOSEPublishing_ConfRev(Dataset_name)

                'Flag as changed
                Flag_data_changed(Me.txtDatSet_Name)
            End If
            ' Ticking do-not-show-again stops future prompts and stores this answer as the default
            ' for later calls.
            If (chkstate = CheckState.Checked) Then
                My.Settings.MCLEditor_Ask_for_dataset_confrev_change = False
                My.Settings.MCLEditor_Always_increment_dataset_confrev = IIf(dlgRetVal = DialogResult.Yes, True, False)
                My.Settings.Save()
            End If
        End If

    End Sub
#End Region

    Private Sub UpdateScratchPad_Controls_cfg(ByVal ObjRef As String)
        'Control_objects
        'Has to find an object
        If (m_MCLDataScratchPad.Control_objects.Definitions.Length > 0) Then
            Dim FoundControl As cControl_object = Nothing
            For Each FoundControl In m_MCLDataScratchPad.Control_objects.Definitions
                If (String.Equals(FoundControl.SCL_Name, ObjRef) = True) Then
                    Exit For
                End If
            Next
            With FoundControl
                If (.ctlModel.Is_configurable = True) Then
                    ' With an associated enum the combo shows descriptions, which are mapped to
                    ' ordinals. Otherwise the text must be an integer, or CInt throws.
                    If Not String.IsNullOrEmpty(.ctlModel.Associated_enum) Then
                        .ctlModel.Value = .ctlModel.Enum_definition.GetOrdinal(Me.cmbControl_ctlModel.Text)
                    Else
                        .ctlModel.Value = CInt(Me.cmbControl_ctlModel.Text)
                    End If
                End If

                If (.sboTimeout.Is_configurable = True) Then
                    ReadWriteHelper.ReadNumberValue(numControl_sboTimeout, .sboTimeout.Value)
                End If
            End With
        End If
    End Sub

    Private Sub UpdateScratchPad_Controls_OrdRun(ByVal ObjRef As String)
        'Operation
        'Has to find an object
        If (m_MCLDataScratchPad.ExternalBinding.Mapped_signals.Length > 0) Then
            Dim FoundExtRef As cSignal = Nothing
            For Each FoundExtRef In m_MCLDataScratchPad.ExternalBinding.Mapped_signals
                If (String.Equals(FoundExtRef.DestPath, ObjRef) = True) Then
                    Exit For
                End If
            Next
            With FoundExtRef
                .SrcPath = txtControls_SrcPath.Text

                ReadWriteHelper.ReadNumberValue(numControls_AppID, .AppID)
                .GoID = txtControls_GoID.Text
                .GoName = m_ExtRefGooseName

                .DataSet = txtControls_Dataset.Text

                ReadWriteHelper.ReadNumberValue(numControls_ConfigRev, .ConfRev)

                ReadWriteHelper.ReadNumberValue(numControls_DataIndex, .DataObjectIndex)

                .MACAddress = maControlMACAddress.Text

                ' The enum type is taken from the current DefaultValue, so .DefaultValue must
                ' already hold a value of that enum type.
                .DefaultValue = Get_enum_value_from_description_attr(cmbControlOrdRun_Def_value.Text, .DefaultValue.GetType)
                ' These three fields are fixed for this kind of subscription, whatever the form
                ' shows.
                .DataType = MCLLib.enumGSEBaseType.UInt32
                .TargetValue = 1
                .Expression = MCLLib.enumExpression.PASSTHROUGH
                ' In edition 1 the element index is not read, and DataAttributeIndex keeps
                ' its previous value.
                If (m_MCLDataScratchPad.IEC_Ed <> SCLLib.IEC_Edition.Edition_1) Then
                    ReadWriteHelper.ReadNumberValue(Me.numCtrlElmIndex, .DataAttributeIndex)
                End If

            End With
        End If
    End Sub

    Private Sub UpdateScratchPad_ConfDA(ByVal ConfDA_ref As String)
        'ConfDAs
        'Find the appropriate ConfDA
        Dim FoundConfDA As cConf_DA = Nothing
        For Each FoundConfDA In m_MCLDataScratchPad.Configurable_DA.Definitions
            If (FoundConfDA.SCL_Name.Equals(ConfDA_ref) = True) Then
                Exit For
            End If
        Next
        With FoundConfDA
            Try
                Dim ChildrenCtls As Windows.Forms.Control.ControlCollection = gtlpConfDA.Controls
                ' IndexOfKey returns -1 when no control carries CONFDA_CTL_KEY, and the indexer
                ' then throws. The empty Catch swallows that and any conversion error, so .Value
                ' keeps its previous content.
                Dim ConfDAValueCtl As Windows.Forms.Control = ChildrenCtls(ChildrenCtls.IndexOfKey(CONFDA_CTL_KEY))
                If TypeOf ConfDAValueCtl Is CheckBox Then
                    .Value = CType(ConfDAValueCtl, CheckBox).Checked
                ElseIf TypeOf ConfDAValueCtl Is NumericUpDown Then
                    ' The decimal is converted to the type already boxed in .Value, so the stored
                    ' type never changes. Any type not listed here is left untouched.
                    If TypeOf .Value Is Int32 Then
                        .Value = Convert.ToInt32(CType(ConfDAValueCtl, NumericUpDown).Value)
                    ElseIf TypeOf .Value Is UInt32 Then
                        .Value = Convert.ToUInt32(CType(ConfDAValueCtl, NumericUpDown).Value)
                    ElseIf TypeOf .Value Is Double Then
                        .Value = Convert.ToDouble(CType(ConfDAValueCtl, NumericUpDown).Value)
                    ElseIf TypeOf .Value Is Single Then
                        .Value = Convert.ToSingle(CType(ConfDAValueCtl, NumericUpDown).Value)
                    ElseIf TypeOf .Value Is Int64 Then
                        .Value = Convert.ToInt64(CType(ConfDAValueCtl, NumericUpDown).Value)
                    End If
                ElseIf TypeOf ConfDAValueCtl Is ComboBox Then
                    ' Items are expected to start with a number before the first "-". For example,
                    ' "3-Text" stores 3.
                    Dim mytext As String() = CType(ConfDAValueCtl, ComboBox).SelectedItem.ToString().Split(CChar("-"))
                    .Value = Convert.ToInt32(mytext(0))
                ElseIf TypeOf ConfDAValueCtl Is TextBox Then
                    .Value = CType(ConfDAValueCtl, TextBox).Text
                Else
                    Debug.Print("Other control found: " & ConfDAValueCtl.GetType().Name)
                End If
            Catch
            End Try

        End With
    End Sub

    Private Sub UpdateScratchPad_MeasDA(ByVal MeasDA_ref As String)
        'Find the appropriate MeasDA
        Dim FoundMeasObj As cMeas_object = Nothing
        For Each FoundMeasObj In m_MCLDataScratchPad.Measurements.Definitions
            If (FoundMeasObj.SCL_Name.Equals(MeasDA_ref) = True) Then
                Exit For
            End If
        Next


        With FoundMeasObj
            ' A hidden deadband control is not read, so the stored deadband is kept.
            If (.Deadband.Is_configurable = True AndAlso Me.numMeas_Deadband.Visible = True) Then
                ReadWriteHelper.ReadNumberValue(numMeas_Deadband, .Deadband.Value, , True)
            End If

            If (.Range_min.Is_configurable = True) Then
                ReadWriteHelper.ReadNumberValue(numMeas_min, .Range_min.Value, , True)
            End If

            If (.Range_max.Is_configurable = True) Then
                ReadWriteHelper.ReadNumberValue(numMeas_max, .Range_max.Value, , True)
            End If

            If (.Multiplier.Is_configurable = True) Then
                Dim NewUInt32Val As UInt32
                Dim TempVal As Integer = 0
                ' When the combo Tag holds an enum table, the ordinal comes from the item
                ' description. Otherwise the number before the first "-" is used. A failed parse
                ' is swallowed, and the stored multiplier is kept.
                If (cmbMeas_Multiplier.Tag IsNot Nothing) Then
                    Dim TempEnum As cConf_DA.cEnumValues = TryCast(cmbMeas_Multiplier.Tag, cConf_DA.cEnumValues)
                    TempVal = TempEnum.GetOrdinal(cmbMeas_Multiplier.SelectedItem.ToString)
                Else
                    Try
                        NewUInt32Val = Convert.ToUInt32(cmbMeas_Multiplier.SelectedItem.ToString.Split(CChar("-"))(0))
                        TempVal = NewUInt32Val
                    Catch
                        Exit Sub
                    End Try
                End If

                .Multiplier.Value = TempVal
            End If
        End With
    End Sub
    ''' <summary>
    ''' Only Int32 and UInt32 deadbands are written, and other types keep their value. A negative
    ''' NewValue makes the UInt32 conversion throw OverflowException.
    ''' </summary>
    Private Sub UpdateScratchPad_MeasDA_DeadbandGroup(ByVal Grouping As TreeNode, ByVal NewValue As Int32)
        For Each MeasDA As cMeas_object In m_MCLDataScratchPad.Measurements.Definitions
            Dim FoundNode As TreeNode = Find_Browser_treeview_MeasNode(Grouping.Nodes, MeasDA.SCL_Name, False)
            If (FoundNode IsNot Nothing) Then
                If (TypeOf MeasDA.Deadband.Value Is Int32) Then
                    MeasDA.Deadband.Value = NewValue
                ElseIf (TypeOf MeasDA.Deadband.Value Is UInt32) Then
                    MeasDA.Deadband.Value = CType(NewValue, UInt32)
                End If
            End If
        Next
    End Sub
    Private Sub UpdateScratchPad_MeasDA_RangeGroup(ByVal Grouping As TreeNode, ByVal NewMin As Decimal, ByVal NewMax As Decimal, ByVal NewMultiplier As Int32)
        ' Setting Minimum and Maximum before Value stops NumericUpDown from rejecting out-of-range
        ' values. The temporary control lets group values go through the same ReadNumberValue
        ' conversion as the single-item editor.
        Dim NumUpDown As New NumericUpDown
        NumUpDown.Minimum = [Decimal].MinValue
        NumUpDown.Maximum = [Decimal].MaxValue

        Dim lstNonModifiedDA As New List(Of String)
        Dim MIN_STRING As String = " (min)"
        Dim MAX_STRING As String = " (max)"
        Dim MULTIPLIER_STRING As String = " (multiplier)"
        ' Only measurements whose node lies under Grouping are changed. Each non-configurable part
        ' is collected so it can be reported once after the loop.
        For Each MeasDA As cMeas_object In m_MCLDataScratchPad.Measurements.Definitions
            Dim FoundNode As TreeNode = Find_Browser_treeview_MeasNode(Grouping.Nodes, MeasDA.SCL_Name, False)
            If (FoundNode IsNot Nothing) Then
                If (MeasDA.Range_min.Is_configurable = True) Then
                    NumUpDown.Value = NewMin
                    ReadWriteHelper.ReadNumberValue(NumUpDown, MeasDA.Range_min.Value, , True)
                Else
                    lstNonModifiedDA.Add(MeasDA.SCL_Name & MIN_STRING)
                End If

                If (MeasDA.Range_max.Is_configurable = True) Then
                    NumUpDown.Value = NewMax
                    ReadWriteHelper.ReadNumberValue(NumUpDown, MeasDA.Range_max.Value, , True)
                Else
                    lstNonModifiedDA.Add(MeasDA.SCL_Name & MAX_STRING)
                End If

                If (MeasDA.Multiplier.Is_configurable = True) Then
                    MeasDA.Multiplier.Value = NewMultiplier
                Else
                    lstNonModifiedDA.Add(MeasDA.SCL_Name & MULTIPLIER_STRING)
                End If
            End If
        Next

        ' The temporary control is never shown, so it is disposed as soon as the loop ends.
        NumUpDown.Dispose()

        If (lstNonModifiedDA.Count > 0) Then
            Dim sMessage As String = String.Format("{0}{1}{2}", "Below values are not configurable and could not be changed:",
                                                   Environment.NewLine, String.Join(Environment.NewLine, lstNonModifiedDA.ToArray))
            MessageBox.Show(Me, sMessage, My.Resources.VALUE_WARNING, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
#End Region
    Private Sub CIDFileNameChanged(ByVal NewFileID As String) Handles m_Save.CIDFileNameChanged
        ' The scratch pad and the text box are both updated so that the displayed ID matches the
        ' saved file ID.
        m_MCLDataScratchPad.IEDDetails.SCLID = NewFileID

        Me.txtSubstationID.Text = NewFileID
    End Sub

#Region "Mark changes"
    Private Sub Read_MCL_Summary(ByRef Node As TreeNode, ByRef cgList As gCollapsableGroupBoxList, ByRef pFct As dUpdateSummary, ByVal Summary_title As String)
        'Prepare the summary
        pFct(Node)
        cgList.Title = Summary_title & " " & My.Resources.VALUE_SUMMARY
    End Sub
#End Region
End Class
