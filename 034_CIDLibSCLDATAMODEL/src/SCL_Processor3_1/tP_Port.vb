' Abstract grouping base for the port subtypes such as tP_MMS_Port and tP_SNTP_Port. It adds no
' members.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://www.iec.ch/61850/2003/SCL")>  _
    Public MustInherit Class tP_Port
        Inherits tP
        
    End Class
    
    
End Namespace
