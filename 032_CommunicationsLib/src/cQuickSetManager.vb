' Links a quick-set combo box to editable controls. When a bound control loses focus holding a
' value different from the one it had on entry, the combo is switched to the default entry. Every
' selection change of the combo raises QuickSet_Changed, whose flag tells whether the change came
' from such an edit. One stored previous value is shared by all bound controls, and it relies on
' each Leave following that same control's Enter.
Imports System.Windows.Forms

Public Class cQuickSetManager
    Private m_ComboBox As ComboBox
    Private m_PreviousValue As Object
    Private m_DefaultIndex As Integer = 0
    Private m_ValueChangeFlag As Boolean = False

    Public Sub New(ByVal QuickSetComboBox As ComboBox)
        Me.m_ComboBox = QuickSetComboBox
        AddHandler QuickSetComboBox.SelectedIndexChanged, AddressOf Me.ChangeQuickSet
    End Sub

    Public Sub BindControl(ByVal ControlToBind As Control)
        AddHandler ControlToBind.Enter, AddressOf Me.BoundControl_Enter
        AddHandler ControlToBind.Leave, AddressOf Me.BoundControl_Leave
    End Sub

    Public Sub AddQuickSet(ByVal QuickSetText As String, Optional ByVal DefaultOption As Boolean = False)
        Dim index As Integer = Me.m_ComboBox.Items.Add(QuickSetText)

        ' A later default overrides an earlier one; when no entry is marked as default, index 0 is
        ' used.
        If DefaultOption Then Me.m_DefaultIndex = index
    End Sub

#Region "Handlers"

    Private Sub BoundControl_Enter(ByVal sender As Object, ByVal e As EventArgs)
        ' Matches the exact type only, so derived controls and any other control type throw
        ' NotImplementedException.
        If sender.GetType Is GetType(NumericUpDown) Then
            Me.m_PreviousValue = DirectCast(sender, NumericUpDown).Value
        ElseIf sender.GetType Is GetType(TextBox) Then
            Me.m_PreviousValue = DirectCast(sender, TextBox).Text
        ElseIf sender.GetType Is GetType(ComboBox) Then
            Me.m_PreviousValue = DirectCast(sender, ComboBox).SelectedItem
        Else
            Throw New NotImplementedException("Quick Set, BoundControl_Enter, " & sender.GetType.ToString)
        End If

    End Sub

    Private Sub BoundControl_Leave(ByVal sender As Object, ByVal e As EventArgs)
        Dim CurrentValue As Object

        If sender.GetType Is GetType(NumericUpDown) Then
            CurrentValue = DirectCast(sender, NumericUpDown).Value
        ElseIf sender.GetType Is GetType(TextBox) Then
            CurrentValue = DirectCast(sender, TextBox).Text
        ElseIf sender.GetType Is GetType(ComboBox) Then
            CurrentValue = DirectCast(sender, ComboBox).SelectedItem
        Else
            Throw New NotImplementedException("Quick Set, BoundControl_Leave, " & sender.GetType.ToString)
        End If

        ' The flag is set before the index change so that the SelectedIndexChanged it raises
        ' reports ValueChange as True.
        If CurrentValue <> Me.m_PreviousValue Then
            Me.m_ValueChangeFlag = True
            Me.m_ComboBox.SelectedIndex = m_DefaultIndex
        End If
    End Sub

    Private Sub ChangeQuickSet(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent QuickSet_Changed(CStr(Me.m_ComboBox.SelectedItem), Me.m_ValueChangeFlag)
        ' Cleared after raising, so a later selection made directly in the combo reports False.
        m_ValueChangeFlag = False
    End Sub

#End Region

    Public Event QuickSet_Changed(ByVal QuickSetName As String, ByVal ValueChange As Boolean)

End Class
