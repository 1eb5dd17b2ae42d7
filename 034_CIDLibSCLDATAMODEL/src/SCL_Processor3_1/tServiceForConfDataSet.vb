' Extends tServiceWithMaxAndMaxAttributes with a modify attribute for XML serialization, alongside
' the inherited max and maxAttributes.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tServiceForConfDataSet
    Inherits tServiceWithMaxAndMaxAttributes

    ''' <summary>
    ''' modify defaults to True, so Modify reads True when absent; ModifySpecified shows whether a
    ''' value was set.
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
