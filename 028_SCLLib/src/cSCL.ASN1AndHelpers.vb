' Sizes IEC 61850 data in ASN.1 byte counts, rewrites measurement limits in the SCL file and
' supplies XPath helpers for cSCL. cASN1_Processing expands a data object's type tree through
' Expand_LN_attribute_contents. It then gathers the leaf attributes that carry the requested
' functional constraint and adds their sizes to the structure overhead from
' Calculate_DO_structure_size. SetMeasurementsLimits reloads the SCL file into its own XmlDocument
' and finds each rangeC limit element. It rebuilds that element's LD\LN\DO.SDI path by walking up
' to LDevice, patches its min and max tokens, and saves the file in place. AppendNamespace
' rewrites plain XPath so that every element step carries a namespace prefix, which lets the
' queries run with m_NamepaceManager.
Option Strict Off
Imports System.Xml
Imports System.Xml.XPath
Imports CommonLib
Imports CommonLib.CompareNet35
Imports SCL_Language_handler
Imports System.IO
Imports System.Text
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core


Partial Public Class cSCL

    ''' <summary>
    ''' DetermineEnumerationSize returns one of these values, and Get_ASN1_byte_count_for_DA maps
    ''' them to 1, 2 or 4 content bytes.
    ''' </summary>
    Public Enum ENUM_SIZE
        ENUM_INT8
        ENUM_INT16
        ENUM_INT32
    End Enum

    ''' <summary>
    ''' Binds the parser to one IED name, so every type lookup made by this helper is resolved
    ''' within that IED.
    ''' </summary>
    Private Class cASN1_Processing
        Private m_Parser As cSCL
        Private m_IED As String

        Public Sub New(ByRef pSCL_Parser As cSCL, ByVal IEDName As String)
            m_Parser = pSCL_Parser
            m_IED = IEDName
        End Sub

        ''' <summary>
        ''' Returns the content size of a data attribute plus a fixed two bytes. For example, INT16
        ''' gives 2 + 2 = 4, and a type name not listed below gives 0 + 2 = 2.
        ''' </summary>
        Public Function Get_ASN1_byte_count_for_DA(ByRef DA As cPath) As Integer
            Dim intResult As Integer = 0
            Dim strEnumerators As String = String.Empty
            Dim strType As String = m_Parser.GetDataElementType(m_IED, DA, strEnumerators, "")

            ' A non-empty enumerator string after the lookup selects the enumeration branch, so
            ' the type name is ignored for enumerations.
            If Not String.IsNullOrEmpty(strEnumerators) Then
                'Determine enumeration size
                Select Case m_Parser.DetermineEnumerationSize(strEnumerators)
                    Case ENUM_SIZE.ENUM_INT8
                        intResult = 1
                    Case ENUM_SIZE.ENUM_INT16
                        intResult = 2
                    Case ENUM_SIZE.ENUM_INT32
                        intResult = 4
                End Select
            Else
                Select Case strType
                    Case "BOOLEAN", _
                         "INT8", _
                         "INT8U", _
                         "Enum", _
                         "Dbpos", _
                         "Tcmd", _
                         "Check"
                        intResult = 1
                    Case "INT16", "INT16U"
                        intResult = 2
                    Case "INT24", _
                         "INT24U", _
                         "Quality"
                        intResult = 3
                    Case "INT32", "INT32U"
                        intResult = 4
                    Case "FLOAT32"
                        ' FLOAT32 is counted as five content bytes here, which gives 7 with the
                        ' overhead.
                        intResult = 5
                    Case "FLOAT64", "Timestamp", "EntryTime"
                        intResult = 8
                    Case "INT128"
                        intResult = 16
                    Case "VisString32"
                        intResult = 32
                    Case "VisString64", "Octet64"
                        intResult = 64
                    Case "VisString129"
                        intResult = 129
                    Case "VisString255"
                        intResult = 255
                    Case "Unicode255"
                        intResult = 510
                End Select
            End If

            ' The two bytes are added to every attribute, including unrecognised types and
            ' enumerations whose size matched no case.
            Return intResult + 2
        End Function

        ''' <summary>
        ''' Sizes one data object for its functional constraint. The object is expanded into a
        ''' temporary tree with no root node, its matching leaves are summed, and the structure
        ''' overhead is added.
        ''' </summary>
        Public Function Get_ASN1_byte_count_for_DO(ByRef [DO] As cPath) As Integer
            Dim intResult As Integer = 0
            Dim strEnumerators As String = String.Empty
            Dim strType As String = m_Parser.GetDataElementType(m_IED, [DO], "", strEnumerators)

            ' When the lookup reports enumerators, that value becomes the element type used to
            ' find the template.
            If Not String.IsNullOrEmpty(strEnumerators) Then
                strType = strEnumerators
            End If

            Dim LN_attrib As New cLogicalNode_contents(Nothing)
            LN_attrib.Element_type = strType
            LN_attrib.id = [DO]

            ' The expansion has to run before collection, because the new node starts with no
            ' children and the collector would otherwise see it as a single leaf.
            Call m_Parser.Expand_LN_attribute_contents(LN_attrib)

            Dim arrDAs() As cPath = New cPath() {}
            Call Get_DAs_contained_in_DO(LN_attrib, arrDAs, [DO].FC)

            For Each DA As cPath In arrDAs
                ' Get_DAs_contained_in_DO already keeps only leaves with this FC, so every
                ' collected attribute passes this check.
                If String.Equals(DA.FC, [DO].FC) Then
                    intResult = intResult + Get_ASN1_byte_count_for_DA(DA)
                End If
            Next
            intResult = intResult + Calculate_DO_structure_size(LN_attrib, [DO].FC)

            Return intResult
        End Function

        ''' <summary>
        ''' Sizes all data objects of the logical node for one functional constraint. A structured
        ''' object adds its structure size plus 2. An unstructured object with matching leaves adds
        ''' 2, and an object with no matching leaves adds nothing. For example, an object reporting
        ''' structure size 2 with two INT32 leaves adds 2 + 2 + 6 + 6 = 16.
        ''' </summary>
        Public Function Get_ASN1_byte_count_for_FC(ByRef [DO] As cPath) As Integer
            Dim intTotalBytes As Integer = 0

            Dim LN_DefContent() As cLogicalNode_contents
            LN_DefContent = m_Parser.GetLogicalNodeContents(m_IED, [DO])
            Dim arrDAs() As cPath = New cPath() {}

            'Iterate through all defined data objects
            For Each LN_def As cLogicalNode_contents In LN_DefContent
                Dim pTmp() As cPath
                pTmp = New cPath() {}

                Call Get_DAs_contained_in_DO(LN_def, pTmp, [DO].FC)

                ' The leaf sizes are collected into arrDAs and summed after the loop, so this step
                ' counts only the per-object framing.
                Dim intContainerSize As Integer = Calculate_DO_structure_size(LN_def, [DO].FC)

                If intContainerSize > 0 Then
                    'If structured, include prefix bytes.. bitstring
                    intTotalBytes = intTotalBytes + intContainerSize + 2
                ElseIf pTmp.Length > 0 Then
                    intTotalBytes = intTotalBytes + 2
                End If

                If pTmp.Length > 0 Then
                    ' Grows the array and copies pTmp into the new tail, so leaves stay in the
                    ' order of their objects.
                    Array.Resize(arrDAs, arrDAs.Length + pTmp.Length)
                    Array.Copy(pTmp, 0, arrDAs, arrDAs.Length - pTmp.Length, pTmp.Length)
                End If
            Next

            For Each DA As cPath In arrDAs
                intTotalBytes = intTotalBytes + Get_ASN1_byte_count_for_DA(DA)
            Next

            Return intTotalBytes
        End Function

        ''' <summary>
        ''' Walks the tree depth-first and appends leaves whose FC equals Filter_FC in document
        ''' order. The array is passed ByRef because Array.Resize replaces the instance the caller
        ''' holds. Containers are never added, whatever their FC.
        ''' </summary>
        Private Sub Get_DAs_contained_in_DO(ByVal Attr As cLogicalNode_contents, ByRef pDA() As cPath, ByVal Filter_FC As String)
            If Attr.Nodes.Length = 0 Then
                If String.Equals(Attr.id.FC, Filter_FC) Then
                    Array.Resize(pDA, pDA.Length + 1)
                    pDA(pDA.Length - 1) = Attr.id
                End If
            Else
                For Each item As cLogicalNode_contents In Attr.Nodes
                    Call Get_DAs_contained_in_DO(item, pDA, Filter_FC)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns 0 for a leaf. A container adds two bytes when a nested container reports a size,
        ''' or when its own FC and that of a leaf child equal Filter_FC. Nested sizes are added on
        ''' top. Example: a struct holding one struct with a matching leaf gives 2 + 2 = 4.
        ''' </summary>
        Private Function Calculate_DO_structure_size(ByVal Attr As cLogicalNode_contents, ByVal Filter_FC As String) As Integer
            Dim intTotalBytes As Integer = 0
            Dim intContainerSize As Integer = 0
            Dim boolContainerIncluded As Boolean = False

            If Attr.Nodes.Length = 0 Then
                Return 0
            End If

            For Each node In Attr.Nodes
                'Evaluate node structure size
                If (node.Nodes.Length > 0) Then
                    intContainerSize = Calculate_DO_structure_size(node, Filter_FC)

                    If intContainerSize > 0 Then
                        intTotalBytes += intContainerSize
                        boolContainerIncluded = True
                    End If
                ElseIf String.Equals(Attr.id.FC, Filter_FC) AndAlso String.Equals(node.id.FC, Filter_FC) Then
                    boolContainerIncluded = True
                End If

            Next

            If boolContainerIncluded Then
                intTotalBytes += 2
            End If

            Return intTotalBytes
        End Function
    End Class

    ''' <summary>
    ''' Writes the MinLimit and MaxLimit of each MeasurementsLimit into the ConfigurableAttributes
    ''' Private element under a rangeC SDI. An element is updated when its rebuilt path equals the
    ''' limit's Name.
    ''' </summary>
    Public Sub SetMeasurementsLimits(IEDName As String, APName As String, ByRef MeasurementsLimits As MeasurementsLimit())
        Dim XpResult As XPathNodeIterator
        Dim m_PrivateNavigator As XPathNavigator
        Dim m_ResultNavigator As XPathNavigator
        Dim XMLLNDef As New XmlDocument
        Dim strEvaluatedPath As String = Nothing
        Dim ConfiguredAttributes As String = "ConfigurableAttributes"
        Dim rangeC As String = "rangeC"


        'Load the ConfiguredAttribute description 
        XMLLNDef.PreserveWhitespace = True
        XMLLNDef.Load(m_SCLFilename)
        m_PrivateNavigator = XMLLNDef.CreateNavigator

        ' The double slash finds rangeC SDIs at any depth below each LDevice of the resolved
        ' access point's server, and the "r" prefix is added to every element step.
        XpResult = m_PrivateNavigator.Select(AppendNamespace(String.Concat(GetAPConfigPath(IEDName, APName), "/Server/LDevice//SDI[@name=""", rangeC, """]/Private[@type=""", ConfiguredAttributes, """ ]"), "r"), m_NamepaceManager)

        While XpResult.MoveNext()
            m_ResultNavigator = XpResult.Current
            ' The clone stays on the Private element so its value can be edited later.
            ' GetParentNode moves m_ResultNavigator itself upward.
            Dim m_ResultNavigator_Clone As XPathNavigator = m_ResultNavigator.Clone
            strEvaluatedPath = String.Empty
            If XpResult.Current IsNot Nothing Then
                ' Builds the path from the innermost element outward, prepending at each level.
                ' Example: LDevice inst "LD0", LN lnClass "MMXU" inst "1", DOI "TotW" and SDI
                ' "mag" give ".mag", then "\TotW.mag", then "MMXU1\TotW.mag", then
                ' "LD0\MMXU1\TotW.mag".
                While Not m_ResultNavigator.Name = "LDevice"
                    m_ResultNavigator = GetParentNode(m_ResultNavigator)
                    Select Case m_ResultNavigator.Name
                        Case "SDI"
                            ' The rangeC SDI is the anchor of the query, so it is left out of the
                            ' path.
                            If Not m_ResultNavigator.GetAttribute("name", "") = rangeC Then
                                If strEvaluatedPath Is Nothing Then
                                    strEvaluatedPath = "." + m_ResultNavigator.GetAttribute("name", "")
                                Else
                                    strEvaluatedPath = "." + m_ResultNavigator.GetAttribute("name", "") + strEvaluatedPath
                                End If
                            End If
                        Case "DOI"
                            strEvaluatedPath = "\" + m_ResultNavigator.GetAttribute("name", "") + strEvaluatedPath
                        Case "LN"
                            strEvaluatedPath = m_ResultNavigator.GetAttribute("prefix", "") + m_ResultNavigator.GetAttribute("lnClass", "") + m_ResultNavigator.GetAttribute("inst", "") + strEvaluatedPath
                        Case "LN0"
                            strEvaluatedPath = m_ResultNavigator.GetAttribute("prefix", "") + m_ResultNavigator.GetAttribute("lnClass", "") + m_ResultNavigator.GetAttribute("inst", "") + strEvaluatedPath
                        Case "LDevice"
                            strEvaluatedPath = m_ResultNavigator.GetAttribute("inst", "") + "\" + strEvaluatedPath
                    End Select
                End While
                ' Every limit whose Name matches is applied in turn, so with duplicate names the
                ' last match decides the stored values.
                For Each ML As MeasurementsLimit In MeasurementsLimits
                    If ML.Name = strEvaluatedPath Then
                        Dim strTokens() As String
                        ' Replaces each whole comma-separated token that contains "min:" or "max:"
                        ' and keeps the other tokens. Example: "min:0,max:100,unit:W" with limits
                        ' 5 and 50 becomes "min:5,max:50,unit:W". A token holding both markers is
                        ' treated as min.
                        strTokens = Split(m_ResultNavigator_Clone.Value, ",", , CompareMethod.Binary)
                        Dim token As String
                        For i = 0 To strTokens.Length - 1
                            token = strTokens(i)
                            If token.Contains("min:") Then
                                strTokens(i) = String.Format("{0}{1}", "min:", ML.MinLimit)
                            ElseIf token.Contains("max:") Then
                                strTokens(i) = String.Format("{0}{1}", "max:", ML.MaxLimit)
                            End If
                        Next
                        ' Editing through the navigator of the loaded XmlDocument changes the
                        ' document itself, and that change is written out by the Save below.
                        m_ResultNavigator_Clone.SetValue(String.Join(",", strTokens))
                    End If
                Next
            End If
        End While
        ' Overwrites the source file with every change from all matches at once. m_Navigator is
        ' not refreshed by this save.
        XMLLNDef.Save(m_SCLFilename)
    End Sub

    ''' <summary>
    ''' Moves the given navigator in place and returns that same instance, or Nothing when it is
    ''' already at the root.
    ''' </summary>
    Function GetParentNode(ByVal currentnode As XPathNavigator) As XPathNavigator
        If currentnode.MoveToParent Then
            Return currentnode
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Includes the dot, for example ".SCD" for a file ending in ".scd", and gives an empty string
    ''' when the name has no extension.
    ''' </summary>
    Public Function GetSCLFileExtension() As String
        Return Path.GetExtension(m_SCLFilename).ToUpperInvariant
    End Function

    Private Function AppendNamespace(ByVal XPath As String) As String
        Dim strResult As String = String.Empty
        Dim strNS_Prefix As String = String.Format("/{0}:", "r")

        strResult = XPath

        'Replace the @ tags and change them such that they point to the parent node
        strResult = strResult.Replace("/@", "<-#->")

        'Rewrite xpath such that the namespace prefix is added
        strResult = strResult.Replace("/", strNS_Prefix)

        'Fix defs incorreclty defined as..  "//"
        strResult = strResult.Replace(strNS_Prefix & "/", "//")

        'Change the attribute specifiers back.
        strResult = strResult.Replace("<-#->", "/@")

        'Finally replace inner specifiers
        If strResult.Contains("""") Then
            Dim arrTokens As String() = strResult.Split(CType("""", Char))
            Dim I As Integer

            strResult = String.Empty

            ' Even tokens lie outside quotes and odd tokens lie inside, so only the slashes in
            ' quoted literals get their prefixes removed.
            For I = 0 To arrTokens.Length - 1
                If I Mod 2 = 0 Then
                    strResult = strResult + arrTokens(I)
                Else
                    strResult = strResult + """" + arrTokens(I).Replace(strNS_Prefix, "/") + """"
                End If
            Next
        End If

        Return strResult
    End Function

    ''' <summary>
    ''' Works like the one-argument overload but takes the prefix from the caller. The prefix has to
    ''' be one that the namespace manager given with the query resolves.
    ''' </summary>
    Private Function AppendNamespace(ByVal XPath As String, ByVal NameSpacePrefix As String) As String
        Dim strResult As String = String.Empty
        Dim strNS_Prefix As String = String.Format("/{0}:", NameSpacePrefix)

        strResult = XPath

        'Replace the @ tags and change them such that they point to the parent node
        strResult = strResult.Replace("/@", "<-#->")

        'Rewrite xpath such that the namespace prefix is added
        strResult = strResult.Replace("/", strNS_Prefix)

        'Fix defs incorreclty defined as..  "//"
        strResult = strResult.Replace(strNS_Prefix & "/", "//")

        'Change the attribute specifiers back.
        strResult = strResult.Replace("<-#->", "/@")

        'Finally replace inner specifiers
        If strResult.Contains("""") Then
            Dim arrTokens As String() = strResult.Split(CType("""", Char))
            Dim I As Integer

            strResult = String.Empty

            For I = 0 To arrTokens.Length - 1
                If I Mod 2 = 0 Then
                    strResult = strResult + arrTokens(I)
                Else
                    strResult = strResult + """" + arrTokens(I).Replace(strNS_Prefix, "/") + """"
                End If
            Next
        End If


        Return strResult
    End Function

    ''' <summary>
    ''' Fills Attrib.Nodes from the DOType named by Element_type, taking its DA and SDO children, or
    ''' from the DAType's BDA children when no DOType matches. Struct attributes and SDOs recurse,
    ''' so the whole tree down to basic types is built.
    ''' </summary>
    Private Sub Expand_LN_attribute_contents(ByRef Attrib As cLogicalNode_contents)
        Dim intSubNodeIdx As Integer = 0
        Dim DA_Objects As XPathNodeIterator

        DA_Objects = Me.m_Navigator.Select(AppendNamespace(String.Concat("./SCL/DataTypeTemplates/DOType[@id=""" + Attrib.Element_type + """]/DA |",
                                                                         "./SCL/DataTypeTemplates/DOType[@id=""" + Attrib.Element_type + """]/SDO")), m_NamepaceManager)
        If DA_Objects.Count = 0 Then
            DA_Objects = Me.m_Navigator.Select(AppendNamespace("./SCL/DataTypeTemplates/DAType[@id=""" + Attrib.Element_type + """]/BDA"), m_NamepaceManager)
        End If

        ' With no matches this dimensions the array to -1, which gives an empty array, so the node
        ' becomes a leaf.
        ReDim Preserve Attrib.Nodes(DA_Objects.Count - 1)
        For Each DA As XPathNavigator In DA_Objects
            ' Each child shares the parent's root node and starts from a copy of the parent's
            ' identifier fields, which are then extended.
            Attrib.Nodes(intSubNodeIdx) = New cLogicalNode_contents(Attrib.Root_node)
            Attrib.Nodes(intSubNodeIdx).Name = DA.GetAttribute("name", "")
            Attrib.Nodes(intSubNodeIdx).id.LD = Attrib.id.LD
            Attrib.Nodes(intSubNodeIdx).id.LN = Attrib.id.LN
            Attrib.Nodes(intSubNodeIdx).id.DOName = Attrib.id.DOName
            Attrib.Nodes(intSubNodeIdx).id.DAName = Attrib.id.DAName
            Attrib.Nodes(intSubNodeIdx).id.FC = Attrib.id.FC

            If String.Equals(DA.Name, "DA") Then
                ' A dot is added only after an existing name. For example, "Oper" followed by BDA
                ' "ctlVal" gives "Oper.ctlVal".
                Dim delimiter As String = CType(IIf(String.IsNullOrEmpty(Attrib.Nodes(intSubNodeIdx).id.DAName), String.Empty, "."), String)
                Dim FC As String = DA.GetAttribute("fc", "")
                Attrib.Nodes(intSubNodeIdx).id.DAName = Attrib.Nodes(intSubNodeIdx).id.DAName + delimiter + DA.GetAttribute("name", "")

                ' A DA takes its own fc when it has one. BDAs never set fc, so they keep the FC of
                ' their enclosing DA.
                If Not String.IsNullOrEmpty(FC) Then
                    Attrib.Nodes(intSubNodeIdx).id.FC = FC
                End If

                Attrib.Nodes(intSubNodeIdx).Element_type = DA.GetAttribute("bType", "")
                ' For a struct the type attribute names the DAType, so it replaces "Struct" before
                ' the recursion looks it up.
                If String.Equals(Attrib.Nodes(intSubNodeIdx).Element_type, "Struct") Then
                    Attrib.Nodes(intSubNodeIdx).Element_type = DA.GetAttribute("type", "")
                    Call Expand_LN_attribute_contents(Attrib.Nodes(intSubNodeIdx))
                End If
            ElseIf String.Equals(DA.Name, "SDO") Then
                Dim delimiter As String = CType(IIf(String.IsNullOrEmpty(Attrib.Nodes(intSubNodeIdx).id.DOName), String.Empty, "."), String)
                Attrib.Nodes(intSubNodeIdx).id.DOName = Attrib.Nodes(intSubNodeIdx).id.DOName + delimiter + DA.GetAttribute("name", "")
                Attrib.Nodes(intSubNodeIdx).Element_type = DA.GetAttribute("type", "")
                Call Expand_LN_attribute_contents(Attrib.Nodes(intSubNodeIdx))
            Else
                Dim delimiter As String = CType(IIf(String.IsNullOrEmpty(Attrib.Nodes(intSubNodeIdx).id.DAName), String.Empty, "."), String)
                Attrib.Nodes(intSubNodeIdx).id.DAName = Attrib.Nodes(intSubNodeIdx).id.DAName + delimiter + DA.GetAttribute("name", "")
                Attrib.Nodes(intSubNodeIdx).Element_type = DA.GetAttribute("bType", "")
                If String.Equals(Attrib.Nodes(intSubNodeIdx).Element_type, "Struct") Then
                    Attrib.Nodes(intSubNodeIdx).Element_type = DA.GetAttribute("type", "")
                    Call Expand_LN_attribute_contents(Attrib.Nodes(intSubNodeIdx))
                End If
            End If

            intSubNodeIdx = intSubNodeIdx + 1
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search that records one control object for each distinct root node holding any
    ''' node with FC "CO". Roots are compared by SCL_name, so further CO nodes under an already
    ''' recorded root add nothing. pObjs is ByRef because Array.Resize replaces it.
    ''' </summary>
    Private Sub Find_Control_objects(ByRef Attrib As cLogicalNode_contents, ByRef pObjs() As cControlObject)
        If Attrib Is Nothing Then Exit Sub

        If String.Equals(Attrib.id.FC, "CO") Then
            Dim blnAlreadyMapped As Boolean = False
            For Each ctlObj As cControlObject In pObjs
                If String.Equals(ctlObj.id.SCL_name, Attrib.Root_node.id.SCL_name) Then
                    blnAlreadyMapped = True
                    Exit For
                End If
            Next

            If Not blnAlreadyMapped Then
                Array.Resize(pObjs, pObjs.Length + 1)
                pObjs(pObjs.Length - 1) = New cControlObject
                pObjs(pObjs.Length - 1).id = Attrib.Root_node.id
                pObjs(pObjs.Length - 1).id.FC = "CO"
            End If

        End If

        'Navigate through all subnodes
        For Each LN_Node In Attrib.Nodes
            Call Find_Control_objects(LN_Node, pObjs)
        Next
    End Sub

    ''' <summary>
    ''' Linear search of the device's logical nodes by SCL_name. It returns the first match or
    ''' Nothing.
    ''' </summary>
    Private Function Derive_LN_ID(ByVal IED As String, ByVal APName As String, ByVal LD_Inst As String, ByVal LN_Instance As String) As cLogicalNodeID
        Dim LogicalNodes As cLogicalNodeID() = GetLogicalNodes(IED, APName, LD_Inst)

        For Each itm In LogicalNodes
            If String.Equals(LN_Instance, itm.SCL_name) Then Return itm
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' True when ObjRef equals the MMS name of the ctlModel or sboTimeout attribute of any control
    ''' object. Or evaluates both comparisons for each item.
    ''' </summary>
    Private Function IsControlObject_ConfDA(ByVal CtlObjs() As cControlObject, ByVal ObjRef As String) As Boolean
        For Each itm In CtlObjs
            If itm.ctlModel.id.MMS_name.Equals(ObjRef) Or itm.sboTimeout.id.MMS_name.Equals(ObjRef) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Builds the XPath of the access point. When it has a ServerAt with a non-empty apName, the
    ''' path points to that named access point of the same IED instead. Example: AP "S2" with
    ''' ServerAt apName "S1" yields the path for "S1".
    ''' </summary>
    Private Function GetAPConfigPath(ByVal IEDName As String, ByVal APName As String)
        Dim xPath As New Func(Of String, String, String)(Function(IED As String, AP As String) String.Concat("./SCL/IED[@name=""", IED, """]/AccessPoint[@name=""", AP, """]"))
        Dim APString = xPath(IEDName, APName)

        ' Resolved against m_Navigator, the navigator already held by the class, not against a
        ' fresh read of the file.
        Dim APServerAt As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace(String.Concat(APString, "/ServerAt")), m_NamepaceManager)
        If APServerAt IsNot Nothing Then
            Dim apName2 As String = APServerAt.GetAttribute("apName", "")
            If Not String.IsNullOrEmpty(apName2) Then APString = xPath(IEDName, apName2)
        End If
        Return APString
    End Function

End Class

''' <summary>
''' A UTF-8 encoding that reports its web name in upper case, for example "UTF-8" where the base
''' class gives "utf-8". Like the default UTF8Encoding constructor, it emits no byte-order mark.
''' </summary>
Public Class UpperCaseUTF8Encoding
    Inherits UTF8Encoding

    Private Shared m_UpperCaseUTF8Instance As UpperCaseUTF8Encoding = Nothing

    Overrides ReadOnly Property WebName As String
        Get
            Return MyBase.WebName.ToUpper()
        End Get
    End Property

    ''' <summary>
    ''' Creates the shared instance on first access and returns the same object on every later call.
    ''' </summary>
    Public Shared ReadOnly Property UpperCaseUTF8 As UpperCaseUTF8Encoding
        Get
            If m_UpperCaseUTF8Instance Is Nothing Then
                m_UpperCaseUTF8Instance = New UpperCaseUTF8Encoding()
            End If
            Return m_UpperCaseUTF8Instance
        End Get
    End Property

End Class
