' Reads an IEC 61850 SCL configuration file and answers queries about its header, IEDs, access
' points, logical devices, data set limits and network addresses. The constructor loads the file
' once into a read-only XPath navigator and registers the namespace prefixes. Every getter then
' runs an XPath through AppendNamespace and m_NamepaceManager against that snapshot. Validate and
' the model-number editors reopen the file on disk instead, and the editors rewrite it. Edits
' saved that way do not show up in the getters until a new cSCL is built for the file.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Schema

Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices.ComTypes
Imports System.ComponentModel


Partial Public Class cSCL

#Region "Member Variables"

    ''' <summary>
    ''' Navigator over the XPathDocument loaded in the constructor. It is an in-memory snapshot, so
    ''' it never reflects later saves made by AddModelNumber or RemoveModelNumber.
    ''' </summary>
    Private m_Navigator As XPathNavigator
    ''' <summary>
    ''' Holds the prefix bindings that every XPath query passes together with its path. It is built
    ''' on the navigator's NameTable so prefixes and node names resolve against the same atoms.
    ''' </summary>
    Private m_NamepaceManager As XmlNamespaceManager


    ''' <summary>
    ''' Prefix bound to the SCL namespace in the constructor.
    ''' </summary>
    Private Const NameSpaceDefinition As String = "r"
    Private Const FENNOZA_NAMESPACE_PREFIX As String = "FennoZa"
    Private Const BINDING_TYPE_DEFAULT As String = "VI"
    ''' <summary>
    ''' The quality sizes agree with each other: 2 bytes of 8 bits give 16 bits, and 16 − 13 = 3,
    ''' the value of QUAL_BIT_SHIFT.
    ''' </summary>
    Private Const NUM_QUAL_BITS As Integer = 13
    Private Const NUM_BITS_PER_BYTE As Integer = 8
    Private Const NUM_QUAL_BYTES As Integer = 2
    Private Const QUAL_BIT_SHIFT As Integer = 3

    ''' <summary>
    ''' Used only when a ConfDataSet element exists but has no maxAttributes value.
    ''' Get_max_dataset_attrs returns 0, not this value, when the element is missing.
    ''' </summary>
    Private Const DS_MAX_ATTRIBUTES_DEFAULT As Integer = 300

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Shared accessor, so callers can read QUAL_BIT_SHIFT without an instance.
    ''' </summary>
    Public Shared ReadOnly Property QualBitShift As Integer
        Get
            Return QUAL_BIT_SHIFT
        End Get
    End Property


    ''' <summary>
    ''' Loads and parses the whole file at once. A missing file or malformed XML throws here, before
    ''' any getter can run.
    ''' </summary>
    Public Sub New(ByVal SCLFilename As String)
        m_SCLFilename = SCLFilename

        Dim XPathDoc As New XPathDocument(m_SCLFilename)
        m_Navigator = XPathDoc.CreateNavigator()
        m_NamepaceManager = New XmlNamespaceManager(m_Navigator.NameTable)
        ' Every query path uses this prefix for elements in the SCL namespace, so it must be
        ' registered before any getter runs.
        m_NamepaceManager.AddNamespace(NameSpaceDefinition, "http://www.iec.ch/61850/2003/SCL")
        m_NamepaceManager.AddNamespace(FENNOZA_NAMESPACE_PREFIX, "http://www.zallanex-electric.com/FennoZa/XMLSchema")

    End Sub


#End Region

    ''' <summary>
    ''' Being Shared, this is a single reader for all instances. The Shared ValidationCallBack
    ''' reaches it through this field so it can close it.
    ''' </summary>
    Private Shared m_ValidatingReader As XmlReader

#Region "Public Methods"
    ''' <summary>
    ''' Validation runs in two phases. The first builds the schema set and the reader, and any
    ''' failure there is wrapped with the major schema error message. The second reads the whole
    ''' file so that every node passes through the validator. Validate returns normally only if no
    ''' validation event was raised.
    ''' </summary>
    Public Sub Validate(ByVal SCLSchemaPath As String)

        'Check SCL File against schema
        Try
            Dim schemas As New XmlSchemaSet
            ' Loads the schema from SCLSchemaPath under the SCL target namespace. An unreadable or
            ' invalid schema throws and is reported through the catch below.
            schemas.Add("http://www.iec.ch/61850/2003/SCL", SCLSchemaPath)

            Dim ReaderSettings = New XmlReaderSettings
            ReaderSettings.ValidationType = ValidationType.Schema
            ReaderSettings.Schemas = schemas
            ' Must be attached before XmlReader.Create, because the settings are applied when the
            ' reader is created.
            AddHandler ReaderSettings.ValidationEventHandler, New ValidationEventHandler(AddressOf SCLLib.cSCL.ValidationCallBack)
            m_ValidatingReader = XmlReader.Create(m_SCLFilename, ReaderSettings)
        Catch ex As Exception
            If Not m_ValidatingReader Is Nothing Then
                m_ValidatingReader.Close()
            End If
            Throw New Exception(My.Resources.SCHEMA_ERROR_MAJOR & vbNewLine & ex.Message)
        End Try

        'read entire file
        Try
            ' The body is empty on purpose: reading drives validation, and the callback throws on
            ' the first reported problem. Malformed XML also throws from Read and reaches the
            ' caller without wrapping. The Finally closes the reader in both cases.
            While m_ValidatingReader.Read

            End While
        Finally
            m_ValidatingReader.Close()
        End Try


    End Sub


    ''' <summary>
    ''' Throwing here aborts the Read loop in Validate on the first reported error. The shared
    ''' reader is closed first so the file is not left open. The loop's Try has no Catch, so this
    ''' message reaches the caller unwrapped.
    ''' </summary>
    Private Shared Sub ValidationCallBack(ByVal sender As Object, ByVal e As ValidationEventArgs)
        If Not m_ValidatingReader Is Nothing Then
            m_ValidatingReader.Close()
        End If
        Throw New Exception(m_SCLFilename & " " & My.Resources.SCHEMA_ERROR_NOT_VALID & vbNewLine & e.Message)
    End Sub


#Region "SCL Header"

    ''' <summary>
    ''' Fills a cSCLHeaderData from the Header element's id, version, revision and toolID attributes
    ''' and its Text child. Any part that is absent leaves that property at its default rather than
    ''' failing.
    ''' </summary>
    Public Function GetSCLHeaderData() As cSCLHeaderData

        Dim SCLHeader As New cSCLHeaderData
        Dim HeaderID_node As XPathNavigator
        Dim HeaderVersion_node As XPathNavigator
        Dim HeaderRevision_node As XPathNavigator
        Dim HeaderToolID_node As XPathNavigator
        Dim HeaderText_node As XPathNavigator


        HeaderID_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/@id"), m_NamepaceManager)
        If Not HeaderID_node Is Nothing Then
            SCLHeader.HeaderID = HeaderID_node.Value
        End If
        HeaderVersion_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/@version"), m_NamepaceManager)
        If Not HeaderVersion_node Is Nothing Then
            SCLHeader.HeaderVersion = HeaderVersion_node.Value
        End If
        HeaderRevision_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/@revision"), m_NamepaceManager)
        If Not HeaderRevision_node Is Nothing Then
            SCLHeader.HeaderRevision = HeaderRevision_node.Value
        End If
        HeaderToolID_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/@toolID"), m_NamepaceManager)
        If Not HeaderToolID_node Is Nothing Then
            SCLHeader.HeaderToolID = HeaderToolID_node.Value
        End If
        ' The Value of an element navigator is all of its descendant text joined together, not
        ' just its first text node.
        HeaderText_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/Text"), m_NamepaceManager)
        If Not HeaderText_node Is Nothing Then
            SCLHeader.HeaderText = HeaderText_node.Value
        End If

        Return SCLHeader

    End Function
#End Region


#Region "SCL Modelling Tool Info"

    ''' <summary>
    ''' Returns the text of each model-number Private entry of the named IED, in document order. An
    ''' unknown IED or an IED with no entries gives an empty array, not Nothing.
    ''' </summary>
    Public Function GetModelNumbers(IEDName As String) As String()
        Dim aModelNumbers(-1) As String
        Dim ModelNumberNodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-ModelNumber""]"), m_NamepaceManager)

        ' Sizing the array from Count first lets the loop fill it by index. Count works on a
        ' clone, so the iteration below still starts at the first node.
        Array.Resize(aModelNumbers, ModelNumberNodes.Count)
        Dim index As Integer = 0
        For Each ModelNo As XPathNavigator In ModelNumberNodes
            aModelNumbers(index) = ModelNo.Value
            index += 1
        Next

        Return aModelNumbers

    End Function

    ''' <summary>
    ''' Adds a model number by copying the first existing entry of that IED. An IED with no entry
    ''' yet is left unchanged and False is returned. Existing values are not checked, so adding a
    ''' value that is already present creates a duplicate.
    ''' </summary>
    Public Function AddModelNumber(IEDName As String, ModelNumber As String) As Boolean
        Dim bUpdated As Boolean = False
        ' A separate XmlDocument is loaded because the XPath navigator is read-only.
        ' PreserveWhitespace keeps the file's formatting when it is saved back.
        Dim xmlDocument As New XmlDocument() With {.PreserveWhitespace = True}
        xmlDocument.Load(m_SCLFilename)

        Dim ModelNumberNode As XmlNode = xmlDocument.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-ModelNumber""]"), m_NamepaceManager)

        If Not ModelNumberNode Is Nothing Then

            ' A deep clone keeps the Private element's type attribute and namespace, so only the
            ' text needs replacing.
            Dim NewModelNumberNode As XmlNode = ModelNumberNode.CloneNode(True)
            NewModelNumberNode.InnerText = ModelNumber

            ' The new entry goes before the existing one. The whitespace node below then puts the
            ' old entry back on its own line, indented by two tabs.
            ModelNumberNode.ParentNode.InsertBefore(NewModelNumberNode, ModelNumberNode)
            Dim newLine As XmlWhitespace = xmlDocument.CreateWhitespace(vbCrLf & vbTab & vbTab)
            NewModelNumberNode.ParentNode.InsertAfter(newLine, NewModelNumberNode)

            'Saves the file
            xmlDocument.Save(m_SCLFilename)
            bUpdated = True
        End If

        Return bUpdated

    End Function

    ''' <summary>
    ''' Removes the first model-number entry of the IED whose text equals ModelNumber exactly, case
    ''' included. The file is saved only when a match is found, and the return value tells whether
    ''' that happened.
    ''' </summary>
    Public Function RemoveModelNumber(IEDName As String, ModelNumber As String) As Boolean

        Dim bUpdated As Boolean = False

        Dim xmlDocument As New XmlDocument() With {.PreserveWhitespace = True}
        xmlDocument.Load(m_SCLFilename)

        Dim ModelNumberNodes As XmlNodeList = xmlDocument.SelectNodes(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-ModelNumber""]"), m_NamepaceManager)

        For Each n As XmlNode In ModelNumberNodes
            If n.InnerText.Equals(ModelNumber) Then
                n.ParentNode.RemoveChild(n)

                'Saves the file
                xmlDocument.Save(m_SCLFilename)

                bUpdated = True
                ' Leaving right after the removal means that even when several entries match, only
                ' one is removed per call.
                Exit For
            End If
        Next

        Return bUpdated

    End Function

    ''' <summary>
    ''' Reads the tool ID and tool version Private entries of the IED. Each is looked up on its own,
    ''' so one can be filled while the other keeps its default.
    ''' </summary>
    Public Function GetModellingToolInfo(ByVal IEDName As String) As cModellingToolInfo
        Dim ModellingToolInfo As New cModellingToolInfo

        Dim ModellingToolID_node As XPathNavigator
        Dim ModellingToolVersion_node As XPathNavigator

        ModellingToolID_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-ModellingToolID""]"), m_NamepaceManager)
        If Not ModellingToolID_node Is Nothing Then
            ModellingToolInfo.ModellingToolID = ModellingToolID_node.Value
        End If

        ModellingToolVersion_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-ModellingToolVersion""]"), m_NamepaceManager)
        If Not ModellingToolVersion_node Is Nothing Then
            ModellingToolInfo.ModellingToolVersion = ModellingToolVersion_node.Value
        End If

        Return ModellingToolInfo

    End Function

#End Region


#Region "TimeServerCapability"

    ''' <summary>
    ''' Returns the text of the SNTP servers Private entry unchanged. When the entry is absent it
    ''' returns the string "0".
    ''' </summary>
    Public Function GetSNTPServerCapability(IEDName As String) As String

        Dim SNTPServers As String = "0"
        Dim SNTPServers_node As XPathNavigator

        SNTPServers_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-SNTPServers""]"), m_NamepaceManager)
        If Not SNTPServers_node Is Nothing Then
            SNTPServers = SNTPServers_node.Value
        End If

        Return SNTPServers
    End Function

    ''' <summary>
    ''' Sets each ByRef output only when its Private entry exists, so the caller's values stay as
    ''' they were for missing entries.
    ''' </summary>
    Public Sub GetSNTPParametersEd2(ByVal IEDName As String, ByRef pollRate As UInteger, ByRef extServerIP01 As String, ByRef extServerIP02 As String)

        Dim SNTPPollRate As String
        Dim SNTPPollRate_Node As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""SNTP Poll Rate""]"), m_NamepaceManager)
        If Not SNTPPollRate_Node Is Nothing Then
            SNTPPollRate = SNTPPollRate_Node.Value
            ' The value is parsed as Int32 and then converted. A negative number such as "-5"
            ' throws OverflowException in CUInt, and text that is not a number throws
            ' FormatException.
            pollRate = CUInt(Convert.ToInt32(SNTPPollRate))
        End If

        Dim SNTPExtServerIP01 As String
        Dim SNTPExtServerIP01_Node As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""SNTP External Server 1 IP Address""]"), m_NamepaceManager)
        If Not SNTPExtServerIP01_Node Is Nothing Then
            SNTPExtServerIP01 = SNTPExtServerIP01_Node.Value
            extServerIP01 = SNTPExtServerIP01
        End If

        Dim SNTPExtServerIP02 As String
        Dim SNTPExtServerIP02_Node As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""SNTP External Server 2 IP Address""]"), m_NamepaceManager)
        If Not SNTPExtServerIP02_Node Is Nothing Then
            SNTPExtServerIP02 = SNTPExtServerIP02_Node.Value
            extServerIP02 = SNTPExtServerIP02
        End If

    End Sub

    ''' <summary>
    ''' Returns the string "True" or "False", produced by CStr. Only the presence of the time-server
    ''' Private entry counts; its text is ignored.
    ''' </summary>
    Public Function GetTimeServerCapability(IEDName As String) As String

        Dim Support As String = CStr(False)

        Dim TimeServerCapability_Node As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-TimeServer""]"), m_NamepaceManager)
        If Not TimeServerCapability_Node Is Nothing Then
            Support = CStr(True)
        End If
        Return Support

    End Function

    Public Function Get_clock_source_support(IEDName As String, APName As String) As Boolean
        Dim clock As Boolean = False
        Dim pClock As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/@clock"), m_NamepaceManager)
        If Not pClock Is Nothing Then
            ' ValueAsBoolean uses XML Schema boolean rules: "true" and "1" give True, "false" and
            ' "0" give False, and any other text throws.
            clock = pClock.ValueAsBoolean
        End If
        Return clock

    End Function

#End Region

#Region "Unique ID"

    ''' <summary>
    ''' Returns the UniqueID Private text, or an empty string when the IED has none.
    ''' GenerateIEDSummary checks the same entry's presence to set MelrovexIED.
    ''' </summary>
    Public Function GetUniqueID(IEDName As String) As String
        Dim UniqueID As String = String.Empty

        Dim UniqueID_node As XPathNavigator
        UniqueID_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-UniqueID""]"), m_NamepaceManager)
        If Not UniqueID_node Is Nothing Then
            UniqueID = UniqueID_node.Value
        End If

        Return UniqueID
    End Function

#End Region

#Region "FPN Version"

    ''' <summary>
    ''' Returns an empty string when the entry is missing. GenerateIEDSummary copies the result into
    ''' FpnSupport.
    ''' </summary>
    Public Function GetFpnVersion(IEDName As String) As String
        Dim fpnString As String = String.Empty

        Dim fpn_node As XPathNavigator
        fpn_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-FlexiblePnVersion""]"), m_NamepaceManager)
        If Not fpn_node Is Nothing Then
            fpnString = fpn_node.Value
        End If

        Return fpnString
    End Function

#End Region

#Region "PB Supported"

    Public Function GetPBSupported(IEDName As String) As Boolean
        Dim PBSupported As Boolean = False

        Dim PBSupported_node As XPathNavigator

        PBSupported_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-PBSupported""]"), m_NamepaceManager)

        If Not PBSupported_node Is Nothing Then
            ' Convert.ToBoolean accepts only "True" or "False", in any case and with surrounding
            ' spaces trimmed, and throws on other text such as "1". A value of "false" leaves the
            ' result False.
            If Convert.ToBoolean(PBSupported_node.Value) = True Then
                PBSupported = CType(PBSupported_node.Value, Boolean)
            End If
        End If

        Return PBSupported
    End Function

#End Region

#Region "FennoZa Configuration Language versions"

    ''' <summary>
    ''' Parses "major.minor" from the MCL version Private entry. Without the entry it returns 1.0.
    ''' </summary>
    Public Function Get_MCL_version(IEDName As String) As cMCL_Version
        Dim version As New cMCL_Version
        Dim sVersion As String
        Dim MCLVersion_node As XPathNavigator

        MCLVersion_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-MCLVersion""]"), m_NamepaceManager)
        If Not MCLVersion_node Is Nothing Then
            sVersion = MCLVersion_node.Value
            ' The major part is the first run of digits anywhere in the text. For "MCL 2.10" that
            ' gives 2.
            version.Major_version = Convert.ToByte(Regex.Match(sVersion, "[0-9]+").Value)
            ' The minor part is the first digit run that follows a dot, so "2.10" gives 10 and
            ' "1.2.3" gives 2. Text with no dot gives an empty match, and Convert.ToByte throws on
            ' it. Parts above 255 throw OverflowException.
            version.Minor_version = Convert.ToByte(Regex.Match(sVersion, "(?<=\.)[0-9]+").Value)
        Else
            'Older files omitted the private data. These files were with MCL 1.0
            version.Major_version = 1
            version.Minor_version = 0
        End If
        Return version
    End Function

    ''' <summary>
    ''' Parses the version the same way as Get_MCL_version, but from the CID version entry, and
    ''' returns 3.0 when the entry is absent.
    ''' </summary>
    Public Function Get_CID_version(IEDName As String) As cMCL_Version
        Dim version As New cMCL_Version
        Dim sVersion As String
        Dim CIDVersion_node As XPathNavigator

        CIDVersion_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Private[@type=""FennoZa-CIDVersion""]"), m_NamepaceManager)
        If Not CIDVersion_node Is Nothing Then
            sVersion = CIDVersion_node.Value
            version.Major_version = Convert.ToByte(Regex.Match(sVersion, "[0-9]+").Value)
            version.Minor_version = Convert.ToByte(Regex.Match(sVersion, "(?<=\.)[0-9]+").Value)
        Else
            'Older files omitted the private data. These files were with CID version 3.0
            version.Major_version = 3
            version.Minor_version = 0
        End If

        Return version

    End Function

    Public Function Get_IEC_version(IEDName As String) As cIEC_Version
        Dim version As New cIEC_Version
        Dim sVersion As String
        Dim IECVersion_node As XPathNavigator

        ' Reads the version attribute of the Header element, not of the SCL root. Get_IEC_Edition
        ' uses the root attributes instead.
        IECVersion_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Header/@version"), m_NamepaceManager)
        If Not IECVersion_node Is Nothing Then
            sVersion = IECVersion_node.Value
            version.Major_version = Convert.ToByte(Regex.Match(sVersion, "[0-9]+").Value)
            version.Minor_version = Convert.ToByte(Regex.Match(sVersion, "(?<=\.)[0-9]+").Value)
        Else
            version.Major_version = 1
            version.Minor_version = 0
        End If

        Return version

    End Function

#End Region

    ''' <summary>
    ''' Edition_2 is returned only when the root SCL element has version "2007" and revision "B",
    ''' both compared exactly. Any other pair, or a missing attribute, gives Edition_1.
    ''' </summary>
    Public Function Get_IEC_Edition() As IEC_Edition
        Dim pVersion As XPathNavigator
        Dim pRevision As XPathNavigator
        Dim Interface_Ed As IEC_Edition = IEC_Edition.Edition_1

        pVersion = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/@version"), m_NamepaceManager)
        pRevision = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/@revision"), m_NamepaceManager)

        If Not pVersion Is Nothing AndAlso
            Not pRevision Is Nothing AndAlso
            (pVersion.Value = "2007" And pRevision.Value = "B") Then

            Interface_Ed = IEC_Edition.Edition_2

        End If

        Return Interface_Ed
    End Function

#Region "DataSet definitions"

    '<ConfDataSet datSet="Fix" max="68" modify="true" maxAttributes="30000"/>
    Public Function Get_max_num_dataset_defs(IEDName As String) As Integer
        ' Returns ConfDataSet's max attribute as an integer, or 0 when the IED has no ConfDataSet.
        ' If the element exists but has no max attribute, GetAttribute returns an empty string and
        ' Convert.ToInt32 throws FormatException.
        Dim CONF_DataSet_node As XPathNavigator
        Dim MaxNumDataSetDefs As String

        CONF_DataSet_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Services/ConfDataSet"), m_NamepaceManager)
        If CONF_DataSet_node Is Nothing Then
            Return 0
        End If

        MaxNumDataSetDefs = CONF_DataSet_node.GetAttribute("max", "")

        Return Convert.ToInt32(MaxNumDataSetDefs)

    End Function

    ''' <summary>
    ''' Data sets count as configurable unless ConfDataSet says otherwise. A missing element returns
    ''' True.
    ''' </summary>
    Public Function Get_configurable_Dataset_support(IEDName As String) As Boolean

        Dim CONF_DataSet_node As XPathNavigator

        CONF_DataSet_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Services/ConfDataSet"), m_NamepaceManager)
        If CONF_DataSet_node Is Nothing Then
            Return True
        End If

        ' The comparison is case-sensitive, so only the exact text "false" disables configuration;
        ' "False" still returns True.
        If String.Equals(CONF_DataSet_node.GetAttribute("modify", ""), "false") Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Returns the maximum number of attributes supported in the dataset
    ''' </summary>
    ''' <param name="IEDName"></param>
    ''' <returns>The maximum number of attributes supported. If maxAttributes is not informed as attribute of the Template then 300 is returned. </returns>
    Public Function Get_max_dataset_attrs(IEDName As String) As Integer

        Dim CONF_DataSet_node As XPathNavigator
        ' Starts at 0, so an IED with no ConfDataSet returns 0.
        Dim max As Object = 0
        Dim attributeValue As String

        CONF_DataSet_node = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Services/ConfDataSet"), m_NamepaceManager)

        If Not CONF_DataSet_node Is Nothing Then
            attributeValue = CONF_DataSet_node.GetAttribute("maxAttributes", "")
            If String.IsNullOrEmpty(attributeValue) Then
                max = DS_MAX_ATTRIBUTES_DEFAULT
            Else
                max = Convert.ToInt32(attributeValue)
            End If
        End If

        Return CInt(max)

    End Function

    ''' <summary>
    ''' Unlike Get_configurable_Dataset_support, a missing ReportSettings element means not
    ''' configurable. Only datSet="Fix" also returns False; any other value, including a missing
    ''' attribute, returns True.
    ''' </summary>
    Public Function Get_configurable_RCB_Dataset_support(IEDName As String) As Boolean

        Dim pReportSettings As XPathNavigator

        pReportSettings = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Services/ReportSettings"), m_NamepaceManager)

        If pReportSettings Is Nothing Then
            Return False
        End If

        If String.Equals(pReportSettings.GetAttribute("datSet", ""), "Fix") Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Same rule as for report control blocks, applied to GSESettings: False when the element is
    ''' missing or datSet is exactly "Fix".
    ''' </summary>
    Public Function Get_configurable_GCB_Dataset_support(IEDName As String) As Boolean

        Dim pGSESettings As XPathNavigator

        pGSESettings = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/Services/GSESettings"), m_NamepaceManager)

        If pGSESettings Is Nothing Then
            Return False
        End If

        If String.Equals(pGSESettings.GetAttribute("datSet", ""), "Fix") Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region

#End Region
#Region "Generate Tree View"

    ''' <summary>
    ''' Lists the inst attribute of each LDevice under the access point's Server, in document order.
    ''' An LDevice without inst gives an empty string.
    ''' </summary>
    Public Function GetLogicalDevices(IEDName As String, APName As String) As cLogicalDeviceID()

        Dim LDList(-1) As cLogicalDeviceID
        Dim index As Integer = 0

        ''Logical Device node 
        Dim LogicalDeviceNodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/LDevice"), m_NamepaceManager)

        Array.Resize(LDList, LogicalDeviceNodes.Count)

        For Each LDevice As XPathNavigator In LogicalDeviceNodes

            LDList(index) = New cLogicalDeviceID
            LDList(index).Inst = LDevice.GetAttribute("inst", "")
            index += 1

        Next

        Return LDList

    End Function

    ''' <summary>
    ''' Gets the logical node names and instance values by extracting the LNs and LN0s from the specified LDevice.
    ''' </summary>
    ''' <param name="IEDName">Name of the device</param>
    ''' <param name="APName">Name of the access point</param>
    ''' <param name="LDName">Name of the LDevice</param>
    ''' <returns>An array of logical node Ids</returns>
    ''' <remarks></remarks>
    Public Function GetLogicalNodes(IEDName As String, APName As String, LDName As String) As cLogicalNodeID()
        Dim LNList(-1) As cLogicalNodeID
        Dim index As Integer = 0
        ' The union returns LN and LN0 elements in document order, so LN0 appears wherever it sits
        ' in the file, usually first.
        Dim pLNodeNodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/LDevice[@inst=""" & LDName & """]/LN | " &
            "./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/LDevice[@inst=""" & LDName & """]/LN0"), m_NamepaceManager)
        Array.Resize(LNList, pLNodeNodes.Count)

        For Each LN As XPathNavigator In pLNodeNodes
            LNList(index) = New cLogicalNodeID
            LNList(index).Prefix = LN.GetAttribute("prefix", "")
            LNList(index).lnClass = LN.GetAttribute("lnClass", "")
            LNList(index).Inst = LN.GetAttribute("inst", "")
            ' The flag is set only when this Private entry's text, lowercased, equals "true". A
            ' missing entry or any other text leaves the flag at its default.
            Dim Publishing_GOOSE_dataSet As XPathNavigator = LN.SelectSingleNode(AppendNamespace("./Private[@type=""GOOSE-Publishing-PB-Dataset""]"), m_NamepaceManager)
            If Not Publishing_GOOSE_dataSet Is Nothing AndAlso
            Not String.IsNullOrEmpty(Publishing_GOOSE_dataSet.Value) AndAlso Publishing_GOOSE_dataSet.Value.ToLower.Equals("true") Then
                LNList(index).Publishing_PB_Dataset = True
            End If
            ' An LN0 with no lnClass is reported as "LLN0", so callers see a class for it.
            If LN.LocalName.Equals("LN0") AndAlso String.IsNullOrEmpty(LNList(index).lnClass) Then
                LNList(index).lnClass = "LLN0"
            End If
            index += 1
        Next

        Return LNList

    End Function

    ''' <summary>
    ''' Finds the LNodeType whose id GetLogicalNodeTemplate returns for the signal path and creates
    ''' one entry per DO child. If no LNodeType has that id, the result is an empty array.
    ''' </summary>
    Public Function GetLogicalNodeContents(IEDName As String, SignalPath As cPath) As cLogicalNode_contents()

        Dim DevafultLNList(-1) As cLogicalNode_contents
        Dim index As Integer = 0

        Dim LogicalNodeTemplateNodes As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/DataTypeTemplates/LNodeType[@id=""" & GetLogicalNodeTemplate(IEDName, SignalPath) & """]/DO"), m_NamepaceManager)

        Array.Resize(DevafultLNList, LogicalNodeTemplateNodes.Count)

        For Each DataEntity As XPathNavigator In LogicalNodeTemplateNodes

            DevafultLNList(index) = New cLogicalNode_contents(Nothing)
            ' Each DO entry is the root of its own tree. This is set before
            ' Expand_LN_attribute_contents so the expansion starts from a known root.
            DevafultLNList(index).Root_node = DevafultLNList(index)

            DevafultLNList(index).Name = DataEntity.GetAttribute("name", "")
            ' Only LD and LN come from SignalPath. DOName comes from the template's DO name, which
            ' ties the id to that DO.
            DevafultLNList(index).id.LD = SignalPath.LD
            DevafultLNList(index).id.LN = SignalPath.LN
            DevafultLNList(index).id.DOName = DevafultLNList(index).Name
            DevafultLNList(index).Element_type = DataEntity.GetAttribute("type", "")

            Expand_LN_attribute_contents(DevafultLNList(index))

            index += 1

        Next

        Return DevafultLNList

    End Function
#End Region

#Region "IED Summary Functions"
    ''' <summary>
    ''' Generates an array of identities for each accessPoint of each IED of the SCLl file.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GenerateIEDSummary() As cIEDIdentification()
        Dim IEDIdentificationList(-1) As cIEDIdentification
        ' One summary is made per AccessPoint, not per IED. An IED with two access points gives
        ' two entries that repeat the same IED fields.
        Dim nAccessPoints As XPathNodeIterator = m_Navigator.Select(AppendNamespace("./SCL/IED/AccessPoint"), m_NamepaceManager)
        Array.Resize(IEDIdentificationList, nAccessPoints.Count)
        Dim index As Integer = 0
        For Each LogicalNode As XPathNavigator In nAccessPoints
            IEDIdentificationList(index) = New cIEDIdentification
            With IEDIdentificationList(index)
                .Filename = m_SCLFilename
                .Connected = False
                .MelrovexIED = True
                .ClockSource = False
                ' The header is read again for every entry, so each summary gets its own
                ' cSCLHeaderData object.
                .SCLHeader = GetSCLHeaderData()
                ' MelrovexIED stays True only when the parent IED has a UniqueID private entry.
                If LogicalNode.SelectSingleNode(AppendNamespace("../Private[@type=""FennoZa-UniqueID""]"), m_NamepaceManager) Is Nothing Then
                    .MelrovexIED = False
                End If
                .APName = LogicalNode.GetAttribute("name", "")
                .APDescription = LogicalNode.GetAttribute("desc", "")
                ' Only a clock attribute of "true", in any case, sets ClockSource. "1" or a
                ' missing attribute gives False.
                IEDIdentificationList(index).ClockSource = String.Equals(LogicalNode.GetAttribute("clock", "").ToLowerInvariant(), "true")
                ' The parent of the AccessPoint is its IED element, which provides every IED-level
                ' field below.
                Dim IntelligentElectronicDeviceNode As XPathNavigator = LogicalNode.SelectSingleNode("..", m_NamepaceManager)
                .IEDName = IntelligentElectronicDeviceNode.GetAttribute("name", "")
                .IEDDescription = IntelligentElectronicDeviceNode.GetAttribute("desc", "")
                .IEDType = IntelligentElectronicDeviceNode.GetAttribute("type", "")
                .IEDManufacturer = IntelligentElectronicDeviceNode.GetAttribute("manufacturer", "")
                .ConfigRev = IntelligentElectronicDeviceNode.GetAttribute("configVersion", "")
                .FpnSupport = GetFpnVersion(.IEDName)

                ' Uses the file's current model numbers as loaded at construction.
                .ModelNumbers = GetModelNumbers(IEDIdentificationList(index).IEDName)

                ''Check if the IED/AccessPoint is connected to a subnetwork
                Dim ConnectedAP As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & .IEDName & """ and @apName=""" & .APName & """]"), m_NamepaceManager)
                ' The subnetwork name, the rejuvenation check and the VLAN check run only for
                ' access points that are connected. Unconnected ones keep their defaults.
                If Not ConnectedAP Is Nothing Then
                    .Connected = True
                    ' The ConnectedAP's parent is its SubNetwork, whose name attribute becomes
                    ' SubNetworkName.
                    .SubNetworkName = ConnectedAP.SelectSingleNode("../@name", m_NamepaceManager).Value
                    'Check if the IED must be considered as Rejuvenated 
                    If IsRejuvenatedMelrovexIED(.IEDName) Then
                        'identify it as rejuvenated IED
                        .bRejuv = True
                        ' extract name of 2nd subnet
                        Dim pSecondSubnetName = ConnectedAP.SelectSingleNode(AppendNamespace("./Private[@type=""2nd-SUBNET-NAME""]"), m_NamepaceManager)
                        If Not pSecondSubnetName Is Nothing Then
                            .SubNetName2 = pSecondSubnetName.Value
                        End If
                    End If
                    If IsDeviceSupportsVLAN(.IEDName) Then
                        .VLANSupport = True
                    End If
                End If

            End With
            index += 1

        Next
        Return IEDIdentificationList
    End Function

    ''' <summary>
    ''' True when the version entry gives a version above 2.0. For example 2.1 and 3.0 count, while
    ''' 2.0 and 1.5 do not. No version entry gives False.
    ''' </summary>
    Public Function IsRejuvenatedMelrovexIED(iedName As String) As Boolean
        Dim result As Boolean = False
        ' When both the MCL and CID entries exist, SelectSingleNode returns whichever comes first
        ' in the document.
        Dim MosxVersionInfo As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & iedName & """]/Private[@type=""FennoZa-MCLVersion""] | " &
                                                                                             "./SCL/IED[@name=""" & iedName & """]/Private[@type=""FennoZa-CIDVersion""]"), m_NamepaceManager)
        If Not MosxVersionInfo Is Nothing Then
            Dim sVersion As String = MosxVersionInfo.Value
            Dim version As New cMCL_Version
            version.Major_version = Convert.ToByte(Regex.Match(sVersion, "[0-9]+").Value)
            version.Minor_version = Convert.ToByte(Regex.Match(sVersion, "(?<=\.)[0-9]+").Value)
            ' Parses the text the same way as Get_MCL_version, so a value with no dot makes
            ' Convert.ToByte throw here.
            If version.Major_version > 2 Or (version.Major_version = 2 AndAlso version.Minor_version > 0) Then
                result = True
            End If
        End If
        Return result
    End Function

    Public Function IsDeviceSupportsVLAN(iedName As String) As Boolean
        Dim result As Boolean = False
        Dim VLANSupportInfo As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & iedName & """]/Private[@type=""VLAN supported""]"), m_NamepaceManager)
        If Not VLANSupportInfo Is Nothing Then
            ' Convert.ToBoolean throws FormatException for text other than "True" or "False", such
            ' as "yes" or "1".
            result = Convert.ToBoolean(VLANSupportInfo.Value)
        End If
        Return result
    End Function
#End Region

#Region "Address Configuration"

    ''' <summary>
    ''' Collects the IP, subnet mask, gateway, default media, subnetwork name and ports from the
    ''' ConnectedAP of the IED and access point. A field with no matching P entry keeps its default,
    ''' and an unconnected access point leaves Connected False.
    ''' </summary>
    Public Function ExtractAddressConfiguration(IEDName As String, APName As String) As cEthConfiguration
        Dim EthConfig As New cEthConfiguration
        'Check if the IED/AccessPoint is connected to a subnetwork
        EthConfig.Connected = False
        Dim ConnectedAP As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/Communication/SubNetwork/ConnectedAP[@iedName=""" & IEDName & """ and @apName=""" & APName & """]"), m_NamepaceManager)
        If Not ConnectedAP Is Nothing Then
            EthConfig.Connected = True
            ' Each address parameter is a P element picked by its type attribute under Address.
            ' The text of the first match is used.
            Dim pIPAddress As XPathNavigator = ConnectedAP.SelectSingleNode(AppendNamespace("./Address/P[@type=""IP""]"), m_NamepaceManager)
            If Not pIPAddress Is Nothing Then
                EthConfig.IPAddress = pIPAddress.Value
            End If
            Dim pIPSubNet As XPathNavigator = ConnectedAP.SelectSingleNode(AppendNamespace("./Address/P[@type=""IP-SUBNET""]"), m_NamepaceManager)
            If Not pIPSubNet Is Nothing Then
                EthConfig.SubNetMask = pIPSubNet.Value
            End If
            Dim pGateway As XPathNavigator = ConnectedAP.SelectSingleNode(AppendNamespace("./Address/P[@type=""IP-GATEWAY""]"), m_NamepaceManager)
            If Not pGateway Is Nothing Then
                EthConfig.Gateway = pGateway.Value
            End If
            Dim pDefaultLinkType As XPathNavigator = ConnectedAP.SelectSingleNode(AppendNamespace("./PhysConn/P[@type=""Type""]"), m_NamepaceManager)
            If Not pDefaultLinkType Is Nothing Then
                EthConfig.DefaultMedia = pDefaultLinkType.Value
            End If
            Dim pSubNetwork As XPathNavigator = ConnectedAP.SelectSingleNode("..", m_NamepaceManager)
            If Not pSubNetwork Is Nothing Then
                EthConfig.SubNetWorkName = pSubNetwork.GetAttribute("name", "")
            End If
            EthConfig.Ports = GetPortAssignments(ConnectedAP, 1, CStr(0))
        End If
        ' The server timeout is read from the IED section whether or not the access point is
        ' connected, so it can be set while Connected stays False.
        Dim server_timeout As XPathNavigator = m_Navigator.SelectSingleNode(AppendNamespace("./SCL/IED[@name=""" & IEDName & """]/AccessPoint[@name=""" & APName & """]/Server/@timeout"), m_NamepaceManager)
        If Not server_timeout Is Nothing Then
            EthConfig.Timeout = server_timeout.Value
        End If
        Return EthConfig
    End Function

#End Region

End Class
