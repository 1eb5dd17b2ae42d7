''' <summary>
''' MAC address box: six fields of two hex digits separated by dashes; Text is "01-0C-CD-01-00-00".
''' </summary>
Public Class MACAddressControl
    Inherits cAddressFieldsControl

    Public Event FieldChangedEvent(ByVal sender As Object, ByVal e As MACFieldChangedEventArgs)

    Public Sub New()
        MyBase.New(6, 2, "-"c)
    End Sub

    Protected Overrides Function IsFieldChar(ByVal c As Char) As Boolean
        Return Uri.IsHexDigit(c)
    End Function

    Protected Overrides Sub OnFieldChanged(ByVal FieldIndex As Integer, ByVal Text As String)
        RaiseEvent FieldChangedEvent(Me, New MACFieldChangedEventArgs(FieldIndex, Text))
    End Sub

End Class

Public Class MACFieldChangedEventArgs
    Inherits EventArgs

    Public ReadOnly Property FieldIndex As Integer
    Public ReadOnly Property Text As String

    Public Sub New(ByVal FieldIndex As Integer, ByVal Text As String)
        Me.FieldIndex = FieldIndex
        Me.Text = Text
    End Sub
End Class
