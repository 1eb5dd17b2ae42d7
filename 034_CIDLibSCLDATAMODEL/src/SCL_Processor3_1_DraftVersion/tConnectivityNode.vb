Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    ''' <summary>
    ''' Adds a single attribute, pathName, to the members inherited from tLNodeContainer.
    ''' </summary>
    Public Class tConnectivityNode
        Inherits tLNodeContainer

        ''' <summary>
        ''' Plain text, not parsed or checked here. Omitted when Nothing.
        ''' </summary>
        Private p_attribute_pathName As String

        ''' <summary>
        ''' This attribute is namespace-qualified, so it is written with a prefix bound to the SCL
        ''' namespace. When reading, an unprefixed pathName is not matched and the property stays
        ''' Nothing.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="pathName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property PathName() As String
            Get
                Return p_attribute_pathName
            End Get
            Set(value As String)
                p_attribute_pathName = value
            End Set
        End Property

    End Class
End Namespace
