' Reads external bound signals and control blocks for one IED access point from the SCL document,
' using the shared m_Navigator and m_NamepaceManager, and turns the matching XML nodes into arrays
' of result objects. Signals come from two sources: standard Inputs/ExtRef elements, and vendor
' DAI name lists (OrdRun-*, AnIP-*). Those lists have comma-separated values that are paired by
' position across several parallel Private nodes. The two Ed2 collectors append to a
' caller-supplied array, so both can be chained onto one result. Report control blocks, SMV inputs
' and MU Private entries each fill their own array, sized up front from the node count. Absolute
' queries are built from GetAPConfigPath and passed through AppendNamespace before selection.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.XPath
Imports CommonLib.cCommon

Partial Public Class cSCL

    ''' <summary>
    ''' Maps a bindable type string to its default LN name. "VI" is matched as a literal and the
    ''' other two through constants. Any other value, including an empty string, returns
    ''' String.Empty.
    ''' </summary>
    Public Function GetDefaultBindableTypeLNName(ByVal BindableType As String) As String
        Dim Result As String = String.Empty
        Select Case BindableType
            Case "VI"
                Result = VIRTUAL_INPUTS_DEFAULT_LN
            Case BINDING_TYPE_ORDRUN
                Result = UNQ_OF_CTRL_DEFAULT_LN
            Case BINDING_TYPE_ANI
                Result = ANALOG_INPUTS_DEFAULT_LN
        End Select
        Return Result
    End Function

    ''' <summary>
    ''' Example: "LD1.LLN0.Mod.stVal" splits into four parts and becomes "LD1\LLN0\Mod.stVal". A
    ''' value with fewer than three dot-separated parts, such as "LD1.Mod", is returned unchanged.
    ''' Parts past the fourth are dropped, so "A.B.C.D.E" gives "A\B\C.D".
    ''' </summary>
    Private Function Get_InternalAddress_WithBackSlash(ByVal ExtRefValue As String) As String
        ' Return the external signal reference in <LDName>\<LNName>\<DOName>[.DAName] format.
        ' The reference is composed of at least a device name (LDInst) , a LN name (class, prefix and inst) and a an DO name.

        Dim Result As String = ""
        Dim S() As String = ExtRefValue.Split(".")

        If S.Length > 2 Then
            Result = S(0) & "\" & S(1) & "\" & S(2)
            If S.Length > 3 Then
                Result = Result & "." & S(3)
            End If
        Else
            Result = ExtRefValue
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Appends one cExternalBoundSignal per OrdRun name to Result, which is resized ByRef and also
    ''' returned; with no declared return type the function returns Object. Entries already in
    ''' Result are kept, because writing starts at its old length. Each enumerator is advanced once
    ''' per OrdRun-Name node before being handed on, so name nodes and Private nodes are taken in
    ''' step, in document order.
    ''' </summary>
    Function GetOrdRunExternalSignalsEd2(ByVal IEDName As String, ByVal APName As String, ByRef Result As cExternalBoundSignal())
        Dim EdResultIndex = Result.Length

        ' Array that will store all the private DAI nodes values (one node for each type)
        Dim nNbOfTypes As UInt16 = 5
        Dim PrivateIterator(nNbOfTypes) As XPathNodeIterator
        Dim PrivateValuesEnumerator(nNbOfTypes) As IEnumerator

        Dim PrivatePPNames() As String
        Dim PrivateValuesExp() As String
        Dim PrivateClearBadCharExp() As String

        ' The three arrays are parallel by index: entry i holds the Private type name, the pattern
        ' that picks each value, and the characters stripped before matching. Every value pattern
        ' needs a trailing comma, so each value in the text must be followed by one.
        PrivatePPNames = {
            "OrdRun-MAC",
            "OrdRun-AppID",
            "OrdRun-ConfRev",
            "OrdRun-DataIdx",
            "OrdRun-ElmntIdx",
            "OrdRun-DefVal"}

        ' The MAC pattern keeps hex digits and dashes, e.g. "01-0C-CD-01-00-01,". The AppID
        ' pattern keeps hex digits only, which are parsed in base 16 later. The rest keep decimal
        ' digits.
        PrivateValuesExp = {
            "[A-Fa-f0-9-]+(?=,)",
            "[A-Fa-f0-9]+(?=,)",
            "[0-9]+(?=,)",
            "[0-9]+(?=,)",
            "[0-9]+(?=,)",
            "[0-9]+(?=,)"}

        ' Characters to be cleared from Private node value text (or enumeration text)
        PrivateClearBadCharExp = {
            "[^A-Fa-f0-9-,]",
            "[^A-Fa-f0-9,]",
            "[^0-9,]",
            "[^0-9,]",
            "[^0-9,]",
            "[^0-9,]"}

        ' Find and parse all ORDRUN MenuNames (header name of each group of external signals)
        Dim NodeIterator As XPathNodeIterator = GetExtSigPTypeNode(IEDName, APName, "OrdRun-Name")

        ' When there is no OrdRun-Name node, nothing else is queried and Result comes back
        ' unchanged.
        If NodeIterator.Count > 0 Then

            ' Initialise the Private node Iterator array
            For i As Integer = 0 To nNbOfTypes
                PrivateIterator(i) = GetExtSigPTypeNode(IEDName, APName, PrivatePPNames(i)) ' We expect each private node to have the same count of values 
                ' The enumerators live outside the name loop, so their position carries over from
                ' one OrdRun-Name node to the next; they are never reset.
                PrivateValuesEnumerator(i) = PrivateIterator(i).GetEnumerator
            Next

            Dim ExtRefTypeNav As XPathNavigator
            Dim SingleSignalGroupPrivNav As XPathNavigator

            Dim LnPrefix As String
            Dim LnClass As String
            Dim LnInst As String
            Dim LdInst As String
            Dim DOIntAddr As String


            ' Each OrdRun-Name DAI forms one group of signals that share the LN, LD and binding
            ' type read below.
            For Each AINav As XPathNavigator In NodeIterator
                ' AINav represents the text of the OrdRun-Name DAI node, which contains the list of all Ordrun names

                Dim BindingType As String = "VI" ' Default VI SCL type if no binding type found
                ' The parent is the LN or LN0 element holding the DAI. GetAttribute returns an
                ' empty string for any absent attribute.
                ExtRefTypeNav = AINav.SelectSingleNode("..", m_NamepaceManager) ' Get parent
                LnPrefix = ExtRefTypeNav.GetAttribute("prefix", "")
                LnClass = ExtRefTypeNav.GetAttribute("lnClass", "")
                LnInst = ExtRefTypeNav.GetAttribute("inst", "")
                ' An LN0 element may leave lnClass empty, so LLN0 is filled in to give the path a
                ' class name.
                If ExtRefTypeNav.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(LnClass) Then
                    LnClass = "LLN0"
                End If
                ' Two levels above the DAI is the LDevice, whose inst becomes the LD instance.
                LdInst = AINav.SelectSingleNode("../..", m_NamepaceManager).GetAttribute("inst", "")
                ' A FennoZa-BindableType Private on the LN overrides the default "VI". Its text is
                ' used as is, e.g. "OrdRun" or "ANI" as in GetDefaultBindableTypeLNName.
                SingleSignalGroupPrivNav = ExtRefTypeNav.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-BindableType""]"), m_NamepaceManager)
                If SingleSignalGroupPrivNav IsNot Nothing Then
                    BindingType = SingleSignalGroupPrivNav.Value
                End If

                ' Strips everything but letters, digits, dots and commas, then takes each run
                ' followed by a comma. Example: " Sig1.Op , Sig2.Op," becomes "Sig1.Op,Sig2.Op,"
                ' and yields two names. In "A,B" only "A" matches, because B has no trailing
                ' comma. The match count sets how many values are expected from each Private type.
                Dim ClearedMatches As MatchCollection = Regex.Matches(Regex.Replace(AINav.Value, "[^A-Za-z0-9.,]", ""), "[A-Za-z0-9.]+(?=,)")
                Dim nNbOfExternalReference As Integer = ClearedMatches.Count

                ' Slot j stays Nothing when enumerator j has no further node.
                Dim PrivateValues(nNbOfTypes) As MatchCollection
                ' Extract the ",". Values must be separated from their type, they all point to the same AI
                For j As Integer = 0 To nNbOfTypes
                    ' Advance in the whole (closed) private string. The next value seeked for is not always at the next location...
                    If PrivateValuesEnumerator(j).MoveNext Then
                        ' The name count is passed with the pattern pair and type name. The
                        ' returned collection is read below at the same index as each name.
                        PrivateValues(j) = ExtractValuesFromPrivateArrayType(PrivateValuesEnumerator(j), PrivateValuesExp(j), PrivateClearBadCharExp(j), PrivatePPNames(j), nNbOfExternalReference)
                    End If
                Next

                ' All values have been collected. Now add each pointed element to the result

                Array.Resize(Result, Result.GetLength(0) + nNbOfExternalReference)
                ' PrivateIdx is the position of the current name within ClearedMatches. It selects
                ' the matching value from every Private collection.
                Dim PrivateIdx As Integer = 0
                For Each OrdRunExtRef As Match In ClearedMatches

                    ' Prepare the result, if a binding type was found
                    Result(EdResultIndex) = New cExternalBoundSignal
                    Result(EdResultIndex).Binding_type = BindingType

                    Result(EdResultIndex).LDName.Inst = LdInst
                    Result(EdResultIndex).LNName.Prefix = LnPrefix
                    Result(EdResultIndex).LNName.lnClass = LnClass
                    Result(EdResultIndex).LNName.Inst = LnInst

                    ' The stored address uses the backslash form, while DOIntAddr keeps the dotted
                    ' text for SetExtSigInRefValuesEd2 and for the DO path below.
                    Result(EdResultIndex).ExtRef.InternalAddress = Get_InternalAddress_WithBackSlash(OrdRunExtRef.Value)
                    DOIntAddr = OrdRunExtRef.Value

                    ' Given the dotted name, the LN navigator and this entry's ExtRef.
                    SetExtSigInRefValuesEd2(DOIntAddr, ExtRefTypeNav, Result(EdResultIndex).ExtRef)

                    ' Find and fill DOFC
                    Dim Path As New cPath
                    Path.LD = Result(EdResultIndex).LDName
                    Path.LN = Result(EdResultIndex).LNName
                    Path.DOName = OrdRunExtRef.Value
                    ' The FC is looked up with this entry's LD and LN plus the dotted name as
                    ' DOName.
                    Result(EdResultIndex).ExtRef.InternalAddress_FC = GetDataElementFC(IEDName, Path)

                    ' Collections 0 to 3 and 5 are indexed without a check, so each must hold at
                    ' least as many matches as there are names in this group.
                    Dim Match As Match = PrivateValues(0)(PrivateIdx)
                    Result(EdResultIndex).ExtRef.MACAddress = Match.Value
                    Match = PrivateValues(1)(PrivateIdx)
                    ' AppID text is hexadecimal, so "4001" gives 16385. ConfRev and the indices
                    ' are decimal.
                    Result(EdResultIndex).ExtRef.AppID = Convert.ToUInt32(Match.Value, 16)
                    Match = PrivateValues(2)(PrivateIdx)
                    Result(EdResultIndex).ExtRef.ConfRev = Convert.ToUInt32(Match.Value)
                    Match = PrivateValues(3)(PrivateIdx)
                    Result(EdResultIndex).ExtRef.DataObjectIndex = Convert.ToUInt32(Match.Value)
                    ' The element index is the only value read conditionally. When its Private
                    ' node ran out, DataAttributeIndex keeps the new object's initial value.
                    If PrivateValues(4) IsNot Nothing Then
                        Match = PrivateValues(4)(PrivateIdx)
                        Result(EdResultIndex).ExtRef.DataAttributeIndex = Convert.ToUInt32(Match.Value)
                    End If
                    Match = PrivateValues(5)(PrivateIdx)
                    ' The decimal default value is cast straight to enumDefaultValue, and CType
                    ' does not check that the number is one of the enum's members.
                    Result(EdResultIndex).ExtRef.DefaultValue = CType(Convert.ToUInt32(Match.Value), enumDefaultValue)

                    ' EdResultIndex keeps counting across name nodes, so each group lands right
                    ' after the previous one in the resized array.
                    EdResultIndex += 1
                    PrivateIdx += 1
                Next

            Next
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Follows the same flow as GetOrdRunExternalSignalsEd2 for the five AnIP-* Private types, with
    ''' three differences. The name goes into InternalAddress as dotted text without backslash
    ''' conversion. GetExtSigDAValuesEd2 is called in place of SetExtSigInRefValuesEd2. There is no
    ''' default-value type, so DefaultValue is never set here.
    ''' </summary>
    Function GetAnaIpExternalSignalsEd2(ByVal IEDName As String, ByVal APName As String, ByRef Result As cExternalBoundSignal())
        Dim EdResultIndex = Result.Length

        ' Array that will store all the private DAI nodes values (one node for each type)
        Dim nNbOfTypes As UInt16 = 4
        Dim PrivateIterator(nNbOfTypes) As XPathNodeIterator
        Dim PrivateValuesEnumerator(nNbOfTypes) As IEnumerator

        Dim PrivatePPNames() As String
        Dim PrivateValuesExp() As String
        Dim PrivateClearBadCharExp() As String

        PrivatePPNames = {
            "AnIP-MAC",
            "AnIP-AppID",
            "AnIP-ConfRev",
            "AnIP-DataIdx",
            "AnIP-ElmntIdx"}

        PrivateValuesExp = {
            "[A-Fa-f0-9-]+(?=,)",
            "[A-Fa-f0-9]+(?=,)",
            "[0-9]+(?=,)",
            "[0-9]+(?=,)",
            "[0-9]+(?=,)"}

        ' Characters to be cleared from Private node value text (or enumeration text)
        PrivateClearBadCharExp = {
            "[^A-Fa-f0-9-,]",
            "[^A-Fa-f0-9,]",
            "[^0-9,]",
            "[^0-9,]",
            "[^0-9,]"}

        ' Find and parse all AnIP MenuNames (header name of each group of external signals)
        Dim NodeIterator As XPathNodeIterator = GetExtSigPTypeNode(IEDName, APName, "AnIP-Name")

        ' When there is no AnIP-Name node, Result is returned unchanged.
        If NodeIterator.Count > 0 Then

            ' Initialise the Private node Iterator array
            For i As Integer = 0 To nNbOfTypes
                PrivateIterator(i) = GetExtSigPTypeNode(IEDName, APName, PrivatePPNames(i)) ' We expect each private node to have the same count of values 
                PrivateValuesEnumerator(i) = PrivateIterator(i).GetEnumerator
            Next

            Dim ExtRefTypeNav As XPathNavigator
            Dim SingleSignalGroupPrivNav As XPathNavigator

            Dim LnPrefix As String
            Dim LnClass As String
            Dim LnInst As String
            Dim LdInst As String
            Dim DOIntAddr As String

            For Each AINav As XPathNavigator In NodeIterator
                ' AINav represents the text of the AnIP-Name DAI node, which contains the list of all AnIP names

                Dim BindingType As String = "VI" ' Default VI SCL type if no binding type found
                ExtRefTypeNav = AINav.SelectSingleNode("..", m_NamepaceManager) ' Get parent
                LnPrefix = ExtRefTypeNav.GetAttribute("prefix", "")
                LnClass = ExtRefTypeNav.GetAttribute("lnClass", "")
                LnInst = ExtRefTypeNav.GetAttribute("inst", "")
                If ExtRefTypeNav.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(LnClass) Then
                    LnClass = "LLN0"
                End If
                ' The LDevice, two levels above the DAI, supplies the LD instance.
                LdInst = AINav.SelectSingleNode("../..", m_NamepaceManager).GetAttribute("inst", "")
                SingleSignalGroupPrivNav = ExtRefTypeNav.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-BindableType""]"), m_NamepaceManager)
                If SingleSignalGroupPrivNav IsNot Nothing Then
                    BindingType = SingleSignalGroupPrivNav.Value
                End If

                ' Same name parsing as for OrdRun: a name is only picked up when a comma follows
                ' it.
                Dim ClearedMatches As MatchCollection = Regex.Matches(Regex.Replace(AINav.Value, "[^A-Za-z0-9.,]", ""), "[A-Za-z0-9.]+(?=,)")
                Dim nNbOfExternalReference As Integer = ClearedMatches.Count

                Dim PrivateValues(nNbOfTypes) As MatchCollection

                ' Extract the ",". Values must be separated from their type, they all point to the same AI
                For j As Integer = 0 To nNbOfTypes
                    ' Advance in the whole (closed) private string. The next value seeked for is not always at the next location...
                    If PrivateValuesEnumerator(j).MoveNext Then
                        PrivateValues(j) = ExtractValuesFromPrivateArrayType(PrivateValuesEnumerator(j), PrivateValuesExp(j), PrivateClearBadCharExp(j), PrivatePPNames(j), nNbOfExternalReference)
                    End If
                Next

                ' All values have been collected. Now add each pointed element to the result

                Array.Resize(Result, Result.GetLength(0) + nNbOfExternalReference)
                Dim PrivateIdx As Integer = 0
                For Each OrdRunExtRef As Match In ClearedMatches

                    ' Prepare the result, if a binding type was found
                    Result(EdResultIndex) = New cExternalBoundSignal
                    Result(EdResultIndex).Binding_type = BindingType

                    Result(EdResultIndex).LDName.Inst = LdInst
                    Result(EdResultIndex).LNName.Prefix = LnPrefix
                    Result(EdResultIndex).LNName.lnClass = LnClass
                    Result(EdResultIndex).LNName.Inst = LnInst

                    ' Kept in dotted form, unlike the OrdRun entries.
                    Result(EdResultIndex).ExtRef.InternalAddress = OrdRunExtRef.Value
                    DOIntAddr = OrdRunExtRef.Value

                    GetExtSigDAValuesEd2(DOIntAddr, ExtRefTypeNav, Result(EdResultIndex).ExtRef)

                    ' Find and fill DOFC
                    Dim Path As New cPath
                    Path.LD = Result(EdResultIndex).LDName
                    Path.LN = Result(EdResultIndex).LNName
                    Path.DOName = OrdRunExtRef.Value
                    Result(EdResultIndex).ExtRef.InternalAddress_FC = GetDataElementFC(IEDName, Path)

                    Dim Match As Match = PrivateValues(0)(PrivateIdx)
                    Result(EdResultIndex).ExtRef.MACAddress = Match.Value
                    Match = PrivateValues(1)(PrivateIdx)
                    ' Parsed as hexadecimal, like the OrdRun AppID.
                    Result(EdResultIndex).ExtRef.AppID = Convert.ToUInt32(Match.Value, 16)
                    Match = PrivateValues(2)(PrivateIdx)
                    Result(EdResultIndex).ExtRef.ConfRev = Convert.ToUInt32(Match.Value)
                    Match = PrivateValues(3)(PrivateIdx)
                    Result(EdResultIndex).ExtRef.DataObjectIndex = Convert.ToUInt32(Match.Value)
                    ' Only the element index is optional; the other four collections are indexed
                    ' directly.
                    If PrivateValues(4) IsNot Nothing Then
                        Match = PrivateValues(4)(PrivateIdx)
                        Result(EdResultIndex).ExtRef.DataAttributeIndex = Convert.ToUInt32(Match.Value)
                    End If

                    EdResultIndex += 1
                    PrivateIdx += 1
                Next

            Next
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Returns True when a binding marker exists under the access point, and False otherwise. The
    ''' marker sought depends on the edition reported by Get_IEC_Edition.
    ''' </summary>
    Function Get_ExternalSignal_binding_support(ByVal IEDName As String, ByVal APName As String) As Boolean
        Dim BindingSupport As Boolean = False

        ' Edition 1 files mark binding support with a FennoZa-BindableSignals Private on LN0 or LN.
        ' Later editions are detected from VIP-Name or OrdRun-Name nodes only.
        If Get_IEC_Edition() = IEC_Edition.Edition_1 Then

            ' The XPath union covers LN0 and LN in one query. A single matching Private under any
            ' LDevice of the server is enough.
            If m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN0/Private[@type=""FennoZa-BindableSignals""] | " & GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN/Private[@type=""FennoZa-BindableSignals""]"), m_NamepaceManager).Count > 0 Then
                BindingSupport = True
            End If
        Else
            ' Search for any binding
            If GetExtSigPTypeNode(IEDName, APName, "VIP-Name").Count > 0 Then
                ' ElseIf skips the OrdRun-Name query once VIP-Name has matched.
                BindingSupport = True
            ElseIf GetExtSigPTypeNode(IEDName, APName, "OrdRun-Name").Count > 0 Then
                BindingSupport = True
            End If
        End If

        Return BindingSupport
    End Function

    ''' <summary>
    ''' Builds one entry per Inputs/ExtRef under any LN0 or LN of the access point, in document
    ''' order. An access point with no ExtRef returns an empty array, not Nothing.
    ''' </summary>
    Public Function ExtractExternalBoundSignals(ByVal IEDName As String, ByVal APName As String) As cExternalBoundSignal()
        Dim Result As cExternalBoundSignal() = {}

        Dim nodeIterator As XPathNodeIterator = m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN0/Inputs/ExtRef | " & GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN/Inputs/ExtRef"), m_NamepaceManager)
        ' Sized once from the iterator count, so ResultIndex never runs past the end.
        Array.Resize(Result, nodeIterator.Count)

        Dim ResultIndex As Integer = 0
        For Each nav As XPathNavigator In nodeIterator
            Result(ResultIndex) = New cExternalBoundSignal()
            With Result(ResultIndex)

                ' Fill ExtRef properties
                .ExtRef.SrcIEDName = nav.GetAttribute("iedName", "")
                .ExtRef.GooseName = nav.GetAttribute("srcCBName", "")
                .ExtRef.SrcPath.LD.Inst = nav.GetAttribute("ldInst", "")
                .ExtRef.SrcPath.LN.Prefix = nav.GetAttribute("prefix", "")
                .ExtRef.SrcPath.LN.lnClass = nav.GetAttribute("lnClass", "")
                .ExtRef.SrcPath.LN.Inst = nav.GetAttribute("lnInst", "")
                .ExtRef.SrcPath.DOName = nav.GetAttribute("doName", "")
                .ExtRef.SrcPath.DAName = nav.GetAttribute("daName", "")
                .ExtRef.InternalAddress = nav.GetAttribute("intAddr", "")
                .ExtRef.Service_type = nav.GetAttribute("serviceType", "")
                .ExtRef.SrcLDInst = nav.GetAttribute("srcLDInst", "")

                ' Fill internal Lnode properties
                Dim LNavigator As XPathNavigator = nav.SelectSingleNode("../..", m_NamepaceManager)
                .LNName.Prefix = LNavigator.GetAttribute("prefix", "")
                .LNName.lnClass = LNavigator.GetAttribute("lnClass", "")
                .LNName.Inst = LNavigator.GetAttribute("inst", "")
                ' Same LLN0 fill-in as for the DAI-based signals.
                If LNavigator.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(.LNName.lnClass) Then
                    .LNName.lnClass = "LLN0"
                End If

                ' Fill LDevice properties
                Dim LDNavigator As XPathNavigator = nav.SelectSingleNode("../../..", m_NamepaceManager)
                .LDName.Inst = LDNavigator.GetAttribute("inst", "")

            End With
            ResultIndex += 1
        Next
        Return Result
    End Function


    ''' <summary>
    ''' Reads each ReportControl under LN0 or LN into a cRCB_definition. Edition 1 files stop after
    ''' the attributes, TrgOps and OptFields. Other editions also read the oriName Private and
    ''' RptEnabled, whose client details go to the Px30 or Px40 reader depending on one Private
    ''' node.
    ''' </summary>
    Public Function Get_ReportControlBlocks(ByVal IEDName As String, ByVal APName As String) As cRCB_definition()
        Dim Result As cRCB_definition() = {}
        Dim ResultIndex As Integer = 0

        Dim nodeIterator As XPathNodeIterator = m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN0/ReportControl | " & GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN/ReportControl"), m_NamepaceManager)
        Array.Resize(Result, nodeIterator.Count)

        ' The edition is read once and applies to every block in the loop.
        Dim EdResult = Get_IEC_Edition()
        For Each nav As XPathNavigator In nodeIterator
            ' The parent of a ReportControl is its LN or LN0, and the grandparent is the LDevice.
            Dim LDNav As XPathNavigator = nav.SelectSingleNode("../..", m_NamepaceManager)
            Dim LNNav As XPathNavigator = nav.SelectSingleNode("..", m_NamepaceManager)
            Dim TrgOps As XPathNavigator = nav.SelectSingleNode(AppendNamespace("./TrgOps"), m_NamepaceManager)
            Dim OptFields As XPathNavigator = nav.SelectSingleNode(AppendNamespace("./OptFields"), m_NamepaceManager)
            Result(ResultIndex) = New cRCB_definition()
            With Result(ResultIndex)
                .Name = nav.GetAttribute("name", "")
                .Description = nav.GetAttribute("desc", "")
                .Report_id = nav.GetAttribute("rptID", "")
                .Dataset = nav.GetAttribute("datSet", "")
                ' confRev must be present and decimal for Convert.ToUInt32 to succeed.
                .ConfRev = Convert.ToUInt32(nav.GetAttribute("confRev", ""))
                ' Only the exact lowercase text "true" counts as buffered; "True" or "1" give
                ' False.
                .Buffered = IIf(String.Equals(nav.GetAttribute("buffered", ""), "true"), True, False)
                ' Better default to Nothing in the time before assuming a default value (0)
                If nav.SelectSingleNode("@bufTime") IsNot Nothing Then
                    Dim BufTime As Object = nav.GetAttribute("bufTime", "")
                    .BufTime = Convert.ToUInt32(IIf(String.IsNullOrEmpty(BufTime), "0", BufTime))
                End If
                ' Same presence rule as bufTime.
                If nav.SelectSingleNode("@intgPd") IsNot Nothing Then
                    Dim IntgPd As Object = nav.GetAttribute("intgPd", "")
                    .IntgPd = Convert.ToUInt32(IIf(String.IsNullOrEmpty(IntgPd), "0", IntgPd))
                End If
                ' A block with confRev 1 and no dataset gets ConfRev 0.
                If .ConfRev = 1 And String.IsNullOrEmpty(.Dataset) Then
                    .ConfRev = 0
                End If

                .Location.LD.Inst = LDNav.GetAttribute("inst", "")
                .Location.LN.Prefix = LNNav.GetAttribute("prefix", "")
                .Location.LN.lnClass = LNNav.GetAttribute("lnClass", "")
                .Location.LN.Inst = LNNav.GetAttribute("inst", "")
                If LNNav.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(.Location.LN.lnClass) Then
                    .Location.LN.lnClass = "LLN0"
                End If

                If TrgOps IsNot Nothing Then
                    ' Each flag follows one rule: an absent or empty attribute yields Nothing, the
                    ' text "true" yields True, and any other text yields False.
                    .Trigger_options.Data_change = IIf(String.IsNullOrEmpty(TrgOps.GetAttribute("dchg", "")), Nothing, IIf(String.Equals(TrgOps.GetAttribute("dchg", ""), "true"), True, False))
                    .Trigger_options.Data_update = IIf(String.IsNullOrEmpty(TrgOps.GetAttribute("dupd", "")), Nothing, IIf(String.Equals(TrgOps.GetAttribute("dupd", ""), "true"), True, False))
                    .Trigger_options.Integrity_period = IIf(String.IsNullOrEmpty(TrgOps.GetAttribute("period", "")), Nothing, IIf(String.Equals(TrgOps.GetAttribute("period", ""), "true"), True, False))
                    .Trigger_options.Quality_change = IIf(String.IsNullOrEmpty(TrgOps.GetAttribute("qchg", "")), Nothing, IIf(String.Equals(TrgOps.GetAttribute("qchg", ""), "true"), True, False))
                    .Trigger_options.General_interrogation = IIf(String.IsNullOrEmpty(TrgOps.GetAttribute("gi", "")), Nothing, IIf(String.Equals(TrgOps.GetAttribute("gi", ""), "true"), True, False))
                End If

                If OptFields IsNot Nothing Then
                    ' The configRef attribute feeds Config_revision_included. The other attributes
                    ' map one to one by name.
                    .Option_fields.Config_revision_included = IIf(String.IsNullOrEmpty(OptFields.GetAttribute("configRef", "")), Nothing, IIf(String.Equals(OptFields.GetAttribute("configRef", ""), "true"), True, False))
                    .Option_fields.DataRef_included = IIf(String.IsNullOrEmpty(OptFields.GetAttribute("dataRef", "")), Nothing, IIf(String.Equals(OptFields.GetAttribute("dataRef", ""), "true"), True, False))
                    .Option_fields.Dataset_included = IIf(String.IsNullOrEmpty(OptFields.GetAttribute("dataSet", "")), Nothing, IIf(String.Equals(OptFields.GetAttribute("dataSet", ""), "true"), True, False))
                    .Option_fields.EntryID_included = IIf(String.IsNullOrEmpty(OptFields.GetAttribute("entryID", "")), Nothing, IIf(String.Equals(OptFields.GetAttribute("entryID", ""), "true"), True, False))
                    .Option_fields.Reason_code_included = IIf(String.IsNullOrEmpty(OptFields.GetAttribute("reasonCode", "")), Nothing, IIf(String.Equals(OptFields.GetAttribute("reasonCode", ""), "true"), True, False))
                    .Option_fields.Seq_num_included = IIf(String.IsNullOrEmpty(OptFields.GetAttribute("seqNum", "")), Nothing, IIf(String.Equals(OptFields.GetAttribute("seqNum", ""), "true"), True, False))
                    .Option_fields.Timestamp_included = IIf(String.IsNullOrEmpty(OptFields.GetAttribute("timeStamp", "")), Nothing, IIf(String.Equals(OptFields.GetAttribute("timeStamp", ""), "true"), True, False))
                    .Option_fields.Buffer_overflow_included = IIf(String.IsNullOrEmpty(OptFields.GetAttribute("bufOvfl", "")), Nothing, IIf(String.Equals(OptFields.GetAttribute("bufOvfl", ""), "true"), True, False))

                End If

                ' oriName and RptEnabled are read only when the edition is not Edition 1.
                If Not EdResult = IEC_Edition.Edition_1 Then

                    Dim IdNode As XPathNavigator = nav.SelectSingleNode(AppendNamespace("./Private[@type=""oriName""]"), m_NamepaceManager)

                    If IdNode IsNot Nothing Then
                        .OriName = IdNode.Value
                    End If


                    Dim RptEnabledNode As XPathNavigator = nav.SelectSingleNode(AppendNamespace("./RptEnabled"), m_NamepaceManager)
                    If RptEnabledNode IsNot Nothing Then
                        .RptEnabled.IsDefined = True
                        ' A missing or empty max counts as 1, so a bare <RptEnabled/> gives
                        ' IsDefined True and Max 1.
                        Dim Max As String = RptEnabledNode.GetAttribute("max", "")
                        If String.IsNullOrEmpty(Max) Then
                            Max = "1"
                        End If
                        .RptEnabled.Max = Convert.ToUInt32(Max)

                        ' If the Private /RptEnabled is set, then try to dig further with Private items
                        If RptEnabledNode.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-ReservedClientsIPDetails""]"), m_NamepaceManager) IsNot Nothing Then

                            ' Find out if Px30 type: /LN0/ReportControl/RptEnabled/Private[@type="FennoZa-ReservedClientsIPDetails"]
                            GetReportClientDetailsPx30(nav, Result(ResultIndex))
                        Else

                            ' Since there is no Private, try with DAI nodes
                            ' ex: /LN0/RC01_UNRBCRA4/RptEnabled/ClientLN/DAI[@name="FennoZa-ReservedClientApplicationId"]/Val

                            GetReportClientDetailsPx40(nav, Result(ResultIndex))
                        End If
                    End If

                End If

            End With
            ResultIndex += 1
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Collects each ExtRef whose serviceType is exactly "SMV" directly under LN0/Inputs. ExtRefs
    ''' under plain LN elements are not included. Every attribute is copied as text, empty when
    ''' absent.
    ''' </summary>
    Public Function Get_SMVBlocks(ByVal IEDName As String, ByVal APName As String) As cSMV_definition()
        Dim Result As cSMV_definition() = {}
        Dim ResultIndex As Integer = 0

        Dim nodeIterator As XPathNodeIterator = m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN0/Inputs/ExtRef[@serviceType=""SMV""]"), m_NamepaceManager)
        Array.Resize(Result, nodeIterator.Count)

        Dim EdResult = Get_IEC_Edition()
        For Each nav As XPathNavigator In nodeIterator
            Result(ResultIndex) = New cSMV_definition()
            With Result(ResultIndex)
                .IntAddr = nav.GetAttribute("intAddr", "")
                .ServiceType = nav.GetAttribute("serviceType", "")
                .Desc = nav.GetAttribute("desc", "")
                .IedName = nav.GetAttribute("iedName", "")
                .LdInst = nav.GetAttribute("ldInst", "")
                .LnClass = nav.GetAttribute("lnClass", "")
                .LnInst = nav.GetAttribute("lnInst", "")
                .DoName = nav.GetAttribute("doName", "")
                .DaName = nav.GetAttribute("daName", "")
                .SrcCBName = nav.GetAttribute("srcCBName", "")
            End With
            ResultIndex += 1
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Takes every Private under LN0/Inputs and lets SelectMUElementsFromPrivates choose the nodes.
    ''' Returns one entry per chosen node, holding its type attribute and full text value.
    ''' </summary>
    Public Function Get_MUDefinitions(ByVal IEDName As String, ByVal APName As String) As cMU_definition()
        Dim Result As cMU_definition() = {}
        Dim ResultIndex As Integer = 0

        Dim nodeIterator As XPathNodeIterator = m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN0/Inputs/Private"), m_NamepaceManager)
        Dim MUNodeIterators As List(Of XPathNavigator) = SelectMUElementsFromPrivates(nodeIterator)

        ' Sized from the filtered list, not from the raw Private count.
        Array.Resize(Result, MUNodeIterators.Count)

        For Each nav As XPathNavigator In MUNodeIterators
            Result(ResultIndex) = New cMU_definition
            With Result(ResultIndex)
                .Type = nav.GetAttribute("type", "")
                .Value = nav.Value
            End With
            ResultIndex += 1
        Next

        Return Result
    End Function


End Class
