Imports MCLLib
Imports SCLLib
Imports IEC61850_IED_Configurator.ReadWriteHelper

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

    Private Sub UpdateScratchPad_GOOSEPublishing_full(ByVal ObjRef As String)
        ' An empty service list leaves the scratch pad untouched.
        If m_MCLDataScratchPad.Publishing.Services.Length <= 0 Then
            Exit Sub
        End If

        ' Only the last " (*)" is removed, so an ObjRef of "GCB (*) (*)" becomes "GCB (*)" and
        ' still matches a GCBName that itself ends in the distinct text.
        ObjRef = ReplaceLastOccurrence(ObjRef, PB_GOOSE_PUBLISHING_DISTINCT, "") 'reworked v3.0.0 to preserve GCB names that contain the predefined distinct text

        Dim Service_entry As cService = Nothing
        For Each Service_entry In m_MCLDataScratchPad.Publishing.Services
            ' Matching is exact and case-sensitive, and the first matching GCB is the one updated.
            If String.Equals(Service_entry.GCBName, ObjRef) Then
                Exit For
            End If
        Next

        Dim IED_edition As Integer

        If m_MCLDataScratchPad.IsRejuvenated = True Then
            'fill in SCL edition 2 fields
            If Me.cmbPubInterfaceEnbInterface.SelectedValue IsNot Nothing Then

                ' DirectCast needs the combo's SelectedValue to be a boxed Integer, or it throws.
                IED_edition = DirectCast(Me.cmbPubInterfaceEnbInterface.SelectedValue, Integer)

                ' Cases 0 to 3 copy the same control values into both address sets and differ only
                ' in the two publish flags. Any other value, or no selection at all, leaves the
                ' interface fields unchanged.
                Select Case IED_edition
                    Case 0
                        Service_entry.bPublishIx1 = False
                        Service_entry.bPublishIx2 = False

                        Service_entry.MACAddress = Me.macPubInterfaceMACAddress.Text
                        ReadNumberValue(Me.numPubInterfaceAppID, Service_entry.AppID)
                        ReadNumberValue(Me.numPubInterfaceVlanId, Service_entry.VLANIdentifier)
                        ReadNumberValue(Me.numPubInterfaceVlanPriority, Service_entry.VLANPriority)

                        Service_entry.MACAddress2 = Me.macPubInterfaceMACAddress.Text
                        ReadNumberValue(Me.numPubInterfaceAppID, Service_entry.AppID2)
                        ReadNumberValue(Me.numPubInterfaceVlanId, Service_entry.VLANIdentifier2)
                        ReadNumberValue(Me.numPubInterfaceVlanPriority, Service_entry.VLANPriority2)

                    Case 1 'only interface 1
                        Service_entry.bPublishIx1 = True
                        Service_entry.bPublishIx2 = False

                        Service_entry.MACAddress = Me.macPubInterfaceMACAddress.Text
                        ReadNumberValue(Me.numPubInterfaceAppID, Service_entry.AppID)
                        ReadNumberValue(Me.numPubInterfaceVlanId, Service_entry.VLANIdentifier)
                        ReadNumberValue(Me.numPubInterfaceVlanPriority, Service_entry.VLANPriority)

                        Service_entry.MACAddress2 = Me.macPubInterfaceMACAddress.Text
                        ReadNumberValue(Me.numPubInterfaceAppID, Service_entry.AppID2)
                        ReadNumberValue(Me.numPubInterfaceVlanId, Service_entry.VLANIdentifier2)
                        ReadNumberValue(Me.numPubInterfaceVlanPriority, Service_entry.VLANPriority2)
                    Case 2 'only interface 2
                        Service_entry.bPublishIx1 = False
                        Service_entry.bPublishIx2 = True

                        Service_entry.MACAddress = Me.macPubInterfaceMACAddress.Text
                        ReadNumberValue(Me.numPubInterfaceAppID, Service_entry.AppID)
                        ReadNumberValue(Me.numPubInterfaceVlanId, Service_entry.VLANIdentifier)
                        ReadNumberValue(Me.numPubInterfaceVlanPriority, Service_entry.VLANPriority)


                        Service_entry.MACAddress2 = Me.macPubInterfaceMACAddress.Text
                        ReadNumberValue(Me.numPubInterfaceAppID, Service_entry.AppID2)
                        ReadNumberValue(Me.numPubInterfaceVlanId, Service_entry.VLANIdentifier2)
                        ReadNumberValue(Me.numPubInterfaceVlanPriority, Service_entry.VLANPriority2)

                    Case 3 'interface 1 and 2
                        Service_entry.bPublishIx1 = True
                        Service_entry.bPublishIx2 = True

                        Service_entry.MACAddress = Me.macPubInterfaceMACAddress.Text
                        ReadNumberValue(Me.numPubInterfaceAppID, Service_entry.AppID)
                        ReadNumberValue(Me.numPubInterfaceVlanId, Service_entry.VLANIdentifier)
                        ReadNumberValue(Me.numPubInterfaceVlanPriority, Service_entry.VLANPriority)

                        Service_entry.MACAddress2 = Me.macPubInterfaceMACAddress.Text
                        ReadNumberValue(Me.numPubInterfaceAppID, Service_entry.AppID2)
                        ReadNumberValue(Me.numPubInterfaceVlanId, Service_entry.VLANIdentifier2)
                        ReadNumberValue(Me.numPubInterfaceVlanPriority, Service_entry.VLANPriority2)

                End Select
            End If

        Else
            'fill in SCL edition 1 fields
            Service_entry.MACAddress = Me.macPubInterfaceMACAddress.Text
            ReadNumberValue(Me.numPubInterfaceAppID, Service_entry.AppID)
            ReadNumberValue(Me.numPubInterfaceVlanId, Service_entry.VLANIdentifier)
            ReadNumberValue(Me.numPubInterfaceVlanPriority, Service_entry.VLANPriority)
        End If

        'populate event transmission timing
        If Service_entry.MinTime.HasValue Then
            ReadNumberValue(Me.numPublishMinTime, Service_entry.MinTime, Nothing, True)
            numPublishMinTime.Enabled = True

            ' Removes everything from the last space onward, which undoes the suffix added in the
            ' Else branch below. This only restores the label when that suffix holds no further
            ' space and the original label holds none.
            If Me.lblPublishMinTimeUnits.Text.LastIndexOf(" ") >= 0 Then
                Me.lblPublishMinTimeUnits.Text = Me.lblPublishMinTimeUnits.Text.Remove(Me.lblPublishMinTimeUnits.Text.LastIndexOf(" "))
            End If
        Else
            numPublishMinTime.Enabled = False

            ' Without this check, calling the method again would stack one more suffix onto the
            ' label each time.
            If Not lblPublishMinTimeUnits.Text.Contains(My.Resources.PredefinedInfoMissingInFile) Then 'checked for repeated info
                Me.lblPublishMinTimeUnits.Text = String.Format("{0} ({1})", lblPublishMinTimeUnits.Text, My.Resources.PredefinedInfoMissingInFile)
            End If

        End If

        If Service_entry.MaxTime.HasValue Then
            ' Unlike MinTime, MaxTime passes through ConvertSecsToMillSecs on its way into the
            ' entry.
            ReadNumberValue(Me.numPublishMaxTime, Service_entry.MaxTime, AddressOf ConvertSecsToMillSecs, True)
            numPublishMaxTime.Enabled = True

            If Me.lblPublishMaxTimeUnits.Text.LastIndexOf(" ") >= 0 Then
                Me.lblPublishMaxTimeUnits.Text = Me.lblPublishMaxTimeUnits.Text.Remove(Me.lblPublishMaxTimeUnits.Text.LastIndexOf(" "))
            End If
        Else
            numPublishMaxTime.Enabled = False

            If Not lblPublishMaxTimeUnits.Text.Contains(My.Resources.PredefinedInfoMissingInFile) Then 'checked for repeated info
                Me.lblPublishMaxTimeUnits.Text = String.Format("{0} ({1})", lblPublishMaxTimeUnits.Text, My.Resources.PredefinedInfoMissingInFile)
            End If

        End If

        ReadNumberValue(Me.numPublishIncrement, Service_entry.Increment)

        Service_entry.GoID = Me.txtPublishGoID.Text
        Service_entry.DataSet = CStr(Me.cmbPublishDataset.SelectedItem)
        ReadNumberValue(Me.numPublishConfigRev, Service_entry.ConfRev)

        ' CStr of a missing SelectedItem gives Nothing, so a dataset name typed into the combo is
        ' used instead. A selected item always wins over typed text.
        If String.IsNullOrEmpty(Service_entry.DataSet) Then
            Service_entry.DataSet = Me.cmbPublishDataset.Text
        End If
    End Sub

    Private Sub UpdateScratchPad_GOOSEPublishing_dataset(ByVal Dataset_name As String, ByVal New_dataset_name As String)
        If m_MCLDataScratchPad.Publishing.Services.Length <= 0 Then
            Exit Sub
        End If

        For Each Service_entry As cService In m_MCLDataScratchPad.Publishing.Services
            ' Every service that publishes the old dataset is renamed, not just the first one.
            If String.Equals(Service_entry.DataSet, Dataset_name) Then
                Service_entry.DataSet = New_dataset_name
            End If
        Next

    End Sub

    Private Sub UpdateScratchPad_GOOSEPublishing_ConfRev(ByVal Dataset_name As String)
        Dim Conf_rev_inc_amt As UInt32 = 1 '43322
        ' Editions after 1 step ConfRev by 10000, so 20001 becomes 30001. Edition 1 steps it by 1.
        If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
            Conf_rev_inc_amt = 10000 '3322a
        End If

        If m_MCLDataScratchPad.Publishing.Services.Length <= 0 Then
            Exit Sub
        End If

        For Each Service_entry As cService In m_MCLDataScratchPad.Publishing.Services
            If String.Equals(Service_entry.DataSet, Dataset_name) Then
                ' A ConfRev already at UInt32.MaxValue restarts at the increment amount, that is 1
                ' for edition 1 and 10000 otherwise.
                If Service_entry.ConfRev <> UInt32.MaxValue Then
                    Service_entry.ConfRev += Conf_rev_inc_amt
                Else
                    Service_entry.ConfRev = Conf_rev_inc_amt
                End If
            End If
        Next

    End Sub

    Private Sub UpdateScratchPad_GOOSEPublishing_dataset_IED_name_change(ByVal Old_name As String, ByVal New_name As String)
        If m_MCLDataScratchPad.Publishing.Services.Length <= 0 Then
            Exit Sub
        End If

        ' Without this, an empty old name would match every entry, since StartsWith("") is always
        ' true and Remove(0, 0) removes nothing, so the new name would be prefixed onto every
        ' dataset.
        If String.IsNullOrEmpty(Old_name) = True Then Old_name = "TEMPLATE"

        For Each Service_entry As cService In m_MCLDataScratchPad.Publishing.Services
            If Service_entry.DataSet.StartsWith(Old_name) = True Then
                ' Only the leading old name is swapped. With Old_name "IED1" and New_name "IED2",
                ' "IED1DS" becomes "IED2DS". The match has no boundary, so "IED10DS" also becomes
                ' "IED20DS".
                Service_entry.DataSet = New_name & Service_entry.DataSet.Remove(0, Old_name.Length)
            End If
        Next

    End Sub

    Private Sub UpdateScratchPad_GOOSEPublishing_GoID_IED_name_change(ByVal Old_name As String, ByVal New_name As String)
        If m_MCLDataScratchPad.Publishing.Services.Length <= 0 Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(Old_name) = True Then Old_name = "TEMPLATE"

        For Each Service_entry As cService In m_MCLDataScratchPad.Publishing.Services
            If Service_entry.GoID.StartsWith(Old_name) = True Then
                Service_entry.GoID = New_name & Service_entry.GoID.Remove(0, Old_name.Length)
            End If
        Next

    End Sub

    Private Sub UpdateScratchPad_RCB_dataset(ByVal Dataset_name As String, ByVal New_dataset_name As String)
        If m_MCLDataScratchPad.ReportControlBlock.Definitions.Length <= 0 Then
            Exit Sub
        End If

        For Each Definition_entry As cReport_Control_Block In m_MCLDataScratchPad.ReportControlBlock.Definitions
            ' Every report block bound to the old dataset is renamed.
            If String.Equals(Definition_entry.Dataset, Dataset_name) Then
                Definition_entry.Dataset = New_dataset_name
            End If
        Next

    End Sub

    Private Sub UpdateScratchPad_RCB_ConfRev(ByVal Dataset_name As String)
        Dim Conf_rev_increment_amount As UInt32 = 1 '43322
        ' Same edition rule as the GOOSE ConfRev update: 1 for edition 1, 10000 otherwise.
        If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
            Conf_rev_increment_amount = 10000 '3322a
        End If

        If m_MCLDataScratchPad.ReportControlBlock.Definitions.Length <= 0 Then
            Exit Sub
        End If

        For Each Definition_entry As cReport_Control_Block In m_MCLDataScratchPad.ReportControlBlock.Definitions
            If String.Equals(Definition_entry.Dataset, Dataset_name) Then
                If Definition_entry.ConfRev <> UInt32.MaxValue Then
                    Definition_entry.ConfRev += Conf_rev_increment_amount
                Else
                    Definition_entry.ConfRev = Conf_rev_increment_amount
                End If
            End If
        Next

    End Sub

    Private Sub UpdateScratchPad_RCB_dataset_IED_name_change(ByVal Old_name As String, ByVal New_name As String)
        If m_MCLDataScratchPad.ReportControlBlock.Definitions.Length <= 0 Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(Old_name) = True Then Old_name = "TEMPLATE"

        For Each Definition_entry As cReport_Control_Block In m_MCLDataScratchPad.ReportControlBlock.Definitions
            If Definition_entry.Dataset.StartsWith(Old_name) = True Then
                Definition_entry.Dataset = New_name & Definition_entry.Dataset.Remove(0, Old_name.Length)
            End If
        Next

    End Sub

    Private Sub UpdateScratchPad_RCB_RptID_IED_name_change(ByVal Old_name As String, ByVal New_name As String)
        If m_MCLDataScratchPad.ReportControlBlock.Definitions.Length <= 0 Then
            Exit Sub
        End If

        If String.IsNullOrEmpty(Old_name) = True Then Old_name = "TEMPLATE"

        For Each Definition_entry As cReport_Control_Block In m_MCLDataScratchPad.ReportControlBlock.Definitions
            ' Report IDs may be empty, so they are checked before the prefix test. An empty ID is
            ' left as it is.
            If (String.IsNullOrEmpty(Definition_entry.Report_id) = False) AndAlso (Definition_entry.Report_id.StartsWith(Old_name) = True) Then
                Definition_entry.Report_id = New_name & Definition_entry.Report_id.Remove(0, Old_name.Length)
            End If
        Next

    End Sub

    Private Sub UpdateScratchPad_ExternalBinding(ByVal ObjRef As String)
        If m_MCLDataScratchPad.ExternalBinding.Mapped_signals.Length <= 0 Then
            Exit Sub
        End If

        Dim ext_ref As cSignal = Nothing
        For Each ext_ref In m_MCLDataScratchPad.ExternalBinding.Mapped_signals
            ' Signals are matched on DestPath, and the first match is the one that gets updated.
            If String.Equals(ext_ref.DestPath, ObjRef) Then
                Exit For
            End If
        Next

        ext_ref.SrcPath = Me.txtExtRefSrcPath.Text

        ext_ref.MACAddress = Me.macExtRefMACAddress.Text
        ReadNumberValue(Me.numExtRefAppID, ext_ref.AppID)
        ext_ref.GoID = Me.txtExtRefGoID.Text
        ' GoName comes from m_ExtRefGooseName rather than from a control on the form.
        ext_ref.GoName = m_ExtRefGooseName
        ext_ref.DataSet = Me.txtExtRefDataset.Text

        ReadNumberValue(Me.numExtRefConfigRev, ext_ref.ConfRev)

        ' The field's current value only supplies its enum type. The combo text is matched against
        ' the enum's description attributes.
        ext_ref.DataType = Get_enum_value_from_description_attr(Me.cmbExtRefDataType.Text, ext_ref.DataType.GetType())
        ext_ref.DefaultValue = Get_enum_value_from_description_attr(Me.cmbExtRefDefault.Text, ext_ref.DefaultValue.GetType())

        ReadNumberValue(Me.numExtRefDataIndex, ext_ref.DataObjectIndex)
        ReadNumberValue(Me.numExtRefTargetValue, ext_ref.TargetValue)

        ext_ref.Expression = Get_enum_value_from_description_attr(Me.cmbExtRefExpression.Text, ext_ref.Expression.GetType())

        'update editon specific fields
        UpdateEditionSpecExtBnd(ext_ref)
    End Sub

    Private Sub UpdateScratchPad_SMV_full(ByVal ObjRef As String)
        ' The two section nodes select the channel branch. Any other ObjRef is a merging unit
        ' type, and every MU definition with that Type gets the same values.
        If ObjRef.Equals(My.Resources.SECTION_SMV) = False And ObjRef.Equals(My.Resources.SECTION_CHANNEL_INFORMATION) = False Then
            For Each scratch_pad_mu As MCLLib.cMU_Definition In m_MCLDataScratchPad.SampleValueSubscribing.MUDefinitions
                If scratch_pad_mu.Type.Equals(ObjRef) Then
                    scratch_pad_mu.MacAddress = Me.CtrlMUConfiguration.tbMAC.Text
                    ReadNumberValue(Me.CtrlMUConfiguration.tbApplicationId, scratch_pad_mu.ApplicationId)
                    scratch_pad_mu.SMVIdentifier = Me.CtrlMUConfiguration.tbSampleValue.Text
                    scratch_pad_mu.ConfigurationRevision = Me.CtrlMUConfiguration.tbConfRev.Value
                End If
            Next
        Else
            ' u counts channel panels in the order they sit in SMVMainControlPanel.Controls.
            ' Definitions(u) must follow that same order and have at least as many entries as
            ' there are panels.
            Dim u As Integer = 0
            Dim ctrl As Control
            For Each ctrl In SMVMainControlPanel.Controls
                If ctrl.GetType Is GetType(ctlAnalogChannelParameters) Then
                    For Each ctlr As Control In ctrl.Controls
                        If ctlr.Name.Equals("tbMU1") Then
                            ' The combo must have a selected ComboBoxCustomItem, or SelectedItem
                            ' gives Nothing and reading Key fails.
                            m_MCLDataScratchPad.SampleValueSubscribing.Definitions(u).MuNumber = CType(CType(ctlr, ComboBox).SelectedItem, ComboBoxCustomItem).Key
                        ElseIf ctlr.Name.Equals("tbIndex1") Then
                            ' CType of the text to Integer throws unless the index box holds an
                            ' integer, which also applies to tbIndex2.
                            m_MCLDataScratchPad.SampleValueSubscribing.Definitions(u).Index = CType(ctlr.Text, Integer)
                        ElseIf ctlr.Name.Equals("tbOperator") Then
                            m_MCLDataScratchPad.SampleValueSubscribing.Definitions(u).Operation = CType(CType(ctlr, ComboBox).SelectedItem, ComboBoxCustomItem).Key
                        ElseIf ctlr.Name.Equals("tbMU2") Then
                            m_MCLDataScratchPad.SampleValueSubscribing.Definitions(u).Extended_MU = CType(CType(ctlr, ComboBox).SelectedItem, ComboBoxCustomItem).Key
                        ElseIf ctlr.Name.Equals("tbIndex2") Then
                            m_MCLDataScratchPad.SampleValueSubscribing.Definitions(u).Extended_Index = CType(ctlr.Text, Integer)
                        End If
                    Next
                    u += 1
                End If
            Next

        End If

    End Sub

    Private Sub UpdateBasicTypeQualAttrEd1(ByRef QualAttr As UInt32)
        ' Edition 1 has no qualifier element index, so it is always written as 0.
        QualAttr = 0
    End Sub

    Private Sub UpdateBasicTypeQualAttrEd2(ByRef QualAttr As UInt32)
        ReadNumberValue(Me.numExtRefQualElmIdx, QualAttr)
    End Sub

    Private Sub UpdateEditionSpecExtBnd(ByRef ExtRef As cSignal)
        ' The edition here comes from IEC_Ed, whereas the GOOSE publishing update chooses its
        ' fields by IsRejuvenated.
        If m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1 Then
            UpdateExtBndQualDetails(ExtRef, AddressOf UpdateBasicTypeQualAttrEd1)
        Else
            ' DataAttributeIndex is only read for editions after 1. In edition 1 it keeps its
            ' earlier value.
            ReadNumberValue(Me.numExtRefElmIndex, ExtRef.DataAttributeIndex)
            UpdateExtBndQualDetails(ExtRef, AddressOf UpdateBasicTypeQualAttrEd2)
        End If

    End Sub

End Class
