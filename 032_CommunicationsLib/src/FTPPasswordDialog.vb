''' <summary>
''' A WinForms dialog that asks for a four-character password and fades in when it is shown. The
''' constructor paints a vertical gradient background and starts the form fully transparent, and a
''' timer started on Shown raises the opacity step by step. The confirm button is enabled only while
''' exactly four characters are entered. Confirming stores the text in Password and closes with OK.
''' Callers can show or hide an error message with Set_error.
''' </summary>
Public Class FTPPasswordDialog
    Public Password As String = String.Empty
    Private mDefaultPassword As String = String.Empty

    Private Sub txtPassword_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtPassword.KeyPress
        'Behandle ENTER und ESC
        If e.KeyChar = Convert.ToChar(Keys.Enter) Then Select_ToolStripButton.PerformClick()
        If e.KeyChar = Convert.ToChar(Keys.Escape) Then Cancel_ToolStripButton.PerformClick()
    End Sub

    Private Sub Select_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Select_ToolStripButton.Click
        DialogResult = DialogResult.OK
        Password = txtPassword.Text
        Me.Close()
    End Sub

    Private Sub Cancel_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Cancel_ToolStripButton.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    Private Sub txtPassword_TextChanged(sender As Object, e As EventArgs) Handles txtPassword.TextChanged
        ' This works together with MaxLength = 4, so typing can never get past the enabled state.
        Select_ToolStripButton.Enabled = (Me.txtPassword.Text.Length = 4)
    End Sub

    Private Sub frmPassword_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ShowTimer.Enabled = True
        ' MaxLength only limits what the user types, so text assigned from code can still be
        ' longer.
        txtPassword.MaxLength = 4
    End Sub

    Private Sub ShowTimer_Tick(sender As Object, e As EventArgs) Handles ShowTimer.Tick
        ' Opacity starts at 0 (see New_Common), so ten ticks of 0.1 bring it to 1.0. The >= test
        ' stops the timer there.
        Opacity = Opacity + 0.1
        If Opacity >= 1.0 Then ShowTimer.Enabled = False
    End Sub

    Public Sub New(Optional ByVal DefaultPassword As String = "AAAA")
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        New_Common()
        mDefaultPassword = DefaultPassword
        ' With AutoSize on, this cap makes long error text wrap at 430 px wide instead of widening
        ' the label.
        Me.lblErrorText.MaximumSize = New Size(430, 100)
        lblErrorText.AutoSize = True
    End Sub

    Private Sub New_Common()
        Wizard_ToolStrip.Renderer = New WizardRenderer

        ' The gradient bitmap is sized to the form as it is at construction time.
        Dim myBmp As New Bitmap(Me.Size.Width, Me.Size.Height, Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(myBmp)
        Dim R As New RectangleF(0, 0, Me.Size.Width, Me.Size.Height)
        Dim gradientBrush As Drawing.Drawing2D.LinearGradientBrush = New Drawing.Drawing2D.LinearGradientBrush(R, ProfessionalColors.RaftingContainerGradientEnd, Color.White, Drawing.Drawing2D.LinearGradientMode.Vertical)
        g.FillRectangle(gradientBrush, R)
        Me.BackgroundImage = myBmp
        g.Dispose()
        gradientBrush.Dispose()

        Me.Opacity = 0.0
    End Sub

    Public Sub Set_error(ByVal [Error] As String, Is_visible As Boolean)
        lblErrorText.Text = [Error]
        Me.agpError.Visible = Is_visible
    End Sub

    Friend Class WizardRenderer
        Inherits ToolStripProfessionalRenderer

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Sub Initialize(ts As ToolStrip)
            MyBase.Initialize(ts)
        End Sub

        Protected Overrides Sub OnRenderToolStripBackground(e As ToolStripRenderEventArgs)
            MyBase.OnRenderToolStripBackground(e)
            ' draw your gradient
            Dim myBrush As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(e.ToolStrip.ClientRectangle, ProfessionalColors.ToolStripGradientBegin, ProfessionalColors.ToolStripGradientEnd, 90.0!, True)
            ' The brush spans the whole client rectangle, but only AffectedBounds is filled, so
            ' partial repaints still line up with the full gradient.
            e.Graphics.FillRectangle(myBrush, e.AffectedBounds)
            myBrush.Dispose()
        End Sub

        Protected Overrides Sub OnRenderButtonBackground(e As ToolStripItemRenderEventArgs)

            MyBase.OnRenderButtonBackground(e)

            Dim g As Graphics = e.Graphics
            Dim b As ToolStripButton = CType(e.Item, ToolStripButton)
            Dim SaltState As Integer = 1

            ' Subtracting 1 keeps the border inside the item, because DrawRectangle paints one
            ' pixel beyond the given width and height.
            Dim MyDrawRectangle As Rectangle = New Rectangle(0, 0, (e.Item.Width - 1) * SaltState, (e.Item.Height - 1) * SaltState)
            Dim borderPen As Pen = New Pen(ProfessionalColors.ToolStripBorder)
            If borderPen IsNot Nothing Then
                g.DrawRectangle(borderPen, MyDrawRectangle)
                borderPen.Dispose()
            End If
        End Sub

    End Class
End Class
