''' <summary>
''' Spin box that shows a unit suffix after its number and checks typed input against its limits.
''' Key presses set m_Manual and limit_change. UpdateEditText then parses the text without the
''' suffix, warns about a broken limit, clamps the value, stores it and rewrites the text with the
''' suffix.
''' </summary>
Public Class NumericUpDownEx
  Inherits NumericUpDown

  ''' <summary>
  ''' Held with a leading space, e.g. " mA", so it can be appended straight to the number.
  ''' </summary>
  Private m_Unit As String

  Private m_Manual As Boolean
  Private limit_change As Boolean
  Public Sub New()
    MyBase.New()
    m_Unit = String.Empty
    m_Manual = False
    limit_change = False
  End Sub 'New

  Public Property Units() As String
    Get
      Dim s As String = String.Empty
      If (Not String.IsNullOrEmpty(m_Unit)) Then
        s = m_Unit.Substring(1)
      End If
      Return s
    End Get
    Set(ByVal value As String)
      m_Unit = value

      If (Not String.IsNullOrEmpty(m_Unit)) Then
        m_Unit = (" " + m_Unit)
      End If

      MyBase.Text = (MyBase.Value.ToString + m_Unit)
    End Set
  End Property

  Protected Overrides Sub UpdateEditText()

    If (m_Manual) Then

      Dim curVal As Decimal = 0

      Dim sText As String = MyBase.Text

      Try

        ' With unit " V", the text "15 V" parses as 15. Text without the suffix is parsed whole,
        ' and a parse failure leaves curVal at 0.
        If (Not String.IsNullOrEmpty(m_Unit)) AndAlso (MyBase.Text.ToString.EndsWith(m_Unit)) Then

          curVal = CType(MyBase.Text.ToString.Substring(0, MyBase.Text.ToString.IndexOf(m_Unit)), Decimal)

        Else

          curVal = CType(MyBase.Text.ToString(), Decimal)

        End If

      Catch
      End Try

      ' Cleared when a warning is shown, so the message appears once per typing sequence.
      If (Me.limit_change) Then
        If (curVal > MyBase.Maximum) Then
          Me.limit_change = False
          cApplicationMessageBox.Show(String.Format("{0} {1}.", My.Resources.TheValueEnteredIsAboveTheLimit, Convert.ToString(MyBase.Maximum)), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If (curVal < MyBase.Minimum) Then
          Me.limit_change = False
          cApplicationMessageBox.Show(String.Format("{0} {1}.", My.Resources.TheValueEnteredIsBelowTheLimit, Convert.ToString(MyBase.Minimum)), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
      End If

      ' Clamping keeps Value in range: 15 with Maximum 10 becomes 10, shown as "10 V".
      If (curVal > MyBase.Maximum) Then
        curVal = MyBase.Maximum
      End If

      If (curVal < MyBase.Minimum) Then
        curVal = MyBase.Minimum
      End If

      MyBase.Value = curVal
      m_Manual = False
    End If
    ' Runs on every refresh, not only after typing, so the suffix is always reapplied.
    MyBase.Text = (MyBase.Value.ToString + m_Unit)

  End Sub 'UpdateEditText
  Protected Overrides Sub OnTextBoxKeyPress(ByVal source As Object, ByVal e As KeyPressEventArgs)

    m_Manual = True
    limit_change = True
    MyBase.OnTextBoxKeyPress(source, e)

  End Sub 'OnTextBoxKeyPress
End Class
