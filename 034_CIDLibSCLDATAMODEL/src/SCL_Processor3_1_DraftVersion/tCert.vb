Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    ''' <summary>
    ''' Holds a commonName and idHierarchy pair. Each attribute is omitted when it is Nothing.
    ''' </summary>
    Public Class tCert

        ''' <summary>
        ''' Both attributes carry no namespace and are not checked, trimmed or parsed here.
        ''' </summary>
        Private p_attribute_commonName As String

        Private p_attribute_idHierarchy As String

        ''' <summary>
        ''' Reading a cert that lacks commonName leaves the field Nothing, and writing it back omits
        ''' the attribute again. The absence survives a round trip.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="commonName")> _
        Public Property CommonName() As String
            Get
                Return p_attribute_commonName
            End Get
            Set(value As String)
                p_attribute_commonName = value
            End Set
        End Property

        ''' <summary>
        ''' Same rule as CommonName: an absent idHierarchy stays absent when written back.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="idHierarchy")> _
        Public Property IdHierarchy() As String
            Get
                Return p_attribute_idHierarchy
            End Get
            Set(value As String)
                p_attribute_idHierarchy = value
            End Set
        End Property

    End Class
End Namespace
