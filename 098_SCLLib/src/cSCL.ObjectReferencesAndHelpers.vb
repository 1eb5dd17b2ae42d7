' Answers queries about one IED's SCL document through XPath over the shared m_Navigator and
' m_NamepaceManager, and every query string goes through AppendNamespace before it is run. Object
' references travel as cPath values: LD instance, LN prefix, class and instance, and dotted DO and
' DA names. These are resolved to LN or LN0 elements and then walked down DOI, SDI and DAI
' children to read descriptions, values and configurable attributes. Size estimates resolve a
' dataset or element and pass each FCDA to a cASN1_Processing built for the IED. The type-template
' expansion and control-object search work together: the first builds a recursive
' cLogicalNode_contents tree and the second walks that tree.
Option Strict On

Imports System.Xml

Partial Public Class cSCL

    ''' <summary>
    ''' Shared, so a value set through any cSCL instance is seen by all of them.
    ''' </summary>
    Private Shared m_SCLFilename As String = String.Empty

#Region "min, max calculs"
    ' The ExtractConfigurableDataAttributes function extracts the configurable data attributes associated with
    ' a particular bay device. This procedure deals with SCL files carrying FennoZa configurable attributes.
    Public Function ExtractConfigurableDataAttributes(ByVal IEDName As String,
                                                      ByVal APName As String,
                                                      ByVal ControlObjects() As cControlObject) As cConfItem()
        ' One cPath is reused for every attribute found, and each stored item gets a clone of it.
        Dim phy_path As New cPath
        Dim ConfDA() As cConfItem = {}
        Dim CtlObjs() As cControlObject = If(ControlObjects Is Nothing, ExtractControlObjects(IEDName, APName), ControlObjects)

        ' Starting the XPATH marker to extract the controlblock that the above data attributes are
        ' associated with.
        Dim XPath As String = "./SCL/IED[@name=""" & IEDName & """]/" &
                              "AccessPoint[@name=""" & APName & """]/" &
                              "Server/LDevice/LN/Private[@type=""FennoZa-ConfigurableAttributes""] | " &
                              "./SCL/IED[@name=""" & IEDName & """]/" &
                              "AccessPoint[@name=""" & APName & """]/" &
                              "Server/LDevice/LN0/Private[@type=""FennoZa-ConfigurableAttributes""]"

        ' Matches each FennoZa-ConfigurableAttributes Private element under any LN or LN0 of the
        ' IED's access point, so the parent is the logical node and the grandparent is the
        ' LDevice.
        For Each CBNav As XPath.XPathNavigator In m_Navigator.Select(AppendNamespace(XPath), m_NamepaceManager)

            Dim LNNav As XPath.XPathNavigator = CBNav.SelectSingleNode("..", m_NamepaceManager)
            Dim LDNav As XPath.XPathNavigator = CBNav.SelectSingleNode("../..", m_NamepaceManager)

            phy_path.LD.Inst = LDNav.GetAttribute("inst", "")
            phy_path.LN.Prefix = LNNav.GetAttribute("prefix", "")
            phy_path.LN.lnClass = LNNav.GetAttribute("lnClass", "")
            phy_path.LN.Inst = LNNav.GetAttribute("inst", "")

            ' When the node has no lnClass attribute, it is named LLN0 so that its references
            ' match the LN0 convention used elsewhere.
            If String.IsNullOrEmpty(phy_path.LN.lnClass) Then phy_path.LN.lnClass = "LLN0"

            ' The Private element's text is a comma-separated list of data paths relative to the
            ' logical node, and empty entries from doubled commas are dropped.
            For Each sDO As String In CBNav.Value.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)

                phy_path.DOName = sDO

                ' extract the functional constraint of the data element to verify
                phy_path.FC = GetDataElementFC(IEDName, phy_path)

                ' discard the attribute if it is a control objects' configurable attribute.
                If (Not IsControlObject_ConfDA(CtlObjs, phy_path.MMS_name)) Then

                    ' The first segment becomes DOI, middle segments become SDI and the last
                    ' becomes DAI/Val, so "Pos.ctlModel" gives
                    ' ./DOI[@name="Pos"]/DAI[@name="ctlModel"]/Val and "A.b.c" inserts
                    ' SDI[@name="b"] between them.
                    Dim sDONames() As String = sDO.Split(CChar("."))

                    For I As Integer = 0 To sDONames.Length - 1
                        XPath = If(I = 0, "./DOI[@name=""" & sDONames(I) & """]/",
                                   If(I >= sDONames.Length - 1, XPath & "DAI[@name=""" & sDONames(I) & """]/Val",
                                      XPath & "SDI[@name=""" & sDONames(I) & """]/"))
                    Next I
                    ' The query is relative to the LN node; when nothing matches, the item is
                    ' still added with a Nothing value.
                    Dim tmpNav As XPath.XPathNavigator = LNNav.SelectSingleNode(AppendNamespace(XPath), m_NamepaceManager)
                    Dim Val As Object = Nothing
                    If tmpNav IsNot Nothing Then Val = tmpNav.Value
                    Array.Resize(ConfDA, ConfDA.Length + 1)
                    ConfDA(ConfDA.Length - 1) = New cConfItem(Val)
                    ConfDA(ConfDA.Length - 1).Configurable = True
                    ' The clone keeps this item's reference from changing when phy_path is
                    ' overwritten on the next iteration.
                    ConfDA(ConfDA.Length - 1).id = CType(phy_path.Clone, cPath)

                End If
            Next sDO
        Next CBNav

        ExtractConfigurableDataAttributes = ConfDA
    End Function

#End Region

    Public Function Get_ObjectReference_description(IEDName As String, APName As String, ObjRef As cPath) As String
        Dim res As String = String.Empty
        Dim root_xpath As String = "./SCL/IED[@name=""" & IEDName & """]/" &
                                   "AccessPoint[@name=""" & APName & """]/" &
                                   "Server/LDevice[@inst=""" & ObjRef.LD.Inst & """]/"
        Dim LogicalNpath As String
        Dim LogicalNNav As XPath.XPathNavigator
        Dim daNav As XPath.XPathNavigator

        ' LLN0 maps to the single LN0 element of the LDevice, and any other class is matched on
        ' class and instance, plus prefix only when one is given.
        If (ObjRef.LN.lnClass.Equals("LLN0")) Then
            LogicalNNav = m_Navigator.SelectSingleNode(AppendNamespace(root_xpath & "LN0"), m_NamepaceManager)
        Else
            LogicalNpath = CStr(IIf(String.IsNullOrEmpty(ObjRef.LN.Prefix),
                               "LN[@lnClass=""" & ObjRef.LN.lnClass & """][@inst=""" & ObjRef.LN.Inst & """]",
                               "LN[@prefix=""" & ObjRef.LN.Prefix & """][@lnClass=""" & ObjRef.LN.lnClass & """][@inst=""" & ObjRef.LN.Inst & """]"))
            LogicalNNav = m_Navigator.SelectSingleNode(AppendNamespace(root_xpath & LogicalNpath), m_NamepaceManager)
        End If

        ' With no DO name the logical node's own desc is returned, or an empty string when it has
        ' none.
        If String.IsNullOrEmpty(ObjRef.DOName) Then
            If LogicalNNav IsNot Nothing Then
                Dim tmp As String = LogicalNNav.GetAttribute("desc", "")
                If Not String.IsNullOrEmpty(tmp) Then res = tmp
            End If
        ElseIf LogicalNNav IsNot Nothing Then
            Dim DOXpath As String = "./DOI[@name=""" & ObjRef.DOName & """]/"
            Dim DO_desc_nav As XPath.XPathNavigator = LogicalNNav.SelectSingleNode(AppendNamespace(DOXpath & "@desc"), m_NamepaceManager)
            Dim DO_Desc As String = String.Empty
            If DO_desc_nav IsNot Nothing Then DO_Desc = DO_desc_nav.Value
            ' A dotted DA name such as "a.b.c" becomes SDI a / SDI b / DAI c, so the desc read
            ' below belongs to the deepest element; with no DA name it reads the DOI's own desc.
            If Not String.IsNullOrEmpty(ObjRef.DAName) Then
                ' extract the DAI's description
                Dim DApath() As String = ObjRef.DAName.Split(CChar("."))
                For I As Integer = 0 To DApath.Length - 1
                    DOXpath = If(I >= DApath.Length - 1, DOXpath & "DAI[@name=""" & DApath(I) & """]/", DOXpath & "SDI[@name=""" & DApath(I) & """]/")
                Next
            End If

            Dim DA_Desc_path As String = DOXpath & "@desc"
            daNav = LogicalNNav.SelectSingleNode(AppendNamespace(DA_Desc_path), m_NamepaceManager)
            If daNav IsNot Nothing Then
                If daNav.Value IsNot Nothing Then
                    res = daNav.Value
                End If
            End If

            ' If there was no description for the DAI then revert to the DO's description.
            If String.IsNullOrEmpty(res) Then If Not String.IsNullOrEmpty(DO_Desc) Then res = DO_Desc
        End If

        Get_ObjectReference_description = res
    End Function

    Public Function Get_ObjectReference_value(IEDName As String, APName As String, ObjRef As cPath) As String
        Dim res As String = String.Empty
        Dim root_xpath As String = "./SCL/IED[@name=""" & IEDName & """]/" &
                                   "AccessPoint[@name=""" & APName & """]/" &
                                   "Server/LDevice[@inst=""" & ObjRef.LD.Inst & """]/"
        Dim LogicalNpath As String
        Dim LogicalNNav As XPath.XPathNavigator
        Dim valNav As XPath.XPathNavigator

        ' Resolves the logical node in the same way as Get_ObjectReference_description.
        If (ObjRef.LN.lnClass.Equals("LLN0")) Then
            LogicalNNav = m_Navigator.SelectSingleNode(AppendNamespace(root_xpath & "LN0"), m_NamepaceManager)
        Else
            LogicalNpath = CStr(IIf(String.IsNullOrEmpty(ObjRef.LN.Prefix),
                               "LN[@lnClass=""" & ObjRef.LN.lnClass & """][@inst=""" & ObjRef.LN.Inst & """]",
                               "LN[@prefix=""" & ObjRef.LN.Prefix & """][@lnClass=""" & ObjRef.LN.lnClass & """][@inst=""" & ObjRef.LN.Inst & """]"))
            LogicalNNav = m_Navigator.SelectSingleNode(AppendNamespace(root_xpath & LogicalNpath), m_NamepaceManager)
        End If

        ' With no DO name this returns the logical node's desc attribute, not a Val.
        If String.IsNullOrEmpty(ObjRef.DOName) Then
            If LogicalNNav IsNot Nothing Then
                Dim tmp As String = LogicalNNav.GetAttribute("desc", "")
                If Not String.IsNullOrEmpty(tmp) Then res = tmp
            End If
        ElseIf LogicalNNav IsNot Nothing Then
            Dim DOXpath As String = "./DOI[@name=""" & ObjRef.DOName & """]/"
            ' Builds SDI and DAI steps from the dotted DA name as in the description lookup;
            ' without a DA name, Val is read directly under the DOI.
            If Not String.IsNullOrEmpty(ObjRef.DAName) Then
                ' extract the DAI's value
                Dim DApath() As String = ObjRef.DAName.Split(CChar("."))
                For I As Integer = 0 To DApath.Length - 1
                    DOXpath = If(I >= DApath.Length - 1, DOXpath & "DAI[@name=""" & DApath(I) & """]/", DOXpath & "SDI[@name=""" & DApath(I) & """]/")
                Next
            End If

            Dim DA_Val_path As String = DOXpath & "Val"
            valNav = LogicalNNav.SelectSingleNode(AppendNamespace(DA_Val_path), m_NamepaceManager)
            If valNav IsNot Nothing Then
                If valNav.Value IsNot Nothing Then
                    res = valNav.Value
                End If
            End If
        End If

        Get_ObjectReference_value = res
    End Function

    Public Function Calculate_approximate_dataset_size(ByVal IEDName As String, ByVal APName As String, ByVal LDName As String, ByVal LNName As String, ByVal DatasetName As String) As Integer
        ' Stays -1 when the logical node or dataset cannot be found, or when the dataset has no
        ' FCDA entries; otherwise it is the sum of the per-entry estimates.
        Dim res As Integer = -1
        Dim LDID As New cLogicalDeviceID
        LDID.Inst = LDName
        ' LNName is matched against the SCL_name of the LDevice's logical nodes, and LDName is
        ' used as the LD instance.
        Dim LNID As cLogicalNodeID = Derive_LN_ID(IEDName, APName, LDName, LNName)

        If LNID IsNot Nothing Then
            Dim DSDef As cDataSet_definition = Extract_Dataset_definition(IEDName, APName, LDID, LNID, DatasetName)
            If DSDef IsNot Nothing Then
                Dim ASN1 As New cASN1_Processing(Me, IEDName)
                For Each FCDA As cPath In DSDef.FCDA_elements
                    ' The first entry turns the not-found marker into a running total that starts
                    ' at zero.
                    If res = -1 Then res = 0
                    ' The most specific level present picks the estimate: a DA name counts that
                    ' attribute, a DO name alone counts the whole data object, and neither counts
                    ' the functional-constraint group.
                    If Not String.IsNullOrEmpty(FCDA.DAName) Then
                        res += ASN1.Get_ASN1_byte_count_for_DA(FCDA)
                    ElseIf Not String.IsNullOrEmpty(FCDA.DOName) Then
                        res += ASN1.Get_ASN1_byte_count_for_DO(FCDA)
                    Else
                        res += ASN1.Get_ASN1_byte_count_for_FC(FCDA)
                    End If
                Next FCDA
            End If
        End If

        Return res
    End Function

    Public Function Calculate_approximate_data_element_size(ByVal IEDName As String, ByVal ObjectReference As cPath) As Integer
        Dim ASN1 As New cASN1_Processing(Me, IEDName)

        ' An element of basic type is counted as a single attribute even when only a DO name is
        ' set, so it never falls through to the DO or FC estimates.
        If Is_ObjRef_a_basic_datatype(IEDName, ObjectReference) Then
            Return ASN1.Get_ASN1_byte_count_for_DA(ObjectReference)
        End If
        If Not String.IsNullOrEmpty(ObjectReference.DOName) Then
            Return ASN1.Get_ASN1_byte_count_for_DO(ObjectReference)
        End If
        Return ASN1.Get_ASN1_byte_count_for_FC(ObjectReference)
    End Function

    Public Function Get_LogicalNode_signal_path(ByVal IEDName As String, ByVal APName As String, ByVal LDName As String, ByVal LNName As String) As cPath
        ' Stays Nothing when the logical node is not found; otherwise only the LD and LN parts of
        ' the path are set.
        Dim res As cPath = Nothing
        Dim LNID As cLogicalNodeID = Derive_LN_ID(IEDName, APName, LDName, LNName)

        If LNID IsNot Nothing Then
            res = New cPath
            res.LD.Inst = LDName
            res.LN.Prefix = LNID.Prefix
            res.LN.lnClass = LNID.lnClass
            res.LN.Inst = LNID.Inst
        End If

        Return res
    End Function

    Public Function Is_ObjRef_a_basic_datatype(ByVal IEDName As String, ByVal ObjRef As cPath) As Boolean
        Dim res As Boolean

        ' A reference with neither DO nor DA name points at a whole logical node and so never
        ' counts as basic.
        If String.IsNullOrEmpty(ObjRef.DOName) AndAlso String.IsNullOrEmpty(ObjRef.DAName) Then
            res = False
        Else
            Dim sKind As String = String.Empty
            Dim sDetail As String = String.Empty
            Dim sUnused As String = String.Empty
            Dim sType As String = GetDataElementType(IEDName, ObjRef, sKind, sDetail)

            ' Any non-empty kind returned by GetDataElementType counts as basic without checking
            ' the type name.
            If Not String.IsNullOrEmpty(sKind) Then
                res = True
            Else
                ' Type names are compared exactly and case-sensitively against this fixed list;
                ' any other name, including an empty one, gives False.
                Select Case sType
                    Case "BOOLEAN", "INT8", "INT16", "INT24", "INT32", "INT128",
                         "INT8U", "INT16U", "INT24U", "INT32U", "FLOAT32", "FLOAT64",
                         "Enum", "Dbpos", "Tcmd", "Quality", "Timestamp",
                         "VisString32", "VisString64", "VisString129", "VisString255",
                         "Octet64", "Unicode255", "Check", "EntryTime"
                        res = True
                    Case Else
                        res = False
                End Select
            End If
        End If

        Return res
    End Function

#Region "GetMeasurementsLimit"
    Public Function GetMeasurementsLimit(ByVal IEDName As String, ByVal APName As String) As MeasurementsLimit()
        Dim MeasurementsLimitList() As MeasurementsLimit = {}
        Dim strType As String = "ConfigurableAttributes"
        Dim Position As Integer = 0
        Dim strNameSDI As String = "rangeC"
        ' Finds every ConfigurableAttributes Private element under an SDI named rangeC at any
        ' depth below any LDevice of the access point.
        Dim XPath As String = "./SCL/IED[@name=""" & IEDName & """]/" &
                              "AccessPoint[@name=""" & APName & """]/" &
                              "Server/LDevice//SDI[@name=""" & strNameSDI & """]/Private[@type=""" + strType + """ ]"
        Dim iter As System.Xml.XPath.XPathNodeIterator = m_Navigator.Select(AppendNamespace(XPath), m_NamepaceManager)

        ' The result array is sized from the match count before iterating, so each match fills
        ' exactly one slot in document order.
        Array.Resize(MeasurementsLimitList, iter.Count)

        While iter.MoveNext()
            Dim iGrandDaddy As XPath.XPathNavigator = iter.Current
            Dim Name As String = String.Empty

            MeasurementsLimitList(Position) = New MeasurementsLimit
            With MeasurementsLimitList(Position)

                If iGrandDaddy Is Nothing Then
                Else
                    ' Expects text such as "min:10,max:100"; Substring(4) takes everything after
                    ' the first four characters and assumes the tag starts the item, so " min: 5"
                    ' would not yield 5.
                    Dim strArray() As String = Split(iGrandDaddy.Value, ",")
                    For Each item In strArray
                        If (item.Contains("min:")) Then
                            .MinLimit = item.Substring(4).Trim()
                        ElseIf (item.Contains("max:")) Then
                            .MaxLimit = item.Substring(4).Trim()
                        End If
                    Next
                End If

                ' Walks up from the Private element to its LDevice, prepending parts to build a
                ' path name, and the rangeC SDI itself is skipped.
                Do Until (iGrandDaddy.Name = "LDevice")
                    iGrandDaddy = getParentNode(iGrandDaddy)
                    ' Example: LDevice inst LD0, LN MMXU inst 1, DOI A, SDI phsA, SDI rangeC
                    ' builds ".phsA", then "\A.phsA", then "MMXU1\A.phsA", then
                    ' "LD0\MMXU1\A.phsA".
                    Select Case iGrandDaddy.Name
                        Case "SDI"
                            If (iGrandDaddy.GetAttribute("name", "") <> "rangeC") Then
                                Name = If(Name Is Nothing, "." & iGrandDaddy.GetAttribute("name", ""), "." & iGrandDaddy.GetAttribute("name", "") & Name)
                            End If
                        Case "DOI"
                            Name = "\" & iGrandDaddy.GetAttribute("name", "") & Name
                        Case "LN"
                            Name = iGrandDaddy.GetAttribute("prefix", "") & iGrandDaddy.GetAttribute("lnClass", "") & iGrandDaddy.GetAttribute("inst", "") & Name
                        Case "LN0"
                            Name = iGrandDaddy.GetAttribute("prefix", "") & iGrandDaddy.GetAttribute("lnClass", "") & iGrandDaddy.GetAttribute("inst", "") & Name
                        Case "LDevice"
                            Name = iGrandDaddy.GetAttribute("inst", "") & "\" & Name
                    End Select
                Loop
                .Name = Name
            End With
            Position = Position + 1
        End While
        GetMeasurementsLimit = MeasurementsLimitList
    End Function

    ''' <summary>
    ''' MoveToParent moves the navigator passed in, so the caller's navigator itself now points at
    ''' the parent, and the same instance is returned; Nothing is returned when it has no parent.
    ''' </summary>
    Public Function getParentNode(ByVal currentnode As XPath.XPathNavigator) As XPath.XPathNavigator
        If (currentnode.MoveToParent()) Then
            Return currentnode
        End If
        Return Nothing
    End Function
#End Region

    ' auxiliary function which generates a specialized SCL XPath query
    Private Function AppendNamespace(ByVal XPath As String) As String
        Dim Prefix As String = String.Empty
        Dim pathtemplate As String = String.Format("/{0}:", "r")

        ' Attribute steps are hidden behind a placeholder so they stay unprefixed, and "/r:/" is
        ' collapsed back to "//" so descendant steps become "//r:name".
        AppendNamespace = XPath.Replace("/@", "<-#->").
                          Replace("/", pathtemplate).
                          Replace(pathtemplate.ToString & "/", "//").
                          Replace("<-#->", "/@")

        ' Example: ./SCL/IED[@name="A/B"]/@desc first becomes ./r:SCL/r:IED[@name="A/r:B"]/@desc,
        ' and the quoted value is then restored to "A/B".
        If AppendNamespace.Contains("""") Then
            ' we came across an XPath query with references on XML attributes. Make sure
            ' we did not apply any modification to these attributes.
            Dim strParams As String() = AppendNamespace.Split(""""c)

            AppendNamespace = String.Empty
            For I As Integer = 0 To strParams.Length - 1
                ' After splitting on double quotes, odd segments lie inside a quoted literal; this
                ' relies on balanced quotes and on values that contain no quote character.
                If I Mod 2 > 0 Then
                    AppendNamespace &= """" & strParams(I).Replace(pathtemplate, "/") & """"
                Else
                    AppendNamespace &= strParams(I)
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Same as the single-argument form but with a caller-chosen prefix, and without collapsing
    ''' "//", so "a//b" becomes "a/p:/p:b".
    ''' </summary>
    Private Function AppendNamespace(ByVal XPath As String, ByVal NameSpacePrefix As String) As String
        Dim Prefix As String = String.Empty
        Dim pathtemplate As String = String.Format("/{0}:", NameSpacePrefix)

        AppendNamespace = XPath.Replace("/@", "<-#->").
                          Replace("/", pathtemplate).
                          Replace("<-#->", "/@")

        If AppendNamespace.Contains("""") Then
            ' we came across an XPath query with references on XML attributes. Make sure
            ' we did not apply any modification to these attributes.
            Dim strParams As String() = AppendNamespace.Split(""""c)

            AppendNamespace = String.Empty
            For I As Integer = 0 To strParams.Length - 1
                If I Mod 2 > 0 Then
                    AppendNamespace &= """" & strParams(I).Replace(pathtemplate, "/") & """"
                Else
                    AppendNamespace &= strParams(I)
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Attrib.Element_type holds a template id; children are looked up first as DA and SDO entries
    ''' of a DOType with that id, and when there are none, as BDA entries of a DAType.
    ''' </summary>
    Private Sub Expand_LN_attribute_contents(ByRef Attrib As cLogicalNode_contents)
        Dim Idx As Integer = 0
        Dim sPath As String = "./SCL/DataTypeTemplates/DOType[@id=""" & Attrib.Element_type & """]/DA |" &
                              "./SCL/DataTypeTemplates/DOType[@id=""" & Attrib.Element_type & """]/SDO"
        Dim iter As System.Xml.XPath.XPathNodeIterator

        iter = m_Navigator.Select(AppendNamespace(sPath), m_NamepaceManager)
        If iter.Count = 0 Then
            sPath = "./SCL/DataTypeTemplates/DAType[@id=""" & Attrib.Element_type & """]/BDA"
            iter = m_Navigator.Select(AppendNamespace(sPath), m_NamepaceManager)
        End If

        ' Nodes is resized to the child count, and each child shares the parent's root node and
        ' starts from the parent's LD, LN, DO, DA and FC.
        Array.Resize(Attrib.Nodes, iter.Count)
        For Each da As System.Xml.XPath.XPathNavigator In iter
            Attrib.Nodes(Idx) = New cLogicalNode_contents(Attrib.Root_node)
            Attrib.Nodes(Idx).Name = da.GetAttribute("name", "")
            Attrib.Nodes(Idx).id.LD = Attrib.id.LD
            Attrib.Nodes(Idx).id.LN = Attrib.id.LN
            Attrib.Nodes(Idx).id.DOName = Attrib.id.DOName
            Attrib.Nodes(Idx).id.DAName = Attrib.id.DAName
            Attrib.Nodes(Idx).id.FC = Attrib.id.FC
            ' A DA child extends the dotted DA name and overrides the FC when it declares one; a
            ' Struct bType recurses into the DAType named by its type attribute, so Oper with BDA
            ' ctlVal yields "Oper.ctlVal".
            If (String.Equals(da.Name, "DA")) Then
                Dim SepDA As String = CStr(IIf(String.IsNullOrEmpty(Attrib.Nodes(Idx).id.DAName), "", "."))
                Dim FC As String = da.GetAttribute("fc", "")

                Attrib.Nodes(Idx).id.DAName = Attrib.Nodes(Idx).id.DAName & SepDA & da.GetAttribute("name", "")
                If Not String.IsNullOrEmpty(FC) Then Attrib.Nodes(Idx).id.FC = FC
                Attrib.Nodes(Idx).Element_type = da.GetAttribute("bType", "")
                If (String.Equals(Attrib.Nodes(Idx).Element_type, "Struct")) Then
                    Attrib.Nodes(Idx).Element_type = da.GetAttribute("type", "")
                    Me.Expand_LN_attribute_contents(Attrib.Nodes(Idx))
                End If
            ElseIf (String.Equals(da.Name, "SDO")) Then
                Dim SepDO As String = CStr(IIf(String.IsNullOrEmpty(Attrib.Nodes(Idx).id.DOName), "", "."))
                Attrib.Nodes(Idx).id.DOName = Attrib.Nodes(Idx).id.DOName & SepDO & da.GetAttribute("name", "")
                Attrib.Nodes(Idx).Element_type = da.GetAttribute("type", "")
                Me.Expand_LN_attribute_contents(Attrib.Nodes(Idx))
            Else
                Dim SepDA As String = CStr(IIf(String.IsNullOrEmpty(Attrib.Nodes(Idx).id.DAName), "", "."))

                Attrib.Nodes(Idx).id.DAName = Attrib.Nodes(Idx).id.DAName & SepDA & da.GetAttribute("name", "")
                Attrib.Nodes(Idx).Element_type = da.GetAttribute("bType", "")
                If (String.Equals(Attrib.Nodes(Idx).Element_type, "Struct")) Then
                    Attrib.Nodes(Idx).Element_type = da.GetAttribute("type", "")
                    Me.Expand_LN_attribute_contents(Attrib.Nodes(Idx))
                End If
            End If
            Idx += 1
        Next
    End Sub

    ' The Find_Control_objects routine collects the control objects included within the Logical node.
    Private Sub Find_Control_objects(ByRef Attrib As cLogicalNode_contents,
                                     ByRef pObjs() As cControlObject)

        ' we reached the end of the logical node tree structure.
        If Attrib Is Nothing Then Return

        ' Any node under the FC "CO" marks its root node as a control object; pObjs must be an
        ' existing array, possibly empty, because its length is read.
        If String.Equals(Attrib.id.FC, "CO") Then
            Dim bFound As Boolean = False
            For Each Obj In pObjs
                ' Deduplicates by the root node's SCL name, so a data object with several CO
                ' attributes is added only once.
                If (String.Equals(Obj.id.SCL_name, Attrib.Root_node.id.SCL_name)) Then
                    bFound = True
                    Exit For
                End If
            Next
            If Not bFound Then
                Array.Resize(pObjs, pObjs.Length + 1)
                pObjs(pObjs.Length - 1) = New cControlObject
                pObjs(pObjs.Length - 1).id = Attrib.Root_node.id
                ' The stored id is the root node's id with its FC set to CO.
                pObjs(pObjs.Length - 1).id.FC = "CO"
            End If
        End If

        ' Recurses depth-first through the tree built by Expand_LN_attribute_contents.
        For Each nAttrib As cLogicalNode_contents In Attrib.Nodes
            Me.Find_Control_objects(nAttrib, pObjs)
        Next nAttrib
    End Sub

    Private Function Derive_LN_ID(ByVal IED As String, ByVal APName As String, ByVal LD_Inst As String, ByVal LN_Instance As String) As cLogicalNodeID

        ' Linear search that returns the first logical node whose SCL_name matches exactly.
        For Each lnID In GetLogicalNodes(IED, APName, LD_Inst)
            If (String.Equals(LN_Instance, lnID.SCL_name)) Then Return lnID
        Next lnID

        ' we didn't find the Logical node. Return Nothing
        Return Nothing

    End Function
    Private Function IsControlObject_ConfDA(ByVal CtlObjs() As cControlObject, ByVal ObjRef As String) As Boolean
        For Each obj As cControlObject In CtlObjs
            ' Tells whether the reference is the ctlModel or sboTimeout attribute of any known
            ' control object, compared by MMS name.
            If obj.ctlModel.id.MMS_name.Equals(ObjRef) Or obj.sboTimeout.id.MMS_name.Equals(ObjRef) Then Return True
        Next obj
        Return False
    End Function

End Class
