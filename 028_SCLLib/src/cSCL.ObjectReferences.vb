Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports ICSharpCode.SharpZipLib.Zip
''' <summary>
''' class to process SCL files
''' </summary>
''' <remarks>The only supported versions of SCL files are 2003 (Edition 1) and 2007B(Edition 2)</remarks>
Partial Public Class cSCL

#Region "Fields"


#End Region    ' end of private fields


#Region "Public Methods"
    ''' <summary> Extracts from the SCD file the CDC (Control Data Class) element from:
    ''' Logical Node 0 of each Logical Device (using ”CSWI”, “XCBR”, “XSWI” ) 
    ''' and any other Logical Node (but LLN0) you may find control related data (ctlModel, sboTimeout, …).
    ''' The resulting list is fed with data.</summary>
    ''' <param name="IEDName">The name of the IED to investigate</param> 
    ''' <param name="APName">The name of the AccessPoint to investigate</param>
    ''' <returns>List of cControlObject</returns> 
    ''' <remarks></remarks>
    Public Function ExtractControlObjects(IEDName As String, APName As String) As cControlObject()
        Dim ConfCtlObj() As cControlObject
        ' This starts as an empty array rather than Nothing. Callers always get an array back,
        ' even when no control object is found.
        ReDim ConfCtlObj(-1)
        'retrieve all of the Logical nodes
        'For all Logical Devices
        For Each r In GetLogicalDevices(IEDName, APName)
            For Each k In GetLogicalNodes(IEDName, APName, r.Inst)
                Dim id As New cPath
                id.LD = r
                id.LN = k
                Dim CDCs() = GetLogicalNodeContents(IEDName, id)
                For Each a In CDCs

                    Find_Control_objects(a, ConfCtlObj)

                Next
            Next
        Next

        'for each element in the list, extract whether they have these nodes in data type template.
        For Each E In ConfCtlObj
            Dim LNode As XPathNavigator = Nothing
            Dim startstring As String = GetAPConfigPath(IEDName, APName) & "/Server/LDevice[@inst=""" & E.id.LD.Inst & """]/"

            If String.Equals(E.id.LN.lnClass, "LLN0") Then
                LNode = m_Navigator.SelectSingleNode(AppendNamespace(startstring & "LN0"), m_NamepaceManager)
            Else

                ' Without a prefix the query has no prefix predicate. It then takes the first LN
                ' in document order with this lnClass and inst, whatever its prefix.
                Dim restofstring As String = IIf(String.IsNullOrEmpty(E.id.LN.Prefix), "LN[@lnClass=""" & E.id.LN.lnClass & """][@inst=""" & E.id.LN.Inst & """]", "LN[@prefix=""" & E.id.LN.Prefix & """][@lnClass=""" & E.id.LN.lnClass & """][@inst=""" & E.id.LN.Inst & """]")
                LNode = m_Navigator.SelectSingleNode(AppendNamespace(startstring & restofstring), m_NamepaceManager)
            End If

            If LNode IsNot Nothing Then
                Dim privControls As XPathNavigator = LNode.SelectSingleNode(AppendNamespace("./Private[@type=""FennoZa-ConfigurableAttributes""]"), m_NamepaceManager)
                Dim z As XPathNavigator = Nothing


                'Check if ctlModel and sboTimeout is configurable
                If privControls IsNot Nothing Then
                    ' This is a plain substring test over the whole Private text, not a comparison
                    ' per comma-separated entry.
                    E.ctlModel.Configurable = privControls.Value.Contains(E.id.DOName & ".ctlModel")
                    E.sboTimeout.Configurable = privControls.Value.Contains(E.id.DOName & ".sboTimeout")
                End If

                ' "%s" is a placeholder replaced below. For example, for Pos it gives
                ' ./DOI[@name="Pos"]/DAI[@name="ctlModel"]/Val.
                Dim GenStartString As String = "./DOI[@name=""" & E.id.DOName & """]/DAI[@name=""%s""]/Val"

                'get ctlModel value
                z = LNode.SelectSingleNode(AppendNamespace(GenStartString.Replace("%s", "ctlModel")), m_NamepaceManager)
                If z IsNot Nothing Then
                    E.ctlModel.Value = z.Value
                End If

                'get sboTimeout
                z = LNode.SelectSingleNode(AppendNamespace(GenStartString.Replace("%s", "sboTimeout")), m_NamepaceManager)
                If z IsNot Nothing Then
                    ' ValueAsLong throws a FormatException if the Val text is not an integer.
                    E.sboTimeout.Value = z.ValueAsLong
                End If


                'get the object references of the configurable attributes
                If E.ctlModel.Configurable Then
                    E.ctlModel.id = E.id.Clone
                    E.ctlModel.id.DAName = "ctlModel"
                    ' The FC is looked up only after DAName is set, so it belongs to the attribute
                    ' and not to the DO.
                    E.ctlModel.id.FC = GetDataElementFC(IEDName, E.ctlModel.id)
                End If

                If E.sboTimeout.Configurable Then
                    E.sboTimeout.id = E.id.Clone
                    E.sboTimeout.id.DAName = "sboTimeout"
                    E.sboTimeout.id.FC = GetDataElementFC(IEDName, E.sboTimeout.id)
                End If
            End If
        Next
        Return ConfCtlObj
    End Function

    ''' <summary>
    ''' For the given IED and AccessPoint, all of the functions leading to this one will change describe the structure for the settings pane
    ''' </summary>
    ''' <param name="IEDName">The name of the IED to investigate</param> 
    ''' <param name="APName">The name of the AccessPoint to investigate</param> 
    ''' <param name="ControlObjects">The control objects to leave out; extracted when not given</param>
    ''' <returns>returns the list of configurable data attributes for the given IED & AccessPoint</returns>
    ''' <remarks>This function must be called for an IED & AccessPoint before any type of editing is carried out</remarks>
    Public Function ExtractConfigurableDataAttributes(IEDName As String, APName As String,
                                                      Optional ControlObjects() As cControlObject = Nothing) As cConfItem()
        ' One path object is reused for every entry and every LN, with its fields overwritten each
        ' time. That is why each item stores id.Clone rather than id.
        Dim id As New cPath
        Dim ConfItems() As cConfItem
        ReDim ConfItems(-1)

        'Get all the configurable data attributes for the given IED and access point.
        If ControlObjects Is Nothing Then
            ControlObjects = ExtractControlObjects(IEDName, APName)
        End If

        ' This is an XPath union over LN and LN0, so the results come in document order.
        ' GenStartString is reused below for the DOI path after this query has been run.
        Dim GenStartString As String = GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN/Private[@type=""FennoZa-ConfigurableAttributes""] | " & GetAPConfigPath(IEDName, APName) & "/Server/LDevice/LN0/Private[@type=""FennoZa-ConfigurableAttributes""]"

        Dim LNs As XPathNodeIterator = m_Navigator.Select(AppendNamespace(GenStartString), m_NamepaceManager)
        For Each pAtt As XPathNavigator In LNs
            ' ".." is the owning LN or LN0, and "../.." is its LDevice. These steps carry no
            ' element names, so they need no namespace prefix.
            Dim LakeyNode = pAtt.SelectSingleNode("..", m_NamepaceManager)
            Dim LDnode = pAtt.SelectSingleNode("../..", m_NamepaceManager)
            id.LD.Inst = LDnode.GetAttribute("inst", "")
            id.LN.Prefix = LakeyNode.GetAttribute("prefix", "")
            id.LN.lnClass = LakeyNode.GetAttribute("lnClass", "")
            id.LN.Inst = LakeyNode.GetAttribute("inst", "")
            ' GetAttribute returns an empty string when the attribute is absent, so an LN0 without
            ' lnClass is treated as "LLN0".
            If String.IsNullOrEmpty(id.LN.lnClass) Then
                id.LN.lnClass = "LLN0"
            End If
            ' The Private text is a comma-separated list of references such as "Pos.ctlModel".
            ' Empty entries from stray commas are dropped. Each whole entry, dots included, is
            ' stored in DOName.
            Dim SpltStr As String() = pAtt.Value.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            For Each DOname As String In SpltStr
                id.DOName = DOname
                id.FC = GetDataElementFC(IEDName, id)
                'If id Is not a control object
                If Not IsControlObject_ConfDA(ControlObjects, id.MMS_name) Then
                    ' The first segment selects the DOI, any middle segments select SDIs, and the
                    ' last selects the DAI and its Val. For example "A.B.C" becomes
                    ' ./DOI[@name="A"]/SDI[@name="B"]/DAI[@name="C"]/Val.
                    Dim sstrr As String() = DOname.Split("."c)
                    For i = 0 To sstrr.Length - 1
                        If i = 0 Then
                            GenStartString = "./DOI[@name=""" & sstrr(i) & """]/"
                        ElseIf i < sstrr.Length - 1 Then
                            GenStartString = GenStartString & "SDI[@name=""" & sstrr(i) & """]/"
                        Else
                            GenStartString = GenStartString & "DAI[@name=""" & sstrr(i) & """]/Val"
                        End If
                    Next
                    Dim dOINode = LakeyNode.SelectSingleNode(AppendNamespace(GenStartString), m_NamepaceManager)
                    Dim dOINodeval As Object = Nothing
                    ' When the attribute has no Val, the item is created with Nothing as its
                    ' value.
                    If dOINode IsNot Nothing Then
                        dOINodeval = dOINode.Value
                    End If

                    Array.Resize(ConfItems, ConfItems.Length + 1)
                    ConfItems(ConfItems.Length - 1) = New cConfItem(dOINodeval)
                    With ConfItems(ConfItems.Length - 1)
                        .Configurable = True
                        .id = id.Clone
                    End With
                End If
            Next
        Next
        Return ConfItems
    End Function

    ''' <summary>
    ''' Get description of a single object reference
    ''' </summary>
    ''' <param name="IEDName">name of the IED</param>
    ''' <param name="APName">name of the Access point</param>
    ''' <param name="ObjRef">cPath of the object reference</param>
    ''' <returns>The description string</returns>
    ''' <remarks>@desc is selected for the lead data attribute if DAName is given</remarks>
    Public Function Get_ObjectReference_description(IEDName As String,
                                                  APName As String,
                                                  ObjRef As cPath) As String
        Dim Results As String = String.Empty


        Dim LNode As XPathNavigator = Nothing
        Dim startstring As String = GetAPConfigPath(IEDName, APName) & "/Server/LDevice[@inst=""" & ObjRef.LD.Inst & """]/"

        'If is LN0
        If ObjRef.LN.lnClass.Equals("LLN0") Then
            LNode = m_Navigator.SelectSingleNode(AppendNamespace(startstring & "LN0"), m_NamepaceManager)
        Else
            Dim restofstring As String = IIf(String.IsNullOrEmpty(ObjRef.LN.Prefix), "LN[@lnClass=""" & ObjRef.LN.lnClass & """][@inst=""" & ObjRef.LN.Inst & """]", "LN[@prefix=""" & ObjRef.LN.Prefix & """][@lnClass=""" & ObjRef.LN.lnClass & """][@inst=""" & ObjRef.LN.Inst & """]")
            LNode = m_Navigator.SelectSingleNode(AppendNamespace(startstring & restofstring), m_NamepaceManager)
        End If
        'DoName required
        If String.IsNullOrEmpty(ObjRef.DOName) OrElse LNode Is Nothing Then
            If LNode IsNot Nothing Then
                Dim val = LNode.GetAttribute("desc", "")
                If Not String.IsNullOrEmpty(val) Then
                    Results = val
                End If
            End If
            Return Results
        End If

        startstring = "./DOI[@name=""" & ObjRef.DOName & """]/"
        Dim dOIdescNode As XPathNavigator = LNode.SelectSingleNode(AppendNamespace(startstring & "@desc"), m_NamepaceManager)
        Dim dOIdesc As String = String.Empty
        If dOIdescNode IsNot Nothing Then
            dOIdesc = dOIdescNode.Value
        End If

        ' For example, DOName Pos with DAName "Oper.ctlVal" gives
        ' ./DOI[@name="Pos"]/SDI[@name="Oper"]/DAI[@name="ctlVal"]/@desc.
        If Not String.IsNullOrEmpty(ObjRef.DAName) Then
            Dim daSplt As String() = ObjRef.DAName.Split("."c)
            For i As Integer = 0 To daSplt.Length - 1
                If i < daSplt.Length - 1 Then
                    startstring &= "SDI[@name=""" & daSplt(i) & """]/"
                Else
                    startstring &= "DAI[@name=""" & daSplt(i) & """]/"
                End If
            Next
        End If


        startstring &= "@desc"
        Dim val2 As XPathNavigator = LNode.SelectSingleNode(AppendNamespace(startstring), m_NamepaceManager)
        If val2 IsNot Nothing AndAlso val2.Value IsNot Nothing Then
            Results = val2.Value
        End If
        'Don't have the required one, have the lead one
        If String.IsNullOrEmpty(Results) AndAlso Not String.IsNullOrEmpty(dOIdesc) Then
            Results = dOIdesc
        End If


        Return Results
    End Function

    ''' <summary>
    ''' Get the value of a single object reference
    ''' </summary>
    ''' <param name="IEDName">name of the IED</param>
    ''' <param name="APName">name of the Access point</param>
    ''' <param name="ObjRef">cPath of the object reference</param>
    ''' <returns>the value of the object reference as string. if not found then empty string</returns>
    ''' <remarks></remarks>
    Public Function Get_ObjectReference_value(IEDName As String,
                                              APName As String,
                                              ObjRef As cPath) As String
        Dim Results As String = String.Empty


        Dim DayVal As XPathNavigator = GetNodeForObjRef(IEDName, APName, ObjRef)

        If DayVal IsNot Nothing Then
            ' Only a DAI has a Val child, so a reference to an LN or DO yields an empty string.
            Dim valNode As XPathNavigator = DayVal.SelectSingleNode(AppendNamespace("./Val"), m_NamepaceManager)
            If valNode IsNot Nothing AndAlso valNode.Value IsNot Nothing Then
                Results = valNode.Value
            End If
        End If

        Return Results
    End Function

    ''' <summary>
    ''' selects the singe node in the SCL file of the given object referennce
    ''' </summary>
    ''' <param name="IEDName">name of the IED</param>
    ''' <param name="APName">name of the Access point</param>
    ''' <param name="ObjRef">cPath of the object reference</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNodeForObjRef(IEDName As String,
                                     APName As String,
                                     ObjRef As cPath) As XPathNavigator
        Dim DayVal As XPathNavigator = Nothing


        Dim startstring As String = GetAPConfigPath(IEDName, APName) & "/Server/LDevice[@inst=""" & ObjRef.LD.Inst & """]/"
        Dim LNode As XPathNavigator = Nothing


        'If is LN0
        If ObjRef.LN.lnClass.Equals("LLN0") Then
            LNode = m_Navigator.SelectSingleNode(AppendNamespace(startstring & "LN0"), m_NamepaceManager)
        Else
            Dim restofstring As String = IIf(String.IsNullOrEmpty(ObjRef.LN.Prefix), "LN[@lnClass=""" & ObjRef.LN.lnClass & """][@inst=""" & ObjRef.LN.Inst & """]", "LN[@prefix=""" & ObjRef.LN.Prefix & """][@lnClass=""" & ObjRef.LN.lnClass & """][@inst=""" & ObjRef.LN.Inst & """]")
            LNode = m_Navigator.SelectSingleNode(AppendNamespace(startstring & restofstring), m_NamepaceManager)
        End If

        'DoName required
        If String.IsNullOrEmpty(ObjRef.DOName) Then
            ' With no DOName the LN node itself is returned, which is Nothing if the LN is not
            ' found.
            DayVal = LNode
        Else
            startstring = "./DOI[@name=""" & ObjRef.DOName & """]/"
            If Not String.IsNullOrEmpty(ObjRef.DAName) Then
                Dim daSplt As String() = ObjRef.DAName.Split("."c)
                For i As Integer = 0 To daSplt.Length - 1
                    If i < daSplt.Length - 1 Then
                        startstring &= "SDI[@name=""" & daSplt(i) & """]/"
                    Else
                        startstring &= "DAI[@name=""" & daSplt(i) & """]/"
                    End If
                Next
            End If
            ' The trailing "/" is removed so the path ends on the DOI or DAI element itself.
            If startstring.EndsWith("/") Then startstring = startstring.Remove(startstring.Length - 1)
            ' Nothing is returned when the LN is not found.
            If LNode IsNot Nothing Then DayVal = LNode.SelectSingleNode(AppendNamespace(startstring), m_NamepaceManager)
        End If
        Return DayVal
    End Function

    ''' <summary>
    ''' Gets the data type template for the given node
    ''' </summary>
    ''' <param name="IEDName">The name of the IED to search</param>
    ''' <param name="APName">The name of the AccessPoint to search</param>  
    ''' <param name="ObjRef">The path to the data attribute</param>  
    ''' <returns>The data type template or Nothing if not found.</returns>  
    ''' <remarks>DataTypeTemplates can contain SDO or DA - so has to look if the attribute matches and if it doesn't then pass the enumeration with the removal of the last enumeration element.
    ''' With ACSI model the structure is created to match the description.
    ''' Based on the inputs the next level of the description can be calculated. e.g. if IED=RelayIED AccessPoint=S1 LDevice=LD1 LN=CSWI1 DataObject=Pos FC=CO
    ''' firstly is need to calculate the DOTYPE - find CSWI1 LN from LDevice LD1. The type of LN is Type="LD1_CSWI1_321cac60542f1b07". so find the logical nodetype with the ID="LD1_CSWI1_321cac60542f1b07" and read the DATYPE in LNODETYPE. It should be something like DOTYPE="SPC". 
    ''' Next is to read the DATA with the same ID as DOTYPE in the DATATYPETEMPLATES. once find this node, you would able to find the SDO or DA you are after. This is how you would arrive at this SDO or DA.
    '''        <LNodeType desc="" id="LD1_CSWI1_321cac60542f1b07" lnClass="CSWI">
    '''            <DO name="Beh" type="ENS_Beh" />
    '''            <DO name="Pos" transient="true" type="DPC_Pos" />
    '''
    ''''beside from the above information one more is needed, TYPE - attribute of the DO. to find the relevant dotype, you will find the DOTYPE with the same id as TYPE attribute.
    '''      <DOType cdc="DPC" id="DPC_Pos">
    '''          </DA>
    '''          <DA bType="Quality" fc="ST" name="q" />
    '''          <DA bType="Timestamp" fc="ST" name="t" />
    '''          <DA bType="Struct" fc="CO" name="Oper" type="SBOw_Oper" />
    '''          <DA bType="Enum" fc="ST" name="stVal" type="Dbpos" />
    '''          <DA bType="Quality" fc="ST" name="q" />
    '''          <DA bType="Timestamp" fc="ST" name="t" />
    '''      </DOType>
    '''
    '''Inside the DOTYPE node , search for the DO node that matches the name of the data attribute with the name. 
    '''        <DA bType="Struct" fc="CO" name="Oper" type="SBOw_Oper" />
    '''This is the same as described in the example above. 
    '''
    '''after finding the DO node, you have the TYPE attribute information. this is equal to the ID attribute of the DATA Type Templates.
    '''      <DATyType id="SBOw_Oper">
    '''          <DA bType="Struct" fc="CO" name="ctlVal" type="SBOw_ctlVal" />
    '''          <DA bType="Timestamp" fc="CO" name="operTm" />
    '''          <DA bType="Struct" fc="CO" name="Origin" type="Origin" />
    '''          <DA bType="Unicode255" fc="CO" name="ctlNum" />
    '''          <DA bType="Tcmd" fc="CO" name="T" />
    '''      </DOType>
    ''' 
    '''Each level can only search one level at the time and cannot go beyond that until it has found which data type to search.
    ''' </remarks>
    Public Function GetDataTypeTemplate(IEDName As String, APName As String, ObjRef As cPath) As XPathNavigator
        ' so you have a LN node name and the whole data attribute name
        ' it has to find that LN first then it has to find the right data attribute in that LN node
        ' once it found it, it have to find the variable type for that attribute in the data type template.

        Dim templateId As String = GetLogicalNodeTemplate(IEDName, ObjRef, APName)
        Dim ResultDO As XPathNavigator = Nothing

        ' An empty template id means the LN type was not found, and Nothing is returned.
        If Not String.IsNullOrEmpty(templateId) Then

            If String.IsNullOrEmpty(ObjRef.DAName) Then
                ResultDO = GetDOTypeNode(templateId, ObjRef.DOName)
            Else
                'Here it needs to search the Data attribute type starting from DOName and subsequent DataNames

                Dim Tmp As String = String.Format("{0}.{1}", ObjRef.DOName, ObjRef.DAName)
                Dim ResultDA As XPathNavigator = GetDOTypeNode(templateId, Tmp)

                If ResultDA IsNot Nothing Then
                    ResultDO = ResultDA
                Else
                    ResultDO = GetDANode(templateId, ObjRef.DOName, ObjRef.DAName)
                End If
            End If
        End If
        Return ResultDO
    End Function

#End Region    'end of public methods


#Region "Calculate approximate dataset size"
    ''' <summary>
    ''' Calculates the approximate size of the dataset based on the ANS1 encoding (all fields are added).
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <param name="LDName"></param>
    ''' <param name="LNName"></param>
    ''' <param name="DatasetName"></param>
    ''' <returns>number of bytes</returns>
    ''' <remarks></remarks>
    Public Function Calculate_approximate_dataset_size(IEDName As String, APName As String, LDName As String, LNName As String, DatasetName As String) As Integer
        ' The result stays -1 when the LN or the dataset is not found. It is 0 for a dataset with
        ' no FCDA elements.
        Dim DS_size As Integer = -1

        Dim LD_ID As New cLogicalDeviceID
        LD_ID.Inst = LDName
        Dim LN_ID As cLogicalNodeID
        LN_ID = Derive_LN_ID(IEDName, APName, LDName, LNName)
        If Not LN_ID Is Nothing Then

            Dim DS_def As cDataSet_definition
            DS_def = Extract_Dataset_definition(IEDName, APName, LD_ID, LN_ID, DatasetName)
            If Not DS_def Is Nothing Then
                Dim ASN1_processing As New cASN1_Processing(Me, IEDName)

                DS_size = 0

                ' The most specific part of each FCDA decides the count: a daName counts as a DA,
                ' a doName alone as a DO, and anything else as a whole FC. The total is the sum of
                ' these counts.
                For Each FCDA_ref In DS_def.FCDA_elements
                    If Not String.IsNullOrEmpty(FCDA_ref.DAName) Then
                        DS_size += ASN1_processing.Get_ASN1_byte_count_for_DA(FCDA_ref)
                    ElseIf Not String.IsNullOrEmpty(FCDA_ref.DOName) Then
                        DS_size += ASN1_processing.Get_ASN1_byte_count_for_DO(FCDA_ref)
                    Else
                        DS_size += ASN1_processing.Get_ASN1_byte_count_for_FC(FCDA_ref)
                    End If
                Next

            End If
        End If
        Return DS_size
    End Function
    ''' <summary>
    ''' Calculates the approximate size of a data element based on the ANS1 encoding.
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="ObjectReference"></param>
    ''' <returns>number of bytes</returns>
    ''' <remarks></remarks>
    Public Function Calculate_approximate_data_element_size(IEDName As String, ObjectReference As cPath) As Integer
        Dim el_size As Integer

        Dim ASN1_processing As New cASN1_Processing(Me, IEDName)


        ' The basic-type check comes first, so a reference resolving to a basic type is counted as
        ' a DA even without a DAName.
        If Is_ObjRef_a_basic_datatype(IEDName, ObjectReference) Then
            el_size = ASN1_processing.Get_ASN1_byte_count_for_DA(ObjectReference)
        ElseIf Not String.IsNullOrEmpty(ObjectReference.DOName) Then
            el_size = ASN1_processing.Get_ASN1_byte_count_for_DO(ObjectReference)
        Else
            el_size = ASN1_processing.Get_ASN1_byte_count_for_FC(ObjectReference)
        End If

        Return el_size
    End Function

    ''' <summary>
    ''' Calculates the path of the selected logical node
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <param name="LDName"></param>
    ''' <param name="LNName"></param>
    ''' <returns>the path of the selected logical node</returns>
    ''' <remarks></remarks>
    Public Function Get_LogicalNode_signal_path(IEDName As String, APName As String, LDName As String, LNName As String) As cPath
        ' Nothing is returned when the LN cannot be resolved.
        Dim Result As cPath = Nothing

        Dim LN_ID As cLogicalNodeID = Derive_LN_ID(IEDName, APName, LDName, LNName)
        If Not LN_ID Is Nothing Then
            Result = New cPath

            Result.LD.Inst = LDName
            Result.LN.Prefix = LN_ID.Prefix
            Result.LN.lnClass = LN_ID.lnClass
            Result.LN.Inst = LN_ID.Inst
        End If

        Return Result
    End Function

#End Region

#Region "Extra Functions"
    ''' <summary>
    ''' Checks if the object reference is a basic data type meaning you don't need to expand or reference the doTypes or daTypes if it has a child node
    ''' </summary>
    ''' <param name="IEDName">The name of the IED to search</param>
    ''' <param name="ObjRef">The path to the data attribute</param>  
    ''' <returns>True if the object reference is basic datatype</returns>  
    ''' <remarks></remarks>
    Public Function Is_ObjRef_a_basic_datatype(IEDName As String, ObjRef As cPath) As Boolean

        ' A reference to the LN alone is never treated as a basic type.
        If (String.IsNullOrEmpty(ObjRef.DOName) AndAlso String.IsNullOrEmpty(ObjRef.DAName)) Then
            Return False
        End If

        Dim TypeString As String = String.Empty
        Dim EnumTypeInstance As String = String.Empty
        Dim sAttributetype As String = String.Empty


        sAttributetype = GetDataElementType(IEDName, ObjRef, TypeString, EnumTypeInstance)

        ' A non-empty TypeString from the lookup counts as basic on its own, before the bType list
        ' is checked.
        If Not String.IsNullOrEmpty(TypeString) Then
            Return True
        End If
        ' The match is case-sensitive. "Struct" and any bType not listed give False.
        Select Case sAttributetype
            Case "BOOLEAN",
                  "INT8",
                  "INT8U",
                  "Enum",
                  "Dbpos",
                  "Tcmd",
                  "Check",
                  "INT16",
                  "INT16U",
                  "INT24",
                  "INT24U",
                  "Quality",
                  "INT32",
                  "INT32U",
                  "FLOAT32",
                  "FLOAT64",
                  "Timestamp",
                  "EntryTime",
                  "INT128",
                  "VisString32",
                  "VisString64",
                  "Octet64",
                  "VisString129",
                  "VisString255",
                  "Unicode255"
                Return True
            Case Else
                Return False
        End Select

    End Function

#End Region

    ''' <summary>
    ''' Extracts all measurement limits of the given IED and AccessPoint
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <param name="APName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetMeasurementsLimit(IEDName As String, APName As String) As MeasurementsLimit()
        ' This starts empty, so the result is never Nothing even when there are no matches.
        Dim measurementsLimits = New MeasurementsLimit(-1) {}
        Const TargetPrivateText As String = "ConfigurableAttributes"
        Dim ct As Integer = 0
        Dim retStr As String = "rangeC" 'append needed string
        Dim nodename As String = Nothing

        Dim temNod As XPathNavigator 'temporary navigator

        ' This matches rangeC SDIs at any depth under any LDevice. The Private type must equal
        ' "ConfigurableAttributes" exactly, so "FennoZa-ConfigurableAttributes" entries do not match
        ' here.
        Dim sXpathSearchStr As String = GetAPConfigPath(IEDName, APName) & "/Server/LDevice//SDI[@name=""" & retStr & _
                                        """]/Private[@type=""" & TargetPrivateText & """ ]"
        Dim sXpathNodeIterator As XPathNodeIterator = m_Navigator.Select(AppendNamespace(sXpathSearchStr), m_NamepaceManager)

        ' Count walks a clone of the iterator, so the MoveNext loop below still starts at the
        ' first match. The array gets one slot per match.
        Array.Resize(measurementsLimits, sXpathNodeIterator.Count)

        While sXpathNodeIterator.MoveNext
            temNod = sXpathNodeIterator.Current
            nodename = String.Empty
            'Add element
            measurementsLimits(ct) = New MeasurementsLimit
            With measurementsLimits(ct)
                If temNod IsNot Nothing Then
                    ' Each token is expected to start with its key, since Substring(4) drops the
                    ' first four characters. For example "min:-5,max:40" gives MinLimit "-5" and
                    ' MaxLimit "40".
                    Dim minmaxvalues = Split(temNod.Value, ",")
                    For Each t In minmaxvalues
                        If t.Contains("min:") Then
                            .MinLimit = t.Substring(4).Trim()
                        ElseIf t.Contains("max:") Then
                            .MaxLimit = t.Substring(4).Trim()
                        End If
                    Next
                End If

                ' This walks up from the Private node to the LDevice and builds the name from the
                ' inside out. The rangeC SDI is skipped. Other SDIs prepend ".name", the DOI
                ' prepends "\name", the LN prepends prefix+lnClass+inst, and the LDevice prepends
                ' "inst\". For example LD1 / MMXU1 / DOI A / SDI phsA / SDI rangeC gives
                ' "LD1\MMXU1\A.phsA".
                Do While temNod.Name <> "LDevice"
                    temNod = GetParentNode(temNod)
                    Select Case temNod.Name
                        Case "SDI"
                            If temNod.GetAttribute("name", "") = "rangeC" Then
                                Continue Do
                            Else
                                If nodename Is Nothing Then
                                    nodename = "." & temNod.GetAttribute("name", "")
                                Else
                                    nodename = "." & temNod.GetAttribute("name", "") + nodename
                                End If
                            End If
                        Case "DOI"
                            nodename = "\" & temNod.GetAttribute("name", "") + nodename
                        Case "LN"
                            nodename = temNod.GetAttribute("prefix", "") & temNod.GetAttribute("lnClass", "") & temNod.GetAttribute("inst", "") + nodename
                        Case "LN0"
                            nodename = temNod.GetAttribute("prefix", "") & temNod.GetAttribute("lnClass", "") & temNod.GetAttribute("inst", "") + nodename
                        Case "LDevice"
                            nodename = temNod.GetAttribute("inst", "") & "\" + nodename
                    End Select
                Loop
                .Name = nodename
            End With
            ct += 1
        End While
        Return measurementsLimits
    End Function


End Class    'end of cSCL
