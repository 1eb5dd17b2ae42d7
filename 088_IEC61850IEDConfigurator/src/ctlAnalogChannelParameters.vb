' Sets up a panel for picking an operator, two MU entries and two indexes. The constructor fills
' the operator and MU combo boxes, and the event handlers limit typing and check the index values
' when focus leaves. The switch-over operator is offered only when the subscription's
' synchronization check is non-negative. MU entries start with a "0" item so that keys line up
' with one-based positions in the definitions. Two helper classes supply a combo box holding the
' integers 0 to its maximum, and an item that pairs an integer key with display text.
Imports MCLLib
Public Class ctlAnalogChannelParameters

    Public Sub New(ByRef MUDefs() As MCLLib.cMU_Definition, ByVal SMVDataRow As cSample_Value_Subscribing)
        Me.InitializeComponent()

        Dim ModeLineNA As New ComboBoxCustomItem(cSample_Value_Operator.NoOp)
        Dim ModeLinePlus As New ComboBoxCustomItem(cSample_Value_Operator.Plus)
        Dim ModeLineMinus As New ComboBoxCustomItem(cSample_Value_Operator.Minus)
        Dim ModeLineOR As New ComboBoxCustomItem(cSample_Value_Operator.SwitchOver)

        ' Switch-over is added first, so when present it heads the list; otherwise the list starts
        ' with the minus operator.
        If SMVDataRow.CheckSynchronization >= 0 Then
            tbOperator.Items.Add(ModeLineOR)
        End If
        tbOperator.Items.Add(ModeLineMinus)
        tbOperator.Items.Add(ModeLinePlus)
        tbOperator.Items.Add(ModeLineNA)

        ' The key 0 entry comes before the definitions, and the loop gives key i to MUDefs(i - 1),
        ' so the first definition gets key 1. An empty array leaves only "0".
        tbMU1.Items.Add(New ComboBoxCustomItem(0, "0"))
        tbMU2.Items.Add(New ComboBoxCustomItem(0, "0"))

        For i As Integer = 1 To MUDefs.Length
            tbMU1.Items.Add(New ComboBoxCustomItem(i, MUDefs(i - 1).Type))
            tbMU2.Items.Add(New ComboBoxCustomItem(i, MUDefs(i - 1).Type))
        Next

    End Sub
    Private Sub tbIndex_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles tbIndex2.KeyPress, tbIndex1.KeyPress

        Dim ctl As ComboBox

        ctl = sender

        ' Digits, period and backspace pass; any other key is swallowed. A period can still be
        ' typed, but the integer parse on leaving rejects it.
        If Not Char.IsDigit(e.KeyChar) AndAlso (e.KeyChar <> "."c) AndAlso (e.KeyChar <> ControlChars.Back) Then
            e.Handled = True
        End If

    End Sub
    Private Sub tbIndex_FocusLost(ByVal sender As Object, ByVal e As EventArgs) Handles tbIndex1.Leave, tbIndex2.Leave
        Dim tb As ComboBoxIndex = sender
        Dim IntValue As Integer = 0

        If String.IsNullOrEmpty(tb.Text) = False Then
            ' Text that fails to parse, such as "1.5" or a number too big for Integer, gets the
            ' limit message and falls back to index 24, which holds the value 24 because items
            ' start at 0.
            If Integer.TryParse(tb.Text, IntValue) = False Then
                cApplicationMessageBox.Show($"{My.Resources.TheValueEnteredIsAboveTheLimit} {Convert.ToString(tb.Maximum)}.", MessageBoxButtons.OK, MessageBoxIcon.Information)
                tb.SelectedIndex = 24
                tb.Select()
                Exit Sub
            End If

        Else
            ' Cleared text resets the box to index 0, the value 0.
            tb.SelectedIndex = 0
            tb.Select()
            Exit Sub
        End If

        ' With Maximum 30, "45" is reset to 24, while "30" is accepted.
        If IntValue > tb.Maximum Then
            cApplicationMessageBox.Show($"{My.Resources.TheValueEnteredIsAboveTheLimit} {Convert.ToString(tb.Maximum)}.", MessageBoxButtons.OK, MessageBoxIcon.Information)
            tb.SelectedIndex = 24
            tb.Select()
        End If
    End Sub
    Private Sub tbOperator_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles tbOperator.KeyPress
        ' Picks the first item whose text starts with the typed character, ignoring case, so "o"
        ' selects OR and "n" selects N/A. Handling every key stops free typing.
        For Each item As ComboBoxCustomItem In tbOperator.Items
            If item.Value.StartsWith(e.KeyChar, StringComparison.InvariantCultureIgnoreCase) Then
                tbOperator.SelectedItem = item
                Exit For
            End If
        Next

        e.Handled = True
    End Sub
    Private Sub tbMU_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles tbMU2.KeyPress, tbMU1.KeyPress
        ' Typing is blocked, so the value changes only by choosing from the list.
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Starts from the current drop-down width, so the width only ever grows to fit the widest item
    ''' text.
    ''' </summary>
    Private Sub ResizeCombobox(ByRef comboBox As ComboBox)
        Dim width As Integer = comboBox.DropDownWidth

        Dim g As Graphics = comboBox.CreateGraphics()
        Dim font As Font = comboBox.Font

        For i As Integer = 0 To comboBox.Items.Count - 1
            Dim s As String = Convert.ToString(comboBox.Items(i))
            Dim newWidth As Integer = CInt(g.MeasureString(s, font).Width)

            'adjust width if required
            If width < newWidth Then
                width = newWidth
            End If
        Next
        g.Dispose()

        comboBox.DropDownWidth = width
    End Sub
    Private Sub tbMU1_DropDown(sender As Object, e As EventArgs) Handles tbMU1.DropDown
        Dim comboBox As ComboBox = CType(sender, ComboBox)
        ResizeCombobox(comboBox)

    End Sub

    Private Sub tbMU2_DropDown(sender As Object, e As EventArgs) Handles tbMU2.DropDown
        Dim comboBox As ComboBox = CType(sender, ComboBox)
        ResizeCombobox(comboBox)
    End Sub
End Class
''' <summary>
''' Filled with the integers 0 through max inclusive, so a max of 3 gives four items.
''' </summary>
Public Class ComboBoxIndex
    Inherits ComboBox

    Public Property Maximum As Integer
    Public Sub New(max As Integer)
        Me.Maximum = max

        For i As Integer = 0 To max
            Me.Items.Add(i)
        Next
    End Sub
End Class
Public Class ComboBoxCustomItem
    Property Key As Integer
    Property Value As String

    Public Sub New(key As Integer, value As String)
        Me.Key = key
        Me.Value = value
    End Sub

    ''' <summary>
    ''' Maps each operator constant to its symbol. A key that matches none of them leaves Value
    ''' unset.
    ''' </summary>
    Public Sub New(key As Integer)
        Me.Key = key
        Select Case key
            Case cSample_Value_Operator.NoOp
                Value = "N/A"
            Case cSample_Value_Operator.Plus
                Value = "+"
            Case cSample_Value_Operator.Minus
                Value = "-"
            Case cSample_Value_Operator.SwitchOver
                Value = "OR"
        End Select
    End Sub

    ''' <summary>
    ''' Combo boxes show this text, and the operator key handler matches typed characters against
    ''' it.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Value
    End Function
End Class
