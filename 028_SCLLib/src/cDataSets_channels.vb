''' <summary>
''' Plain data holders for datasets. A definition lists its member paths in FCDA_elements. A
''' reference locates a dataset by access point and carries data object, attribute and quality
''' indexes, each starting at 1.
''' </summary>
Public Class cDataSet_definition
    Public Name As String = String.Empty
    Public Description As String = String.Empty
    Public Location As New cPath
    Public FCDA_elements As cPath() = {}
End Class

Public Class cDataSet_reference
    Public Name As String = String.Empty
    Public Description As String = String.Empty
    Public APName As String = String.Empty
    Public DataSetLocation As New cPath
    Public Indexes As New cElementIndexes
End Class

Public Class cElementIndexes
    Public DataObjectIndex As Integer = 1
    Public DataAttributeIndex As Integer = 1
    Public QualityObjectIndex As Integer = 1
    ' QualityAttributeIndex : Not used yet
End Class
