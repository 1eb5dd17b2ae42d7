Imports System.Linq
Imports Xunit

''' <summary>
''' Shows gMsgBox's message box and input box and answers them the way a user does, by clicking
''' their buttons once the modal window is up.
''' </summary>
Public Class MsgBoxTests

    ''' <summary>
    ''' Once a visible form other than under is up (a modal dialog running its own loop), answer
    ''' acts on it.
    ''' </summary>
    Private Shared Sub WhenShown(answer As Action(Of Form), Optional under As Form = Nothing)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub(sender, e)
                Dim form As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f IsNot under)
                If form Is Nothing Then Return
                timer.Stop()
                timer.Dispose()
                answer(form)
            End Sub
        timer.Start()
    End Sub

    Private Shared Function FindButton(parent As Control, text As String) As Button
        For Each c As Control In parent.Controls
            If TypeOf c Is Button AndAlso c.Text = text Then Return CType(c, Button)
            Dim inner As Button = FindButton(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub MessageBoxReturnsTheButtonClicked()
        Dim buttons As New List(Of String)
        WhenShown(Sub(box)
                      For Each c As Control In box.Controls.Find("btnNo", True)
                          buttons.Add(c.Text)
                      Next
                      buttons.AddRange(box.Controls.Find("btnYes", True).Select(Function(c) c.Text))
                      FindButton(box, "&No").PerformClick()
                  End Sub)

        Dim result As gMsgBox.MessageBoxResult = gMsgBox.MessageBox.Show("Overwrite the bank?", "Bank", gMsgBox.Buttons.YesNoCancel, gMsgBox.InfoIcon.Question)

        Assert.Equal(gMsgBox.MessageBoxResult.No, result)
        Assert.False(result.ValueAsBoolean)
        Assert.Equal({"&No", "&Yes"}, buttons)
    End Sub

    <Fact>
    Public Sub MessageBoxClosedWithoutAButtonAnswersCancel()
        WhenShown(Sub(box) box.Close())

        Assert.Equal(gMsgBox.MessageBoxResult.Cancel, gMsgBox.MessageBox.Show("Done.", "Title"))
    End Sub

    <Fact>
    Public Sub InputBoxKeepsTheDialogOpenUntilTheTextMatches()
        Dim warned As Boolean = False
        WhenShown(Sub(box)
                      Dim input As TextBox = CType(box.Controls.Find("Input_TextBox", True)(0), TextBox)
                      input.Text = "12a"
                      ' The invalid text raises a warning box over the input box; its OK closes it.
                      WhenShown(Sub(warning)
                                    warned = True
                                    FindButton(warning, "&OK").PerformClick()
                                End Sub, box)
                      FindButton(box, "&OK").PerformClick()
                      input.Text = "123"
                      FindButton(box, "&OK").PerformClick()
                  End Sub)

        Dim answer As String = gMsgBox.InputBox.Show("Address:", "Device", "1", "\d+", "Digits only")

        Assert.True(warned)
        Assert.Equal("123", answer)
    End Sub
End Class
