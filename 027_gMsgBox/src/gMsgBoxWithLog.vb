' Shows a modal message box with an optional stock icon, a button set chosen by a Buttons value,
' an optional check box and a read-only log area. Show copies its arguments into fields. It then
' builds and measures the controls in a fixed order, positions the form over the parent or the
' screen, appends the log lines and blocks in ShowDialog. All text sizes come from one Graphics
' object created from the form in the constructor. A button click maps the button's Name to a
' MessageBoxResult kept in m_Result, which Show returns; the form fades in through ShowTimer.
Imports System.Drawing.Drawing2D
Friend Class gMsgBoxWithLog
    Private Const ICON_PANEL_WIDTH As Integer = 50
    Private Const BORDER_PADDING As Integer = 10
    Private Delegate Function dShow(Message As String, Caption As String, ShowButtons As Buttons, User1Caption As String, User2Caption As String, Icon As InfoIcon, DefaultButton As MessageBoxDefaultButton, Layout As ButtonsLayout, CheckBox As UserCheckBox, CheckBoxCaption As String, InitialCheckState As Boolean, ByRef OutputCheckState As Boolean) As MessageBoxResult

    ''' <summary>
    ''' Uses standard rendering. Parent may be Nothing, in which case Show centers the dialog on the
    ''' screen.
    ''' </summary>
    Public Sub New(ByRef Parent As Form)
        Me.New(Parent, RenderMode.Standard)
    End Sub

    Public Sub New(ByRef Parent As Form, Render As RenderMode)
        InitializeComponent()

        m_Parent = Parent
        ' Every measurement in SetText, SetButtonsSize and SetLayout reuses this Graphics, so it
        ' has to exist before Show runs.
        m_MeasureGraphics = Me.CreateGraphics
        messageText.Font = Drawing.SystemFonts.MessageBoxFont
        Me.Font = Drawing.SystemFonts.MessageBoxFont
        m_Render = Render

        ' Draws any Professional gradients at the form's current size. Because both backgrounds
        ' use Stretch layout, they scale when SetLayout later resizes the form.
        RenderDialog()

        Application.DoEvents()
    End Sub

    Public Function Show(Message As String, Caption As String, ShowButtons As Buttons, User1Caption As String, User2Caption As String, Icon As InfoIcon, DefaultButton As MessageBoxDefaultButton, Layout As ButtonsLayout, CheckBox As UserCheckBox, CheckBoxCaption As String, InitialCheckState As Boolean, ByRef OutputCheckState As Boolean, Logs As String()) As MessageBoxResult
        ' Tabs become four spaces before SetText measures the text, so the measured width includes
        ' them.
        messageText.Text = Message.Replace(Chr(9), Space(4))
        Me.Text = Caption

        m_Buttons = ShowButtons
        m_ButtonUser1Cap = User1Caption
        m_ButtonUser2Cap = User2Caption
        m_Icon = Icon
        m_DefaultButton = DefaultButton
        m_ButtonsLayout = Layout
        m_checkBox = CheckBox
        m_CheckBox_label = CheckBoxCaption

        ' The order matters. SetButtons fills pnlButtons, which SetLayout and SetButtonFocus both
        ' read. SetText fixes messageText's size and SetCheckBox fixes the check box caption
        ' before SetLayout measures them.
        SetCheckBox(InitialCheckState)
        SetButtons()
        SetText()
        SetIcon()
        SetLayout()
        SetButtonFocus()
        PlaySound()
        If m_Parent Is Nothing Then
            Me.StartPosition = FormStartPosition.CenterScreen
        Else
            Me.StartPosition = FormStartPosition.Manual
            ' Centers on the parent using floating-point halves that CInt rounds: a parent at Left
            ' 100 and Width 800 with a 400-wide dialog gives 100 + 400 - 200 = 300.
            Me.Location = New Point(CInt(m_Parent.Left + (m_Parent.Width / 2) - (Me.Width / 2)), CInt(m_Parent.Top + (m_Parent.Height / 2) - (Me.Height / 2)))
        End If

        ' Lines are joined with CrLf. While the box holds only whitespace, the next line gets no
        ' leading break, so a blank first entry is followed directly by the second.
        If Not IsNothing(Logs) AndAlso Logs.Length > 0 Then
            For Each l As String In Logs
                If Not String.IsNullOrWhiteSpace(LogRichTextBox.Text) Then
                    LogRichTextBox.AppendText(vbCrLf & l)
                Else
                    LogRichTextBox.AppendText(l)
                End If
            Next
        End If

        ' Starts fully transparent. The Shown handler enables ShowTimer, which adds 0.1 per tick,
        ' so the form is opaque after about ten ticks.
        Me.Opacity = 0
        ShowDialog()
        ' ShowDialog returns only after a click sets DialogResult or the form closes. By then the
        ' FormClosed handler has replaced a None result with Cancel.
        OutputCheckState = Me.chbDoNotShow.Checked
        Return m_Result
    End Function

    Private Sub SetText()
        ' ToSize truncates the measured SizeF. The label is then widened by BORDER_PADDING.
        messageText.Size = m_MeasureGraphics.MeasureString(messageText.Text, messageText.Font).ToSize
        messageText.Width += BORDER_PADDING
    End Sub

    ''' <summary>
    ''' Buttons are added in a fixed order, so their index in pnlButtons.Controls is what
    ''' SetButtonFocus counts. For example, YesNoCancel yields Yes, No, Cancel and OKCancelUser1
    ''' yields OK, Cancel, User1. User captions come from Show, and every other caption comes from
    ''' resources.
    ''' </summary>
    Private Sub SetButtons()
        If m_Buttons = Buttons.AbortRetryIgnore Then AddButton(m_ButtonAbort, My.Resources.ButtonAbort, My.Resources.LabelAbort)

        If m_Buttons = Buttons.OK _
            OrElse m_Buttons = Buttons.OKCancel _
            OrElse m_Buttons = Buttons.OKCancelUser1 Then AddButton(m_ButtonOk, My.Resources.ButtonOK, My.Resources.LabelOK)

        If m_Buttons = Buttons.YesNo _
            OrElse m_Buttons = Buttons.YesNoCancel _
            OrElse m_Buttons = Buttons.YesNoUser1 Then AddButton(m_ButtonYes, My.Resources.ButtonYes, My.Resources.LabelYes)

        If m_Buttons = Buttons.AbortRetryIgnore _
            OrElse m_Buttons = Buttons.RetryCancel Then AddButton(m_ButtonRetry, My.Resources.ButtonRetry, My.Resources.LabelRetry)

        If m_Buttons = Buttons.YesNo _
            OrElse m_Buttons = Buttons.YesNoCancel _
            OrElse m_Buttons = Buttons.YesNoUser1 Then AddButton(m_ButtonNo, My.Resources.ButtonNo, My.Resources.LabelNo)

        If m_Buttons = Buttons.OKCancel _
            OrElse m_Buttons = Buttons.OKCancelUser1 _
            OrElse m_Buttons = Buttons.RetryCancel _
            OrElse m_Buttons = Buttons.YesNoCancel Then AddButton(m_ButtonCancel, My.Resources.ButtonCancel, My.Resources.LabelCancel)

        If m_Buttons = Buttons.AbortRetryIgnore Then AddButton(m_ButtonIgnore, My.Resources.ButtonIgnore, My.Resources.LabelIgnore)

        If m_Buttons = Buttons.OKCancelUser1 _
            OrElse m_Buttons = Buttons.User1User2 _
            OrElse m_Buttons = Buttons.YesNoUser1 _
            OrElse m_Buttons = Buttons.User1 Then AddButton(m_ButtonUser1, My.Resources.ButtonUser1, m_ButtonUser1Cap)

        If m_Buttons = Buttons.User1User2 Then AddButton(m_ButtonUser2, My.Resources.ButtonUser2, m_ButtonUser2Cap)

        SetButtonsSize()
    End Sub

    Private Sub SetButtonsSize()
        ' Every button gets the widest caption's width plus 40, rounded by Convert.ToInt32. A
        ' 52.3-px caption gives 92. Each button is as tall as the panel less 3 and sits 2 px from
        ' its top.
        Dim iMaxSize As Integer = 0
        For Each b As Control In pnlButtons.Controls
            Dim s As SizeF = m_MeasureGraphics.MeasureString(b.Text, b.Font)
            iMaxSize = Math.Max(Convert.ToInt32(s.Width + 40), iMaxSize)
        Next
        For Each b As Control In pnlButtons.Controls
            b.Size = New Size(iMaxSize, pnlButtons.Height - 3)
            b.Top = 2
        Next
    End Sub

    ''' <summary>
    ''' The field is passed ByRef, so it ends up holding the new button. Name is set to a resource
    ''' string that Handle_button_Click matches to pick the result.
    ''' </summary>
    Private Sub AddButton(ByRef The_Button As Button, Name As String, Caption As String)
        The_Button = New Button
        With The_Button
            .FlatStyle = FlatStyle.Popup
            .UseVisualStyleBackColor = True
            .Font = Drawing.SystemFonts.MessageBoxFont
            .Name = Name
            .Text = Caption
            .BackColor = Color.Transparent
        End With

        AddHandler The_Button.Click, AddressOf Handle_button_Click
        pnlButtons.Controls.Add(The_Button)
    End Sub

    Private Sub SetButtonFocus()
        ' Button1 to Button3 select the first, second or third button added. If the panel has
        ' fewer buttons, nothing is selected.
        If m_DefaultButton = MessageBoxDefaultButton.Button1 AndAlso pnlButtons.Controls.Count > 0 Then pnlButtons.Controls(0).Select()
        If m_DefaultButton = MessageBoxDefaultButton.Button2 AndAlso pnlButtons.Controls.Count > 1 Then pnlButtons.Controls(1).Select()
        If m_DefaultButton = MessageBoxDefaultButton.Button3 AndAlso pnlButtons.Controls.Count > 2 Then pnlButtons.Controls(2).Select()
    End Sub

    Private Sub SetCheckBox(CheckState As Boolean)
        chbDoNotShow.Text = m_CheckBox_label
        ' m_checkBox is a flag set: the Show bit controls visibility and the RightAligned bit
        ' moves both text and box to the right. IIf returns Object, hence the CInt.
        chbDoNotShow.Visible = (m_checkBox And UserCheckBox.Show) <> 0
        chbDoNotShow.TextAlign = CInt(IIf((m_checkBox And UserCheckBox.RightAligned) <> 0,
                                                            ContentAlignment.BottomRight,
                                                            ContentAlignment.BottomLeft))
        chbDoNotShow.CheckAlign = CInt(IIf((m_checkBox And UserCheckBox.RightAligned) <> 0,
                                                            ContentAlignment.MiddleRight,
                                                            ContentAlignment.MiddleLeft))
        chbDoNotShow.Checked = CheckState
    End Sub

    Private Sub SetIcon()
        ' With no icon, the first column of tlpMain collapses to 0 width. Otherwise it is
        ' ICON_PANEL_WIDTH wide and shows a stock system icon bitmap.
        If m_Icon = InfoIcon.None Then
            pcbIcon.Visible = False
            pcbIcon.Image = Nothing
            tlpMain.ColumnStyles.Item(0).Width = 0
        Else
            pcbIcon.Visible = True
            tlpMain.ColumnStyles.Item(0).Width = ICON_PANEL_WIDTH

            Select Case m_Icon
                Case InfoIcon.Error
                    pcbIcon.Image = SystemIcons.Error.ToBitmap
                Case InfoIcon.Exclamation
                    pcbIcon.Image = SystemIcons.Exclamation.ToBitmap
                Case InfoIcon.Information
                    pcbIcon.Image = SystemIcons.Information.ToBitmap
                Case InfoIcon.Question
                    pcbIcon.Image = SystemIcons.Question.ToBitmap
                Case InfoIcon.Warning
                    pcbIcon.Image = SystemIcons.Warning.ToBitmap
                Case InfoIcon.Application
                    pcbIcon.Image = SystemIcons.Application.ToBitmap
                Case InfoIcon.Asterisk
                    pcbIcon.Image = SystemIcons.Asterisk.ToBitmap
            End Select
        End If

        ' The title-bar icon is hidden for every InfoIcon value.
        Me.ShowIcon = False
    End Sub

    Private Sub SetLayout()
        ' Sets the client area to the working area less 40 in each dimension. The final size is
        ' assigned near the end of this method.
        ClientSize = New Size(Screen.PrimaryScreen.WorkingArea.Width - 40, Screen.PrimaryScreen.WorkingArea.Height - 40)

        Dim m_TotalHeight As Integer = 200
        Dim m_TotalWidth As Integer = 0

        Dim m_TextWidth As Integer
        Dim m_CheckBoxWidth As Integer
        With m_MeasureGraphics
            Dim s As SizeF = .MeasureString(Me.Text, SystemFonts.CaptionFont)
            ' The caption is measured in the caption font and padded by 30 plus 20, 50 px in all.
            m_TextWidth = Convert.ToInt32(s.Width) + 30
            m_TextWidth += 20
            Dim bShowCheckBox As Boolean = (m_checkBox And UserCheckBox.Show) <> 0
            s = .MeasureString(chbDoNotShow.Text, chbDoNotShow.Font)
            m_CheckBoxWidth = CInt(IIf(bShowCheckBox, CInt(s.Width) + 40, 0))
        End With

        Dim m_MessageWidth As Integer = 0
        ' Despite its name, this holds the button row's width: (count + 4) × 10 plus each button's
        ' width. Three 92-px buttons give 70 + 276 = 346.
        Dim m_MessageHeight As Integer = (pnlButtons.Controls.Count + 4) * BORDER_PADDING

        For Each b As Control In pnlButtons.Controls
            m_MessageHeight += b.Width
        Next

        If m_Icon <> InfoIcon.None Then m_MessageWidth += ICON_PANEL_WIDTH
        ' Message width is the icon column, if shown, plus the label width plus 20.
        m_MessageWidth += (messageText.Width + 20)

        ' Width is the largest of the four estimates. With buttons 346, message 50 + 300 + 20 =
        ' 370, caption 200 and a hidden box, the width is 370.
        m_TotalWidth = Math.Max(Math.Max(Math.Max(m_MessageHeight, m_MessageWidth), m_TextWidth), m_CheckBoxWidth)

        If (m_checkBox And UserCheckBox.Show) = 0 Then
            chbDoNotShow.Visible = False
            ' A hidden check box gives its height back, so the bottom panel shrinks.
            pnlBas.Height -= chbDoNotShow.Height
        End If

        Dim nPicHeight As Integer = 0
        If m_Icon <> InfoIcon.None Then nPicHeight = pcbIcon.Height
        Dim nMsgHeight As Integer = messageText.Height
        ' Height is the taller of icon and message, plus 20, plus the log box's minimum height,
        ' plus the bottom panel. This replaces the initial 200.
        m_TotalHeight = Math.Max(nPicHeight, nMsgHeight) + 20 + LogRichTextBox.MinimumSize.Height + pnlBas.Height

        If m_MessageWidth > Screen.PrimaryScreen.WorkingArea.Width - 100 Then
            m_TotalHeight += 20
        End If

        ' Width is capped at the working area less 40, but the height is not capped.
        ClientSize = New Size(Math.Min(Screen.PrimaryScreen.WorkingArea.Width - 40, m_TotalWidth), m_TotalHeight)

        pcbIcon.Left = BORDER_PADDING
        pcbIcon.Top = BORDER_PADDING

        SetButtonsLayout()
    End Sub

    ''' <summary>
    ''' Lays buttons out left to right, using the first button's width as the width of all of them,
    ''' since SetButtonsSize made them equal. Every layout except GroupLeft reads
    ''' pnlButtons.Controls(0), so those layouts need at least one button.
    ''' </summary>
    Private Sub SetButtonsLayout()
        Dim n As Integer = pnlButtons.Controls.Count
        Dim i As Integer = 0
        Dim iStartPos As Integer = 0
        Dim iEspace As Integer = 0

        Select Case m_ButtonsLayout
            Case ButtonsLayout.GroupLeft
                iStartPos = BORDER_PADDING
                iEspace = BORDER_PADDING
            Case ButtonsLayout.GroupMiddle
                iEspace = BORDER_PADDING
                If n = 1 Then
                    ' With one button, (Width − w) / 2 centers it. With more, the row of n × (w +
                    ' 10) is centered on the outer form width: Width 400, three 92-px buttons
                    ' gives (400 − 306) / 2 = 47.
                    iStartPos += Convert.ToInt32((Me.Width - (n * pnlButtons.Controls(0).Width)) / (n + 1))
                Else
                    iStartPos = Convert.ToInt32((Me.Width - (n * (pnlButtons.Controls(0).Width + BORDER_PADDING))) / 2)
                End If
            Case ButtonsLayout.GroupRight
                iEspace = BORDER_PADDING
                ' Right-aligns the row inside the client area. Client width 384 with two 92-px
                ' buttons starts at 384 − 204 = 180, leaving 10 px after the last button.
                iStartPos = Me.ClientSize.Width - (n * (pnlButtons.Controls(0).Width + BORDER_PADDING))
            Case ButtonsLayout.Separate
                ' Spreads n + 1 equal gaps across the client width: (384 − 3 × 92) / 4 = 27,
                ' giving buttons at 27, 146 and 265.
                iEspace = Convert.ToInt32((Me.ClientSize.Width - (n * pnlButtons.Controls(0).Width)) / (n + 1))
                iStartPos = iEspace
        End Select

        For Each b As Windows.Forms.Control In pnlButtons.Controls
            ' Each button starts one gap plus one button width after the previous one.
            b.Left = iStartPos + (iEspace * i) + (b.Width * i)
            i += 1
        Next
    End Sub

    Private Sub Handle_button_Click(sender As Object, e As System.EventArgs)
        ' The result comes from the clicked button's Name. An unknown name gives None, which
        ' FormClosed turns into Cancel.
        Select Case TryCast(sender, Button).Name
            Case My.Resources.ButtonAbort : m_Result = MessageBoxResult.Abort
            Case My.Resources.ButtonOK : m_Result = MessageBoxResult.OK
            Case My.Resources.ButtonYes : m_Result = MessageBoxResult.Yes
            Case My.Resources.ButtonRetry : m_Result = MessageBoxResult.Retry
            Case My.Resources.ButtonNo : m_Result = MessageBoxResult.No
            Case My.Resources.ButtonCancel : m_Result = MessageBoxResult.Cancel
            Case My.Resources.ButtonIgnore : m_Result = MessageBoxResult.Ignore
            Case My.Resources.ButtonUser1 : m_Result = MessageBoxResult.User1
            Case My.Resources.ButtonUser2 : m_Result = MessageBoxResult.User2
            Case Else : m_Result = MessageBoxResult.None
        End Select
        ' Any button sets DialogResult to OK, which ends ShowDialog. The actual choice is carried
        ' only by m_Result.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub gMsgBox_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Closing the dialog without clicking a button reports Cancel.
        If m_Result = MessageBoxResult.None Then m_Result = MessageBoxResult.Cancel
    End Sub


    Private Sub gMsgBox_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown
        ShowTimer.Enabled = True
    End Sub

    Private Sub ShowTimer_Tick(sender As Object, e As System.EventArgs) Handles ShowTimer.Tick
        Me.Opacity += 0.1
        ' The timer stops once the form is fully opaque.
        If Me.Opacity >= 1 Then ShowTimer.Enabled = False
    End Sub

    Private Sub gMsgBox_SystemColorsChanged(sender As Object, e As System.EventArgs) Handles Me.SystemColorsChanged
        ' Redraws so that Professional gradients or standard colors follow the new system colors.
        RenderDialog()
    End Sub

    ''' <summary>
    ''' In Professional mode, this paints a white-to-status-strip gradient bitmap for the form and a
    ''' tool-strip gradient with a top separator line for the button panel. Each bitmap replaces the
    ''' old background before the old one is disposed. Otherwise flat system colors are used.
    ''' </summary>
    Private Sub RenderDialog()
        If m_Render = RenderMode.Professional Then
            Dim bmpP As Bitmap = New Bitmap(Me.Width, Me.Height)
            Dim bmpT As Bitmap = New Bitmap(pnlButtons.Width, pnlButtons.Height)

            Dim g1 As Graphics = Drawing.Graphics.FromImage(bmpP)
            Dim g3 As Graphics = Drawing.Graphics.FromImage(bmpT)

            Dim rect1 As Rectangle = New Rectangle(0, 0, bmpP.Width, bmpP.Height)
            Dim rect2 As Rectangle = New Rectangle(0, 0, bmpT.Width, bmpT.Height)

            Dim gr1 As LinearGradientBrush = New LinearGradientBrush(rect1, Color.White, ProfessionalColors.StatusStripGradientBegin, LinearGradientMode.Vertical)
            Dim gr3 As LinearGradientBrush = New LinearGradientBrush(rect2, ProfessionalColors.ToolStripPanelGradientBegin, ProfessionalColors.ToolStripPanelGradientEnd, LinearGradientMode.Vertical)

            g1.FillRectangle(gr1, rect1)
            g1.Dispose()
            gr1.Dispose()

            g3.FillRectangle(gr3, rect2)
            Using sepPen As New Pen(ProfessionalColors.SeparatorDark)
                g3.DrawLine(sepPen, 0, 0, rect2.Width, 0)
            End Using
            g3.Dispose()
            gr3.Dispose()

            Dim oldT As Image = pnlButtons.BackgroundImage
            pnlButtons.BackgroundImage = bmpT
            If oldT IsNot Nothing Then oldT.Dispose()
            pnlButtons.BackgroundImageLayout = ImageLayout.Stretch

            Dim oldP As Image = Me.BackgroundImage
            Me.BackgroundImage = bmpP
            If oldP IsNot Nothing Then oldP.Dispose()
            Me.BackgroundImageLayout = ImageLayout.Stretch
            messageText.BackColor = Color.Transparent
            pnlForm.BackColor = Color.Transparent

            Return
        End If

        pnlButtons.BackColor = SystemColors.ControlLight
        pnlForm.BackColor = SystemColors.Control
        messageText.BackColor = SystemColors.Control
    End Sub

    Private Sub PlaySound()
        Dim sound As System.Media.SystemSound = Nothing

        ' Error and Warning both play Hand. Application, None and any unlisted value play Beep.
        Select Case m_Icon
            Case InfoIcon.Error
                sound = Media.SystemSounds.Hand
            Case InfoIcon.Exclamation
                sound = Media.SystemSounds.Exclamation
            Case InfoIcon.Information
                sound = Media.SystemSounds.Asterisk
            Case InfoIcon.Question
                sound = Media.SystemSounds.Question
            Case InfoIcon.Warning
                sound = Media.SystemSounds.Hand
            Case InfoIcon.Application
                sound = Media.SystemSounds.Beep
            Case InfoIcon.Asterisk
                sound = Media.SystemSounds.Asterisk
            Case Else
                sound = Media.SystemSounds.Beep
        End Select

        If sound IsNot Nothing Then sound.Play()
    End Sub

    ''' <summary>
    ''' When Nothing, Show centers the dialog on the screen instead of on this form.
    ''' </summary>
    Private m_Parent As Form = Nothing
    Private m_MeasureGraphics As Graphics = Nothing
    Private m_Buttons As Buttons = Buttons.OK
    Private m_ButtonsLayout As ButtonsLayout = ButtonsLayout.GroupMiddle
    Private m_DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1
    Private m_ButtonAbort As Button = Nothing
    Private m_ButtonOk As Button = Nothing
    Private m_ButtonYes As Button = Nothing
    Private m_ButtonRetry As Button = Nothing
    Private m_ButtonNo As Button = Nothing
    Private m_ButtonCancel As Button = Nothing
    Private m_ButtonIgnore As Button = Nothing
    Private m_ButtonUser1 As Button = Nothing
    Private m_ButtonUser2 As Button = Nothing
    Private m_ButtonHelp As Button = Nothing
    Private m_ButtonUser1Cap As String = "User1"
    Private m_ButtonUser2Cap As String = "User2"
    Private m_checkBox As UserCheckBox = UserCheckBox.Hidden
    Private m_CheckBox_label As String = My.Resources.LabelDoNotShow
    Private m_Icon As InfoIcon = InfoIcon.None
    ''' <summary>
    ''' Written only by the click and FormClosed handlers, and returned by Show.
    ''' </summary>
    Private m_Result As MessageBoxResult = MessageBoxResult.None
    Private m_Render As RenderMode = RenderMode.Standard

End Class
