Imports System.ComponentModel
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Window

Imports IEC61850_IED_Configurator.frmMCLEditor
Imports IEC61850_IED_Configurator.MCLSectionMC

Imports MCLLib
Imports MyControlLib

Imports Support

Partial Public Class frmMCLEditor
    Inherits Form

#Region "Initialise Treeview Nodes"

    ''' <summary>
    ''' The summary and general nodes are added even with no servers. With zero servers the stratum
    ''' and server name lists stay empty because of the early exit.
    ''' </summary>
    Private Sub Initialise_SNTP(ByRef IED_Node As TreeNode)
        Dim Count As Integer = 1

        Initialise_SNTP_TimeServer(True)

        'Create SNTP nodes
        Dim SectionImage As Integer = Get_section_image(My.Resources.SECTION_SNTP)
        Dim ObjectImage As Integer = Get_Object_image_for_section(My.Resources.SECTION_SNTP)
        Dim ObjectImageGeneral As Integer = Get_Object_image_for_section(TV_PAGE_SNTP_GENERAL)

        Dim SNTPNode As New TreeNode(My.Resources.SECTION_SNTP, SectionImage, SectionImage)
        SNTPNode.Tag = gmpSNTP_Summary
        IED_Node.Nodes.Add(SNTPNode)

        Dim SNTPNodeGeneral As New TreeNode(TV_PAGE_SNTP_GENERAL, ObjectImageGeneral, ObjectImageGeneral)
        SNTPNodeGeneral.Tag = gmpSNTP_General
        SNTPNode.Nodes.Add(SNTPNodeGeneral)

        'Add to treeview
        If m_MCLDataScratchPad.SNTPConfig.SNTPServers.Length = 0 Then Exit Sub
        For Each Server As cSNTPServer In m_MCLDataScratchPad.SNTPConfig.SNTPServers
            ' Numbering starts at 1 and follows the order of SNTPServers, e.g. the third server
            ' ends in " 3".
            Dim Page As New TreeNode(My.Resources.VALUE_EXTERNAL & " " & My.Resources.VALUE_SERVER & " " & Count.ToString, ObjectImage, ObjectImage)
            Page.Tag = gmpSNTP
            SNTPNode.Nodes.Add(Page)
            Count += 1
        Next

        'Load ComboBox
        For Each item As enumSNTP_AcceptedStratum In [Enum].GetValues(GetType(enumSNTP_AcceptedStratum))
            ' Enum.GetValues returns values in ascending order, so list positions follow the enum
            ' values.
            cmbSNTP_Stratum.Items.Add(Get_enum_description_from_attr(CType(item, Object)))
        Next

        'Load SNTP Server names
        Dim SNTPServerNamesExtracted As Boolean = True
        If Not String.IsNullOrEmpty(m_Source_SCL_filename) Then
            Dim Servers() As SCLLib.cSNTPServer = (New SCLLib.cSCL(m_Source_SCL_filename)).ExtractSNTPServers
            If Servers.Length > 0 Then
                For Each Entry As SCLLib.cSNTPServer In Servers
                    Dim TimeServer As New cTimeServer(Entry.IEDName, Entry.APName, Entry.SubNetworkName, Entry.IPAddress)
                    cmbSNTP_Name.Items.Add(TimeServer)
                Next
            Else
                SNTPServerNamesExtracted = False
            End If
        Else
            SNTPServerNamesExtracted = False
        End If

        ' DropDown style lets the placeholder text be shown and a name be typed. A DropDownList
        ' only shows text that is one of its items.
        If Not SNTPServerNamesExtracted Then
            cmbSNTP_Name.DropDownStyle = ComboBoxStyle.DropDown
            cmbSNTP_Name.Text = My.Resources.VALUE_NO_INFO_AVAILABLE
        End If
    End Sub

    Private Sub Initialise_SNTP_TimeServer(ByVal MCLSupported As Boolean)
        Dim TimeServerSupported As Boolean = True
        'Time server condition checks:
        'IF ICD is available AND there is no P2 time server in SERVICES THEN not show Time server group panel 
        If Not String.IsNullOrEmpty(m_Associated_ICD_file) Then
            Dim SCL As New SCLLib.cSCL(m_Associated_ICD_file)
            Dim IED As SCLLib.cIEDIdentification() = SCL.GenerateIEDSummary
            ' Reads the capability of the first IED in the summary only. The summary must hold at
            ' least one IED.
            TimeServerSupported = CBool(SCL.GetTimeServerCapability(IED(0).IEDName))
        End If

        ' Hides the group and returns, so MCLSupported and the clock source controls are left
        ' untouched.
        If Not TimeServerSupported Then
            cgbSNTPServerOp.Visible = False
            Exit Sub
        End If

        ' Initialise_SNTP always passes True, so all three controls are shown in that path.
        cgbSNTPServerOp.Visible = MCLSupported
        lblSNTP_IsClkSrc.Visible = MCLSupported
        chkSNTP_IsClockSrc.Visible = MCLSupported

    End Sub

    Private Sub Initialise_GOOSEPublishing(ByRef IED_Node As TreeNode)
        If m_MCLDataScratchPad.Publishing.Services.Length = 0 Then Exit Sub

        Dim SectionImage As Integer = Get_section_image(My.Resources.SECTION_GOOSE_PUBLISHING)
        Dim ObjectImage As Integer = Get_Object_image_for_section(My.Resources.SECTION_GOOSE_PUBLISHING)

        Dim GoosePublishSummary As New TreeNode(My.Resources.SECTION_GOOSE_PUBLISHING, SectionImage, SectionImage)
        GoosePublishSummary.Tag = gmpGOOSEPublish_Summary
        IED_Node.Nodes.Add(GoosePublishSummary)

        Dim GOOSEPage As String
        For Each GCB As cService In m_MCLDataScratchPad.Publishing.Services
            Dim LogicalNodeLocation As String = GCB.SCL_ControlBlock_Location
            Dim LogicalNode As TreeNode = Initialise_LogicalNode_entry(GoosePublishSummary, LogicalNodeLocation, gmpGOOSEPublish_Summary)

            GOOSEPage = GCB.GCBName

            ' The suffix is added only when both the signal and the device allow it. The node text
            ' then differs from GCBName.
            If GCB.IsPBSignal AndAlso m_MCLDataScratchPad.IEDDetails.PBSupported Then
                GOOSEPage = GOOSEPage & PB_GOOSE_PUBLISHING_DISTINCT
            End If

            Dim GOOSENode As New TreeNode(GOOSEPage, ObjectImage, ObjectImage)
            GOOSENode.Tag = gmpGOOSEPublish

            LogicalNode.Nodes.Add(GOOSENode)
        Next
    End Sub

    Private Sub PopulateUnitsEnum()
        Dim SCL As New SCLLib.cSCL(m_Source_SCL_filename)
        Dim Multiplier As SCLLib.cEnumAttr = Nothing

        ' New instances on every call discard entries from any earlier call.
        m_MultiplierEnum = New cConf_DA.cEnumValues
        m_SIUnitEnum = New cConf_DA.cEnumValues

        'Get the Enumerated type name - Spec does not define entities - will be the same across all devices
        Dim EnumName As String = String.Empty
        Dim DAPath As SCLLib.cPath = Nothing
        Dim ANLNName() As String = SCL.GetSplitBindableTypeLNName(m_IED.IEDName, m_IED.APName, "ANI")
        ' Falls back to the fixed prefix, class and instance when the class or instance name is
        ' empty.
        If String.IsNullOrEmpty(ANLNName(1)) Or String.IsNullOrEmpty(ANLNName(2)) Then
            'Just use first instance of discrete input LN - below will return If > then
            ANLNName(0) = "Gos"
            ANLNName(1) = "GGIO"
            ANLNName(2) = "3"
        End If
        Dim LDevices() As SCLLib.cLogicalDeviceID = SCL.GetLogicalDevices(m_IED.IEDName, m_IED.APName)
        ' The first logical device that resolves an enumerated type name wins.
        For Each LDevice As SCLLib.cLogicalDeviceID In LDevices
            DAPath = New SCLLib.cPath
            DAPath.LD.Inst = LDevice.Inst
            DAPath.LN.Prefix = ANLNName(0)
            DAPath.LN.LNClass = ANLNName(1)
            DAPath.LN.Inst = ANLNName(2)
            DAPath.DOName = "AnIn1"     'Unit defined in DO but DA to DA - Naming from spec
            DAPath.DAName = "units.multiplier"

            SCL.GetDataElementType(m_IED.IEDName, DAPath, EnumName, "")
            If Not String.IsNullOrEmpty(EnumName) Then Exit For
        Next

        For Each Value As SCLLib.cEnumAttr In SCL.ExtractEnumeratedType(EnumName)
            Multiplier = Value
            m_MultiplierEnum.AddItem(Multiplier.Ordinal, Multiplier.Text)
        Next

        'Get Enum name for SI units - Should be same as multipler above - use path from above replacing name
        EnumName = ""
        ' Reuses the path from the last logical device tried, changing only the attribute, e.g.
        ' "units.multiplier" becomes "units.SIUnit". It needs at least one logical device, since
        ' DAPath is Nothing otherwise.
        DAPath.DAName = DAPath.DAName.Replace("multiplier", "SIUnit")
        SCL.GetDataElementType(m_IED.IEDName, DAPath, EnumName, "")

        For Each Value As SCLLib.cEnumAttr In SCL.ExtractEnumeratedType(EnumName)
            Multiplier = Value
            m_SIUnitEnum.AddItem(Multiplier.Ordinal, Multiplier.Text)
        Next

        'Load unit control
        m_MultiplierEnum.BuildForDisplay(cmbAnIpMultiplier, True)
        m_SIUnitEnum.BuildForDisplay(cmbAnIpSIUnit, True)
    End Sub

    ''' <summary>
    ''' Exits only when there are neither mapped nor unmapped signals. The three selection lists
    ''' are therefore filled when at least one signal exists.
    ''' </summary>
    Private Sub Initialise_ExternalBinding(ByRef IED_Node As TreeNode)
        If m_MCLDataScratchPad.ExternalBinding.Mapped_signals.Length = 0 AndAlso m_MCLDataScratchPad.ExternalBinding.Unmapped_signals.Length = 0 Then Exit Sub

        Dim Version_Obj As New cMCL_version_validator(m_MCLDataScratchPad.Version)

        'Populate data types
        If m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1 Then
            ' The supported data types come from a different source for ED1 than for later
            ' editions.
            cmbExtRefDataType.Items.AddRange(cMCB.GetExtRefSupportedDataTypes.ToArray)
        Else
            cmbExtRefDataType.Items.AddRange(SCLLib.cSCL.GetExtRefSupportedDataTypes.ToArray)
        End If

        For Each Expression As enumExpression In [Enum].GetValues(GetType(enumExpression))
            Dim ExpressionText As String = Get_enum_description_from_attr(CType(Expression, Object))
            cmbExtRefExpression.Items.Add(ExpressionText)
        Next

        For Each DefValue As enumDefaultValue In [Enum].GetValues(GetType(enumDefaultValue))
            Dim Value As String = Get_enum_description_from_attr(CType(DefValue, Object))
            cmbExtRefDefault.Items.Add(Value)
        Next

        ' Unit lists are only loaded for editions other than ED1.
        If Not m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1 Then PopulateUnitsEnum()

        Dim SectionImage As Integer = Get_section_image(My.Resources.SECTION_GOOSE_SUBSCRIBE)
        Dim ObjectImage As Integer = Get_Object_image_for_section(My.Resources.SECTION_GOOSE_SUBSCRIBE)

        Dim ExternalReferenceSummary As New TreeNode(My.Resources.SECTION_GOOSE_SUBSCRIBE, SectionImage, SectionImage)
        ' Key and text are the same, so the node can be looked up by its caption.
        Dim GOOSESubscribingMapped As TreeNode = ExternalReferenceSummary.Nodes.Add(TV_PAGE_EXTREF_MAPPED,
                                                                                    TV_PAGE_EXTREF_MAPPED,
                                                                                    SectionImage, SectionImage)

        'Populate the subscribing tree with MAPPED items (ExtRef and goose dataset){Sorted By IED}
        For Each ExtRef As cSignal In m_MCLDataScratchPad.ExternalBinding.Mapped_signals
            ' Only binary and analogue input signals are placed here. Control or run signals are
            ' shown under Controls, and other binding types are skipped.
            If ExtRef.Binding_type = eBindingType.VIRTUAL_INPUTS Then
                Dim NodeText As String = ExtRef.SCL_LN_Location
                Dim IEDNode As TreeNode = Initialise_LogicalNode_entry(GOOSESubscribingMapped, NodeText, gmpGOOSESubscribe_Summary)

                'Create node for extref here as object can be created/deleted
                Dim ExtRefChildNode As New TreeNode(GetDestinationPath(ExtRef), ObjectImage, ObjectImage)
                ExtRefChildNode.Tag = gmpGOOSESubscribe
                IEDNode.Nodes.Add(ExtRefChildNode)

            ElseIf ExtRef.Binding_type = eBindingType.ANALOG_INPUTS Then
                Dim NodeText As String = ExtRef.SCL_LN_Location
                Dim IEDNode As TreeNode = Initialise_LogicalNode_entry(GOOSESubscribingMapped, NodeText, gmpGOOSESubscribe_Summary)

                'Create node for extref here as object can be created/deleted
                Dim ExtRefChildNode As New TreeNode(GetDestinationPath(ExtRef), ObjectImage, ObjectImage)
                ' Analogue signals get their own tag so they open a different page from binary
                ' inputs.
                ExtRefChildNode.Tag = gmpAnalogGOOSE
                IEDNode.Nodes.Add(ExtRefChildNode)


            End If
        Next

        'Add nodes
        If Not GOOSESubscribingMapped.Nodes.Count = 0 OrElse Not m_MCLDataScratchPad.ExternalBinding.Unmapped_signals.Length = 0 Then
            ' The summary joins the tree when it has mapped children or unmapped signals exist.
            ' Its tag becomes the combined summary when unmapped signals also exist.
            GOOSESubscribingMapped.Tag = gmpGOOSESubscribe_Summary
            If m_MCLDataScratchPad.ExternalBinding.Unmapped_signals.Length = 0 Then
                ExternalReferenceSummary.Tag = gmpGOOSESubscribe_Summary
            Else
                ExternalReferenceSummary.Tag = gmpGOOSESubCombined_Summary
            End If
            IED_Node.Nodes.Add(ExternalReferenceSummary)
        End If

        'Populate the subscribing tree with UNMAPPED items (ExtRef and goose dataset)
        If m_MCLDataScratchPad.ExternalBinding.Unmapped_signals.Length = 0 Then Exit Sub
        ' The unmapped node is attached to the subscribing summary, next to the mapped node.
        Dim GOOSESubscribingUnMapped As TreeNode = Initialise_ExternalBinding_Unmapped_Node(ExternalReferenceSummary)
        For Each ExtRef As cSignal In m_MCLDataScratchPad.ExternalBinding.Unmapped_signals
            Initialise_ExternalBinding_Create_Unmapped_entry(GOOSESubscribingUnMapped, ExtRef.SrcPath)
        Next
    End Sub

    Private Function GetDestinationPath(ByVal ExtRef As cSignal) As String
        Dim DestPath As String

        ' More than four backslash-separated parts selects DestPath_DA, e.g. "A\B\C\D\E" (five
        ' parts). "A\B\C\D" (four parts) keeps DestPath.
        If ExtRef.DestPath.Split(CChar("\")).Length > 4 Then
            'Should be version 11 - at older version will only be set in Dest_Path
            DestPath = ExtRef.DestPath_DA
        Else
            DestPath = ExtRef.DestPath
        End If

        Return DestPath
    End Function

    Private Function Initialise_ExternalBinding_Unmapped_Node(ByRef Parent As TreeNode) As TreeNode
        Dim SectionImage As Integer = Get_section_image(My.Resources.SECTION_GOOSE_SUBSCRIBE)

        Dim GOOSESubscribingUnMapped As TreeNode = Parent.Nodes.Add(TV_PAGE_EXTREF_UNMAPPED,
                                                                    TV_PAGE_EXTREF_UNMAPPED,
                                                                    SectionImage, SectionImage)
        GOOSESubscribingUnMapped.Tag = gmpGOOSESubscribe_Summary
        Return GOOSESubscribingUnMapped
    End Function

    ''' <summary>
    ''' The new node is returned so the caller can select or edit it.
    ''' </summary>
    Private Function Initialise_ExternalBinding_Create_Unmapped_entry(ByRef Parent As TreeNode, ByVal SrcPath As String) As TreeNode
        Dim ObjectImage As Integer = Get_Object_image_for_section(TV_PAGE_EXTREF_UNMAPPED)

        'Add an entry to parent node
        Dim Node As New TreeNode(SrcPath, ObjectImage, ObjectImage)
        Node.Tag = gmpGOOSESub_Unmapped
        Parent.Nodes.Add(Node)
        Return Node
    End Function

    ''' <summary>
    ''' The whole sampled value section exists only when the device reports PB support.
    ''' </summary>
    Private Sub Initialise_SMV_configuration(ByRef IED_Node As TreeNode)
        If Not m_MCLDataScratchPad.IEDDetails.PBSupported Then
            Exit Sub
        End If
        Dim SectionImage As Integer = Get_section_image(My.Resources.SECTION_GOOSE_SUBSCRIBE)

        Dim SMV_section As New TreeNode(My.Resources.SECTION_SMV, SectionImage, SectionImage)
        SMV_section.Tag = gmpSMV_ChannelInformation
        IED_Node.Nodes.Add(SMV_section)

        Dim SMV_ChannelInformation As New TreeNode(My.Resources.SECTION_CHANNEL_INFORMATION, SectionImage, SectionImage)
        SMV_ChannelInformation.Tag = gmpSMV_ChannelInformation
        SMV_section.Nodes.Add(SMV_ChannelInformation)

        For Each Entry As cMU_Definition In m_MCLDataScratchPad.SampleValueSubscribing.MUDefinitions

            Dim Child As New TreeNode(Entry.Type, SectionImage, SectionImage)
            Child.Tag = gmpSMV_ChannelInformation
            SMV_section.Nodes.Add(Child)

        Next
        SMVMainControlPanel.ColumnCount = 1
        ' The extra row is for the header, which sits above one row per definition.
        SMVMainControlPanel.RowCount = m_MCLDataScratchPad.SampleValueSubscribing.Definitions.Length + 1

        'Ensure add button has enough space at end to also display no of analog channels on right corner of group box
        'NB When changing the location or size of groupbox the added Win controls could become hidden.
        'Make sure groupbox contains all controls and values visible and fully accessible!

        cgbSMVPanel.Location = New Point(MCL_EDITED_MAXTEXTLENGTH, 30)
        ' 35 pixels per row plus 10, e.g. 4 definitions give 5 rows and a height of 185.
        cgbSMVPanel.Height = 35 * SMVMainControlPanel.RowCount + 10

        ' Placed below the channel rows. With 5 rows the top is at 50 + 175 = 225.
        cgbSMVMUInformation.Location = New Point(0, 50 + 35 * SMVMainControlPanel.RowCount)

        Dim SMVIndex As Integer = 0
        ''NB First row/slot used for Main SMV detail header - only needed once
        SMVIndex = 2
        Dim Header As New ctlAnalogChannelParametersHeader
        SMVMainControlPanel.Controls.Add(Header, 1, 1)

        For Each SMV As cSample_Value_Subscribing In m_MCLDataScratchPad.SampleValueSubscribing.Definitions
            SMVMainControlPanel.Controls.Add(PrepareSMVDataRow(SMV), 1, SMVIndex)
            SMVIndex += 1
        Next

        ' AddHandler adds another subscription on every call. This method must run once per load,
        ' or each edit raises the handlers twice.
        AddHandler CtrlMUConfiguration.tbMAC.FieldChangedEvent, AddressOf SomethingHasChanged_MACAddress
        AddHandler CtrlMUConfiguration.tbApplicationId.ValueChanged, AddressOf SomethingHasChanged
        AddHandler CtrlMUConfiguration.tbSampleValue.TextChanged, AddressOf SomethingHasChanged
        AddHandler CtrlMUConfiguration.tbConfRev.ValueChanged, AddressOf SomethingHasChanged
    End Sub

    Private Function PrepareSMVDataRow(ByRef SMV As cSample_Value_Subscribing) As ctlAnalogChannelParameters
        Dim SMV_Dats_ctrl As New ctlAnalogChannelParameters(m_MCLDataScratchPad.SampleValueSubscribing.MUDefinitions, SMV)
        SMV_Dats_ctrl.lblElementName.Text = "Element Name:" & SMV.Name
        ' Index lists are set by item directly. Operator and MU lists are matched by key.
        SMV_Dats_ctrl.tbIndex1.SelectedItem = SMV.Index
        SetComboBoxList(SMV_Dats_ctrl.tbOperator, SMV.Operation)
        SetComboBoxList(SMV_Dats_ctrl.tbMU1, SMV.MuNumber)
        SetComboBoxList(SMV_Dats_ctrl.tbMU2, SMV.Extended_MU)
        SMV_Dats_ctrl.tbIndex2.SelectedItem = SMV.Extended_Index

        AddHandler SMV_Dats_ctrl.tbMU1.SelectedValueChanged, AddressOf SomethingHasChanged
        AddHandler SMV_Dats_ctrl.tbIndex1.SelectedValueChanged, AddressOf SomethingHasChanged
        AddHandler SMV_Dats_ctrl.tbOperator.SelectedValueChanged, AddressOf SomethingHasChanged
        AddHandler SMV_Dats_ctrl.tbMU2.SelectedValueChanged, AddressOf SomethingHasChanged
        AddHandler SMV_Dats_ctrl.tbIndex2.SelectedValueChanged, AddressOf SomethingHasChanged

        ' Operation 3 is reset to 0 on the data object itself, not only in the list, when the
        ' synchronisation check is negative. "And" always evaluates CheckSynchronization. The
        ' change handlers are already attached at this point.
        If SMV.CheckSynchronization < 0 And SMV.Operation = 3 Then

            SMV.Operation = 0
            SetComboBoxList(SMV_Dats_ctrl.tbOperator, SMV.Operation)

        End If

        ' With no extended component only the extra controls are hidden. Their values are still
        ' set above.
        If SMV.ExtCompNum = 0 Then
            SMV_Dats_ctrl.tbOperator.Visible = False
            SMV_Dats_ctrl.tbMU2.Visible = False
            SMV_Dats_ctrl.tbIndex2.Visible = False

        End If

        Return SMV_Dats_ctrl
    End Function

    ''' <summary>
    ''' Items are matched numerically after CDbl, so "3" and "3.0" pick the same item. A non-numeric
    ''' value throws, and no match leaves the selection as it was.
    ''' </summary>
    Private Sub SetComboBoxList(ByRef list As ComboBox, ByVal itemValue As String)
        For Each value As ComboBoxCustomItem In list.Items
            If value.Key = CDbl(itemValue) Then
                list.SelectedItem = value
                Exit Sub
            End If
        Next
    End Sub

    Private Sub UpdateSampleValueSubscribingTab(ByVal NodeText As String)
        'Populate combo boxes       Update controls for selected MU
        Dim CurrentStateBlockChange As Boolean = m_BlockChangeMarker
        If Not CurrentStateBlockChange Then m_BlockChangeMarker = True

        SetAnalogChannelParametersAvailability(NodeText)

        ' The section node, the channel information node and every MU node share one tag. Only the
        ' node text tells an MU node apart from the two section captions.
        If Not NodeText.Equals(My.Resources.SECTION_SMV) AndAlso
            Not NodeText.Equals(My.Resources.SECTION_CHANNEL_INFORMATION) Then

            cgbSMVMUInformation.Visible = True
            cgbSMVMUInformation.CaptionText = NodeText & " configuration"

            SetMUxAvailability(NodeText)
        Else
            cgbSMVMUInformation.Visible = False

        End If

        m_BlockChangeMarker = CurrentStateBlockChange
    End Sub

    Private Sub SetAnalogChannelParametersAvailability(ByVal NodeText As String)
        ' Rows are editable only on the section or channel information nodes and in manual edit
        ' mode.
        Dim Editable As Boolean = (NodeText.Equals(My.Resources.SECTION_CHANNEL_INFORMATION) OrElse NodeText.Equals(My.Resources.SECTION_SMV)) AndAlso In_Manual_edit_mode()
        For Each DataRow As Control In SMVMainControlPanel.Controls
            ' Exact type comparison, so controls derived from these types are not matched.
            If DataRow.GetType Is GetType(ctlAnalogChannelParameters) Then
                For Each Child As Control In DataRow.Controls
                    If Child.GetType Is GetType(ComboBox) OrElse Child.GetType Is GetType(ComboBoxIndex) Then
                        Child.Enabled = Editable
                        If Editable Then
                            Child.BackColor = Color.White
                        Else
                            Child.BackColor = Color.LightGray
                        End If

                    End If
                Next

            End If

        Next

    End Sub

    ''' <summary>
    ''' Every MU whose Type equals the node text is written. With duplicates the last one is what
    ''' remains shown.
    ''' </summary>
    Private Sub SetMUxAvailability(ByVal NodeText As String)
        For Each MU As cMU_Definition In m_MCLDataScratchPad.SampleValueSubscribing.MUDefinitions
            If MU.Type.Equals(NodeText) Then
                CtrlMUConfiguration.tbMAC.Text = MU.MacAddress

                ReadWriteHelper.WriteNumberValue(CtrlMUConfiguration.tbApplicationId, MU.ApplicationId, Nothing)

                CtrlMUConfiguration.tbSampleValue.Text = MU.SMVIdentifier
                CtrlMUConfiguration.tbConfRev.Value = MU.ConfigurationRevision

                ' Fields are only ever enabled here, never disabled.
                If In_Manual_edit_mode() Then
                    CtrlMUConfiguration.tbMAC.Enabled = True
                    CtrlMUConfiguration.tbApplicationId.Enabled = True
                    CtrlMUConfiguration.tbSampleValue.Enabled = True
                    CtrlMUConfiguration.tbConfRev.Enabled = True
                End If

            End If
        Next
    End Sub

    Private Sub Initialise_RCB_configuration(ByRef IED_Node As TreeNode)
        ' No report section when report blocks are not configurable. The summary is added only
        ' when it has children.
        If Not m_MCLDataScratchPad.ReportControlBlock.Are_configurable Then Exit Sub

        Dim SectionImage As Integer = Get_section_image(My.Resources.SECTION_RCB)
        Dim ObjectImage As Integer = Get_Object_image_for_section(My.Resources.SECTION_RCB)

        Dim RCBSummary As New TreeNode(My.Resources.SECTION_RCB, SectionImage, SectionImage)
        RCBSummary.Tag = gmpRCB_Summary

        For Each RCB As cReport_Control_Block In m_MCLDataScratchPad.ReportControlBlock.Definitions
            Dim LogicalNodeLocation As String = RCB.SCL_ControlBlock_Location
            Dim LogicalNode As TreeNode = Initialise_LogicalNode_entry(RCBSummary, LogicalNodeLocation, gmpRCB_Summary)

            Dim RCBNode As New TreeNode(RCB.SCL_Name, ObjectImage, ObjectImage)
            RCBNode.Tag = gmpReporting
            LogicalNode.Nodes.Add(RCBNode)
        Next

        'Add nodes
        If Not RCBSummary.Nodes.Count = 0 Then
            IED_Node.Nodes.Add(RCBSummary)
        End If
    End Sub

    ''' <summary>
    ''' Exits when there are no control objects. Ordered-run signals are then not shown either.
    ''' </summary>
    Private Sub Initialise_Controls_configuration(ByRef IED_Node As TreeNode)
        If m_MCLDataScratchPad.Control_objects.Definitions.Length = 0 Then Exit Sub

        Dim CTLSectionImage As Integer = Get_section_image(My.Resources.SECTION_CONTROLS)
        Dim CTLObjectImage As Integer = Get_Object_image_for_section(TV_PAGE_CTL_OBJ)

        Dim TreeControlSummary As New TreeNode(My.Resources.SECTION_CONTROLS, CTLSectionImage, CTLSectionImage)
        TreeControlSummary.Tag = gmpControl_Summary

        'CONTROL - Orderd run
        Dim OrderdRunSectionImage As Integer = Get_section_image(TV_PAGE_CTL_ORDRUN)
        ' Ordered-run entries use the subscribing image, not a control image.
        Dim OrderdRunObjectImage As Integer = Get_Object_image_for_section(My.Resources.SECTION_GOOSE_SUBSCRIBE)

        ' Tagged only when it gets children.
        Dim TreeControlOrderdRunSummary As New TreeNode(TV_PAGE_CTL_ORDRUN, OrderdRunSectionImage, OrderdRunSectionImage)

        'CONTROL - Objects
        Dim TreeControlObjectsSummary As New TreeNode(TV_PAGE_CTL_OBJ, CTLObjectImage, CTLObjectImage)
        TreeControlObjectsSummary.Tag = gmpControlObj_Summary


        For Each Item As enumDefaultValue In [Enum].GetValues(GetType(enumDefaultValue))
            Dim Value As String = Get_enum_description_from_attr(CType(Item, Object))
            cmbControlOrdRun_Def_value.Items.Add(Value)
        Next

        For Each Cntrl As cControl_object In m_MCLDataScratchPad.Control_objects.Definitions
            'Flag all control objects that are not read only - automatically discovered as per spec
            If Not Cntrl.ReadOnly Then
                Dim LogicalNodeLocation As String = Cntrl.SCL_Location
                Dim LogicalNode As TreeNode = Initialise_LogicalNode_entry(TreeControlObjectsSummary,
                                                                          LogicalNodeLocation, gmpControlObj_Summary)

                Dim Page As New TreeNode(Cntrl.SCL_Name, CTLObjectImage, CTLObjectImage)
                Page.Tag = gmpControlObj
                LogicalNode.Nodes.Add(Page)
            End If
        Next

        'Add nodes
        If Not TreeControlObjectsSummary.Nodes.Count = 0 Then
            TreeControlSummary.Nodes.Add(TreeControlObjectsSummary)
        End If

        'Now add any received ExtRef on logical nodes
        For Each ExtRef As cSignal In m_MCLDataScratchPad.ExternalBinding.Mapped_signals
            ' Control or run signals are shown here rather than under subscribing.
            If ExtRef.Binding_type = eBindingType.UNIQUENESS_OF_CONTROL Then
                Dim NodeText As String = ExtRef.SCL_LN_Location
                Dim OrderdRunIEDNode As TreeNode = Initialise_LogicalNode_entry(TreeControlOrderdRunSummary, NodeText, gmpCtlOrdRun_Summary)

                'Create node for extref here as object can be created/deleted
                Dim ExtRefChildNode As New TreeNode(GetDestinationPath(ExtRef), OrderdRunObjectImage, OrderdRunObjectImage)
                ExtRefChildNode.Tag = gmpControlUniqueness
                OrderdRunIEDNode.Nodes.Add(ExtRefChildNode)
            End If
        Next

        'Add nodes
        If Not TreeControlOrderdRunSummary.Nodes.Count = 0 Then
            TreeControlOrderdRunSummary.Tag = gmpCtlOrdRun_Summary
            TreeControlSummary.Nodes.Add(TreeControlOrderdRunSummary)
        End If

        ' The Controls section is added only when an objects or ordered-run child was added.
        If Not TreeControlSummary.Nodes.Count = 0 Then
            IED_Node.Nodes.Add(TreeControlSummary)
        End If

    End Sub

#End Region

End Class
