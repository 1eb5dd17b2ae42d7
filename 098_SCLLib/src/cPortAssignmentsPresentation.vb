' Holds a name, communication detail, MaxOccurs and MinOccurs as text, and a list of port numbers;
' every field starts empty.
Option Strict On
Option Explicit On
Public Class cPortAssignmentsPresentation
    Public Name As String
    Public CommDetail As String
    Public MaxOccurs As String
    Public MinOccurs As String
    Public Ports() As Integer

    Public Sub New()
        Me.Name = String.Empty
        Me.CommDetail = String.Empty
        Me.MaxOccurs = String.Empty
        Me.MinOccurs = String.Empty
        ' ReDim to upper bound -1 gives an empty array, so Ports.Length is 0 instead of Ports
        ' being Nothing.
        ReDim Me.Ports(-1)
    End Sub

End Class
