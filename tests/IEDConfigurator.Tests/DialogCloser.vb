''' <summary>
''' Closes every window a test's code opens modally (message boxes, file dialogs' stand-ins) from
''' the test's own UI thread, and keeps the texts they showed. Made inside the test method, on the
''' thread that shows the dialogs.
''' </summary>
Public NotInheritable Class DialogCloser
    Implements IDisposable

    Private ReadOnly m_Timer As New Timer() With {.Interval = 200}
    Private ReadOnly m_Keep As Form()
    Public ReadOnly Texts As New List(Of String)
    ''' <summary>What to do with a window, by its type's full name, in place of closing it.</summary>
    Public ReadOnly Answers As New Dictionary(Of String, Action(Of Form))

    Public Sub New(ParamArray keep As Form())
        m_Keep = keep
        AddHandler m_Timer.Tick, AddressOf Tick
        m_Timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If f.Modal AndAlso Answers.ContainsKey(f.GetType().FullName) Then
                Answers(f.GetType().FullName)(f)
            ElseIf f.Modal AndAlso Not m_Keep.Contains(f) Then
                Texts.Add(f.Text & ": " & String.Join(" | ", AllTexts(f)))
                f.DialogResult = DialogResult.Cancel
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>The type of Mono's own file dialog window.</summary>
    Public Const FileDialogForm As String = "System.Windows.Forms.CommonDialog+DialogForm"

    ''' <summary>Answers a save dialog with the file name and its Save button, as a user does.</summary>
    Public Shared Function SaveAs(ByVal file As String) As Action(Of Form)
        Return Sub(dialog As Form)
                   AllControls(dialog).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                   AllControls(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Save").PerformClick()
               End Sub
    End Function

    Private Shared Iterator Function AllControls(c As Control) As IEnumerable(Of Control)
        For Each child As Control In c.Controls
            Yield child
            For Each grandChild As Control In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function

    Private Shared Iterator Function AllTexts(c As Control) As IEnumerable(Of String)
        For Each child As Control In c.Controls
            If Not String.IsNullOrEmpty(child.Text) Then Yield child.Text
            For Each t As String In AllTexts(child)
                Yield t
            Next
        Next
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class
