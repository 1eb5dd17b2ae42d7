Imports MCLLib

Partial Public Class frmMCLEditor

    ''' <summary>
    ''' Whether the logical node of Dataset_ref (the text before its last "\") already holds a
    ''' dataset called Name.
    ''' </summary>
    Private Function CheckScratchPad_Dataset_Name_exists(ByVal Dataset_ref As String, ByVal Name As String) As Boolean
        Dim Location As String = If(Dataset_ref.Contains("\"), Dataset_ref.Substring(0, Dataset_ref.LastIndexOf("\"c)), Dataset_ref)
        For Each Dataset_def As cDataset In m_MCLDataScratchPad.Dataset.Definitions
            If String.Equals(Dataset_def.SCL_Dataset_Location, Location) AndAlso String.Equals(Dataset_def.Name, Name) Then Return True
        Next
        Return False
    End Function

End Class

Partial Public Class frmMCLEditor

    ''' <summary>
    ''' Shows the GOOSE control block ObjRef (its page text) on the publishing page; the reverse of
    ''' UpdateScratchPad_GOOSEPublishing_full.
    ''' </summary>
    Private Sub ReadScratchPad_GOOSEPublishing(ByVal ObjRef As String)
        ObjRef = ReplaceLastOccurrence(ObjRef, PB_GOOSE_PUBLISHING_DISTINCT, "")
        Dim Service_entry As cService = Nothing
        For Each Service As cService In m_MCLDataScratchPad.Publishing.Services
            If String.Equals(Service.GCBName, ObjRef) Then
                Service_entry = Service
                Exit For
            End If
        Next
        If Service_entry Is Nothing Then Exit Sub

        ' Interface 2 alone shows the second address set; every other choice the first.
        Dim SecondSet As Boolean = m_MCLDataScratchPad.IsRejuvenated AndAlso Service_entry.bPublishIx2 AndAlso Not Service_entry.bPublishIx1
        If m_MCLDataScratchPad.IsRejuvenated Then
            Dim Interfaces As Integer = If(Service_entry.bPublishIx1, 1, 0) + If(Service_entry.bPublishIx2, 2, 0)
            If cmbPubInterfaceEnbInterface.DataSource IsNot Nothing Then
                cmbPubInterfaceEnbInterface.SelectedValue = Interfaces
            ElseIf Interfaces < cmbPubInterfaceEnbInterface.Items.Count Then
                cmbPubInterfaceEnbInterface.SelectedIndex = Interfaces
            End If
        End If
        If SecondSet OrElse (m_MCLDataScratchPad.IsRejuvenated AndAlso Service_entry.bPublishIx1 AndAlso Service_entry.bPublishIx2) Then
            macPubInterfaceMACAddress.Text = Service_entry.MACAddress2
            WriteNumberValue(numPubInterfaceAppID, Service_entry.AppID2)
            WriteNumberValue(numPubInterfaceVlanId, Service_entry.VLANIdentifier2)
            WriteNumberValue(numPubInterfaceVlanPriority, Service_entry.VLANPriority2)
        Else
            macPubInterfaceMACAddress.Text = Service_entry.MACAddress
            WriteNumberValue(numPubInterfaceAppID, Service_entry.AppID)
            WriteNumberValue(numPubInterfaceVlanId, Service_entry.VLANIdentifier)
            WriteNumberValue(numPubInterfaceVlanPriority, Service_entry.VLANPriority)
        End If

        numPublishMinTime.Enabled = Service_entry.MinTime.HasValue
        If Service_entry.MinTime.HasValue Then WriteNumberValue(numPublishMinTime, Service_entry.MinTime.Value)
        numPublishMaxTime.Enabled = Service_entry.MaxTime.HasValue
        If Service_entry.MaxTime.HasValue Then WriteNumberValue(numPublishMaxTime, Service_entry.MaxTime.Value, AddressOf ConvertMilliSecsToSecsAndRound)
        WriteNumberValue(numPublishIncrement, Service_entry.Increment)

        txtPublishGName.Text = Service_entry.Name
        txtPublishGoID.Text = Service_entry.GoID
        If cmbPublishDataset.Items.Contains(Service_entry.DataSet) Then
            cmbPublishDataset.SelectedItem = Service_entry.DataSet
        Else
            cmbPublishDataset.SelectedItem = Nothing
            cmbPublishDataset.Text = Service_entry.DataSet
        End If
        WriteNumberValue(numPublishConfigRev, Service_entry.ConfRev)
    End Sub

    ''' <summary>Finds the mapped external signal whose destination is DestPath.</summary>
    Private Function Find_mapped_signal(ByVal DestPath As String) As cSignal
        For Each Signal As cSignal In m_MCLDataScratchPad.ExternalBinding.Mapped_signals
            If String.Equals(Signal.DestPath, DestPath) Then Return Signal
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Shows the GOOSE subscription of input ObjRef; the reverse of UpdateScratchPad_ExternalBinding.
    ''' </summary>
    Private Sub ReadScratchPad_ExternalBinding(ByVal ObjRef As String)
        Dim ext_ref As cSignal = Find_mapped_signal(ObjRef)
        If ext_ref Is Nothing Then Exit Sub

        txtExtRefSrcPath.Text = ext_ref.SrcPath
        macExtRefMACAddress.Text = ext_ref.MACAddress
        WriteNumberValue(numExtRefAppID, ext_ref.AppID)
        txtExtRefGoID.Text = ext_ref.GoID
        m_ExtRefGooseName = ext_ref.GoName
        txtExtRefSrcCbName.Text = ext_ref.GoName
        txtExtRefDataset.Text = ext_ref.DataSet
        WriteNumberValue(numExtRefConfigRev, ext_ref.ConfRev)

        cmbExtRefDataType.SelectedItem = Get_enum_description_from_attr(ext_ref.DataType)
        cmbExtRefDefault.SelectedItem = Get_enum_description_from_attr(ext_ref.DefaultValue)
        WriteNumberValue(numExtRefDataIndex, ext_ref.DataObjectIndex)
        WriteNumberValue(numExtRefTargetValue, ext_ref.TargetValue)
        cmbExtRefExpression.SelectedItem = Get_enum_description_from_attr(ext_ref.Expression)

        If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
            WriteNumberValue(numExtRefElmIndex, ext_ref.DataAttributeIndex)
            WriteNumberValue(numExtRefQualElmIdx, ext_ref.QualAttributeIndex)
        End If
        chkExtRef_AssignQuality.Checked = ext_ref.QualObjectFlag
        WriteNumberValue(numExtRefQualObjIdx, ext_ref.QualObjectIndex)
        txtExtRefQual_BitString.Text = New cQuality(ext_ref.Quality_mask).ToString()
    End Sub

    ''' <summary>
    ''' Shows the analogue GOOSE input ObjRef; the reverse of UpdateScratchPad_AnalogGOOSE.
    ''' </summary>
    Private Sub ReadScratchPad_AnalogGOOSE(ByVal ObjRef As String)
        Dim FoundExtRef As cSignal = Find_mapped_signal(ObjRef)
        If FoundExtRef Is Nothing Then Exit Sub
        With FoundExtRef
            txtAnIpSrcPath.Text = .SrcPath
            macAnIpMACAddr.Text = .MACAddress
            WriteNumberValue(numAnIpAppID, .AppID)
            txtAnIpGosID.Text = .GoID
            m_ExtRefGooseName = .GoName
            txtAnIpDSRef.Text = .DataSet
            WriteNumberValue(numAnIpConfRev, .ConfRev)
            WriteNumberValue(numAnIpDataIdx, .DataObjectIndex)
            ' The combos show the tags with their ordinals, the data keeps the tags.
            If m_MultiplierEnum IsNot Nothing Then cmbAnIpMultiplier.Text = m_MultiplierEnum.GetTagWithOrdinal(.Multiplier)
            If m_SIUnitEnum IsNot Nothing Then cmbAnIpSIUnit.Text = m_SIUnitEnum.GetTagWithOrdinal(.SIUnit)
            WriteNumberValue(numAnIpElmIdx, .DataAttributeIndex)
        End With
    End Sub

    ''' <summary>
    ''' Offers the unconfigured inputs of the first logical device as the destinations the unmapped
    ''' source SrcPath can be assigned to.
    ''' </summary>
    Private Sub ReadScratchPad_Unmapped_ExternalBinding(ByVal SrcPath As String)
        cmbGSEUnmapped_assignment.Items.Clear()
        txtGSEUnmapped_LD.Text = String.Empty
        For Each Signal As cSignal In m_MCLDataScratchPad.ExternalBinding.Mapped_signals
            If String.IsNullOrEmpty(Signal.SrcPath) AndAlso Signal.DestPath.Contains("\") Then
                Dim LD As String = Signal.DestPath.Substring(0, Signal.DestPath.IndexOf("\"c))
                If txtGSEUnmapped_LD.Text.Length = 0 Then txtGSEUnmapped_LD.Text = LD
                If LD = txtGSEUnmapped_LD.Text Then cmbGSEUnmapped_assignment.Items.Add(Signal.DestPath.Substring(LD.Length + 1))
            End If
        Next
        cmdGSEUnmapped_Assign.Enabled = False
    End Sub

    ''' <summary>
    ''' Shows the control model and select-before-operate timeout of control object ObjRef; the
    ''' reverse of UpdateScratchPad_Controls_cfg.
    ''' </summary>
    Private Sub ReadScratchPad_Controls_cfg(ByVal ObjRef As String)
        For Each FoundControl As cControl_object In m_MCLDataScratchPad.Control_objects.Definitions
            If String.Equals(FoundControl.SCL_Name, ObjRef) Then
                With FoundControl
                    cmbControl_ctlModel.Items.Clear()
                    If Not String.IsNullOrEmpty(.ctlModel.Associated_enum) Then
                        .ctlModel.Enum_definition.BuildForDisplay(cmbControl_ctlModel)
                        cmbControl_ctlModel.SelectedItem = .ctlModel.Enum_definition.GetTag(CInt(.ctlModel.Value))
                    Else
                        cmbControl_ctlModel.Items.Add(CStr(.ctlModel.Value))
                        cmbControl_ctlModel.SelectedIndex = 0
                    End If
                    cmbControl_ctlModel.Enabled = .ctlModel.Is_configurable
                    If .sboTimeout.Value IsNot Nothing Then WriteNumberValue(numControl_sboTimeout, .sboTimeout.Value)
                    numControl_sboTimeout.Enabled = .sboTimeout.Is_configurable
                End With
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows the GOOSE subscription of the control (order running) input ObjRef; the reverse of
    ''' UpdateScratchPad_Controls_OrdRun.
    ''' </summary>
    Private Sub ReadScratchPad_Controls_OrdRun(ByVal ObjRef As String)
        Dim FoundExtRef As cSignal = Find_mapped_signal(ObjRef)
        If FoundExtRef Is Nothing Then Exit Sub
        With FoundExtRef
            txtControls_SrcPath.Text = .SrcPath
            WriteNumberValue(numControls_AppID, .AppID)
            txtControls_GoID.Text = .GoID
            m_ExtRefGooseName = .GoName
            txtControls_Dataset.Text = .DataSet
            WriteNumberValue(numControls_ConfigRev, .ConfRev)
            WriteNumberValue(numControls_DataIndex, .DataObjectIndex)
            maControlMACAddress.Text = .MACAddress
            cmbControlOrdRun_Def_value.SelectedItem = Get_enum_description_from_attr(.DefaultValue)
            If m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then WriteNumberValue(numCtrlElmIndex, .DataAttributeIndex)
        End With
    End Sub

    ''' <summary>
    ''' Shows the dataset Dataset_ref (LD\LN\name): its name, location and members; the reverse of
    ''' UpdateScratchPad_Dataset.
    ''' </summary>
    Private Sub ReadScratchPad_Dataset(ByVal Dataset_ref As String)
        For Each FoundDataset As cDataset In m_MCLDataScratchPad.Dataset.Definitions
            If FoundDataset.SCL_Name.Equals(Dataset_ref) Then
                txtDatSet_Name.Text = FoundDataset.Name
                m_LastDatSetName = FoundDataset.Name
                txtDatset_Location.Text = FoundDataset.SCL_Dataset_Location
                lvDatSet_FCDA.Items.Clear()
                For Each FCDA As String In FoundDataset.FCDA_Elements
                    lvDatSet_FCDA.Items.Add(FCDA)
                Next
                Refresh_GOOSE_Capacity_meter(Dataset_ref, False)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Puts the value control of the configurable data attribute ConfDA_ref on the page: a check
    ''' box for a boolean, a list for an enumeration, a number box for a number, else a text box.
    ''' UpdateScratchPad_ConfDA reads it back.
    ''' </summary>
    Private Sub ReadScratchPad_ConfDA(ByVal ConfDA_ref As String)
        Dim Index As Integer = gtlpConfDA.Controls.IndexOfKey(CONFDA_CTL_KEY)
        If Index >= 0 Then gtlpConfDA.Controls(Index).Dispose()

        For Each FoundConfDA As cConf_DA In m_MCLDataScratchPad.Configurable_DA.Definitions
            If FoundConfDA.SCL_Name.Equals(ConfDA_ref) Then
                Dim ValueCtl As Control
                If TypeOf FoundConfDA.Value Is Boolean Then
                    ValueCtl = New CheckBox With {.Checked = CBool(FoundConfDA.Value)}
                    AddHandler CType(ValueCtl, CheckBox).CheckedChanged, AddressOf SomethingHasChanged
                ElseIf Not String.IsNullOrEmpty(FoundConfDA.Associated_enum) Then
                    Dim Combo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                    FoundConfDA.Enum_definition.BuildForDisplay(Combo, True)
                    Combo.SelectedItem = FoundConfDA.Enum_definition.GetTagWithOrdinal(CInt(FoundConfDA.Value))
                    AddHandler Combo.SelectedIndexChanged, AddressOf SomethingHasChanged
                    ValueCtl = Combo
                ElseIf TypeOf FoundConfDA.Value Is Int32 OrElse TypeOf FoundConfDA.Value Is UInt32 OrElse TypeOf FoundConfDA.Value Is Int64 OrElse
                       TypeOf FoundConfDA.Value Is Single OrElse TypeOf FoundConfDA.Value Is Double Then
                    Dim Number As New NumericUpDown With {.Minimum = Decimal.MinValue, .Maximum = Decimal.MaxValue}
                    If TypeOf FoundConfDA.Value Is UInt32 Then Number.Minimum = 0
                    If TypeOf FoundConfDA.Value Is Single OrElse TypeOf FoundConfDA.Value Is Double Then Number.DecimalPlaces = 3
                    Number.Value = Convert.ToDecimal(FoundConfDA.Value)
                    AddHandler Number.ValueChanged, AddressOf SomethingHasChanged
                    ValueCtl = Number
                Else
                    ValueCtl = New TextBox With {.Text = CStr(FoundConfDA.Value)}
                    AddHandler ValueCtl.TextChanged, AddressOf SomethingHasChanged
                End If
                ValueCtl.Name = CONFDA_CTL_KEY
                ValueCtl.Enabled = FoundConfDA.Is_configurable
                gtlpConfDA.Controls.Add(ValueCtl)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Shows deadband, range and multiplier of the measurement MeasDA_ref; success tells whether
    ''' the measurement was found. The reverse of UpdateScratchPad_MeasDA.
    ''' </summary>
    Private Sub ReadScratchPad_MeasDA(ByVal MeasDA_ref As String, ByRef success As Boolean)
        success = False
        For Each FoundMeasObj As cMeas_object In m_MCLDataScratchPad.Measurements.Definitions
            If FoundMeasObj.SCL_Name.Equals(MeasDA_ref) Then
                With FoundMeasObj
                    If .Deadband.Value IsNot Nothing Then WriteNumberValue(numMeas_Deadband, .Deadband.Value)
                    numMeas_Deadband.Enabled = .Deadband.Is_configurable
                    If .Range_min.Value IsNot Nothing Then WriteNumberValue(numMeas_min, .Range_min.Value)
                    numMeas_min.Enabled = .Range_min.Is_configurable
                    If .Range_max.Value IsNot Nothing Then WriteNumberValue(numMeas_max, .Range_max.Value)
                    numMeas_max.Enabled = .Range_max.Is_configurable

                    cmbMeas_Multiplier.Items.Clear()
                    If .Multiplier.Is_configurable AndAlso Not String.IsNullOrEmpty(.Multiplier.Associated_enum) Then
                        cmbMeas_Multiplier.Tag = .Multiplier.Enum_definition
                        .Multiplier.Enum_definition.BuildForDisplay(cmbMeas_Multiplier)
                        cmbMeas_Multiplier.SelectedItem = .Multiplier.Enum_definition.GetTag(CInt(.Multiplier.Value))
                    Else
                        cmbMeas_Multiplier.Tag = Nothing
                        cmbMeas_Multiplier.Items.Add(My.Resources.VALUE_NOT_CONFIGURABLE)
                        cmbMeas_Multiplier.SelectedIndex = 0
                    End If
                    cmbMeas_Multiplier.Enabled = .Multiplier.Is_configurable
                    m_LastMultiplier = CStr(cmbMeas_Multiplier.SelectedItem)
                End With
                success = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The multipliers a measurement of the selected logical node can take, or Nothing where its
    ''' multiplier is no enumeration.
    ''' </summary>
    Private Function ReadScratchPad_MeasDA_multiplier_enum() As cConf_DA.cEnumValues
        If tvPages.SelectedNode Is Nothing Then Return Nothing
        Dim Location As String = tvPages.SelectedNode.Text
        For Each MeasDA As cMeas_object In m_MCLDataScratchPad.Measurements.Definitions
            If MeasDA.SCL_Name.StartsWith(Location) AndAlso Not String.IsNullOrEmpty(MeasDA.Multiplier.Associated_enum) Then
                Return MeasDA.Multiplier.Enum_definition
            End If
        Next
        Return Nothing
    End Function

End Class
