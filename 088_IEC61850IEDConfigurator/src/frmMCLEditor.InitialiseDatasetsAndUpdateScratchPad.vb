Option Strict Off
Option Explicit On

Imports IEC61850_IED_Configurator.cFileOperations
Imports IEC61850_IED_Configurator.cNetxConfiguratorOperations
Imports IEC61850_IED_Configurator.cSystemCaseExplorerMode
Imports IEC61850_IED_Configurator.frmPhasorReportingTool
Imports SCLLib
Imports MCLLib
Imports CommunicationsLib
Imports IEDCommon
Imports CollapsibleControlsLib.Controls
Imports CommonsLib

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Initialises the datasets into panel manager
    ''' </summary>
    ''' <remarks>
    ''' Process link with the IEC61850_Creator
    ''' </remarks>
    Private Sub Initialise_Datasets(ByRef IED_Node As TreeNode)
        If (m_MCLDataScratchPad.Dataset.Are_configurable) Then
            ' Under Option Strict Off, a non-zero Length counts as True. The section is therefore
            ' shown when definitions exist, or, even with none, when an ICD file is associated.
            If Not String.IsNullOrEmpty(m_Associated_ICD_file) OrElse m_MCLDataScratchPad.Dataset.Definitions.Length Then
                Dim imgIdx As Integer = Get_section_image(My.Resources.SECTION_DATASETS)
                Dim DatasetSection_node As New TreeNode(My.Resources.SECTION_DATASETS, imgIdx, imgIdx)
                DatasetSection_node.Tag = gmpDataset_Summary

                For Each Dataset_def As cDataset In m_MCLDataScratchPad.Dataset.Definitions
                    ' Datasets at the same SCL location share one LN node, because
                    ' Initialise_LogicalNode_entry reuses a matching child.
                    Initialise_Dataset_Create_node(DatasetSection_node, Dataset_def.SCL_Dataset_Location, Dataset_def.SCL_Name)
                Next

                IED_Node.Nodes.Add(DatasetSection_node)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Initialises the dataset into panel manager
    ''' </summary>
    ''' <param name="ParentNode">The parent node to attach the new child node to</param>
    ''' <param name="SCL_Location">The SCL location into the SCL file of the object</param>
    ''' <param name="Dataset_SCL_Name">The dataset SCL name attribute</param>
    Private Sub Initialise_Dataset_Create_node(ByRef ParentNode As TreeNode, ByVal SCL_Location As String, Dataset_SCL_Name As String)
        Dim Ln_node As TreeNode
        Dim imgIdx As Integer

        'Create the LN node
        Ln_node = Initialise_LogicalNode_entry(ParentNode, SCL_Location, gmpDataset_Summary)
        'Create the object node
        imgIdx = Get_Object_image_for_section(My.Resources.SECTION_DATASETS)
        ' The dataset name is used as both the node key and the text. The gmpDataset tag is what
        ' routes the node to UpdateScratchPad_Dataset when saving.
        Ln_node.Nodes.Add(Dataset_SCL_Name, Dataset_SCL_Name, imgIdx, imgIdx).Tag = gmpDataset

    End Sub

    ''' <summary>
    ''' Initialises the dataset relative comboboxes for the publishing sections
    ''' GOOSE datasets and Reports are initialised in the pairs
    ''' </summary>
    ''' <param name="IED_name">is the current IED name</param>
    ''' <param name="ControlBlock_name">the control block to be checked for the dataset references</param>
    Private Sub Initialise_GOOSEPublishing_dataset_refs(ByVal IED_name As String, ByVal ControlBlock_name As String)
        Dim GOOSEMsg As cService
        ' This check guarantees the service loop runs, so GOOSEMsg is not Nothing when the dataset
        ' loop reads it.
        If m_MCLDataScratchPad.Publishing.Services.Length > 0 Then

            'remove the suffix to the distinct star netwotk publishing
            ControlBlock_name = ReplaceLastOccurrence(ControlBlock_name, PB_GOOSE_PUBLISHING_DISTINCT, "")
            GOOSEMsg = Nothing
            For Each GOOSEMsg In m_MCLDataScratchPad.Publishing.Services
                If String.Equals(GOOSEMsg.GCBName, ControlBlock_name) Then
                    Exit For
                End If
            Next


            ' The list is cleared first so repeated calls for different control blocks do not
            ' accumulate entries.
            cmbPublishDataset.Items.Clear()
            'Selection of publishing datasets is only available for GOOSE that are published and datasets that are not Process Bus published
            For Each datasetDef As cDataset In m_MCLDataScratchPad.Dataset.Definitions
                ' Only datasets at the same SCL location as the control block are offered. Process
                ' Bus GOOSE additionally restricts the list to Process Bus datasets.
                If String.Equals(datasetDef.SCL_Dataset_Location, GOOSEMsg.SCL_ControlBlock_Location) Then
                    If GOOSEMsg.IsPBSignal Then
                        ' The entry text is the IED name directly followed by the full MMS dataset
                        ' name, with no separator added.
                        If datasetDef.IsProcessBusDataset Then cmbPublishDataset.Items.Add(IED_name & datasetDef.Full_MMS_Dataset_name)
                    Else
                        cmbPublishDataset.Items.Add(IED_name & datasetDef.Full_MMS_Dataset_name)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Initialises Configurable DA into panel manager
    ''' </summary>
    ''' <remarks>
    ''' Process link with the IEC61850_Creator
    ''' </remarks>
    Private Sub Initialise_ConfDA(ByRef IED_Node As TreeNode)
        Dim Node_ConfDASection As TreeNode
        Dim Object_node As TreeNode
        Dim LN_node As TreeNode
        Dim imgIdx As Integer

        ' A non-zero definition count converts to True here.
        If m_MCLDataScratchPad.Configurable_DA.Definitions.Length Then
            'Create the Section node
            imgIdx = Get_section_image(My.Resources.SECTION_CONF_DA)
            'Create the Object node
            Dim ObjectIdx As Integer = Get_Object_image_for_section(My.Resources.SECTION_CONF_DA)
            Dim LNIdx As Integer = Get_LogicalNode_image()
            Node_ConfDASection = New TreeNode(My.Resources.SECTION_CONF_DA, imgIdx, imgIdx)
            Node_ConfDASection.Tag = gmpConfDA_Summary

            'Add each conf DA object to the list
            For Each ConfDAObj As cConf_DA In m_MCLDataScratchPad.Configurable_DA.Definitions
                ' Entries with Datatype 0 are skipped, and their LN node is not created either.
                ' This can leave the section empty, which the later Count check handles.
                If ConfDAObj.Datatype <> 0 Then
                    Object_node = New TreeNode(ConfDAObj.SCL_Name, ObjectIdx, ObjectIdx) With {
                        .Tag = gmpConfDA
                    }

                    'Create the LN node
                    LN_node = Initialise_LogicalNode_entry(Node_ConfDASection, ConfDAObj.SCL_Location, gmpConfDA_Summary)

                    LN_node.Nodes.Add(Object_node)
                End If
            Next

            ' add the section to panel manager if any objects were found
            If Node_ConfDASection.Nodes.Count > 0 Then
                IED_Node.Nodes.Add(Node_ConfDASection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Initialises Measurements into panel manager
    ''' </summary>
    ''' <remarks>
    ''' Process link with the IEC61850_Creator
    ''' </remarks>
    Private Sub Initialise_MeasDA(ByRef IED_Node As TreeNode)
        Dim NewNode As TreeNode
        Dim ParentNode As TreeNode
        Dim Node_MeasSection As TreeNode
        Dim LN_node As TreeNode
        Dim imgIdx As Integer
        Dim splitDA() As String

        If m_MCLDataScratchPad.Measurements.Definitions.Length Then
            'Create the Section node
            imgIdx = Get_section_image(My.Resources.SECTION_MEASUREMENTS)
            Dim ObjectIdx As Integer = Get_Object_image_for_section(My.Resources.SECTION_MEASUREMENTS)
            Node_MeasSection = New TreeNode(My.Resources.SECTION_MEASUREMENTS, imgIdx, imgIdx)
            Node_MeasSection.Tag = gmpMeas_Summary

            'drill down the measurement tree
            For Each measObj As cMeas_object In m_MCLDataScratchPad.Measurements.Definitions

                'LN node
                LN_node = Initialise_LogicalNode_entry(Node_MeasSection, measObj.SCL_Location, gmpMeas_Summary)
                ParentNode = LN_node


                'Create the object/FCDA node
                splitDA = measObj.Name.Split(New Char() {"."c}, StringSplitOptions.RemoveEmptyEntries)
                For Each leaf As String In splitDA
                    'chck if the leaf node exists already
                    NewNode = Find_Browser_treeview_Node(ParentNode.Nodes, leaf, True)
                    If NewNode Is Nothing Then
                        'create it if it doesnt exist
                        NewNode = New TreeNode(leaf, ObjectIdx, ObjectIdx)

                        'tag the correct gui to show
                        If measObj.Name.EndsWith("." & leaf) Or measObj.Name.Equals(leaf) Then
                            NewNode.Tag = gmpMeas
                        Else
                            NewNode.Tag = gmpMeas_Summary
                        End If

                        'add it to the child parent
                        ParentNode.Nodes.Add(NewNode)
                    End If

                    'and drill down the next branch point
                    ParentNode = NewNode
                Next

            Next

            ' add the section to panel manager if any objects were found
            If Node_MeasSection.Nodes.Count Then
                IED_Node.Nodes.Add(Node_MeasSection)
            End If
            ' These are Decimal.MinValue and Decimal.MaxValue, so the min and max boxes accept any
            ' decimal value. The limits are only widened when at least one measurement exists.
            numMeas_min.Minimum = -79228162514264337593543950335D
            numMeas_min.Maximum = 79228162514264337593543950335D
            numMeas_max.Minimum = -79228162514264337593543950335D
            numMeas_max.Maximum = 79228162514264337593543950335D
        End If
    End Sub

    ''' <summary>
    ''' initialises the Logical node node
    ''' </summary>
    Private Function Initialise_LogicalNode_entry(ByRef Parent As TreeNode, Name As String, Optional ByRef SummaryPage As gPanelManager.Controls.gManagedPanel = Nothing) As TreeNode
        Dim LNode As TreeNode
        Dim result As TreeNode = Nothing
        Dim LNImageIdx As Integer
        Dim GUI As gPanelManager.Controls.gManagedPanel

        ' go through the child nodes of Parent to see if the node already exists
        For Each Child As TreeNode In Parent.Nodes
            ' Matching uses the exact, case-sensitive node text. An existing node is returned with
            ' its original Tag, and SummaryPage is ignored for it.
            If Child.Text.Equals(Name) Then
                result = Child
                Exit For
            End If
        Next

        'if no existing node was found create a new one
        If result Is Nothing Then
            ' gmpBlank is the page shown when the caller supplies no summary page.
            GUI = gmpBlank
            If SummaryPage IsNot Nothing Then GUI = SummaryPage
            LNImageIdx = Get_LogicalNode_image()
            LNode = New TreeNode(Name, LNImageIdx, LNImageIdx) With {
                .Tag = GUI
            }

            'add the new node to the parent
            Parent.Nodes.Add(LNode)

            'and assign it to be the resulting node
            result = LNode
        End If

        Return result

    End Function
    ''' <summary>
    ''' Makes the necessary updates on the winforms controlz for assigning ExtRefs
    ''' from quick pick actions
    ''' </summary>
    Private Sub UpdateBndCtrlsBasedOnQuickPickBtn(ByVal CmdButton As Button, QuickPickForm As frmQuickPick)
        If CmdButton IsNot Nothing AndAlso QuickPickForm IsNot Nothing Then

            ' The caller's button is identified by comparing control names. A button that matches
            ' none of the four leaves every field unchanged.
            If String.Equals(CmdButton.Name, VI_Goose_QuickPick_button.Name) Then
                'the button was one of the GOOSE sub QuickPick buttons
                txtExtRefSrcPath.Text = QuickPickForm.GOOSE_FCDA_Source_path

                WriteNumberValue(numExtRefAppID, QuickPickForm.GOOSE_AppID, Nothing)
                txtExtRefGoID.Text = QuickPickForm.GOOSE_GoID

                ' All three GOOSE quick picks write the same m_ExtRefGooseName, so the most recent
                ' pick overwrites the earlier ones.
                m_ExtRefGooseName = QuickPickForm.GOOSE_Name ' keep it on the subscriber variable
                txtExtRefSrcCbName.Text = m_ExtRefGooseName

                txtExtRefDataset.Text = QuickPickForm.GOOSE_Dataset
                WriteNumberValue(numExtRefConfigRev, QuickPickForm.GOOSE_ConfRev, Nothing)

                WriteNumberValue(numExtRefDataIndex, QuickPickForm.GOOSE_Object_index, Nothing)
                WriteNumberValue(numExtRefElmIndex, QuickPickForm.GOOSE_Element_index, Nothing)
                cmbExtRefDataType.Text = Get_enum_description_from_attr(QuickPickForm.GOOSE_FCDA_Datatype)

                macExtRefMACAddress.Text = QuickPickForm.GOOSE_MAC_Address
            ElseIf String.Equals(CmdButton.Name, Controls_Goose_QuickPick_button.Name) Then
                'the button was one of the GOOSE sub QuickPick buttons
                txtControls_SrcPath.Text = QuickPickForm.GOOSE_FCDA_Source_path

                WriteNumberValue(numControls_AppID, QuickPickForm.GOOSE_AppID, Nothing)
                txtControls_GoID.Text = QuickPickForm.GOOSE_GoID

                m_ExtRefGooseName = QuickPickForm.GOOSE_Name 'keep it on the subscriber variable
                txtControls_Dataset.Text = QuickPickForm.GOOSE_Dataset
                WriteNumberValue(numControls_ConfigRev, QuickPickForm.GOOSE_ConfRev, Nothing)
                WriteNumberValue(numControls_DataIndex, QuickPickForm.GOOSE_Object_index, Nothing)
                WriteNumberValue(numCtrlElmIndex, QuickPickForm.GOOSE_Element_index, Nothing)

                maControlMACAddress.Text = QuickPickForm.GOOSE_MAC_Address

            ElseIf String.Equals(CmdButton.Name, btnAnIpQuickPick.Name) Then
                'The button was one of the GOOSE sub QuickPick buttons
                txtAnIpSrcPath.Text = QuickPickForm.GOOSE_FCDA_Source_path

                WriteNumberValue(numAnIpAppID, QuickPickForm.GOOSE_AppID, Nothing)
                txtAnIpGosID.Text = QuickPickForm.GOOSE_GoID

                m_ExtRefGooseName = QuickPickForm.GOOSE_Name    ' keep it on the subscriber variable
                txtAnIpDSRef.Text = QuickPickForm.GOOSE_Dataset

                WriteNumberValue(numAnIpConfRev, QuickPickForm.GOOSE_ConfRev, Nothing)
                WriteNumberValue(numAnIpDataIdx, QuickPickForm.GOOSE_Object_index, Nothing)
                WriteNumberValue(numAnIpElmIdx, QuickPickForm.GOOSE_Element_index, Nothing)

                macAnIpMACAddr.Text = QuickPickForm.GOOSE_MAC_Address
            ElseIf String.Equals(CmdButton.Name, VIQual_Goose_QuickPick_button.Name) Then
                'Populate the quality external and internal ref 
                WriteNumberValue(numExtRefQualObjIdx, QuickPickForm.GOOSE_Object_index, Nothing)
                WriteNumberValue(numExtRefQualElmIdx, QuickPickForm.GOOSE_Element_index, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates UI selection scratch pad
    ''' </summary>
    Private Sub UpdateMCL_Manager()
        Dim Node As TreeNode = Nothing

        'select the current tree node to open it
        _PanelManager.Select()
        With tvPages
            ' The selected node is captured before the update and reassigned afterwards, so the
            ' same page stays selected.
            Node = .SelectedNode
            'open the page
            Update_MCL_Component_data(Node)
            'restore the original selected node
            .SelectedNode = Node
        End With
    End Sub
    ''' <summary>
    ''' Updates the data scratch pad data object based on the information loaded in the HMI + UI
    ''' </summary>
    ''' <param name="Node">Is a tree node reference to the selected </param>
    Private Sub Update_MCL_Component_data(ByRef Node As TreeNode)

        'exit when null reference passed
        If Node Is Nothing OrElse Node.Tag Is Nothing Then Exit Sub
        ' Pages are matched by reference identity of the panel stored in Tag. A tag that matches
        ' no branch writes nothing back.
        If Node.Tag Is gmpCommunications Then
            UpdateScratchPad_Communications()
        ElseIf Node.Tag Is gmpControlObj Then
            UpdateScratchPad_Controls_cfg(Node.Text)
        ElseIf Node.Tag Is gmpControlUniqueness Then
            UpdateScratchPad_Controls_OrdRun(Node.Text)
        ElseIf Node.Tag Is gmpGOOSEPublish Then
            UpdateScratchPad_GOOSEPublishing_full(Node.Text)
        ElseIf Node.Tag Is gmpSMV_ChannelInformation Then
            UpdateScratchPad_SMV_full(Node.Text)
        ElseIf Node.Tag Is gmpGOOSESubscribe Then
            UpdateScratchPad_ExternalBinding(Node.Text)
        ElseIf Node.Tag Is gmpAnalogGOOSE Then
            UpdateScratchPad_AnalogGOOSE(Node.Text)
        ElseIf Node.Tag Is gmpGOOSESub_Unmapped Then
            If cmdGSEUnmapped_Assign.Enabled Then
                Dim Answer As Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.Cancel
                ' SelectedItem must be set whenever the assign button is enabled, otherwise
                ' ToString throws. The assignment is the LD text and the selected item joined by a
                ' backslash.
                Dim FCDA_asdassignment As String = txtGSEUnmapped_LD.Text & "\" & cmbGSEUnmapped_assignment.SelectedItem.ToString()

                'ask for permission: this is considered a safe function
                If My.Settings.MCLEditor_Ask_ExtRef_assign Then
                    ' In the message text, %M is replaced by the node text and %E by the
                    ' assignment string.
                    Dim MsgBoxText As String = My.Resources.MSGBOX_ASSIGN_EXTREF.Replace("%M", Node.Text).Replace("%E", FCDA_asdassignment)
                    Dim NoMoreMsg As CheckState = CheckState.Indeterminate

                    Answer = cApplicationMessageBox.Show(MsgBoxText, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, My.Resources.MSGBOX_DO_NOT_SHOW_AGAIN, CheckState.Unchecked, NoMoreMsg)
                    ' The "do not show again" choice is stored only for Yes or No, never for
                    ' Cancel. Yes is remembered as always assign, No as never assign.
                    If NoMoreMsg = CheckState.Checked AndAlso Not Answer = System.Windows.Forms.DialogResult.Cancel Then
                        My.Settings.MCLEditor_Ask_ExtRef_assign = False
                        My.Settings.MCLEditor_Always_assign_ExtRef = IIf(Answer = System.Windows.Forms.DialogResult.Yes, True, False)
                        My.Settings.Save()

                    End If
                Else
                    'based on what was the last option
                    Answer = IIf(My.Settings.MCLEditor_Always_assign_ExtRef, Windows.Forms.DialogResult.Yes, Windows.Forms.DialogResult.No)

                End If

                ' do it.
                If Answer = System.Windows.Forms.DialogResult.Yes Then
                    'do the assignment automatically
                    Assign_unmapped_ExternalBinding(Node, FCDA_asdassignment, False)
                End If
            End If
        ElseIf Node.Tag Is gmpIED_Details Then
            UpdateScratchPad_IEDDetails()
        ElseIf Node.Tag Is gmpReporting Then
            Dim RptCB As cReport_Control_Block = Nothing
            For Each RptCB In m_MCLDataScratchPad.ReportControlBlock.Definitions
                'check if its already in the device descriptors
                If String.Equals(RptCB.SCL_Name, Node.Text) Then
                    Exit For
                End If
            Next
            ' The report block is written back only when report blocks are configurable.
            If m_MCLDataScratchPad.ReportControlBlock.Are_configurable Then
                cglReports.UpdateScratchPad(RptCB)
            End If
        ElseIf Node.Tag Is gmpSNTP Then
            UpdateScratchPad_SNTP_Server(Node.Text)
        ElseIf Node.Tag Is gmpSNTP_General Then
            UpdateScratchPad_SNTP_GeneralCfg()
        ElseIf Node.Tag Is gmpDataset Then
            UpdateScratchPad_Dataset(Node.Text)
            Dim MMSRef As String = Generate_MMS_Dataset_name(Node.Text)
            ' The ConfRev update runs only while the refresh button is enabled. Disabling it
            ' afterwards means the update runs once per pending refresh.
            If FCDA_Refresh_ToolStripButton.Enabled Then
                UpdateScratchPad_Dataset_ConfRev(MMSRef, False)
                FCDA_Refresh_ToolStripButton.Enabled = False
            End If
        ElseIf Node.Tag Is gmpConfDA Then
            UpdateScratchPad_ConfDA(Node.Text)
        ElseIf Node.Tag Is gmpMeas Then
            Dim MeasDA_SCLRef As String = Get_MeasDA_SCL_Ref(Node)
            UpdateScratchPad_MeasDA(MeasDA_SCLRef)
        End If

    End Sub

    ''' <summary>
    ''' Updates the communication config data
    ''' </summary>
    ''' <remarks>
    ''' IEC61850 parameters are to be translated into ED2 references as the EE configurators uses this convention
    ''' </remarks>
    Private Sub UpdateScratchPad_IEDDetails()
        ' ICD file
        m_MCLDataScratchPad.IEDDetails.SCLID = txtSubstationID.Text.Trim
        m_MCLDataScratchPad.IEDDetails.SCLVersion = txtSubstationVersion.Text.Trim
        m_MCLDataScratchPad.IEDDetails.IEDName = txtIEDName.Text
        ' The edition 2 revision is written only for files that are not IEC 2003 edition.
        If Not m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1 Then
            m_MCLDataScratchPad.IEDDetails.SCLRevision_ed2 = MCL_version_textbox.Text
        End If

        m_IED.IEDName = txtIEDName.Text
        m_IED.IEDDescription = txtIEDDescription.Text
        m_IED.IEDType = txtIEDType.Text
        m_IED.ConfigRev = txtIEDConfigRev.Text

        ' This runs last so it sees the values written above.
        UpdateSCLVersionEditAttribute()
    End Sub

    ''' <summary>
    ''' Updates the communication config data with the default port assignment
    ''' </summary>
    ''' <remarks>
    ''' Assumes that the control arrays size matches the available ports
    ''' </remarks>
    Private Sub UpdateScratchPad_Communications()
        m_MCLDataScratchPad.CommunicationsConfig.APName = txtEthernetAPName.Text
        m_MCLDataScratchPad.CommunicationsConfig.Subnetwork_name = txtEthernetSubNetwork.Text

        m_MCLDataScratchPad.CommunicationsConfig.Addresses.IPAddress = ethInterface1Control.IpAddress
        m_MCLDataScratchPad.CommunicationsConfig.Addresses.SubNetMask = ethInterface1Control.SubnetMask
        m_MCLDataScratchPad.CommunicationsConfig.Addresses.Gateway = ethInterface1Control.GatewayAddress

        ' Port lists are replaced only when VLAN support and port assignment are both on.
        ' Otherwise the stored PortsAssigned stays unchanged.
        If m_MCLDataScratchPad.IEDDetails.VLANSupport AndAlso chkPortAssignmentEnabled.Checked Then
            Dim addresses = GetPortsList(ethInterface1Control.PortAssignmentCheckboxes)
            m_MCLDataScratchPad.CommunicationsConfig.Addresses.PortsAssigned = addresses.ToArray
        End If

        ' The second interface and the media choice are mutually exclusive here. A rejuvenated
        ' device never updates DefaultMedia in this method.
        If m_MCLDataScratchPad.IsRejuvenated Then
            m_MCLDataScratchPad.CommunicationsConfig.SubNet2Name = txtEthernetSubNetwork2.Text

            m_MCLDataScratchPad.CommunicationsConfig.AddrEth2.IPAddress = ethInterface2Control.IpAddress
            m_MCLDataScratchPad.CommunicationsConfig.AddrEth2.SubNetMask = ethInterface2Control.SubnetMask
            m_MCLDataScratchPad.CommunicationsConfig.AddrEth2.Gateway = ethInterface2Control.GatewayAddress

            If m_MCLDataScratchPad.IEDDetails.VLANSupport AndAlso chkPortAssignmentEnabled.Checked Then
                Dim addresses = GetPortsList(ethInterface2Control.PortAssignmentCheckboxes)
                m_MCLDataScratchPad.CommunicationsConfig.AddrEth2.PortsAssigned = addresses.ToArray
            End If
        ElseIf m_MCLDataScratchPad.CommunicationsConfig.DefaultMedia_Present Then
            'Update media select
            If radEthernetCopper.Checked Then
                m_MCLDataScratchPad.CommunicationsConfig.DefaultMedia = MediaType.BaseT10
            Else
                m_MCLDataScratchPad.CommunicationsConfig.DefaultMedia = MediaType.FOC
            End If
        End If

        ' ===== IED =====
        If m_MCLDataScratchPad.IEDDetails.VLANSupport Then
            ' Save configured state of checkboxes
            m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigured = chkVLANEnabled.Checked
            m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentConfigured = chkPortAssignmentEnabled.Checked

            ' VLANs
            For Each ethVlan As VLANControl In pnlEthernetVLANs.Controls
                Dim reqVLanCfg As cVLANConfig = Nothing

                For Each ethVlanScratchpad As cVLANConfig In m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs
                    ' The inner loop does not exit on a match, so with duplicate VLAN names the
                    ' last entry is the one updated.
                    If ethVlanScratchpad.VLANName.Equals(ethVlan.VLANName) Then
                        reqVLanCfg = ethVlanScratchpad
                    End If
                Next

                If reqVLanCfg IsNot Nothing Then
                    reqVLanCfg.IPAddress = ethVlan.IpAddress
                    reqVLanCfg.SubNetMask = ethVlan.SubnetMask
                    reqVLanCfg.Gateway = ethVlan.GatewayAddress
                    ReadNumberValue(ethVlan.npdVLANId, reqVLanCfg.VLANId)

                    If chkPortAssignmentEnabled.Checked Then
                        Dim addresses = GetPortsList(ethVlan.PortAssignmentCheckboxes)
                        reqVLanCfg.PortsAssigned = addresses.ToArray
                    End If
                End If
            Next

            ' ===== IED2 =====
            ' VLANs
            For Each ethVlan As VLANControl In pnlEthernet2VLANs.Controls
                Dim reqVLanCfg As cVLANConfig = Nothing

                For Each ethVlanScratchpad As cVLANConfig In m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs
                    If ethVlanScratchpad.VLANName.Equals(ethVlan.VLANName) Then
                        reqVLanCfg = ethVlanScratchpad
                    End If
                Next

                If reqVLanCfg IsNot Nothing Then
                    reqVLanCfg.IPAddress = ethVlan.IpAddress
                    reqVLanCfg.SubNetMask = ethVlan.SubnetMask
                    reqVLanCfg.Gateway = ethVlan.GatewayAddress
                    ReadNumberValue(ethVlan.npdVLANId, reqVLanCfg.VLANId)

                    If chkPortAssignmentEnabled.Checked Then
                        Dim addresses = GetPortsList(ethVlan.PortAssignmentCheckboxes)
                        reqVLanCfg.PortsAssigned = addresses.ToArray
                    End If
                End If
            Next
        End If

        ' The timeout is entered in minutes and stored after conversion by ConvertMinsToSecs.
        ReadNumberValue(numEthernetDBLockTimeout, m_MCLDataScratchPad.CommunicationsConfig.Timeout, AddressOf ConvertMinsToSecs)
        ReadNumberValue(numEthernetTCPKeepAlive, m_MCLDataScratchPad.CommunicationsConfig.TCPKeepAlive)


        ' The IED copy is taken from the scratch pad after the fields above have been written, so
        ' this must stay after them.
        m_IED.APName = m_MCLDataScratchPad.CommunicationsConfig.APName
        m_IED.SubNetworkName = m_MCLDataScratchPad.CommunicationsConfig.Subnetwork_name
        If m_MCLDataScratchPad.IsRejuvenated Then
            m_IED.SubNetName2 = m_MCLDataScratchPad.CommunicationsConfig.SubNet2Name
        End If
    End Sub

    Private Function GetPortsList(portsCheckboxes As CheckBox()) As Generic.List(Of Integer)
        Dim addresses As New Generic.List(Of Integer)
        ' The loop is bounded by PortAssignmentPresentations, not by the checkbox array, so
        ' portsCheckboxes must hold at least that many entries. Each checked box contributes every
        ' port of its presentation. For example, with presentations {1,2} and {3} and only the
        ' first box checked, the result is 1, 2. Duplicates are not removed.
        For X As Integer = 0 To m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations.Length - 1
            If portsCheckboxes(X).Checked Then
                addresses.AddRange(m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(X).Ports)
            End If
        Next
        Return addresses
    End Function

    ''' <summary>
    ''' Updates the SNTP config data
    ''' </summary>
    ''' <remarks>
    ''' The underlying code assumes that the SNTP server order in the logical node container list matches the GUI Order
    ''' (ie m_MCLDataScratchPad.SNTPServer.SNTPServers[idx]  is the same listed on the GUI as SNTP Server (idx+1))
    ''' IEC61850 parameters are to be translated into ED2 references as the EE configurators uses this convention
    ''' </remarks>
    Private Sub UpdateScratchPad_SNTP_Server(ByVal Server_ref As String)
        Dim srvNameLoc As Integer
        Dim srvIdx As Integer
        Dim SNTPSrv As MCLLib.cSNTPServer
        Dim SNTPSrvName As String
        If m_MCLDataScratchPad.SNTPConfig.SNTPServers.Length > 0 Then
            'Get the associated name
            srvNameLoc = Server_ref.LastIndexOf(" "c)
            ' The node text must end in a space and a 1-based server number. For example, "SNTP
            ' Server 2" gives srvIdx 2 and selects SNTPServers(1). A non-numeric suffix makes
            ' Convert.ToInt32 throw, and a number above the array length fails on the next line.
            srvIdx = Convert.ToInt32(Server_ref.Substring(srvNameLoc + 1))

            'Get the server object ref to update
            SNTPSrv = m_MCLDataScratchPad.SNTPConfig.SNTPServers(srvIdx - 1)

            SNTPSrvName = String.Empty
            ' With no server selected, the stored IED name becomes an empty string.
            If cmbSNTP_Name.SelectedItem IsNot Nothing Then SNTPSrvName = cmbSNTP_Name.SelectedItem.ToString

            'And update
            SNTPSrv.IEDName = SNTPSrvName
            SNTPSrv.APName = txtSNTPAPName.Text
            SNTPSrv.SubNetwork = txtSNTPSubNetwork.Text
            SNTPSrv.IPAddress = ipcSNTPIPAddress.Text
        End If
    End Sub

    ''' <summary>
    ''' Updates the SNTP config data
    ''' </summary>
    Private Sub UpdateScratchPad_SNTP_GeneralCfg()

        ReadNumberValue(numSNTPPollRate, m_MCLDataScratchPad.SNTPConfig.PollRate)
        ' The stratum text is mapped back to an enum value of the same type as the current
        ' setting.
        m_MCLDataScratchPad.SNTPConfig.Accepted_stratum = Get_enum_value_from_description_attr(cmbSNTP_Stratum.Text, m_MCLDataScratchPad.SNTPConfig.Accepted_stratum.GetType)
        m_MCLDataScratchPad.SNTPConfig.Time_server = chkSNTP_IsClockSrc.Checked
    End Sub

End Class
