' Base type for the typed P address entries; it adds a type attribute to the text value inherited
' from tPAddr. Subtypes derive either from tP directly or through the grouping bases tP_IPbase and
' tP_Port.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    
    ''' <summary>
    ''' XmlInclude registers each listed subtype with XmlSerializer, so an element declared as tP
    ''' can be read or written as any of them, told apart by xsi:type. A subtype missing from this
    ''' list is rejected by the serializer at run time.
    ''' </summary>
    <System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_C37_118_IP_Port)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IPv6ClassOfTraffic)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_Port)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_MMS_Port)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_SNTP_Port)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_VLAN_ID)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_VLAN_PRIORITY)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_APPID)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_MAC_Address)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_AE_Invoke)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_AE_Qualifier)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_AP_Invoke)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_AP_Title)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_PSEL)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_SSEL)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_TSEL)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_OSI_NSAP)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IPv6FlowLabel)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_DNSName)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IPbase)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IP_GATEWAY)), _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IP_SUBNET)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(tP_IP))>  _
    Public Class tP
        Inherits tPAddr
        
        <XmlAttributeAttribute("type", Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
        Public Property Type() As String
            Get
                Return Me.p_attribute_type
            End Get
            Set
                Me.p_attribute_type = value
            End Set
        End Property
        
        ''' <summary>
        ''' Each subtype declares its own Type property and field under the same name, which hide
        ''' this one. A value set through a tP reference is held here and is not seen through a
        ''' subtype reference, and the reverse is also true.
        ''' </summary>
        Private p_attribute_type As String
        
    End Class
    
    
End Namespace
