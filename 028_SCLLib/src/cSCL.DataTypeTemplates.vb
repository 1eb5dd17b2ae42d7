' Answers type questions about an IED's signals by querying the loaded SCL document through the
' shared m_Navigator and m_NamepaceManager, passing each XPath through AppendNamespace first. Most
' public methods start from GetLogicalNodeTemplate, which turns an LD/LN instance into its
' LNodeType id. From there, dotted names are followed segment by segment: DO and SDO names through
' DOType elements, DA and BDA names through DAType elements. The counting methods recurse through
' SDOs and Struct attributes to count leaf attributes. The remaining methods report a path's basic
' type or FC, split a path into its DO and DA parts, translate enumeration values, and find the
' GSE data sets that hold a given signal. Every method here only reads the document.
Imports System.Xml
Imports System.Xml.XPath
Imports System.Text
Imports CommonConstants

Partial Public Class cSCL

    ''' <summary>
    ''' Returns the first data set of the IED/access point whose name, LD inst and LN SCL_name all
    ''' equal the requested ones, using case-sensitive ordinal comparison; returns Nothing when none
    ''' matches or the list is Nothing.
    ''' </summary>
    Public Function Extract_Dataset_definition(IEDName As String, APName As String, LDName As cLogicalDeviceID, LNName As cLogicalNodeID, DatasetName As String) As cDataSet_definition
        Dim ListOfDataSets(-1) As cDataSet_definition

        ' The initial empty array is replaced by whatever Extract_Dataset_definitions returns,
        ' which may be Nothing, hence the check below.
        ListOfDataSets = Extract_Dataset_definitions(IEDName, APName)

        If (ListOfDataSets IsNot Nothing) Then
            For Each oDataset As cDataSet_definition In ListOfDataSets
                If (String.Equals(oDataset.Name, DatasetName) _
                AndAlso String.Equals(oDataset.Location.LD.Inst, LDName.Inst) _
                AndAlso String.Equals(oDataset.Location.LN.SCL_name, LNName.SCL_name)) Then
                    Return (oDataset)
                End If
            Next
        End If

        Return (Nothing)

    End Function

    ''' <summary>
    ''' Resolves the lnType attribute of one LN or LN0 instance, so that callers can look up its
    ''' LNodeType under DataTypeTemplates; returns an empty string when the instance is not found.
    ''' </summary>
    Public Function GetLogicalNodeTemplate(IEDName As String, SignalPath As cPath, Optional APName As String = "") As String
        Dim LNodeTypeRef As String = String.Empty

        ' With no access point name, the path spans every AccessPoint of the IED, and
        ' SelectSingleNode takes the first match in document order.
        Dim LogicalNodeQuery As String = "./SCL/IED[@name=""" & IEDName & """]/AccessPoint"
        If (Not String.IsNullOrEmpty(APName)) Then
            LogicalNodeQuery = GetAPConfigPath(IEDName, APName)
        End If
        Dim LNodeTypeRefNode As XPathNavigator
        ' LLN0 lives in an LN0 element rather than LN, so it gets its own path; LN0 carries no
        ' prefix, so the prefix is not tested here.
        If (SignalPath.LN.lnClass = "LLN0") Then
            LNodeTypeRefNode = m_Navigator.SelectSingleNode(AppendNamespace(LogicalNodeQuery & "/Server/LDevice[@inst=""" & SignalPath.LD.Inst & """]/LN0[@lnClass=""" & SignalPath.LN.lnClass & """ and @inst=""" & SignalPath.LN.Inst & """]/@lnType"), m_NamepaceManager)
        Else
            ' When the path has no prefix, the prefix attribute is left out of the predicate
            ' entirely, so an LN with any prefix and matching class and inst can be returned.
            Dim LNstr As String = IIf(String.IsNullOrEmpty(SignalPath.LN.Prefix), "LN[@lnClass=""" & SignalPath.LN.lnClass & """ and @inst=""" & SignalPath.LN.Inst & """]/@lnType", "LN[@prefix=""" & SignalPath.LN.Prefix & """ and @lnClass=""" & SignalPath.LN.lnClass & """ and @inst=""" & SignalPath.LN.Inst & """]/@lnType")
            LNodeTypeRefNode = m_Navigator.SelectSingleNode(AppendNamespace(LogicalNodeQuery & "/Server/LDevice[@inst=""" & SignalPath.LD.Inst & """]/" & LNstr), m_NamepaceManager)
        End If

        If (LNodeTypeRefNode IsNot Nothing) Then
            LNodeTypeRef = LNodeTypeRefNode.Value
        End If

        Return (LNodeTypeRef)
    End Function

    ''' <summary>
    ''' Counts the leaf data attributes of a DOType that carry the requested FC, descending into
    ''' every SDO with the same FC filter. Each matching DA is expanded through GetDACountForDAType,
    ''' so a Struct counts its leaves rather than 1. Example: a DOType with DAs stVal, q and t of FC
    ''' ST, plus an SDO whose type has two ST leaves, gives 3 + 2 = 5 for ST. An unknown id gives 0.
    ''' </summary>
    Public Function GetDACountInDOType(ID As String, FC As String) As UInteger
        Dim CountDA As UInteger = 0

        Dim DOTypeDataAttributeCountNode As XPathNavigator = Nothing

        DOTypeDataAttributeCountNode = m_Navigator.SelectSingleNode(
            AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & ID & """]"),
            m_NamepaceManager)

        If (DOTypeDataAttributeCountNode IsNot Nothing) Then

            'Oh boy, recursivity is annoying...
            'First, make sure that there is no missing type in the DO. Look at each
            'SDO node, and add to the count the DA count for this type.

            Dim NodeSDOs As XPathNodeIterator = DOTypeDataAttributeCountNode.Select(AppendNamespace("./SDO"), m_NamepaceManager)

            If (NodeSDOs IsNot Nothing) AndAlso (NodeSDOs.Count > 0) Then
                For Each NodeSDO As XPathNavigator In NodeSDOs
                    ' The SDO's type attribute names another DOType, so the count recurses with
                    ' the same FC; the SDO itself adds nothing.
                    CountDA += GetDACountInDOType(NodeSDO.GetAttribute("type", ""), FC)
                Next
            End If

            'Now just ask for the right FC to avoid duplication
            Dim NodeDAs As XPathNodeIterator = DOTypeDataAttributeCountNode.Select(AppendNamespace("./DA[@fc=""" & FC & """]"), m_NamepaceManager)
            ' Only DAs at this level are filtered by FC; DAs reached through SDOs were filtered by
            ' the recursive calls above.
            For Each NodeDA As XPathNavigator In NodeDAs
                CountDA += GetDACountForDAType(NodeDA)
            Next

        End If
        Return CountDA
    End Function

    ''' <summary>
    ''' Counts the FC-matching leaves under one DO of an LNodeType, or under one SDO when DOName is
    ''' "DO.SDO"; an empty or unresolved name gives 0.
    ''' </summary>
    Public Function GetDACountInDO(LNType As String, DOName As String, FC As String) As UInteger
        Dim CountDA As UInteger = 0

        Dim DOTypeRefNode As XPathNavigator = Nothing
        Dim DOTypeRef As String = String.Empty

        'Split the DOName. There might be an SDO after the DO
        If (Not String.IsNullOrEmpty(DOName)) Then
            Dim DONames As String() = DOName.Split("."c)
            ' Only the first two segments are used: for "PhV.phsA", PhV's DOType is found, then
            ' its SDO phsA supplies the DOType to count. A third segment is not followed.
            If (DONames.GetLength(0) > 1) Then
                'Find the DO type
                DOTypeRefNode = m_Navigator.SelectSingleNode(
                    AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & LNType & """]/DO[@name=""" & DONames(0) & """]/@type"),
                    m_NamepaceManager)
                If (DOTypeRefNode IsNot Nothing) Then
                    'Follow it to the SDO
                    Dim SDONode As XPathNavigator = m_Navigator.SelectSingleNode(
                            AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DOTypeRefNode.Value & """]/SDO[@name=""" & DONames(1) & """]"),
                            m_NamepaceManager)
                    If (SDONode IsNot Nothing) Then
                        DOTypeRef = SDONode.GetAttribute("type", "")
                    End If
                End If
            Else
                'Find the DO type
                DOTypeRefNode = m_Navigator.SelectSingleNode(
                    AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & LNType & """]/DO[@name=""" & DOName & """]/@type"),
                    m_NamepaceManager)
                If (DOTypeRefNode IsNot Nothing) Then
                    DOTypeRef = DOTypeRefNode.Value
                End If
            End If


            ' DOTypeRef stays empty when the DO or SDO lookup failed, and the count is then left
            ' at 0.
            If (Not String.IsNullOrEmpty(DOTypeRef)) Then
                CountDA = GetDACountInDOType(DOTypeRef, FC)
            End If
        End If

        Return CountDA
    End Function

    ''' <summary>
    ''' Returns the number of leaf attributes under a DA or BDA node: 1 for any node whose bType is
    ''' not "Struct" (including a missing bType), or, for a Struct, the sum over the BDAs of its
    ''' DAType, recursively. Nothing, or a Struct whose DAType is not found, gives 0.
    ''' </summary>
    Public Function GetDACountForDAType(DANode As XPathNavigator) As UInteger
        Dim IncrementValue As UInteger = 0

        If (DANode IsNot Nothing) Then

            'If this attribute is not of a struct type, then the answer is 1
            If Not String.Equals(DANode.GetAttribute("bType", ""), "Struct") Then
                IncrementValue = 1
            Else

                'Find the DA type
                Dim DATypeNode As XPathNavigator = Nothing
                ' The Struct's type attribute is a DAType id; each BDA of that DAType is expanded
                ' in turn, so nested Structs are counted down to their basic leaves.
                Dim DATypeIDRef As String = DANode.GetAttribute("type", "")
                DATypeNode = m_Navigator.SelectSingleNode(
                    AppendNamespace("./SCL/DataTypeTemplates/DAType[@id=""" & DATypeIDRef & """]"),
                    m_NamepaceManager)

                If (DATypeNode IsNot Nothing) Then
                    'Recursive BDAs
                    Dim BDANodes As XPathNodeIterator = DATypeNode.Select(AppendNamespace("./BDA"), m_NamepaceManager)
                    For Each BDANode As XPathNavigator In BDANodes
                        IncrementValue += GetDACountForDAType(BDANode)
                    Next
                End If
            End If
        End If
        Return (IncrementValue)
    End Function

    ''' <summary>
    ''' Follows a dotted name made only of DO and SDO names, such as "PhV.phsA", and returns the
    ''' DOType element of its last segment. Returns Nothing when DOName is empty or when any segment
    ''' after the first is not an SDO of the current type.
    ''' </summary>
    Public Function GetDOTypeNode(LNType As String, DOName As String) As XPathNavigator
        Dim DOTypeNode As XPathNavigator = Nothing
        Dim DONodeTypeRefNode As XPathNavigator = Nothing
        Dim DOTypeRef As String = String.Empty

        'Navigate into the DO name until we find the good DA name
        'The pattern DO.SDO.SDO (structure DO) is not the good one
        'The pattern DO.DA.BDA.BDA is the good one (we stop at the first DA)
        'The previous FC needs to block on the DA before the first FC even though
        'it is a struct. For instance, DEL on MXU is of struct type but we want
        'only Cst as the minimum element
        If (Not String.IsNullOrEmpty(DOName)) Then
            ' Each segment after the first must be an SDO name; a DA name here makes the result
            ' Nothing.
            Dim DONames As String() = DOName.Split("."c)
            Dim LastDONameIndex As Integer = DONames.Length - 1

            'Find the DO type
            DONodeTypeRefNode = m_Navigator.SelectSingleNode(
                       AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & LNType & """]/DO[@name=""" & DONames(0) & """]/@type"),
                       m_NamepaceManager)

            ' When the DO is not found, DOTypeRef stays empty and the loop below does no work.
            If (DONodeTypeRefNode IsNot Nothing) Then
                DOTypeRef = DONodeTypeRefNode.Value
            End If

            'Loop on the SDOs navigating down the hierarchy of DA
            'Until we are at the last DA that possess the FC for the last DO
            DOTypeNode = m_Navigator.SelectSingleNode(
                    AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DOTypeRef & """]"),
                    m_NamepaceManager)

            ' Each pass replaces the DOType node with the one named by the SDO's type, so after
            ' the loop DOTypeNode belongs to the last segment.
            For DONameIndex As Integer = 1 To LastDONameIndex
                If (DOTypeNode IsNot Nothing) Then
                    DONodeTypeRefNode = DOTypeNode.SelectSingleNode(
                     AppendNamespace("./SDO[@name=""" & DONames(DONameIndex) & """]/@type"),
                     m_NamepaceManager)
                    If (DONodeTypeRefNode IsNot Nothing) Then
                        DOTypeRef = DONodeTypeRefNode.Value
                    Else
                        ' A missing SDO stops the walk and yields Nothing rather than the type of
                        ' a parent.
                        DOTypeNode = Nothing
                        Exit For
                    End If

                    're-evaluate the DO Type for the new SDO name
                    DOTypeNode = m_Navigator.SelectSingleNode(
                   AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DOTypeRef & """]"),
                   m_NamepaceManager)
                End If
            Next

        End If

        Return (DOTypeNode)
    End Function

    ''' <summary>
    ''' Locates the DA or BDA element addressed by a DO path and a dotted DA path. Example: DOName
    ''' "PhV.phsA" and DAName "cVal.mag.f" give phsA's DOType, then its DA cVal, then cVal's DAType,
    ''' then BDA mag, then mag's DAType, then BDA f. Returns Nothing if any step fails or DAName is
    ''' empty.
    ''' </summary>
    Public Function GetDANode(LNType As String, DOName As String, DAName As String) As XPathNavigator

        Dim DANode As XPathNavigator = Nothing

        'Navigate into the DO name until we find the good DA name
        'The pattern DO.SDO.SDO (structure DO) is not the good one
        'The pattern DO.DA.BDA.BDA is the good one (we stop at the first DA)
        'The previous FC needs to block on the DA before the first FC even though
        'it is a struct. For instance, DEL on MXU is of struct type but we want
        'only Cst as the minimum element

        Dim DOTypeNode As XPathNavigator = GetDOTypeNode(LNType, DOName)

        ' The DO path is resolved first by GetDOTypeNode; only the DA segments are walked here.
        If (DOTypeNode IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(DAName)) Then
            Dim DANames As String() = DAName.Split("."c)
            Dim LastDANameIndex As Integer = DANames.Length - 1

            Dim DATypeNode As XPathNavigator = Nothing

            ' The first DA segment is looked up directly in the DOType; later segments go through
            ' DAType/BDA.
            DANode = DOTypeNode.SelectSingleNode(
                AppendNamespace("./DA[@name=""" & DANames(0) & """]"),
                m_NamepaceManager)

            ' Once a step yields Nothing, the remaining iterations leave it as Nothing.
            For DANameIndex As Integer = 1 To LastDANameIndex
                If (DANode IsNot Nothing) Then
                    'Re-evaluate the DAType, then go down the BDAs
                    DATypeNode = m_Navigator.SelectSingleNode(
                   AppendNamespace("./SCL/DataTypeTemplates/DAType[@id=""" & DANode.GetAttribute("type", "") & """]"),
                   m_NamepaceManager)

                    If (DATypeNode IsNot Nothing) Then
                        DANode = DATypeNode.SelectSingleNode(
                                        AppendNamespace("./BDA[@name=""" & DANames(DANameIndex) & """]"),
                                        m_NamepaceManager)
                    Else
                        ' The current attribute has no DAType (for example, a basic type), so the
                        ' deeper segment cannot exist.
                        DANode = Nothing
                    End If
                End If
            Next

        End If

        Return (DANode)
    End Function

    ''' <summary>
    ''' Counts the leaves under one addressed DA: 1 for a basic attribute, the expanded count for a
    ''' Struct, 0 when the path does not resolve.
    ''' </summary>
    Public Function GetDACountInDA(LNType As String, DOName As String, DAName As String) As UInteger

        Dim DANode As XPathNavigator = GetDANode(LNType, DOName, DAName)

        Return (GetDACountForDAType(DANode))

    End Function

    ''' <summary>
    ''' Counts how many leaf attributes one FCDA entry covers. The case is chosen by how much of the
    ''' path is given: neither DO nor DA means every DO of the LN filtered by FC; a DO only means
    ''' that DO (or DO.SDO) filtered by FC; a DA means that DA's leaves, with the FC not applied.
    ''' </summary>
    Public Function GetDACountInFCDA(IEDName As String, Fcda As cPath) As UInteger
        Dim DACount As UInteger = 0
        ' No access point name is passed, so the LN is searched across all access points of the
        ' IED.
        Dim LNType As String = GetLogicalNodeTemplate(IEDName, Fcda)
        If (String.IsNullOrEmpty(Fcda.DAName)) Then
            If (String.IsNullOrEmpty(Fcda.DOName)) Then
                'No DO name. We add all the DAs of all the DOs
                'that match the FC
                Dim LNTypeNode As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace(
            "./SCL/DataTypeTemplates/LNodeType[@id=""" & LNType & """]"),
            m_NamepaceManager)

                If (LNTypeNode IsNot Nothing) Then
                    DACount = 0

                    'Root node with all the DO[@name]
                    Dim DONodes As XPathNodeIterator = LNTypeNode.Select(AppendNamespace("./DO"), m_NamepaceManager)
                    ' Each DO contributes through its DOType with the same FC, so the total counts
                    ' only attributes of that FC across the whole LN type.
                    For Each DONode As XPathNavigator In DONodes
                        Dim DOType As String = DONode.GetAttribute("type", "")
                        If (Not String.IsNullOrEmpty(DOType)) Then
                            DACount += GetDACountInDOType(DOType, Fcda.FC)
                        End If
                    Next
                End If
            Else
                'We have a DO name. We add to the counter the membership whether this DO has
                'FC attribute policy or not.
                DACount = GetDACountInDO(LNType, Fcda.DOName, Fcda.FC)
            End If
        Else
            'A DA name is specified in the FCDA.
            DACount = GetDACountInDA(LNType, Fcda.DOName, Fcda.DAName)
        End If
        Return (DACount)
    End Function

#Region "Datatypes templates"

    ''' <summary>
    ''' Walks SignalPath's DO and DA names as one dotted list and reports the type of the last
    ''' segment. A lone DO returns the cdc of its DOType. Otherwise the result is the segment's
    ''' bType, "Struct" for an SDO or a node without bType, or "" when a segment is not found.
    ''' StructType receives the last struct-like type id (a DOType or DAType id), or is cleared.
    ''' EnumType receives the type id when the result is "Enum"; otherwise it keeps the caller's
    ''' value.
    ''' </summary>
    Public Function GetDataElementType(IEDName As String, SignalPath As cPath, Optional ByRef EnumType As String = "", Optional ByRef StructType As String = "") As String
        Dim DOTypeRef As String = String.Empty
        Dim ElementBasicType As String = String.Empty
        Dim IsDODA As Boolean = True

        Dim TypeRefNode As XPathNavigator = Nothing

        'Find the LN type ID for the IED and LD and LN concerned
        Dim LNType As String = GetLogicalNodeTemplate(IEDName, SignalPath)
        If Not String.IsNullOrEmpty(LNType) Then
            'Find if the Signal is of type struct or enum or a basic type
            'Find the DO type
            Dim DONames As String() = (SignalPath.DOName & IIf(Not String.IsNullOrEmpty(SignalPath.DAName), ".", "") & SignalPath.DAName).Split("."c)

            For Each DOName In DONames
                ' Only the first segment is looked up as a DO of the LNodeType; IsDODA is cleared
                ' after it, and every later segment goes through the else branch.
                If IsDODA Then
                    'Find the Type Reference attribute based on the LN type and the DO name
                    TypeRefNode = m_Navigator.SelectSingleNode(
                                                AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & LNType & """]/DO[@name=""" & DOName & """]/@type"),
                                                m_NamepaceManager)

                    'Assumption : A DO necessarily has a type.
                    If TypeRefNode IsNot Nothing Then
                        ' The DO's type id is returned through StructType even when the walk ends
                        ' here.
                        DOTypeRef = TypeRefNode.Value
                        StructType = DOTypeRef
                        'Then find the CDC attribute based on the DO type retrieved previously
                        'The CDC is the basic type DA ID
                        Dim DONode As XPathNavigator = m_Navigator.SelectSingleNode(
                                                                AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DOTypeRef & """]"),
                                                                m_NamepaceManager)

                        If DONode IsNot Nothing Then
                            ' The cdc is the answer when the path is a lone DO; later segments
                            ' overwrite it.
                            ElementBasicType = DONode.GetAttribute("cdc", "")
                        Else
                            ElementBasicType = String.Empty
                            Exit For
                        End If
                    Else
                        ElementBasicType = String.Empty
                        Exit For
                    End If
                    IsDODA = False
                Else
                    ' DOTypeRef may hold either a DOType id (after a DO or SDO) or a DAType id
                    ' (after a Struct DA), so the union tries SDO and DA under a DOType and BDA
                    ' under a DAType; the first match in document order is used.
                    Dim DANode As XPathNavigator = m_Navigator.SelectSingleNode(
                                                            AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DOTypeRef & """]/SDO[@name=""" & DOName & """] | " _
                                                        & "./SCL/DataTypeTemplates/DOType[@id=""" & DOTypeRef & """]/DA[@name=""" & DOName & """] | " _
                                                        & "./SCL/DataTypeTemplates/DAType[@id=""" & DOTypeRef & """]/BDA[@name=""" & DOName & """]"),
                                                            m_NamepaceManager)

                    If DANode IsNot Nothing Then
                        ElementBasicType = DANode.GetAttribute("bType", "")
                        StructType = String.Empty
                        ' SDO elements carry no bType, so they are treated as structs and followed
                        ' through their type attribute like a Struct DA.
                        If (String.IsNullOrEmpty(ElementBasicType)) Then
                            ElementBasicType = "Struct"
                        End If
                        ' Only Struct and SDO results move DOTypeRef to a new type; for Enum and
                        ' basic types, a following segment is looked up under the same type id
                        ' again.
                        Select Case ElementBasicType
                            Case "Struct"
                                DOTypeRef = DANode.GetAttribute("type", "")
                                StructType = DOTypeRef
                                TypeRefNode = DANode
                            Case "Enum"
                                EnumType = DANode.GetAttribute("type", "")
                        End Select

                        Continue For
                    Else
                        ' A missing segment clears both the result and StructType, so callers see
                        ' "" for an unresolvable path.
                        ElementBasicType = String.Empty
                        StructType = String.Empty
                        Exit For
                    End If
                End If
            Next
        End If

        Return (ElementBasicType)
    End Function

    'We suppose that the DoName and DAName are exclusive to make this method generic

    Public Sub GetDODANameSplit(IEDName As String, SignalPath As cPath, ByRef DOName As String, ByRef DAName As String)
        ' Splits a signal's full dotted path into the part up to the FC-bearing attribute (DOName)
        ' and the part from it on (DAName). Example: segments PhV, phsA, cVal, mag, f with FC
        ' "MX": phsA has no fc and is followed through its type, and cVal has fc "MX", so DOName
        ' becomes "PhV.phsA" and DAName "cVal.mag.f". If no segment matches the FC, the whole path
        ' goes to DOName and DAName is "".
        Dim StoredDONameBuilder As New StringBuilder
        Dim StoredDANameBuilder As New StringBuilder
        Dim IsFCFound As Boolean = False
        Dim ObjectIndex As Integer = 0
        Dim CurrentFC As String = SignalPath.FC
        Dim DOTypeRef As String = ""
        Dim DOAttributeRefNode As XPathNavigator
        ' Same joining rule as GetDataElementType: the DA separator is added only when
        ' SignalPath.DAName is not empty.
        Dim DONames As String() = (SignalPath.DOName & IIf(Not String.IsNullOrEmpty(SignalPath.DAName), ".", "") & SignalPath.DAName).Split("."c)
        Dim DONamescount As Integer = DONames.Length - 1
        Dim LNType As String = GetLogicalNodeTemplate(IEDName, SignalPath)
        Dim FCDAAttributeNode As XPathNavigator

        If Not String.IsNullOrEmpty(LNType) Then
            ' The first segment is resolved as a DO of the LN type; without it, IsFCFound stays
            ' False and the fallback branch below puts everything in DOName.
            FCDAAttributeNode = m_Navigator.SelectSingleNode(
                                                            AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & LNType & """]" _
                                                                               & "/DO[@name=""" & DONames(0) & """]"),
                                                                                m_NamepaceManager)

            If FCDAAttributeNode IsNot Nothing Then
                DOTypeRef = FCDAAttributeNode.GetAttribute("type", "")

                ' Index 0 is the DO itself, so the search for the FC starts at the second segment.
                For Index As Integer = 1 To DONamescount
                    DOAttributeRefNode = m_Navigator.SelectSingleNode(
                                                AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DOTypeRef & """]/SDO[@name=""" & DONames(Index) & """] | " _
                                                       & "./SCL/DataTypeTemplates/DOType[@id=""" & DOTypeRef & """]/DA[@name=""" & DONames(Index) & """] | " _
                                                       & "./SCL/DataTypeTemplates/DAType[@id=""" & DOTypeRef & """]/BDA[@name=""" & DONames(Index) & """]"),
                                                        m_NamepaceManager)

                    If DOAttributeRefNode IsNot Nothing Then
                        ' The first segment whose fc attribute equals SignalPath.FC marks where
                        ' the DA part begins; later segments are not checked.
                        If String.Equals(DOAttributeRefNode.GetAttribute("fc", ""), CurrentFC) Then
                            ObjectIndex = Index
                            IsFCFound = True
                            Exit For
                        End If
                        ' A node with a different or no fc is descended through its type, which
                        ' may be a DOType (SDO) or a DAType (Struct DA).
                        DOTypeRef = DOAttributeRefNode.GetAttribute("type", "")
                    Else
                        Exit For
                    End If
                Next
            End If
        End If
        ' The output strings are rebuilt from the segments with "." separators, and the trailing
        ' dot is trimmed.
        If IsFCFound Then
            For Index As Integer = 0 To ObjectIndex - 1
                StoredDONameBuilder.Append(DONames(Index) + ".")
            Next

            For Index As Integer = ObjectIndex To DONamescount
                StoredDANameBuilder.Append(DONames(Index) + ".")
            Next

            DOName = StoredDONameBuilder.ToString.TrimEnd("."c)
            DAName = StoredDANameBuilder.ToString.TrimEnd("."c)

        Else
            ' Fallback: the whole path, DA part included, becomes DOName.
            For Index As Integer = 0 To DONamescount
                StoredDONameBuilder.Append(DONames(Index) + ".")
            Next
            DOName = StoredDONameBuilder.ToString.TrimEnd("."c)
            DAName = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns the FC of the first SDO, DA or BDA along SignalPath whose fc attribute is set,
    ''' following the type of each segment without one. Example: PhV.phsA.cVal.mag: phsA has no fc,
    ''' so its type is followed; cVal has fc "MX", so "MX" is returned and mag is never checked. A
    ''' lone DO name, an unresolved segment, or a path with no fc anywhere gives "".
    ''' </summary>
    Public Function GetDataElementFC(IEDName As String, SignalPath As cPath) As String
        Dim DOTypeRef As String = String.Empty
        Dim ElementFC As String = String.Empty
        Dim IsDODA As Boolean = True

        Dim TypeRefNode As XPathNavigator = Nothing

        'Find the LN type ID for the IED and LD and LN concerned
        Dim LNType As String = GetLogicalNodeTemplate(IEDName, SignalPath)
        If Not String.IsNullOrEmpty(LNType) Then
            'Find if the Signal is of type struct or enum or a basic type
            'Find the DO type
            'Copy the DOName portion belonging to the SDO to navigation tree by skipping the DO portion
            Dim DONames As String() = (SignalPath.DOName & IIf(Not String.IsNullOrEmpty(SignalPath.DAName), ".", "") & SignalPath.DAName).Split("."c)

            For Each DOName In DONames
                'Select the @type of the DO in the LNodeType
                If IsDODA Then
                    ' The first segment is looked up as a DO of the LN type to obtain the DOType
                    ' id that starts the walk.
                    TypeRefNode = m_Navigator.SelectSingleNode(
                                                AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & LNType & """]/DO[@name=""" & DOName & """]/@type"),
                                                m_NamepaceManager)
                    If TypeRefNode IsNot Nothing Then
                        'Retrieve the type ID holding all the Data attributes for the DO
                        DOTypeRef = TypeRefNode.Value
                    Else
                        ElementFC = String.Empty
                        Exit For
                    End If

                    IsDODA = False
                Else
                    'Select the DA node given either its type or its FC
                    'Copy the FC in case there is another structure. Else return the last one
                    Dim DANode As XPathNavigator = m_Navigator.SelectSingleNode(
                                                            AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DOTypeRef & """]/SDO[@name=""" & DOName & """] | " _
                                                        & "./SCL/DataTypeTemplates/DOType[@id=""" & DOTypeRef & """]/DA[@name=""" & DOName & """] | " _
                                                        & "./SCL/DataTypeTemplates/DAType[@id=""" & DOTypeRef & """]/BDA[@name=""" & DOName & """]"),
                                                            m_NamepaceManager)
                    If DANode IsNot Nothing Then
                        ' GetAttribute returns an empty string when fc is absent, which is how
                        ' SDOs and BDAs are told apart from FC-bearing DAs.
                        ElementFC = DANode.GetAttribute("fc", "")
                        'Search of a particular FC to return if the DO is a struct
                        If (Not String.IsNullOrEmpty(ElementFC)) Then
                            Return (ElementFC)
                        Else
                            ' The type of an SDO names a DOType and that of a BDA or Struct names
                            ' a DAType; the union query on the next segment covers both.
                            DOTypeRef = DANode.GetAttribute("type", "")
                        End If
                    Else
                        ElementFC = String.Empty
                        Exit For
                    End If
                End If
            Next
        End If

        ' Reached only when no segment carried an fc or a lookup failed.
        Return (ElementFC)
    End Function

    ''' <summary>
    ''' Picks the smallest signed width that holds every ord of the EnumType. MinVal and MaxVal both
    ''' start at 0, so the range always includes 0, and an unknown or empty enum gives ENUM_INT8.
    ''' Example: ords 0 to 200 give a maximum of 200, above 127, so ENUM_INT16 is returned; ords -1
    ''' to 5 give ENUM_INT8.
    ''' </summary>
    Public Function DetermineEnumerationSize(EnumType As String) As ENUM_SIZE
        'Getting min value of ENUM
        Dim MinVal As Int64 = 0
        Dim MaxVal As Int64 = 0

        Dim EnumValueSetIterator As XPathNodeIterator = m_Navigator.Select(
            AppendNamespace("./SCL/DataTypeTemplates/EnumType[@id=""" & EnumType & """]/EnumVal/@ord"), m_NamepaceManager)

        For Each EnumeratedValue As XPathNavigator In EnumValueSetIterator
            Dim ord As Int64 = EnumeratedValue.ValueAsLong

            ' ElseIf is enough here: a value below MinVal is below 0 and so cannot also exceed
            ' MaxVal, which is never below 0.
            If (ord < MinVal) Then
                MinVal = ord
            ElseIf (ord > MaxVal) Then
                MaxVal = ord
            End If
        Next

        ' The bounds are the signed 8-bit and 16-bit ranges; anything wider falls to 32 bits.
        If ((MinVal >= -128L) And (MaxVal <= 127L)) Then
            Return (ENUM_SIZE.ENUM_INT8)
        ElseIf ((MinVal >= -32768L) And (MaxVal <= 32767L)) Then
            Return (ENUM_SIZE.ENUM_INT16)
        Else
            Return (ENUM_SIZE.ENUM_INT32)
        End If
    End Function

    Public Function DetermineEnumerationValue(EnumType As String, EnumValue As Integer) As String
        'This function returns the text of the enumeration value if it exists,
        'else the value itself
        Dim ReturnedValue As String = EnumValue.ToString()

        ' The text is the string value of the EnumVal element itself.
        Dim EnumValueXPathNode As XPathNavigator = m_Navigator.SelectSingleNode(
            AppendNamespace("./SCL/DataTypeTemplates/EnumType[@id=""" & EnumType & """]/EnumVal[@ord=""" & EnumValue.ToString & """]"), m_NamepaceManager)

        If (EnumValueXPathNode IsNot Nothing) Then
            ReturnedValue = EnumValueXPathNode.Value
        End If

        Return (ReturnedValue)

    End Function

    ''' <summary>
    ''' Reverse lookup from EnumVal text to its ord, with an exact, case-sensitive match on the
    ''' element text. It returns 0 both for text whose ord is 0 and for text that is not found.
    ''' </summary>
    Public Function DetermineEnumerationValue(EnumType As String, EnumValue As String) As Integer
        Dim Path As String = "./SCL/DataTypeTemplates/EnumType[@id=""" & EnumType & """]/EnumVal[.=""" & EnumValue & """]/@ord"
        Dim Val As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace(Path), m_NamepaceManager)

        ' ValueAsInt parses the ord attribute's value as an integer.
        If (Val IsNot Nothing) Then
            Return (Val.ValueAsInt)
        Else
            Return (0)
        End If
    End Function

    ''' <summary>
    ''' Lists every EnumVal of the EnumType in document order as ordinal/text pairs; an unknown id
    ''' gives an empty array.
    ''' </summary>
    Public Function ExtractEnumeratedType(EnumType As String) As cEnumAttr()
        Dim ValueList(-1) As cEnumAttr
        Dim Path As String = "./SCL/DataTypeTemplates/EnumType[@id=""" & EnumType & """]/EnumVal"
        Dim EnumValSet As XPathNodeIterator = m_Navigator.Select(AppendNamespace(Path), m_NamepaceManager)

        For Each EnumValXPathNode As XPathNavigator In EnumValSet
            ' The array grows by one slot per EnumVal, and the new last slot is filled below.
            ReDim Preserve ValueList(ValueList.Length)
            ValueList(ValueList.Length - 1) = New cEnumAttr
            ValueList(ValueList.Length - 1).Ordinal = CInt(EnumValXPathNode.GetAttribute("ord", ""))
            ValueList(ValueList.Length - 1).Text = EnumValXPathNode.Value
        Next
        Return (ValueList)
    End Function

    ''' <summary>
    ''' Finds every data set under the IED's LN0 elements that has an FCDA matching Signal.SCL_name.
    ''' Each match yields one reference holding the data set's name, description, location and
    ''' access point. It also records the 1-based position of the signal in the FCDA list and the
    ''' position of the FCDA matching PotentialQualityPath in the same data set, which may come
    ''' before or after the signal. Returns an empty array when nothing matches.
    ''' </summary>
    Public Function ExtractDataSetsThatContainASignalForGSE(IEDName As String, Signal As cPath, PotentialQualityPath As String) As cDataSet_reference()
        Dim DataSetReferences(-1) As cDataSet_reference
        Dim FCDAIndex As Integer
        Dim FIndex As Integer = 0
        Dim FcdaString As String
        Dim QualityDef As Boolean
        Dim SignalDef As Boolean
        Dim SignalIndex As Integer
        Dim QualityIndex As Integer

        ' The path covers all access points and LDevices of the IED but only LN0 elements whose
        ' inst attribute is present and empty.
        Dim DataSetList As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/AccessPoint/Server/LDevice" _
                                                                            & "/LN0[@inst=""""]/DataSet"),
                                                                            m_NamepaceManager)
        For Each DataSetXPathNode As XPathNavigator In DataSetList
            ' FCDA positions are counted from 1 within each data set, and the signal and quality
            ' flags are reset so that a quality entry is never paired across data sets.
            FCDAIndex = 1
            Dim FCDAListIterator As XPathNodeIterator = DataSetXPathNode.Select(AppendNamespace("./FCDA"), m_NamepaceManager)
            SignalDef = False
            QualityDef = False
            SignalIndex = 0
            QualityIndex = 0
            For Each FCDANode As XPathNavigator In FCDAListIterator
                'The following node was used to compute the signal path are these
                Dim LLN0 As String = FCDANode.GetAttribute("ldInst", "")
                ' The LN part is the plain concatenation prefix + lnClass + lnInst, for example
                ' "MMXU1", matching the form of SCL_name.
                Dim LN As String = FCDANode.GetAttribute("prefix", "") & FCDANode.GetAttribute("lnClass", "") & FCDANode.GetAttribute("lnInst", "")
                ' The FC segment is included only when the signal itself carries an FC, so signals
                ' with and without FC are compared in their own form.
                Dim FC As String = IIf(String.IsNullOrEmpty(Signal.FC), String.Empty, FCDANode.GetAttribute("fc", ""))
                Dim DO_Name As String = FCDANode.GetAttribute("doName", "")
                Dim DA_Name As String = FCDANode.GetAttribute("daName", "")
                Dim PeriodDO As String = IIf(String.IsNullOrEmpty(DO_Name), "", ".")
                Dim PeriodFC As String = IIf(String.IsNullOrEmpty(DA_Name), "", ".")
                Dim PeriodDA As String = IIf(String.IsNullOrEmpty(FC), "", ".")

                ' Example: ldInst "LD1", lnClass "MMXU", lnInst "1", fc "MX", doName "PhV.phsA",
                ' daName "cVal.mag.f" give "LD1/MMXU1.MX.PhV.phsA.cVal.mag.f"; with an empty
                ' Signal.FC, the result is "LD1/MMXU1.PhV.phsA.cVal.mag.f".
                FcdaString = LLN0 + "/" + LN + PeriodDA + FC + PeriodDO + DO_Name + PeriodFC + DA_Name
                ' Exact, case-sensitive comparison; each matching FCDA adds its own entry, so a
                ' signal listed twice in one data set yields two references.
                If FcdaString.Equals(Signal.SCL_name) Then
                    ReDim Preserve DataSetReferences(FIndex)
                    DataSetReferences(FIndex) = New cDataSet_reference
                    DataSetReferences(FIndex).Name = DataSetXPathNode.GetAttribute("name", "")
                    DataSetReferences(FIndex).Description = DataSetXPathNode.GetAttribute("desc", "")
                    ' =============================================
                    Dim DataSetParentLN As XPathNavigator = DataSetXPathNode.SelectSingleNode("..", m_NamepaceManager)
                    DataSetReferences(FIndex).DataSetLocation.LN.Inst = DataSetParentLN.GetAttribute("inst", "")
                    DataSetReferences(FIndex).DataSetLocation.LN.lnClass = DataSetParentLN.GetAttribute("lnClass", "")
                    DataSetReferences(FIndex).DataSetLocation.LN.Prefix = DataSetParentLN.GetAttribute("prefix", "")
                    ' LN0 elements may omit lnClass, so the location is filled in as LLN0 in that
                    ' case.
                    If DataSetParentLN.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(DataSetReferences(FIndex).DataSetLocation.LN.lnClass) Then
                        DataSetReferences(FIndex).DataSetLocation.LN.lnClass = "LLN0"
                    End If
                    ' DataSet sits under LN0, which sits under LDevice, so two levels up is the
                    ' logical device.
                    Dim DataSetLogicalDevice As XPathNavigator = DataSetXPathNode.SelectSingleNode("../..", m_NamepaceManager)
                    DataSetReferences(FIndex).DataSetLocation.LD.Inst = DataSetLogicalDevice.GetAttribute("inst", "")
                    ' Four levels up (LN0, LDevice, Server, AccessPoint) is the access point whose
                    ' name is recorded.
                    Dim DataSetAccessPoint As XPathNavigator = DataSetXPathNode.SelectSingleNode("../../../..", m_NamepaceManager)
                    DataSetReferences(FIndex).APName = DataSetAccessPoint.GetAttribute("name", "")
                    '==============================================
                    DataSetReferences(FIndex).Indexes.DataObjectIndex = FCDAIndex
                    SignalIndex = FIndex
                    SignalDef = True
                    FIndex += 1
                    ' A quality FCDA seen earlier in this data set is attached now; 0 means none
                    ' was seen yet, and a later quality match can still fill it in.
                    If QualityDef Then
                        DataSetReferences(SignalIndex).Indexes.QualityObjectIndex = QualityIndex
                    Else
                        DataSetReferences(SignalIndex).Indexes.QualityObjectIndex = 0
                    End If
                End If
                ' The quality path is compared with the same built string, so it must follow the
                ' same format and FC rule as the signal.
                If FcdaString.Equals(PotentialQualityPath) Then
                    QualityDef = True
                    QualityIndex = FCDAIndex
                    ' A quality FCDA placed after the signal updates only the most recent signal
                    ' reference in this data set.
                    If SignalDef Then
                        DataSetReferences(SignalIndex).Indexes.QualityObjectIndex = QualityIndex
                    End If
                End If
                FCDAIndex += 1
            Next
        Next
        Return (DataSetReferences)
    End Function

#End Region

End Class
