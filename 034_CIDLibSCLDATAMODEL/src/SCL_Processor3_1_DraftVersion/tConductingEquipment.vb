' Adds a single type attribute to tAbstractConductingEquipment; it is written whenever the string
' is not Nothing, since no Specified flag controls it.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tConductingEquipment
        Inherits tAbstractConductingEquipment

        Private p_attribute_type As String


        <XmlAttributeAttribute(AttributeName:="type", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Type() As String
            Get
                Return p_attribute_type
            End Get
            Set(value As String)
                p_attribute_type = value
            End Set
        End Property

    End Class
End Namespace
