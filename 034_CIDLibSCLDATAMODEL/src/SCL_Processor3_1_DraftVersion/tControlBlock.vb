' Abstract base for control-block elements that name a block by ldInst and cbName and carry one
' Address child whose P entries hold the addressing values. Neither attribute has a Specified
' flag, so each is written whenever it is not Nothing.
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace SCL_Processor3_1_DraftVersion
    Public MustInherit Class tControlBlock
        Inherits tUnNaming


        Private p_attribute_ldInst As String

        Private p_attribute_cbName As String

        ''' <summary>
        ''' A single tAddress; leaving it Nothing omits the Address element.
        ''' </summary>
        Private p_element_address As tAddress

        <XmlAttributeAttribute(AttributeName:="ldInst", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property LdInst() As String
            Get
                Return p_attribute_ldInst
            End Get
            Set(value As String)
                p_attribute_ldInst = value
            End Set
        End Property

        <XmlAttributeAttribute(AttributeName:="cbName", Namespace:="http://www.iec.ch/61850/2003/SCL")> _
        Public Property CbName() As String
            Get
                Return p_attribute_cbName
            End Get
            Set(value As String)
                p_attribute_cbName = value
            End Set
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

    End Class
End Namespace
