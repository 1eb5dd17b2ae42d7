' Abstract level between tLNodeContainer and the classes derived from it. It adds no members.
Imports System.Xml.Serialization

Namespace SCL_Processor3_1
    
    
    Public MustInherit Class tPowerSystemResource
        Inherits tLNodeContainer
        
    End Class
    
    
End Namespace
