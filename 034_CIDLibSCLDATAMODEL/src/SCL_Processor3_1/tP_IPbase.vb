' Abstract grouping base for the IP address subtypes. It adds no members of its own.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public MustInherit Class tP_IPbase
        Inherits tP
        
    End Class
    
    
End Namespace
