' Models a nested instance element whose name, ix and sAddr attributes and SDI and DAI child lists
' map through System.Xml.Serialization. SDI children are this same type, so the tree can nest to
' any depth. Only ix carries a presence flag; the string attributes show absence by staying
' Nothing.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
Public Class tSDI
    Inherits tUnNaming

    Private p_attribute_name As String
    ''' <summary>
    ''' ix is an unsigned value type with no initializer, so it reads 0 when absent; IxSpecified
    ''' separates that from an explicit 0.
    ''' </summary>
    Private p_attribute_ix As UInteger
    Private p_attribute_ix_specified As Boolean = False
    Private p_attribute_sAddr As String
    ''' <summary>
    ''' Both child arrays start as Nothing. Because SDI entries are tSDI again, walking the tree
    ''' means recursing through each level's SDI array.
    ''' </summary>
    Private p_element_sdi() As tSDI
    Private p_element_dai() As tDAI

    <XmlAttribute("name", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property Name As String
        Get
            Return p_attribute_name
        End Get
        Set(value As String)
            p_attribute_name = value
        End Set
    End Property

    <XmlAttribute("ix")>
    Public Property Ix As UInteger
        Get
            Return p_attribute_ix
        End Get
        Set(value As UInteger)
            p_attribute_ix = value
            p_attribute_ix_specified = True
        End Set
    End Property
    <XmlIgnore()>
    Public ReadOnly Property IxSpecified As Boolean
        Get
            Return (p_attribute_ix_specified)
        End Get
    End Property

    <XmlAttribute("sAddr")>
    Public Property SAddr As String
        Get
            Return p_attribute_sAddr
        End Get
        Set(value As String)
            p_attribute_sAddr = value
        End Set
    End Property

    <XmlElement("SDI", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property SDI As tSDI()
        Get
            Return p_element_sdi
        End Get
        Set(value As tSDI())
            p_element_sdi = value
        End Set
    End Property

    <XmlElement("DAI", Namespace:="http://www.iec.ch/61850/2003/SCL")>
    Public Property DAI As tDAI()
        Get
            Return p_element_dai
        End Get
        Set(value As tDAI())
            p_element_dai = value
        End Set
    End Property
End Class
End Namespace
