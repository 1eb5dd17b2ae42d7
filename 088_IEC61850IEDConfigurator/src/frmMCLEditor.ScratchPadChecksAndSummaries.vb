Imports System.Reflection
Imports System.ComponentModel

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True when any publishing service or report control block refers to the dataset by exact,
    ''' case-sensitive match. Reports are searched only if no publishing service matched. An empty
    ''' or Nothing reference returns False.
    ''' </summary>
    Private Function CheckScratchPad_Dataset_assigned_to_ControlBlock(Dataset_Ref As String) As Boolean
        Dim FoundDSUsed As Boolean = False

        If String.IsNullOrEmpty(Dataset_Ref) Then
            Return False
        End If

        With m_MCLDataScratchPad
            If .Publishing.Services.Length > 0 Then
                'Search Publishing
                For Each Service As MCLLib.cService In .Publishing.Services
                    If Service.DataSet.Equals(Dataset_Ref) Then
                        FoundDSUsed = True
                        Exit For
                    End If
                Next
            End If
            If Not FoundDSUsed Then
                If .ReportControlBlock.Definitions.Length > 0 Then
                    'Search Reports
                    For Each Report As MCLLib.cReport_Control_Block In .ReportControlBlock.Definitions
                        If Report.Dataset.Equals(Dataset_Ref) Then
                            FoundDSUsed = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End With
        Return FoundDSUsed
    End Function

    ''' <summary>
    ''' The result depends only on the first mapped signal whose DestPath equals ExtRef, because
    ''' every branch inside the match returns. The source path is copied back only when the caller
    ''' passes a non-Nothing SrcPath, so pass String.Empty to receive it and Nothing to skip it.
    ''' </summary>
    Private Function CheckScratchPad_ExtRef_configured(ExtRef As String, ForUnmapping As Boolean, ByRef SrcPath As String) As Boolean
        Dim objFilter As New MCLLib.cMCLFilter

        If String.IsNullOrEmpty(ExtRef) Then
            Return False
        End If

        With m_MCLDataScratchPad.ExternalBinding
            For Each ExternalSignal As MCLLib.cSignal In .Mapped_signals
                If ExternalSignal.DestPath.Equals(ExtRef) Then
                    'Check If the signal is used
                    If objFilter.ExternalSignal_Used(ExternalSignal) Then
                        If ForUnmapping Then
                            If SrcPath IsNot Nothing Then
                                SrcPath = ExternalSignal.SrcPath
                            End If
                            Return Not String.IsNullOrEmpty(ExternalSignal.SrcPath)
                        Else
                            Return True
                        End If
                    Else
                        Return False
                    End If
                End If

            Next
        End With
        Return False
    End Function

    ''' <summary>
    ''' True when a service at the same control block location already has NewGCBName, ignoring
    ''' case. The location itself is compared case-sensitively. The service being modified is not
    ''' excluded, so its own current name also counts.
    ''' </summary>
    Private Function CheckScratchPadForModGCBName(ModGCB As MCLLib.cService, NewGCBName As String) As Boolean
        Dim FoundGCBName As Boolean = False
        Dim ICDLocation As String = ModGCB.SCL_ControlBlock_Location

        With m_MCLDataScratchPad.Publishing
            For Each Service As MCLLib.cService In .Services
                If Service.SCL_ControlBlock_Location.Equals(ICDLocation) Then
                    If Service.Name.Equals(NewGCBName, StringComparison.OrdinalIgnoreCase) Then
                        FoundGCBName = True
                        Exit For
                    End If
                End If
            Next
        End With
        Return FoundGCBName
    End Function

    ''' <summary>
    ''' A single message lists every process bus control block whose dataset is not marked as a
    ''' process bus dataset. The function returns False when any are found.
    ''' </summary>
    Private Function CheckDatasetsInProcessBusPublishing() As Boolean
        Dim bError As Boolean = False
        Dim ErrGCB As New List(Of String)
        For Each Service As MCLLib.cService In m_MCLDataScratchPad.Publishing.Services
            If Service.IsPBSignal Then
                'Check its Dataset
                For Each Dataset As MCLLib.cDataset In m_MCLDataScratchPad.Dataset.Definitions
                    ' A service's DataSet is the IED name followed directly by the full MMS
                    ' dataset name, with no separator. For example, IED name "P1" and full name
                    ' "X" give "P1X". A service whose dataset matches no definition is not
                    ' reported.
                    If String.Equals(m_MCLDataScratchPad.IEDDetails.IEDName & Dataset.Full_MMS_Dataset_name, Service.DataSet) Then
                        If Not Dataset.IsProcessBusDataset Then
                            ErrGCB.Add(Service.GCBName)
                        End If
                    End If
                Next
            End If
        Next

        If ErrGCB.Count > 0 Then
            gMsgBox.MessageBox.ShowWithLog(My.Resources.InvalidDatasetsForProcessBusGCBs, My.Resources.ERROR_STRING, ErrGCB.ToArray, _
                                    gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Error, gMsgBox.ButtonsLayout.Row1Left)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Requires a selected tree node, because SelectedNode is Nothing otherwise.
    ''' </summary>
    Public Property TreeSelectedNodeText() As String
        Get
            Return tvPages.SelectedNode.Text
        End Get
        Set(ByVal value As String)
            tvPages.SelectedNode.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Every dataset whose SCL_Name equals Dataset_ref is dropped, including duplicates. The rest
    ''' are copied as clones, so objects read from the old array are no longer part of the working
    ''' copy.
    ''' </summary>
    Private Sub DeleteScratchPad_Dataset(Dataset_ref As String)
        Dim tmpArray(-1) As MCLLib.cDataset

        For Each Datasetdef As MCLLib.cDataset In m_MCLDataScratchPad.Dataset.Definitions
            If Not Datasetdef.SCL_Name.Equals(Dataset_ref) Then
                Array.Resize(tmpArray, tmpArray.Length + 1)
                tmpArray(tmpArray.Length - 1) = Datasetdef.Clone
            End If
        Next

        m_MCLDataScratchPad.Dataset.Definitions = CType(tmpArray.Clone, MCLLib.cDataset())

    End Sub

    ''' <summary>
    ''' Only the first unmapped signal with a matching SrcPath is dropped, and later duplicates are
    ''' kept. The rest are copied as clones into a new array that replaces the old one.
    ''' </summary>
    Private Sub DeleteScratchPad_UnmappedExternalBinding(SrcPath_Ref As String)
        Dim tmpArray(-1) As MCLLib.cSignal
        Dim bFound As Boolean = False

        For Each UnMapped_Signal As MCLLib.cSignal In m_MCLDataScratchPad.ExternalBinding.Unmapped_signals
            If UnMapped_Signal.SrcPath.Equals(SrcPath_Ref) And Not bFound Then
                bFound = True
            Else
                Array.Resize(tmpArray, tmpArray.Length + 1)
                tmpArray(tmpArray.Length - 1) = UnMapped_Signal.Clone
            End If
        Next

        m_MCLDataScratchPad.ExternalBinding.Unmapped_signals = CType(tmpArray.Clone, MCLLib.cSignal())

    End Sub

    ''' <summary>
    ''' The mapped signal is not removed. It is reset in place to the defaults of a new cSignal.
    ''' DestPath and Binding_type are left untouched, so the slot stays available for a later
    ''' mapping. Only the first signal with a matching DestPath is reset.
    ''' </summary>
    Private Sub DeleteScratchPad_ExternalBinding(ObjRef As String)

        For Each Ext_Sig As MCLLib.cSignal In m_MCLDataScratchPad.ExternalBinding.Mapped_signals
            If Ext_Sig.DestPath.Equals(ObjRef) Then
                Dim blankSig As New MCLLib.cSignal
                blankSig.Binding_type = Ext_Sig.Binding_type
                With Ext_Sig
                    .AppID = blankSig.AppID
                    .ConfRev = blankSig.ConfRev
                    .DataAttributeIndex = blankSig.DataAttributeIndex
                    .DataObjectIndex = blankSig.DataObjectIndex
                    .DataSet = blankSig.DataSet
                    .DataType = blankSig.DataType
                    .DefaultValue = blankSig.DefaultValue
                    .Expression = blankSig.Expression
                    .GoID = blankSig.GoID
                    .GoName = blankSig.GoName
                    .MACAddress = blankSig.MACAddress
                    .QualAttributeIndex = blankSig.QualAttributeIndex
                    .Quality_mask = blankSig.Quality_mask
                    .QualObjectIndex = blankSig.QualObjectIndex
                    .SrcPath = blankSig.SrcPath
                    .TargetValue = blankSig.TargetValue
                End With
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Dataset_ref must hold at least three backslash-separated parts, or indexing below throws.
    ''' Extra parts are ignored. For example, "LD0\LLN0\DS1" gives LD_inst "LD0", LN_inst "LLN0" and
    ''' Name "DS1". No duplicate check is made.
    ''' </summary>
    Private Sub CreateScratchPad_Dataset(Dataset_ref As String)
        Dim potentialStructure As String()
        Dim pos As Integer

        potentialStructure = Dataset_ref.Split("\")

        pos = m_MCLDataScratchPad.Dataset.Definitions.Length

        Array.Resize(m_MCLDataScratchPad.Dataset.Definitions, pos + 1)
        m_MCLDataScratchPad.Dataset.Definitions(pos) = New MCLLib.cDataset
        With m_MCLDataScratchPad.Dataset.Definitions(pos)
            .LD_inst = potentialStructure(0)
            .LN_inst = potentialStructure(1)
            .Name = potentialStructure(2)
        End With

    End Sub

    ''' <summary>
    ''' SourceBinding must equal the DestPath of a mapped signal. If nothing matches, sourcePos ends
    ''' at Mapped_signals.Length and the indexing below throws. The mapped signal stays in place,
    ''' and only a clone is added to the unmapped list.
    ''' </summary>
    Private Sub CreateScratchPad_ExternalBinding_Unmapped(SourceBinding As String)
        Dim sourcePos As Integer = 0
        Dim ArrayPos As Integer

        ArrayPos = m_MCLDataScratchPad.ExternalBinding.Unmapped_signals.Length

        ' The unmapped array grows by one before the search. The new last slot is filled only
        ' after a source is found.
        Array.Resize(m_MCLDataScratchPad.ExternalBinding.Unmapped_signals, ArrayPos + 1)

        For sourcePos = 0 To m_MCLDataScratchPad.ExternalBinding.Mapped_signals.Length - 1
            If m_MCLDataScratchPad.ExternalBinding.Mapped_signals(sourcePos).DestPath.Equals(SourceBinding) Then
                Exit For
            End If
        Next
        m_MCLDataScratchPad.ExternalBinding.Unmapped_signals(ArrayPos) = CType(m_MCLDataScratchPad.ExternalBinding.Mapped_signals(sourcePos).Clone, MCLLib.cSignal)

    End Sub

    ''' <summary>
    ''' Returns the Description attribute text when the value is an enum member that has one,
    ''' otherwise ToString. Nothing gives an empty string. A combined flags value has no single
    ''' field, so it falls back to ToString.
    ''' </summary>
    Private Function Get_enum_description_from_attr(Value As Object) As String
        Dim EnumMember As System.Reflection.FieldInfo
        Dim attributes As DescriptionAttribute()
        Dim attr As DescriptionAttribute

        If Value Is Nothing Then
            Return String.Empty
        End If

        EnumMember = Value.GetType().GetField(Value.ToString())

        If EnumMember IsNot Nothing Then
            attributes = CType(EnumMember.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
            If attributes.Length > 0 Then
                'Returns the description!
                attr = attributes(0)
                Return attr.Description
            End If
        End If
        Return Value.ToString
    End Function

    'Function below converts from a DESC of SCL Enum to the actual enum value
    Private Function Get_enum_value_from_description_attr(Desc As String, Enum_type As System.Type) As [Enum]

        ' The first value whose description matches exactly, case-sensitive, wins. Members without
        ' a Description attribute match on their name.
        For Each _enum As [Enum] In [Enum].GetValues(Enum_type)
            If String.Equals(Get_enum_description_from_attr(_enum), Desc) Then
                Return _enum
            End If
        Next

        ' No match returns Nothing, so callers must check before converting.
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns -1 when there is no image list, the section is unknown, or the key is missing from
    ''' the list. A Nothing section throws on Equals.
    ''' </summary>
    Private Function Get_section_image(Section As String) As Integer
        If tvPages.ImageList Is Nothing Then Return -1

        If Section.Equals(My.Resources.SECTION_IED_DETAILS) Then
            Return tvPages.ImageList.Images.IndexOfKey("IEDDetails")
        ElseIf Section.Equals(My.Resources.SECTION_COMMS) Then
            Return tvPages.ImageList.Images.IndexOfKey("Communications")
        ElseIf Section.Equals(My.Resources.SECTION_SNTP) Then
            Return tvPages.ImageList.Images.IndexOfKey("SNTP")
        ElseIf Section.Equals(My.Resources.SECTION_GOOSE_PUBLISHING) Then
            Return tvPages.ImageList.Images.IndexOfKey("GOOSEPublish")
        ElseIf Section.Equals(My.Resources.SECTION_GOOSE_SUBSCRIBE) Then
            Return tvPages.ImageList.Images.IndexOfKey("GOOSESubscribe")
        ElseIf Section.Equals(My.Resources.SECTION_RCB) Then
            Return tvPages.ImageList.Images.IndexOfKey("Reporting")
        ElseIf Section.Equals(My.Resources.SECTION_CONTROLS) Then
            Return tvPages.ImageList.Images.IndexOfKey("Controls")
        ElseIf Section.Equals(TV_PAGE_CTL_OBJ) Then
            Return tvPages.ImageList.Images.IndexOfKey("Control")
        ElseIf Section.Equals(TV_PAGE_CTL_ORDRUN) Then
            ' The uniqueness-of-control page reuses the subscribe image.
            Return tvPages.ImageList.Images.IndexOfKey("GOOSESubscribe")
        ElseIf Section.Equals(My.Resources.SECTION_DATASETS) Then
            Return tvPages.ImageList.Images.IndexOfKey("Datasets")
        ElseIf Section.Equals(My.Resources.SECTION_CONF_DA) Then
            Return tvPages.ImageList.Images.IndexOfKey("ConfDA")
        ElseIf Section.Equals(My.Resources.SECTION_MEASUREMENTS) Then
            Return tvPages.ImageList.Images.IndexOfKey("Meas")
        End If

        Return -1
    End Function

    Private Function Get_Object_image_for_section(ByVal Section As String) As Integer
        If tvPages.ImageList Is Nothing Then Return -1
        If Section.Equals(My.Resources.SECTION_SNTP) Then
            Return tvPages.ImageList.Images.IndexOfKey("SNTP_Server")
        ElseIf Section.Equals(My.Resources.SECTION_GOOSE_PUBLISHING) Then
            Return tvPages.ImageList.Images.IndexOfKey("GoCB")
        ElseIf Section.Equals(My.Resources.SECTION_GOOSE_SUBSCRIBE) Then
            Return tvPages.ImageList.Images.IndexOfKey("VirtualInput")
        ElseIf Section.Equals(My.Resources.SECTION_RCB) Then
            Return tvPages.ImageList.Images.IndexOfKey("RCB")
        ElseIf Section.Equals(TV_PAGE_CTL_OBJ) Then
            Return tvPages.ImageList.Images.IndexOfKey("Control")
        ElseIf Section.Equals(My.Resources.SECTION_DATASETS) Then
            Return tvPages.ImageList.Images.IndexOfKey("Dataset")
        ElseIf Section.Equals(My.Resources.SECTION_CONF_DA) Then
            Return tvPages.ImageList.Images.IndexOfKey("ConfDA_Item")
        ElseIf Section.Equals(TV_PAGE_SNTP_GENERAL) Then
            Return tvPages.ImageList.Images.IndexOfKey("SNTP_General")
        ElseIf Section.Equals(TV_PAGE_EXTREF_UNMAPPED) Then
            Return tvPages.ImageList.Images.IndexOfKey("VirtualInput_Unmapped")
        ElseIf Section.Equals(My.Resources.SECTION_MEASUREMENTS) Then
            Return tvPages.ImageList.Images.IndexOfKey("MeasObj")
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Unlike the other image lookups, this one requires tvPages.ImageList to be set.
    ''' </summary>
    Private Function Get_LogicalNode_image() As Integer
        Return tvPages.ImageList.Images.IndexOfKey("LN")
    End Function

    ''' <summary>
    ''' Counts come from a filtered copy of the working data. IED details always get a row, and
    ''' every other section gets one only if its node exists in the tree. Each row's Tag holds the
    ''' section name.
    ''' </summary>
    Private Sub Update_MCL_Summary(ByRef Node As TreeNode)
        Dim objFilter As New MCLLib.cMCLFilter
        Dim FilteredData As New MCLLib.cMCLData

        objFilter.FilterMCLData(m_MCLDataScratchPad, FilteredData)

        Dim MCLSummary As New MCLLib.cMCLSummary(FilteredData)

        lvSummary.Items.Clear()
        lvSummary.Items.Add(My.Resources.SECTION_IED_DETAILS & ": " & MCLSummary.IEDName, Get_section_image(My.Resources.SECTION_IED_DETAILS)).Tag = My.Resources.SECTION_IED_DETAILS
        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_COMMS, True) IsNot Nothing Then
            lvSummary.Items.Add(My.Resources.SECTION_COMMS & ": " & MCLSummary.Communications, Get_section_image(My.Resources.SECTION_COMMS)).Tag = My.Resources.SECTION_COMMS
        End If
        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_SNTP, True) IsNot Nothing Then
            ' IIf evaluates both branches. The singular word is used only for exactly one, so zero
            ' servers reads as plural.
            lvSummary.Items.Add(My.Resources.SECTION_SNTP & ": " & MCLSummary.NumConfiguredSNTP.ToString & " " & CStr(IIf(MCLSummary.NumConfiguredSNTP <> 1, My.Resources.VALUE_SERVERS, My.Resources.VALUE_SERVER)) & " " & My.Resources.VALUE_CONFIGURED, Get_section_image(My.Resources.SECTION_SNTP)).Tag = My.Resources.SECTION_SNTP
        End If
        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_DATASETS, True) IsNot Nothing Then
            lvSummary.Items.Add(My.Resources.SECTION_DATASETS & ": " & MCLSummary.NumConfiguredDatasets.ToString, Get_section_image(My.Resources.SECTION_DATASETS)).Tag = My.Resources.SECTION_DATASETS
        End If
        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_GOOSE_PUBLISHING, True) IsNot Nothing Then
            lvSummary.Items.Add(My.Resources.SECTION_GOOSE_PUBLISHING & ": " & MCLSummary.NumConfiguredGoCB.ToString & " " & My.Resources.VALUE_CONFIGURED, Get_section_image(My.Resources.SECTION_GOOSE_PUBLISHING)).Tag = My.Resources.SECTION_GOOSE_PUBLISHING
        End If
        ' The SB and PB rows reuse the general publishing image.
        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_GOOSE_PUBLISHING_SB, True) IsNot Nothing Then
            lvSummary.Items.Add(My.Resources.SECTION_GOOSE_PUBLISHING_SB & ": " & MCLSummary.NumConfiguredGoCB_SB.ToString & " " & My.Resources.VALUE_CONFIGURED, Get_section_image(My.Resources.SECTION_GOOSE_PUBLISHING)).Tag = My.Resources.SECTION_GOOSE_PUBLISHING_SB
        End If
        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_GOOSE_PUBLISHING_PB, True) IsNot Nothing Then
            lvSummary.Items.Add(My.Resources.SECTION_GOOSE_PUBLISHING_PB & ": " & MCLSummary.NumConfiguredGoCB_PB.ToString & " " & My.Resources.VALUE_CONFIGURED, Get_section_image(My.Resources.SECTION_GOOSE_PUBLISHING)).Tag = My.Resources.SECTION_GOOSE_PUBLISHING_PB
        End If

        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_GOOSE_SUBSCRIBE, True) IsNot Nothing Then
            ' The unmapped count is read from the unfiltered working copy, while the configured
            ' count comes from the filtered summary.
            lvSummary.Items.Add(My.Resources.SECTION_GOOSE_SUBSCRIBE & ": " & MCLSummary.NumConfiguredExtRefs.ToString & " " & My.Resources.VALUE_CONFIGURED & " (" & m_MCLDataScratchPad.ExternalBinding.Unmapped_signals.Length.ToString & " " & My.Resources.VALUE_UNMAPPED & ")", Get_section_image(My.Resources.SECTION_GOOSE_SUBSCRIBE)).Tag = My.Resources.SECTION_GOOSE_SUBSCRIBE
        End If

        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_SMV, True) IsNot Nothing Then
            lvSummary.Items.Add(My.Resources.SECTION_SMV & ": " & MCLSummary.NumConfiguredSMV.ToString & " " & My.Resources.VALUE_CONFIGURED, Get_section_image(My.Resources.SECTION_GOOSE_SUBSCRIBE)).Tag = My.Resources.SECTION_SMV
        End If


        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_RCB, True) IsNot Nothing Then
            lvSummary.Items.Add(My.Resources.SECTION_RCB & ": " & MCLSummary.NumConfiguredRCB.ToString & " " & My.Resources.VALUE_CONFIGURED, Get_section_image(My.Resources.SECTION_RCB)).Tag = My.Resources.SECTION_RCB
        End If

        If Find_Browser_treeview_Node(tvPages.Nodes, TV_PAGE_CTL_OBJ, True) IsNot Nothing Then
            lvSummary.Items.Add(TV_PAGE_CTL_OBJ & ": " & MCLSummary.NumConfiguredControlObjs.ToString & " " & My.Resources.VALUE_CONFIGURED, Get_section_image(TV_PAGE_CTL_OBJ)).Tag = TV_PAGE_CTL_OBJ
        End If

        If Find_Browser_treeview_Node(tvPages.Nodes, TV_PAGE_CTL_ORDRUN, True) IsNot Nothing Then
            lvSummary.Items.Add(TV_PAGE_CTL_ORDRUN & ": " & MCLSummary.NumConfiguredOrdRun.ToString & " " & My.Resources.VALUE_CONFIGURED, Get_section_image(TV_PAGE_CTL_ORDRUN)).Tag = TV_PAGE_CTL_ORDRUN
        End If

        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_MEASUREMENTS, True) IsNot Nothing Then
            lvSummary.Items.Add(My.Resources.SECTION_MEASUREMENTS & ": " & MCLSummary.NumConfiguredMeasurements, Get_section_image(My.Resources.SECTION_MEASUREMENTS)).Tag = My.Resources.SECTION_MEASUREMENTS
        End If


        If Find_Browser_treeview_Node(tvPages.Nodes, My.Resources.SECTION_CONF_DA, True) IsNot Nothing Then
            lvSummary.Items.Add(My.Resources.SECTION_CONF_DA & ": " & MCLSummary.NumConfiguredDataAttributes, Get_section_image(My.Resources.SECTION_CONF_DA)).Tag = My.Resources.SECTION_CONF_DA
        End If

    End Sub

    ''' <summary>
    ''' One row is shown per server, including unconfigured ones, numbered from 1 in array order. A
    ''' server shows as configured only when the filter reports it as used.
    ''' </summary>
    Private Sub Update_SNTP_Summary(ByRef Node As TreeNode)
        Dim SNTPServerNum As Integer = 1
        Dim rItem As ListViewItem
        Dim SNTPServerImageIndex As Integer
        Dim SNTPValue As String

        Dim SNTPFont As System.Drawing.Font
        Dim SNTPFontColor As System.Drawing.Color

        lvSNTPSummary.Items.Clear()

        Dim objFilter As New MCLLib.cMCLFilter

        SNTPServerImageIndex = Get_Object_image_for_section(My.Resources.SECTION_SNTP)

        For Each SNTPServer As MCLLib.cSNTPServer In m_MCLDataScratchPad.SNTPConfig.SNTPServers
            SNTPValue = My.Resources.VALUE_NOT_CONFIGURED
            SNTPFont = lvSNTPSummary.Font
            SNTPFontColor = SystemColors.GrayText

            If objFilter.SNTPServerUsed(SNTPServer) Then
                SNTPValue = My.Resources.VALUE_CONFIGURED & " - " & SNTPServer.IPAddress
                SNTPFont = New _
                   Drawing.Font(lvSNTPSummary.Font, _
                                Drawing.FontStyle.Bold)
                SNTPFontColor = SystemColors.WindowText
            End If

            rItem = New ListViewItem(My.Resources.VALUE_EXTERNAL & " " & My.Resources.VALUE_SERVER & " " & SNTPServerNum.ToString & " " & SNTPValue, SNTPServerImageIndex)
            rItem.Font = SNTPFont
            rItem.ForeColor = SNTPFontColor
            lvSNTPSummary.Items.Add(rItem)
            SNTPServerNum = SNTPServerNum + 1
        Next

    End Sub

    Private Sub Update_Publishing_Summary(ByRef Node As TreeNode)
        Dim rItem As ListViewItem
        Dim PublishingConfImageIndex As Integer
        Dim PublishingValue As String
        Dim PubFont As System.Drawing.Font
        Dim PubFontColor As System.Drawing.Color

        Dim objFilter As New MCLLib.cMCLFilter

        lvGOOSEPubSummary.Items.Clear()

        PublishingConfImageIndex = Get_Object_image_for_section(My.Resources.SECTION_GOOSE_PUBLISHING)

        Dim GoCBCheckDelegate As New DCheckGoCBConf(AddressOf objFilter.CheckGoCBConfiguration)

        ' Rejuvenated data uses a different configuration check. Both checks share the same
        ' signature through the delegate.
        If m_MCLDataScratchPad.IsRejuvenated() Then
            GoCBCheckDelegate = New DCheckGoCBConf(AddressOf objFilter.CheckRejGoCBConfiguration)
        End If

        For Each Service As MCLLib.cService In m_MCLDataScratchPad.Publishing.Services
            Dim bSkip As Boolean = False

            ' When the node is not one of the three publishing section nodes, its text is taken as
            ' a control block location, and only services at that location are listed.
            If Not Node.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING) And _
               Not Node.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_SB) And _
               Not Node.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_PB) Then
                ' If we select a non-case set we skip
                bSkip = Not Service.SCL_ControlBlock_Location.Equals(Node.Text)
            End If

            If Not bSkip Then
                PublishingValue = My.Resources.VALUE_NOT_CONFIGURED
                PubFont = lvSNTPSummary.Font
                PubFontColor = SystemColors.GrayText

                Select Case GoCBCheckDelegate(Service, m_MCLDataScratchPad.IEDDetails.IEDName)
                    Case MCLLib.cMCLFilter.GoCBConf.FULLY_CONF
                        PublishingValue = My.Resources.VALUE_FULLY & " " & My.Resources.VALUE_CONFIGURED
                        PubFont = New _
                            Drawing.Font(lvSNTPSummary.Font, _
                                        Drawing.FontStyle.Bold)
                        PubFontColor = SystemColors.WindowText

                    ' A partially configured block keeps the regular font but uses the normal text
                    ' colour, which sets it apart from both other states.
                    Case MCLLib.cMCLFilter.GoCBConf.PARTIALLY_CONF
                        PublishingValue = My.Resources.VALUE_PARTIALLY & " " & My.Resources.VALUE_CONFIGURED
                        PubFontColor = SystemColors.WindowText

                End Select


                Dim GCBName As String = Service.GCBName
                If Service.IsPBSignal Then
                    If m_MCLDataScratchPad.IEDDetails.PBSupported Then
                        ' The suffix marks process bus control blocks, but only when the IED
                        ' supports process bus.
                        GCBName &= PB_GOOSE_PUBLISHING_DISTINCT
                    End If

                End If
                rItem = New ListViewItem(GCBName & " " & PublishingValue, PublishingConfImageIndex)
                ' Tag holds the service object itself, not a copy.
                rItem.Tag = Service
                rItem.Font = PubFont
                rItem.ForeColor = PubFontColor
                ' The SB node lists only services that are not process bus, and the PB node lists
                ' only process bus services. A location node under either of them is narrowed the
                ' same way, and any other node lists everything not skipped above.
                If Node.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_SB) Then
                    If Service.IsPBSignal = False Then
                        lvGOOSEPubSummary.Items.Add(rItem)
                    End If
                ElseIf Node.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_PB) Then
                    If Service.IsPBSignal = True Then
                        lvGOOSEPubSummary.Items.Add(rItem)
                    End If
                Else
                    If Node.Parent IsNot Nothing Then
                        If Node.Parent.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_PB) Then
                            If Service.IsPBSignal = True Then
                                lvGOOSEPubSummary.Items.Add(rItem)
                            End If
                        ElseIf Node.Parent.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_SB) Then
                            If Service.IsPBSignal = False Then
                                lvGOOSEPubSummary.Items.Add(rItem)
                            End If
                        Else
                            lvGOOSEPubSummary.Items.Add(rItem)
                        End If

                    Else
                        lvGOOSEPubSummary.Items.Add(rItem)
                    End If

                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' The unmapped page gets the unmapped list, and any other node gets the mapped list. The page
    ''' name is the section name only for the root subscribe node.
    ''' </summary>
    Private Sub Update_Subscribing_Summary(ByRef Node As TreeNode)

        If Node.Text.Equals(TV_PAGE_EXTREF_UNMAPPED) Then
            Update_ExtRef_Unmapped_Summary(Node, lvGOOSESubSummary)
        Else
            Dim PageName As String = TV_PAGE_EXTREF_MAPPED

            If Node.Text.Equals(My.Resources.SECTION_GOOSE_SUBSCRIBE) Then
                PageName = My.Resources.SECTION_GOOSE_SUBSCRIBE
            End If

            Update_ExtRef_Summary(Node, PageName, lvGOOSESubSummary, MCLLib.eBindingType.GOOSE_SUBSCRIPTION)
        End If
    End Sub

    ''' <summary>
    ''' Fills both the mapped and unmapped lists for the same node.
    ''' </summary>
    Private Sub Update_CombinedSubscribing_Summary(ByRef Node As System.Windows.Forms.TreeNode)
        Update_ExtRef_Summary(Node, My.Resources.SECTION_GOOSE_SUBSCRIBE, lvGOOSESubCmb_Mapped, MCLLib.eBindingType.GOOSE_SUBSCRIPTION)
        Update_ExtRef_Unmapped_Summary(Node, lvGOOSESubCmb_UnMapped)

    End Sub

    Private Sub Update_ControlUniquness_Summary(ByRef Node As TreeNode)
        Update_ExtRef_Summary(Node, TV_PAGE_CTL_ORDRUN, lvCtlOrdRunSummary, MCLLib.eBindingType.UNIQUENESS_OF_CONTROL)

    End Sub

End Class
