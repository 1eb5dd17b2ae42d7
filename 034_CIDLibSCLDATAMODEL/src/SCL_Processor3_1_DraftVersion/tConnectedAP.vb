' Maps a connected access point in a subnetwork. iedName and apName identify it, redProt is an
' optional enum attribute, and the Address, GSE, SMV and PhysConn children describe its addressing
' and links. GSE, SMV and PhysConn are arrays with one entry per repeated element and no wrapper.
' Address is a single tAddress whose P entries hold the values. Only redProt is gated by a
' Specified flag.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public Class tConnectedAP
        Inherits tUnNaming

        Private p_attribute_iedName As String

        Private p_attribute_apName As String

        ''' <summary>
        ''' Until assigned, this holds the enum's zero value; RedProtSpecified stays False, so that
        ''' value is not written.
        ''' </summary>
        Private p_attribute_redProt As tRedProtEnum

        Private p_attribute_redProt_specified As Boolean = False

        Private p_element_address As tAddress

        Private p_element_gse() As tGSE

        Private p_element_smv() As tSMV

        Private p_element_physconn() As tPhysConn

        ''' <summary>
        ''' iedName and apName have no flag, so Nothing omits them and any other string is written.
        ''' </summary>
        <XmlAttributeAttribute(AttributeName:="iedName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property IedName() As String
            Get
                Return p_attribute_iedName
            End Get
            Set(value As String)
                p_attribute_iedName = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="apName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property ApName() As String
            Get
                Return p_attribute_apName
            End Get
            Set(value As String)
                p_attribute_apName = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="redProt", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property RedProt() As tRedProtEnum
            Get
                Return p_attribute_redProt
            End Get
            Set(value As tRedProtEnum)
                p_attribute_redProt = value
                ' Any assignment raises the flag, including the zero value, and nothing in this
                ' class lowers it again.
                p_attribute_redProt_specified = True
            End Set
        End Property

        <XmlIgnoreAttribute()>
        Public ReadOnly Property RedProtSpecified() As Boolean
            Get
                Return p_attribute_redProt_specified
            End Get
        End Property


        <XmlElementAttribute(ElementName:="Address", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property Address() As tAddress
            Get
                Return p_element_address
            End Get
            Set(value As tAddress)
                p_element_address = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="GSE", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property GSE() As tGSE()
            Get
                Return p_element_gse
            End Get
            Set(value() As tGSE)
                p_element_gse = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="SMV", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property SMV() As tSMV()
            Get
                Return p_element_smv
            End Get
            Set(value() As tSMV)
                p_element_smv = value
            End Set
        End Property

        <XmlElementAttribute(ElementName:="PhysConn", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property PhysConn() As tPhysConn()
            Get
                Return p_element_physconn
            End Get
            Set(value() As tPhysConn)
                p_element_physconn = value
            End Set
        End Property

    End Class
End Namespace
