Option Explicit On

Imports System.IO
Imports MyControlLib
Imports SCLLib

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

#Region "Fields"

    'Holds the details about the current IED

    'Holds the current MCL

    'Not null if file loaded is SCL - facilitates existing SCD import

#Region "Ethernet-2 Commented out code"

#End Region

#End Region

#Region "Additional Fields"

#End Region

#Region "Visual element declarations"

#End Region

#Region "Short cut keys handling"


    Private Sub mnuMain_Edit_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMain_Edit_Copy.Click, tbrToolBar_Copy.Click
        If m_CopyControl Is Nothing Then Exit Sub

        'Not sure what we're copying from - so test
        Select Case True
            ' GetType Is compares the exact type, so a control derived from one of these classes
            ' matches no case and the command does nothing.
            Case m_CopyControl.GetType Is GetType(TextBox)
                DirectCast(m_CopyControl, TextBox).Copy()
            Case m_CopyControl.GetType Is GetType(gWatermarkTextBox.WatermarkTextbox)
                DirectCast(m_CopyControl, gWatermarkTextBox.WatermarkTextbox).Copy()
            Case m_CopyControl.GetType Is GetType(NumericUpDown)
                ' The composite control's ActiveControl must be its inner TextBox. If it is
                ' another type DirectCast throws, and if it is Nothing the Copy call fails.
                DirectCast(DirectCast(m_CopyControl, NumericUpDown).ActiveControl, TextBox).Copy()
            Case m_CopyControl.GetType Is GetType(NumericUpDownBase)
                DirectCast(DirectCast(m_CopyControl, NumericUpDownBase).ActiveControl, TextBox).Copy()
            Case m_CopyControl.GetType Is GetType(MACAddressControl)
                DirectCast(DirectCast(m_CopyControl, MACAddressControl).ActiveControl, TextBox).Copy()
            Case m_CopyControl.GetType Is GetType(IPAddressControl)
                DirectCast(DirectCast(m_CopyControl, IPAddressControl).ActiveControl, TextBox).Copy()
            Case m_CopyControl.GetType Is GetType(EthernetInterfaceControl)
                ' Two levels deep: the interface control's active child must be an
                ' IPAddressControl whose own active child is a TextBox.
                DirectCast(DirectCast(DirectCast(m_CopyControl, EthernetInterfaceControl).ActiveControl, MyControlLib.IPAddressControl).ActiveControl, TextBox).Copy()

        End Select

    End Sub

    Private Sub mnuMain_Edit_Cut_Click(sender As Object, e As EventArgs) Handles tbrToolBar_Cut.Click, mnuMain_Edit_Cut.Click
        If m_CopyControl Is Nothing Then Exit Sub

        'Not sure what we're copying from - so test
        Select Case True
            Case m_CopyControl.GetType Is GetType(TextBox)
                DirectCast(m_CopyControl, TextBox).Cut()
            Case m_CopyControl.GetType Is GetType(gWatermarkTextBox.WatermarkTextbox)
                DirectCast(m_CopyControl, gWatermarkTextBox.WatermarkTextbox).Cut()
            Case m_CopyControl.GetType Is GetType(NumericUpDown)
                DirectCast(DirectCast(m_CopyControl, NumericUpDown).ActiveControl, TextBox).Cut()
            Case m_CopyControl.GetType Is GetType(NumericUpDownBase)
                DirectCast(DirectCast(m_CopyControl, NumericUpDownBase).ActiveControl, TextBox).Cut()
            Case m_CopyControl.GetType Is GetType(MACAddressControl)
                DirectCast(DirectCast(m_CopyControl, MACAddressControl).ActiveControl, TextBox).Cut()
            Case m_CopyControl.GetType Is GetType(IPAddressControl)
                DirectCast(DirectCast(m_CopyControl, IPAddressControl).ActiveControl, TextBox).Cut()
            Case m_CopyControl.GetType Is GetType(EthernetInterfaceControl)
                DirectCast(DirectCast(DirectCast(m_CopyControl, EthernetInterfaceControl).ActiveControl, MyControlLib.IPAddressControl).ActiveControl, TextBox).Cut()

        End Select
    End Sub

    Private Sub mnuMain_Edit_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMain_Edit_Paste.Click, tbrToolBar_Paste.Click
        If m_CopyControl Is Nothing Then Exit Sub

        'Not sure what we're copying from - so test
        Select Case True
            Case m_CopyControl.GetType Is GetType(TextBox)
                If Clipboard.ContainsText Then DirectCast(m_CopyControl, TextBox).Paste()
            Case m_CopyControl.GetType Is GetType(gWatermarkTextBox.WatermarkTextbox)
                If Clipboard.ContainsText Then DirectCast(m_CopyControl, gWatermarkTextBox.WatermarkTextbox).Paste()
            Case m_CopyControl.GetType Is GetType(NumericUpDown)
                ' Numeric fields accept only text that IsWholeNumber passes and MAC fields only
                ' text that IsHex passes. Any other clipboard content is ignored without a
                ' message.
                If Clipboard.ContainsText AndAlso cRegExpressions.IsWholeNumber(Clipboard.GetText()) Then DirectCast(DirectCast(m_CopyControl, NumericUpDown).ActiveControl, TextBox).Paste()
            Case m_CopyControl.GetType Is GetType(NumericUpDownBase)
                If Clipboard.ContainsText AndAlso cRegExpressions.IsWholeNumber(Clipboard.GetText()) Then DirectCast(DirectCast(m_CopyControl, NumericUpDownBase).ActiveControl, TextBox).Paste()
            Case m_CopyControl.GetType Is GetType(MACAddressControl)
                If Clipboard.ContainsText AndAlso cRegExpressions.IsHex(Clipboard.GetText()) Then DirectCast(DirectCast(m_CopyControl, MACAddressControl).ActiveControl, TextBox).Paste()
            Case m_CopyControl.GetType Is GetType(IPAddressControl)
                If Clipboard.ContainsText AndAlso cRegExpressions.IsWholeNumber(Clipboard.GetText()) Then DirectCast(DirectCast(m_CopyControl, IPAddressControl).ActiveControl, TextBox).Paste()
            Case m_CopyControl.GetType Is GetType(EthernetInterfaceControl)
                If Clipboard.ContainsText AndAlso cRegExpressions.IsWholeNumber(Clipboard.GetText()) Then DirectCast(DirectCast(DirectCast(m_CopyControl, EthernetInterfaceControl).ActiveControl, MyControlLib.IPAddressControl).ActiveControl, TextBox).Paste()
        End Select
    End Sub

#End Region

#Region "VLANs Manipulation"

    ''' <summary>
    ''' Clearing pnlEthernetFieldsLabels also removes its fixed labels, so they are added back after
    ''' the Clear.
    ''' </summary>
    Private Sub ClearVLANControls()
        'VLANs
        pnlEthernetVLANs.Controls.Clear()
        pnlEthernet2VLANs.Controls.Clear()
        pnlEthernetFieldsLabels.Controls.Clear()

        ' Row order is VLAN Id, IP address, subnet mask, gateway, one label per row in column 0.
        pnlEthernetFieldsLabels.Controls.Add(lblVLANId, 0, 0)
        pnlEthernetFieldsLabels.Controls.Add(lblEthernetIPAddress, 0, 1)
        pnlEthernetFieldsLabels.Controls.Add(lblEthernetSubNetMask, 0, 2)
        pnlEthernetFieldsLabels.Controls.Add(lblEthernetGatewayAddress, 0, 3)

        'VLAN - Names
        pnlEthernetVLANsNames.Controls.Clear()
        pnlEthernet2VLANsNames.Controls.Clear()


        'These are the Dynamic interface controls
        'Because they are rebuilt - we must destroy the references
        ethInterface1Control.PortAssignmentCheckboxes = Nothing
        ' Set to Nothing so RefreshPortAssignmentSection skips these interfaces until their
        ' checkboxes are rebuilt.
        ethInterface2Control.PortAssignmentCheckboxes = Nothing
    End Sub

#End Region

#Region "GUI Field Event handlers detect changes in field and flag appropriately"

    Private Sub SomethingHasChanged(sender As Object, e As EventArgs) _
        Handles radEthernetCopper.CheckedChanged, radEthernetFibre.CheckedChanged, txtSubstationVersion.TextChanged, txtSubstationID.TextChanged, txtIEDDescription.TextChanged, txtIEDType.TextChanged, txtIEDConfigRev.TextChanged, txtIEDName.TextChanged, cmbExtRefDefault.TextChanged, txtExtRefDataset.TextChanged, txtExtRefGoID.TextChanged, txtPublishGoID.TextChanged, numPubInterfaceVlanPriority.ValueChanged, numPubInterfaceVlanId.ValueChanged, numPubInterfaceAppID.ValueChanged, txtSNTPSubNetwork.TextChanged, txtSNTPAPName.TextChanged, MCL_version_textbox.TextChanged, txtControls_GoID.TextChanged, numControls_ConfigRev.ValueChanged, txtControls_Dataset.TextChanged, txtEthernetSubNetwork.TextChanged, txtExtRefSrcPath.TextChanged, cmbControlOrdRun_Def_value.TextChanged, txtControls_SrcPath.TextChanged, txtDatSet_Name.TextChanged, chkSNTP_IsClockSrc.CheckedChanged, numMeas_max.ValueChanged, numMeas_min.ValueChanged, txtEthernetSubNetwork2.TextChanged, cmbAnIpMultiplier.TextChanged, txtAnIpSrcPath.TextChanged, txtAnIpGosID.TextChanged, numAnIpConfRev.ValueChanged, txtAnIpDSRef.TextChanged, cmbAnIpSIUnit.TextChanged, numEthernetDBLockTimeout.ValueChanged, numEthernetTCPKeepAlive.ValueChanged, numExtRefAppID.ValueChanged, numExtRefConfigRev.ValueChanged, numPublishConfigRev.ValueChanged, numPublishConfigRev.KeyPress, numPublishIncrement.ValueChanged, numPublishMaxTime.ValueChanged, numPublishMinTime.ValueChanged, numControl_sboTimeout.ValueChanged, numControls_DataIndex.ValueChanged, numControls_AppID.ValueChanged, numExtRefQualObjIdx.ValueChanged, numSNTPPollRate.ValueChanged, numMeas_Deadband.ValueChanged, numAnIpDataIdx.ValueChanged, numAnIpAppID.ValueChanged, numExtRefQualElmIdx.ValueChanged, numExtRefQualElmIdx.KeyPress, numExtRefElmIndex.ValueChanged, numExtRefElmIndex.KeyPress, numAnIpElmIdx.ValueChanged, numAnIpElmIdx.KeyPress, numCtrlElmIndex.ValueChanged, numCtrlElmIndex.KeyPress, txtExtRefSrcCbName.TextChanged
        Flag_data_changed(sender)
    End Sub


    Private Sub SomethingHasChanged_MACAddress(sender As Object, e As MACFieldChangedEventArgs) _
        Handles macPubInterfaceMACAddress.FieldChangedEvent, macExtRefMACAddress.FieldChangedEvent, macAnIpMACAddr.FieldChangedEvent
        If m_BlockChangeMarker Then Return

        m_ChangeIsSCDRelated = True
        SetDataChangeMarkerState(True)
    End Sub


    Private Sub SomethingHasChanged_VLANEnable(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVLANEnabled.CheckedChanged
        If Not m_BlockChangeMarker Then
            m_ChangeIsSCDRelated = True
            SetDataChangeMarkerState(True)
        End If

        ' Runs even when changes are blocked, so the layout always follows the checkbox. It runs
        ' before the port refresh so the checkboxes are set against the layout VLANMode has just
        ' selected.
        RefreshVLANSection()
        RefreshPortAssignmentSection()

    End Sub

    Private Sub SomethingHasChanged_cmbPubInterfaceEnbInterface(sender As Object, e As EventArgs) Handles cmbPubInterfaceEnbInterface.SelectedIndexChanged
        Flag_data_changed(sender)

        ' With no selection, or outside manual edit mode, the enabled state of the publishing
        ' fields is left as it is.
        If cmbPubInterfaceEnbInterface.SelectedValue Is Nothing OrElse Not In_Manual_edit_mode() Then Exit Sub

        'Enable/Disable where manual edit - no publishing interface selected
        If DirectCast(cmbPubInterfaceEnbInterface.SelectedValue, Integer) = 0 Then
            macPubInterfaceMACAddress.Enabled = False

            numPubInterfaceAppID.Enabled = False
            numPubInterfaceVlanId.Enabled = False
            numPubInterfaceVlanPriority.Enabled = False
        Else
            macPubInterfaceMACAddress.Enabled = True

            numPubInterfaceAppID.Enabled = True
            numPubInterfaceVlanId.Enabled = True
            numPubInterfaceVlanPriority.Enabled = True
        End If

        Flag_data_changed(sender)

    End Sub
    ''' <summary>
    ''' VLAN layout is shown only when the IED supports VLANs and the checkbox is enabled. Otherwise
    ''' both interfaces fall back to non-VLAN mode.
    ''' </summary>
    Private Sub RefreshVLANSection()
        If (m_MCLDataScratchPad.IEDDetails.VLANSupport) Then
            If chkVLANEnabled.Enabled Then
                'Rebuild all the Interfaces for revised table layouts
                ethInterface1Control.VLANMode = True
                ethInterface2Control.VLANMode = True

                'Shift into VLAN mode
                pnlEthernetVLANs.Visible = True
                pnlEthernet2VLANs.Visible = True
                pnlEthernetVLANsNames.Visible = True
                pnlEthernet2VLANsNames.Visible = True


                ' Each interface is decided on its own. The VLAN panel is enabled only when the
                ' box is ticked and at least one VLAN exists; otherwise the plain panel is
                ' enabled. Example: two Eth1 VLANs and no Eth2 VLANs enable the Eth1 VLAN panel
                ' and the plain Eth2 panel.
                If (chkVLANEnabled.Checked) AndAlso (m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs IsNot Nothing) AndAlso (m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs.Length > 0) Then
                    pnlEthernetVLANs.Enabled = True
                    pnlEthernet.Enabled = False
                Else
                    pnlEthernetVLANs.Enabled = False
                    pnlEthernet.Enabled = True
                End If
                If (chkVLANEnabled.Checked) AndAlso (m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs IsNot Nothing) AndAlso (m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs.Length > 0) Then
                    pnlEthernet2VLANs.Enabled = True
                    pnlEthernet2.Enabled = False
                Else
                    pnlEthernet2VLANs.Enabled = False
                    pnlEthernet2.Enabled = True
                End If

                lblVLANId.Visible = True
            Else
                'Rebuild all the Interfaces for revised table layouts
                ethInterface1Control.VLANMode = False
                ethInterface2Control.VLANMode = False

                'Shift into non-VLAN mode
                pnlEthernet2VLANs.Visible = False
                pnlEthernetVLANs.Visible = False
                pnlEthernetVLANsNames.Visible = False
                pnlEthernet2VLANsNames.Visible = False

                lblVLANId.Visible = False
            End If
        Else
            'Rebuild all the Interfaces for revised table layouts
            ethInterface1Control.VLANMode = False
            ethInterface2Control.VLANMode = False

            'Shift into non-VLAN mode
            pnlEthernet2VLANs.Visible = False
            pnlEthernetVLANs.Visible = False
            pnlEthernetVLANsNames.Visible = False
            pnlEthernet2VLANsNames.Visible = False

            lblVLANId.Visible = False
        End If
    End Sub

    Private Sub SomethingHasChanged_PortAssignmentEnabled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPortAssignmentEnabled.CheckedChanged
        If Not m_BlockChangeMarker Then
            m_ChangeIsSCDRelated = True
            SetDataChangeMarkerState(True)
        End If

        RefreshPortAssignmentSection()

    End Sub

#Region "###xxxx"

    Private Sub SomethingHasChanged_()

    End Sub

#End Region


    ''' <summary>
    ''' Nothing happens while the port assignment checkbox is hidden. With assignment off, every
    ''' checkbox ends up ticked and disabled.
    ''' </summary>
    Private Sub RefreshPortAssignmentSection()
        'Pick up port assignment - only if Port Assignment Checkbox is visible'
        If chkPortAssignmentEnabled.Visible Then

            'Iterate thru and set Port assignment into underlying structure where appropriate'
            Dim thePortList As List(Of Integer)

            ' The GUI selections must be read into the structure before the loops further down
            ' run, because with assignment off those loops tick every checkbox and the user's
            ' choice would be lost.
            If chkPortAssignmentEnabled.Checked = False Then
                'When port assignment is off - transfer the ports from the GUI
                ' into the underlying structure before proceeding
                thePortList = GetPortsList(ethInterface1Control.PortAssignmentCheckboxes)

                m_MCLDataScratchPad.CommunicationsConfig.Addresses.PortsAssigned = thePortList.ToArray()

                ' Eth2 ports are stored only for a rejuvenated configuration. Otherwise AddrEth2
                ' is left unchanged.
                If m_MCLDataScratchPad.IsRejuvenated Then
                    thePortList = GetPortsList(ethInterface2Control.PortAssignmentCheckboxes)

                    m_MCLDataScratchPad.CommunicationsConfig.AddrEth2.PortsAssigned = thePortList.ToArray()
                End If


                ' VLANs are matched by name. A control with no matching config is skipped, and a
                ' Nothing VLANsConfigs throws once the panel holds any control.
                For Each theVLANControl As VLANControl In pnlEthernetVLANs.Controls
                    Dim VLANByName As MCLLib.cVLANConfig = Nothing
                    For Each VLANConf As MCLLib.cVLANConfig In m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs
                        If VLANConf.VLANName.Equals(theVLANControl.VLANName) Then
                            VLANByName = VLANConf
                        End If
                    Next

                    If VLANByName IsNot Nothing Then
                        thePortList = GetPortsList(theVLANControl.PortAssignmentCheckboxes)
                        VLANByName.PortsAssigned = thePortList.ToArray()
                    End If
                Next

                For Each theVLANControl As VLANControl In pnlEthernet2VLANs.Controls
                    Dim VLANByName As MCLLib.cVLANConfig = Nothing

                    For Each VLANConf As MCLLib.cVLANConfig In m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs
                        If VLANConf.VLANName.Equals(theVLANControl.VLANName) Then
                            VLANByName = VLANConf
                        End If
                    Next

                    If VLANByName IsNot Nothing Then
                        thePortList = GetPortsList(theVLANControl.PortAssignmentCheckboxes)
                        VLANByName.PortsAssigned = thePortList.ToArray()
                    End If
                Next

            End If


            'Now set UI to reflect 'assigned ports'
            Dim PortOrderNum As Integer = 0

            If ethInterface1Control.PortAssignmentCheckboxes IsNot Nothing Then
                For Each cb As CheckBox In ethInterface1Control.PortAssignmentCheckboxes
                    cb.Enabled = chkPortAssignmentEnabled.Checked

                    If chkPortAssignmentEnabled.Checked = False Then
                        cb.Checked = True
                    Else
                        cb.Checked = GetPortAssignmentCheckboxState(m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(PortOrderNum), m_MCLDataScratchPad.CommunicationsConfig.Addresses.PortsAssigned)
                    End If

                    PortOrderNum += 1
                Next
            End If
            If ethInterface2Control.PortAssignmentCheckboxes IsNot Nothing Then
                PortOrderNum = 0
                For Each cb As CheckBox In ethInterface2Control.PortAssignmentCheckboxes

                    cb.Enabled = chkPortAssignmentEnabled.Checked

                    If chkPortAssignmentEnabled.Checked = False Then
                        cb.Checked = True
                    Else
                        cb.Checked = GetPortAssignmentCheckboxState(m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(PortOrderNum), m_MCLDataScratchPad.CommunicationsConfig.AddrEth2.PortsAssigned)
                    End If
                    PortOrderNum += 1
                Next
            End If

            'Process VLAN port assignments 
            'Only if the panel exists
            If pnlEthernetVLANs IsNot Nothing Then
                For Each theVLANControl As VLANControl In pnlEthernetVLANs.Controls
                    PortOrderNum = 0
                    For Each cb As CheckBox In theVLANControl.PortAssignmentCheckboxes
                        cb.Enabled = chkPortAssignmentEnabled.Checked

                        If chkPortAssignmentEnabled.Checked = False Then
                            cb.Checked = True
                        Else
                            Dim VLANByName As MCLLib.cVLANConfig = Nothing

                            For Each VLANConf As MCLLib.cVLANConfig In m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs
                                If VLANConf.VLANName.Equals(theVLANControl.VLANName) Then
                                    VLANByName = VLANConf
                                End If
                            Next
                            ' With assignment on, every VLAN control's name must match an entry in
                            ' VLANsConfigs, otherwise VLANByName stays Nothing and this line
                            ' throws. If two entries share a name, the last one wins.
                            cb.Checked = GetPortAssignmentCheckboxState(m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(PortOrderNum), VLANByName.PortsAssigned)
                        End If
                        PortOrderNum += 1
                    Next
                Next
            End If

            If pnlEthernet2VLANs IsNot Nothing Then
                For Each theVLANControl As VLANControl In pnlEthernet2VLANs.Controls
                    PortOrderNum = 0
                    For Each cb As CheckBox In theVLANControl.PortAssignmentCheckboxes

                        cb.Enabled = chkPortAssignmentEnabled.Checked

                        If chkPortAssignmentEnabled.Checked = False Then
                            cb.Checked = True
                        Else
                            Dim VLANByName As MCLLib.cVLANConfig = Nothing

                            For Each VLANConf As MCLLib.cVLANConfig In m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs
                                If VLANConf.VLANName.Equals(theVLANControl.VLANName) Then
                                    VLANByName = VLANConf
                                End If
                            Next
                            cb.Checked = GetPortAssignmentCheckboxState(m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations(PortOrderNum), VLANByName.PortsAssigned)
                        End If
                        PortOrderNum += 1
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' True only if every port of the presentation is in ports. Example: presentation {1, 2} with
    ''' ports {1, 2, 3} gives True, with ports {1} gives False. A presentation with no ports always
    ''' gives True. A Nothing ports array gives False unless the presentation is empty.
    ''' </summary>
    Private Function GetPortAssignmentCheckboxState(portPresent As MCLLib.cPortAssignmentPresent, ports() As Integer) As Boolean
        GetPortAssignmentCheckboxState = True

        For Each P2 As Integer In portPresent.Ports
            Dim Found As Boolean = False
            If ports IsNot Nothing Then
                For Each P1 As Integer In ports
                    If P2 = P1 Then
                        Found = True
                        Exit For
                    End If
                Next
            End If
            If Found = False Then
                GetPortAssignmentCheckboxState = False
                Exit For
            End If

        Next

    End Function

    ''' <summary>
    ''' No Handles clause, so this runs only where it is attached at run time.
    ''' </summary>
    Private Sub SomethingHasChanged_Communication_DynamicControls(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If m_BlockChangeMarker Then Return

        m_ChangeIsSCDRelated = True
        SetDataChangeMarkerState(True)

    End Sub

    Private Sub SomethingHasChanged_IPAddress(ByVal sender As System.Object, ByVal e As MyControlLib.IPFieldChangedEventArgs) Handles ethInterface1Control.ControlChanged, ethInterface2Control.ControlChanged
        If m_BlockChangeMarker Then Return

        m_ChangeIsSCDRelated = True
        SetDataChangeMarkerState(True)


    End Sub

#Region "### SNTP ### IP Address"

    Private Sub SomethingHasChanged_SNTP_IPAddress(sender As Object, e As MyControlLib.IPFieldChangedEventArgs) Handles ipcSNTPIPAddress.FieldChangedEvent
        If m_BlockChangeMarker Then Return

        'Reset the value container for this SNTP name'
        cmbSNTP_Name.SelectedItem = Nothing
        txtSNTPSubNetwork.Text = String.Empty
        txtSNTPAPName.Text = String.Empty

        SetDataChangeMarkerState(True)

    End Sub

#End Region

#End Region

#Region "Update Configuration Template"

    ''' <summary>
    ''' Saves the current configuration to a temp file, updates it against the chosen template,
    ''' merges in data from the template and rebuilds the form. Cancelling the dialog changes
    ''' nothing.
    ''' </summary>
    Private Sub UpdateConfigurationTemplateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateConfigurationTemplateToolStripMenuItem.Click

        Dim frm As New frmNewMCL
        'Use prepare template but don't concern with .MCB creation'
        If frm.PerformPreProcessing = True Then

            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                Dim strMCBSaveFilename As String = String.Empty
                Dim strMCBUpdatedFilename As String = String.Empty
                Dim strNotePadfilename As String = String.Empty

                Try
                    MyParentControl.SetWaitCursor(True)

                    'Make sure no uncommitted data changes are lost
                    UpdateMCL_Manager()

                    'Copy structure to pass to existing file updater
                    Dim MCLStruct As New MCLLib.cMCLData
                    Dim MCLfilter As New MCLLib.cMCLFilter

                    ' Only Edition 1 fills MCLStruct. For later editions MCLStruct stays empty and
                    ' the scratchpad is saved directly.
                    If (m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1) Then
                        'Ensure data wrt IEC61850 edition is correct - also, saveable to MCB
                        MCLfilter.FilterMCLData(m_MCLDataScratchPad, MCLStruct)
                    End If


                    'Create file to store MCB to
                    strMCBSaveFilename = System.IO.Path.GetTempFileName
                    ' GetTempFileName creates an empty file to reserve a unique name. Deleting it
                    ' keeps only the name, so the File.Exists check further down shows whether the
                    ' save actually wrote output.
                    IO.File.Delete(strMCBSaveFilename)

                    'Create file to store updated existing config to
                    strMCBUpdatedFilename = Path.GetTempFileName
                    IO.File.Delete(strMCBUpdatedFilename)


                    strNotePadfilename = IO.Path.GetTempFileName
                    IO.File.Delete(strNotePadfilename)


                    Dim theIO As New MCLLib.cMCB

                    'Get a temp copy of the current config out of GUI for interrogation
                    If (m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1) Then
                        'Save the current config to .MCB
                        theIO.EncodeMCLToMCB(MCLStruct, m_IED, strMCBSaveFilename)
                    Else
                        Dim Configsaver = New cSaveConfiguration(MyParentControl, strMCBSaveFilename, cSaveConfiguration.SAVEACTION.SAVE, m_MCLDataScratchPad, m_IED, MyParentControl.TheRecentFileList, My.Resources.VALUE_SAVE & " '" & Me.Text & "' " & My.Resources.VALUE_AS_DOTS, m_Associated_ICD_file)
                        Configsaver.ShowMessages = False
                        Configsaver.Execute()
                    End If


                    Dim IEDMCLFileKey As String = m_IED.Filename

                    'Preserve Manual Edit state 
                    Dim blnManualEdit As Boolean = In_Manual_edit_mode()
                    ' Captured before the scratchpad is replaced, because the VLAN controls that
                    ' need clearing were built for the old configuration, not the updated one.
                    Dim blnVLANSupported As Boolean = m_MCLDataScratchPad.IEDDetails.VLANSupport




                    ' If the save wrote no file, the method ends without a message.
                    If File.Exists(strMCBSaveFilename) Then
                        Dim strReportOfChanges As String = String.Empty

                        'Carry out MCL update
                        Dim theIEC_Ed = m_MCLDataScratchPad.IEC_Ed
                        Dim theMCLUpdater As New MCLLib.cMCLUpdater(strMCBSaveFilename, frm.Template_filename, theIEC_Ed)
                        Dim noMCLStruct As New MCLLib.cMCLData()

                        ' Any result other than UPDATED leaves the form as it was and shows an
                        ' error.
                        If (theMCLUpdater.Perform_update(strMCBUpdatedFilename, strReportOfChanges, noMCLStruct) = MCLLib.cMCLUpdater.ERR_NO_ERROR) Then
                            Dim blnContinue As Boolean = True
                            ' An empty report skips the Notepad view and the prompt. The update
                            ' then goes ahead without asking.
                            If String.IsNullOrEmpty(strReportOfChanges) = False Then
                                'First we write out to file - then open
                                'Write report to file
                                Dim objFileOut As New System.IO.StreamWriter(strNotePadfilename, False)
                                objFileOut.Write(strReportOfChanges)
                                objFileOut.Flush()
                                objFileOut.Close()
                                'Open report with admin by passing control back to windows
                                Shell("Notepad.exe """ & strNotePadfilename & """", vbNormalFocus)

                                Dim theWarningMsg As String = My.Resources.MSGBOX_UPDATE_WARNING_CID
                                If theIEC_Ed = SCLLib.IEC_Edition.Edition_1 Then
                                    theWarningMsg = My.Resources.MSGBOX_UPDATE_WARNING_MCL
                                End If

                                If cApplicationMessageBox.Show(theWarningMsg & _
                                                           vbCrLf & My.Resources.MSGBOX_WISH_TO_CONTINUE, _
                                                           MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                                    blnContinue = False
                                End If
                            End If

                            If blnContinue Then
                                'Load updated file in scratchpad
                                m_MCLDataScratchPad = New MCLLib.cMCLData()

                                Dim ModeledIED As MCLLib.cMCL
                                Dim ModeledIEDFromSCL() As SCLLib.cIEDIdentification
                                Dim SCLModeledProvider As MCLLib.cMCLData
                                Dim ExistingModeledFromIED As MCLLib.cMCL

                                m_Associated_ICD_file = frm.Template_filename

                                If theIEC_Ed = SCLLib.IEC_Edition.Edition_1 Then
                                    m_IED = New SCLLib.cIEDIdentification
                                    theIO.DecodeMCLFromMCB(strMCBUpdatedFilename, m_MCLDataScratchPad, m_IED)

                                Else
                                    'ICD/CID version

                                    'Set here the Filename of the corresponding SCD file
                                    m_IED.Filename = m_Associated_ICD_file


                                    ' Takes the first IED of the template. A template with no IED
                                    ' throws, and the Catch below reports it.
                                    Dim SCL_Saver As New cSaveConfiguration(MyParentControl, strMCBUpdatedFilename, cSaveConfiguration.SAVEACTION.SAVE, noMCLStruct, New SCLLib.cSCL(m_IED.Filename).GenerateIEDSummary()(0), MyParentControl.TheRecentFileList, My.Resources.VALUE_SAVE & " '" & Me.Text & "' " & My.Resources.VALUE_AS_DOTS, m_Associated_ICD_file)
                                    SCL_Saver.ShowMessages = False

                                    SCL_Saver.Execute()

                                    If String.IsNullOrEmpty(SCL_Saver.ErrorMessage) AndAlso String.IsNullOrEmpty(SCL_Saver.SavedFilename) = False Then
                                        ExistingModeledFromIED = New MCLLib.cMCL(strMCBUpdatedFilename)
                                        'It's SCL - so required to be SCD data if it already exists in a newly edited file

                                        m_IED = New SCLLib.cSCL(strMCBUpdatedFilename).GenerateIEDSummary()(0)
                                        m_MCLDataScratchPad = ExistingModeledFromIED.GenerateMCLFromSCLEd2(m_IED)

                                        ' m_IED is rebuilt from the saved file, then its Filename
                                        ' is pointed back at the template.
                                        m_IED.Filename = m_Associated_ICD_file
                                        m_Source_SCL_filename = strMCBUpdatedFilename

                                    End If
                                End If


                                'Modeled IED will extract new data from ICD/CID file
                                ModeledIED = New MCLLib.cMCL(m_Associated_ICD_file)
                                ' Only the first IED of the template is used for the merge.
                                ModeledIEDFromSCL = New SCLLib.cSCL(frm.Template_filename).GenerateIEDSummary
                                'Get new data from new IED from new ICD file via SCL modeler
                                If theIEC_Ed = SCLLib.IEC_Edition.Edition_1 Then
                                    SCLModeledProvider = ModeledIED.GenerateMCLFromSCL(ModeledIEDFromSCL(0))
                                Else
                                    SCLModeledProvider = ModeledIED.GenerateMCLFromSCLEd2(ModeledIEDFromSCL(0))
                                End If

                                'Now merge existing configuration with new stuff
                                MergeMCLDataStructures(m_IED, m_MCLDataScratchPad, ModeledIEDFromSCL(0), SCLModeledProvider)


                                'Make the page manager blank
                                _PanelManager.SelectedPanel = gmpBlank

                                tvPages.Nodes.Clear()

                                ' Uses the VLAN flag captured before the update. Removing the
                                ' dynamic controls before Initialise keeps them from being
                                ' duplicated in the table panels.
                                If blnVLANSupported Then
                                    'Remove all VLAN related controls => they are dynamically added AND placed in the table panel. 
                                    'The only way to get rid of them is to explicitly remove them
                                    Me.ClearVLANControls()
                                End If

                                ' Decided on the merged data, unlike the VLAN clear above.
                                If m_MCLDataScratchPad.IEDDetails.PBSupported Then SMVMainControlPanel.Controls.Clear()

                                Me.Initialise()
                                Me.Configure_for_MCL_Version(m_MCLDataScratchPad.Version)

                                ' Manual edit mode is restored only if it was on before the
                                ' update.
                                If blnManualEdit Then
                                    'Initialise the Tree view page system and set to first page
                                    Configure_Browser_state(tvPages.Nodes, False)

                                    EnableCommunicationControls(True)
                                End If

                                ' For both editions the source file ends as the template path.
                                m_Source_SCL_filename = m_Associated_ICD_file

                                ' Relies on Initialise having added at least one tree node.
                                Me.Find_and_select_MCL_TreeNode(Me.tvPages.Nodes(0), My.Resources.SECTION_IED_DETAILS, False)

                            End If
                        Else
                            cApplicationMessageBox.Show(My.Resources.ERROR_UPDATING_TEMPLATE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End If

                Catch ex As Exception
                    ' Any failure ends the operation with this message. Changes already made to
                    ' the form's fields are not rolled back.
                    cApplicationMessageBox.Show(ex.Message & vbCrLf & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Finally
                    'We could have a secondary error in cleanup of Temp files
                    Try
                        'Delete any temp files after each individual file is processed
                        If String.IsNullOrEmpty(strMCBSaveFilename) = False AndAlso File.Exists(strMCBSaveFilename) Then IO.File.Delete(strMCBSaveFilename)
                        If String.IsNullOrEmpty(strMCBUpdatedFilename) = False AndAlso File.Exists(strMCBUpdatedFilename) Then IO.File.Delete(strMCBUpdatedFilename)
                        If String.IsNullOrEmpty(strNotePadfilename) = False AndAlso File.Exists(strNotePadfilename) Then IO.File.Delete(strNotePadfilename)
                    Catch
                    End Try

                    ' The inner Try swallows cleanup errors, so the wait cursor is always
                    ' restored.
                    MyParentControl.SetWaitCursor(False)
                End Try

            End If
        End If


    End Sub

    'If the update was successful then a checklist of the requirements unfulfilled 
    ' is written to notepad and the operator is prompted whether to continue or cancel the operation

#End Region

End Class
