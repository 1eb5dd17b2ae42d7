Imports MyControlLib

Public Class EthernetInterfaceControl

    #Region "Events"

    Public Event ControlChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event TextControlLeave(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event TextControlEnter(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Raised again with Me as sender, so subscribers see this control rather than whichever
    ''' address field fired. ControlLeave and ControlEnter below work the same way.
    ''' </summary>
    Private Sub ControlModified(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent ControlChanged(Me, e)
    End Sub

    Private Sub ControlLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent TextControlLeave(Me, e)
    End Sub

    Private Sub ControlEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent TextControlEnter(Me, e)
    End Sub

    #End Region

    Public Sub New()
        InitializeComponent()

        ' The defaults are assigned before the handlers below are attached, so this setup never
        ' reaches ControlModified and raises no ControlChanged.
        Me.IpAddress = "0.0.0.0"
        Me.SubnetMask = "0.0.0.0"
        Me.GatewayAddress = "0.0.0.0"
        AddHandler ipcIpAddress.FieldChangedEvent, AddressOf ControlModified
        AddHandler ipcSubnetMask.FieldChangedEvent, AddressOf ControlModified
        AddHandler ipcGateway.FieldChangedEvent, AddressOf ControlModified
        AddHandler ipcIpAddress.Enter, AddressOf ControlEnter
        AddHandler ipcSubnetMask.Enter, AddressOf ControlEnter
        AddHandler ipcGateway.Enter, AddressOf ControlEnter
        AddHandler ipcIpAddress.Leave, AddressOf ControlLeave
        AddHandler ipcSubnetMask.Leave, AddressOf ControlLeave
        AddHandler ipcGateway.Leave, AddressOf ControlLeave
    End Sub

    Public Property IpAddress() As String
        Get
            Return Me.ipcIpAddress.Text
        End Get
        Set(ByVal Value As String)
            If Not String.IsNullOrEmpty(Value) Then
                Me.ipcIpAddress.Text = Value
            Else : Me.ipcIpAddress.Text = "0.0.0.0"
            End If
        End Set
    End Property

    Public Property SubnetMask() As String
        Get
            Return Me.ipcSubnetMask.Text
        End Get
        Set(ByVal Value As String)
            If Not String.IsNullOrEmpty(Value) Then
                Me.ipcSubnetMask.Text = Value
            Else : Me.ipcSubnetMask.Text = "0.0.0.0"
            End If
        End Set
    End Property

    Public Property GatewayAddress() As String
        Get
            Return Me.ipcGateway.Text
        End Get
        Set(ByVal Value As String)
            If Not String.IsNullOrEmpty(Value) Then
                Me.ipcGateway.Text = Value
            Else : Me.ipcGateway.Text = "0.0.0.0"
            End If
        End Set
    End Property

    Public Sub EnableAddressControls(ByVal state As Boolean)
        ipcIpAddress.Enabled = state
        ipcSubnetMask.Enabled = state
        ipcGateway.Enabled = state
    End Sub

    Public Sub SetDefaultControlState()
        ' Writes each field's Text directly rather than going through the property setters.
        Me.ipcIpAddress.Text = "0.0.0.0"
        Me.ipcSubnetMask.Text = "0.0.0.0"
        Me.ipcGateway.Text = "0.0.0.0"

        ' The array is Nothing after PortAssignmentCheckboxes has been set to Nothing, so it is
        ' checked before the loop.
        If mPortAssignmentCheckboxes IsNot Nothing Then
            If mPortAssignmentCheckboxes.Length > 0 Then
                For Each CheckBox As CheckBox In mPortAssignmentCheckboxes
                    CheckBox.Checked = False
                Next
            End If
        End If
    End Sub

    Private mInterfaceName As String

    Public Property InterfaceName() As String
        Get
            Return mInterfaceName
        End Get
        Set(ByVal Value As String)
            mInterfaceName = Value
        End Set
    End Property

    Private mPortAssignmentCheckboxes() As CheckBox = New CheckBox() {}
    Private mPortAssignmentCheckboxesStartRow As Integer = -1

    Public Property PortAssignmentCheckboxes() As CheckBox()
        Get
            Return mPortAssignmentCheckboxes
        End Get
        Set(ByVal value() As CheckBox)

            ' Setting Nothing removes the current boxes from the panel but leaves the remembered
            ' start row unchanged.
            If value Is Nothing Then

                ' Remove old controls
                If mPortAssignmentCheckboxes IsNot Nothing Then
                    For Each CheckBox As CheckBox In mPortAssignmentCheckboxes
                        Me.tableLayoutPanelContainer.Controls.Remove(CheckBox)
                    Next
                End If
                mPortAssignmentCheckboxes = value
            Else

                ' Check boxes fill consecutive rows in column 0, starting from a start row. If
                ' none are held (Nothing or an empty array), the start row is read from the
                ' panel's current RowCount and remembered. Otherwise the old boxes are removed and
                ' the new ones reuse the remembered row. Example: with RowCount 3, a first
                ' assignment of two boxes puts them in rows 3 and 4; a later assignment of three
                ' boxes fills rows 3, 4 and 5.
                Dim nextRow As Integer = mPortAssignmentCheckboxesStartRow

                If mPortAssignmentCheckboxes Is Nothing OrElse mPortAssignmentCheckboxes.Length = 0 Then
                    nextRow = Me.tableLayoutPanelContainer.RowCount
                    mPortAssignmentCheckboxesStartRow = nextRow
                Else

                    ' Remove old controls
                    For Each CheckBox As CheckBox In mPortAssignmentCheckboxes
                        Me.tableLayoutPanelContainer.Controls.Remove(CheckBox)
                    Next
                End If
                mPortAssignmentCheckboxes = value

                ' Add new cehckboxes
                For Each CheckBox As CheckBox In mPortAssignmentCheckboxes
                    CheckBox.AutoSize = True
                    Me.tableLayoutPanelContainer.Controls.Add(CheckBox, 0, nextRow)
                    nextRow += 1
                Next
            End If
        End Set
    End Property

    Private mVLANMode As Boolean = False
    Public WriteOnly Property VLANMode() As Boolean
        Set(ByVal value As Boolean)

            ' Turning the mode on pins row 0 to an absolute height equal to row 1's current
            ' height, so the panel needs at least two rows. Turning it off returns row 0 to
            ' AutoSize. The mVLANMode checks make a repeated assignment of the same value do
            ' nothing.
            If value Then
                If mVLANMode = False Then

                    mVLANMode = True
                    Me.tableLayoutPanelContainer.RowStyles.Item(0).SizeType = Windows.Forms.SizeType.Absolute
                    Me.tableLayoutPanelContainer.RowStyles.Item(0).Height = Me.tableLayoutPanelContainer.GetRowHeights()(1)
                End If
            Else
                If mVLANMode = True Then

                    mVLANMode = False
                    Me.tableLayoutPanelContainer.RowStyles.Item(0).SizeType = Windows.Forms.SizeType.AutoSize
                End If
            End If
        End Set
    End Property
End Class
