' Reads an SCL configuration file through an XPath navigator built once in the constructor and
' answers questions about a named IED. It covers header data, vendor Private elements such as
' model numbers, versions and capabilities, service limits under Services, and the logical device
' and logical node tree under an access point. Every query passes its path through AppendNamespace
' and resolves prefixes with the namespace manager set up in the constructor. Model numbers are
' the only data written back: AddModelNumber and RemoveModelNumber load the file into an
' XmlDocument, edit it and save it over the same file, while the navigator keeps the content
' loaded at construction. Validate reopens the file with a schema-validating reader whose shared
' callback turns the first reported validation problem into an exception. The file name and the
' validating reader are Shared, so all instances use the name given to the most recent constructor
' call.
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Schema
Imports System.IO

Partial Public Class cSCL

    Private Const NameSpaceDefinition As String = "r"
    ''' <summary>
    ''' Navigator over the document as the constructor loaded it; edits saved by AddModelNumber or
    ''' RemoveModelNumber do not show up here until a new instance is constructed.
    ''' </summary>
    Private m_Navigator As XPathNavigator
    Private m_NamepaceManager As XmlNamespaceManager
    Private Const FENNOZA_NAMESPACE_PREFIX As String = "FennoZa"
    Private Const BINDING_TYPE_DEFAULT As String = "VI"
    Private Const NUM_QUAL_BITS As Integer = 13
    Private Const NUM_BITS_PER_BYTE As Integer = 8
    Private Const NUM_QUAL_BYTES As Integer = 2
    Private Const QUAL_BIT_SHIFT As Integer = 3
    Public Shared ReadOnly Property QualBitShift As Integer
        Get
            Return QUAL_BIT_SHIFT
        End Get
    End Property
    Private Const FENNOZA_BINDABLE_TYPE_NAME As String = "FennoZa-BindableType"
    Private Const VIRTUAL_INPUTS_DEFAULT_LN As String = "GosGGIO1"
    Private Const UNQ_OF_CTRL_DEFAULT_LN As String = "OrdRunGGIO1"
    Private Const ANALOG_INPUTS_DEFAULT_LN As String = "GosGGIO3"
    Public Const BINDING_TYPE_VI As String = "VI"
    Public Const BINDING_TYPE_ORDRUN As String = "OrdRun"
    Public Const BINDING_TYPE_ANI As String = "ANI"
    ''' <summary>
    ''' Returned by Get_max_dataset_attrs when the ConfDataSet element exists but its maxAttributes
    ''' value is missing or empty.
    ''' </summary>
    Private Const DS_MAX_ATTRIBUTES_DEFAULT As Integer = 300

    ''' <summary>
    ''' The whole file is parsed here, so a missing or malformed file fails at construction. The
    ''' shared m_SCLFilename is overwritten, so later file operations of every instance use this
    ''' name.
    ''' </summary>
    Public Sub New(ByVal SCLFilename As String)
        '
        ' Save SCL filename for later
        '
        m_SCLFilename = SCLFilename
        ' load document into a navigator
        Dim l_doc As XPathDocument = New XPathDocument(m_SCLFilename)
        m_Navigator = l_doc.CreateNavigator()
        '
        ' Setup namespace manager for navigator queries
        m_NamepaceManager = New XmlNamespaceManager(m_Navigator.NameTable)
        ' The "r" prefix is bound to the SCL namespace and the FennoZa prefix to the vendor
        ' namespace; queries resolve both through this manager.
        m_NamepaceManager.AddNamespace(NameSpaceDefinition, "http://www.iec.ch/61850/2003/SCL")
        m_NamepaceManager.AddNamespace(FENNOZA_NAMESPACE_PREFIX, "http://www.zallanex-electric.com/FennoZa/XMLSchema")
    End Sub

    ''' <summary>
    ''' Builds a new list on each call, so callers may change it. The entries are the ToString forms
    ''' of the enum members, such as "Float32", and include Unknown.
    ''' </summary>
    Public Shared Function GetExtRefSupportedDataTypes() As List(Of String)

        Dim SupportedDataTypes As List(Of String) = New List(Of String) From
            {
                enumGSEBaseType.Unknown.ToString(),
                enumGSEBaseType.Boolean.ToString(),
                enumGSEBaseType.Int8.ToString(),
                enumGSEBaseType.Int16.ToString(),
                enumGSEBaseType.Int32.ToString(),
                enumGSEBaseType.UInt8.ToString(),
                enumGSEBaseType.UInt16.ToString(),
                enumGSEBaseType.UInt32.ToString(),
                enumGSEBaseType.Float32.ToString(),
                enumGSEBaseType.BStr2.ToString(),
                enumGSEBaseType.SPS.ToString(),
                enumGSEBaseType.DPS.ToString(),
                enumGSEBaseType.SPC.ToString(),
                enumGSEBaseType.DPC.ToString()
            }

        Return SupportedDataTypes

    End Function

    ''' <summary>
    ''' Raw integer codes for the GSE base types, converted to and from enumGSEBaseType by the two
    ''' functions below. 0 is also the fallback for any value without a mapping.
    ''' </summary>
    Const ENUM_GSEDATATYPE_UNKNOWN As Integer = 0
    Const ENUM_GSEDATATYPE_BOOLEAN As Integer = 1
    Const ENUM_GSEDATATYPE_INT8 As Integer = 2
    Const ENUM_GSEDATATYPE_INT16 As Integer = 3
    Const ENUM_GSEDATATYPE_INT32 As Integer = 4
    Const ENUM_GSEDATATYPE_UINT8 As Integer = 5
    Const ENUM_GSEDATATYPE_UINT16 As Integer = 6
    Const ENUM_GSEDATATYPE_UINT32 As Integer = 7
    Const ENUM_GSEDATATYPE_FLOAT32 As Integer = 8
    Const ENUM_GSEDATATYPE_BSTR2 As Integer = 9
    Const ENUM_GSEDATATYPE_DPC As Integer = 13

    ''' <summary>
    ''' Maps a raw code to the enum, and any code without a case, including 0, yields Unknown.
    ''' Example: 13 gives DPC, and GetDataTypeFromEnumGSEBaseType(DPC) gives 13 back.
    ''' </summary>
    Public Shared Function GetEnumGSEBaseTypeValue(ByVal rawValue As UInteger) As enumGSEBaseType

        Select Case rawValue
            Case ENUM_GSEDATATYPE_BOOLEAN
                Return enumGSEBaseType.Boolean
            Case ENUM_GSEDATATYPE_INT8
                Return enumGSEBaseType.Int8
            Case ENUM_GSEDATATYPE_INT16
                Return enumGSEBaseType.Int16
            Case ENUM_GSEDATATYPE_INT32
                Return enumGSEBaseType.Int32
            Case ENUM_GSEDATATYPE_UINT8
                Return enumGSEBaseType.UInt8
            Case ENUM_GSEDATATYPE_UINT16
                Return enumGSEBaseType.UInt16
            Case ENUM_GSEDATATYPE_UINT32
                Return enumGSEBaseType.UInt32
            Case ENUM_GSEDATATYPE_FLOAT32
                Return enumGSEBaseType.Float32
            Case ENUM_GSEDATATYPE_BSTR2
                Return enumGSEBaseType.BStr2
            Case ENUM_GSEDATATYPE_SPS
                Return enumGSEBaseType.SPS
            Case ENUM_GSEDATATYPE_DPS
                Return enumGSEBaseType.DPS
            Case ENUM_GSEDATATYPE_SPC
                Return enumGSEBaseType.SPC
            Case ENUM_GSEDATATYPE_DPC
                Return enumGSEBaseType.DPC
            Case Else
                Return enumGSEBaseType.Unknown
        End Select

    End Function

    ''' <summary>
    ''' Inverse of GetEnumGSEBaseTypeValue. With no return type declared, it returns Object holding
    ''' the Integer code, and Unknown or any unlisted value gives 0.
    ''' </summary>
    Public Shared Function GetDataTypeFromEnumGSEBaseType(ByVal enumValue As enumGSEBaseType)

        Select Case enumValue
            Case enumGSEBaseType.Boolean
                Return ENUM_GSEDATATYPE_BOOLEAN
            Case enumGSEBaseType.Int8
                Return ENUM_GSEDATATYPE_INT8
            Case enumGSEBaseType.Int16
                Return ENUM_GSEDATATYPE_INT16
            Case enumGSEBaseType.Int32
                Return ENUM_GSEDATATYPE_INT32
            Case enumGSEBaseType.UInt8
                Return ENUM_GSEDATATYPE_UINT8
            Case enumGSEBaseType.UInt16
                Return ENUM_GSEDATATYPE_UINT16
            Case enumGSEBaseType.UInt32
                Return ENUM_GSEDATATYPE_UINT32
            Case enumGSEBaseType.Float32
                Return ENUM_GSEDATATYPE_FLOAT32
            Case enumGSEBaseType.BStr2
                Return ENUM_GSEDATATYPE_BSTR2
            Case enumGSEBaseType.SPS
                Return ENUM_GSEDATATYPE_SPS
            Case enumGSEBaseType.DPS
                Return ENUM_GSEDATATYPE_DPS
            Case enumGSEBaseType.SPC
                Return ENUM_GSEDATATYPE_SPC
            Case enumGSEBaseType.DPC
                Return ENUM_GSEDATATYPE_DPC
            Case Else
                Return ENUM_GSEDATATYPE_UNKNOWN
        End Select

    End Function
    ''' <summary>
    ''' Validate the document against the schema
    ''' </summary>
    ''' <param name="SCLSchemaPath">fully qualified path to the schema</param>
    Public Sub Validate(ByVal SCLSchemaPath As String)
        Try

            '
            ' Setup the XML schema set to be used for validation
            Dim l_Schemaset As XmlSchemaSet = New XmlSchemaSet
            ' The schema is registered for the SCL target namespace. A schema file that cannot be
            ' read or compiled fails here and is rethrown below with the major schema error text.
            l_Schemaset.Add("http://www.iec.ch/61850/2003/SCL", SCLSchemaPath)

            Dim settings As XmlReaderSettings = New XmlReaderSettings
            settings.ValidationType = ValidationType.Schema
            settings.Schemas = l_Schemaset
            AddHandler settings.ValidationEventHandler, AddressOf ValidationCallBack
            ' The reader is kept in the shared field so that ValidationCallBack, which is Shared
            ' and has no instance, can close it.
            m_ValidatingReader = XmlReader.Create(m_SCLFilename, settings)

        Catch ex As Exception
            If (m_ValidatingReader IsNot Nothing) Then
                m_ValidatingReader.Close()
            End If
            Throw New Exception(My.Resources.SCHEMA_ERROR_MAJOR + vbCrLf + ex.Message)
        End Try
        '
        ' Read the document and validate it
        Try
            ' Reading to the end is what drives validation. The first reported problem raises the
            ' callback's exception out of Read, and Finally still closes the reader.
            Do While m_ValidatingReader.Read()
            Loop
        Finally
            '
            ' close the reader
            m_ValidatingReader.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Invoked if validation fails
    ''' </summary>
    Private Shared Sub ValidationCallBack(ByVal sender As Object, ByVal e As ValidationEventArgs)
        ' Runs inside Read. The exception thrown here ends Validate at the first reported problem
        ' and carries the file name and the validator's message.
        If (m_ValidatingReader IsNot Nothing) Then
            m_ValidatingReader.Close()
        End If
        Throw New Exception(m_SCLFilename + " " + My.Resources.SCHEMA_ERROR_NOT_VALID + vbCrLf + e.Message)
    End Sub

    ''' <summary>
    ''' Shared: set by every constructor call and read by Validate, ValidationCallBack,
    ''' AddModelNumber and RemoveModelNumber.
    ''' </summary>
    Private Shared m_SCLFilename As String = String.Empty
    ''' <summary>
    ''' Shared so that the static callback can reach the reader that Validate opened.
    ''' </summary>
    Private Shared m_ValidatingReader As XmlReader = Nothing

    ''' <summary>
    ''' Each header field is filled only when its attribute or Text element exists, so absent items
    ''' keep the value cSCLHeaderData starts with.
    ''' </summary>
    Public Function GetSCLHeaderData() As cSCLHeaderData

        Dim l_HeaderData As New cSCLHeaderData
        Dim l_node As XPathNavigator
        '
        ' Get Id Header
        '
        l_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/@id"), m_NamepaceManager)
        If l_node IsNot Nothing Then
            l_HeaderData.HeaderID = l_node.Value
        End If
        '
        ' Get Version Header
        '
        l_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/@version"), m_NamepaceManager)
        If l_node IsNot Nothing Then
            l_HeaderData.HeaderVersion = l_node.Value
        End If
        '
        ' Get Revision Header
        '
        l_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/@revision"), m_NamepaceManager)
        If l_node IsNot Nothing Then
            l_HeaderData.HeaderRevision = l_node.Value
        End If
        '
        ' Get Tool ID Header
        '
        l_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/@toolID"), m_NamepaceManager)
        If l_node IsNot Nothing Then
            l_HeaderData.HeaderToolID = l_node.Value
        End If
        '
        ' Get text Header
        '
        l_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/Text"), m_NamepaceManager)
        If l_node IsNot Nothing Then
            l_HeaderData.HeaderText = l_node.Value
        End If

        Return l_HeaderData

    End Function


    ' =============================================================================
    '
    ' Function Name:
    '   GetModelNumbers
    '
    ' Description:
    '   This function gets the model numbers.
    '
    ' =============================================================================

    Public Function GetModelNumbers(ByVal IEDName As String) As String()
        Dim l_ModelNumberNode As XPathNavigator
        Dim l_ModelNumberNodes As XPathNodeIterator
        Dim Counter As Integer
        Dim cur_str() As String

        ' =============================================================================

        ReDim cur_str(-1)
        '
        ' define query string
        l_ModelNumberNodes = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-ModelNumber""]"), m_NamepaceManager)
        ' Count runs the query before the loop so the array is sized exactly. With no matches the
        ' function returns an empty array, not Nothing.
        Array.Resize(cur_str, l_ModelNumberNodes.Count)
        Counter = 0
        '
        ' iterate through the results
        For Each l_ModelNumberNode In l_ModelNumberNodes
            ' Each entry is the element's text, in document order.
            cur_str(Counter) = l_ModelNumberNode.Value
            Counter += 1
        Next
        Return cur_str
    End Function

    ''' <summary>
    ''' Works on the file on disk, not on m_Navigator, so GetModelNumbers on this instance keeps
    ''' returning the list loaded at construction. Returns False and writes nothing when the IED has
    ''' no model number element yet, because the new element is cloned from an existing one.
    ''' </summary>
    Public Function AddModelNumber(ByVal IEDName As String, ByVal ModelNumber As String) As Boolean

        Dim l_Result As Boolean = False

        '
        ' Open the document for writing
        Dim l_XmlDocument As New XmlDocument
        ' PreserveWhitespace keeps the file's existing layout when the document is saved back.
        l_XmlDocument.PreserveWhitespace = True
        l_XmlDocument.Load(m_SCLFilename)
        '
        ' Locate the first model number element; the new one is inserted
        ' immediately before it.
        Dim l_XmlElement As XmlNode = l_XmlDocument.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-ModelNumber""]"), m_NamepaceManager)
        If l_XmlElement IsNot Nothing Then
            '
            ' create the new model number element
            Dim l_newElement As XmlNode = l_XmlElement.CloneNode(True)
            l_newElement.InnerText = ModelNumber
            ' Inserting before the first match puts the new number first in document order, and so
            ' first in GetModelNumbers after a new load.
            l_XmlElement.ParentNode.InsertBefore(l_newElement, l_XmlElement)
            '
            ' Add a text element to deal with whitespace
            Dim l_newWS As XmlWhitespace = l_XmlDocument.CreateWhitespace(vbCrLf + vbTab + vbTab)
            ' The whitespace goes between the new element and the old first one, which gives the
            ' new element its own indented line.
            l_newElement.ParentNode.InsertAfter(l_newWS, l_newElement)
            ' Overwrites the file named by the shared m_SCLFilename.
            l_XmlDocument.Save(m_SCLFilename)
            l_Result = True
        End If
        Return l_Result
    End Function

    ''' <summary>
    ''' Removes only the first element whose text equals ModelNumber exactly, with case counting.
    ''' The file is saved only when a match is found, and the whitespace next to the removed element
    ''' stays in place.
    ''' </summary>
    Public Function RemoveModelNumber(ByVal IEDName As String, ByVal ModelNumber As String) As Boolean
        Dim l_Result As Boolean = False
        '
        ' Open the document for writing
        Dim l_XmlDocument As New XmlDocument
        l_XmlDocument.PreserveWhitespace = True
        l_XmlDocument.Load(m_SCLFilename)
        '
        ' Locate the model number elements.
        Dim l_XmlList As XmlNodeList = l_XmlDocument.SelectNodes(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-ModelNumber""]"), m_NamepaceManager)
        '
        ' find reference to model number being removed
        For Each l_XmlElement As XmlNode In l_XmlList
            If (l_XmlElement.InnerText.Equals(ModelNumber)) Then
                l_XmlElement.ParentNode.RemoveChild(l_XmlElement)
                l_XmlDocument.Save(m_SCLFilename)
                l_Result = True
                Exit For
            End If
        Next
        Return l_Result
    End Function

    ' =============================================================================
    '
    ' Function Name:
    '   GetModellingToolInfo
    '
    ' Description:
    '   This function gets the modelling tool ID and version.
    '
    ' =============================================================================

    Public Function GetModellingToolInfo(ByVal IEDName As String) As cModellingToolInfo

        ' Each field keeps its cModellingToolInfo starting value when the matching Private element
        ' is missing.
        Dim l_ToolInfo = New cModellingToolInfo
        Dim l_node As XPathNavigator
        '
        ' Get Modelling tool ID
        '
        l_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-ModellingToolID""]"), m_NamepaceManager)
        If l_node IsNot Nothing Then
            l_ToolInfo.ModellingToolID = l_node.Value
        End If
        '
        ' Get Modelling tool version
        '
        l_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-ModellingToolVersion""]"), m_NamepaceManager)
        If l_node IsNot Nothing Then
            l_ToolInfo.ModellingToolVersion = l_node.Value
        End If
        Return l_ToolInfo
    End Function

    ''' <summary>
    ''' Returns the element's text as it is, without parsing it.
    ''' </summary>
    Public Function GetSNTPServerCapability(ByVal IEDName As String) As String
        ' "0" is returned when the IED has no FennoZa-SNTPServers element.
        Dim l_Version As String = "0"
        Dim l_XPathNode As XPathNavigator
        '
        ' look for SNTP servers capability
        l_XPathNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-SNTPServers""]"), m_NamepaceManager)
        If l_XPathNode IsNot Nothing Then
            l_Version = l_XPathNode.Value
        End If
        Return l_Version
    End Function

    ''' <summary>
    ''' Gets SNTP client parameters for ed2.
    ''' </summary>
    ''' <param name="IEDName">Name of the ied.</param>
    ''' <param name="pollRate">The sntp poll rate value.</param>
    ''' <param name="extServerIP01">The external server1 IP value.</param>
    ''' <param name="extServerIP02">The external server2 IP value.</param>
    Public Sub GetSNTPParametersEd2(ByVal IEDName As String, ByRef pollRate As UInt32, ByRef extServerIP01 As String, ByRef extServerIP02 As String)

        ' The ByRef outputs are assigned only when their Private element exists, so callers must
        ' set defaults before calling.
        Dim xpathNode As XPathNavigator = Nothing

        'Gets poll rate.
        xpathNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" + IEDName + """]/Private[@type=""SNTP Poll Rate""]"), m_NamepaceManager)
        If (xpathNode IsNot Nothing) Then
            ' Convert.ToInt32 throws on non-numeric text, and the result is then converted to
            ' UInt32, which fails for a negative number.
            pollRate = Convert.ToInt32(xpathNode.Value)
        End If

        'Gets external ipAddress 01.
        xpathNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" + IEDName + """]/Private[@type=""SNTP External Server 1 IP Address""]"), m_NamepaceManager)
        If (xpathNode IsNot Nothing) Then
            extServerIP01 = xpathNode.Value
        End If

        'Gets external ipAddress 02.
        xpathNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" + IEDName + """]/Private[@type=""SNTP External Server 2 IP Address""]"), m_NamepaceManager)
        If (xpathNode IsNot Nothing) Then
            extServerIP02 = xpathNode.Value
        End If

    End Sub

    ''' <summary>
    ''' Returns text rather than a flag. Assigning True or False to the String gives "True" or
    ''' "False", chosen only by whether the time server element exists, not by what it contains.
    ''' </summary>
    Public Function GetTimeServerCapability(ByVal IEDName As String) As String
        Dim l_Capability As String
        Dim l_XPathNode As XPathNavigator
        '
        ' look for time server
        l_XPathNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-TimeServer""]"), m_NamepaceManager)
        If l_XPathNode IsNot Nothing Then
            l_Capability = True
        Else
            l_Capability = False
        End If
        Return l_Capability
    End Function

    ''' <summary>
    ''' ValueAsBoolean follows xs:boolean, so "true" or "1" give True, "false" or "0" give False,
    ''' and other text throws. A missing clock attribute gives False.
    ''' </summary>
    Public Function Get_clock_source_support(ByVal IEDName As String, ByVal APName As String) As Boolean

        Dim l_Result As Boolean = False
        Dim l_clock_capability_node As XPathNavigator

        '
        ' define query string
        l_clock_capability_node = m_Navigator.SelectSingleNode(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/@clock"), m_NamepaceManager)
        If l_clock_capability_node IsNot Nothing Then
            l_Result = l_clock_capability_node.ValueAsBoolean
        End If
        Return l_Result
    End Function

    ''' <summary>
    ''' Returns an empty string when the IED has no unique ID element.
    ''' </summary>
    Public Function GetUniqueID(ByVal IEDName As String) As String
        Dim l_UniqueID As String = String.Empty
        Dim l_XPathNode As XPathNavigator

        '
        ' look for unique identifier
        l_XPathNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-UniqueID""]"), m_NamepaceManager)

        If l_XPathNode IsNot Nothing Then
            l_UniqueID = l_XPathNode.Value
        End If

        Return l_UniqueID

    End Function

    ''' <summary>
    ''' Returns an empty string when the template version element is missing.
    ''' </summary>
    Public Function GetFpnTemplateVersionNumber(ByVal IEDName As String) As String
        Dim l_FpnTemplateVersionNumber As String = String.Empty
        Dim l_XPathNode As XPathNavigator
        '
        ' look for fPN template version number
        l_XPathNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" + IEDName + """]/Private[@type=""fPN-Template-VersionNumber""]"), m_NamepaceManager)
        If l_XPathNode IsNot Nothing Then
            l_FpnTemplateVersionNumber = l_XPathNode.Value
        End If

        Return l_FpnTemplateVersionNumber
    End Function
    Public Function GetFpnVersion(ByVal IEDName As String) As String
        Dim l_Fpn_version As String = String.Empty
        Dim l_XPathNode As XPathNavigator
        '
        ' look for Fpn version
        l_XPathNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" + IEDName + """]/Private[@type=""FennoZa-FlexiblePnVersion""]"), m_NamepaceManager)
        If l_XPathNode IsNot Nothing Then
            l_Fpn_version = l_XPathNode.Value
        End If

        Return l_Fpn_version
    End Function

    ''' <summary>
    ''' Convert.ToBoolean accepts "True" or "False" in any case and throws on other text. Only a
    ''' true value changes the result, which is assigned by converting the text to Boolean again.
    ''' </summary>
    Public Function GetPBSupported(ByVal IEDName As String) As Boolean
        Dim l_result As Boolean = False
        Dim l_XPathNode As XPathNavigator
        '
        ' look for PB supported setting
        l_XPathNode = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-PBSupported""]"), m_NamepaceManager)
        '
        ' default to PBs not supported
        If l_XPathNode IsNot Nothing Then
            If Convert.ToBoolean(l_XPathNode.Value) = True Then
                l_result = l_XPathNode.Value
            End If
        End If

        Return l_result

    End Function


    ''' <summary>
    ''' The major version is the first run of digits and the minor version is the first digits right
    ''' after a dot, so "2.1" gives 2 and 1. Text with no digits after a dot leaves an empty match,
    ''' which Convert.ToByte rejects, and numbers above 255 overflow. A missing element defaults to
    ''' 1.0.
    ''' </summary>
    Public Function Get_MCL_version(ByVal IEDName As String) As cMCL_Version

        Dim l_Node As XPathNavigator
        Dim l_version As String
        Dim l_MCL_version As New cMCL_Version
        '
        ' Query to the node containing the MCL version
        l_Node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-MCLVersion""]"), m_NamepaceManager)
        If l_Node IsNot Nothing Then
            l_version = l_Node.Value
            l_MCL_version.Major_version = Convert.ToByte(Regex.Match(l_version, "[0-9]+").Value)
            l_MCL_version.Minor_version = Convert.ToByte(Regex.Match(l_version, "(?<=\.)[0-9]+").Value)
        Else
            l_MCL_version.Major_version = 1
            l_MCL_version.Minor_version = 0
        End If
        Return l_MCL_version
    End Function

    ''' <summary>
    ''' Parses the same way as Get_MCL_version but defaults to 3.0 when the element is missing.
    ''' </summary>
    Public Function Get_CID_version(ByVal IEDName As String) As cMCL_Version

        Dim l_Node As XPathNavigator
        Dim l_version As String
        Dim l_CID_version As New cMCL_Version
        '
        ' Query to the node containing the CID version
        l_Node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-CIDVersion""]"), m_NamepaceManager)
        If l_Node IsNot Nothing Then
            l_version = l_Node.Value
            l_CID_version.Major_version = Convert.ToByte(Regex.Match(l_version, "[0-9]+").Value)
            l_CID_version.Minor_version = Convert.ToByte(Regex.Match(l_version, "(?<=\.)[0-9]+").Value)
        Else
            l_CID_version.Major_version = 3
            l_CID_version.Minor_version = 0
        End If
        Return l_CID_version
    End Function

    ''' <summary>
    ''' Reads the Header version attribute, not anything under the named IED, and parses it the same
    ''' way as Get_MCL_version. "4.0" gives 4 and 0, and a missing attribute gives 1.0.
    ''' </summary>
    Public Function Get_IEC_version(ByVal IEDName As String) As cIEC_Version
        Dim l_Node As XPathNavigator
        Dim l_version As String
        Dim l_IEC_version As New cIEC_Version
        '
        ' Query to the node containing the header version
        l_Node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/@version"), m_NamepaceManager)
        If l_Node IsNot Nothing Then
            l_version = l_Node.Value
            l_IEC_version.Major_version = Convert.ToByte(Regex.Match(l_version, "[0-9]+").Value)
            l_IEC_version.Minor_version = Convert.ToByte(Regex.Match(l_version, "(?<=\.)[0-9]+").Value)
        Else
            l_IEC_version.Major_version = 1
            l_IEC_version.Minor_version = 0
        End If
        Return l_IEC_version
    End Function

    ''' <summary>
    ''' Edition 2 needs both root attributes present, with version exactly "2007" and revision
    ''' exactly "B". Any other combination, including missing attributes, returns Edition_1.
    ''' </summary>
    Public Function Get_IEC_Edition() As IEC_Edition

        Dim l_version As XPathNavigator
        Dim l_revision As XPathNavigator
        Dim l_IEC_Edition As New IEC_Edition
        l_IEC_Edition = IEC_Edition.Edition_1
        '
        ' Query to get SCL version and revision
        l_version = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/@version"), m_NamepaceManager)
        l_revision = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/@revision"), m_NamepaceManager)
        '
        ' If valid, then check for edition 2 version and revision
        If ((l_version IsNot Nothing) AndAlso (l_revision IsNot Nothing)) Then
            If ((l_version.Value = "2007") And (l_revision.Value = "B")) Then
                l_IEC_Edition = IEC_Edition.Edition_2
            End If
        End If

        Return l_IEC_Edition

    End Function


    ''' <summary>
    ''' Returns 0 when the IED has no ConfDataSet. When ConfDataSet exists but has no max attribute,
    ''' GetAttribute returns an empty string, which Convert.ToInt32 rejects.
    ''' </summary>
    Public Function Get_max_num_dataset_defs(ByVal IEDName As String) As Integer

        Dim l_IED_Node As XPathNavigator

        '
        ' define query string
        l_IED_Node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Services/ConfDataSet"), m_NamepaceManager)
        If l_IED_Node Is Nothing Then
            Return 0
        Else
            Return Convert.ToInt32(l_IED_Node.GetAttribute("max", ""))
        End If
    End Function

    ''' <summary>
    ''' A missing ConfDataSet counts as configurable. Otherwise only a modify attribute of exactly
    ''' "false", with case counting, returns False; a missing attribute reads as empty and returns
    ''' True.
    ''' </summary>
    Public Function Get_configurable_Dataset_support(ByVal IEDName As String) As Boolean

        Dim l_IED_Node As XPathNavigator

        '
        ' define query string
        l_IED_Node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Services/ConfDataSet"), m_NamepaceManager)
        If l_IED_Node Is Nothing Then
            Return True
        Else
            Return Not (String.Equals(l_IED_Node.GetAttribute("modify", ""), "false"))
        End If
    End Function

    ''' <summary>
    ''' There are three outcomes: no ConfDataSet gives 0, a ConfDataSet without maxAttributes gives
    ''' DS_MAX_ATTRIBUTES_DEFAULT (300), and otherwise the parsed attribute is returned, so "100"
    ''' gives 100. The Object holder is converted back to Integer on return.
    ''' </summary>
    Public Function Get_max_dataset_attrs(ByVal IEDName As String) As Integer

        Dim l_IED_Node As XPathNavigator
        Dim l_maxAttributes As Object = 0

        '
        ' define query string
        l_IED_Node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Services/ConfDataSet"), m_NamepaceManager)
        If l_IED_Node IsNot Nothing Then
            '
            ' Pick up the value from the file if it is there ... otherwise default
            Dim l_maxAttributesInFile As String = l_IED_Node.GetAttribute("maxAttributes", "")
            If (Not String.IsNullOrEmpty(l_maxAttributesInFile)) Then
                l_maxAttributes = Convert.ToInt32(l_maxAttributesInFile)
            Else
                l_maxAttributes = DS_MAX_ATTRIBUTES_DEFAULT
            End If
        End If

        Return l_maxAttributes
    End Function

    ''' <summary>
    ''' Unlike the ConfDataSet check, a missing ReportSettings means not configurable. Present
    ''' settings count as configurable unless datSet is exactly "Fix".
    ''' </summary>
    Public Function Get_configurable_RCB_Dataset_support(ByVal IEDName As String) As Boolean

        Dim l_IED_Node As XPathNavigator

        '
        ' define query string
        l_IED_Node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Services/ReportSettings"), m_NamepaceManager)
        If l_IED_Node Is Nothing Then
            Return False
        Else
            Return Not (String.Equals(l_IED_Node.GetAttribute("datSet", ""), "Fix"))
        End If
    End Function

    ''' <summary>
    ''' Applies the same rule as the report check, to GSESettings.
    ''' </summary>
    Public Function Get_configurable_GCB_Dataset_support(ByVal IEDName As String) As Boolean

        Dim l_IED_Node As XPathNavigator

        '
        ' define query string
        l_IED_Node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Services/GSESettings"), m_NamepaceManager)
        If l_IED_Node Is Nothing Then
            Return False
        Else
            Return Not (String.Equals(l_IED_Node.GetAttribute("datSet", ""), "Fix"))
        End If
    End Function


    ''' <summary>
    ''' Returns one entry per LDevice in document order, with only inst filled in. Returns an empty
    ''' array, not Nothing, when nothing matches.
    ''' </summary>
    Public Function GetLogicalDevices(ByVal IEDName As String, ByVal APName As String) As cLogicalDeviceID()

        Dim l_LogicalDevices As cLogicalDeviceID() = Nothing
        Dim Counter As Integer
        Dim l_device_nodes As XPathNodeIterator
        Dim l_device_node As XPathNavigator

        '
        ' define query string
        ReDim l_LogicalDevices(-1)
        ' The LDevice query is built on GetAPConfigPath, the same base path used by
        ' GetLogicalNodes and Get_clock_source_support.
        l_device_nodes = m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice"), m_NamepaceManager)
        Array.Resize(l_LogicalDevices, l_device_nodes.Count)
        Counter = 0
        '
        ' iterate through the results
        For Each l_device_node In l_device_nodes
            l_LogicalDevices(Counter) = New cLogicalDeviceID
            l_LogicalDevices(Counter).Inst = l_device_node.GetAttribute("inst", "")
            Counter = Counter + 1
        Next
        Return l_LogicalDevices
    End Function

    Public Function GetLogicalNodes(ByVal IEDName As String, ByVal APName As String, ByVal LDName As String) As cLogicalNodeID()
        Dim l_LogicalNodes As cLogicalNodeID() = Nothing
        Dim Counter As Integer
        Dim l_XpathNodeIterator As XPathNodeIterator
        Dim l_LNNode As XPathNavigator
        Dim l_PB_Publishing_Node As XPathNavigator
        '
        ' define query string
        ReDim l_LogicalNodes(-1)
        ' The union selects the LN and LN0 children in document order, so the order of the result
        ' follows the file rather than putting LN0 first.
        l_XpathNodeIterator = m_Navigator.Select(AppendNamespace(GetAPConfigPath(IEDName, APName) & "/Server/LDevice[@inst=""" & LDName & """]/LN | " & GetAPConfigPath(IEDName, APName) & "/Server/LDevice[@inst=""" & LDName & """]/LN0"), m_NamepaceManager)
        Array.Resize(l_LogicalNodes, l_XpathNodeIterator.Count)
        Counter = 0
        '
        ' iterate through the results
        For Each l_LNNode In l_XpathNodeIterator
            l_LogicalNodes(Counter) = New cLogicalNodeID
            l_LogicalNodes(Counter).Prefix = l_LNNode.GetAttribute("prefix", "")
            l_LogicalNodes(Counter).lnClass = l_LNNode.GetAttribute("lnClass", "")
            l_LogicalNodes(Counter).Inst = l_LNNode.GetAttribute("inst", "")
            ' The PB publishing flag is set only when this Private element's text is "true" in any
            ' case. Otherwise the flag keeps its cLogicalNodeID starting value.
            l_PB_Publishing_Node = l_LNNode.SelectSingleNode(AppendNamespace("./Private[@type=""GOOSE-Publishing-PB-Dataset""]"), m_NamepaceManager)
            If ((l_PB_Publishing_Node IsNot Nothing) AndAlso (Not String.IsNullOrEmpty(l_PB_Publishing_Node.Value)) AndAlso (l_PB_Publishing_Node.Value.ToLower.Equals("true"))) Then
                l_LogicalNodes(Counter).Publishing_PB_Dataset = True
            End If
            ' An LN0 with no lnClass attribute is reported as LLN0, so callers get a class name
            ' for every LN0.
            If (l_LNNode.LocalName.Equals("LN0") AndAlso (String.IsNullOrEmpty(l_LogicalNodes(Counter).lnClass))) Then
                l_LogicalNodes(Counter).lnClass = "LLN0"
            End If
            Counter = Counter + 1
        Next
        Return l_LogicalNodes

    End Function

    ''' <summary>
    ''' Gets the node's LNodeType id from GetLogicalNodeTemplate, then builds one top-level entry
    ''' per DO of that type. Each entry is tagged with the LD and LN from SignalPath and passed to
    ''' Expand_LN_attribute_contents. If no LNodeType has that id, the result is an empty array.
    ''' </summary>
    Public Function GetLogicalNodeContents(ByVal IEDName As String, ByVal SignalPath As cPath) As cLogicalNode_contents()

        Dim dataobject_nodes As XPathNodeIterator
        Dim dataobject_node As XPathNavigator
        Dim l_LogicalNodeContents As cLogicalNode_contents() = Nothing
        Dim Counter As Integer
        Dim l_LNodeType As String
        l_LogicalNodeContents = Nothing
        ReDim l_LogicalNodeContents(-1)
        '
        ' get the root node element from the logical node
        l_LNodeType = GetLogicalNodeTemplate(IEDName, SignalPath, "")
        '
        ' define query string
        dataobject_nodes = m_Navigator.Select(AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & l_LNodeType & """]/DO"), m_NamepaceManager)
        Array.Resize(l_LogicalNodeContents, dataobject_nodes.Count)
        Counter = 0
        '
        ' iterate through the results
        For Each dataobject_node In dataobject_nodes
            l_LogicalNodeContents(Counter) = New cLogicalNode_contents(Nothing)
            ' The constructor received Nothing, so each top-level DO entry is made its own root
            ' right after it is created.
            l_LogicalNodeContents(Counter).Root_node = l_LogicalNodeContents(Counter)
            l_LogicalNodeContents(Counter).Name = dataobject_node.GetAttribute("name", "")
            l_LogicalNodeContents(Counter).id.LD = SignalPath.LD
            l_LogicalNodeContents(Counter).id.LN = SignalPath.LN
            l_LogicalNodeContents(Counter).id.DOName = l_LogicalNodeContents(Counter).Name
            ' Element_type holds the DO's type attribute, which is the id of the DOType it refers
            ' to.
            l_LogicalNodeContents(Counter).Element_type = dataobject_node.GetAttribute("type", "")
            Expand_LN_attribute_contents(l_LogicalNodeContents(Counter))
            Counter = Counter + 1
        Next
        Return l_LogicalNodeContents
    End Function

    ''' <summary>
    ''' Looks for either version element through a union, and SelectSingleNode takes whichever comes
    ''' first in the file. Only versions above 2.0 return True: "2.1" or "3.0" give True, "2.0" or
    ''' "1.5" give False, and a missing element gives False. Text that Get_MCL_version cannot parse
    ''' fails here in the same way.
    ''' </summary>
    Public Function IsRejuvenatedMelrovexIED(iedName As String) As Boolean
        Dim result As Boolean = False
        Dim Node As XPathNavigator
        Dim version As String
        Dim MCL_version As New cMCL_Version
        '
        ' Query to the node containing the MCL or CID version
        Node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" + iedName + """]/Private[@type=""FennoZa-MCLVersion""] | " + "./SCL/IED[@name=""" + iedName + """]/Private[@type=""FennoZa-CIDVersion""]"), m_NamepaceManager)
        If Node IsNot Nothing Then
            version = Node.Value
            MCL_version.Major_version = Convert.ToByte(Regex.Match(version, "[0-9]+").Value)
            MCL_version.Minor_version = Convert.ToByte(Regex.Match(version, "(?<=\.)[0-9]+").Value)
            If (MCL_version.Major_version > 2) Or (MCL_version.Major_version = 2 AndAlso MCL_version.Minor_version > 0) Then
                result = True
            End If
        End If
        Return result

    End Function

    ''' <summary>
    ''' Convert.ToBoolean accepts "True" or "False" in any case and throws on other text. A missing
    ''' element gives False.
    ''' </summary>
    Public Function IsDeviceSupportsVLAN(iedName As String) As Boolean
        Dim result As Boolean = False
        Dim sclNode As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" + iedName + """]/Private[@type=""VLAN supported""]"), m_NamepaceManager)
        If sclNode IsNot Nothing Then
            result = Convert.ToBoolean(sclNode.Value)
        End If

        Return result

    End Function

End Class
