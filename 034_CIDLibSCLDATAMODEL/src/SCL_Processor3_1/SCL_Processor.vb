' Maps an IEC 61850-6 SCL document onto serializable classes and converts it between object tree,
' XML text, XmlDocument and files. SCLSerializer drives an XmlSerializer built for the SCL root
' type. Reading turns a string or XmlDocument into a TextReader and then into an SCL tree. Writing
' sends SCL through a StringWriter into a string, loads it into an XmlDocument, and strips the XML
' declaration and the xsd/xsi prefix declarations. Many optional Boolean attributes pair with a
' read-only XxxSpecified flag that only the setter raises, so an attribute is written only after
' code or input has set it.
Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports System.Xml


Namespace SCL_Processor3_1

    ''' <summary>
    ''' SCL Serializer. Convenience class for deserializing and serializing IEC61850-6 Documents.
    ''' </summary>
    Public Class SCLSerializer

        ''' <summary>
        ''' Shared by all three Deserialize overloads. WriterSerialize replaces it with a fresh
        ''' serializer on every write, so after the first Serialize call this is no longer the
        ''' object the constructor built.
        ''' </summary>
        Private s As XmlSerializer = Nothing
        ''' <summary>
        ''' Root type for every XmlSerializer created here. It is set once in the constructor and
        ''' read again by WriterSerialize.
        ''' </summary>
        Private type As Type = Nothing

        ''' <summary>
        ''' Building the serializer here means a mapping problem in the SCL classes raises an
        ''' exception from New, before any document is read.
        ''' </summary>
        Public Sub New()
            type = GetType(SCL)
            s = New XmlSerializer(type)
        End Sub

        ''' <summary>
        ''' Wraps the text in a StringReader and hands it to the TextReader overload, which also
        ''' closes it.
        ''' </summary>
        Public Function Deserialize(ByVal xml As String) As SCL
            Dim reader As IO.TextReader = New IO.StringReader(xml)
            Return Deserialize(reader)
        End Function

        ''' <summary>
        ''' Re-parses the document from its OuterXml text rather than reading the DOM nodes. The
        ''' XmlDocument itself is not modified.
        ''' </summary>
        Public Function Deserialize(ByVal doc As XmlDocument) As SCL
            Return Deserialize(New IO.StringReader(doc.OuterXml))
        End Function

        ''' <summary>
        ''' Core read path for the other overloads. The reader is closed after a successful read, so
        ''' a caller passing its own reader cannot use it afterwards. Exceptions from the serializer
        ''' propagate to the caller.
        ''' </summary>
        Public Function Deserialize(ByVal reader As IO.TextReader) As SCL

            ' XmlSerializer throws InvalidOperationException when the root element is not SCL in
            ' the SCL namespace or the content does not fit these classes. The CType is needed
            ' because Option Strict forbids the implicit narrowing from Object.
            Dim scl As SCL = CType(s.Deserialize(reader), SCL)
            reader.Close()

            Return scl
        End Function

        ''' <summary>
        ''' Returns a DOM rather than text. The tree is written to a string and parsed back with
        ''' whitespace kept, and Clean then edits the result. Example: output that starts with the
        ''' utf-16 declaration, a line break and &lt;SCL xmlns:xsi=... xmlns:xsd=... xmlns=...&gt;
        ''' becomes a document whose first child is that line break, with an SCL element that keeps
        ''' only the default SCL namespace declaration.
        ''' </summary>
        Public Function Serialize(ByVal scl As SCL) As XmlDocument

            Dim xml As String = StringSerialize(scl)
            Dim rDoc As New XmlDocument

            ' Must be set before LoadXml. Without it, the indentation the serializer writes would
            ' be discarded, and OuterXml, and so the file from WriteFile, would come out on one
            ' line.
            rDoc.PreserveWhitespace = True
            rDoc.LoadXml(xml)
            ' Clean edits the document in place and returns the same instance.
            rDoc = Clean(rDoc)

            Return rDoc
        End Function

        ''' <summary>
        ''' Trim matters for LoadXml, which rejects an XML declaration preceded by any character,
        ''' including whitespace.
        ''' </summary>
        Private Function StringSerialize(ByVal scl As SCL) As String
            ' The writer is created by WriterSerialize but closed here after its text has been
            ' taken.
            Dim writer As IO.TextWriter = WriterSerialize(scl)
            Dim str As String = writer.ToString
            writer.Close()
            Return str.Trim
        End Function

        ''' <summary>
        ''' Returns the writer still open so StringSerialize can read it. Because s is reassigned
        ''' here, the Deserialize overloads afterwards use whichever serializer was created last.
        ''' </summary>
        Private Function WriterSerialize(ByVal scl As SCL) As IO.TextWriter
            Dim writer As IO.TextWriter = New IO.StringWriter
            s = New XmlSerializer(type)
            ' StringWriter reports UTF-16 as its encoding, so the declaration written here names
            ' utf-16. That mismatch with a file's real encoding is one reason Clean drops the
            ' declaration.
            s.Serialize(writer, scl)
            writer.Flush()
            Return writer
        End Function
        ''' <summary>
        ''' Removes the first child unconditionally, assuming it is the declaration the serializer
        ''' emits at the start of its output. Its only caller is Serialize, which passes exactly
        ''' that output.
        ''' </summary>
        Private Function Clean(ByVal doc As XmlDocument) As XmlDocument

            doc.RemoveChild(doc.FirstChild)
            ' Fallback if no element is found. With PreserveWhitespace on, the line break after
            ' the removed declaration becomes the first child, so the loop skips such nodes and
            ' stops at the first element, the SCL root.
            Dim node As XmlNode = doc.FirstChild

            For Each item As XmlNode In doc.ChildNodes
                If item.NodeType = XmlNodeType.Element Then
                    node = item
                    Exit For
                End If
            Next

            ' Attributes is Nothing only when node is not an element, which happens only if the
            ' loop found none. Only the two prefix declarations the serializer adds by default are
            ' removed. The default SCL namespace declaration stays, so element names keep their
            ' namespace.
            If Not node.Attributes Is Nothing Then
                Dim a As XmlAttribute = Nothing
                a = node.Attributes("xmlns:xsd")
                If Not a Is Nothing Then
                    node.Attributes.Remove(a)
                End If
                a = node.Attributes("xmlns:xsi")
                If Not a Is Nothing Then
                    node.Attributes.Remove(a)
                End If
            End If
            Return doc
        End Function

        ''' <summary>
        ''' Reads the whole file as text and deserializes it. Any exception (missing file, I/O
        ''' error, malformed or non-SCL XML) is swallowed and a new empty SCL is returned instead. A
        ''' failed read therefore looks like a freshly constructed document to the caller.
        ''' </summary>
        Public Shared Function ReadFile(ByVal file As String) As SCL
            Dim serializer As New SCLSerializer
            Try

                Dim xml As String = String.Empty
                ' StreamReader takes the encoding from a byte order mark and otherwise decodes as
                ' UTF-8. The encoding named in the file's XML declaration is not consulted,
                ' because the text is decoded before XmlSerializer sees it.
                Dim reader As New IO.StreamReader(file)
                xml = reader.ReadToEnd
                reader.Close()
                Return serializer.Deserialize(xml)
            Catch ex As Exception

            End Try
            ' Reached only when the Try block threw.
            Return New SCL
        End Function

        ''' <summary>
        ''' Replaces the file's contents (the append argument is False) with the cleaned output,
        ''' which carries no XML declaration, using StreamWriter's default UTF-8 encoding. Returns
        ''' True once the write completes. Any exception from serialization or file access yields
        ''' False with no detail.
        ''' </summary>
        Public Shared Function WriteFile(ByVal file As String, ByVal config As SCL) As Boolean
            WriteFile = False
            Dim serializer As New SCLSerializer
            Try

                ' OuterXml keeps the whitespace nodes that Serialize preserved, so the file stays
                ' indented. Trim below removes the leading line break left where the declaration
                ' used to be.
                Dim xml As String = serializer.Serialize(config).OuterXml
                Dim write As New IO.StreamWriter(file, False)
                write.Write(xml.Trim)
                write.Flush()
                write.Close()
                Return True
            Catch ex As Exception

            End Try
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Each attribute pairs a value with a Specified flag. XmlSerializer follows the XxxSpecified
    ''' naming convention and writes an attribute only when its flag is True. Example: a new
    ''' instance reads None as True with NoneSpecified False, so no none attribute is written. After
    ''' None = False, none="false" is written.
    ''' </summary>
    Public Class Authentication

        ''' <summary>
        ''' Starts True, so None reports True when the input omits the attribute. The other four
        ''' values start False.
        ''' </summary>
        Private p_attribute_none As Boolean = True

        ''' <summary>
        ''' Never cleared, since no member resets it. Assigning the default value again still marks
        ''' the attribute as present.
        ''' </summary>
        Private p_attribute_none_specified As Boolean = False

        Private p_attribute_password As Boolean = False

        Private p_attribute_password_specified As Boolean = False

        Private p_attribute_weak As Boolean = False

        Private p_attribute_weak_specified As Boolean = False

        Private p_attribute_strong As Boolean = False

        Private p_attribute_strong_specified As Boolean = False

        Private p_attribute_certificate As Boolean = False

        Private p_attribute_certificate_specified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("none")> _
        Public Property None() As Boolean
            Get
                Return Me.p_attribute_none
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_none = value
                ' When deserializing, the serializer assigns through this setter for each
                ' attribute present, so input attributes come out marked as specified.
                Me.p_attribute_none_specified = True
            End Set
        End Property

        ''' <summary>
        ''' Read-only and excluded from XML. The serializer only reads it to decide whether none is
        ''' written, so the setter above is the sole way it becomes True.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property NoneSpecified() As Boolean
            Get
                Return Me.p_attribute_none_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("password")> _
        Public Property Password() As Boolean
            Get
                Return Me.p_attribute_password
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_password = value
                ' Same flag-raising step as None. Password is written only after this setter has
                ' run.
                Me.p_attribute_password_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property PasswordSpecified() As Boolean
            Get
                Return Me.p_attribute_password_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("weak")> _
        Public Property Weak() As Boolean
            Get
                Return Me.p_attribute_weak
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_weak = value
                Me.p_attribute_weak_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property WeakSpecified() As Boolean
            Get
                Return Me.p_attribute_weak_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("strong")> _
        Public Property Strong() As Boolean
            Get
                Return Me.p_attribute_strong
            End Get
            Set(ByVal value As Boolean)
                ' Setting Strong alone does not clear the other flags, so several of these
                ' attributes can be written together.
                Me.p_attribute_strong = value
                Me.p_attribute_strong_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property StrongSpecified() As Boolean
            Get
                Return Me.p_attribute_strong_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("certificate")> _
        Public Property Certificate() As Boolean
            Get
                Return Me.p_attribute_certificate
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_certificate = value
                ' Same pattern. The flag stays True even if Certificate is later set back to
                ' False, and the attribute is then written as certificate="false".
                Me.p_attribute_certificate_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property CertificateSpecified() As Boolean
            Get
                Return Me.p_attribute_certificate_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Adds the optional resvTms attribute, with the same Specified-flag scheme, to whatever
    ''' tServiceYesNo serializes. SGEdit below has an identical shape.
    ''' </summary>
    Public Class ConfSG
        Inherits Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tServiceYesNo


        ''' <summary>
        ''' Default False, reported when the input has no resvTms attribute.
        ''' </summary>
        Private p_attribute_resvTms As Boolean = False

        Private p_attribute_resvTms_specified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("resvTms")> _
        Public Property ResvTms() As Boolean
            Get
                Return Me.p_attribute_resvTms
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_resvTms = value
                ' Raising the flag here is what puts resvTms into the output.
                Me.p_attribute_resvTms_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property ResvTmsSpecified() As Boolean
            Get
                Return Me.p_attribute_resvTms_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' XmlElement on an array property maps each tHitem to its own Hitem child element, with no
    ''' wrapper element. A Nothing array writes no Hitem elements.
    ''' </summary>
    Public Class History

        Private p_element_hitem() As tHitem

        <System.Xml.Serialization.XmlElementAttribute("Hitem", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Hitem() As tHitem()
            Get
                Return Me.p_element_hitem
            End Get
            Set(ByVal value As tHitem())
                Me.p_element_hitem = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Mixed element: the five string attributes come from the properties below and the element's
    ''' text comes from Value. No Specified flags are used here; XmlSerializer writes a string
    ''' attribute whenever its value is not Nothing.
    ''' </summary>
    Public Class IEDName

        Private p_attribute_apRef As String

        Private p_attribute_ldInst As String

        Private p_attribute_prefix As String

        Private p_attribute_lnClass As String

        Private p_attribute_lnInst As String

        Private p_element_value As String

        <System.Xml.Serialization.XmlAttributeAttribute("apRef", _
            Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ApRef() As String
            Get
                Return Me.p_attribute_apRef
            End Get
            Set(ByVal value As String)
                Me.p_attribute_apRef = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("ldInst", _
            Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LdInst() As String
            Get
                Return Me.p_attribute_ldInst
            End Get
            Set(ByVal value As String)
                Me.p_attribute_ldInst = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("prefix", _
            Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Prefix() As String
            Get
                Return Me.p_attribute_prefix
            End Get
            Set(ByVal value As String)
                Me.p_attribute_prefix = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("lnClass", _
            Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LnClass() As String
            Get
                Return Me.p_attribute_lnClass
            End Get
            Set(ByVal value As String)
                Me.p_attribute_lnClass = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("lnInst", _
            Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LnInst() As String
            Get
                Return Me.p_attribute_lnInst
            End Get
            Set(ByVal value As String)
                Me.p_attribute_lnInst = value
            End Set
        End Property

        ''' <summary>
        ''' XmlText makes Value the element's character content instead of a child element. DataType
        ''' Name tells the serializer to treat it as an xsd:Name.
        ''' </summary>
        <System.Xml.Serialization.XmlTextAttribute(DataType:="Name")> _
        Public Property Value() As String
            Get
                Return Me.p_element_value
            End Get
            Set(ByVal value As String)
                Me.p_element_value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Eight optional report flags, each using the Specified pattern. Only bufOvfl starts True.
    ''' </summary>
    Public Class OptFields

        Private p_attribute_seqNum As Boolean = False

        Private p_attribute_seqNum_specified As Boolean = False

        Private p_attribute_timeStamp As Boolean = False

        Private p_attribute_timeStamp_specified As Boolean = False

        Private p_attribute_dataSet As Boolean = False

        Private p_attribute_dataSet_specified As Boolean = False

        Private p_attribute_reasonCode As Boolean = False

        Private p_attribute_reasonCode_specified As Boolean = False

        Private p_attribute_dataRef As Boolean = False

        Private p_attribute_dataRef_specified As Boolean = False

        Private p_attribute_entryID As Boolean = False

        Private p_attribute_entryID_specified As Boolean = False

        Private p_attribute_configRef As Boolean = False

        Private p_attribute_configRef_specified As Boolean = False

        ''' <summary>
        ''' The only field here initialised to True, so BufOvfl reads True when the input omits it,
        ''' while SeqNum and the others read False.
        ''' </summary>
        Private p_attribute_bufOvfl As Boolean = True

        Private p_attribute_bufOvfl_specified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("seqNum")> _
        Public Property SeqNum() As Boolean
            Get
                Return Me.p_attribute_seqNum
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_seqNum = value
                ' Any assignment, even to False, makes seqNum appear in the output.
                Me.p_attribute_seqNum_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property SeqNumSpecified() As Boolean
            Get
                Return Me.p_attribute_seqNum_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("timeStamp")> _
        Public Property TimeStamp() As Boolean
            Get
                Return Me.p_attribute_timeStamp
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_timeStamp = value
                Me.p_attribute_timeStamp_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property TimeStampSpecified() As Boolean
            Get
                Return Me.p_attribute_timeStamp_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("dataSet")> _
        Public Property DataSet() As Boolean
            Get
                Return Me.p_attribute_dataSet
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_dataSet = value
                Me.p_attribute_dataSet_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property DataSetSpecified() As Boolean
            Get
                Return Me.p_attribute_dataSet_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("reasonCode")> _
        Public Property ReasonCode() As Boolean
            Get
                Return Me.p_attribute_reasonCode
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_reasonCode = value
                Me.p_attribute_reasonCode_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property ReasonCodeSpecified() As Boolean
            Get
                Return Me.p_attribute_reasonCode_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("dataRef")> _
        Public Property DataRef() As Boolean
            Get
                Return Me.p_attribute_dataRef
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_dataRef = value
                Me.p_attribute_dataRef_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property DataRefSpecified() As Boolean
            Get
                Return Me.p_attribute_dataRef_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("entryID")> _
        Public Property EntryID() As Boolean
            Get
                Return Me.p_attribute_entryID
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_entryID = value
                Me.p_attribute_entryID_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property EntryIDSpecified() As Boolean
            Get
                Return Me.p_attribute_entryID_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("configRef")> _
        Public Property ConfigRef() As Boolean
            Get
                Return Me.p_attribute_configRef
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_configRef = value
                Me.p_attribute_configRef_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property ConfigRefSpecified() As Boolean
            Get
                Return Me.p_attribute_configRef_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("bufOvfl")> _
        Public Property BufOvfl() As Boolean
            Get
                Return Me.p_attribute_bufOvfl
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_bufOvfl = value
                ' Assigning True here still counts: the value equals the default, but
                ' bufOvfl="true" is now written.
                Me.p_attribute_bufOvfl_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property BufOvflSpecified() As Boolean
            Get
                Return Me.p_attribute_bufOvfl_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Value carries no XML mapping attribute, so XmlSerializer treats it as a child element named
    ''' Value. UInteger limits it to 0 through 4294967295.
    ''' </summary>
    Public Class SamplesPerSec

        Private p_value As UInteger

        Public Property Value() As UInteger
            Get
                Return Me.p_value
            End Get
            Set(ByVal value As UInteger)
                Me.p_value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Root of the object tree and the type SCLSerializer is built for. XmlRoot binds the document
    ''' element to SCL in the SCL namespace.
    ''' </summary>
    <System.Xml.Serialization.XmlRootAttribute("SCL", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
    Public Class SCL
        Inherits Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tBaseElement

        Private p_attribute_version As String

        Private p_attribute_revision As String

        ''' <summary>
        ''' Date is a value type and cannot be Nothing, so the flag rather than the value decides
        ''' whether schemaDate is written. An unset value reads as Date's default.
        ''' </summary>
        Private p_attribute_schemaDate As Date

        Private p_attribute_schemaDate_specified As Boolean = False

        Private p_element_header As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tHeader

        Private p_element_substation() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tSubstation

        Private p_element_communication As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tCommunication

        Private p_element_ied() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tIED

        Private p_element_datatypetemplates As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tDataTypeTemplates

        Private p_element_line() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tLine

        Private p_element_process() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tProcess

        <System.Xml.Serialization.XmlAttributeAttribute("version", _
            Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Version() As String
            Get
                Return Me.p_attribute_version
            End Get
            Set(ByVal value As String)
                Me.p_attribute_version = value
            End Set
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("revision", _
            Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Revision() As String
            Get
                Return Me.p_attribute_revision
            End Get
            Set(ByVal value As String)
                Me.p_attribute_revision = value
            End Set
        End Property

        ''' <summary>
        ''' With no DataType given, a Date is written in xs:dateTime form. The empty Namespace
        ''' leaves schemaDate as an attribute without a namespace.
        ''' </summary>
        <System.Xml.Serialization.XmlAttributeAttribute("schemaDate", Namespace:="")> _
        Public Property SchemaDate() As Date
            Get
                Return Me.p_attribute_schemaDate
            End Get
            Set(ByVal value As Date)
                Me.p_attribute_schemaDate = value
                ' Setting SchemaDate is the only way the attribute gets into the output.
                Me.p_attribute_schemaDate_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property SchemaDateSpecified() As Boolean
            Get
                Return Me.p_attribute_schemaDate_specified
            End Get
        End Property

        ''' <summary>
        ''' A single optional element. Nothing omits Header from the output, and a document without
        ''' one deserializes with Header left as Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Header", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Header() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tHeader
            Get
                Return Me.p_element_header
            End Get
            Set(ByVal value As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tHeader)
                Me.p_element_header = value
            End Set
        End Property

        ''' <summary>
        ''' Each array entry becomes a Substation element directly under SCL. XmlSerializer emits
        ''' members in declaration order, so moving these properties changes the child element order
        ''' in written files.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Substation", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Substation() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tSubstation()
            Get
                Return Me.p_element_substation
            End Get
            Set(ByVal value As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tSubstation())
                Me.p_element_substation = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Communication", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Communication() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tCommunication
            Get
                Return Me.p_element_communication
            End Get
            Set(ByVal value As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tCommunication)
                Me.p_element_communication = value
            End Set
        End Property

        ''' <summary>
        ''' Repeated IED children; each tIED here is what cIEDHelper.RenameIED receives.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("IED", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property IED() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tIED()
            Get
                Return Me.p_element_ied
            End Get
            Set(ByVal value As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tIED())
                Me.p_element_ied = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("DataTypeTemplates", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DataTypeTemplates() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tDataTypeTemplates
            Get
                Return Me.p_element_datatypetemplates
            End Get
            Set(ByVal value As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tDataTypeTemplates)
                Me.p_element_datatypetemplates = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Line", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Line() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tLine()
            Get
                Return Me.p_element_line
            End Get
            Set(ByVal value As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tLine())
                Me.p_element_line = value
            End Set
        End Property

        <System.Xml.Serialization.XmlElementAttribute("Process", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Process() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tProcess()
            Get
                Return Me.p_element_process
            End Get
            Set(ByVal value As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tProcess())
                Me.p_element_process = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same single-Value shape as SamplesPerSec: Value serializes as a child element, and a new
    ''' instance holds 0.
    ''' </summary>
    Public Class SecPerSamples

        Private p_value As UInteger

        Public Property Value() As UInteger
            Get
                Return Me.p_value
            End Get
            Set(ByVal value As UInteger)
                Me.p_value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Same shape as ConfSG: tServiceYesNo plus an optional resvTms attribute that is written only
    ''' after its setter has run.
    ''' </summary>
    Public Class SGEdit
        Inherits Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tServiceYesNo


        Private p_attribute_resvTms As Boolean = False

        Private p_attribute_resvTms_specified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("resvTms")> _
        Public Property ResvTms() As Boolean
            Get
                Return Me.p_attribute_resvTms
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_resvTms = value
                ' The flag is never reset, so reassigning False still writes resvTms="false".
                Me.p_attribute_resvTms_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property ResvTmsSpecified() As Boolean
            Get
                Return Me.p_attribute_resvTms_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Another single-Value wrapper. Value has no mapping attribute and is written as a child
    ''' element.
    ''' </summary>
    Public Class SmpRate

        Private p_value As UInteger

        Public Property Value() As UInteger
            Get
                Return Me.p_value
            End Get
            Set(ByVal value As UInteger)
                Me.p_value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Six optional sampled-value flags using the Specified pattern. None is written until it is
    ''' assigned or read from input.
    ''' </summary>
    Public Class SmvOpts

        Private p_attribute_refreshTime As Boolean = False

        Private p_attribute_refreshTime_specified As Boolean = False

        ''' <summary>
        ''' No initializer, but a Boolean field starts False, so all six values read False until
        ''' set.
        ''' </summary>
        Private p_attribute_sampleSynchronized As Boolean

        Private p_attribute_sampleSynchronized_specified As Boolean = False

        Private p_attribute_sampleRate As Boolean = False

        Private p_attribute_sampleRate_specified As Boolean = False

        Private p_attribute_dataSet As Boolean = False

        Private p_attribute_dataSet_specified As Boolean = False

        Private p_attribute_security As Boolean = False

        Private p_attribute_security_specified As Boolean = False

        Private p_attribute_timestamp As Boolean = False

        Private p_attribute_timestamp_specified As Boolean = False

        <System.Xml.Serialization.XmlAttributeAttribute("refreshTime")> _
        Public Property RefreshTime() As Boolean
            Get
                Return Me.p_attribute_refreshTime
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_refreshTime = value
                ' The same flag-raising step repeats for each of the six setters in this class.
                Me.p_attribute_refreshTime_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property RefreshTimeSpecified() As Boolean
            Get
                Return Me.p_attribute_refreshTime_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("sampleSynchronized")> _
        Public Property SampleSynchronized() As Boolean
            Get
                Return Me.p_attribute_sampleSynchronized
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_sampleSynchronized = value
                Me.p_attribute_sampleSynchronized_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property SampleSynchronizedSpecified() As Boolean
            Get
                Return Me.p_attribute_sampleSynchronized_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("sampleRate")> _
        Public Property SampleRate() As Boolean
            Get
                Return Me.p_attribute_sampleRate
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_sampleRate = value
                Me.p_attribute_sampleRate_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property SampleRateSpecified() As Boolean
            Get
                Return Me.p_attribute_sampleRate_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("dataSet")> _
        Public Property DataSet() As Boolean
            Get
                Return Me.p_attribute_dataSet
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_dataSet = value
                Me.p_attribute_dataSet_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property DataSetSpecified() As Boolean
            Get
                Return Me.p_attribute_dataSet_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("security")> _
        Public Property Security() As Boolean
            Get
                Return Me.p_attribute_security
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_security = value
                Me.p_attribute_security_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property SecuritySpecified() As Boolean
            Get
                Return Me.p_attribute_security_specified
            End Get
        End Property

        <System.Xml.Serialization.XmlAttributeAttribute("timestamp")> _
        Public Property Timestamp() As Boolean
            Get
                Return Me.p_attribute_timestamp
            End Get
            Set(ByVal value As Boolean)
                Me.p_attribute_timestamp = value
                Me.p_attribute_timestamp_specified = True
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public ReadOnly Property TimestampSpecified() As Boolean
            Get
                Return Me.p_attribute_timestamp_specified
            End Get
        End Property
    End Class

    ''' <summary>
    ''' MustInherit, so it cannot be instantiated itself; only subclasses appear in a tree.
    ''' Subclasses serialize tEquipment's members plus the Terminal and SubEquipment lists declared
    ''' here.
    ''' </summary>
    Public MustInherit Class tAbstractConductingEquipment
        Inherits Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tEquipment

        Private p_element_terminal() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tTerminal

        Private p_element_subequipment() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tSubEquipment

        ''' <summary>
        ''' Repeated Terminal children with no wrapper. A Nothing array writes none.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("Terminal", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Terminal() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tTerminal()
            Get
                Return Me.p_element_terminal
            End Get
            Set(ByVal value As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tTerminal())
                Me.p_element_terminal = value
            End Set
        End Property

        ''' <summary>
        ''' Repeated SubEquipment children, written after the Terminal elements because of
        ''' declaration order.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("SubEquipment", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SubEquipment() As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tSubEquipment()
            Get
                Return Me.p_element_subequipment
            End Get
            Set(ByVal value As Global.CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.tSubEquipment())
                Me.p_element_subequipment = value
            End Set
        End Property
    End Class
End Namespace
