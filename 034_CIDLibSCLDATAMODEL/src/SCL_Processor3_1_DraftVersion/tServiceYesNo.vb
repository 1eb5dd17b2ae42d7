' Memberless class with only a public parameterless constructor, so an instance serializes as an
' empty element.
Imports System.Xml.Serialization


Namespace SCL_Processor3_1_DraftVersion
Public Class tServiceYesNo
    
    Public Sub New()
        MyBase.New
    End Sub
End Class
End Namespace
