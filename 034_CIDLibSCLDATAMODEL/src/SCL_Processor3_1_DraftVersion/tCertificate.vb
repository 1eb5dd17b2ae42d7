' Maps a certificate element: xferNumber and serialNumber attributes, plus Subject and IssuerName
' children. Those two children share the tCert type and are told apart only by element name.
' Naming members come from tNaming. xferNumber is written only after assignment, and serialNumber
' whenever it is not Nothing.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tCertificate
        Inherits tNaming

        ''' <summary>
        ''' UInteger limits xferNumber to 0 through 4294967295; a negative or larger value in the
        ''' XML fails to deserialize.
        ''' </summary>
        Private p_attribute_xferNumber As UInteger

        Private p_attribute_xferNumber_specified As Boolean = False

        Private p_attribute_serialNumber As String

        Private p_element_subject As tCert

        Private p_element_issuername As tCert

        <XmlAttributeAttribute(AttributeName:="xferNumber")> _
        Public Property XferNumber() As UInteger
            Get
                Return p_attribute_xferNumber
            End Get
            Set(value As UInteger)
                p_attribute_xferNumber = value
                ' Assigning 0 still raises the flag, so xferNumber="0" is written, while an
                ' untouched object omits the attribute.
                p_attribute_xferNumber_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property XferNumberSpecified() As Boolean
            Get
                Return p_attribute_xferNumber_specified
            End Get
        End Property

        <XmlAttributeAttribute(AttributeName:="serialNumber")> _
        Public Property SerialNumber() As String
            Get
                Return p_attribute_serialNumber
            End Get
            Set(value As String)
                p_attribute_serialNumber = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="Subject", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Subject() As tCert
            Get
                Return p_element_subject
            End Get
            Set(value As tCert)
                p_element_subject = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="IssuerName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property IssuerName() As tCert
            Get
                Return p_element_issuername
            End Get
            Set(value As tCert)
                p_element_issuername = value
            End Set
        End Property

    End Class
End Namespace
