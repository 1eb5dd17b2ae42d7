Imports System.Windows.Forms
Imports System.Text.RegularExpressions

Imports CollapsibleControlsLib
Imports SCLLib
Imports SCL_Extensions
Imports MCLLib
Imports MCLLib.cMCLData
Imports MCLLib.MCL_validator
Imports IEDCommon

Imports CommonUtilities
Imports CommsHelper
Imports MCLHelper
Imports SCLHelper
Imports DataTypeHelper
Imports NameCheck
Imports VB_Utils
Imports MCLDefs
Imports DataExchange
Imports MCLReports

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the page tagged on the selected node from m_MCLDataScratchPad. Blank-tagged nodes are
    ''' skipped, and each page is read between Suspend_Layout and Resume_Layout.
    ''' </summary>
    Private Sub Read_MCL_Component_data(ByRef Node As TreeNode)
        If CBool(Node.Tag IsNot gmpBlank) Then
            Suspend_Layout(Node.Tag)
            If Node.Tag Is gmpValidation Then
                ' Summary pages pass the list, its update routine and the section title shown for
                ' that branch.
                Read_MCL_Summary(Node, cglSummaryVal, AddressOf Update_MCL_Summary, Node.Text)
            ElseIf Node.Tag Is gmpSNTP_Summary Then
                Read_MCL_Summary(Node, cglSNTP_Summary, AddressOf Update_SNTP_Summary, My.Resources.SECTION_SNTP)

            ElseIf Node.Tag Is gmpGOOSEPublish_Summary Then
                'VB 21 - 1.3.15 Node is top leve, could be PB or SB => search Parent Node for branch information 
                'VB 21 - 1.3.16 only need to go 1 level up
                Dim sgoose As String = My.Resources.SECTION_GOOSE_PUBLISHING
                ' The node itself may be the PB or SB branch. Otherwise only its direct parent is
                ' checked, and any other case keeps the generic publishing title.
                If Node.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_PB) Then
                    sgoose = My.Resources.SECTION_GOOSE_PUBLISHING_PB
                ElseIf Node.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_SB) Then
                    sgoose = My.Resources.SECTION_GOOSE_PUBLISHING_SB
                ElseIf Node.Parent IsNot Nothing Then
                    If Node.Parent.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_PB) Then
                        sgoose = My.Resources.SECTION_GOOSE_PUBLISHING_PB
                    ElseIf Node.Parent.Text.Equals(My.Resources.SECTION_GOOSE_PUBLISHING_SB) Then
                        sgoose = My.Resources.SECTION_GOOSE_PUBLISHING_SB
                    End If
                End If

                Read_MCL_Summary(Node, cglGOOSEPub_Summary, AddressOf Update_Publishing_Summary, sgoose)

            ElseIf Node.Tag Is gmpGOOSESubCombined_Summary Then
                Read_MCL_Summary(Node, cglGOOSESubCombined_Summary, AddressOf Update_CombinedSubscribing_Summary, My.Resources.SECTION_GOOSE_SUBSCRIBE)

            ElseIf Node.Tag Is gmpGOOSESubscribe_Summary Then
                Read_MCL_Summary(Node, cglGOOSESub_Summary, AddressOf Update_Subscribing_Summary, My.Resources.SECTION_GOOSE_SUBSCRIBE)
            ElseIf Node.Tag Is gmpRCB_Summary Then
                Read_MCL_Summary(Node, cglRCB_Summary, AddressOf Update_RCB_Summary, My.Resources.SECTION_RCB)
            ElseIf Node.Tag Is gmpControl_Summary Then
                Read_MCL_Summary(Node, cglControlSummary, AddressOf Update_Control_Summary, My.Resources.SECTION_CONTROLS)
            ElseIf Node.Tag Is gmpControlObj_Summary Then
                ' Control object and uniqueness summaries use the local page constants as their
                ' titles rather than resources.
                Read_MCL_Summary(Node, cglCtlObj_Summary, AddressOf Update_ControlObject_Summary, TV_PAGE_CTL_OBJ)
            ElseIf Node.Tag Is gmpCtlOrdRun_Summary Then
                Read_MCL_Summary(Node, cglCtlOrdRun_Summary, AddressOf Update_ControlUniquness_Summary, TV_PAGE_CTL_ORDRUN)
            ElseIf Node.Tag Is gmpConfDA_Summary Then
                Read_MCL_Summary(Node, cglConfDA_Summary, AddressOf Update_ConfDA_Summary, My.Resources.SECTION_CONF_DA)
            ElseIf Node.Tag Is gmpDataset_Summary Then
                Read_MCL_Summary(Node, cglDataset_Summary, AddressOf Update_Dataset_Summary, My.Resources.SECTION_DATASETS)
            ElseIf Node.Tag Is gmpMeas_Summary Then
                Read_MCL_Summary(Node, cglMeas_Summary, AddressOf Update_Measurements_Summary, My.Resources.SECTION_MEASUREMENTS)
            ElseIf Node.Tag Is gmpCommunications Then


                'VB 20 - 1.3.29 update colapsable group box title and adapt default visibility
                cglComms.Title = My.Resources.SECTION_COMMS
                ' Or does not short-circuit, so IsRejuvenated is always evaluated. The media
                ' controls are only hidden here, never shown again.
                If Not m_MCLDataScratchPad.CommunicationsConfig.DefaultMedia_Present Or m_MCLDataScratchPad.IsRejuvenated() Then
                    lblEthernetDefaultMedia.Visible = False
                    radEthernetCopper.Visible = False
                    radEthernetFibre.Visible = False
                End If

            ElseIf Node.Tag Is gmpControlObj Then
                ' Detail pages read their data by node text and then take that text as the group
                ' title.
                ReadScratchPad_Controls_cfg(Node.Text)

                cglCtlObj.Title = Node.Text

            ElseIf Node.Tag Is gmpControlUniqueness Then
                ReadScratchPad_Controls_OrdRun(Node.Text)

                cglCtlUniqueness.Title = Node.Text

            ElseIf Node.Tag Is gmpGOOSEPublish Then
                ReadScratchPad_GOOSEPublishing(Node.Text)
                cglGOOSEPub.Title = Node.Text
            ElseIf Node.Tag Is gmpGOOSESubscribe Then
                ReadScratchPad_ExternalBinding(Node.Text)
                cglGOOSESub.Title = Node.Text

                'VB 21 - 1.3.08
            ElseIf Node.Tag Is gmpAnalogGOOSE Then
                ReadScratchPad_AnalogGOOSE(Node.Text)
                cglAnalogGoose.Title = Node.Text

            ElseIf Node.Tag Is gmpGOOSESub_Unmapped Then
                ReadScratchPad_Unmapped_ExternalBinding(Node.Text)
                cglGOOSESub_Unmapped.Title = Node.Text


            ElseIf Node.Tag Is gmpIED_Details Then
                cglIEDDetails.Title = My.Resources.SECTION_IED_DETAILS
            ElseIf Node.Tag Is gmpSMV_ChannelInformation Then
                cglSMVChannelInformation.Title = My.Resources.SECTION_SMV
                ' The SMV page's title is fixed, while its contents depend on the node text.
                UpdateSampleValueSubscribingTab(Node.Text)

            ElseIf Node.Tag Is gmpReporting Then
                ' If no definition matches the node text, the loop variable keeps the last
                ' definition visited. It stays Nothing only when the list is empty.
                Dim ReportControlBlock As cReport_Control_Block = Nothing
                For Each ReportControlBlock In m_MCLDataScratchPad.ReportControlBlock.Definitions
                    If String.Equals(ReportControlBlock.SCL_Name, Node.Text) Then
                        Exit For
                    End If
                Next
                ' Every definition and dataset is passed along with the chosen block, together
                ' with whether datasets are configurable, the IED name and the edition.
                cglReports.ReadScratchPad(ReportControlBlock, _
                                          m_MCLDataScratchPad.ReportControlBlock.Definitions, _
                                          m_MCLDataScratchPad.Dataset.Definitions, _
                                          m_MCLDataScratchPad.Dataset.Are_configurable, _
                                          m_MCLDataScratchPad.IEDDetails.IEDName, _
                                          m_MCLDataScratchPad.IEC_Ed, _
                                          m_IED.Filename.EndsWith(".scd", True, Nothing))
                cglReports.Title = Node.Text

            ElseIf Node.Tag Is gmpSNTP_General Then
                ReadScratchPad_SNTP_GeneralCfg()
                ' The general SNTP title combines the SNTP section name with the node text.
                cglSNTP_General.Title = My.Resources.SECTION_SNTP & " " & Node.Text
            ElseIf Node.Tag Is gmpSNTP Then
                ReadScratchPad_SNTP_Server(Node.Text)
                'VB 21 - 1.3.18
                cglSNTP.Title = My.Resources.VALUE_EXTERNAL & " " & My.Resources.SECTION_SNTP & " " & Node.Text
            ElseIf Node.Tag Is gmpDataset Then
                ReadScratchPad_Dataset(Node.Text)
                cglDataset.Title = Node.Text
            ElseIf Node.Tag Is gmpConfDA Then
                ReadScratchPad_ConfDA(Node.Text)
                cglConfDA.Title = Node.Text
            ElseIf Node.Tag Is gmpMeas Then
                'VB 24 - 1.3.22
                Dim MeasDA_SCL_Ref As String = Get_MeasDA_SCL_Ref(Node)
                Dim success As Boolean = False
                ' success is passed ByRef and tells whether the node could be resolved to a
                ' measurement.
                ReadScratchPad_MeasDA(MeasDA_SCL_Ref, success)
                If success Then
                    ' The group title shows the resolved reference, not the node text.
                    cglMeas.Title = MeasDA_SCL_Ref
                Else
                    ' An unresolved measurement node is retagged as blank, so later selections of
                    ' it skip reading entirely through the check at the top.
                    Node.Tag = gmpBlank
                End If
            End If
            Resume_Layout(Node.Tag)
        End If
    End Sub

    ''' <summary>
    ''' Loads one external time server into the SNTP page, chosen by the number at the end of the
    ''' node text.
    ''' </summary>
    Private Sub ReadScratchPad_SNTP_Server(ByVal Server_ref As String)
        ' Node text is expected to end in a space and a 1-based server number. For example,
        ' "Server 2" gives LastIndexOf = 6, the text "2", and list index 1. A missing or
        ' non-numeric suffix makes Convert.ToInt32 throw.
        Dim iServerIndex As Integer = Server_ref.LastIndexOf(" "c)
        Dim iDisplayedIndex As Integer = Convert.ToInt32(Server_ref.Substring(iServerIndex + 1))
        ' A number beyond the configured servers raises an index error here, because the list is
        ' indexed directly.
        Dim SNTPServer As MCLLib.cSNTPServer = m_MCLDataScratchPad.SNTPConfig.SNTPServers(iDisplayedIndex - 1)

        ' Clear the selection first so a server whose IED name matches no time-server entry shows
        ' an empty combo, not the previous page's choice.
        cmbSNTP_Name.SelectedItem = Nothing
        ' Every combo item must be a cTimeServer, since For Each casts each item to that type.
        For Each tConnection As cTimeServer In cmbSNTP_Name.Items
            If tConnection.IEDName.Equals(SNTPServer.IEDName) Then
                cmbSNTP_Name.SelectedItem = tConnection
                Exit For
            End If
        Next
        ' The access point, subnetwork and address come straight from the stored server, even when
        ' no combo entry matched.
        txtSNTPAPName.Text = SNTPServer.APName
        txtSNTPSubNetwork.Text = SNTPServer.SubNetwork
        ipcSNTPIPAddress.Text = SNTPServer.IPAddress
        SNTPServer = Nothing

        ' Outside manual edit mode the anycast button keeps whatever state it already had.
        If (In_Manual_edit_mode()) Then
            ' Anycast needs both the device address and the mask. Either one decoding to 0
            ' disables the button.
            SetAnyCastSNTP_Button.Enabled = (DecodeIPAddressAsUInt32(m_MCLDataScratchPad.CommunicationsConfig.Addresses.IPAddress) <> 0) And _
                                            (DecodeIPAddressAsUInt32(m_MCLDataScratchPad.CommunicationsConfig.Addresses.SubNetMask) <> 0)
        End If

    End Sub

    ''' <summary>
    ''' Loads the stratum, poll rate and clock-source flag that apply to all time servers.
    ''' </summary>
    Private Sub ReadScratchPad_SNTP_GeneralCfg()
        ' The combo is matched on the enum's description text, so the items must hold those
        ' descriptions.
        cmbSNTP_Stratum.SelectedItem = Get_enum_description_from_attr(m_MCLDataScratchPad.SNTPConfig.Accepted_stratum)

        ReadWriteHelper.WriteNumberValue(numSNTPPollRate, m_MCLDataScratchPad.SNTPConfig.PollRate, Nothing)
        chkSNTP_IsClockSrc.Checked = m_MCLDataScratchPad.SNTPConfig.Time_server

    End Sub

End Class
