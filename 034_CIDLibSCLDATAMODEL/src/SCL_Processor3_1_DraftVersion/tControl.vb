' Abstract base for control elements, mapping a name attribute and a datSet attribute on top of
' tUnNaming. datSet follows the non-empty rule: its flag tracks whether the current value has
' text.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public MustInherit Class tControl
        Inherits tUnNaming


        Private p_attribute_name As String

        Private p_attribute_datSet As String

        Private p_attribute_datSet_specified As Boolean = False


        <XmlAttributeAttribute(AttributeName:="name", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Name() As String
            Get
                Return p_attribute_name
            End Get
            Set(value As String)
                p_attribute_name = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="datSet", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property DatSet() As String
            Get
                Return p_attribute_datSet
            End Get
            Set(value As String)
                p_attribute_datSet = value
                ' Example: DatSet = "ds1" sets the flag True. DatSet = Nothing or "" sets it
                ' False, so datSet is not written.
                p_attribute_datSet_specified = Not String.IsNullOrEmpty(value)
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property DatSetSpecified() As Boolean
            Get
                Return p_attribute_datSet_specified
            End Get
        End Property

    End Class
End Namespace
