''' <summary>
''' The column titles over the rows of ctlAnalogChannelParameters on the sampled-value page, each
''' above its column.
''' </summary>
Public Class ctlAnalogChannelParametersHeader
    Inherits UserControl

    Public Sub New()
        AddTitle("Channel", 3)
        AddTitle("MU 1", 122)
        AddTitle("Index", 198)
        AddTitle("Op.", 244)
        AddTitle("MU 2", 303)
        AddTitle("Index", 380)
        Size = New Size(427, 20)
    End Sub

    Private Sub AddTitle(ByVal Text As String, ByVal X As Integer)
        Controls.Add(New Label With {.Text = Text, .AutoSize = True, .Location = New Point(X, 3), .Font = New Font(Font, FontStyle.Bold)})
    End Sub

End Class
