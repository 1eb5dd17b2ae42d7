' Checks the communication settings entered on the MCL editor's communications page before the
' user may leave it, and blocks navigation when any check fails. PrevalidateCommunication is the
' entry point: it works out whether the communications page is the current page, then runs the
' checks in a fixed order and stops at the first failure. PrevalidateIPAddresses is one checker
' driven by three comparator delegates, so the same traversal serves both the duplicate-address
' check and the same-subnet check. PrevalidateVLANIds repeats that traversal with a fixed VLAN-id
' comparator. Each checker shows its own error box, so the caller only needs the Boolean result.
Imports IEC61850_IED_Configurator.MCL
Imports gPanelManager.Controls
Imports IEDCommon.IED.IEDDetails
Imports MCLLib

Imports IEC61850_IED_Configurator.IED_Discovery
Imports IEDCommon.IED
Imports IEDCommon.IED.MCLPages
Imports MMS.Enums
Imports CIDLib.Enums

Imports CIDLib.SCL
Imports CommonsLib
Imports CIDLib.CommonSettings

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

#Region " Enhanced validations "
    ''' <summary>
    ''' Method that performs the validations for the current page
    ''' </summary>
    ''' <param name="bCommsSel"></param>
    ''' <returns>
    ''' True if the validations were OK.</returns>
    ''' <remarks></remarks>
    Private Function PrevalidateCommunication(Optional ByVal bCommsSel As Boolean = False) As Boolean
        ' When a save has been cancelled, all checks are skipped and the function falls through to
        ' Return True, so navigation is never blocked in that state.
        If Not m_bSaveCancelled Then
            ' Do one last set of tests for when the parameters are called from the index changed page.
            If Not bCommsSel AndAlso tvPages.SelectedNode IsNot Nothing AndAlso gmpCommunications IsNot Nothing AndAlso Not gmpCommunications.IsDisposed AndAlso tvPages.SelectedNode.Tag Is gmpCommunications Then
                ' A caller that did not pass bCommsSel may still be on the communications page, so
                ' the selected tree node's Tag is compared with gmpCommunications. The null and
                ' IsDisposed guards come first so that a missing or disposed page is never
                ' compared.
                bCommsSel = True
            End If

            ' With no selected node, nothing is validated and the result is True, even if
            ' bCommsSel was passed as True.
            If tvPages.SelectedNode IsNot Nothing Then
                ' The checks run in a fixed order: unique IP addresses, shared subnet, gateway,
                ' unique VLAN ids, then port assignments. Each helper shows its own message box
                ' when it fails. Returning at the first failure means the user sees at most one
                ' error per attempt to leave the page.
                If bCommsSel Then
                    'Do not leave this page until all the IP addresses are unique
                    If Not PrevalidateIPAddresses(AddressOf IsVLANsHaveAddressesEqual, AddressOf IsPhysicalAndVLANHaveIPAddressesEqual, AddressOf IsPhysicalsHaveIPAddressesEqual, My.Resources.IPAddressesAreTheSame) Then
                        ' The first call passes the equality comparators with the "addresses are
                        ' the same" resource. The next call reuses the same traversal with the
                        ' subnet comparators.
                        Return False
                    End If

                    'Do not leave the page until all the IP addresses are in the same subnetwork
                    If Not PrevalidateIPAddresses(AddressOf IsVLANsHaveTheSameSubnet, AddressOf IsPhysicalAndVLANHasTheSameSubnet, AddressOf IsPhysicalsHaveTheSameSubnet, My.Resources.IPAddressesAreInTheSameSubnetwork) Then
                        ' This is the same PrevalidateIPAddresses traversal, but the subnet
                        ' comparators decide what counts as a clash, and the message uses the
                        ' subnetwork resource.
                        Return False
                    End If

                    'Do not leave the page until all the Gateway addresses are in the same subnetwork
                    If Not PrevalidateGateway() Then
                        ' PrevalidateGateway returns True unconditionally, so this step never
                        ' stops navigation as written.
                        Return False
                    End If

                    'Do not leave the page until all the VLAN Ids are unique
                    If Not PrevalidateVLANIds() Then
                        ' VLAN ids are checked only after the address checks have passed. A page
                        ' with several problems therefore reports the address problem first.
                        Return False
                    End If

                    'Do not leave the page until all the port assignments are unique
                    If Not PrevalidatePortAssignments() Then
                        Return False
                    End If
                End If
            End If
        End If

        ' This is reached when the save was cancelled, when no node is selected, when the page is
        ' not the communications page, or when every check passed.
        Return True
    End Function

    ''' <summary>
    ''' Compares every interface on the page against the others using the supplied comparators.
    ''' VLANComparator handles VLAN against VLAN, MixedComparator handles a physical interface
    ''' against a panel of VLANs, and PhysicalComparator handles the two physical interfaces. A
    ''' clash is any non-Nothing array returned by FindElementInVLANs, or a True from
    ''' PhysicalComparator. Only the first clashing group is reported: the message is "Message:
    ''' name, name, ...". The function returns False after showing it.
    ''' </summary>
    Private Function PrevalidateIPAddresses(VLANComparator As IsVLANEqualDelegate,
                                            MixedComparator As IsMixedEqualDelegate,
                                            PhysicalComparator As IsPhysicalInterfaceEqualDelegate,
                                            Message As String) As Boolean
        ' bError is both the loop-exit flag and the inverted return value, so every branch must
        ' set it when it reports a clash.
        Dim bError As Boolean = False

        ' A custom message is constructed in case of error.
        Dim sErrorMessage As String = String.Empty

        ' A rejuvenated scratchpad chooses among four layouts. These are VLANs on both ports,
        ' VLANs on Eth1 only, VLANs on Eth2 only, or no VLANs, where the two physical interfaces
        ' are compared. Without rejuvenation, only the Eth1 VLAN panel is examined.
        If m_MCLDataScratchPad.IsRejuvenated Then
            ' The equalized configuration is stored in the Scratchpad structure
            If m_MCLDataScratchPad.IEDDetails.VLANSupport AndAlso chkVLANEnabled.Checked Then
                ' VLAN comparisons happen only when the IED supports VLANs and the checkbox is
                ' ticked. Otherwise control drops to the physical-pair comparison below.
                If DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs) Then
                    ' VLANs Eth1 & Eth2

                    If DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs) Then
                        ' iMatchItem follows the current control's position in pnlEthernetVLANs
                        ' and is passed to the search alongside it. It is incremented only after a
                        ' control has been checked, so it stays in step with the For Each order.
                        Dim iMatchItem As Integer = 0
                        For Each CurrentVLANControlCtrl As VLANControl In pnlEthernetVLANs.Controls
                            ' FindElementInVLANs is an overload function
                            Dim aVLANControlCtrl() As VLANControl = FindElementInVLANs(CurrentVLANControlCtrl, iMatchItem, pnlEthernetVLANs.Controls, VLANComparator)
                            ' A non-Nothing result is a group of Eth1 VLANs that clash with the
                            ' current one. The current VLAN is listed first, then each match. For
                            ' example, with B and C clashing: "<VALUE_INTERFACE_1> (B),
                            ' <VALUE_INTERFACE_1> (C)".
                            If Not (aVLANControlCtrl Is Nothing) Then
                                bError = True

                                ' A custom message is constructed in case of error.
                                sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControlCtrl.VLANName})")
                                For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControl.VLANName})")
                                Next
                            End If
                            ' This cross-port search looks for the same Eth1 VLAN among the Eth2
                            ' VLANs. It passes -1 instead of a position, because the current
                            ' control is not a member of pnlEthernet2VLANs.
                            aVLANControlCtrl = FindElementInVLANs(CurrentVLANControlCtrl, -1, pnlEthernet2VLANs.Controls, VLANComparator)
                            If Not (aVLANControlCtrl Is Nothing) Then
                                ' Is Not empty treats only the first ethernet interface, so it must be done here
                                If Not bError Then
                                    bError = True
                                    ' A custom message is constructed in case of error.
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControlCtrl.VLANName})")
                                End If
                                For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControl.VLANName})")
                                Next
                            End If
                            ' Scanning stops at the first Eth1 VLAN that clashes, so later clashes
                            ' are not reported in the same message.
                            If bError Then Exit For
                            iMatchItem += 1
                        Next
                        ' The second pass compares the Eth2 VLANs only with each other. Every
                        ' Eth1–Eth2 pair was already covered by the cross-port search in the first
                        ' loop, so it is not repeated here. The position counter restarts at 0 for
                        ' the new panel.
                        If Not bError Then
                            iMatchItem = 0
                            For Each CurrentVLANControlCtrl As VLANControl In pnlEthernet2VLANs.Controls
                                ' FindElementInVLANs is an overload function
                                Dim aVLANControlCtrl() As VLANControl = FindElementInVLANs(CurrentVLANControlCtrl, iMatchItem, pnlEthernet2VLANs.Controls, VLANComparator)
                                If Not (aVLANControlCtrl Is Nothing) Then
                                    ' Is Not empty treats only the first ethernet interface, so it must be done here
                                    bError = True

                                    ' A custom message is constructed in case of error.
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControlCtrl.VLANName})")
                                    For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                        sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControl.VLANName})")
                                    Next
                                End If
                                If bError Then Exit For
                                iMatchItem += 1
                            Next
                        End If
                        If bError Then
                            ' Only one message box is shown for this layout, whichever pass found
                            ' the clash.
                            cApplicationMessageBox.Show($"{Message}: {sErrorMessage}.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    Else
                        ' VLANs Eth1 && Physical Eth2


                        Dim oPhysicalInterfaceData As New PhysicalInterfaceData
                        ' The physical Eth2 settings are copied into a PhysicalInterfaceData so
                        ' that the mixed comparator can test them against every Eth1 VLAN in one
                        ' call.
                        oPhysicalInterfaceData.IpAddress = ethInterface2Control.IpAddress
                        oPhysicalInterfaceData.SubnetMask = ethInterface2Control.SubnetMask
                        oPhysicalInterfaceData.Gateway = ethInterface2Control.GatewayAddress
                        ' FindElementInVLANs is an overload function
                        Dim aVLANControlCtrl() As VLANControl = FindElementInVLANs(oPhysicalInterfaceData, pnlEthernetVLANs.Controls, MixedComparator)
                        ' A clash lists the physical Eth2 interface first, by its resource name
                        ' only, followed by each clashing Eth1 VLAN.
                        If Not (aVLANControlCtrl Is Nothing) Then
                            bError = True

                            ' A custom message is constructed in case of error.
                            sErrorMessage = AddToCommaSeparatedList(sErrorMessage, My.Resources.VALUE_INTERFACE_2)
                            For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControl.VLANName})")
                            Next
                        End If
                        ' The Eth1 VLANs are compared with each other only when the physical
                        ' interface did not clash. The message therefore never mixes the two kinds
                        ' of clash.
                        If Not bError Then
                            Dim iMatchItem As Integer = 0
                            For Each CurrentVLANControlCtrl As VLANControl In pnlEthernetVLANs.Controls
                                ' FindElementInVLANs is an overload function
                                aVLANControlCtrl = FindElementInVLANs(CurrentVLANControlCtrl, iMatchItem, pnlEthernetVLANs.Controls, VLANComparator)
                                If Not (aVLANControlCtrl Is Nothing) Then
                                    ' Is Not empty treats only the first ethernet interface, so it must be done here
                                    bError = True
                                    ' A custom message is constructed in case of error.
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControlCtrl.VLANName})")
                                    For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                        sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControl.VLANName})")
                                    Next
                                End If
                                If bError Then Exit For
                                iMatchItem += 1
                            Next
                        End If
                        If bError Then
                            cApplicationMessageBox.Show($"{Message}: {sErrorMessage}.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End If
                Else
                    ' Physical Eth1 + VLANs Eth2
                    If DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs) Then
                        ' This mirrors the previous branch with the roles swapped: physical Eth1
                        ' settings are tested against the Eth2 VLAN panel.
                        Dim oPhysicalInterfaceData As New PhysicalInterfaceData
                        oPhysicalInterfaceData.IpAddress = ethInterface1Control.IpAddress
                        oPhysicalInterfaceData.SubnetMask = ethInterface1Control.SubnetMask
                        oPhysicalInterfaceData.Gateway = ethInterface1Control.GatewayAddress

                        ' FindElementInVLANs is an overload function
                        Dim aVLANControlCtrl() As VLANControl = FindElementInVLANs(oPhysicalInterfaceData, pnlEthernet2VLANs.Controls, MixedComparator)
                        If Not (aVLANControlCtrl Is Nothing) Then
                            bError = True
                            ' A custom message is constructed in case of error.
                            sErrorMessage = AddToCommaSeparatedList(sErrorMessage, My.Resources.VALUE_INTERFACE_1)
                            For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControl.VLANName})")
                            Next
                        End If
                        ' The Eth2 VLANs are compared among themselves only if the physical Eth1
                        ' interface raised no clash.
                        If Not bError Then
                            Dim iMatchItem As Integer = 0
                            For Each CurrentVLANControlCtrl As VLANControl In pnlEthernet2VLANs.Controls
                                ' FindElementInVLANs is an overload function
                                aVLANControlCtrl = FindElementInVLANs(CurrentVLANControlCtrl, iMatchItem, pnlEthernet2VLANs.Controls, VLANComparator)
                                If Not (aVLANControlCtrl Is Nothing) Then
                                    ' Is Not empty treats only the first ethernet interface, so it must be done here
                                    bError = True
                                    ' A custom message is constructed in case of error.
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControlCtrl.VLANName})")
                                    For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                        sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControl.VLANName})")
                                    Next
                                End If
                                If bError Then Exit For
                                iMatchItem += 1
                            Next
                        End If
                        If bError Then
                            cApplicationMessageBox.Show($"{Message}: {sErrorMessage}.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    Else
                        ' Physical Eth1 + Physical Eth2

                        Dim oPhysicalInterfaceData1 As New PhysicalInterfaceData
                        oPhysicalInterfaceData1.IpAddress = ethInterface1Control.IpAddress
                        oPhysicalInterfaceData1.SubnetMask = ethInterface1Control.SubnetMask
                        oPhysicalInterfaceData1.Gateway = ethInterface1Control.GatewayAddress

                        Dim oPhysicalInterfaceData2 As New PhysicalInterfaceData
                        oPhysicalInterfaceData2.IpAddress = ethInterface2Control.IpAddress
                        oPhysicalInterfaceData2.SubnetMask = ethInterface2Control.SubnetMask
                        oPhysicalInterfaceData2.Gateway = ethInterface2Control.GatewayAddress
                        ' Only two interfaces exist here, so one comparator call decides the
                        ' result. A True result lists both interfaces by resource name and shows
                        ' the message.
                        If PhysicalComparator.Invoke(oPhysicalInterfaceData1, oPhysicalInterfaceData2) Then
                            ' A custom message is constructed in case of error.
                            sErrorMessage = AddToCommaSeparatedList(sErrorMessage, My.Resources.VALUE_INTERFACE_1)
                            sErrorMessage = AddToCommaSeparatedList(sErrorMessage, My.Resources.VALUE_INTERFACE_2)

                            cApplicationMessageBox.Show($"{Message}: {sErrorMessage}.", MessageBoxButtons.OK, MessageBoxIcon.Error)

                            ' The message box is already shown inside this branch. bError only
                            ' carries the False result back to the caller.
                            bError = True
                        End If
                    End If
                End If
            Else
                ' Physical Eth1 + Physical Eth2

                Dim oPhysicalInterfaceData1 As New PhysicalInterfaceData
                ' This path runs when VLANs are unsupported or switched off. The physical Eth2
                ' settings are read even if VLANs are configured in the scratchpad data, because
                ' only the visible physical controls matter here.
                oPhysicalInterfaceData1.IpAddress = ethInterface1Control.IpAddress
                oPhysicalInterfaceData1.SubnetMask = ethInterface1Control.SubnetMask
                oPhysicalInterfaceData1.Gateway = ethInterface1Control.GatewayAddress

                Dim oPhysicalInterfaceData2 As New PhysicalInterfaceData
                oPhysicalInterfaceData2.IpAddress = ethInterface2Control.IpAddress
                oPhysicalInterfaceData2.SubnetMask = ethInterface2Control.SubnetMask
                oPhysicalInterfaceData2.Gateway = ethInterface2Control.GatewayAddress
                If PhysicalComparator.Invoke(oPhysicalInterfaceData1, oPhysicalInterfaceData2) Then
                    ' A custom message is constructed in case of error.
                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, My.Resources.VALUE_INTERFACE_1)
                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, My.Resources.VALUE_INTERFACE_2)

                    cApplicationMessageBox.Show($"{Message}: {sErrorMessage}.", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    bError = True
                End If
            End If
        Else
            ' The equalized configuration is NOT stored in the Scratchpad structure
            If m_MCLDataScratchPad.IEDDetails.VLANSupport AndAlso chkVLANEnabled.Checked Then
                ' Without a rejuvenated scratchpad, only the Eth1 VLANs are compared with each
                ' other. No Eth2 or physical comparison is made, and when VLANs are off or absent
                ' the result is True.
                If DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs) Then
                    Dim iMatchItem As Integer = 0
                    For Each CurrentVLANControlCtrl As VLANControl In pnlEthernetVLANs.Controls
                        ' FindElementInVLANs is an overload function
                        Dim aVLANControlCtrl() As VLANControl = FindElementInVLANs(CurrentVLANControlCtrl, iMatchItem, pnlEthernetVLANs.Controls, VLANComparator)
                        If Not (aVLANControlCtrl Is Nothing) Then
                            bError = True
                            ' A custom message is constructed in case of error.
                            sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControlCtrl.VLANName})")
                            For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControl.VLANName})")
                            Next
                        End If
                        If bError Then Exit For
                        iMatchItem += 1
                    Next

                    If bError Then
                        ' The Message argument supplied by the caller becomes the prefix, so the
                        ' same code reports either duplicate addresses or subnet problems.
                        cApplicationMessageBox.Show($"{Message}: {sErrorMessage}.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End If
        End If

        ' Inverted so that True means no clash was found and the user may leave the page.
        Return Not bError
    End Function

    Private Function PrevalidateGateway() As Boolean
        ' A constant True lets PrevalidateCommunication keep its fixed sequence of checks without
        ' this step ever failing.
        Return True
    End Function

    ''' <summary>
    ''' Uses the same branching as PrevalidateIPAddresses, but always with IsVLANHasTheSameId as the
    ''' comparator and VLANIdsAreTheSame as the message. No physical interface is compared, so when
    ''' only one port has VLANs, just that panel is checked against itself. When VLANs are off, the
    ''' result is True.
    ''' </summary>
    Private Function PrevalidateVLANIds() As Boolean
        Dim bError As Boolean = False

        ' A custom message is constructed in case of error.
        Dim sErrorMessage As String = String.Empty

        ' The message prefix is fixed here rather than passed in, because this check has only one
        ' meaning.
        Dim sMessage As String = My.Resources.VLANIdsAreTheSame

        If m_MCLDataScratchPad.IsRejuvenated Then
            ' The equalized configuration is stored in the Scratchpad structure
            If m_MCLDataScratchPad.IEDDetails.VLANSupport AndAlso chkVLANEnabled.Checked Then
                If DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs) Then
                    ' VLANs Eth1 & Eth2
                    If DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs) Then
                        ' This is the same position counter as in the address check: it is the
                        ' index of the current Eth1 VLAN within its own panel.
                        Dim iMatchItem As Integer = 0
                        For Each CurrentVLANControlCtrl As VLANControl In pnlEthernetVLANs.Controls
                            ' FindElementInVLANs is an overload function
                            Dim aVLANControlCtrl() As VLANControl = FindElementInVLANs(CurrentVLANControlCtrl, iMatchItem, pnlEthernetVLANs.Controls, AddressOf IsVLANHasTheSameId)
                            If Not (aVLANControlCtrl Is Nothing) Then
                                bError = True

                                ' A custom message is constructed in case of error.
                                sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControlCtrl.VLANName})")
                                For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControl.VLANName})")
                                Next
                            End If
                            ' The Eth1 VLAN's id is searched among the Eth2 VLANs with position
                            ' -1, because the current control does not belong to that panel.
                            ' Without this call, the same id on both ports would go unreported.
                            aVLANControlCtrl = FindElementInVLANs(CurrentVLANControlCtrl, -1, pnlEthernet2VLANs.Controls, AddressOf IsVLANHasTheSameId)
                            If Not (aVLANControlCtrl Is Nothing) Then
                                ' Is Not empty treats only the first ethernet interface, so it must be done here
                                If Not bError Then
                                    bError = True
                                    ' A custom message is constructed in case of error.
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControlCtrl.VLANName})")
                                End If
                                For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControl.VLANName})")
                                Next
                            End If
                            If bError Then Exit For
                            iMatchItem += 1
                        Next
                        ' The Eth2 VLANs are checked only against each other, because cross-port
                        ' pairs were covered above. Starting again at 0 keeps the counter aligned
                        ' with the new panel.
                        If Not bError Then
                            iMatchItem = 0
                            For Each CurrentVLANControlCtrl As VLANControl In pnlEthernet2VLANs.Controls
                                ' FindElementInVLANs is an overload function
                                Dim aVLANControlCtrl() As VLANControl = FindElementInVLANs(CurrentVLANControlCtrl, iMatchItem, pnlEthernet2VLANs.Controls, AddressOf IsVLANHasTheSameId)
                                If Not (aVLANControlCtrl Is Nothing) Then
                                    ' Is Not empty treats only the first ethernet interface, so it must be done here
                                    bError = True

                                    ' A custom message is constructed in case of error.
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControlCtrl.VLANName})")
                                    For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                        sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControl.VLANName})")
                                    Next
                                End If
                                If bError Then Exit For
                                iMatchItem += 1
                            Next
                        End If
                        If bError Then
                            cApplicationMessageBox.Show($"{sMessage}: {sErrorMessage}.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    Else
                        ' VLANs Eth1 && Physical Eth2

                        Dim iMatchItem As Integer = 0
                        ' With Eth2 physical, only the Eth1 VLAN ids need to be distinct. For
                        ' example, Eth1 VLANs A, B and C where C repeats A's id: at A (position 0)
                        ' the search finds C, and the check stops with "<VALUE_INTERFACE_1> (A),
                        ' <VALUE_INTERFACE_1> (C)".
                        For Each CurrentVLANControlCtrl As VLANControl In pnlEthernetVLANs.Controls
                            ' FindElementInVLANs is an overload function
                            Dim aVLANControlCtrl() As VLANControl = FindElementInVLANs(CurrentVLANControlCtrl, iMatchItem, pnlEthernetVLANs.Controls, AddressOf IsVLANHasTheSameId)
                            If Not (aVLANControlCtrl Is Nothing) Then
                                bError = True

                                ' A custom message is constructed in case of error.
                                sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControlCtrl.VLANName})")
                                For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControl.VLANName})")
                                Next
                            End If
                            If bError Then Exit For
                            iMatchItem += 1
                        Next
                        If bError Then
                            cApplicationMessageBox.Show($"{sMessage}: {sErrorMessage}.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End If
                Else
                    ' Physical Eth1 + VLANs Eth2
                    If DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsEth2Configs) Then
                        Dim iMatchItem As Integer = 0
                        ' With Eth1 physical, only the Eth2 VLAN panel is scanned, and every name
                        ' is tagged with the second interface's resource label.
                        For Each CurrentVLANControlCtrl As VLANControl In pnlEthernet2VLANs.Controls
                            ' FindElementInVLANs is an overload function
                            Dim aVLANControlCtrl() As VLANControl = FindElementInVLANs(CurrentVLANControlCtrl, iMatchItem, pnlEthernet2VLANs.Controls, AddressOf IsVLANHasTheSameId)
                            If Not (aVLANControlCtrl Is Nothing) Then
                                ' Is Not empty treats only the first ethernet interface, so it must be done here
                                bError = True
                                ' A custom message is constructed in case of error.
                                sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControlCtrl.VLANName})")
                                For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                    sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_2} ({CurrentVLANControl.VLANName})")
                                Next
                            End If
                            If bError Then Exit For
                            iMatchItem += 1
                        Next
                        If bError Then
                            cApplicationMessageBox.Show($"{sMessage}: {sErrorMessage}.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    End If
                End If
            End If
        Else
            ' The equalized configuration is NOT stored in the Scratchpad structure
            If m_MCLDataScratchPad.IEDDetails.VLANSupport AndAlso chkVLANEnabled.Checked Then
                ' The non-rejuvenated path checks only the Eth1 VLAN ids against each other,
                ' matching the reduced coverage of the address check.
                If DoesVLANsExists(m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigs) Then
                    Dim iMatchItem As Integer = 0
                    For Each CurrentVLANControlCtrl As VLANControl In pnlEthernetVLANs.Controls
                        ' FindElementInVLANs is an overload function
                        Dim aVLANControlCtrl() As VLANControl = FindElementInVLANs(CurrentVLANControlCtrl, iMatchItem, pnlEthernetVLANs.Controls, AddressOf IsVLANHasTheSameId)
                        If Not (aVLANControlCtrl Is Nothing) Then
                            bError = True
                            ' A custom message is constructed in case of error.
                            sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControlCtrl.VLANName})")
                            For Each CurrentVLANControl As VLANControl In aVLANControlCtrl
                                sErrorMessage = AddToCommaSeparatedList(sErrorMessage, $"{My.Resources.VALUE_INTERFACE_1} ({CurrentVLANControl.VLANName})")
                            Next
                        End If
                        If bError Then Exit For
                        iMatchItem += 1
                    Next

                    If bError Then
                        ' One message box lists the first clashing group. The caller then returns
                        ' False without running the port-assignment check.
                        cApplicationMessageBox.Show($"{sMessage}: {sErrorMessage}.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            End If
        End If

        ' True means either no VLAN ids repeat or no VLAN comparison applied to the current
        ' settings.
        Return Not bError
    End Function

#End Region

End Class
