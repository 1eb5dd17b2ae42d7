Imports System.Windows.Forms

Public Class VLANControl

    Private mVLANName As String
    Private mPortAssignmentCheckboxes() As CheckBox = New CheckBox() {}
    Private mPortAssignmentCheckboxesStartRow As Integer = -1

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        IpAddress = "0.0.0.0"
        SubnetMask = "0.0.0.0"
        GatewayAddress = "0.0.0.0"
        AddHandler ipcIpAddress.FieldChangedEvent, AddressOf ControlModified
        AddHandler ipcSubnetMask.FieldChangedEvent, AddressOf ControlModified
        AddHandler ipcGateway.FieldChangedEvent, AddressOf ControlModified
        ' The id box reports value changes but, unlike the three address fields, is not wired to
        ' Enter or Leave.
        AddHandler npdVLANId.ValueChanged, AddressOf ControlModified
        AddHandler ipcIpAddress.Enter, AddressOf ControlEnter
        AddHandler ipcSubnetMask.Enter, AddressOf ControlEnter
        AddHandler ipcGateway.Enter, AddressOf ControlEnter
        AddHandler ipcIpAddress.Leave, AddressOf ControlLeave
        AddHandler ipcSubnetMask.Leave, AddressOf ControlLeave
        AddHandler ipcGateway.Leave, AddressOf ControlLeave

    End Sub

    Public Event ControlChanged(sender As Object, e As EventArgs)
    Public Event TextControlLeave(sender As Object, e As EventArgs)
    Public Event TextControlEnter(sender As Object, e As EventArgs)

    Private Sub ControlModified(sender As Object, e As EventArgs)
        ' The control itself is passed as sender, so a subscriber learns which VLANControl changed
        ' but not which inner field.
        RaiseEvent ControlChanged(Me, e)
    End Sub

    Private Sub ControlLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent TextControlLeave(Me, e)
    End Sub

    Private Sub ControlEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent TextControlEnter(Me, e)
    End Sub

    Public Property IpAddress As String
        Get
            Return ipcIpAddress.Text
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                ipcIpAddress.Text = "0.0.0.0"
            Else
                ipcIpAddress.Text = value
            End If
        End Set
    End Property

    Public Property SubnetMask As String
        Get
            Return ipcSubnetMask.Text
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                ipcSubnetMask.Text = "0.0.0.0"
            Else
                ipcSubnetMask.Text = value
            End If
        End Set
    End Property

    Public Property GatewayAddress As String
        Get
            Return ipcGateway.Text
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                ipcGateway.Text = "0.0.0.0"
            Else
                ipcGateway.Text = value
            End If
        End Set
    End Property

    Public Property VLANId As String
        Get
            Return npdVLANId.Text
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                ' Empty input becomes 0 rather than clearing the box.
                npdVLANId.Text = "0"
            Else
                npdVLANId.Text = value
            End If
        End Set
    End Property

    Public Sub EnableAddressControls(state As Boolean)
        ipcIpAddress.Enabled = state
        ipcSubnetMask.Enabled = state
        ipcGateway.Enabled = state
        npdVLANId.Enabled = state
    End Sub

    Public Property VLANName As String
        Get
            Return mVLANName
        End Get
        Set(value As String)
            mVLANName = value
        End Set
    End Property

    Public Property PortAssignmentCheckboxes() As CheckBox()
        Get
            Return mPortAssignmentCheckboxes
        End Get
        Set(ByVal value As CheckBox())
            ' The first non-empty assignment records the panel's row count as the start row, and
            ' later assignments reuse it. For example, with 4 rows, a first set of 3 boxes lands
            ' in rows 4 to 6, and a later set of 2 replaces them in rows 4 and 5.
            Dim newRow As Integer = mPortAssignmentCheckboxesStartRow
            If (mPortAssignmentCheckboxes Is Nothing) OrElse (mPortAssignmentCheckboxes.Length = 0) Then
                newRow = tableLayoutPanelContainer.RowCount
                mPortAssignmentCheckboxesStartRow = newRow
            Else
                'Remove existing checkboxes first
                For Each p As CheckBox In mPortAssignmentCheckboxes
                    tableLayoutPanelContainer.Controls.Remove(p)
                Next
            End If
            mPortAssignmentCheckboxes = value
            'Add checkboxes
            For Each q As CheckBox In mPortAssignmentCheckboxes
                q.AutoSize = True
                ' Each box goes in column 0, in consecutive rows from the start row.
                tableLayoutPanelContainer.Controls.Add(q, 0, newRow)
                newRow += 1
            Next
        End Set
    End Property
End Class
