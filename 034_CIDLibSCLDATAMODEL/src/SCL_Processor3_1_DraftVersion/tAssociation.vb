' Maps an association element: a reference to a logical node given by iedName, ldInst, prefix,
' lnClass and lnInst, plus its kind and associationID. Only desc carries a Specified flag. The
' other strings are written whenever they are not Nothing, and kind is always written because it
' is a value type without a flag.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tAssociation

        ''' <summary>
        ''' Starts as an empty string, but DescSpecified stays False until the setter runs, so a
        ''' fresh object omits desc.
        ''' </summary>
        Private p_attribute_desc As String = ""

        Private p_attribute_desc_specified As Boolean = False

        Private p_attribute_iedName As String

        Private p_attribute_ldInst As String

        ''' <summary>
        ''' Defaults to an empty string and has no Specified flag, so a new object writes prefix=""
        ''' unless the caller assigns Nothing.
        ''' </summary>
        Private p_attribute_prefix As String = ""

        Private p_attribute_lnClass As String

        Private p_attribute_lnInst As String

        ''' <summary>
        ''' Until assigned, this holds the enum's zero value, and that value is still written.
        ''' </summary>
        Private p_attribute_kind As tAssociationKindEnum

        Private p_attribute_associationID As String

        <XmlAttributeAttribute(AttributeName:="desc")> _
        Public Property Desc() As String
            Get
                Return p_attribute_desc
            End Get
            Set(value As String)
                p_attribute_desc = value
                ' Any assignment marks desc as given, even an empty string: Desc = "" yields
                ' DescSpecified True and desc="" in the output. tClientLN instead raises its flag
                ' only for non-empty text.
                p_attribute_desc_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property DescSpecified() As Boolean
            Get
                Return p_attribute_desc_specified
            End Get

        End Property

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
            End Set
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

        <XmlAttributeAttribute(AttributeName:="kind", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Kind() As tAssociationKindEnum
            Get
                Return p_attribute_kind
            End Get
            Set(value As tAssociationKindEnum)
                p_attribute_kind = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="associationID", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property AssociationID() As String
            Get
                Return p_attribute_associationID
            End Get
            Set(value As String)
                p_attribute_associationID = value
            End Set
        End Property

    End Class
End Namespace
