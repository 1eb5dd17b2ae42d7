' Shows a modal dialog that asks for a device address and builds its entry control at run time
' from the product type given to the constructor: a NumericUpDown for Px40 and Px30, or an
' IPAddressControl for Mx70. The control is placed in the layout panel under a fixed name, and the
' other handlers find it again by that name rather than through a field. Closing the form by
' either button copies the control's value into DeviceAddress, and Select also saves it to the
' product's preferred-address setting before returning OK. The form fades in from zero opacity on
' a timer that starts once it is shown.
Imports System.Drawing.Bitmap
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.ToolStripProfessionalRenderer
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports IPAddressControlLib

Public Class frmAddress

    ''' <summary>
    ''' Every created entry control gets this name, and Find_address_control looks it up by the same
    ''' key, so changing one without the other breaks focusing and reading the value.
    ''' </summary>
    Private Const ADDR_CTL_NAME As String = "AddressCtl"

    ''' <summary>
    ''' Holds "0" until the form closes, when FormClosing overwrites it, with an empty string if no
    ''' entry control exists, as for an Unknown product type.
    ''' </summary>
    Private m_DeviceAddress As String = "0"
    Private m_ProductType As cCommsCommand.PRODUCT_TYPE = cCommsCommand.PRODUCT_TYPE.Unknown

    ''' <summary>
    ''' The entry control is created in the constructor, so it already exists when Load runs.
    ''' </summary>
    Private Sub frmAddress_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim AddrCtl As Control

        AddrCtl = Find_address_control()

        If AddrCtl IsNot Nothing Then

            AddrCtl.Focus()

            If TypeOf AddrCtl Is NumericUpDown Then
                ' Selecting the first three characters covers the widest allowed value, 255, so
                ' the first digit typed replaces the default.
                CType(AddrCtl, NumericUpDown).Select(0, 3)
            End If

        End If

    End Sub

    Private Sub frmAddress_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ShowTimer.Enabled = True
    End Sub

    Private Sub frmAddress_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        m_DeviceAddress = Get_Address_value()
    End Sub

    Private Sub ShowTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowTimer.Tick
        ' Ten ticks of 0.1 bring the form from the constructor's 0 to full opacity, and the >=
        ' test stops the timer once it gets there.
        Me.Opacity += 0.1
        If Me.Opacity >= 1 Then
            ShowTimer.Enabled = False
        End If
    End Sub

    Private Sub Cancel_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_ToolStripButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Select_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Select_ToolStripButton.Click
        Dim Selected_address As String

        Selected_address = Get_Address_value()

        ' For the integer types the text comes from the NumericUpDown's Value, so a value of 17
        ' gives "17" and CInt stores 17; the Mx70 IP text is stored unchanged, and an Unknown type
        ' saves nothing.
        If m_ProductType = cCommsCommand.PRODUCT_TYPE.Px40 Then
            My.Settings.Address_PreferredAddress_Courier = CInt(Selected_address)

        ElseIf m_ProductType = cCommsCommand.PRODUCT_TYPE.Mx70 Then

            My.Settings.PreferredAddress_FTP = Selected_address

        ElseIf m_ProductType = cCommsCommand.PRODUCT_TYPE.Px30 Then

            My.Settings.Address_PreferredAddress_103 = CInt(Selected_address)

        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmAddress_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        ' Enter and Escape go through the same code as clicking Select or Cancel.
        If e.KeyChar = Convert.ToChar(Keys.Enter) Then
            Select_ToolStripButton.PerformClick()
        End If

        If e.KeyChar = Convert.ToChar(Keys.Escape) Then
            Cancel_ToolStripButton.PerformClick()
        End If

    End Sub

    ''' <summary>
    ''' This is attached to the entry control at run time so keys typed while that control has focus
    ''' still get the form's Enter and Escape handling.
    ''' </summary>
    Private Sub Address_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        frmAddress_KeyPress(sender, e)
    End Sub

    Public Sub New(ByVal Product_type As cCommsCommand.PRODUCT_TYPE)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Wizard_ToolStrip.Renderer = New WizardRenderer

        ' The gradient is painted once, at the size the form has when it is constructed.
        Dim VistaBG As New Bitmap(Me.Size.Width, Me.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim G_Vista As Graphics = Graphics.FromImage(VistaBG)

        Dim r As RectangleF = New RectangleF(0, 0, Me.Size.Width, Me.Size.Height)
        Dim LgBrush As LinearGradientBrush = New LinearGradientBrush(r, ProfessionalColors.RaftingContainerGradientEnd, Color.White, LinearGradientMode.Vertical)
        G_Vista.FillRectangle(LgBrush, r)
        LgBrush.Dispose()

        Me.BackgroundImage = VistaBG
        G_Vista.Dispose()
        ' The form starts invisible so ShowTimer can fade it in.
        Me.Opacity = 0

        m_ProductType = Product_type

        'Display the correct type of control for each product type
        If Product_type = cCommsCommand.PRODUCT_TYPE.Px40 Then
            'Integer range 
            Create_integer_address_entry(0, 255, My.Settings.Address_PreferredAddress_Courier)

        ElseIf Product_type = cCommsCommand.PRODUCT_TYPE.Px30 Then
            'Integer range
            Create_integer_address_entry(1, 255, My.Settings.Address_PreferredAddress_103)

        ElseIf Product_type = cCommsCommand.PRODUCT_TYPE.Mx70 Then

            'ip address
            Create_IP_address_entry(My.Settings.PreferredAddress_FTP)
        End If

    End Sub

    Public ReadOnly Property DeviceAddress() As String
        Get
            Return m_DeviceAddress
        End Get
    End Property

    Private Sub Initialise_common_address_control(ByRef Addr_Control As Control)

        ' TabIndex 0 makes the new control the first one in tab order, and the fixed name is what
        ' the lookup relies on.
        Addr_Control.Name = ADDR_CTL_NAME
        Addr_Control.TabStop = True
        Addr_Control.TabIndex = 0
        AddHandler Addr_Control.KeyPress, AddressOf Address_KeyPress

        ' The control goes into column 1, row 4 of the layout panel.
        tlp.Controls.Add(Addr_Control, 1, 4)

    End Sub

    Private Sub Create_integer_address_entry(ByVal Lower_limit As Integer, ByVal Upper_limit As Integer, ByVal Default_value As Integer)
        Dim Updown As New NumericUpDown

        Updown.Minimum = Lower_limit
        Updown.Maximum = Upper_limit
        ' NumericUpDown rejects a Value outside Minimum..Maximum, so a saved setting must fall in
        ' the range, which is 1 to 255 for Px30 and 0 to 255 for Px40.
        Updown.Value = Default_value

        Initialise_common_address_control(Updown)

    End Sub

    Private Sub Create_IP_address_entry(ByVal Default_value As String)
        Dim IPControl As New IPAddressControl

        IPControl.Text = Default_value

        Initialise_common_address_control(IPControl)

    End Sub

    Private Function Find_address_control() As Control
        Dim Index As Integer
        Dim Ctl As Control

        ' IndexOfKey returns -1 when no control has the name, and the function then returns
        ' Nothing.
        Index = tlp.Controls.IndexOfKey(ADDR_CTL_NAME)

        If Index > -1 Then
            Ctl = tlp.Controls(Index)
        Else
            Ctl = Nothing
        End If

        Find_address_control = Ctl

    End Function

    ''' <summary>
    ''' Returns the value as text for either kind of control, and an empty string when no control is
    ''' found or it is of another type.
    ''' </summary>
    Private Function Get_Address_value() As String
        Dim Ctl As Control

        Ctl = Find_address_control()

        If Ctl IsNot Nothing Then
            If TypeOf Ctl Is NumericUpDown Then
                Get_Address_value = CType(Ctl, NumericUpDown).Value.ToString
            ElseIf TypeOf Ctl Is IPAddressControl Then
                Get_Address_value = CType(Ctl, IPAddressControl).Text
            Else
                Get_Address_value = String.Empty
            End If
        Else
            Get_Address_value = String.Empty
        End If

    End Function

    ''' <summary>
    ''' Paints Wizard_ToolStrip with a vertical gradient background and a one-pixel border around
    ''' each button.
    ''' </summary>
    Friend Class WizardRenderer

        Inherits System.Windows.Forms.ToolStripProfessionalRenderer

        Protected Overrides Sub Initialize(ByVal ts As System.Windows.Forms.ToolStrip)
            MyBase.Initialize(ts)
        End Sub

        Protected Overrides Sub OnRenderToolStripBackground(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
            MyBase.OnRenderToolStripBackground(e)

            With e.Graphics
                ' The brush spans the whole ClientRectangle while only AffectedBounds is filled,
                ' so a partial repaint lines up with the rest of the gradient.
                Using BgBrush As New Drawing2D.LinearGradientBrush(e.ToolStrip.ClientRectangle, ProfessionalColors.ToolStripGradientBegin, ProfessionalColors.ToolStripGradientEnd, 90, True)
                    .FillRectangle(BgBrush, e.AffectedBounds)
                End Using
            End With

        End Sub

        Protected Overrides Sub OnRenderButtonBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)
            MyBase.OnRenderButtonBackground(e)

            Dim g As Graphics = e.Graphics
            Dim b As ToolStripButton = CType(e.Item, ToolStripButton)

            Dim ScaleFactor As Integer = 1
            ' With ScaleFactor 1 the size is unchanged, and the minus 1 allows for DrawRectangle
            ' drawing one pixel wider and taller than given, so a 23x22 button gets a 22x21
            ' rectangle that ends on its last pixel.
            Dim r As Rectangle = New Rectangle(0, 0, (e.Item.Width - 1) * ScaleFactor, (e.Item.Height - 1) * ScaleFactor)

            Dim p As Pen = New Pen(ProfessionalColors.ToolStripBorder)

            If Not p Is Nothing Then
                g.DrawRectangle(p, r)
                p.Dispose()
            End If

        End Sub

    End Class

End Class
