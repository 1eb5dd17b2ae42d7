Option Explicit On
Imports System.IO
Imports System.Reflection
Imports System.Reflection.Assembly
Imports System.Windows.Forms.MouseEventArgs
Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports MCLLib
Imports MCLLib.cPresentation
Imports SCLLib
Imports IEDCommon
Imports SCLLib.cSCL
Imports CommsItemControl


Partial Public Class frmMCLEditor

#Region "Helper functions for host form to groupbox and associated controls"

    ''' <summary>
    ''' Adds the IED details node under IED_Node and fills the details group box. When the version
    ''' ends with the edited marker, exactly that many characters are removed from the end and the
    ''' rest is trimmed. m_EditedFlagOnLoad then records that the marker has to be restored on save.
    ''' </summary>
    Private Sub Initialise_IEDDetails(ByRef IED_Node As TreeNode)
        'First let's deal with the case where we are loading up a previous MCL file which was created by this program - but subsequently edited 
        'by a user. A quirk of the program means that after a user edits and saves the file, the word EDITED would be appended to the IED Revision 
        'string. Let's check that quirk here and strip it from there and set a flag which would ensure this gets written out during save. 
        If m_MCLDataScratchPad.IEDDetails.SCLVersion.EndsWith(MCL_EDITED_FLAG_FOR_VERSION_ID) Then
            'This means that in our case, the html version string from the file say 0.3.EDITED would now show up as just 0.3
            m_MCLDataScratchPad.IEDDetails.SCLVersion = m_MCLDataScratchPad.IEDDetails.SCLVersion.Remove(m_MCLDataScratchPad.IEDDetails.SCLVersion.Length - MCL_EDITED_FLAG_FOR_VERSION_ID.Length, MCL_EDITED_FLAG_FOR_VERSION_ID.Length)
            'Also let's get rid of any white space that we might have introduced in the above action
            m_MCLDataScratchPad.IEDDetails.SCLVersion = m_MCLDataScratchPad.IEDDetails.SCLVersion.Trim()
            'So for the remainder of this file load, it would look like the file has not been edited, the IED version is 0.3
            'That means that the next edit would be labeled as 0.4 and not 0.3
            'Set the var that would let the save code know to append the EDITED string to the Version info
            m_EditedFlagOnLoad = True
        End If
        Dim iIEDGroup_icon As Integer = Get_section_image(My.Resources.SECTION_IED_DETAILS)
        Dim IED_Settings_Node As New TreeNode(My.Resources.SECTION_IED_DETAILS, iIEDGroup_icon, iIEDGroup_icon)
        IED_Settings_Node.Tag = gmpIED_Details
        'OK now that we have the node - let's add it to the tree for the IED
        IED_Node.Nodes.Add(IED_Settings_Node)

        ' SCLID, SCLVersion and IEDName must not be Nothing here, because Trim is called on each
        ' of them.
        txtSubstationID.Text = m_MCLDataScratchPad.IEDDetails.SCLID.Trim
        txtSubstationVersion.Text = m_MCLDataScratchPad.IEDDetails.SCLVersion.Trim
        txtIEDName.Text = m_MCLDataScratchPad.IEDDetails.IEDName.Trim
        txtIEDDescription.Text = m_IED.IEDDescription
        txtIEDType.Text = m_IED.IEDType
        txtIEDConfigRev.Text = m_IED.ConfigRev
        'Check if we loaded this from an .icd file - if so add the ICD file name used to populate this .mcl
        'file next to the template button
        If String.Equals(System.IO.Path.GetExtension(m_Associated_ICD_file).ToUpperInvariant(), ".ICD") Then
            ' Reached only when the extension matches .ICD in any letter case. Only the file name
            ' is shown, not the folder. For any other extension, the text box keeps its current
            ' text.
            txtIED_ICDTemplate.Text = System.IO.Path.GetFileName(m_Associated_ICD_file)
        End If
        ' Cleared first so each model is listed once. Every model, including the last, is followed
        ' by a newline.
        Me.txtSupportedModels.Text = String.Empty
        For Each sModel As String In m_IED.ModelNumbers
            Me.txtSupportedModels.Text = txtSupportedModels.Text & sModel & vbNewLine
        Next
        'Set the Edition option for SCL. We will by default select the newest edition - Ed 2.1 
        'This will be common to both ECF and MCL. Recall that we roll up both ECF as well as MCL data into a 
        'single file - so we should arrive at a common spot for generating the final edition of SCL file.
        If m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1 Then
            'Let's populate this MCL version there as well
            Display_MCL_Version()
        Else
            ' From Edition 2 onwards, the revision string read from the file is shown instead of
            ' the major.minor pair.
            MCL_version_textbox.Text = m_MCLDataScratchPad.IEDDetails.SCLRevision_ed2
        End If

        txtUniqueID.Text = m_MCLDataScratchPad.IEDDetails.UniqueID
        ' Without a schema version, the label and text box keep their designer visibility.
        If Not String.IsNullOrEmpty(Me.m_SCL_Schema_ver) Then
            'Show the Scl schema version here on the screen
            Me.lblSCL_SchemaVersion.Visible = True
            Me.txtSCLSchemaVersion.Visible = True
            Me.txtSCLSchemaVersion.Text = m_SCL_Schema_ver
        End If

        'Start out with the presentation control group box collapsed 
        cgBoxIED_Template_details.Collapse(True)
    End Sub
    Private Sub Display_MCL_Version()
        ' Convert.ToByte throws OverflowException for a major version outside 0 to 255. For
        ' example, major 0 and minor 3 display as 0.3.
        MCL_version_textbox.Text = Convert.ToByte(m_MCLDataScratchPad.Version.Major_version).ToString & "." & m_MCLDataScratchPad.Version.Minor_version.ToString
    End Sub
    ''' <summary>
    ''' IED Communicaiton details
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Initialise_Ethernet(ByRef IED_Node As TreeNode)
        Dim iEthernetGroup_icon As Integer = Get_section_image(My.Resources.SECTION_COMMS)
        Dim Ethernet_Node As New TreeNode(My.Resources.SECTION_COMMS, iEthernetGroup_icon, iEthernetGroup_icon)
        Ethernet_Node.Tag = gmpCommunications
        'OK now that we have the node for the Ethernet group, let's add it to it's parent
        'there is only 1 address structure per file
        IED_Node.Nodes.Add(Ethernet_Node)

        txtEthernetAPName.Text = m_MCLDataScratchPad.CommunicationsConfig.APName
        txtEthernetSubNetwork.Text = m_MCLDataScratchPad.CommunicationsConfig.Subnetwork_name
        'Read in the Ethernetaddress wqhich are now LOADED into 2 groupboxes
        'The first groupbox houses the !!main Ethernet ethernet card, and also (possibly) 
        '1 set of VLAN rows for ethernet1
        'Ethernet2 houses the !!main Ethernet ethernet card, and also (possibly) 
        '1 set of VLAN rows for Ethernet2
        '********************** Ethernet1 main details .................
        ethInterface1Control.IpAddress = m_MCLDataScratchPad.CommunicationsConfig.Addresses.IPAddress
        ethInterface1Control.SubnetMask = m_MCLDataScratchPad.CommunicationsConfig.Addresses.SubNetMask
        ethInterface1Control.GatewayAddress = m_MCLDataScratchPad.CommunicationsConfig.Addresses.Gateway
        'OK we will now display the 2nd ethernet bank if we are in the rejuvenated
        'ethernet mode - or else we but display the standard ethernet section
        If m_MCLDataScratchPad.IsRejuvenated Then
            '******************************************* Rejuvenated mode
            'We will let the clever new user control 1. Display any Ethernet as supported 2.Display the 
            'correct comms interface
            lblSubNwk.Text = My.Resources.VALUE_INTERFACE_1 & " " & lblSubNwk.Text
            ' The prefix is added to the current label text, so this runs once per form load to
            ' avoid repeating it.
            lblSubNwk2.Visible = True
            txtEthernetSubNetwork2.Visible = True
            lblEthernet.Visible = True
            lblEthernet2.Visible = True
            pnlEthernet2.Visible = True
            txtEthernetSubNetwork2.Text = m_MCLDataScratchPad.CommunicationsConfig.SubNet2Name
            '********************** Ethernet 2 addresses
            ethInterface2Control.IpAddress = m_MCLDataScratchPad.CommunicationsConfig.AddrEth2.IPAddress
            ethInterface2Control.SubnetMask = m_MCLDataScratchPad.CommunicationsConfig.AddrEth2.SubNetMask
            ethInterface2Control.GatewayAddress = m_MCLDataScratchPad.CommunicationsConfig.AddrEth2.Gateway
        Else
            '************************************* Standard mode - Ethernet 2 is invisible
            lblEthernet2.Visible = False
            ' Only Glass and Copper set a radio button. Any other media value leaves both buttons
            ' as they were.
            pnlEthernet2.Visible = False
            'The type of media is also no longer attached 1:1 to ethernet1 and ethernet2
            'it depends on the model of ethernet card - which we read in
            'If we have a Busbar connection as well - it is possible to hook that up to a copper bus 
            'to attach to a switch. Hence- we support both standard fibre as well as copper connections for ethernet interfaces
            'For the ethernet1 mode it would depend on the config option read in - as we have not yet read in the model of ethernet card 
            Select Case m_MCLDataScratchPad.CommunicationsConfig.DefaultMedia
                Case MCLLib.MediaType.FOC
                    radEthernetFibre.Checked = True
                Case MCLLib.MediaType.BaseT10
                    radEthernetCopper.Checked = True
            End Select
        End If
        If m_MCLDataScratchPad.IEDDetails.VLANSupport Then
            'Initialise the right Ethernet Layout pnl counterparts & .....
            'Port assignment & VLAN checkboxes 
            Me.pnlEthernetVLANAndPortAssgignmentsCheckboxes.Visible = True
            Me.chkVLANEnabled.Visible = True
            'Let's initally mark these guys from the configuration.
            '(Since by the guidelines of the CIGRE working group - if these configs are present we can always assume that they user wants to use these features
            ' because these envevelop the IED model
            '(This causes 1. Adds only applicable VLANs and port assignments to the configuration file.... 
            '(2. Reduces user input efforts. Also saves dosent change these cars in future from their initial predefined state.)
            Me.chkVLANEnabled.Checked = m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigured
            ' Both checkboxes must be set before getListOfPortAssignmentCheckboxes runs below,
            ' because that function reads chkPortAssignmentEnabled.Checked. When it is unchecked,
            ' every generated port checkbox comes out checked and disabled, whatever ports are
            ' assigned.
            Me.chkPortAssignmentEnabled.Checked = m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentConfigured
            'If the port assignment config has not been configured - leave it unchecked and disabled
            If m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations Is Nothing OrElse
            m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations.Length = 0 Then
                ' With no presentations to build checkboxes from, the option is forced off and
                ' locked, whatever the file says.
                Me.chkPortAssignmentEnabled.Checked = False
                Me.chkPortAssignmentEnabled.Enabled = False
            End If

            'Port assignments
            Dim PortAssignmentCheckboxes As List(Of CheckBox)
            'Now we have the port assignment checkboxes - we can do some more relevant stuff with them - once the UI has been created
            '. We can check them off 
            'if they are made available as an option for this MCL file
            'Now we can create custom tooltips for each of the different fields there , which can vary depending on the type of communciations interface 
            'Also we can create custom labels which will get their text from the port Assignment presentation.....!!!!
            PortAssignmentCheckboxes = getListOfPortAssignmentCheckboxes(m_MCLDataScratchPad.CommunicationsConfig.Addresses.PortsAssigned)

            'OK now that the port assignment checkboxes have been generated - let's set up a host for any edit actions when he selects the check boxes
            For Each chk As CheckBox In PortAssignmentCheckboxes
                ' The handler is attached only after the checkbox's Checked state was set during
                ' creation, so filling the form from the file does not fire the change handler.
                AddHandler chk.CheckedChanged, AddressOf SomethingHasChanged_Communication_DynamicControls
            Next
            'Until now we were tracking edits in the addresses thorugh textbox edits. But since we will maybe be moving/copying
            'these text boxes collectively as one object into the BIG picture - in addition to this we have the port assignment
            'checlbox edits as well. Hence we need an overarching method to track these
            'edits. We call this SomethingHasChanged()
            'Let's host the event on this entity.
            ethInterface1Control.PortAssignmentCheckboxes = PortAssignmentCheckboxes.ToArray

            If m_MCLDataScratchPad.IsRejuvenated Then
                ' The Ethernet 1 checkboxes were already copied out by ToArray, so reusing this
                ' variable does not affect them.
                PortAssignmentCheckboxes = getListOfPortAssignmentCheckboxes(m_MCLDataScratchPad.CommunicationsConfig.AddrEth2.PortsAssigned)
                'OK now that the port assignment checkboxes have been generated - let's set up a host for any edit actions when he selects the check boxes
                For Each chk As CheckBox In PortAssignmentCheckboxes
                    AddHandler chk.CheckedChanged, AddressOf SomethingHasChanged_Communication_DynamicControls
                Next
                ethInterface2Control.PortAssignmentCheckboxes = PortAssignmentCheckboxes.ToArray
            End If

            'DO WE NEED TO INITIALIZE VLANS THAT CORR. TO THE 1ST GROUPBOX ON TOP
            Dim bVLANs As Boolean = False
            Dim bVLANsEth2 = False
            ' Each array is initialised only when it has entries. This also keeps the column-width
            ' division in the initialisers away from a zero length.
            If m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs IsNot Nothing AndAlso
            m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs.Length > 0 Then
                'Initialize Eth1 VLANS
                InitalizeVLANsForEth1()
                bVLANs = True
            End If
            If m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs IsNot Nothing AndAlso
            m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs.Length > 0 Then
                InitializeVLANsForEth2()
                bVLANsEth2 = True
            End If

            'Give caveat to user if yes or no VLAN is available. Only if he checks the VLAN checkbox option
            'Show him the VLAN Id checkbox
            If bVLANs OrElse bVLANsEth2 Then
                'Since VLANs are present as an option - he may use VLANs if he likes, by checking the checkbox
                Me.ethInterface1Control.VLANMode = True
                ' VLAN mode is turned on for both interfaces when either one has VLANs.
                Me.ethInterface2Control.VLANMode = True
                Me.lblVLANId.Visible = True
            Else
                'NO VLAN is defined by CIGRE for this IED. 
                'We noew take care to not make the VLAn check box visible - so that the user does not enable any vlans for this ied
                'This avoids creation of extra VLANTag and polllutiing of the SCL with unwanted information 
                'Checking only for Ethernet1 VLANS - as we usually define all VLANs for both ethernet1 and 2 at once
                'VLAN setting in end2end have to be accomplished seperately for both ethernets anyways. 
                'So no vlan for ethernet1 = no vlans for ethernet2
                Me.chkVLANEnabled.Checked = False
                ' Unchecked and disabled together. This matches the state that the hover tooltip
                ' reports as having no predefined VLANs.
                Me.chkVLANEnabled.Enabled = False
                'DO NOT SHOW ANY VLAN INFO EVEN FROM USER'S CL REQUESTS
                ethInterface1Control.VLANMode = False
                ethInterface2Control.VLANMode = False
                Me.pnlEthernetVLANsNames.Visible = False
                Me.pnlEthernet2VLANsNames.Visible = False
                Me.lblVLANId.Visible = False
            End If
            'Column of labels that display the Ethernet1 and ethernet2
            'port assignment description and other information thorugh tooltips depending on the type of ethernet module 
            'communication type, CIGRE document, etc user is using
            'These group of labels should be placed in a column level with the
            'columns of the IP Address, subnet mask and gateway address that it houses for both Ethernet1 and 2
            'Add label for each port assignment present text
            Dim PortAssignmentLabels As List(Of Label)
            PortAssignmentLabels = New List(Of Label)

            ' Rows 0 to 3 hold the labels placed in the designer. Each presentation takes the next
            ' row, and the empty filler goes in the first free row. For example, 3 presentations
            ' take rows 4, 5 and 6, and the filler takes row 7.
            Dim labelIndexCounter As Integer = 4 'Starting point after physically created labels'
            'Purpose => create port assignment label group that gets info from the port Assignment
            'presentation to give  a tooltip and sometimes even text
            'Purpose => To give user more simplified and concise info about each of these port
            'Ethernet1
            If m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations IsNot Nothing Then
                For Each portAP As cPortAssignmentPresent In m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations
                    Dim newLabel As New Label
                    newLabel.AutoSize = True
                    newLabel.Margin = New Padding(0)
                    newLabel.Padding = New Padding(0)
                    ' For example, a presentation named A with detail B produces the label text "A
                    ' (B):".
                    newLabel.Text = String.Format("{0} ({1}):", portAP.Name, portAP.CommDetail)
                    newLabel.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                    ' TableLayoutPanel.Controls.Add takes the column first, then the row.
                    Me.pnlEthernetFieldsLabels.Controls.Add(newLabel, 0, labelIndexCounter)
                    PortAssignmentLabels.Add(newLabel)
                    labelIndexCounter += 1
            Next
            End If
            Me.portAssignmentsLabels = PortAssignmentLabels.ToArray

            'EMPTY Label to occupy frame for last remaining cell in the table layout panel
            Me.pnlEthernetFieldsLabels.Controls.Add(New Label(), 0, labelIndexCounter)
        Else
            'No VLANs to be factored in for this ied - and no port assignment checkboxes - as they are not present default
            ethInterface1Control.VLANMode = False
            ethInterface2Control.VLANMode = False

            'We are defaulting to having no VLAN for this combo IED - the user will never have the option of using the associated VLAN and port assigbnment checkbox divs for this IED
            Me.pnlEthernetVLANs.Visible = False
            ' Without VLAN support, none of the VLAN or port assignment panels or checkboxes are
            ' shown. The filler label below therefore goes straight into row 4.
            Me.pnlEthernet2VLANs.Visible = False
            Me.pnlEthernetVLANsNames.Visible = False
            Me.pnlEthernet2VLANsNames.Visible = False
            Me.chkVLANEnabled.Visible = False
            Me.chkPortAssignmentEnabled.Visible = False
            'In this case, we don't need to update the table layout panel with extra frame labels for VLAN names and port assignments. We can just display one label (value 0 in next call)
            '(We expect to get an abrupt separation of end2end addresses and controls like DBLock etc unlike a graduation
            'as is the case with VLANS and port asssignments which should ideally be easy to read from a column point of view)
            'Empty Label to occupy frame for last remaining cell in the table layout panel
            Me.pnlEthernetFieldsLabels.Controls.Add(New Label, 0, 4)
        End If
        'HACK- To diasble the end to end addresses by default
        EnableCommunicationControls(False)
        'OK - now that the UI has been generated for the IP address & other attruibutes for vlanned ethernets and non-vlanned ones
        'Let's repair the ethernet db lock
        ReadWriteHelper.WriteNumberValue(Me.numEthernetDBLockTimeout, m_MCLDataScratchPad.CommunicationsConfig.Timeout, AddressOf ConvertSecsToMinsAndRound)
        'Read in the tcp strings
        ReadWriteHelper.WriteNumberValue(Me.numEthernetTCPKeepAlive, m_MCLDataScratchPad.CommunicationsConfig.TCPKeepAlive, Nothing)

        'Now that our UI is insain and we have made readable by a user 
        'Air out the ethernet port assignment 
        'labels, such that 1:1 tallying of spacing as is between all the ethernet1 physical modules with 1 distinct ethernet card per row
        'Use the rowheights of the physical modules
        Dim rowheights() As Integer = ethInterface1Control.tableLayoutPanelContainer.GetRowHeights
        'Set the number of rows to the number needed - since we suspect this is failing
        Me.pnlEthernetFieldsLabels.RowStyles.Clear()
        Dim i As Integer = 0
        ' Each label row gets the measured height of the matching row in the Ethernet 1 control,
        ' so every port assignment label lines up with its checkbox row. GetRowHeights reflects
        ' the current layout, so this step has to come after all controls above are in place.
        For Each rowHeight As Integer In rowheights
            Me.pnlEthernetFieldsLabels.RowStyles.Add(New RowStyle(SizeType.Absolute, rowHeight))
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' False disables every address, VLAN and port assignment control. True re-enables the VLAN
    ''' checkbox only when some VLAN exists, and the port assignment checkbox only when
    ''' presentations exist; otherwise it unchecks and disables them.
    ''' </summary>
    Private Sub EnableCommunicationControls(ByVal state As Boolean)
        'Only enabled if VLANs are enabled 
        If state Then
            ' Same rule as at load: the VLAN option is never enabled when neither interface has
            ' VLANs.
            If DoesAnyVLANExist() = False Then
                Me.chkVLANEnabled.Checked = False
                Me.chkVLANEnabled.Enabled = False
            Else
                Me.chkVLANEnabled.Enabled = True
            End If
            ' Same rule as at load: the port assignment option is never enabled without
            ' presentations.
            If m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations Is Nothing OrElse
            m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations.Length = 0 Then
                Me.chkPortAssignmentEnabled.Checked = False
                Me.chkPortAssignmentEnabled.Enabled = False
            Else
                Me.chkPortAssignmentEnabled.Enabled = True
            End If
        Else
            Me.chkVLANEnabled.Enabled = False
            Me.chkPortAssignmentEnabled.Enabled = False
        End If

        ethInterface1Control.EnableAddressControls(state)
        ethInterface2Control.EnableAddressControls(state)
        'Also sisable the port assignment checboxes
        Dim bPortAssignment As Boolean = state
        ' Port checkboxes are enabled only when the controls are being enabled and the port
        ' assignment option is checked. If either is false, they stay disabled.
        If Not Me.chkPortAssignmentEnabled.Checked Then bPortAssignment = False

        ' The checkbox arrays are assigned only when VLAN support is on, so each loop is skipped
        ' when the array is Nothing.
        If ethInterface1Control.PortAssignmentCheckboxes IsNot Nothing Then
            For Each chk As CheckBox In ethInterface1Control.PortAssignmentCheckboxes
                chk.Enabled = bPortAssignment
            Next
        End If
        If ethInterface2Control.PortAssignmentCheckboxes IsNot Nothing Then
            For Each chk As CheckBox In ethInterface2Control.PortAssignmentCheckboxes
                chk.Enabled = bPortAssignment
            Next
        End If
        'VLANS
        If m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs IsNot Nothing AndAlso
        m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs.Length > 0 Then
            'Enable Eth1 VLANS
            Dim vlan As VLANControl
            ' The loop depends on pnlEthernetVLANs.Controls holding exactly one VLANControl per
            ' config entry, at the same index and in the order InitalizeVLANsForEth1 added them.
            ' Any other control at these indices makes CType throw InvalidCastException.
            For iVlanCounter As Integer = 0 To m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs.Length - 1
                'Retrieve my vlan for this index of the loop
                vlan = CType(pnlEthernetVLANs.Controls(iVlanCounter), VLANControl)
                vlan.EnableAddressControls(state)
                'Also disable the port assignment checboxes
                For Each chk As CheckBox In vlan.PortAssignmentCheckboxes
                    chk.Enabled = bPortAssignment
                Next
            Next
        End If

        If m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs IsNot Nothing AndAlso
        m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs.Length > 0 Then
            'Enable Eth2 VLANS
            Dim vlan As VLANControl
            ' Same index rule as for Ethernet 1: control i of pnlEthernet2VLANs must be the
            ' VLANControl built from VLANsEth2Configs(i).
            For iVlanCounter As Integer = 0 To m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs.Length - 1
                'Retreive my vlan for this index of the loop
                vlan = CType(pnlEthernet2VLANs.Controls(iVlanCounter), VLANControl)
                vlan.EnableAddressControls(state)
                'Also disable the port assignment checboxes
                For Each chk As CheckBox In vlan.PortAssignmentCheckboxes
                    chk.Enabled = bPortAssignment
                Next
            Next
        End If
    End Sub
    ''' <summary>
    ''' True when either the Ethernet 1 or the Ethernet 2 VLAN array has at least one entry.
    ''' </summary>
    Private Function DoesAnyVLANExist() As Boolean
        DoesAnyVLANExist = False
        If m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs IsNot Nothing AndAlso
        m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs.Length > 0 Then
            DoesAnyVLANExist = True
        ElseIf m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs IsNot Nothing AndAlso
        m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs.Length > 0 Then
            DoesAnyVLANExist = True
        End If
    End Function

#End Region 'Helper functions for host form to groupbox and associated controls


#Region "Custom tooltip popups for some ethernet address controls"

    ''' <summary>
    ''' A disabled checkbox raises no mouse events of its own, so hovering over it is detected from
    ''' the parent panel using GetChildAtPoint. Both checkboxes share the tltpVLANs tooltip, so each
    ''' branch first hides the other one's message.
    ''' </summary>
    Private Sub pnlEthernetVLANAndPortAssgignmentsCheckboxes_MouseMove(sender As Object, e As MouseEventArgs) Handles pnlEthernetVLANAndPortAssgignmentsCheckboxes.MouseMove
        Dim controlUnderCursor As Control
        controlUnderCursor = pnlEthernetVLANAndPortAssgignmentsCheckboxes.GetChildAtPoint(e.Location)
        If controlUnderCursor IsNot Nothing AndAlso controlUnderCursor.Equals(chkVLANEnabled) = True Then
            'Ethernet VLANs
            If isNoPortAssignmentTooltipShown Then
                tltpVLANs.Hide(pnlEthernetVLANAndPortAssgignmentsCheckboxes)
                isNoPortAssignmentTooltipShown = False
            End If
            'Investigate if we had  
            'The chk not checked, disabled and no vlans existing for this ethernet mode
            If Not Me.chkVLANEnabled.Enabled AndAlso Not Me.chkVLANEnabled.Checked AndAlso Me.In_Manual_edit_mode Then
                ' The flag keeps Show from being called again on every mouse move while the cursor
                ' stays on the same checkbox. Exit Sub leaves the flag set until the cursor moves
                ' elsewhere.
                If isNoVLANSTooltipShown = False Then
                    tltpVLANs.Show(My.Resources.NoVLANsPredefined, pnlEthernetVLANAndPortAssgignmentsCheckboxes, e.Location)
                    isNoVLANSTooltipShown = True
                    Exit Sub
                End If
            End If
        ElseIf controlUnderCursor IsNot Nothing AndAlso controlUnderCursor.Equals(chkPortAssignmentEnabled) = True Then
            'Port assignment checkbox
            If Me.isNoVLANSTooltipShown Then
                tltpVLANs.Hide(pnlEthernetVLANAndPortAssgignmentsCheckboxes)
                isNoVLANSTooltipShown = False
            End If
            If Not Me.chkPortAssignmentEnabled.Enabled AndAlso Not Me.chkPortAssignmentEnabled.Checked AndAlso Me.In_Manual_edit_mode Then
                If isNoPortAssignmentTooltipShown = False Then
                    tltpVLANs.Show(My.Resources.NoPortAssignmentsPredefined, pnlEthernetVLANAndPortAssgignmentsCheckboxes, e.Location)
                    isNoPortAssignmentTooltipShown = True
                    Exit Sub
                End If
            End If

        Else
            'Hide the tooltip
            tltpVLANs.Hide(pnlEthernetVLANAndPortAssgignmentsCheckboxes)
            ' Leaving both checkboxes clears both flags, so the next hover shows the message
            ' again.
            isNoVLANSTooltipShown = False
            isNoPortAssignmentTooltipShown = False
        End If
    End Sub

#End Region 'Custom tooltip popups for some ethernet address controls

#Region "Host form addresses for IED's that host VLans"

    ''' <summary>
    ''' Builds one column per Ethernet 2 VLAN: a VLANControl in pnlEthernet2VLANs, and its name
    ''' label in the same column of pnlEthernet2VLANsNames. Row and column styles are appended, not
    ''' replaced, so this runs once per form load.
    ''' </summary>
    Private Sub InitializeVLANsForEth2()
        'NOTE WE ARE USING DEFAULT TableLayoutPanels In order To create our very own VLAN based structure beside the one the table layout 
        'panel creates for us as default controls tethered to the table layout panel.
        'Name : pnlEthernet2VLANS
        'Name : pnlEthernet2VLANSNames
        'Arrange Table layout panel control indices in row major format
        pnlEthernet2VLANs.RowCount = 1
        pnlEthernet2VLANs.ColumnCount = m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs.Length
        pnlEthernet2VLANs.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        'EEKKK the VLAN name panes Eth1 or eth2
        pnlEthernet2VLANsNames.RowCount = 1
        pnlEthernet2VLANsNames.ColumnCount = m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs.Length
        pnlEthernet2VLANsNames.RowStyles.Add(New RowStyle(SizeType.AutoSize))


        ' VB "/" yields a Double, which is rounded to the nearest integer (ties to even) when
        ' stored in an Integer. For example, 3 VLANs give 33.33 and store 33, 6 give 16.67 and
        ' store 17, and 8 give 12.5 and store 12. Percent columns are proportional, so the widths
        ' need not total 100. Callers run this only when the array is non-empty, because a length
        ' of zero would give infinity and the conversion would throw.
        Dim colCellWidth As Integer = 100 / m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs.Length
        For iVLANCounter As Integer = 0 To m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs.Length - 1
            pnlEthernet2VLANs.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            pnlEthernet2VLANsNames.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, colCellWidth))

            Dim vlan As New VLANControl
            vlan.Padding = New Padding(0)
            vlan.Margin = New Padding(0)
            vlan.Dock = DockStyle.Fill
            vlan.IpAddress = m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs(iVLANCounter).IPAddress
            vlan.GatewayAddress = m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs(iVLANCounter).Gateway
            vlan.SubnetMask = m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs(iVLANCounter).SubNetMask
            vlan.VLANName = m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs(iVLANCounter).VLANName
            ReadWriteHelper.WriteNumberValue(vlan.npdVLANId, m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs(iVLANCounter).VLANId, Nothing)
            AddHandler vlan.ControlChanged, AddressOf SomethingHasChanged_Communication_DynamicControls

            'Now that the control has been populated - set the port assignment checkboxes
            Dim PortAssignmentCheckboxes As List(Of CheckBox)
            ' Each VLAN gets its own set of port checkboxes, built from that VLAN's assigned
            ' ports.
            PortAssignmentCheckboxes = getListOfPortAssignmentCheckboxes(m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs(iVLANCounter).PortsAssigned)
            'OK now that the port assignment checkboxes have been generated - let's set up a host for any edit actions when he selects the check boxes
            For Each chk As CheckBox In PortAssignmentCheckboxes
                AddHandler chk.CheckedChanged, AddressOf SomethingHasChanged_Communication_DynamicControls
            Next
            vlan.PortAssignmentCheckboxes = PortAssignmentCheckboxes.ToArray
            'We are placing the VLANs to the left of the 1st ethernet module by default
            pnlEthernet2VLANs.Controls.Add(vlan, iVLANCounter, 0)
            'Let's also place the VLAN name above it.....
            Dim lblVLAN As New Label
            lblVLAN.TextAlign = ContentAlignment.MiddleCenter
            lblVLAN.Anchor = AnchorStyles.Left Or AnchorStyles.Right
            lblVLAN.AutoSize = True
            lblVLAN.Text = m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs(iVLANCounter).VLANName
            ' The name label uses the same column index as its VLAN control, so each name sits
            ' over its own VLAN.
            pnlEthernet2VLANsNames.Controls.Add(lblVLAN, iVLANCounter, 0)
        Next
        pnlEthernet2VLANs.Dock = DockStyle.Fill
        pnlEthernet2VLANs.Padding = New Padding(0, 0, 0, 0)
        pnlEthernet2VLANs.Margin = New Padding(0, 0, 0, 0)
        pnlEthernet2VLANs.AutoSize = True
        pnlEthernet2VLANs.Name = "pnlEthernetVLANs"
        pnlEthernet2VLANsNames.AutoSize = True
        pnlEthernet2VLANsNames.Name = "pnlEthernet2VLANsNames"
        pnlEthernet2VLANsNames.Dock = DockStyle.Fill
        'NOTE WHICH COL THE VLAN TABLE LAYOUT PANEL SHOULD GO INTO
        TableLayoutPanel6.Controls.Add(pnlEthernet2VLANs, 4, 3)
        ' Ethernet 2 VLANs go in column 4 of TableLayoutPanel6, with the controls in row 3 and
        ' their names in row 2. Ethernet 1 uses column 2.
        TableLayoutPanel6.Controls.Add(pnlEthernet2VLANsNames, 4, 2)
        pnlEthernet2VLANs.Visible = True
        pnlEthernet2.Visible = True
        pnlEthernet2VLANsNames.Visible = True

        ' Exactly one of the two panels is enabled: the VLAN panel when VLANs are configured in
        ' the file, otherwise the plain interface panel.
        If m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigured Then
            'If VLANs have been checked in the file re-check them on the screen and enable the VLAN table layout panel
            pnlEthernet2VLANs.Enabled = True
            pnlEthernet2.Enabled = False
        Else
            pnlEthernet2VLANs.Enabled = False
            pnlEthernet2.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Mirrors InitializeVLANsForEth2 for Ethernet 1, placing the panels in column 2 of
    ''' TableLayoutPanel6. It runs once per form load, because styles are appended.
    ''' </summary>
    Private Sub InitalizeVLANsForEth1()
        'NOTE WE ARE USING DEFAULT TableLayoutPanels In order To create our very own VLAN based structure beside the one the table layout 
        'panel creates for us as default controls tethered to the table layout panel.
        'Name : pnlEthernetVLANS
        'Name : pnlEthernetVLANSNames
        'Arrange Table layout panel control indices in row major format
        pnlEthernetVLANs.RowCount = 1
        pnlEthernetVLANs.ColumnCount = m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs.Length
        pnlEthernetVLANs.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        'EEKKK the VLAN name panes Eth1 or eth2
        pnlEthernetVLANsNames.RowCount = 1
        pnlEthernetVLANsNames.ColumnCount = m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs.Length
        pnlEthernetVLANsNames.RowStyles.Add(New RowStyle(SizeType.AutoSize))

        ' Same rounding as for Ethernet 2. For example, 3 VLANs give 33 percent per name column. A
        ' zero length is excluded by the caller's Length > 0 check.
        Dim colCellWidth As Integer = 100 / m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs.Length
        For iVLANCounter As Integer = 0 To m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs.Length - 1
            pnlEthernetVLANs.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
            pnlEthernetVLANsNames.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, colCellWidth))

            Dim vlan As New VLANControl
            vlan.Padding = New Padding(0)
            vlan.Margin = New Padding(0)
            vlan.Dock = DockStyle.Fill
            vlan.IpAddress = m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs(iVLANCounter).IPAddress
            vlan.GatewayAddress = m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs(iVLANCounter).Gateway
            vlan.SubnetMask = m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs(iVLANCounter).SubNetMask
            vlan.VLANName = m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs(iVLANCounter).VLANName
            ReadWriteHelper.WriteNumberValue(vlan.npdVLANId, m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs(iVLANCounter).VLANId, Nothing)
            AddHandler vlan.ControlChanged, AddressOf SomethingHasChanged_Communication_DynamicControls

            'Now that the control has been populated - set the port assignment checkboxes
            Dim PortAssignmentCheckboxes As List(Of CheckBox)
            PortAssignmentCheckboxes = getListOfPortAssignmentCheckboxes(m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs(iVLANCounter).PortsAssigned)
            'OK now that the port assignment checkboxes have been generated - let's set up a host for any edit actions when he selects the check boxes
            For Each chk As CheckBox In PortAssignmentCheckboxes
                AddHandler chk.CheckedChanged, AddressOf SomethingHasChanged_Communication_DynamicControls
            Next
            vlan.PortAssignmentCheckboxes = PortAssignmentCheckboxes.ToArray
            'We are placing the VLANs to the left of the 1st ethernet module by default
            pnlEthernetVLANs.Controls.Add(vlan, iVLANCounter, 0)
            'Let's also place the VLAN name above it.....
            Dim lblVLAN As New Label
            lblVLAN.TextAlign = ContentAlignment.MiddleCenter
            lblVLAN.Anchor = AnchorStyles.Left Or AnchorStyles.Right
            lblVLAN.AutoSize = True
            lblVLAN.Text = m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs(iVLANCounter).VLANName
            pnlEthernetVLANsNames.Controls.Add(lblVLAN, iVLANCounter, 0)
        Next
        pnlEthernetVLANs.Dock = DockStyle.Fill
        pnlEthernetVLANs.Padding = New Padding(0, 0, 0, 0)
        pnlEthernetVLANs.Margin = New Padding(0, 0, 0, 0)
        pnlEthernetVLANs.AutoSize = True
        pnlEthernetVLANs.Name = "pnlEthernetVLANs"
        pnlEthernetVLANsNames.AutoSize = True
        pnlEthernetVLANsNames.Name = "pnlEthernetVLANsNames"
        pnlEthernetVLANsNames.Dock = DockStyle.Fill
        'NOTE WHICH COL THE VLAN TABLE LAYOUT PANEL SHOULD GO INTO
        TableLayoutPanel6.Controls.Add(pnlEthernetVLANs, 2, 3)
        TableLayoutPanel6.Controls.Add(pnlEthernetVLANsNames, 2, 2)
        pnlEthernetVLANs.Visible = True
        pnlEthernet.Visible = True
        pnlEthernetVLANsNames.Visible = True

        ' Exactly one of pnlEthernetVLANs and pnlEthernet is enabled, depending on whether VLANs
        ' were configured in the file.
        If m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigured Then
            'If VLANs have been checked in the file re-check them on the screen and enable the VLAN table layout panel
            pnlEthernetVLANs.Enabled = True
            pnlEthernet.Enabled = False
        Else
            pnlEthernetVLANs.Enabled = False
            pnlEthernet.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns one checkbox per port assignment presentation, in the same order as the presentation
    ''' labels. A checkbox is checked only when every port listed in portAP.Ports appears in
    ''' portsAssigned. For example, Ports {1,2} with assigned {1,2,5} is checked, but with assigned
    ''' {2,3} it is unchecked. A presentation with no ports is always checked. A Nothing
    ''' portsAssigned leaves every presentation with ports unchecked.
    ''' </summary>
    Private Function getListOfPortAssignmentCheckboxes(ByVal portsAssigned() As Integer) As List(Of CheckBox)
        getListOfPortAssignmentCheckboxes = New List(Of CheckBox)
        If m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations Is Nothing Then Exit Function
        For Each portAP As cPortAssignmentPresent In m_MCLDataScratchPad.CommunicationsConfig.PortAssignmentPresentations
            Dim chkPortAssignment As New CheckBox
            ' The result depends on the port assignment option's state at the moment of the call,
            ' not on portsAssigned.
            If Not Me.chkPortAssignmentEnabled.Checked Then
                chkPortAssignment.Checked = True
                chkPortAssignment.Enabled = False
            Else
                Dim bAllPortsChecked As Boolean = True
                'If even 1 port of the port assignment is not available, The checkbox is not checked
                For Each portIndex As Integer In portAP.Ports
                    Dim bPortChecked As Boolean = False
                    'Now we check if this ports is assigned against the ports that we have
                    If portsAssigned IsNot Nothing Then
                        For Each portIndexCheck As Integer In portsAssigned
                            If portIndex = portIndexCheck Then
                                bPortChecked = True
                                Exit For
                            End If
                        Next
                    End If
                    If bPortChecked = False Then
                        bAllPortsChecked = False
                        Exit For
                    End If
                Next
                chkPortAssignment.Checked = bAllPortsChecked
            End If
            getListOfPortAssignmentCheckboxes.Add(chkPortAssignment)
        Next
    End Function
#End Region 'Host form addresses for IED's that host VLans

End Class
