' Adds a modify attribute to tServiceWithMax's max for XML serialization.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tServiceWithMaxAndModify
    Inherits tServiceWithMax

    ''' <summary>
    ''' modify starts True with its flag False, so an absent modify reads True; ModifySpecified
    ''' tells an explicit value from the default.
    ''' </summary>
    Private p_attribute_modify As Boolean = True
    Private p_attribute_modify_specified As Boolean = False

    <XmlAttribute("modify")>
    Public Property Modify As Boolean
        Get
            Return p_attribute_modify
        End Get
        Set(value As Boolean)
            p_attribute_modify = value
            p_attribute_modify_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property ModifySpecified As Boolean
        Get
            Return (p_attribute_modify_specified)
        End Get
    End Property
End Class
End Namespace
