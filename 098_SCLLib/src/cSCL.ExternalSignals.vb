' Reads GOOSE external-signal bindings for one IED access point from the loaded SCL document,
' navigated through m_Navigator and m_NamepaceManager, and turns them into cExternalBoundSignal
' arrays. A capability check picks by edition which private types count as a binding marker. Three
' readers handle the "VIP-", "OrdRun-" and "AnIP-" private families: the k-th "-Name" private
' lists comma-terminated signal names, and the k-th private of each sibling type holds that LN's
' per-signal values in the same order. The OrdRun and AnIP readers append to a caller-supplied
' array, so they can be chained after the VIP reader. A separate reader maps the standard
' Inputs/ExtRef elements.
Option Strict Off
Option Explicit On
Imports System.Xml.XPath
Imports System.Text.RegularExpressions

Partial Public Class cSCL


#Region "GOOSE PART"

#Region "DISPATCH"

    'Return External signal binding support according to IED edition
    Public Function Get_ExternalSignal_binding_support(ByVal IEDName As String, ByVal APName As String) As Boolean

        Dim listPrivateNodes As XPathNodeIterator
        Dim bindingSupport As Boolean = False

        ' Edition 1 files mark binding with a single "FennoZa-BindableSignals" private type. Later
        ' editions are checked for "VIP-Name" and then "OrdRun-Name", and "AnIP-Name" alone does
        ' not count.
        If (Me.Get_IEC_Edition = IEC_Edition.Edition_1) Then
            ' One XPath union covers private elements placed directly on LN0 and on any LN of
            ' every LDevice under the named access point, so a single marker anywhere in the
            ' server is enough.
            listPrivateNodes = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/LDevice/LN0/Private[@type=""FennoZa-BindableSignals""] | ./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/LDevice/LN/Private[@type=""FennoZa-BindableSignals""]"),
                m_NamepaceManager)
            If listPrivateNodes.Count > 0 Then
                bindingSupport = True
            End If
        Else
            ' GetExtSigPTypeNode builds the same LN0/LN union, with the private type name
            ' substituted in.
            listPrivateNodes = Me.GetExtSigPTypeNode(IEDName, APName, "VIP-Name")
            If listPrivateNodes.Count > 0 Then
                bindingSupport = True
            Else
                listPrivateNodes = Me.GetExtSigPTypeNode(IEDName, APName, "OrdRun-Name")
                If listPrivateNodes.Count > 0 Then
                    bindingSupport = True
                End If
            End If
        End If
        ' Stays False when no marker node is found, including when the IED or access point name
        ' matches nothing.
        Return bindingSupport
    End Function


    'Retrieves all private elements DO inside the structure
    'xx="VIP-Name"
    'xx= VIP-
    Private Function GetExtSigPTypeNode(ByVal IEDName As String, ByVal APName As String, ByVal PTypeName As String) As XPathNodeIterator

        ' The IED/access-point prefix is written in front of both halves of the union, because
        ' each branch of an XPath union needs a full path of its own.
        Dim xpath01 As String = "./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]"
        ' Static, so the two templates are built once and shared by all calls; Replace returns a
        ' new string and never changes the template itself.
        Static xpath02 As String = "/Server/LDevice/LN0/Private[@type=""%s""] | "
        Static xpath03 As String = "/Server/LDevice/LN/Private[@type=""%s""]"

        ' For PTypeName "VIP-MAC" this selects ".../LN0/Private[@type="VIP-MAC"] |
        ' .../LN/Private[@type="VIP-MAC"]" under the access point; the node-set comes back in
        ' document order, which the readers below depend on for pairing.
        Return m_Navigator.Select(AppendNamespace(xpath01 & xpath02.Replace("%s", PTypeName) & xpath01 & xpath03.Replace("%s", PTypeName)), m_NamepaceManager)

    End Function

    'Set Threshold (InRef) to ExtRef for SVIP Edition 2
    Private Sub SetExtSigInRefValuesEd2(ByVal Ind As String, ByRef LN As Xml.XPath.XPathNavigator, ByRef ExtRef As cExternalReference)
        Dim ExtRefValues() As String = New String(2) {}
        Dim xpath As String
        Dim DOI As Xml.XPath.XPathNavigator
        Dim DAI As Xml.XPath.XPathNavigator
        ' With no dot in Ind the first token equals Ind and becomes "InRef" (for example "Ind3"
        ' gives "InRef"); with a dot, as in "Ind3.stVal", the token "Ind3" does not contain all of
        ' Ind, so the DOI name used is "Ind3".
        Dim ExtRefDA As String = Ind.Split(".")(0).Replace(Ind, "InRef")

        'Retrieve DOI name="InRef"
        xpath = "./DOI[@name=""%s""]"
        ' The search only looks at DOI children of this LN, not of other LNs in the LDevice.
        DOI = LN.SelectSingleNode(AppendNamespace(xpath.Replace("%s", ExtRefDA)), m_NamepaceManager)

        ' Early exits leave DsRef and GooseID with whatever values they held before the call.
        If DOI Is Nothing Then
            Return
        End If

        'Retrieve DAI name="setSrcRef" (DO/SDI/DA)
        DAI = DOI.SelectSingleNode(AppendNamespace("./DAI[@name=""setSrcRef""]"), m_NamepaceManager)

        If DAI Is Nothing Then
            Return
        End If

        ' The setSrcRef value is copied as text, with no parsing.
        ExtRef.DsRef = DAI.Value

        'Retrieve DAI name="setSrcCB"
        DAI = DOI.SelectSingleNode(AppendNamespace("./DAI[@name=""setSrcCB""]"), m_NamepaceManager)

        ' setSrcCB is read only after setSrcRef was found, so a DOI holding only setSrcCB sets
        ' nothing.
        If DAI Is Nothing Then Exit Sub

        ExtRef.GooseID = DAI.Value


    End Sub

    Private Sub GetExtSigDAValuesEd2(ByVal BndName As String, ByRef LN As Xml.XPath.XPathNavigator, ByRef ExtRef As cExternalReference)
        Dim ExtRefValues() As String = New String(-1) {}
        ' Only the first dot-separated token is used below; a name with no dot is taken whole.
        Dim tmp() As String = BndName.Split(".")
        Dim Name As String = tmp(0) ' BndName "CURR_T.MAG" => DO="CURR_T"
        ' Every run of letters is replaced with "InRef" and digits and other characters are kept,
        ' so "AnIn3" becomes "InRef3".
        Dim Ref As String = Regex.Replace(Name, "[A-Za-z]+", "InRef")
        Dim DOI As Xml.XPath.XPathNavigator
        Dim DAI As Xml.XPath.XPathNavigator
        Dim SDI As Xml.XPath.XPathNavigator = Nothing
        Dim valueDAI As Xml.XPath.XPathNavigator = Nothing

        'Threshold retrieval
        DOI = LN.SelectSingleNode(AppendNamespace("./DOI[@name=""" & Ref & """]"), m_NamepaceManager)
        ' Unlike SetExtSigInRefValuesEd2, setSrcRef and setSrcCB are checked separately here, so
        ' either one can be set without the other.
        If DOI IsNot Nothing Then
            DAI = DOI.SelectSingleNode(AppendNamespace("./DAI[@name=""setSrcRef""]"), m_NamepaceManager)
            If DAI IsNot Nothing Then ExtRef.DsRef = DAI.Value
            DAI = DOI.SelectSingleNode(AppendNamespace("./DAI[@name=""setSrcCB""]"), m_NamepaceManager)
            If DAI IsNot Nothing Then ExtRef.GooseID = DAI.Value
        End If

        'Transducer retrieval
        SDI = LN.SelectSingleNode(AppendNamespace("./DOI[@name=""" & Name & """]/SDI[@name=""units""]"), m_NamepaceManager)

        ' The units SDI is looked up under the DOI named by the first token, not under the InRef
        ' DOI; without it, multiplier and SIUnit stay as they were.
        If SDI Is Nothing Then
            Return
        End If

        ' multiplier and SIUnit are both assigned from the DAI text as read, with no conversion in
        ' this method.
        valueDAI = SDI.SelectSingleNode(AppendNamespace("./DAI[@name=""multiplier""]"), m_NamepaceManager)
        If valueDAI IsNot Nothing Then ExtRef.Multiplier = valueDAI.Value

        valueDAI = SDI.SelectSingleNode(AppendNamespace("./DAI[@name=""SIUnit""]"), m_NamepaceManager)
        If valueDAI IsNot Nothing Then ExtRef.SIUnit = valueDAI.Value

    End Sub
    ''' <returns>Array of External signal in IED name and AP name</returns>
    Public Function GetGosExternalSignalsEd2(ByVal IEDName As String, ByVal APName As String) As cExternalBoundSignal()

        ' The value is the highest index, not the count, so every array sized with it holds 13
        ' slots (0 to 12), one for each name in privateTypesNames.
        Const NB_PRIVATE_TYPES As UInt32 = 12

        'Array of external signals
        Dim extSigns() As cExternalBoundSignal = New cExternalBoundSignal() {}
        ' Runs across every LN node, so signals from all LNs are packed into one array in document
        ' order.
        Dim extSignsIdx As Integer = 0

        'Private nodes
        Dim listPrivateNodes As XPathNodeIterator
        Dim listIterator(NB_PRIVATE_TYPES) As XPathNodeIterator
        Dim listEnum(NB_PRIVATE_TYPES) As IEnumerator

        'Private nodes
        Dim listPrivateValuesNodes() As XPathNodeIterator
        Dim listPrivateValuesEnum() As IEnumerator

        ' Position in this list is the slot number used below: 0 is MAC, 1 AppID, and so on up to
        ' 12 for QtyBit. The two pattern arrays must keep the same order.
        Dim privateTypesNames() As String = {"VIP-MAC",
                                             "VIP-AppID",
                                             "VIP-ConfRev",
                                             "VIP-DataIdx",
                                             "VIP-ElmntIdx",
                                             "VIP-DefVal",
                                             "VIP-DataTyp",
                                             "VIP-QtyIdxEnabled",
                                             "VIP-QtyIdx",
                                             "VIP-QElmntIdx",
                                             "VIP-Exp",
                                             "VIP-TargetVal",
                                             "VIP-QtyBit"}

        ' Each pattern takes a run of allowed characters that is directly followed by a comma; MAC
        ' accepts hex digits and dashes, AppID hex digits, QtyBit only 0 and 1, and the rest
        ' decimal digits.
        Dim matchPrivateValuesPatt() As String = {"[A-Fa-f0-9-]+(?=,)",
                                                  "[A-Fa-f0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-1]+(?=,)"}

        ' Strip patterns name the characters to drop for each slot; commas are always kept because
        ' the match patterns need them as terminators.
        Dim replacePrivateValuesPatt() As String = {"[^A-Fa-f0-9-,]",
                                                  "[^A-Fa-f0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-1,]"}

        ' Each "VIP-Name" private found here drives one pass of the outer loop.
        listPrivateNodes = Me.GetExtSigPTypeNode(IEDName, APName, "VIP-Name")

        ' With no "VIP-Name" private, an empty array is returned and none of the value types are
        ' queried.
        If (listPrivateNodes.Count > 0) Then
            For idxPType As Integer = 0 To NB_PRIVATE_TYPES
                ' One iterator per value type is opened once, before the loop, and then advanced
                ' in step with the Name nodes.
                listIterator(idxPType) = Me.GetExtSigPTypeNode(IEDName, APName, privateTypesNames(idxPType))
                listEnum(idxPType) = listIterator(idxPType).GetEnumerator
            Next

            ' Pairing is by rank: the n-th Name node uses the n-th private of each value type in
            ' document order, whichever LN that private sits in.
            For Each PTypeNode As XPathNavigator In listPrivateNodes

                Dim bindingType As String = BINDING_TYPE_DEFAULT
                ' Resets for each Name node, because each value list indexes only the signals of
                ' its own LN.
                Dim idxExtSign As Integer = 0
                ' The parent of the private element is the LN or LN0 node that owns it.
                Dim LN As Xml.XPath.XPathNavigator = PTypeNode.SelectSingleNode("..", m_NamepaceManager)
                Dim LNPrefix As String = LN.GetAttribute("prefix", "")
                Dim LNClass As String = LN.GetAttribute("lnClass", "")
                Dim LNInst As String = LN.GetAttribute("inst", "")
                ' An LN0 with no lnClass attribute is given "LLN0", so the class is never empty
                ' for LN0.
                If LN.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(LNClass) Then
                    'For Edition 2003 "LLN0" is not defined, this node is directly the LN0 node 
                    'and it's lnClass equal "LLN0"
                    LNClass = "LLN0"
                End If

                ' Two levels up from the private is the LDevice, whose inst attribute becomes the
                ' LD instance.
                Dim LDInst As String = PTypeNode.SelectSingleNode("../..", m_NamepaceManager).GetAttribute("inst", "")

                'Retrieve binding type value in element private type="FennoZa-BindableType"
                'contained in LN node
                Dim nodePrivateBind As Xml.XPath.XPathNavigator
                ' A "FennoZa-BindableType" private on the LN overrides BINDING_TYPE_DEFAULT for
                ' every signal of that LN. bindingType is reset for each node, so one LN's value
                ' does not carry over to the next.
                nodePrivateBind = LN.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-BindableType""]"), m_NamepaceManager)
                If nodePrivateBind IsNot Nothing Then
                    bindingType = nodePrivateBind.Value
                End If

                ' Characters other than letters, digits, dots and commas are removed, then each
                ' name followed by a comma is taken: "Ind1.stVal, Ind2.stVal," gives two names,
                ' and in "Ind1,Ind2" only "Ind1" is counted.
                Dim listExtSignNames As MatchCollection = System.Text.RegularExpressions.Regex.Matches(System.Text.RegularExpressions.Regex.Replace(PTypeNode.Value, "[^A-Za-z0-9.,]", ""), "[A-Za-z0-9.]+(?=,)")
                Dim nbExtSign As Int32 = listExtSignNames.Count

                ' A slot stays Nothing when its type has no private left for this Name node.
                Dim fixedArraysMatchValues(NB_PRIVATE_TYPES) As MatchCollection

                For idxPType As Integer = 0 To NB_PRIVATE_TYPES
                    ' MoveNext advances that type's iterator by one for each Name node, which
                    ' keeps the rank pairing aligned; nbExtSign is handed over with the patterns
                    ' and type name.
                    If (listEnum(idxPType).MoveNext) Then
                        fixedArraysMatchValues(idxPType) = Me.ExtractValuesFromPrivateArrayType(listEnum(idxPType), matchPrivateValuesPatt(idxPType), replacePrivateValuesPatt(idxPType), privateTypesNames(idxPType), nbExtSign)
                    End If
                Next

                'Reallocate external signals array
                Array.Resize(extSigns, extSigns.GetLength(0) + nbExtSign)

                'External signals data processing
                For Each ExtSignNameMatch As Match In listExtSignNames

                    'initialize new external signal
                    extSigns(extSignsIdx) = New cExternalBoundSignal
                    extSigns(extSignsIdx).Binding_type = bindingType
                    'define LD-Inst
                    extSigns(extSignsIdx).LDName.Inst = LDInst
                    ' define LN-Prefix, LN-Class, LN-Inst 
                    extSigns(extSignsIdx).LNName.Prefix = LNPrefix
                    extSigns(extSignsIdx).LNName.lnClass = LNClass
                    extSigns(extSignsIdx).LNName.Inst = LNInst

                    '' define  DataObject, DataAttribute
                    extSigns(extSignsIdx).ExtRef.InternalAddress = Get_InternalAddress_WithBackSlash(ExtSignNameMatch.Value)
                    'Set Threshold to ExtRef (updates InternalAddress)
                    Me.SetExtSigInRefValuesEd2(ExtSignNameMatch.Value, LN, extSigns(extSignsIdx).ExtRef)
                    ' The FC is looked up with a path built from the LD and LN names just set and
                    ' the full signal name as DOName.
                    extSigns(extSignsIdx).ExtRef.InternalAddress_FC = Me.GetDataElementFC(IEDName, New cPath With {.LD = extSigns(extSignsIdx).LDName, .LN = extSigns(extSignsIdx).LNName, .DOName = ExtSignNameMatch.Value})

                    Dim matchPrivValues As System.Text.RegularExpressions.Match

                    ' The idxExtSign-th match of each slot belongs to the idxExtSign-th name, so
                    ' each value list must hold at least as many entries as there are names.
                    matchPrivValues = fixedArraysMatchValues(0)(idxExtSign)

                    extSigns(extSignsIdx).ExtRef.MACAddress = matchPrivValues.Value ' Value

                    Dim matchAppIDValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(1)(idxExtSign)
                    ' The AppID text is parsed as hexadecimal: "1A2F" gives 6703.
                    extSigns(extSignsIdx).ExtRef.AppID = Convert.ToUInt32(matchAppIDValues.Value, 16) 'Value

                    Dim matchConfRevValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(2)(idxExtSign)
                    extSigns(extSignsIdx).ExtRef.ConfRev = Convert.ToUInt32(matchConfRevValues.Value) ' Value

                    Dim matchDataIdxValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(3)(idxExtSign)
                    extSigns(extSignsIdx).ExtRef.DataObjectIndex = Convert.ToUInt32(matchDataIdxValues.Value) 'Value

                    ' Slot 4 (ElmntIdx) may be absent, so it is checked for Nothing; when it is,
                    ' DataAttributeIndex keeps its default.
                    If fixedArraysMatchValues(4) IsNot Nothing Then
                        Dim matchDataAttrIdxValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(4)(idxExtSign)
                        extSigns(extSignsIdx).ExtRef.DataAttributeIndex = Convert.ToUInt32(matchDataAttrIdxValues.Value) 'Value
                    End If

                    Dim matchDefValueValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(5)(idxExtSign)
                    ' The decimal number is cast directly to the enum, so the stored text must be
                    ' one of the enum's numeric values.
                    extSigns(extSignsIdx).ExtRef.DefaultValue = CType(Convert.ToUInt32(matchDefValueValues.Value), enumDefaultValue) 'Value

                    Dim matchDataTypeValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(6)(idxExtSign)
                    extSigns(extSignsIdx).ExtRef.DataType = CType(Convert.ToUInt32(matchDataTypeValues.Value), enumGSEBaseType) 'Value

                    Dim matchQtyIdxEnabledValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(7)(idxExtSign)
                    ' Any non-zero value enables the quality object, and "0" disables it.
                    extSigns(extSignsIdx).ExtRef.QualObjectFlag = (Convert.ToUInt32(matchQtyIdxEnabledValues.Value) <> 0) 'Value
                    Dim matchQtyIdxValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(8)(idxExtSign)
                    extSigns(extSignsIdx).ExtRef.QualObjectIndex = Convert.ToUInt32(matchQtyIdxValues.Value) ' Value
                    If extSigns(extSignsIdx).ExtRef.QualObjectFlag = False Then
                        ' idf probe quality flag not checked => default Index value = 0
                        extSigns(extSignsIdx).ExtRef.QualObjectIndex = 0
                    End If
                    ' QElmntIdx present only if ReadVIP Plugin  version >=1.4
                    If (fixedArraysMatchValues(9) IsNot Nothing) Then
                        ' Slot 9 is optional like slot 4; QualAttributeIndex is only set when that
                        ' private is present.
                        Dim matchQAtrIdxValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(9)(idxExtSign)
                        extSigns(extSignsIdx).ExtRef.QualAttributeIndex = Convert.ToUInt32(matchQAtrIdxValues.Value) ' Value
                    End If

                    Dim matchEXPValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(10)(idxExtSign)
                    extSigns(extSignsIdx).ExtRef.Expression = CType(Convert.ToUInt32(matchEXPValues.Value), enumExpression) ' Value

                    Dim matchTargetValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(11)(idxExtSign)
                    extSigns(extSignsIdx).ExtRef.TargetValue = Convert.ToUInt32(matchTargetValues.Value) 'Value

                    Dim maxQtyBitValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(12)(idxExtSign)
                    ' QtyBit is read as a binary string and shifted left three bits: "101" is 5,
                    ' and 5 << 3 gives 40.
                    extSigns(extSignsIdx).ExtRef.Quality_mask = (Convert.ToUInt32(maxQtyBitValues.Value, 2) << 3) 'Value

                    ' extSignsIdx moves through the whole result array, while idxExtSign moves
                    ' through this LN's value lists.
                    extSignsIdx += 1
                    idxExtSign += 1


                Next
            Next
        End If
        ' The array holds every signal from every "VIP-Name" private, in document order.
        Return extSigns
    End Function

    ''' <summary>
    ''' Exactly four tokens give "a\b\c.d", with the first two separators turned into backslashes.
    ''' </summary>
    Private Function Get_InternalAddress_WithBackSlash(ExtRefValue As String) As String
        Dim toks() As String = ExtRefValue.Split(".")
        ' Tokens after the fourth are dropped, so "A.B.C.D.E" gives "A\B\C.D". Three tokens or fewer
        ' come back unchanged.
        If toks.Length > 3 Then
            Return toks(0) & "\" & toks(1) & "\" & toks(2) & "." & toks(3)
        Else
            Return ExtRefValue
        End If
    End Function

    ''' <summary>
    ''' Works like the VIP reader for the six "OrdRun-" types, but appends to Result instead of
    ''' building a new array; Result is replaced through ByRef and also returned.
    ''' </summary>
    Public Function GetOrdRunExternalSignalsEd2(ByVal IEDName As String, ByVal APName As String, ByRef Result() As cExternalBoundSignal)

        ' Starts writing after the existing entries, so signals from an earlier reader are kept.
        Dim extSignsIdx As Integer = Result.Length
        ' Highest index, so arrays hold six slots, 0 to 5, matching the six names.
        Dim NB_PRIVATE_TYPES As UInt16 = 5
        'Private nodes
        Dim listPrivateNodes As XPathNodeIterator
        Dim listIterator(NB_PRIVATE_TYPES) As XPathNodeIterator
        Dim listEnum(NB_PRIVATE_TYPES) As IEnumerator

        'Private nodes
        Dim listPrivateValuesNodes() As XPathNodeIterator
        Dim listPrivateValuesEnum() As IEnumerator

        ' Slot order: 0 MAC, 1 AppID, 2 ConfRev, 3 DataIdx, 4 ElmntIdx, 5 DefVal, matching the
        ' pattern arrays below.
        Dim privateTypesNames() As String = {"OrdRun-MAC",
                                             "OrdRun-AppID",
                                             "OrdRun-ConfRev",
                                             "OrdRun-DataIdx",
                                             "OrdRun-ElmntIdx",
                                             "OrdRun-DefVal"}

        Dim matchPrivateValuesPatt() As String = {"[A-Fa-f0-9-]+(?=,)",
                                                  "[A-Fa-f0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)"}

        Dim replacePrivateValuesPatt() As String = {"[^A-Fa-f0-9-,]",
                                                  "[^A-Fa-f0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]"}

        ' Each "OrdRun-Name" private drives one pass of the outer loop.
        listPrivateNodes = Me.GetExtSigPTypeNode(IEDName, APName, "OrdRun-Name")

        ' With no "OrdRun-Name" private, Result is returned unchanged.
        If (listPrivateNodes.Count > 0) Then
            For idxPType As Integer = 0 To NB_PRIVATE_TYPES
                listIterator(idxPType) = Me.GetExtSigPTypeNode(IEDName, APName, privateTypesNames(idxPType))
                listEnum(idxPType) = listIterator(idxPType).GetEnumerator
            Next

            ' Each value type is paired with the Name nodes by rank in document order, as in the
            ' VIP reader.
            For Each PTypeNode As XPathNavigator In listPrivateNodes

                Dim bindingType As String = BINDING_TYPE_DEFAULT
                Dim LN As Xml.XPath.XPathNavigator = PTypeNode.SelectSingleNode("..", m_NamepaceManager)
                Dim LNPrefix As String = LN.GetAttribute("prefix", "")
                Dim LNClass As String = LN.GetAttribute("lnClass", "")
                Dim LNInst As String = LN.GetAttribute("inst", "")
                If LN.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(LNClass) Then
                    'For Edition 2003 "LLN0" is not defined, this node is directly the LN0 node 
                    'and it's lnClass equal "LLN0"
                    LNClass = "LLN0"
                End If


                Dim LDInst As String = PTypeNode.SelectSingleNode("../..", m_NamepaceManager).GetAttribute("inst", "")

                'Retrieve binding type value in element private type="FennoZa-BindableType"
                'contained in LN node
                Dim nodePrivateBind As Xml.XPath.XPathNavigator
                nodePrivateBind = LN.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-BindableType""]"), m_NamepaceManager)
                If nodePrivateBind IsNot Nothing Then
                    bindingType = nodePrivateBind.Value
                End If
                ' Same name parsing as the VIP reader: only names followed by a comma are counted.
                Dim listExtSignNames As MatchCollection = System.Text.RegularExpressions.Regex.Matches(System.Text.RegularExpressions.Regex.Replace(PTypeNode.Value, "[^A-Za-z0-9.,]", ""), "[A-Za-z0-9.]+(?=,)")
                Dim nbExtSign As Int32 = listExtSignNames.Count

                Dim fixedArraysMatchValues(NB_PRIVATE_TYPES) As MatchCollection

                ' Slots whose type has run out of privates stay Nothing for this Name node.
                For idxPType As Integer = 0 To NB_PRIVATE_TYPES
                    If (listEnum(idxPType).MoveNext) Then
                        fixedArraysMatchValues(idxPType) = Me.ExtractValuesFromPrivateArrayType(listEnum(idxPType), matchPrivateValuesPatt(idxPType), replacePrivateValuesPatt(idxPType), privateTypesNames(idxPType), nbExtSign)
                    End If
                Next

                'Reallocate external signals array
                Array.Resize(Result, Result.GetLength(0) + nbExtSign)

                'External signals data processing
                Dim idxExt As Integer = 0
                ' idxExt restarts at 0 for each LN because each value list covers only that LN's
                ' names.
                For Each ExtSignNameMatch As Match In listExtSignNames

                    'initialize new external signal
                    Result(extSignsIdx) = New cExternalBoundSignal
                    Result(extSignsIdx).Binding_type = bindingType
                    'define LD-Inst
                    Result(extSignsIdx).LDName.Inst = LDInst
                    ' define LN-Prefix, LN-Class, LN-Inst 
                    Result(extSignsIdx).LNName.Prefix = LNPrefix
                    Result(extSignsIdx).LNName.lnClass = LNClass
                    Result(extSignsIdx).LNName.Inst = LNInst


                    ' set InternalAddress
                    Result(extSignsIdx).ExtRef.InternalAddress = Get_InternalAddress_WithBackSlash(ExtSignNameMatch.Value)
                    'Set Threshold to ExtRef (updates InternalAddress)
                    Me.SetExtSigInRefValuesEd2(ExtSignNameMatch.Value, LN, Result(extSignsIdx).ExtRef)
                    ' The FC path uses the full signal name, dots included, as DOName.
                    Result(extSignsIdx).ExtRef.InternalAddress_FC = Me.GetDataElementFC(IEDName, New cPath With {.LD = Result(extSignsIdx).LDName, .LN = Result(extSignsIdx).LNName, .DOName = ExtSignNameMatch.Value})

                    Dim macAddrValue As Match
                    '' define  DataObject, DataAttribute

                    macAddrValue = fixedArraysMatchValues(0)(idxExt)
                    ' The MAC text is kept as a string, digits and dashes as matched.
                    Result(extSignsIdx).ExtRef.MACAddress = macAddrValue.Value

                    Dim matchAppIDValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(1)(idxExt)
                    Result(extSignsIdx).ExtRef.AppID = Convert.ToUInt32(matchAppIDValues.Value, 16) 'Value

                    Dim matchConfRevValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(2)(idxExt)
                    Result(extSignsIdx).ExtRef.ConfRev = Convert.ToUInt32(matchConfRevValues.Value) ' Value

                    Dim matchDataIdxValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(3)(idxExt)
                    Result(extSignsIdx).ExtRef.DataObjectIndex = Convert.ToUInt32(matchDataIdxValues.Value) 'Value

                    ' Only slot 4 is guarded for Nothing; the other slots are indexed directly.
                    If fixedArraysMatchValues(4) IsNot Nothing Then
                        ' for Version <1.4 OrdRun-ELmntIdx does not exist
                        Dim matchDataAttrIdxValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(4)(idxExt)
                        Result(extSignsIdx).ExtRef.DataAttributeIndex = Convert.ToUInt32(matchDataAttrIdxValues.Value) 'Value
                    End If

                    Dim matchDefValueValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(5)(idxExt)
                    ' Same direct numeric cast to enumDefaultValue as in the VIP reader.
                    Result(extSignsIdx).ExtRef.DefaultValue = CType(Convert.ToUInt32(matchDefValueValues.Value), enumDefaultValue) 'Value

                    ' extSignsIdx continues past all earlier entries, while idxExt stays local to
                    ' this LN.
                    extSignsIdx += 1
                    idxExt += 1


                Next
            Next
        End If
        ' Returns the same array that was written back through Result.
        Return Result

    End Function

    ''' <summary>
    ''' Works like the OrdRun reader for the five "AnIP-" types, appending to Result, but keeps the
    ''' signal name without backslash conversion and reads InRef and units data through
    ''' GetExtSigDAValuesEd2.
    ''' </summary>
    Public Function GetAnaIpExternalSignalsEd2(ByVal IEDName As String, ByVal APName As String, ByRef Result() As cExternalBoundSignal)

        ' Appends after any entries already in Result.
        Dim extSignsIdx As Integer = Result.Length
        ' Highest index, so arrays hold five slots: MAC, AppID, ConfRev, DataIdx, ElmntIdx.
        Dim NB_PRIVATE_TYPES As UInt16 = 4
        'Private nodes
        Dim listPrivateNodes As XPathNodeIterator
        Dim listIterator(NB_PRIVATE_TYPES) As XPathNodeIterator
        Dim listEnum(NB_PRIVATE_TYPES) As IEnumerator

        'Private nodes
        Dim listPrivateValuesNodes() As XPathNodeIterator
        Dim listPrivateValuesEnum() As IEnumerator

        Dim privateTypesNames() As String = {"AnIP-MAC",
                                             "AnIP-AppID",
                                             "AnIP-ConfRev",
                                             "AnIP-DataIdx",
                                             "AnIP-ElmntIdx"}

        Dim matchPrivateValuesPatt() As String = {"[A-Fa-f0-9-]+(?=,)",
                                                  "[A-Fa-f0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)",
                                                  "[0-9]+(?=,)"}

        Dim replacePrivateValuesPatt() As String = {"[^A-Fa-f0-9-,]",
                                                  "[^A-Fa-f0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]",
                                                  "[^0-9,]"}

        ' Each "AnIP-Name" private drives one pass of the outer loop.
        listPrivateNodes = Me.GetExtSigPTypeNode(IEDName, APName, "AnIP-Name")

        If (listPrivateNodes.Count > 0) Then
            For idxPType As Integer = 0 To NB_PRIVATE_TYPES
                listIterator(idxPType) = Me.GetExtSigPTypeNode(IEDName, APName, privateTypesNames(idxPType))
                listEnum(idxPType) = listIterator(idxPType).GetEnumerator
            Next

            For Each PTypeNode As XPathNavigator In listPrivateNodes

                Dim bindingType As String = BINDING_TYPE_DEFAULT
                Dim LN As Xml.XPath.XPathNavigator = PTypeNode.SelectSingleNode("..", m_NamepaceManager)
                Dim LNPrefix As String = LN.GetAttribute("prefix", "")
                Dim LNClass As String = LN.GetAttribute("lnClass", "")
                Dim LNInst As String = LN.GetAttribute("inst", "")
                If LN.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(LNClass) Then
                    'For Edition 2003 "LLN0" is not defined, this node is directly the LN0 node 
                    'and it's lnClass equal "LLN0"
                    LNClass = "LLN0"
                End If


                Dim LDInst As String = PTypeNode.SelectSingleNode("../..", m_NamepaceManager).GetAttribute("inst", "")

                'Retrieve binding type value in element private type="FennoZa-BindableType"
                'contained in LN node
                Dim nodePrivateBind As Xml.XPath.XPathNavigator
                nodePrivateBind = LN.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-BindableType""]"), m_NamepaceManager)
                If nodePrivateBind IsNot Nothing Then
                    bindingType = nodePrivateBind.Value
                End If
                ' Same comma-terminated name parsing as the other readers.
                Dim listExtSignNames As MatchCollection = System.Text.RegularExpressions.Regex.Matches(System.Text.RegularExpressions.Regex.Replace(PTypeNode.Value, "[^A-Za-z0-9.,]", ""), "[A-Za-z0-9.]+(?=,)")
                Dim nbExtSign As Int32 = listExtSignNames.Count

                Dim fixedArraysMatchValues(NB_PRIVATE_TYPES) As MatchCollection

                For idxPType As Integer = 0 To NB_PRIVATE_TYPES
                    If (listEnum(idxPType).MoveNext) Then
                        fixedArraysMatchValues(idxPType) = Me.ExtractValuesFromPrivateArrayType(listEnum(idxPType), matchPrivateValuesPatt(idxPType), replacePrivateValuesPatt(idxPType), privateTypesNames(idxPType), nbExtSign)
                    End If
                Next

                'Reallocate external signals array
                Array.Resize(Result, Result.GetLength(0) + nbExtSign)

                'External signals data processing
                Dim idxExt As Integer = 0
                For Each ExtSignNameMatch As Match In listExtSignNames

                    'initialize new external signal
                    Result(extSignsIdx) = New cExternalBoundSignal
                    Result(extSignsIdx).Binding_type = bindingType
                    'define LD-Inst
                    Result(extSignsIdx).LDName.Inst = LDInst
                    ' define LN-Prefix, LN-Class, LN-Inst 
                    Result(extSignsIdx).LNName.Prefix = LNPrefix
                    Result(extSignsIdx).LNName.lnClass = LNClass
                    Result(extSignsIdx).LNName.Inst = LNInst

                    '' define  DataObject, DataAttribute
                    Result(extSignsIdx).ExtRef.InternalAddress = ExtSignNameMatch.Value
                    ' This reader uses GetExtSigDAValuesEd2, which also fills Multiplier and
                    ' SIUnit from the units SDI.
                    Me.GetExtSigDAValuesEd2(ExtSignNameMatch.Value, LN, Result(extSignsIdx).ExtRef)
                    ' The FC is looked up with the full name as DOName, matching the address
                    ' stored above.
                    Result(extSignsIdx).ExtRef.InternalAddress_FC = Me.GetDataElementFC(IEDName, New cPath With {.LD = Result(extSignsIdx).LDName, .LN = Result(extSignsIdx).LNName, .DOName = ExtSignNameMatch.Value})

                    Dim macAddrValue As Match

                    macAddrValue = fixedArraysMatchValues(0)(idxExt)
                    Result(extSignsIdx).ExtRef.MACAddress = macAddrValue.Value

                    Dim matchAppIDValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(1)(idxExt)
                    Result(extSignsIdx).ExtRef.AppID = Convert.ToUInt32(matchAppIDValues.Value, 16) 'Value

                    Dim matchConfRevValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(2)(idxExt)
                    Result(extSignsIdx).ExtRef.ConfRev = Convert.ToUInt32(matchConfRevValues.Value) ' Value

                    Dim matchDataIdxValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(3)(idxExt)
                    Result(extSignsIdx).ExtRef.DataObjectIndex = Convert.ToUInt32(matchDataIdxValues.Value) 'Value

                    ' ElmntIdx is optional; without it, DataAttributeIndex keeps its default.
                    If fixedArraysMatchValues(4) IsNot Nothing Then
                        ' for version <1.4 AnIPElmntIdx does not exist => no cast
                        Dim matchDataAttrIdxValues As System.Text.RegularExpressions.Match = fixedArraysMatchValues(4)(idxExt)
                        Result(extSignsIdx).ExtRef.DataAttributeIndex = Convert.ToUInt32(matchDataAttrIdxValues.Value) 'Value
                    End If

                    extSignsIdx += 1
                    idxExt += 1


                Next
            Next
        End If
        ' Returns the grown array, which has also been written back through Result.
        Return Result

    End Function

    ''' <summary>
    ''' Maps every standard Inputs/ExtRef element under the access point's LN0 and LN nodes to one
    ''' cExternalBoundSignal, recording the source reference and the owning LN and LD. No private
    ''' types are read here.
    ''' </summary>
    Public Function ExtractExternalBoundSignals(ByVal IEDName As String, ByVal APName As String) As cExternalBoundSignal()
        Dim extSigns() As cExternalBoundSignal = New cExternalBoundSignal() {}

        Dim externalSignalNodes As Xml.XPath.XPathNodeIterator
        'Search ExtRef in LN0 level
        externalSignalNodes = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/LDevice/LN0/Inputs/ExtRef | ./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/LDevice/LN/Inputs/ExtRef"), m_NamepaceManager)
        ' The array is sized once to the node count, so each ExtRef gets exactly one slot and i
        ' never goes past the end.
        Array.Resize(extSigns, externalSignalNodes.Count)
        Dim i As Int32 = 0

        For Each externalSignalNode As Xml.XPath.XPathNavigator In externalSignalNodes

            extSigns(i) = New cExternalBoundSignal
            With extSigns(i)
                ' GetAttribute returns an empty string for a missing attribute, so absent source
                ' fields come out as "" rather than Nothing.
                .ExtRef.SrcIEDName = externalSignalNode.GetAttribute("iedName", "")
                .ExtRef.SrcPath.LD.Inst = externalSignalNode.GetAttribute("ldInst", "")
                .ExtRef.SrcPath.LN.Prefix = externalSignalNode.GetAttribute("prefix", "")
                .ExtRef.SrcPath.LN.lnClass = externalSignalNode.GetAttribute("lnClass", "")
                .ExtRef.SrcPath.LN.Inst = externalSignalNode.GetAttribute("lnInst", "")
                .ExtRef.SrcPath.DOName = externalSignalNode.GetAttribute("doName", "")
                .ExtRef.SrcPath.DAName = externalSignalNode.GetAttribute("daName", "")
                .ExtRef.InternalAddress = externalSignalNode.GetAttribute("intAddr", "")
                ' serviceType is copied as text; nothing here checks it.
                .ExtRef.Service_type = externalSignalNode.GetAttribute("serviceType", "")

                ' Two levels up from ExtRef (through Inputs) is the owning LN or LN0.
                Dim LN As Xml.XPath.XPathNavigator = externalSignalNode.SelectSingleNode("../..", m_NamepaceManager)
                .LNName.Prefix = LN.GetAttribute("prefix", "")
                .LNName.lnClass = LN.GetAttribute("lnClass", "")
                .LNName.Inst = LN.GetAttribute("inst", "")
                ' As in the readers above, an LN0 without lnClass is recorded as "LLN0".
                If LN.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(.LNName.lnClass) Then
                    'For Edition 2003 "LLN0" is not defined, this node is directly the LN0 node 
                    'and it's lnClass equal "LLN0"
                    .LNName.lnClass = "LLN0"
                End If


                ' Three levels up is the LDevice, whose inst becomes the LD instance.
                Dim LD As Xml.XPath.XPathNavigator = externalSignalNode.SelectSingleNode("../../..", m_NamepaceManager)
                .LDName.Inst = LD.GetAttribute("inst", "")
            End With
            i += 1

        Next
        ' Entries keep the document order of the ExtRef elements.
        Return extSigns
    End Function

#End Region



#End Region

End Class
