' Empty subclass of tControlBlock that adds only a public parameterless constructor for
' XmlSerializer.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tSMV
    Inherits tControlBlock
    
    Public Sub New()
        MyBase.New
    End Sub
End Class
End Namespace
