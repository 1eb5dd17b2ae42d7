#Region "Libraries"

Imports MCLLib
Imports SCLLib
Imports System.Text.RegularExpressions

#End Region

Namespace SCL_Processor3_1_DraftVersion

    ''' <summary>
    ''' Writes MCL edits into an SCL object model whose schema is chosen by SCLType. Schema types
    ''' are resolved by name through reflection, and their members are reached late-bound on Object.
    ''' </summary>
    Public Class cSCLExport3_1 : Inherits cSclMCL

#Region "Class Variables"

        ''' <summary>
        ''' This is set only when the header needs a newly generated file ID. Otherwise it keeps its
        ''' previous value.
        ''' </summary>
        Protected m_NewFileID As String = ""
        Protected ExtBndName As String = ""

#End Region

#Region "Properties"

        Public Property NewFileID() As String
            Get
                Return Me.m_NewFileID
            End Get
            Private Set(ByVal value As String)
                Me.m_NewFileID = value
            End Set
        End Property

#End Region

#Region "Explicit DFormatValue Delegate declaration"

        ''' <summary>
        ''' There is one formatter per private-element type, so the shared write-and-reset walk only
        ''' varies by how a value is formatted.
        ''' </summary>
        Protected Delegate Function DFormatValue(ByVal MappedSignal As cSignal) As String

#End Region

#Region "ExtBnd Format Value functions"

        Protected Function FormatConfStatus(ByVal MappedSignal As cSignal) As String
            ' Convert.ToInt16 turns the Boolean result into 1 or 0.
            Return Convert.ToInt16(cMCLFilter.IsExtSignalFullyConfigured(MappedSignal)).ToString
        End Function

        Protected Function FormatMACAddr(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.MACAddress
        End Function

        Protected Function FormatAppID(ByVal MappedSignal As cSignal) As String
            ' This gives lower-case hex without padding, so 1000 becomes "3e8". PatchCommGSE
            ' writes APPIDs in upper case, padded.
            Return Convert.ToString(MappedSignal.AppID, 16)
        End Function

        Protected Function FormatConfRev(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.ConfRev.ToString
        End Function

        Protected Function FormatDataObjIdx(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.DataObjectIndex.ToString
        End Function

        Protected Function FormatElmIdx(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.DataAttributeIndex.ToString
        End Function

        Protected Function FormatDataType(ByVal MappedSignal As cSignal) As String
            ' The "d" format writes the numeric value and requires an integral or enum value.
            Return String.Format("{0:d}", MappedSignal.DataType)
        End Function

        Protected Function FormatQualObjFlag(ByVal MappedSignal As cSignal) As String
            Return Convert.ToInt16(MappedSignal.QualObjectFlag).ToString
        End Function

        Protected Function FormatQualObjIdx(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.QualObjectIndex.ToString
        End Function

        Protected Function FormatQualElmIdx(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.QualAttributeIndex.ToString
        End Function

        Protected Function FormatExpr(ByVal MappedSignal As cSignal) As String
            Return String.Format("{0:d}", MappedSignal.Expression)
        End Function

        Protected Function FormatTargetVal(ByVal MappedSignal As cSignal) As String
            Return MappedSignal.TargetValue.ToString
        End Function

        Protected Function FormatQualMask(ByVal MappedSignal As cSignal) As String
            ' The mask is shifted right before it is written in binary. With a shift of 2, a mask
            ' of 12 gives 3, written as "11".
            Return Convert.ToString(CType(MappedSignal.Quality_mask >> cSCL.QualBitShift, Int64), 2)
        End Function

        Protected Function FormatDefVal(ByVal MappedSignal As cSignal) As String
            Return String.Format("{0:d}", MappedSignal.DefaultValue)
        End Function

#End Region

#Region "Public Functions & Sub-routines"

        Protected Overridable Function FindMappedDOs(ByRef LN As Object) As SortedList(Of String, Object)
            'Finds the mapped DAIs attribute within the currently mapped LN
            'Cycles through the DOI's to find these attributes
            Dim retList As New SortedList(Of String, Object)
            ' IsMatch is not anchored, so any name containing InRef followed by a nonzero digit is
            ' taken. Add throws if two DOs share a name.
            Dim InRef As String = "InRef" & "[1-9][0-9]*" 'won't match InRef0, but will match e.g. InRef1, InRef2
            For Each Dobject In LN.DOI
                If Regex.IsMatch(Dobject.name, InRef) Then
                    retList.Add(Dobject.name, Dobject)
                End If
            Next

            'Get the Scl spec for input processing
            Dim CopymySCLSpec As SCLLib.cSCL
            CopymySCLSpec = New SCLLib.cSCL(Me.m_OutputFile)
            If CopymySCLSpec IsNot Nothing Then
                Dim AnIPLNBindableName As String
                AnIPLNBindableName = CopymySCLSpec.BuildBindableTypeLNName(Me.m_ExistingIEDName, Me.m_ExistingAPName, "ANI")

                'Get ANI LN
                If LN.Prefix & LN.lnClass & LN.Inst.ToString = AnIPLNBindableName Then
                    'Find the DAIs for the input elements
                    Dim AnInDAI As String = "AnIn" & "[1-9][0-9]*" 'won't match AnIn0, but will match e.g. AnIn1, AnIn2
                    For Each Dobject In LN.DOI
                        If Regex.IsMatch(Dobject.name, AnInDAI) Then
                            retList.Add(Dobject.name, Dobject)
                        End If
                    Next
                End If 'same LN type
            End If

            Return retList

        End Function

#End Region

#Region "Overridden Patching subroutines"

        Protected Overrides Sub PatchSCLHeader(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)

            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_SCL_HEADER)

            ' The header fields are assigned last, so an exception while the details are read
            ' leaves the header unchanged. The exception is swallowed.
            Try
                Dim FileID As String = String.Empty
                ' The comparison is case-insensitive, so ".CID" also matches. A .cid target whose
                ' name does not fit the relay's file ID gets a new ID, which is also exposed
                ' through NewFileID.
                Dim FName As String = cHelper.GetFileName(m_OutputFile)
                If FName.EndsWith(".cid", True, Nothing) AndAlso _
                    cHelper.DoesFileIDMatchFilename(MCL.IEDDetails.SCLID, FName) = False Then
                    'Export file not same as clid ->make new filid
                    'and update the declaration.fileID element
                    FileID = cHelper.GenerateFileID(FName)
                    Me.NewFileID = FileID

                Else
                    '*Last params were iedID
                    FileID = MCL.IEDDetails.SCLID
                    ' EndsWith has already matched, so IndexOf is not negative. For example
                    ' "ABC(edited)" becomes "ABC".
                    If FileID.EndsWith("(edited)") Then FileID = FileID.Substring(0, FileID.IndexOf("(edited)"))
                End If

                Dim SCLVersion As String = MCL.IEDDetails.SCLVersion
                If SCLVersion.EndsWith("(edited)") Then SCLVersion = SCLVersion.Substring(0, SCLVersion.IndexOf("(edited)"))

                Dim SCLRevision As String = MCL.IEDDetails.SCLRevision_ed2

                SCL.Header.id = FileID
                SCL.Header.version = SCLVersion
                SCL.Header.revision = SCLRevision

            Catch ex As Exception
                'Do nothing
            End Try

        End Sub

        Protected Overrides Sub PatchCommunications(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)

            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_COMMS)

            '*Update the name of the subnetwork
            Dim SubNet As Object = FindSubNetwork(SCL)

            If SubNet IsNot Nothing Then
                With MCL.CommunicationsConfig
                    ' An empty name keeps the subnetwork name already in the file.
                    If Not String.IsNullOrEmpty(.Subnetwork_name) Then SubNet.Name = .Subnetwork_name

                    '*Find the connectedAP that has the matching FileGUID as the iED we are exporting
                    Dim ConnAP As Object = FindConnectedAP(SCL)
                    If ConnAP IsNot Nothing Then
                        '*Update the address
                        If ConnAP.Address IsNot Nothing Then
                            ' Only the IP, IP-SUBNET and IP-GATEWAY entries are overwritten. Any
                            ' other address entries keep their values.
                            For Each info In ConnAP.Address.P
                                Select Case info.Type
                                    Case "IP"
                                        info.Value = .Addresses.IPAddress

                                    Case "IP-SUBNET"
                                        info.Value = .Addresses.SubNetMask

                                    Case "IP-GATEWAY"
                                        info.Value = .Addresses.Gateway
                                End Select
                            Next
                        End If

                        '*Update the private elements with the Tcp and 2ndIP info
                        If ConnAP.Private IsNot Nothing Then
                            For Each info In ConnAP.Private
                                Select Case info.Type
                                    Case "TCP Keepalive"
                                        info.Text = .TCPKeepAlive

                                    Case "2nd-IP"
                                        info.Text = .AddrEth2.IPAddress

                                    Case "2nd-IP-SUBNET"
                                        info.Text = .AddrEth2.SubNetMask

                                    Case "2nd-IP-GATEWAY"
                                        info.Text = .AddrEth2.Gateway

                                    Case "2nd-SUBNET-NAME"
                                        info.Text = .SubNet2Name
                                End Select
                            Next
                        End If
                    End If
                End With
            End If

            '*Update timeout in IED Server
            Dim IEDServer As Object = FindIEDServer(Of SCLType)(SCL)
            ' The timeout is written even when no subnetwork or access point was found.
            If IEDServer IsNot Nothing Then IEDServer.Timeout = MCL.CommunicationsConfig.Timeout

        End Sub

        Protected Overrides Function GetFCEnumeratedValue(ByVal FC As String) As Object

            For Each fcEnum As System.Enum In System.Enum.GetValues(GetType(SCL_DATA_MODEL.SCL_Processor3_1.tFCEnum))
                ' Every tFCEnum member must carry an XmlEnum attribute, because index 0 is read
                ' without a check.
                Dim XmlEnum As Xml.Serialization.XmlEnumAttribute = CType(fcEnum.GetType().GetField(fcEnum.ToString("G")).GetCustomAttributes(GetType(Xml.Serialization.XmlEnumAttribute), _
                    False)(0), Xml.Serialization.XmlEnumAttribute)

                If String.Equals(FC, XmlEnum.Name) Then Return fcEnum
            Next

            ' An FC text that matches no XmlEnum name falls back to StatusInformation.
            Return SCL_DATA_MODEL.SCL_Processor3_1.tFCEnum.StatusInformation

        End Function

        Protected Overrides Sub PatchIEDName(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)

            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_IED_NAME)

            'Grab the IED element from the SCL structure and update it's name
            If GetType(SCLType) Is GetType(SCL_DATA_MODEL.SCL_Processor3_1.SCL) Then
                'Is a schema 3.1 model
                SCL_DATA_MODEL.SCL_Processor3_1.cIEDHelper.RenameIED(SCL.IED(0), MCL.IEDDetails.IEDName)

            ElseIf GetType(SCLType) Is GetType(SCL) Then
                cIEDHelper.RenameIED(SCL.IED(0), MCL.IEDDetails.IEDName)

            Else
                ' Only the two schema types above are supported. Any other type throws here.
                Throw New NotImplementedException("Passed schema version not supported...")
            End If

            '*Update the first instance of iedName
            If SCL.Communication.SubNetwork IsNot Nothing Then
                'PATCH: one of the subnetwork elements in the SCL file may not reference the IED

                If SCL.Communication.SubNetwork(0).ConnectedAP IsNot Nothing Then SCL.Communication.SubNetwork(0).ConnectedAP(0).IEDName = MCL.IEDDetails.IEDName
            End If

        End Sub

#Region "Publishing functions"

        Protected Overrides Sub PatchPublishing(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)

            If Not MCL.Publishing.Services.Length > 0 Then Exit Sub

            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_PUBLISHING)

            ' The types are found by name in the schema's own namespace. With throwOnError True, a
            ' missing type throws rather than returning Nothing.
            Dim LN0Type As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tLN0", True)
            Dim GSEType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tGSEControlTypeEnum", True)

            Dim IED As Object = FindIEDServer(Of SCLType)(SCL)
            Dim ConnAP As Object = FindConnectedAP(SCL)

            If ConnAP Is Nothing Or IED Is Nothing Then Exit Sub

            For Each GCB In MCL.Publishing.Services
                ' The location must contain a backslash, because Path(1) is read.
                Dim Path() As String = GCB.SCL_ControlBlock_Location.Split(CType("\", Char))

                '*ldInst\LLN0

                '*Find the LN0 that contains the GCB(s) that are being published
                Dim LN0 = FindLogicalNode(IED, Path(0), Path(1))

                If Not IsNothing(LN0) Then

                    If Not LN0.GetType Is LN0Type Then
                        '* Looking in an LN that is not LN0 - gSECONTROL cannot be here
                        Continue For
                    End If

                    '*Change the element data
                    If Not LN0.GSEControl Is Nothing Then
                        For Each info In LN0.GSEControl
                            '*Find the elements' private element that contains the orignal name of the GCB
                            If String.Equals(FindPvtValue(Of SCLType)(info.Private, "oriName"), GCB.OriName) Then

                                '*Create UniquefmcID from ldInst and orig name to find coreesponding clientLN
                                Dim UniqueFCMDA As String = Path(0) & "\" & info.Name

                                Call PatchCommGSE(ConnAP, GCB, UniqueFCMDA)

                                With info
                                    '*Update the element that contains the original name of the GCB
                                    .name = GCB.Name

                                    .appID = GCB.GoID
                                    .confRev = GCB.ConfRev

                                    'If the dataset contains a directory, get rid of it
                                    .datSet = GCB.DataSet.Substring(GCB.DataSet.LastIndexOf("$") + 1)
                                    ' GCB.Type must spell a member name of the schema's
                                    ' tGSEControlTypeEnum, or Parse throws ArgumentException.
                                    .Type = [Enum].Parse(GSEType, GCB.Type.ToString)
                                    .fixedOffs = GCB.FixedOffs_ed2
                                End With

                                Exit For
                            End If
                        Next

                    End If 'GSEControl is not nothing

                End If ' No long Nothing

            Next

        End Sub 'PatchPublishing

        Protected Overridable Sub PatchCommGSE(ByVal ConnAP As Object, ByVal PubGCB As cService, ByVal LDGCBNameInFile As String)

            '*Change the element data
            For Each info In ConnAP.GSE
                ' Only the first GSE whose ldInst\cbName matches is updated.
                If String.Equals(info.ldInst & "\" & info.cbName, LDGCBNameInFile) Then
                    With info
                        '*Update the element that contains the original name of the GCB
                        .cbName = PubGCB.Name

                        '* Some files omit the Address element entirely - the SCL may then contain only one GSE element
                        'without the Address element.
                        '*Update MinTime 
                        .MinTime.Value = PubGCB.MinTime

                        '*Update MaxTime
                        .MaxTime.Value = PubGCB.MaxTime
                    End With

                    If Not info.Private Is Nothing Then
                        '* Check Increment, MAC-Address2, APPID-2, VLAN-2, VLAN-PRIOTITY-2 within Private elements
                        '  and check GooseEna_1 and GooseEna_2 to set GOOSE Publishing State
                        '  for IED with 2 communication Channels.
                        For Each subInfo In info.Private
                            Select Case subInfo.Type
                                Case "GOOSE Repeat Transmission Increment"
                                    subInfo.Text = PubGCB.Increment

                                Case "MAC-2"
                                    subInfo.Text = PubGCB.MACAddress2

                                Case "APPID-2"
                                    ' Hex gives upper-case digits padded to four. For example
                                    ' 0x3FA becomes "03FA". Longer values are not truncated.
                                    subInfo.Text = Hex(PubGCB.AppID2).PadLeft(4, "0")

                                Case "VLAN-2"
                                    ' The VLAN ID is padded to three hex digits, so 5 becomes
                                    ' "005".
                                    subInfo.Text = Hex(PubGCB.VLANIdentifier2).PadLeft(3, "0")

                                Case "VLAN-PRIORITY-2"
                                    subInfo.Text = PubGCB.VLANPriority2.ToString

                                Case "Interface1-Publish-Enable"
                                    ' Convert.ToInt16 turns the Boolean flag into 1 or 0.
                                    subInfo.Text = Convert.ToInt16(PubGCB.bPublishIx1).ToString

                                Case "Interface2-Publish-Enable"
                                    subInfo.Text = Convert.ToInt16(PubGCB.bPublishIx2).ToString

                            End Select
                        Next
                    End If

                    If Not info.Address Is Nothing Then
                        '* Check the multicast address in SCL and the update the Address param in SubNetwork if necessary
                        For Each subInfo In info.Address.P
                            Select Case subInfo.Type
                                Case "MAC-Address"
                                    subInfo.Value = PubGCB.MACAddress

                                Case "APPID"
                                    subInfo.Value = Hex(PubGCB.AppID).PadLeft(4, "0")

                                Case "VLAN-ID"
                                    subInfo.Value = Hex(PubGCB.VLANIdentifier).PadLeft(3, "0")

                                Case "VLAN-PRIORITY"
                                    subInfo.Value = PubGCB.VLANPriority.ToString

                            End Select
                        Next

                    End If

                    'Check next GSE
                    Exit For
                End If
            Next

        End Sub 'PatchCommGSE

#End Region 'Publishing functions

        Protected Overrides Sub PatchSNTP(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)

            ' The base patch runs first, so the SNTP entries written below take precedence over
            ' it.
            MyBase.PatchSNTP(Of SCLType)(MCL, SCL)

            If SCL.IED IsNot Nothing AndAlso SCL.IED(0).Private IsNot Nothing Then

                Dim IX1 As UInteger = 0
                Dim IX2 As UInteger = 1

                If MCL.SNTPConfig.SNTPServers(0).IPAddress.Equals("0.0.0.0") AndAlso Not MCL.SNTPConfig.SNTPServers(1).IPAddress.Equals("0.0.0.0") Then
                    'Swap the server order
                    Dim Temp As UInteger = IX1
                    IX1 = IX2
                    IX2 = Temp
                End If

                For Each info In SCL.IED(0).Private
                    If CStr(info.Type).StartsWith("SNTP") Then
                        With MCL.SNTPConfig
                            Select Case info.Type
                                Case "SNTP Poll Rate"
                                    'Poll rate is usually the first parameter
                                    info.Text = .PollRate

                                Case "SNTP External Server 1 IP Address"
                                    'SNTP Server must be non-zero
                                    info.Text = .SNTPServers(IX1).IPAddress

                                Case "SNTP External Server 2 IP Address"
                                    'SNTP Server must be non-zero
                                    info.Text = .SNTPServers(IX2).IPAddress

                            End Select
                        End With
                    End If
                Next
            End If


        End Sub 'PatchSNTP

#Region "ExtBnd patching"

        Protected Overrides Sub PatchExternalBinding(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)

            Dim RptMsg As String

            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_EXTREF)

            RptMsg = String.Empty

            '*Find the IEDServer
            Dim IED As Object = FindIEDServer(Of SCLType)(SCL, RptMsg)

            If IED IsNot Nothing Then

                'cSCLSpec requires: value of the target iedName, apName, and LD instance to which the ref will be defined	

                Dim AllIEDS() As SCLLib.cIEDIdentification = Me.m_SCLLibrary.GenerateIEDSummary

                'get the first IED reported for SCL scl/ied name tag split and for SCL communication subnetwork/connected ap split
                If 1 <= AllIEDS.Length Then
                    Dim VILNBindableName As String = Me.m_SCLLibrary.BuildBindableTypeLNName( _
                        AllIEDS(0).IEDName, AllIEDS(0).APName, "VI")

                    Dim OutputRelayLNBindableName As String = Me.m_SCLLibrary.BuildBindableTypeLNName( _
                        AllIEDS(0).IEDName, AllIEDS(0).APName, "OrdRun")

                    Dim AnIPLNBindableName As String = Me.m_SCLLibrary.BuildBindableTypeLNName( _
                        AllIEDS(0).IEDName, AllIEDS(0).APName, "ANI")

                    Dim VILN = FindLogicalNode(IED, String.Empty, VILNBindableName)
                    ' Inputs on these three LNs are cleared so that their ExtRefs are rebuilt only
                    ' from the current signals, and an unmapped signal leaves no ExtRef behind.
                    ' ExtRefs on other LNs are kept and updated in place.
                    If VILN IsNot Nothing Then VILN.Inputs = Nothing

                    Dim OutputRelayLN = FindLogicalNode(IED, String.Empty, OutputRelayLNBindableName)
                    If OutputRelayLN IsNot Nothing Then OutputRelayLN.Inputs = Nothing

                    Dim AnalogInputLN = FindLogicalNode(IED, String.Empty, AnIPLNBindableName)
                    If AnalogInputLN IsNot Nothing Then AnalogInputLN.Inputs = Nothing

                    'Need to do some sorting to be sure that all input elements are reported in order - hence a sorted list is used below
                    Dim MappedVirtualInputs As New List(Of cSignal), _
                        MappedOutputRelaySignals As New List(Of cSignal), _
                        MappedAnalogInputSignals As New List(Of cSignal)

                    If MCL.ExternalBinding.Mapped_signals.Length > 0 Then
                        Dim InputsType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tInputs", True)
                        Dim ExtRefType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tExtRef", True)

                        '*Create cMCL from cMCLData
                        Dim myMCL As New cMCL(Nothing)

                        For Each ExtRef In MCL.ExternalBinding.Mapped_signals

                            '*Parse the srcpath
                            '* For SCL version 2, the Path data type is '(IEDName/LDS/LN/DOName.DAName[.DAName])
                            '* For SCL version 3, the Path data type is (ldInst/[prefix][lnClass][lnInst]$fc$doName$daName[$daName])
                            Dim s() As String = ExtRef.SrcPath.Split(CType("\", Char))

                            '*Last param contains the dataobjects
                            If s.Length = 4 Then
                                '*Find the logicalnode that is being bound to
                                Dim DestLN As Object = Nothing
                                DestLN = FindLogicalNode(IED, ExtRef.DestPath_LD, ExtRef.DestPath_LN)

                                '*Add the extref signal info
                                Dim NewExtRef As tExtRef = Nothing
                                If Not DestLN Is Nothing Then
                                    '*Make sure the inputs element is created
                                    If DestLN.Inputs Is Nothing Then DestLN.Inputs = Activator.CreateInstance(InputsType)

                                    '*Make sure that the ExtRef is initialized/declared
                                    If DestLN.Inputs.ExtRef Is Nothing Then
                                        '*if nothing, then declare the first element
                                        DestLN.Inputs.ExtRef = Array.CreateInstance(ExtRefType, 1)
                                        DestLN.Inputs.ExtRef(DestLN.Inputs.ExtRef.Length - 1) = Activator.CreateInstance(ExtRefType)
                                        ' The cast requires the schema's tExtRef type to be the
                                        ' tExtRef type visible in this file.
                                        NewExtRef = CType(DestLN.Inputs.ExtRef(DestLN.Inputs.ExtRef.Length - 1), tExtRef)
                                    Else
                                        '*Increase the size of the ExtRef array
                                        '*Make sure that this ExtRef does not already exist in our lnode
                                        For Each ExtRef1 In DestLN.Inputs.ExtRef
                                            ' An existing ExtRef with the same intAddr is reused
                                            ' rather than duplicated. If several match, the last
                                            ' one wins.
                                            If Object.Equals(ExtRef1.intAddr, ExtRef.DestPath_DA) Then
                                                NewExtRef = ExtRef1
                                            End If
                                        Next

                                        If IsNothing(NewExtRef) Then
                                            '*if specified extrefs does not exist, then add a new element
                                            Array.Resize(DestLN.Inputs.ExtRef, DestLN.Inputs.ExtRef.Length + 1)
                                            DestLN.Inputs.ExtRef(DestLN.Inputs.ExtRef.Length - 1) = Activator.CreateInstance(ExtRefType)
                                            NewExtRef = CType(DestLN.Inputs.ExtRef(DestLN.Inputs.ExtRef.Length - 1), tExtRef)
                                        End If
                                    End If

                                    '*Update the extref params
                                    With NewExtRef
                                        '*Added to remove daName or doName, iedName, and intAddress because these need to be the same for all inputs on all iEDs
                                        .IntAddr = ExtRef.DestPath_DA
                                        .IedName = s(0)
                                        .LdInst = s(1)
                                        Dim NewRegex As New System.Text.RegularExpressions.Regex("\w+(?=[A-Z]{4}[0-9])")
                                        Dim ClassRegex As New System.Text.RegularExpressions.Regex("[A-Z]{4}(?=[0-9])")
                                        ' The prefix is whatever precedes four capitals and a
                                        ' digit. "RemXCBR1" gives prefix "Rem", class "XCBR" and
                                        ' instance "1". "XCBR12" gives no prefix, class "XCBR" and
                                        ' instance "12".
                                        .Prefix = Iif(NewRegex.Match(s(2)).Success, NewRegex.Match(s(2)).Value, String.Empty)

                                        Dim DeterminedInstSubStr As String = s(2).Remove(0, .Prefix.Length)

                                        .LnClass = Iif(ClassRegex.Match(DeterminedInstSubStr).Success, _
                                            ClassRegex.Match(DeterminedInstSubStr).Value, String.Empty)

                                        .LnInst = DeterminedInstSubStr.Remove(0, .LnClass.Length)

                                        ' "LLN0" has only three letters before its digit, so the
                                        ' class pattern cannot match it and it is set here.
                                        If String.IsNullOrEmpty(.LnClass) AndAlso s(2).Equals("LLN0") Then
                                            .LnClass = s(2)
                                            .Prefix = String.Empty
                                            .LnInst = String.Empty
                                        End If

                                        'Check if the datatype is complex.
                                        If myMCL.Is_complex_datatype(ExtRef.DataType) Then
                                            'Then the DOName = s(3)
                                            .DoName = s(3)

                                        Else 'datatype is elementary - i.e. not complex
                                            'lets parse a bit more..
                                            'handle the case where the daName in s could contain dots..
                                            Dim DO_DA() As String = s(3).Split(CType(".", Char))

                                            'User array index zero to shift indexes by zero
                                            Dim DAcount As Integer = DO_DA.Length - 1
                                            ' With one dot, "Pos.stVal" gives doName "Pos" and
                                            ' daName "stVal". With two or more dots, the first two
                                            ' parts form the doName, so "Pos.Oper.ctlVal" gives
                                            ' "Pos.Oper" and "ctlVal". With no dot, doName and
                                            ' daName are the same part.
                                            .DoName = DO_DA(0)

                                            'DO_DA after the shift by -1 will have the DA's beginning at index zero
                                            If DAcount > 1 Then
                                                '*Multiple daName here is handled as .DA1.DA2... instead of $DA1.DA2.. 
                                                .DoName &= "." & DO_DA(1)

                                                .DaName = String.Empty
                                                For Arr_ix As Integer = 2 To DAcount
                                                    .DaName &= (IIf(String.IsNullOrEmpty(.DaName), "", ".")) & DO_DA(Arr_ix)
                                                Next
                                            Else
                                                .DaName = DO_DA(DAcount)
                                            End If
                                        End If
                                    End With 'Ref
                                End If 'DestPath_LN <> "" Then
                            End If

                            '   ExtRef.DestPath_LN is the full LD\LN path
                            If ExtRef.DestPath_LN.Equals(MCL.GetVirtualInputsLN) Then
                                'write VI info
                                MappedVirtualInputs.Add(ExtRef)

                            ElseIf ExtRef.DestPath_LN.Equals(MCL.GetUnqCtrlLN) Then
                                'write output info
                                MappedOutputRelaySignals.Add(ExtRef)

                            ElseIf ExtRef.DestPath_LN.Equals(MCL.GetAnalogInputsLN) Then
                                'write analog input info
                                MappedAnalogInputSignals.Add(ExtRef)

                            End If

                        Next

                    End If

                    ' Each list is written into the private elements of its own LN. The codes
                    ' "VIP", "OrdRun" and "AnIP" select private-element types and differ from the
                    ' keys "VI", "OrdRun" and "ANI" used above to build LN names.
                    Call PatchOtherExtBndDetails(Of SCLType)(My.Resources.STATUS_EXPORTING_VI, _
                        MappedVirtualInputs, VILNBindableName, "VIP", SCL)

                    Call PatchOtherExtBndDetails(Of SCLType)(My.Resources.STATUS_EXPORTING_UNQCTRL, _
                        MappedOutputRelaySignals, OutputRelayLNBindableName, "OrdRun", SCL)

                    Call PatchOtherExtBndDetails(Of SCLType)(My.Resources.STATUS_EXPORTING_ANI, _
                        MappedAnalogInputSignals, AnIPLNBindableName, "AnIP", SCL)

                End If ' AllIEDS.Length >= 1
            End If 'IED IsNot Nothing

        End Sub 'PatchExternalBinding

        Protected Overridable Sub PatchOtherExtBndDetails(Of SCLType)(ByVal StatusMsg As String, ByVal MappedExtBndList As List(Of cSignal), _
            ByVal MappedLNName As String, ByVal BindableType As String, ByRef SCL As Object)

            RaiseStatusMessageEvent(StatusMsg)

            If String.IsNullOrEmpty(MappedLNName) Then Exit Sub

            'Find the IEDServer
            Dim IED As Object = FindIEDServer(Of SCLType)(SCL)
            Dim MappedLN As Object = FindLogicalNode(IED, String.Empty, MappedLNName)

            If MappedLN Is Nothing OrElse MappedLN.Private Is Nothing Or String.IsNullOrEmpty(BindableType) Then
                'either the MCL has a bindable type for which status info is not modeled yet-
                'or the scl file has a LN but with missing Private[ext_ref_mapping]. Either way, we're finished here.
                Exit Sub
            End If

            Dim MappedSignalArr() As String = New String() {}
            ' The size given here is dropped when the array is replaced on the next line. Indexes
            ' 0-13 name the private elements written below, and index 14 names the element that
            ' holds the bound-name list.
            Dim ExtBndNameValue(14) As String
            Dim HighInputIndex As Int16 = -1
            Dim MappedExtBndSortedList As New SortedList(Of UInt16, cSignal)

            ExtBndNameValue = cConstants.GetExtBndPvtTypes(BindableType)

            ' On return, MappedSignalArr holds the split bound-name list, HighInputIndex holds its
            ' last position, and the sorted list maps each found position to its signal.
            Call CoupleMappedSignalsWithExtBndNameOrder(MappedLN, ExtBndNameValue(14), _
                MappedExtBndList, MappedSignalArr, HighInputIndex, MappedExtBndSortedList)


            ' The value stays -1 when the LN has no address element or that element's list is
            ' empty.
            If HighInputIndex = -1 Then Exit Sub

            'BindableType VI
            For Each InputElement In MappedLN.Private
                ' Each ExtBndNameValue index must line up with the same index of
                ' cConstants.ExtBndMatchPatterns and ExtBndResetValues, and with the formatter
                ' passed for it.
                Select Case InputElement.Type '<- these patterns are held constant for a given bindable type

                    Case ExtBndNameValue(0)
                        ' Only this first case uses the overload that patches DO references and
                        ' units, so that work is done once per element and not once for each of
                        ' the fourteen types.
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(0), cConstants.ExtBndResetValues(0), MappedExtBndSortedList, _
                            HighInputIndex, AddressOf FormatMACAddr, MappedLN, MappedSignalArr)

                    Case ExtBndNameValue(1)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(1), cConstants.ExtBndResetValues(1), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatAppID)

                    Case ExtBndNameValue(2)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(2), cConstants.ExtBndResetValues(2), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatConfRev)

                    Case ExtBndNameValue(3)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(3), cConstants.ExtBndResetValues(3), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatDataObjIdx)

                    Case ExtBndNameValue(4)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(4), cConstants.ExtBndResetValues(4), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatElmIdx)

                    Case ExtBndNameValue(5)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(5), cConstants.ExtBndResetValues(5), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatDefVal)

                    Case ExtBndNameValue(6)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(6), cConstants.ExtBndResetValues(6), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatDataType)

                    Case ExtBndNameValue(7)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(7), cConstants.ExtBndResetValues(7), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatQualObjFlag)

                    Case ExtBndNameValue(8)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(8), cConstants.ExtBndResetValues(8), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatQualObjIdx)

                    Case ExtBndNameValue(9)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(9), cConstants.ExtBndResetValues(9), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatQualElmIdx)

                    Case ExtBndNameValue(10)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(10), cConstants.ExtBndResetValues(10), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatExpr)

                    Case ExtBndNameValue(11)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(11), cConstants.ExtBndResetValues(11), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatTargetVal)

                    Case ExtBndNameValue(12)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(12), cConstants.ExtBndResetValues(12), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatQualMask)

                    Case ExtBndNameValue(13)
                        Call WriteValueOfAllBndSignals(Of SCLType)(InputElement.Text, cConstants.ExtBndMatchPatterns(13), cConstants.ExtBndResetValues(13), _
                            MappedExtBndSortedList, HighInputIndex, AddressOf FormatConfStatus)

                End Select
            Next

        End Sub

        Protected Overridable Sub WriteValueOfAllBndSignals(Of SCLType)(ByRef PvtText As String, ByVal MatchPattern As String, _
             ByVal ResetValue As String, ByVal MappedExtBndSortedList As SortedList(Of UInt16, cSignal), ByVal BndNameUppBnd As Int16, _
             ByRef FncFmtValue As DFormatValue)

            ' Each comma-separated entry lines up with the same position in the bound-name list,
            ' so a key from the sorted list addresses the matching entry in this element.
            Dim PvtTextArr() As String = PvtText.Split(CType(",", Char))

            Dim ExtBndSortedListIX As IDictionaryEnumerator = CType(MappedExtBndSortedList.GetEnumerator(), IDictionaryEnumerator)
            Dim LastResetIX As UShort = 0I, RealBndNameIX As Int16 = 0I
            Dim MappedSignal As cSignal = Nothing

            ' The sorted list yields positions in ascending order, so a single pass can reset each
            ' gap and then write the mapped entry. Example: mapped positions 2 and 5 with an upper
            ' bound of 7 reset 0-1, write 2, reset 3-4, write 5, then reset 6-7 after the loop.
            While ExtBndSortedListIX.MoveNext
                '**Key is the index to the ExtBndns string
                RealBndNameIX = CType(ExtBndSortedListIX.Key, Int16)
                MappedSignal = CType(ExtBndSortedListIX.Value, cSignal)

                '*Reset All Bnds mapped between LowBnd and RealBndName - 1
                Call Reset(Of SCLType)(PvtTextArr, LastResetIX, RealBndNameIX - 1, MatchPattern, ResetValue)
                PvtTextArr(RealBndNameIX) = Regex.Replace(PvtTextArr(RealBndNameIX), MatchPattern, FncFmtValue(MappedSignal))
                LastResetIX = RealBndNameIX + 1
            End While

            '*Reset All Bnds mapped between last RealBndname+1 and HighBound
            If LastResetIX <= BndNameUppBnd Then
                Call Reset(Of SCLType)(PvtTextArr, LastResetIX, BndNameUppBnd, MatchPattern, ResetValue)
            End If

            ' PvtText is passed ByRef, so the joined text replaces the element's Text.
            PvtText = String.Join(",", PvtTextArr)

        End Sub 'WriteValueOfAllBndSignals

        Protected Overridable Sub WriteValueOfAllBndSignals(Of SCLType)(ByRef PvtText As String, ByVal MatchPattern As String, _
             ByVal ResetValue As String, ByVal MappedExtBndSortedList As SortedList(Of UInt16, cSignal), ByVal BndNameUppBnd As Int16, _
             ByRef FncFmtValue As DFormatValue, ByVal MappedLN As Object, ByVal ExtBndNameValue() As String)

            Dim PvtTextArr() As String = PvtText.Split(CType(",", Char))

            Dim ExtBndSortedListIX As IDictionaryEnumerator = CType(MappedExtBndSortedList.GetEnumerator(), IDictionaryEnumerator)
            Dim LastResetIX As UInt16 = 0I, RealBndNameIX As Int16 = 0I
            Dim MappedSignal As cSignal = Nothing
            Dim MappedDO As SortedList(Of String, Object)

            MappedDO = FindMappedDOs(MappedLN)

            ' Same walk as the shorter overload. This one also patches the setSrcRef/setSrcCB and
            ' units values of the data object behind each position, and clears them for every
            ' reset position.
            While ExtBndSortedListIX.MoveNext
                '*Key is the index the to first uninitialized element of the ExtBndName string
                RealBndNameIX = CType(ExtBndSortedListIX.Key, Int16)
                MappedSignal = CType(ExtBndSortedListIX.Value, cSignal)

                '*Reset All Bnds mapped between LowBnd and RealBndName - 1
                Call Reset(Of SCLType)(PvtTextArr, LastResetIX, RealBndNameIX - 1, MatchPattern, ResetValue, MappedDO, ExtBndNameValue)
                PvtTextArr(RealBndNameIX) = Regex.Replace(PvtTextArr(RealBndNameIX), MatchPattern, FncFmtValue(MappedSignal))

                Dim InRefFirstValue As String = MappedSignal.DestPath_DA.Split(CType(".", Char))(0)
                ' Every run of letters becomes "InRef". For example "RemXCBR1" gives "InRef1" and
                ' "AnIn2" gives "InRef2". The indexer throws KeyNotFoundException if the LN has no
                ' DO with that key.
                Dim InRefKey As String = Regex.Replace(InRefFirstValue, "[A-Za-z]+", "InRef")
                Dim MappedDOObj As Object = MappedDO(InRefKey)
                Call PatchReferences(Of SCLType)(MappedDOObj, MappedSignal)
                ' Units are patched only when the first segment is itself a key in the list, which
                ' holds only InRef and AnIn names. An AnIn address gets its units written this
                ' way.
                If MappedDO.TryGetValue(InRefFirstValue, MappedDOObj) Then
                    Call PatchUnits(Of SCLType)(MappedDOObj, MappedSignal)
                End If
                LastResetIX = RealBndNameIX + 1
            End While

            '*Reset All Bnds mapped between last RealBndname+1 and HighBound
            If LastResetIX <= BndNameUppBnd Then
                Call Reset(Of SCLType)(PvtTextArr, LastResetIX, BndNameUppBnd, MatchPattern, ResetValue, MappedDO, ExtBndNameValue)
            End If

            PvtText = String.Join(",", PvtTextArr)

        End Sub 'WriteValueOfAllBndSignals

        ''' <summary>
        ''' A Nothing signal clears setSrcRef and setSrcCB to empty strings.
        ''' </summary>
        Protected Overridable Sub PatchReferences(Of SCLType)(ByRef MappedDO As Object, Optional ByVal MappedSignal As cSignal = Nothing)
            If MappedDO Is Nothing Then Exit Sub

            'Check if DO contains setSrc elements
            For Each Dobject In MappedDO.DAI
                'Check DAI for the setRefValue elements and populate them from the MCL file
                Select Case Dobject.name
                    Case "setSrcRef"
                        PatchValue(Of SCLType)(Dobject, If(MappedSignal IsNot Nothing, MappedSignal.DataSet, ""))

                    Case "setSrcCB"
                        PatchValue(Of SCLType)(Dobject, If(MappedSignal IsNot Nothing, MappedSignal.GoID, ""))
                End Select
            Next

        End Sub 'PatchReferences

        Protected Overridable Sub PatchUnits(Of SCLType)(ByRef MappedDO As Object, Optional ByVal MappedSignal As cSignal = Nothing)
            If MappedDO Is Nothing Then Exit Sub

            'Check if DO contains units elements
            For Each Dobject In MappedDO.SDI
                'Check SDI for the units elements and populate them from the MCL file
                If (Dobject.name = "units") Then
                    'Check DAI for the multiplier and SIUnit elements and populate them from the MCL file
                    For Each DUnits In Dobject.DAI
                        Select Case DUnits.name
                            Case "multiplier"
                                PatchValue(Of SCLType)(DUnits, If(MappedSignal IsNot Nothing, MappedSignal.Multiplier, ""))

                            Case "SIUnit"
                                PatchValue(Of SCLType)(DUnits, If(MappedSignal IsNot Nothing, MappedSignal.SIUnit, ""))
                        End Select
                    Next
                    ' Only the first SDI named units is patched.
                    Exit Sub
                End If
            Next

        End Sub 'PatchUnits

        Protected Overridable Sub PatchValue(Of SCLType)(ByRef DAI As Object, ByVal DAIValue As String)

            Dim tValType As Type

            If Not IsNothing(DAI) Then
                'Get the tVal class type dynamically
                tValType = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tVal", True)

                'If tVal is empty, then create it
                If DAI.Val Is Nothing Then

                    '*Change the size of the array
                    DAI.Val = Array.CreateInstance(tValType, 1)

                    DAI.Val(0) = Activator.CreateInstance(tValType)
                    'Update the value
                    DAI.Val(0).Value = DAIValue
                Else
                    '*Iterate through the tVal and update the value
                    For Each DAIVal In DAI.Val
                        DAIVal.Value = DAIValue
                    Next
                End If


            End If

        End Sub 'PatchValue

#End Region 'ExtBnd patching

        Protected Overrides Sub PatchDatasets(Of SCLType)(ByVal MCL As cMCLData, ByRef SCL As Object)
            'This function patches the datasets of LN0 type. The LN_inst and ld properties are used
            'to find the LN to be updated sequentially i.e the dataset of the 1st item in the MCL definitions 
            'list is updated first and so on...Datasets are created, if the LN0 type node has no existing 
            'dataset
            'All SCL datasets are going to have the naming convention "Dataset_n" where n is the dataset
            '   number. When populating the SCL, the LDName sub-directories will not be added inside the
            '   DataSet. The DataSet name will come from the GSE name found inside each LD.

            RaiseStatusMessageEvent(My.Resources.STATUS_EXPORTING_DATASETS)

            Dim AccessPoint As String = String.Empty

            'Find the IEDServer
            Dim IEDToExp As Object = FindIEDServer(Of SCLType)(SCL, AccessPoint)

            If IEDToExp IsNot Nothing Then
                'Find the LNode with bindable [LN]=LLN0
                Dim LLN0 As Object = FindLogicalNode(IEDToExp, String.Empty, "LLN0")

                'go ahead and clear the datasets in LLN0 - they are written to goose ctrl blocks in each LD
                'MODIFIED: Bugfix -- we should not assume that someone edited a icd direct rather than populate the goose publsihing tab..
                '   if there is a dataset element for the LN0, it will get removed here.
                '   This bug was sort of incompatible with the idea ""any editing on teh FCDA's goes into the goose datasets w/o restrictions.
                '
                If MCL.Dataset.Are_configurable AndAlso LLN0.Dataset IsNot Nothing Then Array.Resize(LLN0.Dataset, 0)

                ' Datasets are written only when the MCL marks them configurable and has
                ' definitions. Datasets that are not configurable are kept as they are.
                If MCL.Dataset.Are_configurable AndAlso MCL.Dataset.Definitions.Length > 0 Then

                    Dim ClonedCopyNewDataSet As New Cloner()

                    For Each DS In MCL.Dataset.Definitions
                        '**Find the LN to edit (eg. LLN0)
                        Dim ChangedLN = FindLogicalNode(IEDToExp, DS.LD_inst, DS.LN_inst)

                        If ChangedLN IsNot Nothing Then
                            'MODIFIED: moved Dataset type create into inner loop.. it was being recreated for every dataset(FCDA group)
                            Dim DataSetType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tDataSet", True)
                            Dim DAType As Type = GetType(SCLType).Assembly.GetType(GetType(SCLType).Namespace & ".tFCDA", True)
                            Dim TmpDSobject As Object = Activator.CreateInstance(DataSetType)

                            With TmpDSobject
                                .Name = DS.Name 'Dataset_1,Dataset_2.. etc..

                                Dim DataAttributeIx As Integer = 0I

                                If DS.FCDA_Elements.Length > 0 Then
                                    '*Change the size of the array
                                    .FCDA = Array.CreateInstance(DAType, DS.FCDA_Elements.Length)
                                    For Each FCDA_Element In DS.FCDA_Elements
                                        .FCDA(DataAttributeIx) = Activator.CreateInstance(DAType)

                                        'Grab each seperate item in the FCDA_Elements
                                        '  and find the corresponding LogicalNode_signal_path object stored with the IEDIdentification
                                        Dim Temp_DSI_Object() As String = FCDA_Element.Split(CType("/", Char), CType(".", Char))

                                        ' An element with fewer than three parts leaves its FCDA
                                        ' slot as a new, empty element.
                                        If Temp_DSI_Object.Length >= 3 Then
                                            '* Not using m_SCLLibrary._GetLNSignalPath instead of m_SCLLibrary.Get_LogicalNode_signal_path since Ldisst check not needed to search for nodes
                                            Dim FDCASignalPath As SCLLib.cPath = m_SCLLibrary.Get_LogicalNode_signal_path(m_ExistingIEDName, AccessPoint, [Temp_DSI_Object](0), [Temp_DSI_Object](1))

                                            If FDCASignalPath Is Nothing Then
                                                'Nothing to save for this element so skip....
                                                Continue For
                                            Else
                                                With .FCDA(DataAttributeIx)
                                                    .ldInst = FDCASignalPath.LD.Inst
                                                    .prefix = FDCASignalPath.LN.Prefix
                                                    .lnClass = FDCASignalPath.LN.lnClass
                                                    .lnInst = FDCASignalPath.LN.Inst
                                                    .fc = GetFCEnumeratedValue([Temp_DSI_Object](2))
                                                    ' FC and DOName are written onto the path object
                                                    ' because GetDODANameSplit reads them from it to set
                                                    ' doName and daName.
                                                    FDCASignalPath.FC = Temp_DSI_Object(2)

                                                    'If the dataobject exists, then get the name of the element into the doName attribute
                                                    If Temp_DSI_Object.Length >= 4 Then
                                                        'the count is based on index starting at zero...
                                                        '   for example.. a,b,c  .. there are two dots with the third item a".b.c" at index=2
                                                        For Arr_ix As Integer = 3 To Temp_DSI_Object.Length - 1
                                                            ' Parts from index 3 on are joined with dots. For
                                                            ' example "Pos" and "stVal" become "Pos.stVal".
                                                            FDCASignalPath.DOName &= (IIf(String.IsNullOrEmpty(FDCASignalPath.DOName), "", ".")) & Temp_DSI_Object(Arr_ix)
                                                        Next

                                                        'generate a dataobject and data attribute name based on FCDA_Element - 
                                                        '   by writing these name to  the logical node signal path object
                                                        Call m_SCLLibrary.GetDODANameSplit(m_ExistingIEDName, FDCASignalPath, .doName, .daName)

                                                    End If 'If Temp_DSI_Object.Length >= 4

                                                End With 'd .FCDA(DataAttributeIx) = Activator.CreateInstance(DAType)
                                            End If 'Temp_DSI_Object.Length >= 3   
                                        End If ' if FCDA_Element
                                        DataAttributeIx += 1I
                                    Next 'SCL FCDA element count in Dataset definition FCDA_Element
                                End If 'Dataset definitions FCDA_Element count
                            End With 'Temp Dataset type

                            '**Find if there are any datasets currently there
                            '..resize the dataset array by adding nothing there yet
                            If (ChangedLN.DataSet Is Nothing) Then
                                '*Change the size of the array to 1
                                ChangedLN.DataSet = Array.CreateInstance(DataSetType, 1)
                            Else
                                ' New datasets are appended after any already on the LN.
                                Array.Resize(ChangedLN.DataSet, ChangedLN.DataSet.Length + 1)
                            End If

                            'Create deep copy of of SCL to enable design by value
                            ChangedLN.DataSet(ChangedLN.DataSet.Length - 1) = ClonedCopyNewDataSet.Create_copy(TmpDSobject)

                        End If 'FindLogicalNode IsNot Nothing
                    Next 'dataset items
                End If ' If isArraygoCB
            End If 'IED IsNot Nothing

        End Sub 'PatchDatasets


#End Region

#Region "Value resetting"

        Protected Overridable Sub Reset(Of SCLType)(ByRef Value() As String, ByVal LowIdxCount As UShort, ByVal HighIdxCount As Int16, _
            ByVal RegExp As String, ByVal DefVal As String, Optional ByRef MappedDOList As SortedList(Of String, Object) = Nothing, _
            Optional ByVal ExtBndNameValue() As String = Nothing)
            ' This is negative when the first mapped position is 0 (0 - 1), and then there is
            ' nothing below it to reset.
            If HighIdxCount < 0 Then Exit Sub

            If MappedDOList Is Nothing OrElse ExtBndNameValue Is Nothing Then
                '*reset all the signals between LowIDX and HighIdx
                While LowIdxCount <= HighIdxCount
                    Value(LowIdxCount) = Regex.Replace(Value(LowIdxCount), RegExp, DefVal)
                    LowIdxCount += 1US
                End While

            Else
                '*reset all the signals and relfections between LowIDX and HighIdx
                While LowIdxCount <= HighIdxCount
                    '*Reset the ExtBnd signal position in the ExtBnd_x_Internal_Address Pvt element
                    Value(LowIdxCount) = Regex.Replace(Value(LowIdxCount), RegExp, DefVal)

                    ' Here ExtBndNameValue is the split address list, not the list of
                    ' private-element types.
                    Dim RawExtBndNameValue As String = ExtBndNameValue(LowIdxCount)

                    '*Reset the DefaultValue for the DAI
                    ' Remove DataAttributeName and extract Dataobject name from ExtBndName position (ex. RemXCBR1.Pos.Oper.cmdVal.SBOw.setTgt >> InRef1)
                    Dim InRefFirstValue As String = RawExtBndNameValue.Split(CType(".", Char))(0)
                    Dim InRefKey As String = Regex.Replace(InRefFirstValue, "[A-Za-z]+", "InRef")
                    ' Entries are trimmed because the address list keeps spaces around its commas.
                    Dim MappedDOObj As Object = MappedDOList(InRefKey.Trim())
                    ' Passing Nothing writes empty strings into setSrcRef, setSrcCB, multiplier
                    ' and SIUnit for an unmapped position.
                    Call PatchReferences(Of SCLType)(MappedDOObj, Nothing)
                    If MappedDOList.TryGetValue(InRefFirstValue.Trim(), MappedDOObj) Then
                        Call PatchUnits(Of SCLType)(MappedDOObj, Nothing)
                    End If
                    LowIdxCount += 1US
                End While

            End If

        End Sub 'Reset


#End Region

#Region "Signal processing for mapping to ExtBnd"

        Protected Overridable Function IsExtBndName(ByVal str As String) As Boolean
            ' The entry is trimmed because split entries can keep spaces around their commas.
            If str.Trim = ExtBndName Then
                Return True
            End If

            Return False
        End Function

        Protected Overridable Sub CoupleMappedSignalsWithExtBndNameOrder(ByVal MappedLN As Object, ByVal ExtBndNameType As String, _
             ByVal MappedExtBndList As List(Of cSignal), ByRef ExtBndNameValue() As String, ByRef HighInputIndex As Int16, _
             ByRef MappedExtBndSortedList As SortedList(Of UInt16, cSignal))

            If MappedLN Is Nothing Then Exit Sub

            Dim Pvt As Object
            Dim ExtBndArr() As String
            Dim SignalIndex As Int16
            Dim PvtText As String

            For Each Pvt In MappedLN.Private
                If Pvt.Type = ExtBndNameType AndAlso Pvt.Text IsNot Nothing Then
                    'Get the ExtBnd_x_Internal_Address element that contains the elements associated with the MCL file
                    ExtBndArr = New String() {","}
                    SignalIndex = -1I
                    ' Only the whole text is trimmed, so split entries can keep surrounding
                    ' spaces. IsExtBndName and Reset trim each entry before comparing it.
                    PvtText = Pvt.Text.Trim
                    ' Positions found here index the comma lists of the other elements, which are
                    ' split without dropping empties. The address list is therefore expected to
                    ' hold no empty entries.
                    ExtBndNameValue = PvtText.Split(ExtBndArr, StringSplitOptions.RemoveEmptyEntries)
                    'Find the location in the PVT that we want to write the elements to

                    '*Get the path of where we will be starting to write to
                    HighInputIndex = CType(ExtBndNameValue.Length - 1, Int16)

                    If HighInputIndex > -1 Then

                        If MappedExtBndList.Count > 0 Then
                            '*Go through each MCL element and find if PVT element exists and add to SortedList

                            MappedExtBndSortedList.Clear()

                            For Each SignalRef As cSignal In MappedExtBndList
                                ' FindIndex takes a predicate with the element as its only
                                ' argument, so the address being searched is passed through this
                                ' field to IsExtBndName.
                                ExtBndName = SignalRef.DestPath_DA
                                'Where should the search start?
                                SignalIndex = CType(Array.FindIndex(ExtBndNameValue, AddressOf IsExtBndName), Int16)
                                'Add the input information to the list
                                If Not SignalIndex = -1 Then MappedExtBndSortedList.Add(CType(SignalIndex, UInt16), SignalRef)
                            Next
                        End If

                    End If
                    ' Only the first private element of the address type is used.
                    Exit For
                End If
            Next

        End Sub

#End Region


        Protected Overrides Sub RaiseStatusMessageEvent(ByVal Msg As String)
            MyBase.RaiseStatusMessageEvent(Msg)
        End Sub

    End Class 'cSCLExport3_1

End Namespace 'SCL_DAtaModel
