''' <summary>
''' Warns the user when a value typed into the spin box falls outside Minimum..Maximum, before the
''' base class refreshes the text. A key press arms the check through CanChanged. UpdateEditText
''' then parses the text and, when the value is out of range, shows one message naming the limit it
''' broke, in hex when Hexadecimal is set.
''' </summary>
Public Class NumericUpDownBase
  Inherits NumericUpDown

  ''' <summary>
  ''' Set by every key press and cleared only when a parsed value is out of range, so each bout of
  ''' typing gives at most one warning.
  ''' </summary>
  Private CanChanged As Boolean

  Protected Overrides Sub OnTextBoxKeyPress(ByVal source As Object, ByVal e As KeyPressEventArgs)
    CanChanged = True
    MyBase.OnTextBoxKeyPress(source, e)
  End Sub

  Protected Overrides Sub UpdateEditText()
    Dim iValue As Integer

    If (CanChanged) Then
      Try

        ' Empty text, a lone "-" or a parse failure leave iValue at 0, which is then checked
        ' against the limits as if 0 had been typed.
        If (Not String.IsNullOrEmpty(Me.Text)) Then

          If Not ((Me.Text.Length = 1) AndAlso (Me.Text = "-")) Then

            If (Me.Hexadecimal) Then
              iValue = Convert.ToInt32(Me.Text, 16)
            Else
              iValue = Convert.ToInt32(Me.Text)
            End If

          End If
        End If

      Catch

      End Try

      If (iValue < Minimum) Or (iValue > Maximum) Then
        CanChanged = False
      End If

      If (iValue < Minimum) Then
        If (Me.Hexadecimal) Then
          cApplicationMessageBox.Show(String.Format("{0} {1}.", My.Resources.TheValueEnteredIsBelowTheLimit, Convert.ToString(Hex(Minimum))), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
          cApplicationMessageBox.Show(String.Format("{0} {1}.", My.Resources.TheValueEnteredIsBelowTheLimit, Convert.ToString(Minimum)), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

      End If

      If (iValue > Maximum) Then
        If (Me.Hexadecimal) Then
          cApplicationMessageBox.Show(String.Format("{0} {1}.", My.Resources.TheValueEnteredIsAboveTheLimit, Convert.ToString(Hex(Maximum))), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
          cApplicationMessageBox.Show(String.Format("{0} {1}.", My.Resources.TheValueEnteredIsAboveTheLimit, Convert.ToString(Maximum)), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
      End If

    End If
    MyBase.UpdateEditText()
  End Sub
End Class
