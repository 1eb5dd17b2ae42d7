' Extends tControl with an optional confRev counter and a list of IEDName children. confRev is
' written only after assignment. The IEDName array takes one entry per IEDName element, with no
' wrapper element.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tControlWithIEDName
        Inherits tControl

        Private p_attribute_confRev As UInteger

        Private p_attribute_confRev_specified As Boolean = False

        Private p_element_iedname() As IEDName

        <XmlAttributeAttribute(AttributeName:="confRev")> _
        Public Property ConfRev() As UInteger
            Get
                Return p_attribute_confRev
            End Get
            Set(value As UInteger)
                p_attribute_confRev = value
                ' Any assignment, even 0, marks confRev as given; values range over UInteger, from
                ' 0 to 4294967295.
                p_attribute_confRev_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property ConfRevSpecified() As Boolean
            Get
                Return p_attribute_confRev_specified
            End Get
        End Property

        <XmlElementAttribute(ElementName:="IEDName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property IEDName() As IEDName()
            Get
                Return p_element_iedname
            End Get
            Set(value() As IEDName)
                p_element_iedname = value
            End Set
        End Property

    End Class
End Namespace
