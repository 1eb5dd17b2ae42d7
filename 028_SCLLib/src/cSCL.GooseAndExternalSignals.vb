' Reads GOOSE and external-signal settings from the loaded SCL document held in m_Navigator,
' building each XPath query as a string and running it through AppendNamespace with
' m_NamepaceManager. Control blocks come from GSEControl elements under the LN0 of an access point
' located by GetAPConfigPath. The publishing flag and the SNTP servers come from the Communication
' and AccessPoint sections. Bindable signals are comma-separated lists in Private elements of LN0
' and LN. The edition 2 reader matches a VIP-Name list with thirteen other VIP-* lists by
' position, so the n-th name takes the n-th value of each list. Result arrays start empty and grow
' with ReDim Preserve.
Option Explicit On

Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

Imports SCL.CommonLibrary
Imports System.Xml.XPath
Imports System.Text.RegularExpressions

Partial Public Class cSCL

#Region "GOOSE private enumerations"
    ''' <summary>
    ''' These values serve as array indices in GetGosExternalSignalsEd2. SPC (12) is the top index
    ''' of the 13 VIP-* type arrays, and SPS, DPS and SPC select the VIP-Exp, VIP-TargetVal and
    ''' VIP-QtyBit entries.
    ''' </summary>
    Private Const ENUM_GSEDATATYPE_SPS As Integer = 10
    Private Const ENUM_GSEDATATYPE_DPS As Integer = 11
    Private Const ENUM_GSEDATATYPE_SPC As Integer = 12
#End Region

#Region "Middleware"
    ''' <summary>
    ''' Check if the given GCB contains the PB (ProtocolBinding) flag
    ''' </summary>
    ''' <param name="IEDName">Name of the IED owning the GCB.</param>
    ''' <param name="APName">Name of the AccessPoint owning the GCB.</param>
    ''' <param name="GCBName">Name of the GCB.</param>
    ''' <param name="LDInst">Name of the LD hosting the LN0 which declares the GCB.</param>
    ''' <returns>true if the GCB contains the ProtocolBinding flag, false otherwise.</returns>
    Public Function CheckGoosePBFlag(ByVal IEDName As String, ByVal APName As String, ByVal GCBName As String, ByVal LDInst As String) As Boolean
        Dim _RET_VAL As Boolean

        _RET_VAL = False
        Dim _sNode As XPathNavigator
        Dim _sNodePrivate As XPathNavigator
        ' The GSE element must match the IED and access point on its ConnectedAP and the LD and
        ' block name on itself. The first such element in the Communication section is used.
        _sNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=" & Chr(34) & IEDName & Chr(34) & " and @apName=" & Chr(34) & APName & Chr(34) & "]/GSE[@ldInst=" & Chr(34) & LDInst & Chr(34) & " and @cbName=" & Chr(34) & GCBName & Chr(34) & "]"), m_NamepaceManager)
        If Not _sNode Is Nothing Then
            _sNodePrivate = _sNode.SelectSingleNode(AppendNamespace("./Private[@type=" & Chr(34) & "GOOSE-Publishing-PB" & Chr(34) & "]"), m_NamepaceManager)
            If Not _sNodePrivate Is Nothing Then
                ' The text is lowered before it is compared, so "True" and "TRUE" both count. Any
                ' other text, such as "1", gives False, and so does a missing GSE or Private
                ' element.
                If _sNodePrivate.Value.ToLower = "true" Then
                    _RET_VAL = True
                End If
            End If
        End If

        Return _RET_VAL
    End Function

    ''' <summary>
    ''' Extract SNTP Servers from current SCD file
    ''' </summary>
    ''' <returns>the list of SNTPServer element</returns>
    Public Function ExtractSNTPServers() As cSNTPServer()
        Dim _RET_VAL(-1) As cSNTPServer
        Dim _Count As System.Int32
        Dim _Index As System.Int32
        Dim _nodeiterator As XPathNodeIterator
        Dim _xNavigator As XPathNavigator

        ' Only access points whose clock attribute is exactly "true" are taken as SNTP servers.
        _nodeiterator = m_Navigator.Select(AppendNamespace("./SCL/IED/AccessPoint[@clock=" & Chr(34) & "true" & Chr(34) & "]"), Me.m_NamepaceManager)
        _Count = _nodeiterator.Count
        ' If no access point matches, the count is 0 and ReDim(-1) leaves an empty array, so the
        ' caller gets zero elements rather than Nothing.
        ReDim _RET_VAL(_Count - 1)

        _Index = 0
        For Each _xNavigator In _nodeiterator
            _RET_VAL(_Index) = New cSNTPServer()
            With _RET_VAL(_Index)
                Dim _IEDName As XPathNavigator
                Dim _ethConfiguration As cEthConfiguration

                .APName = _xNavigator.GetAttribute("name", "")
                ' The parent of an AccessPoint is its IED. If there is no parent, IEDName keeps
                ' the value given by the cSNTPServer constructor.
                _IEDName = _xNavigator.SelectSingleNode("..", m_NamepaceManager)
                If Not _IEDName Is Nothing Then
                    .IEDName = _IEDName.GetAttribute("name", "")
                End If

                ' IEDName must be set before this call, because the address lookup is keyed on
                ' both the IED name and the access point name.
                _ethConfiguration = ExtractAddressConfiguration(.IEDName, .APName)

                .Connected = _ethConfiguration.Connected
                .IPAddress = _ethConfiguration.IPAddress
                .SubNetworkName = _ethConfiguration.SubNetWorkName
            End With
            _Index += 1
        Next

        Return _RET_VAL
    End Function

    ''' <summary>
    ''' Extract GSE control block from current SCD file
    ''' </summary>
    ''' <returns>the list of GsseControl element</returns>
    Public Function ExtractGooseControlBlocks(ByVal IEDName As String, ByVal APName As String) As cGooseControlBlock()
        Dim _RET_VAL(-1) As cGooseControlBlock
        Dim _Count As System.Int32
        Dim _Index As System.Int32
        Dim _nodeiterator As XPathNodeIterator
        Dim _xNavigator As XPathNavigator
        Dim _IEC_edition As IEC_Edition

        ' Only GSEControl elements under LN0 are selected, across every LDevice of the server in
        ' this access point, in document order.
        _nodeiterator = m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN0" & "/" & "GSEControl"), m_NamepaceManager)
        _Count = _nodeiterator.Count
        ReDim _RET_VAL(_Count - 1)

        _Index = 0
        ' The edition is read once, before the loop. It decides whether the edition 2 fields below
        ' are filled in.
        _IEC_edition = Get_IEC_Edition()
        For Each _xNavigator In _nodeiterator
            _RET_VAL(_Index) = New cGooseControlBlock()
            With _RET_VAL(_Index)
                .Name = _xNavigator.GetAttribute("name", "")
                .Desc = _xNavigator.GetAttribute("desc", "")
                .DataSet = _xNavigator.GetAttribute("datSet", "")
                .ConfRev = _xNavigator.GetAttribute("confRev", "")
                .Type = _xNavigator.GetAttribute("type", "")
                ' GoID takes the appID attribute of the GSEControl, not a separate attribute.
                .GoID = _xNavigator.GetAttribute("appID", "")

                ' For edition 1 files, OriName, OriGoID, fixedOffs and IEDName are never set and
                ' keep the values from the constructor.
                If _IEC_edition <> IEC_Edition.Edition_1 Then
                    Dim _Navigator As XPathNavigator

                    _Navigator = _xNavigator.SelectSingleNode(AppendNamespace("./Private[@type=" & Chr(34) & "oriName" & Chr(34) & "]"), m_NamepaceManager)
                    If Not _Navigator Is Nothing Then
                        .OriName = _Navigator.Value
                    End If

                    _Navigator = _xNavigator.SelectSingleNode(AppendNamespace("./Private[@type=" & Chr(34) & "oriGoID" & Chr(34) & "]"), m_NamepaceManager)
                    If Not _Navigator Is Nothing Then
                        .OriGoID = _Navigator.Value
                    End If

                    .fixedOffs = _xNavigator.GetAttribute("fixedOffs", "")

                    Dim _GoCBIEDName As XPathNavigator

                    ' Only the first IEDName child is read, even if the control block lists
                    ' several subscribers.
                    _GoCBIEDName = _xNavigator.SelectSingleNode(AppendNamespace("./IEDName"), m_NamepaceManager)
                    If Not _GoCBIEDName Is Nothing Then
                        .IEDName = New cIEDName()

                        ' IIf evaluates both branches, so GetAttribute runs twice. An empty or
                        ' missing attribute is stored as Nothing rather than as an empty string.
                        .IEDName.ApRef = CStr(IIf(System.String.IsNullOrEmpty(_GoCBIEDName.GetAttribute("apRef", "")), Nothing, _GoCBIEDName.GetAttribute("apRef", "")))
                        .IEDName.LdInst = CStr(IIf(System.String.IsNullOrEmpty(_GoCBIEDName.GetAttribute("ldInst", "")), Nothing, _GoCBIEDName.GetAttribute("ldInst", "")))
                        .IEDName.LnClass = CStr(IIf(System.String.IsNullOrEmpty(_GoCBIEDName.GetAttribute("lnClass", "")), Nothing, _GoCBIEDName.GetAttribute("lnClass", "")))
                        .IEDName.LnInst = CStr(IIf(System.String.IsNullOrEmpty(_GoCBIEDName.GetAttribute("lnInst", "")), Nothing, _GoCBIEDName.GetAttribute("lnInst", "")))
                        .IEDName.Prefix = CStr(IIf(System.String.IsNullOrEmpty(_GoCBIEDName.GetAttribute("prefix", "")), Nothing, _GoCBIEDName.GetAttribute("prefix", "")))

                        .IEDName.Value = _GoCBIEDName.Value
                    End If
                End If

                Dim _Navigator2 As XPathNavigator
                Dim _Navigator3 As XPathNavigator
                ' The parent of a GSEControl is its LN0, so the logical node name is taken from
                ' there.
                _Navigator2 = _xNavigator.SelectSingleNode("..", m_NamepaceManager)
                .LNName.Prefix = _Navigator2.GetAttribute("prefix", "")
                .LNName.lnClass = _Navigator2.GetAttribute("lnClass", "")
                .LNName.Inst = _Navigator2.GetAttribute("inst", "")
                ' A LN0 that has no lnClass attribute is reported as "LLN0".
                If System.String.IsNullOrEmpty(.LNName.lnClass) Then
                    .LNName.lnClass = "LLN0"
                End If
                ' The grandparent is the LDevice, and its inst attribute becomes the LD name.
                _Navigator3 = _xNavigator.SelectSingleNode("../..", m_NamepaceManager)
                .LDName.Inst = _Navigator3.GetAttribute("inst", "")

                ' A confRev that is absent or not numeric is left as it is. A block with
                ' confRev 1 and no data set is reported with ConfRev "0".
                Dim _confRevValue As Double
                ' Example: confRev "1" with datSet "" becomes "0". confRev "1.0" also parses as 1
                ' and is changed. confRev "2", or confRev "1" with a data set, is kept.
                If Double.TryParse(.ConfRev, _confRevValue) AndAlso _confRevValue = 1 AndAlso String.IsNullOrEmpty(.DataSet) Then
                    .ConfRev = CStr(0)
                End If
            End With
            _Index += 1
        Next

        Return _RET_VAL
    End Function
    Public Function Get_GooseControlBlock_support(ByVal IEDName As String, ByVal APName As String) As Boolean
        Dim _RET_VAL(-1) As cGooseControlBlock
        Dim _Temp As Boolean

        ' Returns True as soon as at least one GSEControl exists under any LN0 of the access
        ' point. The same path is used by ExtractGooseControlBlocks.
        _Temp = CBool(IIf(m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN0" & "/" & "GSEControl"), m_NamepaceManager).Count > 0, True, False))

        Return _Temp
    End Function

    ''' <summary>
    ''' Extract GSE control block from current SCD file
    ''' </summary>
    ''' <param name="IEDName">Name of the IED</param>
    ''' <param name="APName">Name of the AccessPoint</param>
    ''' <returns>the list of GsseControl element</returns>
    Public Function ExtractGooseControlBlocksByDataSetName(ByVal IEDName As String, ByVal APName As String, ByVal DataSetName As String) As cGooseControlBlock()
        Dim _RET_VAL(-1) As cGooseControlBlock
        Dim _Count As System.Int32
        Dim _Index As System.Int32
        Dim _nodeiterator As XPathNodeIterator
        Dim _xNavigator As XPathNavigator

        ' The datSet filter is added to the XPath itself, so only blocks whose datSet attribute
        ' equals DataSetName exactly are returned. Edition 2 fields are not read in this method.
        _nodeiterator = m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN0" & "/" & "GSEControl" & "[@" & "datSet" & "=" & Chr(34) & DataSetName & Chr(34) & "]"), m_NamepaceManager)
        _Count = _nodeiterator.Count
        ReDim _RET_VAL(_Count - 1)

        _Index = 0
        For Each _xNavigator In _nodeiterator
            _RET_VAL(_Index) = New cGooseControlBlock()
            With _RET_VAL(_Index)
                .Name = _xNavigator.GetAttribute("name", "")
                .Desc = _xNavigator.GetAttribute("desc", "")
                .DataSet = _xNavigator.GetAttribute("datSet", "")
                .ConfRev = _xNavigator.GetAttribute("confRev", "")
                .Type = _xNavigator.GetAttribute("type", "")
                .GoID = _xNavigator.GetAttribute("appID", "")

                Dim _Navigator2 As XPathNavigator
                Dim _Navigator3 As XPathNavigator
                _Navigator2 = _xNavigator.SelectSingleNode("..", m_NamepaceManager)
                .LNName.Prefix = _Navigator2.GetAttribute("prefix", "")
                .LNName.lnClass = _Navigator2.GetAttribute("lnClass", "")
                .LNName.Inst = _Navigator2.GetAttribute("inst", "")
                If System.String.IsNullOrEmpty(.LNName.lnClass) Then
                    .LNName.lnClass = "LLN0"
                End If
                _Navigator3 = _xNavigator.SelectSingleNode("../..", m_NamepaceManager)
                .LDName.Inst = _Navigator3.GetAttribute("inst", "")

                ' The same confRev rule applies here: a non-numeric value is left as it is, and
                ' 1 with no data set becomes "0".
                Dim _confRevValue As Double
                ' Each returned block has datSet equal to DataSetName. Because of that, a
                ' non-empty DataSetName means this rule can never change ConfRev.
                If Double.TryParse(.ConfRev, _confRevValue) AndAlso _confRevValue = 1 AndAlso String.IsNullOrEmpty(.DataSet) Then
                    .ConfRev = CStr(0)
                End If
            End With
            _Index += 1
        Next

        Return _RET_VAL
    End Function

    ''' <summary>
    ''' retuns all data which can be bound to a GOOSE 
    ''' </summary>
    ''' <param name="IEDName">name of the current IED</param>
    ''' <returns>a table of cExternalBoundSignal</returns>
    Public Function IEDSupportedExternalSignals(ByVal IEDName As String, ByVal APName As String) As cExternalBoundSignal()
        ' This array starts empty and is enlarged once for each Private node, by the number of
        ' names found in that node.
        Dim _RET_VAL(-1) As cExternalBoundSignal
        Dim _index As Integer
        Dim _signalNodes As XPathNodeIterator
        Dim _signalNode As XPathNavigator

        _index = 0
        ' The union selects the bindable-signals Private elements under both LN0 and LN, in
        ' document order. _index therefore runs across every node of every logical node.
        _signalNodes = m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN0" & "/Private[@type=" & Chr(34) & "FennoZa-BindableSignals" & Chr(34) & "]" & " | " &
                                                          GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN" & "/Private[@type=" & Chr(34) & "FennoZa-BindableSignals" & Chr(34) & "]"), m_NamepaceManager)
        For Each _signalNode In _signalNodes

            ' "VI" is the binding type used when the logical node has no Private element of the
            ' bindable type.
            Dim _bind_type As String = "VI"

            Dim _current_LN As XPathNavigator
            Dim _current_LN_prefix As String
            Dim _current_LN_lnClass As String
            Dim _current_LN_inst As String
            Dim _current_LD_inst As String
            Dim _mem As XPathNavigator

            _current_LN = _signalNode.SelectSingleNode("..", m_NamepaceManager)
            _current_LN_prefix = _current_LN.GetAttribute("prefix", "")
            _current_LN_lnClass = _current_LN.GetAttribute("lnClass", "")
            _current_LN_inst = _current_LN.GetAttribute("inst", "")
            ' The LLN0 default applies only when the parent is really an LN0. A plain LN keeps its
            ' lnClass even when it is empty.
            If _current_LN.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(_current_LN_lnClass) Then
                _current_LN_lnClass = "LLN0"
            End If
            ' The Private element's grandparent is the LDevice, whose inst attribute identifies
            ' the LD.
            _current_LD_inst = _signalNode.SelectSingleNode("../..", m_NamepaceManager).GetAttribute("inst", "")

            _mem = _current_LN.SelectSingleNode(AppendNamespace("./Private[@type=" & Chr(34) & FENNOZA_BINDABLE_TYPE_NAME & Chr(34) & "]"), m_NamepaceManager)
            If _mem IsNot Nothing Then
                _bind_type = _mem.Value
            End If

            Dim _matches As MatchCollection
            ' Everything except letters, digits, dots and commas is removed, then each token
            ' followed by a comma or the end of the text is taken. " Ind1.stVal, Ind2.stVal"
            ' becomes "Ind1.stVal,Ind2.stVal", which yields two names, with or without a
            ' trailing comma.
            _matches = Regex.Matches(Regex.Replace(_signalNode.Value, "[^A-Za-z0-9.,]", ""), "[A-Za-z0-9.]+(?=,|$)")

            ' The array grows by the number of matches. With zero matches, the ReDim keeps the
            ' same size and the inner loop does nothing.
            ReDim Preserve _RET_VAL(_RET_VAL.GetLength(0) + _matches.Count - 1)

            For Each _match As Match In _matches
                _RET_VAL(_index) = New cExternalBoundSignal()
                _RET_VAL(_index).Binding_type = _bind_type
                _RET_VAL(_index).LDName.Inst = _current_LD_inst
                _RET_VAL(_index).LNName.Prefix = _current_LN_prefix
                _RET_VAL(_index).LNName.lnClass = _current_LN_lnClass
                _RET_VAL(_index).LNName.Inst = _current_LN_inst

                ' The full token, such as "Ind1.stVal", becomes both the internal address and the
                ' DOName. The functional constraint is then looked up from it.
                _RET_VAL(_index).ExtRef.InternalAddress = _match.Value
                Dim path As cPath
                path = New cPath
                path.LD = _RET_VAL(_index).LDName
                path.LN = _RET_VAL(_index).LNName
                path.DOName = _match.Value
                _RET_VAL(_index).ExtRef.InternalAddress_FC = GetDataElementFC(IEDName, path)

                _index += 1
            Next
        Next

        Return _RET_VAL
    End Function

    ''' <summary>
    ''' return all (values) from the FennoZa - Private type array
    ''' </summary>
    ''' <param name="Enumerator">Node Iterator</param>
    ''' <param name="Pattern">pattern to extract every value</param>
    ''' <param name="xPattern">pattern to clear extracted values</param>
    ''' <param name="TypeName">name of the private type.</param>
    ''' <returns>A match collection</returns>
    ''' <remarks>This function cannot be used for prioprietary type string (because the comma can be the item separator) ex: IEC-VIP-Name</remarks>
    Private Function ExtractValuesFromPrivateArrayType(ByRef Enumerator As IEnumerator, ByVal Pattern As String, ByVal xPattern As String, ByVal TypeName As String, ByVal minCount As Integer) As MatchCollection
        ' The caller must already have called MoveNext on Enumerator, because only Current is read
        ' here.
        Dim _ret_val As MatchCollection
        Dim _current_Navigator As XPathNavigator

        _current_Navigator = CType(Enumerator.Current, XPathNavigator)
        ' xPattern first strips unwanted characters, then Pattern takes each value. For example,
        ' "3FFF, 1A2B," becomes "3FFF,1A2B," and gives two matches. Values need a following comma
        ' for the patterns used by GetGosExternalSignalsEd2.
        _ret_val = Regex.Matches(Regex.Replace(_current_Navigator.Value, xPattern, ""), Pattern)
        ' minCount is the number of names in the matching VIP-Name list. With fewer values, an
        ' exception is raised whose resource text has %s1 replaced by the count found and %s2 by
        ' the type name.
        If _ret_val.Count < minCount Then
            Throw New Exception(My.Resources.ERROR_INVALID_PRIVATE_TYPE.Replace("%s1", CStr(_ret_val.Count)).Replace("%s2", TypeName))
        End If
        Return _ret_val
    End Function

    ''' <summary>
    ''' Return the specified FennoZa - Private type node
    ''' </summary>
    ''' <param name="IEDName">Name of the current IED</param>
    ''' <param name="APName">Name of the current AP</param>
    ''' <param name="PTypeName">Name of the requested private type</param>
    ''' <returns>The private type node iterator corresponding to PTypeName</returns>
    Private Function GetExtSigPTypeNode(ByVal IEDName As String, ByVal APName As String, ByVal PTypeName As String) As XPathNodeIterator
        Dim _BasePath As String = CStr(GetAPConfigPath(IEDName, APName))
        ' These Static format strings are built only once. The %s placeholder is replaced by the
        ' type name on each call.
        Static _Format1 As String = "/Server/LDevice/LN0" & "/Private[@type=" & Chr(34) & "%s" & Chr(34) & "]" & " | "
        Static _Format2 As String = "/Server/LDevice/LN" & "/Private[@type=" & Chr(34) & "%s" & Chr(34) & "]"
        ' Example: PTypeName "VIP-AppID" selects Private[@type="VIP-AppID"] under every LN0 and
        ' every LN of the access point. Together they form one union in document order.
        Return m_Navigator.Select(AppendNamespace(_BasePath & _Format1.Replace("%s", PTypeName) & _BasePath & _Format2.Replace("%s", PTypeName)), m_NamepaceManager)
    End Function

    Private Sub SetExtSigInRefValuesEd2(ByVal Ind As String, ByRef LN As XPathNavigator, ByRef ExtRef As cExternalReference)
        Dim _InRef As String
        Dim _strings(2) As String
        Dim _final_string As String
        Dim _doi As XPathNavigator
        Dim _dai As XPathNavigator
        Dim _dai2 As XPathNavigator
        Dim _format1 As String

        ' Only the part before the first dot is used. The size declared above is replaced by the
        ' array that Split returns.
        _strings = Ind.Split("."c)
        ' Every "Ind" in the name is replaced, so "Ind3.stVal" gives "InRef3". Names without "Ind"
        ' are searched under their own name.
        _InRef = _strings(0).Replace("Ind", "InRef")

        _format1 = "./DOI[@name=" & Chr(34) & "%s" & Chr(34) & "]"

        _final_string = _format1.Replace("%s", _InRef)
        _doi = LN.SelectSingleNode(AppendNamespace(_final_string), m_NamepaceManager)
        If _doi IsNot Nothing Then
            ' setSrcRef and setSrcCB of the matching InRef DOI fill DsRef and GooseID. When a DAI
            ' is missing, that field keeps its existing value.
            _dai = _doi.SelectSingleNode(AppendNamespace("./DAI[@name=" & Chr(34) & "setSrcRef" & Chr(34) & "]/Val"), m_NamepaceManager)
            If _dai IsNot Nothing Then
                ExtRef.DsRef = _dai.Value
            End If
            _dai2 = _doi.SelectSingleNode(AppendNamespace("./DAI[@name=" & Chr(34) & "setSrcCB" & Chr(34) & "]/Val"), m_NamepaceManager)
            If _dai2 IsNot Nothing Then
                ExtRef.GooseID = _dai2.Value
            End If
        End If
    End Sub

    Private Sub GetExtSigDAValuesEd2(ByVal BndName As String, ByRef LN As XPathNavigator, ByRef ExtRef As cExternalReference)
        Dim _val(-1) As String
        Dim _strings() As String
        Dim _Iknd As String
        Dim _units As XPathNavigator
        Dim _doi As XPathNavigator
        Dim _dai As XPathNavigator
        Dim _dai2 As XPathNavigator

        _strings = BndName.Split("."c)

        _Iknd = _strings(0)

        Dim _Iknd2 As String
        ' Each run of letters becomes "InRef", so "AnIn2" gives "InRef2". Digits and other
        ' characters are kept in place.
        _Iknd2 = Regex.Replace(_Iknd, "[A-Za-z]+", "InRef")

        _doi = LN.SelectSingleNode(AppendNamespace("./DOI[@name=" & Chr(34) & _Iknd2 & Chr(34) & "]"), m_NamepaceManager)
        If _doi IsNot Nothing Then
            _dai = _doi.SelectSingleNode(AppendNamespace("./DAI[@name=" & Chr(34) & "setSrcRef" & Chr(34) & "]/Val"), m_NamepaceManager)
            If _dai IsNot Nothing Then
                ExtRef.DsRef = _dai.Value
            End If
            _dai2 = _doi.SelectSingleNode(AppendNamespace("./DAI[@name=" & Chr(34) & "setSrcCB" & Chr(34) & "]/Val"), m_NamepaceManager)
            If _dai2 IsNot Nothing Then
                ExtRef.GooseID = _dai2.Value
            End If
        End If

        ' Units are read from the original data object, not from the InRef one. Multiplier and
        ' SIUnit come from its units SDI.
        _units = LN.SelectSingleNode(AppendNamespace("./DOI[@name=" & Chr(34) & _Iknd & Chr(34) & "]/SDI[@name=" & Chr(34) & "units" & Chr(34) & "]"), m_NamepaceManager)
        If _units IsNot Nothing Then
            Dim _mult As XPathNavigator
            Dim _unit As XPathNavigator

            _mult = _units.SelectSingleNode(AppendNamespace("./DAI[@name=" & Chr(34) & "multiplier" & Chr(34) & "]" & "/Val"), m_NamepaceManager)
            If _mult IsNot Nothing Then
                ExtRef.Multiplier = _mult.Value
            End If
            _unit = _units.SelectSingleNode(AppendNamespace("./DAI[@name=" & Chr(34) & "SIUnit" & Chr(34) & "]" & "/Val"), m_NamepaceManager)
            If _unit IsNot Nothing Then
                ExtRef.SIUnit = _unit.Value
            End If
        End If
    End Sub

    Public Function GetGosExternalSignalsEd2(ByVal IEDName As String, ByVal APName As String) As cExternalBoundSignal()
        Dim _RET_VAL(-1) As cExternalBoundSignal
        Dim _index As Integer
        Dim _sgindex As Integer
        Dim _nbItem As UInt32
        Dim _signalNodes() As XPathNodeIterator
        Dim _enumerators() As System.Collections.IEnumerator
        ' Each name here is the Private type of one list that runs parallel to the VIP-Name list.
        ' Its position in this array is the index used for _collection below.
        Dim _fc() As String = {"VIP-MAC", "VIP-AppID", "VIP-ConfRev", "VIP-DataIdx", "VIP-ElmntIdx",
                                   "VIP-DefVal", "VIP-DataTyp", "VIP-QtyIdxEnabled", "VIP-QtyIdx",
                                   "VIP-QElmntIdx", "VIP-Exp", "VIP-TargetVal", "VIP-QtyBit"}
        ' Each extraction pattern needs a comma after the value, so a list must end with a
        ' trailing comma. For example, "1,2" yields only "1".
        Dim _regex() As String = {"[A-Fa-f0-9-]+(?=,)", "[A-Fa-f0-9]+(?=,)", "[0-9]+(?=,)", "[0-9]+(?=,)", "[0-9]+(?=,)", "[0-9]+(?=,)",
                                      "[0-9]+(?=,)", "[0-9]+(?=,)", "[0-9]+(?=,)", "[0-9]+(?=,)", "[0-9]+(?=,)",
                                      "[0-9]+(?=,)", "[0-1]+(?=,)"}
        ' This clearing pattern goes with the extraction pattern at the same index. It removes
        ' everything except the allowed characters and commas.
        Dim _regex_clear() As String = {"[^A-Fa-f0-9-,]", "[^A-Fa-f0-9,]", "[^0-9,]", "[^0-9,]", "[^0-9,]", "[^0-9,]",
                                          "[^0-9,]", "[^0-9,]", "[^0-9,]", "[^0-9,]", "[^0-9,]",
                                          "[^0-9,]", "[^0-1,]"}
        Dim _int As Integer

        _index = 0
        ' With _nbItem at 12, the arrays below have indices 0 to 12, one for each of the 13 VIP-*
        ' types.
        _nbItem = ENUM_GSEDATATYPE_SPC
        ReDim _signalNodes(CInt(_nbItem))
        ReDim _enumerators(CInt(_nbItem))

        Dim _sgnodes As XPathNodeIterator
        _sgnodes = GetExtSigPTypeNode(IEDName, APName, "VIP-Name")
        ' Without any VIP-Name node, no other list is queried and an empty array is returned.
        If _sgnodes.Count > 0 Then
            For _int = CType(0, Integer) To ENUM_GSEDATATYPE_SPC
                ' One iterator is created for each VIP-* type across the whole access point. Each
                ' VIP-Name node later advances every iterator by one step, so the k-th VIP-Name
                ' node pairs with the k-th node of each type in document order.
                _signalNodes(_int) = GetExtSigPTypeNode(IEDName, APName, _fc(_int))
                _enumerators(_int) = _signalNodes(_int).GetEnumerator()
            Next
            For Each _sgNode As XPathNavigator In _sgnodes

                Dim _bind_type As String = "VI"

                Dim _current_LN As XPathNavigator
                Dim _current_LN_prefix As String
                Dim _current_LN_lnClass As String
                Dim _current_LN_inst As String
                Dim _current_LD_inst As String
                Dim _mem As XPathNavigator

                ' _sgindex restarts at 0 for each VIP-Name node, because it indexes the value
                ' lists of that node. _index keeps counting across all nodes.
                _sgindex = 0
                _current_LN = _sgNode.SelectSingleNode("..", m_NamepaceManager)
                _current_LN_prefix = _current_LN.GetAttribute("prefix", "")
                _current_LN_lnClass = _current_LN.GetAttribute("lnClass", "")
                _current_LN_inst = _current_LN.GetAttribute("inst", "")

                If _current_LN.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(_current_LN_lnClass) Then _current_LN_lnClass = "LLN0"

                _current_LD_inst = CStr(_sgNode.SelectSingleNode("../..", m_NamepaceManager).GetAttribute("inst", ""))

                _mem = _current_LN.SelectSingleNode(AppendNamespace("./Private[@type=" & Chr(34) & FENNOZA_BINDABLE_TYPE_NAME & Chr(34) & "]"), m_NamepaceManager)
                If _mem IsNot Nothing Then
                    _bind_type = _mem.Value
                End If

                Dim _matches As MatchCollection
                ' Unlike IEDSupportedExternalSignals, only names followed by a comma are taken
                ' here. "Ind1.stVal,Ind2.stVal" yields just "Ind1.stVal", while
                ' "Ind1.stVal,Ind2.stVal," yields both.
                _matches = Regex.Matches(Regex.Replace(_sgNode.Value, "[^A-Za-z0-9.,]", ""), "[A-Za-z0-9.]+(?=,)")

                Dim _nb_element As Integer
                _nb_element = _matches.Count

                ' This array is recreated for each VIP-Name node. An entry stays Nothing when its
                ' iterator has no further node.
                Dim _collection(CInt(_nbItem)) As MatchCollection

                For _int2 As Integer = CType(0, Integer) To ENUM_GSEDATATYPE_SPC
                    ' Each value list must hold at least as many values as there are names, or
                    ' ExtractValuesFromPrivateArrayType throws an exception.
                    If _enumerators(_int2).MoveNext() Then
                        _collection(_int2) = ExtractValuesFromPrivateArrayType(_enumerators(_int2), _regex(_int2), _regex_clear(_int2), _fc(_int2), _nb_element)
                    End If
                Next

                ReDim Preserve _RET_VAL(_RET_VAL.GetLength(0) + _nb_element - 1)

                For Each _match As Match In _matches
                    _RET_VAL(_index) = New cExternalBoundSignal()
                    _RET_VAL(_index).Binding_type = _bind_type
                    _RET_VAL(_index).LDName.Inst = _current_LD_inst
                    _RET_VAL(_index).LNName.Prefix = _current_LN_prefix
                    _RET_VAL(_index).LNName.lnClass = _current_LN_lnClass
                    _RET_VAL(_index).LNName.Inst = _current_LN_inst

                    ' The stored address passes through Get_InternalAddress_WithBackSlash. The raw
                    ' name is still used for the InRef lookup and for the FC path.
                    _RET_VAL(_index).ExtRef.InternalAddress = Get_InternalAddress_WithBackSlash(_match.Value)

                    SetExtSigInRefValuesEd2(_match.Value, _current_LN, _RET_VAL(_index).ExtRef)

                    Dim path As cPath
                    path = New cPath
                    path.LD = _RET_VAL(_index).LDName
                    path.LN = _RET_VAL(_index).LNName
                    path.DOName = _match.Value
                    _RET_VAL(_index).ExtRef.InternalAddress_FC = GetDataElementFC(IEDName, path)

                    Dim _match_MACAddress As Match = _collection(0)(_sgindex)
                    _RET_VAL(_index).ExtRef.MACAddress = _match_MACAddress.Value

                    Dim _match_AppID As Match = _collection(1)(_sgindex)
                    ' AppID is read as hexadecimal, so "3FFF" becomes 16383.
                    _RET_VAL(_index).ExtRef.AppID = Convert.ToUInt32(_match_AppID.Value, &H10)

                    Dim _match_ConfRev As Match = _collection(2)(_sgindex)
                    _RET_VAL(_index).ExtRef.ConfRev = Convert.ToUInt32(_match_ConfRev.Value)

                    Dim _match_DataObjectIndex As Match = _collection(3)(_sgindex)

                    _RET_VAL(_index).ExtRef.DataObjectIndex = Convert.ToUInt32(_match_DataObjectIndex.Value)

                    ' Index 4 (VIP-ElmntIdx) and index 9 (VIP-QElmntIdx) are optional lists. When
                    ' they are absent, those fields are left unset.
                    If _collection(4) IsNot Nothing Then
                        Dim _match_DataAttributeIndex As Match = _collection(4)(_sgindex)
                        _RET_VAL(_index).ExtRef.DataAttributeIndex = Convert.ToUInt32(_match_DataAttributeIndex.Value)
                    End If

                    Dim _match_DefaultValue As Match = _collection(5)(_sgindex)
                    _RET_VAL(_index).ExtRef.DefaultValue = CType(Convert.ToUInt32(_match_DefaultValue.Value), enumDefaultValue)

                    Dim _match_DataType As Match = _collection(6)(_sgindex)
                    _RET_VAL(_index).ExtRef.DataType = GetEnumGSEBaseTypeValue(Convert.ToUInt32(_match_DataType.Value))

                    Dim _match_QualObjectFlag As Match = _collection(7)(_sgindex)
                    ' Any non-zero VIP-QtyIdxEnabled value sets the flag.
                    _RET_VAL(_index).ExtRef.QualObjectFlag = Not (Convert.ToUInt32(_match_QualObjectFlag.Value) = 0)

                    Dim _match_QualObjectIndex As Match = _collection(8)(_sgindex)
                    _RET_VAL(_index).ExtRef.QualObjectIndex = Convert.ToUInt32(_match_QualObjectIndex.Value)

                    ' When the flag is off, the quality index is forced to 0 even if the list gave
                    ' some other number.
                    If _RET_VAL(_index).ExtRef.QualObjectFlag = False Then
                        _RET_VAL(_index).ExtRef.QualObjectIndex = 0
                    End If

                    If _collection(9) IsNot Nothing Then
                        Dim _match_QualAttributeIndex As Match = _collection(9)(_sgindex)
                        _RET_VAL(_index).ExtRef.QualAttributeIndex = Convert.ToUInt32(_match_QualAttributeIndex.Value)
                    End If

                    Dim _match_Expression As Match = _collection(ENUM_GSEDATATYPE_SPS)(_sgindex)
                    _RET_VAL(_index).ExtRef.Expression = CType(Convert.ToUInt32(_match_Expression.Value), enumExpression)

                    Dim _match_TargetValue As Match = _collection(ENUM_GSEDATATYPE_DPS)(_sgindex)
                    ' The target value is read as an unsigned value and then stored as an Integer.
                    _RET_VAL(_index).ExtRef.TargetValue = CInt(Convert.ToUInt32(_match_TargetValue.Value))

                    Dim _match_TargetValueMask As Match = _collection(ENUM_GSEDATATYPE_SPC)(_sgindex)
                    ' VIP-QtyBit is read as binary and shifted left by three. For example, "101"
                    ' is 5, which becomes 40.
                    _RET_VAL(_index).ExtRef.Quality_mask = Convert.ToUInt32(_match_TargetValueMask.Value, 2) << 3

                    _index += 1
                    _sgindex += 1
                Next
            Next
        End If

        Return _RET_VAL
    End Function

    ''' <summary>
    ''' Return the LN name to which the BindableType is assigned
    ''' </summary>
    ''' <param name="IEDName">Current IED name</param>
    ''' <param name="APName">Current AP name</param>
    ''' <param name="BindableType">The requested bindable type name</param>
    ''' <returns>The LN name containing the BindableTypeName</returns>
    ''' <remarks>If the BindableType does not exist the function returns the default bindable type LN name</remarks>
    Public Function BuildBindableTypeLNName(ByVal IEDName As String, ByVal APName As String, ByVal BindableType As String) As String
        Dim _sgnodes As XPathNodeIterator
        Dim _bindableTypeName As String
        Dim _sgNode As XPathNavigator

        _sgnodes = GetExtSigPTypeNode(IEDName, APName, FENNOZA_BINDABLE_TYPE_NAME)
        ' The default name is computed first and is returned unchanged if no bindable type Private
        ' element matches exactly.
        _bindableTypeName = GetDefaultBindableTypeLNName(BindableType)
        If _sgnodes.Count > 0 Then
            For Each _sgNode In _sgnodes
                ' The comparison is exact and case-sensitive. When several logical nodes match,
                ' the last one in document order wins.
                If _sgNode.Value = BindableType Then
                    If _sgNode.MoveToParent Then
                        ' The name is built from prefix, lnClass and inst with no separator. For
                        ' example, "" + "GGIO" + "1" gives "GGIO1".
                        _bindableTypeName = _sgNode.GetAttribute("prefix", String.Empty) & _sgNode.GetAttribute("lnClass", String.Empty) & _sgNode.GetAttribute("inst", String.Empty)
                    End If
                End If
            Next
        End If
        Return _bindableTypeName
    End Function

    ''' <summary>
    ''' Return the LN name splitted (prefix,lnClass,inst)
    ''' </summary>
    ''' <param name="IEDName">Current IED name</param>
    ''' <param name="APName">Current AP name</param>
    ''' <param name="BindableType">The requested bindable type name</param>
    ''' <returns>The LN name splitted containing the BindableTypeName</returns>
    ''' <remarks>If the BindableType does not exist the function returns the default bindable type LN name</remarks>
    Public Function GetSplitBindableTypeLNName(ByVal IEDName As String, ByVal APName As String, ByVal BindableType As String) As String()
        Dim _sgnodes As XPathNodeIterator
        Dim _bindableTypeName As String()
        Dim _sgNode As XPathNavigator

        ' Slots 0 to 2 receive prefix, lnClass and inst. Unlike BuildBindableTypeLNName there is
        ' no default, so they stay Nothing when nothing matches.
        _bindableTypeName = New String(3) {}
        _sgnodes = GetExtSigPTypeNode(IEDName, APName, FENNOZA_BINDABLE_TYPE_NAME)
        If _sgnodes.Count > 0 Then
            For Each _sgNode In _sgnodes
                ' As in BuildBindableTypeLNName, each exact match overwrites the slots, so the
                ' last matching logical node is returned.
                If _sgNode.Value = BindableType Then
                    If _sgNode.MoveToParent Then
                        _bindableTypeName(0) = _sgNode.GetAttribute("prefix", String.Empty)
                        _bindableTypeName(1) = _sgNode.GetAttribute("lnClass", String.Empty)
                        _bindableTypeName(2) = _sgNode.GetAttribute("inst", String.Empty)
                    End If
                End If
            Next
        End If
        Return _bindableTypeName
    End Function
#End Region

End Class
