''' <summary>
''' Serializable pair holding a modelling tool's identifier and its version text.
''' </summary>
<Serializable>
Public Class cModellingToolInfo
    Public ModellingToolID As String = String.Empty
    Public ModellingToolVersion As String = String.Empty
End Class
