' Maps a client logical-node reference through the desc, iedName, ldInst, prefix, lnClass, lnInst
' and apRef attributes. Unlike the Boolean flags elsewhere, the desc, prefix and apRef setters
' compute their Specified flag from the new value. So these three attributes are written only
' while they hold non-empty text, and setting them to "" or Nothing removes them again. The
' remaining strings are written whenever they are not Nothing.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tClientLN

        ''' <summary>
        ''' Starts empty with DescSpecified False, so a new object writes no desc.
        ''' </summary>
        Private p_attribute_desc As String = ""

        Private p_attribute_desc_specified As Boolean = False

        Private p_attribute_iedName As String

        Private p_attribute_ldInst As String

        ''' <summary>
        ''' Defaults to empty; with PrefixSpecified False, the prefix attribute is left out until a
        ''' non-empty value arrives.
        ''' </summary>
        Private p_attribute_prefix As String = ""

        Private p_attribute_prefix_specified As Boolean = False

        Private p_attribute_lnClass As String

        Private p_attribute_lnInst As String

        Private p_attribute_apRef As String

        Private p_attribute_apRef_specified As Boolean = False

        <XmlAttributeAttribute(AttributeName:="desc")> _
        Public Property Desc() As String
            Get
                Return p_attribute_desc
            End Get
            Set(value As String)
                p_attribute_desc = value
                ' Example: Desc = "Main" gives DescSpecified True and desc="Main". A later Desc =
                ' "" keeps the empty string in the field but sets the flag back to False, so the
                ' attribute is dropped.
                p_attribute_desc_specified = Not String.IsNullOrEmpty(value)
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property DescSpecified() As Boolean
            Get
                Return p_attribute_desc_specified
            End Get

        End Property

        ''' <summary>
        ''' iedName, ldInst, lnClass and lnInst have no flag: Nothing omits them, and an empty
        ''' string writes an empty attribute.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="iedName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property IedName() As String
            Get
                Return p_attribute_iedName
            End Get
            Set(value As String)
                p_attribute_iedName = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="ldInst", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LdInst() As String
            Get
                Return p_attribute_ldInst
            End Get
            Set(value As String)
                p_attribute_ldInst = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="prefix", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Prefix() As String
            Get
                Return p_attribute_prefix
            End Get
            Set(value As String)
                p_attribute_prefix = value
                p_attribute_prefix_specified = Not String.IsNullOrEmpty(value)
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property PrefixSpecified() As Boolean
            Get
                Return p_attribute_prefix_specified
            End Get

        End Property

        <XmlAttributeAttribute(AttributeName:="lnClass", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LnClass() As String
            Get
                Return p_attribute_lnClass
            End Get
            Set(value As String)
                p_attribute_lnClass = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="lnInst", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LnInst() As String
            Get
                Return p_attribute_lnInst
            End Get
            Set(value As String)
                p_attribute_lnInst = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="apRef", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ApRef() As String
            Get
                Return p_attribute_apRef
            End Get
            Set(value As String)
                p_attribute_apRef = value
                ' apRef has no initializer, so it reads back as Nothing until set; its flag
                ' follows the same non-empty rule as desc and prefix.
                p_attribute_apRef_specified = Not String.IsNullOrEmpty(value)
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property ApRefSpecified() As Boolean
            Get
                Return p_attribute_apRef_specified
            End Get

        End Property

    End Class
End Namespace
