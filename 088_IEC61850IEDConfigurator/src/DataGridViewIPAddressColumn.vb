' Supplies a DataGridView column whose cells are edited with an IP address control instead of a
' plain text box. The column creates IP address cells. When editing starts, the grid reads the
' cell's EditType, creates that editing control and calls InitializeEditingControl. That call
' saves the column's width and minimum width, raises the minimum so the control fits, and loads
' the control's text. DetachEditingControl writes the saved widths back, so the two calls must
' pair. Each text change in the control marks the grid's current cell dirty, so the grid commits
' the edited text.
Imports System.Windows.Forms

Public Class DataGridViewIPAddressColumn
    Inherits DataGridViewColumn
    Public Sub New()
        MyBase.New(New DataGridViewIPAddressCell())
    End Sub

    Public Overrides Property CellTemplate() As System.Windows.Forms.DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As System.Windows.Forms.DataGridViewCell)
            ' Nothing is accepted. Any other template must be of a type that the IP address cell
            ' type can be assigned to, or the setter throws.
            If value IsNot Nothing AndAlso Not value.GetType().IsAssignableFrom(GetType(DataGridViewIPAddressCell)) Then
                Throw New InvalidCastException("Must be a cDataGridViewIPAddressCell")
            End If
            MyBase.CellTemplate = value

        End Set
    End Property

End Class

Public Class DataGridViewIPAddressCell
    Inherits DataGridViewTextBoxCell

    ''' <summary>
    ''' Column width and minimum width saved when editing starts and restored on detach. They stay
    ''' -1 until the first InitializeEditingControl.
    ''' </summary>
    Protected _InitialOwnColCurWidth As Integer = -1
    Protected _InitialOwnColMinWidth As Integer = -1
    Private Shared DefaultEditType As Type = GetType(DataGridViewIPAddressEditingControl)
    Private Shared DefaultValueType As Type = GetType(String)

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        ' The grid has already created the editing control from EditType, so this cast matches
        ' that type.
        Dim ctl As DataGridViewIPAddressEditingControl = CType(Me.DataGridView.EditingControl, DataGridViewIPAddressEditingControl)
        ctl.Dock = DockStyle.Fill
        _InitialOwnColCurWidth = Me.OwningColumn.Width
        _InitialOwnColMinWidth = Me.OwningColumn.MinimumWidth
        ' The column is given 2 pixels more than the control's minimum width. For example, a
        ' control minimum of 120 makes the column minimum 122.
        Me.OwningColumn.MinimumWidth = ctl.MinimumSize.Width + 2
        ' CStr of a null value gives null or an empty string, and both cases load the new-row
        ' default into the control.
        If String.IsNullOrEmpty(CStr(Me.Value)) Then
            ctl.Text = DefaultNewRowValue.ToString()
        Else
            ctl.Text = Me.Value.ToString()
        End If
    End Sub

    Public Overrides ReadOnly Property EditType() As Type
        Get
            Return DefaultEditType
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            Return DefaultValueType
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return "0.0.0.0"
        End Get
    End Property

    Public Overrides Sub DetachEditingControl()
        MyBase.DetachEditingControl()
        Me.OwningColumn.MinimumWidth = _InitialOwnColMinWidth
        Me.OwningColumn.Width = _InitialOwnColCurWidth
    End Sub

    Public Overrides Function KeyEntersEditMode(ByVal e As KeyEventArgs) As Boolean
        ' Keys.D0 to Keys.D9 have codes 48 to 57, so ChrW turns them into the digits '0' to '9'.
        ' Only top-row or numpad digits start an edit.
        If Char.IsDigit(ChrW(e.KeyCode)) OrElse (e.KeyCode >= Keys.NumPad0 AndAlso e.KeyCode <= Keys.NumPad9) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class

Public Class DataGridViewIPAddressEditingControl
    Inherits MyControlLib.IPAddressControl
    Implements IDataGridViewEditingControl

    Private _dataGridViewControl As DataGridView
    Private _rowIndexNum As Integer
    Private _valueIsChanged As Boolean = False

    Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Me.Font = dataGridViewCellStyle.Font
        Me.ForeColor = dataGridViewCellStyle.ForeColor
        Me.BackColor = dataGridViewCellStyle.BackColor
    End Sub

    Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
        Get
            Return _dataGridViewControl
        End Get
        Set(ByVal value As DataGridView)
            _dataGridViewControl = value
        End Set
    End Property

    Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Text
        End Get
        Set(ByVal value As Object)
            ' Incoming values are passed through ParseAddress as text before they are shown.
            Text = SCLLib.cIPAddress.ParseAddress(value.ToString())
        End Set
    End Property

    Public Property EditingControlRowIndex() As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
        Get
            Return _rowIndexNum
        End Get
        Set(ByVal value As Integer)
            _rowIndexNum = value
        End Set
    End Property

    Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
        Get
            Return _valueIsChanged
        End Get
        Set(ByVal value As Boolean)
            _valueIsChanged = value
        End Set
    End Property

    Public Function EditingControlWantsInputKey(ByVal keyData As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' The mask removes modifier bits, so Shift+Left still counts as an arrow key.
        Select Case keyData And Keys.KeyCode
            Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
                ' The control always keeps arrow keys. Other keys go to it only when the grid does
                ' not want them.
                Return True
            Case Else
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property

    Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Text
    End Function

    Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
    End Sub

    Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        _valueIsChanged = True
        ' Marking the cell dirty tells the grid there is an uncommitted change. The grid then
        ' reads the text back through GetEditingControlFormattedValue.
        Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnTextChanged(e)
    End Sub

End Class
