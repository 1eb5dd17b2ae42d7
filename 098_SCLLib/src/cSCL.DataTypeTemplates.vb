' Resolves and counts data elements in an SCL configuration by walking its data type templates
' (LNodeType, DOType, DAType and EnumType), and reads data sets and control objects from the IED
' sections. Each lookup is an XPath query built by string concatenation, passed through
' AppendNamespace, and run against the shared m_Navigator with m_NamepaceManager. A signal path is
' resolved one dot-separated part at a time: the first part names a DO in the logical node type,
' and each later part names an SDO, DA or BDA inside the type found for the previous part. The
' counting methods recurse through SDOs and struct BDAs until they reach basic attributes. The
' enumeration helpers read EnumVal ord values and texts. The extraction methods collect results
' into arrays and then fill in details with the lookup methods.
Imports System.Xml.XPath

Partial Public Class cSCL

    ''' <summary>
    ''' Counts the leaf attributes in DOType ID that carry functional constraint FC. It first sums
    ''' the counts of each SDO by recursing on the SDO's type, then adds GetDACountForDAType for
    ''' every direct DA whose fc attribute equals FC. It returns 0 when no DOType has that id.
    ''' </summary>
    Public Function GetDACountInDOType(ByVal ID As String, ByVal FC As String) As UInteger
        Dim DACount As UInteger = 0
        Dim DONode As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & ID & """]"), m_NamepaceManager)
        If DONode IsNot Nothing Then
            Dim SubDataObjects As XPathNodeIterator = DONode.Select(AppendNamespace("./SDO"), m_NamepaceManager)
            ' The recursion passes the same FC down, so only DAs of that constraint are counted at
            ' any depth of nested SDOs.
            If SubDataObjects IsNot Nothing AndAlso SubDataObjects.Count > 0 Then
                For Each SDONode As XPathNavigator In SubDataObjects
                    'SDOs have no FC, count the DAs in the current SDO
                    DACount = DACount + GetDACountInDOType(SDONode.GetAttribute("type", ""), FC)
                Next
            End If
            ' The fc filter applies here only, because SDO elements carry no fc attribute and
            ' would be excluded by it.
            Dim DAList As XPathNodeIterator = DONode.Select(AppendNamespace("./DA[@fc=""" & FC & """]"), m_NamepaceManager)
            For Each DANode As XPathNavigator In DAList

                ' A struct DA adds the number of its basic leaves, not 1, so a DA of a struct type
                ' with three basic BDAs adds 3.
                DACount = DACount + GetDACountForDAType(DANode)

            Next
        End If
        Return DACount
    End Function

    ''' <summary>
    ''' Resolves DOName to a DOType id through LNType and counts its FC attributes. Only the first
    ''' two dot-separated parts are used, so "A.B" reads DO A's type and then its SDO B. An empty or
    ''' unresolved name returns 0.
    ''' </summary>
    Public Function GetDACountInDO(ByVal LNType As String, ByVal DOName As String, ByVal FC As String) As UInteger
        Dim LNTypeNode As XPathNavigator
        Dim LNTypequery As String
        Dim DOType As String = String.Empty
        Dim Count As UInteger = 0
        If Not String.IsNullOrEmpty(DOName) Then
            Dim doparts() As String = DOName.Split("."c)

            ' With two or more parts, a third or later part is not looked at.
            If doparts.GetLength(0) > 1 Then
                LNTypequery = "./SCL/DataTypeTemplates/LNodeType[@id=""" & LNType & """]/DO[@name=""" & doparts(0) & """]/@type"
                LNTypeNode = m_Navigator.SelectSingleNode(AppendNamespace(LNTypequery), m_NamepaceManager)
                'Get the first DO type
                If LNTypeNode IsNot Nothing Then
                    ' The SDO is looked up inside the DOType that the first DO part refers to, and
                    ' its type attribute becomes the DOType to count.
                    Dim SDONode As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & LNTypeNode.Value & """]/SDO[@name=""" & doparts(1) & """]"), m_NamepaceManager)
                    If SDONode IsNot Nothing Then
                        DOType = SDONode.GetAttribute("type", "")
                    End If
                End If
            Else
                LNTypequery = "./SCL/DataTypeTemplates/LNodeType[@id=""" & LNType & """]/DO[@name=""" & DOName & """]/@type"
                LNTypeNode = m_Navigator.SelectSingleNode(AppendNamespace(LNTypequery), m_NamepaceManager)
                If LNTypeNode IsNot Nothing Then
                    DOType = LNTypeNode.Value
                End If
            End If

            ' DOType stays empty when any step of the lookup fails, which leaves Count at 0.
            If Not String.IsNullOrEmpty(DOType) Then
                'Get all sub da with FC
                'Extension objects can not have sub Data object with a different FC
                'and only one Functional Constraint is foreseen
                Count = GetDACountInDOType(DOType, FC)
            End If

        End If
        Return Count
    End Function

    ''' <summary>
    ''' Counts the basic leaves under a DA or BDA node. A node whose bType is anything other than
    ''' "Struct", including a missing bType, counts as 1. A struct sums its BDAs recursively, so a
    ''' struct with one basic BDA and one nested struct of two basic BDAs counts 3. A null node or
    ''' an unknown DAType counts 0.
    ''' </summary>
    Public Function GetDACountForDAType(ByVal DANode As XPathNavigator) As UInteger
        Dim Count As UInteger = 0
        If DANode IsNot Nothing Then
            If Not String.Equals(DANode.GetAttribute("bType", ""), "Struct") Then
                Count = 1
            Else
                ' The struct's type attribute names the DAType whose BDA children are its members.
                Dim DATypeNode As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/DAType[@id=""" & DANode.GetAttribute("type", "") & """]"), m_NamepaceManager)
                If DATypeNode IsNot Nothing Then
                    Dim BDAList As XPathNodeIterator = DATypeNode.Select(AppendNamespace("./BDA"), m_NamepaceManager)
                    For Each BDANode As XPathNavigator In BDAList

                        Count = Count + GetDACountForDAType(BDANode)

                    Next
                End If
            End If

        End If


        Return Count
    End Function
    ''' <summary>
    '''  Get the D0 Type Node according to the Logical Node Type and DOName
    ''' </summary>
    ''' <param name="LNType">Type of the Logical Node</param>
    ''' <param name="DOName">Name of the Data Object</param>
    ''' <returns>The DO Type node</returns>
    ''' <remarks></remarks>
    Public Function GetDOTypeNode(ByVal LNType As String, ByVal DOName As String) As XPathNavigator
        Dim DOType As String = String.Empty
        Dim DoTypeNode As XPathNavigator = Nothing

        'Split the DOName if it contain '.'
        If Not String.IsNullOrEmpty(DOName) Then
            ' Splitting lets a nested name such as "A.B.C" be resolved as DO A followed by SDOs B
            ' and C. A name without dots gives stopIndex 0, and the loop below is skipped.
            Dim doparts() As String = DOName.Split("."c)
            Dim stopIndex As Integer = doparts.Length - 1

            Dim LNTypeNode As XPathNavigator, LNTypequery As String
            LNTypequery = "./SCL/DataTypeTemplates/LNodeType[@id=""" & LNType & """]/DO[@name=""" & doparts(0) & """]/@type"
            'Get the first DO type
            LNTypeNode = m_Navigator.SelectSingleNode(AppendNamespace(LNTypequery), m_NamepaceManager)
            If LNTypeNode IsNot Nothing Then
                DOType = LNTypeNode.Value
            End If

            ' This is the DOType of the first part. It is the result when there is no SDO part.
            DoTypeNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DOType & """]"), m_NamepaceManager)
            ' Each pass replaces DoTypeNode with the DOType of the next SDO. Once a lookup fails,
            ' the rest of the path is abandoned.
            For IndexSDO As Integer = 1 To stopIndex
                If DoTypeNode IsNot Nothing Then
                    Dim SDONode As XPathNavigator
                    SDONode = DoTypeNode.SelectSingleNode(AppendNamespace("./SDO[@name=""" & doparts(IndexSDO) & """]/@type"), m_NamepaceManager)
                    If SDONode IsNot Nothing Then


                        DOType = SDONode.Value

                    Else
                        ' An SDO name that is missing from the current DOType makes the whole
                        ' result Nothing, rather than returning the partially resolved parent
                        ' type.
                        DoTypeNode = Nothing
                        Exit For
                    End If
                    DoTypeNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DOType & """]"), m_NamepaceManager)
                End If
            Next

        End If

        Return DoTypeNode
    End Function
    ''' <summary>
    ''' Finds the DA or BDA element named by DAName inside the DO resolved by GetDOTypeNode. The
    ''' first DA part is taken from the DOType. Each further part is a BDA of the DAType that the
    ''' previous node's type attribute names. It returns Nothing if the DO, any DA part, or any
    ''' DAType is missing.
    ''' </summary>
    Public Function GetDANode(ByVal LNType As String, ByVal DOName As String, ByVal DAName As String) As XPathNavigator
        Dim DANode As XPathNavigator = Nothing

        Dim DoTypeNode = GetDOTypeNode(LNType, DOName)

        If DoTypeNode IsNot Nothing AndAlso Not String.IsNullOrEmpty(DAName) Then
            Dim daparts() As String = DAName.Split("."c)
            Dim stopIndex As Integer = daparts.Length - 1
            DANode = DoTypeNode.SelectSingleNode(AppendNamespace("./DA[@name=""" & daparts(0) & """]"), m_NamepaceManager)
            ' Once DANode becomes Nothing, the remaining iterations do nothing, so Nothing is
            ' returned.
            For i As Integer = 1 To stopIndex
                If DANode IsNot Nothing Then
                    Dim BDANode As XPathNavigator
                    Dim DATypenode As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/DAType[@id=""" & DANode.GetAttribute("type", "") & """]"), m_NamepaceManager)
                    If DATypenode IsNot Nothing Then
                        BDANode = DATypenode.SelectSingleNode(AppendNamespace("./BDA[@name=""" & daparts(i) & """]"), m_NamepaceManager)
                        DANode = BDANode
                    Else
                        ' A DA or BDA whose type has no DAType cannot have further members, so the
                        ' path fails here.
                        DANode = Nothing
                    End If

                End If
            Next
        End If

        Return DANode

    End Function
    Public Function GetDACountInDA(ByVal LNType As String, ByVal DOName As String, ByVal DAName As String) As UInteger
        ' The FC is not used on this path. A basic DA counts 1, and a struct DA counts its leaves.
        Return GetDACountForDAType(GetDANode(LNType, DOName, DAName))
    End Function

    ''' <summary>
    ''' Get the Data Attribute count in a Functional Constrained Data Attribute
    ''' </summary>
    ''' <param name="IEDName">The IED name where the FCDA is located</param>
    ''' <param name="Fcda">The Fully functional Constrained Data Attribute Path</param>
    ''' <returns>The count of Data Attribute in the Function Constrained Data Attribute</returns>
    ''' <remarks>First try, if the returned count equals 0, to avoid instantiating all Function Constrained Data attribute which can cause stack overflow</remarks>
    Public Function GetDACountInFCDA(ByVal IEDName As String, ByVal Fcda As cPath) As UInteger
        Dim DACount As UInteger = 0
        ' The logical node type id comes from GetLogicalNodeTemplate for this IED and path, and
        ' all three branches below depend on it.
        Dim LNTypeID As String = GetLogicalNodeTemplate(IEDName, Fcda)

        ' The branch depends on how much of the path is filled in: no DO counts the whole LN type,
        ' a DO without a DA counts that DO, and a DA counts that attribute.
        If String.IsNullOrEmpty(Fcda.DAName) Then
            If String.IsNullOrEmpty(Fcda.DOName) Then
                'Count all DA in the LN Type 
                Dim LNTypeNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & LNTypeID & """]"), m_NamepaceManager)
                If LNTypeNode IsNot Nothing Then
                    DACount = 0
                    ' Every DO of the LN type contributes the count of its attributes with the
                    ' path's FC. DOs without a type attribute are skipped.
                    Dim DOILIST = LNTypeNode.Select(AppendNamespace("./DO"), m_NamepaceManager)
                    For Each DONode As XPathNavigator In DOILIST
                        Dim DoType As String = DONode.GetAttribute("type", "")
                        If Not String.IsNullOrEmpty(DoType) Then
                            DACount += GetDACountInDOType(DoType, Fcda.FC)
                        End If
                    Next
                End If
            Else
                'The DAName is not set, It is a direct DO typically MOD.BehaviourAndMode[ST]
                DACount = GetDACountInDO(LNTypeID, Fcda.DOName, Fcda.FC)
            End If
        Else
            'The DAName is  set, It is a direct DA typically MOD.BehaviourAndMode.stVal[ST]
            DACount = GetDACountInDA(LNTypeID, Fcda.DOName, Fcda.DAName)
        End If

        Return DACount
    End Function

    ''' <summary>
    ''' Get the Basic Type of a Signal; the element is the last node of the String SigPath
    ''' </summary>
    ''' <param name="SignalPath"></param>
    ''' <returns>String containing the Basic Type of the Element</returns>
    ''' <remarks>As struct is not a valid bType, when struct is obtained as bType the DataType for the Struct is returned. The best way is to call GetDAList for bType=struct stype= value returned with attribute bType being not struct
    ''' </remarks>
    Public Function GetDataElementType(ByVal IEDName As String, ByVal SignalPath As cPath, ByRef EnumType As String, ByRef StructType As String) As String
        ' Walks the DO and DA parts of SignalPath through the templates and returns the bType of
        ' the last part. When the path is only a DO, it returns the DOType's cdc attribute.
        ' EnumType and StructType are ByRef outputs that are filled in as the walk proceeds. An
        ' empty string is returned when any part cannot be resolved or when no LN type is found.
        Dim DataTypeID As String = String.Empty
        Dim BasicDataType As String = String.Empty
        Dim FirstLoop As Boolean = True
        Dim query As String
        Dim TypeNodes As XPathNavigator
        Dim LNTypeID As String

        'Reset the Enumeration and Structure Type 
        EnumType = String.Empty
        StructType = String.Empty

        LNTypeID = GetLogicalNodeTemplate(IEDName, SignalPath)
        If Not String.IsNullOrEmpty(LNTypeID) Then
            ' DOName and DAName are joined with a dot only when DAName is set. For example, DOName
            ' "Pos" and DAName "stVal" give the parts Pos and stVal, and DOName "Pos" alone gives
            ' just Pos.
            Dim pathParts() As String = String.Concat(SignalPath.DOName, If(Not String.IsNullOrEmpty(SignalPath.DAName), ".", ""), SignalPath.DAName).Split("."c)

            For Each part As String In pathParts


                If FirstLoop Then

                    ' Only the first part is looked up as a DO of the LN type. All later parts are
                    ' resolved against DataTypeID.
                    query = "./SCL/DataTypeTemplates/LNodeType[@id=""" & LNTypeID & """]/DO[@name=""" & part & """]/@type"
                    TypeNodes = m_Navigator.SelectSingleNode(AppendNamespace(query), m_NamepaceManager)
                    If TypeNodes IsNot Nothing Then


                        DataTypeID = TypeNodes.Value
                        ' StructType starts as the DO's type id. It is cleared or replaced by each
                        ' following part that resolves.
                        StructType = DataTypeID
                        'Rq: type required
                        Dim DOTypeNode As XPathNavigator
                        DOTypeNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DataTypeID & """]"), m_NamepaceManager)

                        If DOTypeNode IsNot Nothing Then
                            ' The cdc is the result only if no further parts follow. Otherwise the
                            ' next part's bType overwrites it.
                            BasicDataType = DOTypeNode.GetAttribute("cdc", "")
                            FirstLoop = False
                        Else
                            BasicDataType = String.Empty
                            Exit For
                        End If
                    Else
                        BasicDataType = String.Empty
                        Exit For
                    End If


                Else
                    'One shot
                    TypeNodes = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DataTypeID & """]/SDO[@name=""" & part & """] | ./SCL/DataTypeTemplates/DOType[@id=""" & DataTypeID & """]/DA[@name=""" & part & """] | ./SCL/DataTypeTemplates/DAType[@id=""" & DataTypeID & """]/BDA[@name=""" & part & """]"), m_NamepaceManager)

                    ' The union query lets one lookup match an SDO or DA in a DOType, or a BDA in
                    ' a DAType, so DataTypeID may name either kind of type.
                    If TypeNodes IsNot Nothing Then
                        BasicDataType = TypeNodes.GetAttribute("bType", "")
                        StructType = String.Empty
                        ' SDOs have no bType, so they, like struct DAs, are treated as "Struct".
                        ' Their type then becomes the id for the next part.
                        If String.IsNullOrEmpty(BasicDataType) Then BasicDataType = "Struct"

                        Select Case BasicDataType

                            Case "Struct"
                                ' Only struct-like parts move DataTypeID forward. A later part
                                ' after a basic or enum part is still searched in the same type.
                                DataTypeID = TypeNodes.GetAttribute("type", "")
                                StructType = DataTypeID

                            Case "Enum"
                                ' EnumType is set here and not cleared by later parts, so it holds
                                ' the type of the last Enum part seen.
                                EnumType = TypeNodes.GetAttribute("type", "")

                        End Select
                    Else
                        BasicDataType = String.Empty
                        StructType = String.Empty
                        Exit For
                    End If
                End If
            Next
        End If
        Return BasicDataType

    End Function

    ''' <summary>
    ''' Splits a combined DO/DA path into a DO name and a DA name at the first part whose fc
    ''' attribute equals SignalPath.FC. That part and all parts after it form DAName. When no part
    ''' matches, the whole path goes to DOName and DAName is empty.
    ''' </summary>
    Public Sub GetDODANameSplit(ByVal IEDName As String, ByVal SignalPath As cPath, ByRef DOName As String, ByRef DAName As String)

        Dim fc As String = SignalPath.FC
        Dim doMatch As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim daMatch As System.Text.StringBuilder = New System.Text.StringBuilder()
        Dim y As Integer = 0
        Dim found As Boolean = False

        ' The parts come from DOName and DAName joined as in GetDataElementType. For example,
        ' "Pos" and "stVal" give the parts Pos and stVal.
        Dim pathParts As String() = String.Concat(SignalPath.DOName, If(Not String.IsNullOrEmpty(SignalPath.DAName), ".", ""), SignalPath.DAName).Split(".")
        Dim last As Integer = pathParts.Length - 1
        Dim i As Integer = 0


        Dim lnType As String = GetLogicalNodeTemplate(IEDName, SignalPath)

        If Not String.IsNullOrEmpty(lnType) Then

            ' Part 0 must be a DO of the logical node type. If it is not, found stays False and
            ' the whole path is returned as the DO name.
            Dim node As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & lnType & """]/DO[@name=""" & pathParts(0) & """]"), m_NamepaceManager)

            If node IsNot Nothing Then
                Dim type As String = node.GetAttribute("type", "")

                ' y is the loop variable so that, after Exit For on a match, it holds the index of
                ' the first part that carries the FC.
                For y = 1 To last
                    node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & type & """]/SDO[@name=""" & pathParts(y) & """] | ./SCL/DataTypeTemplates/DOType[@id=""" & type & """]/DA[@name=""" & pathParts(y) & """] | ./SCL/DataTypeTemplates/DAType[@id=""" & type & """]/BDA[@name=""" & pathParts(y) & """]"), m_NamepaceManager)
                    If node IsNot Nothing Then

                        ' Only DA elements carry fc, so SDO parts never match and the walk
                        ' continues through them into their type.
                        If String.Equals(node.GetAttribute("fc", ""), fc) Then
                            found = True
                            Exit For
                        End If

                        ' The next part is searched under this node's type, whether that is a
                        ' DOType (for an SDO) or a DAType (for a struct DA or BDA).
                        type = node.GetAttribute("type", "")

                    Else
                        Exit For

                    End If
                Next
            End If

        End If

        ' For example, with parts Pos and stVal where stVal has the matching fc, y is 1, so DOName
        ' becomes "Pos" and DAName becomes "stVal".
        If found Then
            For i = 0 To y - 1
                doMatch.Append(pathParts(i) + ".")
            Next
            For i = y To last
                daMatch.Append(pathParts(i) + ".")
            Next
            DOName = doMatch.ToString().TrimEnd(".")
            DAName = daMatch.ToString().TrimEnd(".")
        Else
            For i = 0 To last
                doMatch.Append(pathParts(i) + ".")
            Next
            DOName = doMatch.ToString().TrimEnd(".")
            DAName = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns the fc of the first part along SignalPath that has one, walking the same way as
    ''' GetDataElementType. The first part is only used to find the DO type, because DOs in an LN
    ''' type carry no fc. A path with only a DO name, a part that does not resolve, or a missing LN
    ''' type gives an empty string.
    ''' </summary>
    Public Function GetDataElementFC(ByVal IEDName As String, ByVal SignalPath As cPath) As String
        Dim DataTypeID As String = String.Empty
        Dim DataFC As String = String.Empty
        Dim FirstLoop As Boolean = True
        Dim query As String
        Dim TypeNodes As XPathNavigator
        Dim LNTypeID As String

        Dim LNTypeNode As XPathNavigator
        LNTypeID = GetLogicalNodeTemplate(IEDName, SignalPath)
        If Not String.IsNullOrEmpty(LNTypeID) Then
            Dim pathParts() As String = String.Concat(SignalPath.DOName, If(Not String.IsNullOrEmpty(SignalPath.DAName), ".", ""), SignalPath.DAName).Split("."c)

            For Each part As String In pathParts

                If FirstLoop Then

                    query = "./SCL/DataTypeTemplates/LNodeType[@id=""" & LNTypeID & """]/DO[@name=""" & part & """]/@type"
                    LNTypeNode = m_Navigator.SelectSingleNode(AppendNamespace(query), m_NamepaceManager)
                    If LNTypeNode IsNot Nothing Then
                        DataTypeID = LNTypeNode.Value

                        FirstLoop = False
                    Else
                        DataFC = String.Empty
                        Exit For
                    End If
                Else
                    'One shot
                    TypeNodes = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/DOType[@id=""" & DataTypeID & """]/SDO[@name=""" & part & """] | ./SCL/DataTypeTemplates/DOType[@id=""" & DataTypeID & """]/DA[@name=""" & part & """] | ./SCL/DataTypeTemplates/DAType[@id=""" & DataTypeID & """]/BDA[@name=""" & part & """]"), m_NamepaceManager)

                    If TypeNodes IsNot Nothing Then
                        ' The first non-empty fc wins, so the FC of the top-level DA applies to
                        ' all of its BDAs further down the path.
                        DataFC = TypeNodes.GetAttribute("fc", "")
                        If Not String.IsNullOrEmpty(DataFC) Then
                            Return DataFC
                        End If

                        ' Parts without fc, such as SDOs, pass their type on so the next part can
                        ' be resolved.
                        DataTypeID = TypeNodes.GetAttribute("type", "")

                    Else
                        Return String.Empty
                    End If
                End If
            Next
        End If
        Return DataFC
    End Function
    ''' <summary>
    ''' Determine the Enumeration size (8, 16 ,32 bits ) according to the Enumeration range
    ''' </summary>
    ''' <param name="EnumType">String containing the Enumeration type to be assessed</param>
    ''' <returns>cSCL.ENUM_SIZE Enumber value which gives the range</returns>
    ''' <remarks></remarks>
    Public Function DetermineEnumerationSize(ByVal EnumType As String) As cSCL.ENUM_SIZE


        ' Both bounds start at 0, so the range always includes 0. For example, ords -3, 5 and 200
        ' give OrdMin -3 and OrdMax 200. Because 200 exceeds 127, the result is INT16. A type with
        ' no EnumVal gives INT8.
        Dim OrdMin As Long = 0
        Dim OrdMax As Long = 0

        Dim EnumVals As XPathNodeIterator
        Dim ord As Long
        EnumVals = m_Navigator.Select(AppendNamespace("./SCL/DataTypeTemplates/EnumType[@id=""" & EnumType & """]/EnumVal/@ord"), m_NamepaceManager)
        For Each EnumVal As XPathNavigator In EnumVals
            ord = EnumVal.ValueAsLong
            ' Because OrdMin never exceeds 0 and OrdMax never goes below 0, a value cannot be both
            ' below the minimum and above the maximum, so the Else branch is enough.
            If ord < OrdMin Then
                OrdMin = ord
            Else
                If ord > OrdMax Then
                    OrdMax = ord
                End If
            End If

        Next

        ' The smallest signed width that holds both bounds is chosen: 8 bits for -128..127, 16
        ' bits for -32768..32767, and 32 bits otherwise.
        If (OrdMin >= SByte.MinValue And OrdMax <= SByte.MaxValue) Then
            Return (cSCL.ENUM_SIZE.ENUM_INT8)
        ElseIf ((OrdMin >= Short.MinValue) And (OrdMax <= Short.MaxValue)) Then
            Return (cSCL.ENUM_SIZE.ENUM_INT16)
        Else
            Return (cSCL.ENUM_SIZE.ENUM_INT32)
        End If
    End Function
    ''' <summary>
    ''' Determine the Enumeration text corresponding to the Enumeration Value
    ''' </summary>
    ''' <param name="EnumType">String containing the Enumeration Type</param>
    ''' <param name="EnumValue">Integer the Enumeration Value</param>
    ''' <returns>String containing the Enumeration text corresponding to the Enumeration value. If not found it returns the string conversion of the Enumeration value</returns>
    ''' <remarks></remarks>
    Public Function DetermineEnumerationValue(ByVal EnumType As String, ByVal EnumValue As Integer) As String
        Dim EnumVal As XPathNavigator
        ' The numeric text is the fallback when no EnumVal has this ord.
        Dim result As String = EnumValue.ToString

        ' The EnumVal element's text value is its display text, matched here by its ord attribute.
        EnumVal = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/DataTypeTemplates/EnumType[@id=""" & EnumType & """]/EnumVal[@ord=""" & EnumValue.ToString & """]"), m_NamepaceManager)
        If Not EnumVal Is Nothing Then
            result = EnumVal.Value
        End If

        Return result
    End Function
    ''' <summary>
    ''' Determine the Enumeration value corresponding to the Enumeration Text
    ''' </summary>
    ''' <param name="EnumType">String containing the Enumeration Type</param>
    ''' <param name="EnumValue">Integer the Enumeration Text</param>
    ''' <returns>Integer containing the Enumeration Value corresponding to the Enumeration Text</returns>
    ''' <remarks></remarks>
    Public Function DetermineEnumerationValue(ByVal EnumType As String, ByVal EnumValue As String) As Integer
        Dim attr As XPathNavigator

        Dim xpath As String
        ' The match is on the exact text content of the EnumVal, and the ord attribute is read as
        ' an integer.
        xpath = "./SCL/DataTypeTemplates/EnumType[@id=""" & EnumType & """]/EnumVal[.=""" & EnumValue & """]/@ord"

        attr = m_Navigator.SelectSingleNode(AppendNamespace(xpath), m_NamepaceManager)
        If attr IsNot Nothing Then
            Return attr.ValueAsInt
        End If
        ' 0 is also returned when no text matches, so callers cannot tell a missing text from an
        ' entry whose ord is 0.
        Return 0
    End Function

    ''' <summary>
    ''' Extract the Enumeration Type details into cEnumAttr object
    ''' </summary>
    ''' <param name="EnumType">The Enumeration Type to be queried</param>
    ''' <returns>Array of cEnumAttr containing the Enumeration description (ordinal and text)</returns>
    '''  <remarks>If the array is empty no Enumeration Type with the specified ID was found</remarks>
    Public Function ExtractEnumeratedType(ByVal EnumType As String) As cEnumAttr()
        Dim EnumVals As XPathNodeIterator
        ' This declares a zero-length array, so an unknown type returns an empty array rather than
        ' Nothing.
        Dim listres(-1) As cEnumAttr
        EnumVals = m_Navigator.Select(AppendNamespace("./SCL/DataTypeTemplates/EnumType[@id=""" & EnumType & """]/EnumVal"), m_NamepaceManager)
        For Each EnumVal As XPathNavigator In EnumVals
            ' Each EnumVal grows the array by one with ReDim Preserve and fills the new last slot,
            ' keeping the document order.
            ReDim Preserve listres(listres.Length)
            listres(listres.Length - 1) = New cEnumAttr()
            ' A missing or non-numeric ord attribute makes CInt throw.
            listres(listres.Length - 1).Ordinal = CInt(EnumVal.GetAttribute("ord", ""))
            listres(listres.Length - 1).Text = EnumVal.Value

        Next
        Return (listres)
    End Function

    ''' <summary>
    ''' Find GOOSE publish Datasets that contains the signal for the specified IED which may generate a change,
    ''' it may also contain the specified potential quality bit
    ''' </summary>
    ''' <param name="IEDName">The IED Name</param>
    ''' <param name="Signal">A cPath object containing the Signal (DO and DA path)</param>
    ''' <param name="PotentialQualityPath">String containing the potential quality data which may have been reversed during the GCC (except GOOSE.stNum)</param>
    ''' <returns>Array of cDataSet_reference containing the description of the DataSet found, it will be empty If the Signal was Not found In Any publishing DataSet</returns>
    ''' <remarks>The concerned Data Set may contain more than one Signal which can reverses the stNum</remarks>
    Public Function ExtractDataSetsThatContainASignalForGSE(ByVal IEDName As String, ByVal Signal As cPath, ByVal PotentialQualityPath As String) As cDataSet_reference()
        ' Each match adds one entry, so a signal that appears in several data sets gives several
        ' entries. An empty array means no match.
        Dim DataSetsCollection(-1) As cDataSet_reference
        Dim DataSetsCount As Integer = 0
        ' Only data sets under LN0 elements whose inst attribute is empty are searched, across all
        ' logical devices and access points of the IED.
        Dim DataSets As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/AccessPoint/Server/LDevice/LN0[@inst=""""]/DataSet"), m_NamepaceManager)
        For Each DataSet As XPathNavigator In DataSets
            ' This is the 1-based position of the current FCDA within its data set. It is reset
            ' for each data set.
            Dim FcdaISDataObject As Integer = 1
            'Parse the data Set to find the signal 
            Dim fcdas As XPathNodeIterator = DataSet.Select(AppendNamespace("./FCDA"), m_NamepaceManager)
            Dim DOIndexFound As Boolean = False
            Dim QualityIndexfound As Boolean = False
            Dim DOForDataSetIndex As Integer = 0
            Dim QualityForDataSetIndex As Integer = 0
            For Each fcda As XPathNavigator In fcdas
                Dim ldinst As String = fcda.GetAttribute("ldInst", "")
                Dim LNName As String = fcda.GetAttribute("prefix", "") + fcda.GetAttribute("lnClass", "") + fcda.GetAttribute("lnInst", "")
                ' The FC segment takes part in the comparison only when Signal.FC is set.
                ' Otherwise, both sides are built without it.
                Dim FC As String = If(String.IsNullOrEmpty(Signal.FC), String.Empty, fcda.GetAttribute("fc", ""))
                Dim DOName As String = fcda.GetAttribute("doName", "")
                Dim DAName As String = fcda.GetAttribute("daName", "")
                Dim DOPointSeparator As String = If(String.IsNullOrEmpty(DOName), "", ".")
                Dim DAPointSeparator As String = If(String.IsNullOrEmpty(DAName), "", ".")
                Dim FCPointSeparator As String = If(String.IsNullOrEmpty(FC), "", ".")
                ' The text built here must match Signal.SCL_name exactly. For example, ldInst LD1,
                ' lnClass XCBR, lnInst 1, fc ST, doName Pos and daName stVal give
                ' "LD1/XCBR1.ST.Pos.stVal". Empty parts drop their dot.
                Dim FCDASCL_Name As String = ldinst & "/" & LNName & FCPointSeparator & FC & DOPointSeparator & DOName & DAPointSeparator & DAName
                If FCDASCL_Name.Equals(Signal.SCL_name) Then
                    ReDim Preserve DataSetsCollection(DataSetsCount)
                    DataSetsCollection(DataSetsCount) = New cDataSet_reference()
                    DataSetsCollection(DataSetsCount).Name = DataSet.GetAttribute("name", "")
                    DataSetsCollection(DataSetsCount).Description = DataSet.GetAttribute("desc", "")
                    'Get the LN 
                    Dim Logicalnode = DataSet.SelectSingleNode("..", m_NamepaceManager)
                    DataSetsCollection(DataSetsCount).DataSetLocation.LN.Inst = Logicalnode.GetAttribute("inst", "")
                    DataSetsCollection(DataSetsCount).DataSetLocation.LN.lnClass = Logicalnode.GetAttribute("lnClass", "")
                    DataSetsCollection(DataSetsCount).DataSetLocation.LN.Prefix = Logicalnode.GetAttribute("prefix", "")
                    ' LN0 elements may omit lnClass, so the class is filled in as LLN0.
                    If Logicalnode.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(DataSetsCollection(DataSetsCount).DataSetLocation.LN.lnClass) Then
                        DataSetsCollection(DataSetsCount).DataSetLocation.LN.lnClass = "LLN0"
                    End If
                    Dim LDNode = DataSet.SelectSingleNode("../..", m_NamepaceManager)
                    DataSetsCollection(DataSetsCount).DataSetLocation.LD.Inst = LDNode.GetAttribute("inst", "")
                    'Get the IED access point
                    Dim AccessPointNode = DataSet.SelectSingleNode("../../../..", m_NamepaceManager)
                    DataSetsCollection(DataSetsCount).APName = AccessPointNode.GetAttribute("name", "")
                    ' DataObjectIndex records where in the data set the signal sits, for example 3
                    ' for the third FCDA.
                    DataSetsCollection(DataSetsCount).Indexes.DataObjectIndex = FcdaISDataObject

                    'Set the found boolean flags
                    DOIndexFound = True
                    DOForDataSetIndex = DataSetsCount
                    ' A quality FCDA seen earlier in the same data set is used right away.
                    ' Otherwise the index is 0 until one is found later.
                    If Not QualityIndexfound Then
                        QualityForDataSetIndex = 0

                    Else
                        QualityForDataSetIndex = QualityForDataSetIndex
                    End If
                    DataSetsCollection(DataSetsCount).Indexes.QualityObjectIndex = QualityForDataSetIndex
                    DataSetsCount += 1
                End If
                'Quality is optional
                If FCDASCL_Name.Equals(PotentialQualityPath) Then
                    QualityIndexfound = True
                    QualityForDataSetIndex = FcdaISDataObject

                    ' A quality found after the signal updates only the most recent entry added
                    ' for this data set.
                    If DOIndexFound Then DataSetsCollection(DOForDataSetIndex).Indexes.QualityObjectIndex = QualityForDataSetIndex
                End If
                ' The position advances for every FCDA, matched or not, so the indexes reflect the
                ' full data set order.
                FcdaISDataObject = FcdaISDataObject + 1
            Next

        Next
        Return DataSetsCollection

    End Function

    ''' <summary>
    ''' Gathers the control objects of every logical node instance under the IED and access point,
    ''' using Find_Control_objects. It then reads, for each one, ctlModel and sboTimeout values from
    ''' the instance DOIs and whether they are listed as configurable.
    ''' </summary>
    Public Function ExtractControlObjects(ByVal IEDName As String, ByVal APName As String) As cControlObject()
        Dim CtlObjectsCollection(-1) As cControlObject
        ' The loops go from logical devices down to logical nodes and then to their contents,
        ' which build the cPath used to fetch each LN's contents.
        Dim LogicalDevices() As cLogicalDeviceID = GetLogicalDevices(IEDName, APName)
        For Each LDevice As cLogicalDeviceID In LogicalDevices
            Dim LogicalNodes() As cLogicalNodeID = GetLogicalNodes(IEDName, APName, LDevice.Inst)
            For Each LogicalNodeID As cLogicalNodeID In LogicalNodes
                Dim Path As New cPath()
                Path.LD = LDevice
                Path.LN = LogicalNodeID
                Dim LNInstances() As cLogicalNode_contents = GetLogicalNodeContents(IEDName, Path)
                For Each LnInstance As cLogicalNode_contents In LNInstances
                    Find_Control_objects(LnInstance, CtlObjectsCollection)
                Next
            Next
        Next

        'Get the Control Objects CDCs properties
        For Each CtlObject As cControlObject In CtlObjectsCollection
            ' The base query is completed below with either LN0 or a matching LN element.
            Dim LogicalNodeQuery As String = "./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/LDevice[@inst=""" & CtlObject.id.LD.Inst & """]/"
            Dim LogicalNodeXmlElt As XPathNavigator
            'LN or LN0
            If String.Equals(CtlObject.id.LN.lnClass, "LLN0") Then
                LogicalNodeXmlElt = m_Navigator.SelectSingleNode(AppendNamespace(LogicalNodeQuery & "LN0"), m_NamepaceManager)
            Else
                ' The prefix predicate is added only when a prefix is set, so a prefix-less LN
                ' matches on lnClass and inst alone.
                Dim Pattern As String = If(String.IsNullOrEmpty(CtlObject.id.LN.Prefix), "LN[@lnClass=""" & CtlObject.id.LN.lnClass & """][@inst=""" & CtlObject.id.LN.Inst & """]", "LN[@prefix=""" & CtlObject.id.LN.Prefix & """][@lnClass=""" & CtlObject.id.LN.lnClass & """][@inst=""" & CtlObject.id.LN.Inst & """]")
                LogicalNodeXmlElt = m_Navigator.SelectSingleNode(AppendNamespace(LogicalNodeQuery & Pattern), m_NamepaceManager)
            End If
            If LogicalNodeXmlElt IsNot Nothing Then
                ' Configurability comes from the text of a Private element of a specific type on
                ' the LN. The attribute counts as configurable when that text contains
                ' "DOName.ctlModel" or "DOName.sboTimeout".
                Dim PrivateNode As XPathNavigator = LogicalNodeXmlElt.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-ConfigurableAttributes""]"), m_NamepaceManager)
                If PrivateNode IsNot Nothing Then
                    CtlObject.ctlModel.Configurable = PrivateNode.Value.Contains(CtlObject.id.DOName & ".ctlModel")
                    CtlObject.sboTimeout.Configurable = PrivateNode.Value.Contains(CtlObject.id.DOName & ".sboTimeout")

                End If
                ' The %s placeholder is replaced with ctlModel and then sboTimeout, so both values
                ' are read from the same DOI.
                Dim DAIName As String = "./DOI[@name=""" & CtlObject.id.DOName & """]/DAI[@name=""%s""]/Val"

                Dim DAIVal As XPathNavigator = LogicalNodeXmlElt.SelectSingleNode(AppendNamespace(DAIName.Replace("%s", "ctlModel")), m_NamepaceManager)
                If DAIVal IsNot Nothing Then
                    CtlObject.ctlModel.Value = DAIVal.Value
                End If
                DAIVal = LogicalNodeXmlElt.SelectSingleNode(AppendNamespace(DAIName.Replace("%s", "sboTimeout")), m_NamepaceManager)
                If DAIVal IsNot Nothing Then
                    ' ValueAsLong throws if the sboTimeout text is not numeric.
                    CtlObject.sboTimeout.Value = DAIVal.ValueAsLong
                End If


                'Note that the DAI type is not relevant and we expect that the FC is ST
                If CtlObject.ctlModel.Configurable Then
                    ' Only configurable attributes get their own path: a clone of the control
                    ' object's path with the DA name set.
                    CtlObject.ctlModel.id = CtlObject.id.Clone()
                    CtlObject.ctlModel.id.DAName = "ctlModel"
                    ' The FC is taken from the templates by following the cloned path's DO and DA
                    ' parts.
                    CtlObject.ctlModel.id.FC = GetDataElementFC(IEDName, CtlObject.ctlModel.id)
                End If
                If CtlObject.sboTimeout.Configurable Then
                    CtlObject.sboTimeout.id = CtlObject.id.Clone()
                    CtlObject.sboTimeout.id.DAName = "sboTimeout"
                    CtlObject.sboTimeout.id.FC = GetDataElementFC(IEDName, CtlObject.sboTimeout.id)
                End If

            End If


        Next
        Return CtlObjectsCollection
    End Function

End Class
