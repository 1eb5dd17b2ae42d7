''' <summary>
''' The program's own address box: a row of small text fields separated by a character, shown as
''' one control. Text gives and takes the fields joined by the separator. Base of the IP and MAC
''' address controls.
''' </summary>
Public MustInherit Class cAddressFieldsControl
    Inherits UserControl

    Protected m_Fields As TextBox()
    Private m_Separator As Char
    Private m_ReadOnly As Boolean

    Protected Sub New(ByVal FieldCount As Integer, ByVal MaxLength As Integer, ByVal Separator As Char)
        m_Separator = Separator
        ReDim m_Fields(FieldCount - 1)
        Dim x As Integer = 0
        For i As Integer = 0 To FieldCount - 1
            Dim tb As New TextBox With {.BorderStyle = Windows.Forms.BorderStyle.None, .MaxLength = MaxLength,
                                        .TextAlign = HorizontalAlignment.Center, .Width = 8 * MaxLength + 4,
                                        .Location = New Point(x, 3), .Tag = i}
            AddHandler tb.KeyPress, AddressOf Field_KeyPress
            AddHandler tb.TextChanged, AddressOf Field_TextChanged
            m_Fields(i) = tb
            Controls.Add(tb)
            x += tb.Width
            If i < FieldCount - 1 Then
                Dim sep As New Label With {.Text = Separator, .AutoSize = True, .Location = New Point(x, 3)}
                Controls.Add(sep)
                x += 8
            End If
        Next
        BackColor = SystemColors.Window
        BorderStyle = Windows.Forms.BorderStyle.Fixed3D
        Size = New Size(x + 4, 24)
    End Sub

    ''' <summary>Whether a typed character belongs in a field.</summary>
    Protected MustOverride Function IsFieldChar(ByVal c As Char) As Boolean

    ''' <summary>Raises the control's own field-changed event.</summary>
    Protected MustOverride Sub OnFieldChanged(ByVal FieldIndex As Integer, ByVal Text As String)

    Public Property [ReadOnly] As Boolean
        Get
            Return m_ReadOnly
        End Get
        Set(ByVal value As Boolean)
            m_ReadOnly = value
            For Each tb As TextBox In m_Fields
                tb.ReadOnly = value
            Next
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)>
    Public Overrides Property Text As String
        Get
            Dim parts(m_Fields.Length - 1) As String
            For i As Integer = 0 To m_Fields.Length - 1
                parts(i) = m_Fields(i).Text
            Next
            Return String.Join(m_Separator, parts)
        End Get
        Set(ByVal value As String)
            Dim parts As String() = If(value, String.Empty).Split(New Char() {"."c, "-"c, ":"c})
            For i As Integer = 0 To m_Fields.Length - 1
                m_Fields(i).Text = If(i < parts.Length, parts(i).Trim(), String.Empty)
            Next
        End Set
    End Property

    Private Sub Field_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If Char.IsControl(e.KeyChar) Then Return
        Dim tb As TextBox = DirectCast(sender, TextBox)
        Dim idx As Integer = CInt(tb.Tag)
        If e.KeyChar = m_Separator OrElse e.KeyChar = "."c Then
            ' the separator moves on to the next field
            If idx < m_Fields.Length - 1 Then m_Fields(idx + 1).Focus()
            e.Handled = True
        ElseIf Not IsFieldChar(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub Field_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim tb As TextBox = DirectCast(sender, TextBox)
        OnFieldChanged(CInt(tb.Tag), tb.Text)
        OnTextChanged(EventArgs.Empty)
    End Sub

End Class
