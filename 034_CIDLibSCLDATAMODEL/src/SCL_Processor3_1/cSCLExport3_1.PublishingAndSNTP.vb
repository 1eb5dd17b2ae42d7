' Copies GOOSE publishing and SNTP settings from an MCL configuration into an SCL object tree that
' is reached through late binding and reflection. PatchPublishing matches each published service
' to a GSEControl of an LN0 by its "oriName" private value. It then rewrites that control block's
' fields and, through PatchCommGSE, the matching GSE entry of the connected access point's
' communication section. PatchCommGSE finds that entry by the "ldInst\cbName" key built before the
' control block is renamed. PatchSNTP runs the base patch first and then overwrites the SNTP
' private entries of the first IED.
Imports System.IO
Imports System.Xml
Imports MCLLib

Namespace SCL_Processor3_1
Partial Public Class cSCLExport3_1
    Inherits cSclMCL

#Region " Patching"
    Protected Overrides Sub PatchPublishing(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)
        Dim ConfigureSCL As Boolean = False
        If MCL.Publishing.Services.Length > 0 Then
            ' Like "P?4*" matches a type that starts with P, has any one character, then 4, then
            ' anything, so "P540" matches. For such types the OriginalPN private element is never
            ' added.
            If SCL.IED(0).Type Like "P?4*" Then
                ConfigureSCL = True
            End If
            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_PUBLISHING)
            m_LastProcessedSection = "GOOSE Publishing"

            ' The LN0 and enum types come from SCLType's own assembly and namespace. Passing True
            ' makes a missing type throw instead of returning Nothing.
            Dim lnLN0Type As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tLN0", True)
            Dim tGSEControlTypeEnumType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tGSEControlTypeEnum", True)
            Dim ied As Object = FindIEDServer(Of SCLType)(SCL, "")

            Dim ConnAP As Object = FindConnectedAP(SCL)

            ' Without both a connected access point and an IED server, no service is patched at
            ' all.
            If ConnAP Is Nothing Or ied Is Nothing Then Exit Sub
            For Each gcb In MCL.Publishing.Services
                ' The location is a backslash path, and its first two parts select the logical
                ' node. The first part is also the prefix of the communication lookup key.
                Dim refs() As String = gcb.SCL_ControlBlock_Location.Split("\"c)

                Dim ln0 As Object = FindLogicalNode(ied, refs(0), refs(1))
                If ln0 Is Nothing Then Continue For

                ' A node of any other type is skipped; the remaining services are still patched.
                If Not ln0.GetType() Is lnLN0Type Then
                    Continue For
                End If

                If ln0.GSEControl IsNot Nothing Then
                    For Each gse In ln0.GSEControl
                        Dim oriGoose As String = FindPvtValue(Of SCLType)(gse.Private, "oriName")
                        ' String.Equals on two strings accepts Nothing on either side, so a
                        ' control block with no "oriName" matches only a service whose OriName is
                        ' also Nothing.
                        If String.Equals(oriGoose, gcb.OriName) Then
                            If gcb.IEDName IsNot Nothing Then
                                'Initialise IEDName in SCL file if IEDName has not been present at application layer of communication
                                Dim IEDName As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".IEDName", True)
                                ' A new one-element array replaces any existing IEDName entries,
                                ' so the index Length - 1 below is always 0.
                                gse.IEDName = Array.CreateInstance(IEDName, 1)
                                gse.IEDName(gse.IEDName.Length - 1) = Activator.CreateInstance(IEDName)
                                'Complete/Change IEDName configurations in SCL file
                                gse.IEDName(gse.IEDName.Length - 1).ApRef = gcb.IEDName.ApRef
                                gse.IEDName(gse.IEDName.Length - 1).LdInst = gcb.IEDName.LdInst
                                gse.IEDName(gse.IEDName.Length - 1).LnClass = gcb.IEDName.LnClass
                                gse.IEDName(gse.IEDName.Length - 1).LnInst = gcb.IEDName.LnInst
                                gse.IEDName(gse.IEDName.Length - 1).Prefix = gcb.IEDName.Prefix
                                gse.IEDName(gse.IEDName.Length - 1).Value = gcb.IEDName.Value
                            End If
                            ' The key is built from the control block's current name, and
                            ' PatchCommGSE runs before gse.name is overwritten. Renaming first
                            ' would stop the communication entry from matching.
                            Dim ldInstGcbNameInFile As String = refs(0) & "\" & gse.Name
                            PatchCommGSE(ConnAP, gcb, ldInstGcbNameInFile)
                            gse.name = gcb.Name
                            gse.appID = gcb.GoID
                            gse.confRev = gcb.ConfRev
                            If IsValidDatasetReference(MCL.IEDDetails.IEDName, ied, gcb.DataSet) Then
                                ' Only the text after the last "$" is kept, so "A$B$DS1" becomes
                                ' "DS1". A reference without "$" gives LastIndexOf -1, so the
                                ' whole string is kept.
                                gse.datSet = gcb.DataSet.Substring(gcb.DataSet.LastIndexOf("$") + 1)
                            Else
                                gse.datSet = String.Empty
                            End If
                            ' The service's type is converted through its name, so that name must
                            ' exist in the SCL enum or Parse throws.
                            gse.Type = [Enum].Parse(tGSEControlTypeEnumType, gcb.Type.ToString)
                            gse.fixedOffs = gcb.FixedOffs_ed2

                            If ConfigureSCL Then Exit For


                            ' add the original Pn Element
                            Dim oldPvt() As tPrivate = gse.Private
                            Dim oldPvtName As String = FindPvtValue(Of SCLType)(gse.Private, "oriGoID")


                            ' The OriginalPN element is added only when both the original name and
                            ' the "oriGoID" private value are non-empty.
                            If Not (oriGoose <> "" And oldPvtName <> "") Then Exit For

                            ' The value must contain "$", and the path is the text before its
                            ' first one, so "AB$CD" gives "AB".
                            Dim PhysicalNodePath As String = oldPvtName.Substring(0, oldPvtName.IndexOf("$"))


                            Dim Existing_OriginalPvt As Boolean = False
                            ' The loop scans every private element of the control block for an
                            ' existing OriginalPN, which keeps repeated exports from adding a
                            ' second one.
                            For Each CurrentPvt In oldPvt

                                If CurrentPvt.Elements IsNot Nothing Then
                                    For Each xmlElmt As XmlElement In CurrentPvt.Elements
                                        If xmlElmt.Name = "FennoZa:OriginalPN" Then
                                            Existing_OriginalPvt = True
                                        End If
                                    Next
                                End If

                            Next


                            If Existing_OriginalPvt Then Exit For


                            Dim newPvt As New tPrivate
                            Dim newPvtText As String
                            ' The element is built as XML text carrying its own namespace
                            ' declaration, so LoadXml can parse the prefixed name alone.
                            newPvtText = Environment.NewLine _
                                        & "<FennoZa:OriginalPN" _
                                            & " xmlns:FennoZa=""http://www.zallanex-electric.com/FennoZa/XMLSchema"""
                            newPvtText &= " oriName=""" & oriGoose & """"
                            newPvtText &= " oriPath=""" & PhysicalNodePath & """"
                            newPvtText &= "/> " & Environment.NewLine
                            Dim doc As New XmlDocument
                            doc.LoadXml(newPvtText)
                            Dim xmlElmts() As XmlElement
                            ReDim xmlElmts(0)
                            xmlElmts(0) = doc.DocumentElement
                            newPvt.Type = "JaldeMex-FennoZa-OriginalPN"
                            newPvt.Elements = xmlElmts
                            ' Array.Resize makes a new array one element longer, so the result
                            ' must be assigned back to gse.Private to take effect.
                            Array.Resize(oldPvt, oldPvt.Length + 1)
                            oldPvt(oldPvt.Length - 1) = newPvt
                            gse.Private = oldPvt

                            ' Only the first matching control block is patched for each service.
                            Exit For


                        End If
                    Next
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Patches only the first GSE entry whose "ldInst\cbName" equals the given key, then returns.
    ''' When none matches, nothing changes. Its cbName becomes the service's new name, so the entry
    ''' still pairs with the renamed control block.
    ''' </summary>
    Protected Overridable Sub PatchCommGSE(ByVal ConnAP As Object, ByVal PubGCB As cService, ByVal LDGCBNameInFile As String)

        'Find the communication section to be patched
        For Each gse In ConnAP.GSE
            If String.Equals(gse.ldInst & "\" & gse.cbName, LDGCBNameInFile) Then
                'Patch GSE configuration here:
                gse.cbName = PubGCB.Name
                ' Timing values are written only into elements already present, and none are
                ' created.
                If gse.MinTime IsNot Nothing Then gse.MinTime.Value = PubGCB.MinTime
                If gse.MaxTime IsNot Nothing Then gse.MaxTime.Value = PubGCB.MaxTime
                If gse.Private IsNot Nothing Then
                    For Each e In gse.Private
                        Select Case e.Type
                            Case "GOOSE Repeat Transmission Increment"
                                e.Text = PubGCB.Increment
                            Case "MAC-2"
                                e.Text = PubGCB.MACAddress2
                            Case "APPID-2"
                                ' The value is written as upper-case hex padded to four digits, so
                                ' 255 becomes "00FF". The VLAN identifiers below are padded to
                                ' three digits, so 5 becomes "005".
                                e.Text = Hex(PubGCB.AppID2).PadLeft(4, "0"c)
                            Case "VLAN-2"
                                e.Text = Hex(PubGCB.VLANIdentifier2).PadLeft(3, "0"c)
                            Case "VLAN-PRIORITY-2"
                                e.Text = PubGCB.VLANPriority2.ToString
                            Case "Interface1-Publish-Enable"
                                ' Convert.ToInt16 turns True into 1 and False into 0, so the text
                                ' is "1" or "0".
                                e.Text = Convert.ToInt16(PubGCB.bPublishIx1).ToString
                            Case "Interface2-Publish-Enable"
                                e.Text = Convert.ToInt16(PubGCB.bPublishIx2).ToString
                        End Select
                    Next
                End If

                ' Address parameters are matched by their type, and types not listed keep their
                ' values.
                If gse.Address IsNot Nothing Then
                    For Each p In gse.Address.P
                        Select Case p.Type
                            Case "MAC-Address"
                                p.Value = PubGCB.MACAddress
                            Case "APPID"
                                p.Value = Hex(PubGCB.AppID).PadLeft(4, "0"c)
                            Case "VLAN-ID"
                                p.Value = Hex(PubGCB.VLANIdentifier).PadLeft(3, "0"c)
                            Case "VLAN-PRIORITY"
                                p.Value = PubGCB.VLANPriority.ToString
                        End Select
                    Next
                End If

                Return
            End If
        Next
    End Sub



    Protected Overrides Sub PatchSNTP(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)
        ' The base patch runs first, and the SNTP server entries set below override whatever it
        ' wrote.
        MyBase.PatchSNTP(Of SCLType)(MCL, SCL)
        m_LastProcessedSection = "SNTP"
        ' These are indices into SNTPServers, which needs at least two entries. By default,
        ' external server 1 takes entry 0 and server 2 takes entry 1.
        Dim excludeExternalPort As UInteger = 0
        Dim includeExternalPort As UInteger = 1
        If SCL.IED IsNot Nothing Then
            If SCL.IED(0).Private IsNot Nothing Then
                'Configuring SNTP if only the 1st external SNTP server is set to IP address 0.0.0.0 and the 2nd external SNTP server is not set to 0.0.0.0

                If MCL.SNTPConfig.SNTPServers(0).IPAddress.Equals("0.0.0.0") AndAlso (Not MCL.SNTPConfig.SNTPServers(1).IPAddress.Equals("0.0.0.0")) Then
                    excludeExternalPort = 1
                    includeExternalPort = 0
                End If

                For Each itm In SCL.IED(0).Private
                    If CStr(itm.Type).StartsWith("SNTP") Then
                        With MCL.SNTPConfig
                            ' Other SNTP-prefixed private types pass through this block unchanged.
                            Select Case itm.Type
                                Case "SNTP Poll Rate"
                                    itm.Text = .PollRate
                                Case "SNTP External Server 1 IP Address"
                                    itm.Text = .SNTPServers(excludeExternalPort).IPAddress
                                Case "SNTP External Server 2 IP Address"
                                    itm.Text = .SNTPServers(includeExternalPort).IPAddress
                            End Select

                        End With
                    End If
                Next

            End If
        End If
    End Sub
#End Region

End Class
End Namespace
