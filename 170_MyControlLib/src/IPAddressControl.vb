''' <summary>
''' IP address box: four fields of 0..255 separated by dots; Text is "a.b.c.d".
''' </summary>
Public Class IPAddressControl
    Inherits cAddressFieldsControl

    Public Event FieldChangedEvent(ByVal sender As Object, ByVal e As IPFieldChangedEventArgs)

    Public Sub New()
        MyBase.New(4, 3, "."c)
    End Sub

    Protected Overrides Function IsFieldChar(ByVal c As Char) As Boolean
        Return Char.IsDigit(c)
    End Function

    Protected Overrides Sub OnFieldChanged(ByVal FieldIndex As Integer, ByVal Text As String)
        Dim value As Integer
        ' a field holds at most 255
        If Integer.TryParse(Text, value) AndAlso value > 255 Then
            m_Fields(FieldIndex).Text = "255"
            Return
        End If
        RaiseEvent FieldChangedEvent(Me, New IPFieldChangedEventArgs(FieldIndex, Text))
    End Sub

End Class

Public Class IPFieldChangedEventArgs
    Inherits EventArgs

    Public ReadOnly Property FieldIndex As Integer
    Public ReadOnly Property Text As String

    Public Sub New(ByVal FieldIndex As Integer, ByVal Text As String)
        Me.FieldIndex = FieldIndex
        Me.Text = Text
    End Sub
End Class
