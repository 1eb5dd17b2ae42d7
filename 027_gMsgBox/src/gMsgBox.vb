' A custom modal message box form: Show copies its arguments into fields, builds and measures the
' controls, sizes and centres the form, then blocks in ShowDialog and returns the result a button
' click left in m_Result. The setup calls run in a fixed order because each feeds the next:
' SetButtons creates and sizes the buttons, and SetText sizes messageText, before SetLayout sums
' those widths and heights; SetButtonsLayout then places the buttons against the final form width.
' A click maps the button's Name to a MessageBoxResult, and closing without a click turns None
' into Cancel. The form opens fully transparent and a timer fades it in after Shown, while
' RenderDialog paints gradient backgrounds in Professional mode at construction and again when
' system colours change.
Imports System.Media
Imports System.Drawing.Drawing2D


Friend Class gMsgBox

    ''' <summary>
    ''' Width of the icon column in tlpMain; it is also added to the content row width in SetLayout,
    ''' but only when an icon is shown.
    ''' </summary>
    Private Const ICON_PANEL_WIDTH As Integer = 50
    ''' <summary>
    ''' Shared margin: extra width for the measured message text, the icon offset from the top left,
    ''' the gap between buttons and part of the footer width.
    ''' </summary>
    Private Const BORDER_PADDING As Integer = 10

#Region "Declarations"
    ''' <summary>
    ''' Parameter list mirrors Show one for one, including the ByRef OutputCheckState.
    ''' </summary>
    Private Delegate Function dShow(ByVal Message As String, ByVal Caption As String, ByVal ShowButtons As Buttons, ByVal User1Caption As String, ByVal User2Caption As String, ByVal Icon As InfoIcon, ByVal DefaultButton As MessageBoxDefaultButton, ByVal Layout As ButtonsLayout, ByVal CheckBox As UserCheckBox, ByVal CheckBoxCaption As String, ByVal InitialCheckState As Boolean, ByRef OutputCheckState As Boolean) As MessageBoxResult
    Private m_Parent As Form = Nothing
    ''' <summary>
    ''' Graphics of the form itself, created once in the constructor and used only for MeasureString
    ''' in SetText, SetButtonsSize and SetLayout.
    ''' </summary>
    Private m_MeasureGraphics As Graphics = Nothing
    Private m_Buttons As Buttons = Buttons.OK
    Private m_ButtonsLayout As ButtonsLayout = ButtonsLayout.GroupMiddle
    Private m_DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1

#Region "Buttons declartions"
    ''' <summary>
    ''' Each field is filled through AddButton's ByRef parameter, and only for the buttons that
    ''' m_Buttons calls for; the rest stay Nothing.
    ''' </summary>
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
#End Region

    ''' <summary>
    ''' Treated as bit flags: the Show bit controls visibility and the RightAligned bit moves text
    ''' and box to the right.
    ''' </summary>
    Private m_checkBox As UserCheckBox = UserCheckBox.Hidden
    Private m_CheckBox_label As String = My.Resources.LabelDoNotShow

    Private m_Icon As InfoIcon = InfoIcon.None
    ''' <summary>
    ''' Stays None until a button click sets it; FormClosed turns a remaining None into Cancel,
    ''' which Show then returns.
    ''' </summary>
    Private m_Result As MessageBoxResult = MessageBoxResult.None
    Private m_Render As RenderMode = RenderMode.Standard
#End Region

#Region "Constructors"
    Public Sub New(ByRef Parent As Form)
        Me.New(Parent, RenderMode.Standard)
    End Sub

    ''' <summary>
    ''' Parent is only stored; Show uses it to centre the dialog over it.
    ''' </summary>
    Public Sub New(ByRef Parent As Form, ByVal Render As RenderMode)

        InitializeComponent()
        Me.m_Parent = Parent
        Me.m_MeasureGraphics = CreateGraphics()

        messageText.Font = SystemFonts.MessageBoxFont
        Font = SystemFonts.MessageBoxFont

        m_Render = Render
        ' Runs while the form still has its designer size; the bitmaps are drawn at that size and
        ' stretched to whatever size SetLayout later gives the form.
        Me.RenderDialog()
        Application.DoEvents()
    End Sub
#End Region

#Region "Main function"
    Public Function Show(ByVal Message As String, ByVal Caption As String, _
                         ByVal ShowButtons As Buttons, _
                         ByVal User1Caption As String, _
                         ByVal User2Caption As String, _
                         ByVal Icon As InfoIcon, _
                         ByVal DefaultButton As MessageBoxDefaultButton, _
                         ByVal Layout As ButtonsLayout, _
                         ByVal CheckBox As UserCheckBox, _
                         ByVal CheckBoxCaption As String, _
                         ByVal InitialCheckState As Boolean, _
                         ByRef OutputCheckState As Boolean) As MessageBoxResult

        ' Tabs become four spaces before measuring, so SetText sizes the label for the text
        ' actually shown, e.g. "a" & Tab & "b" is measured as "a    b".
        messageText.Text = Message.Replace(ControlChars.Tab, Space(4))
        Me.Text = Caption
        Me.m_Buttons = ShowButtons
        Me.m_ButtonUser1Cap = User1Caption
        Me.m_ButtonUser2Cap = User2Caption
        Me.m_Icon = Icon
        Me.m_DefaultButton = DefaultButton
        Me.m_ButtonsLayout = Layout
        Me.m_checkBox = CheckBox
        Me.m_CheckBox_label = CheckBoxCaption

        ' Order matters: the buttons and messageText must be sized before SetLayout reads their
        ' widths, and SetLayout must finish before the focus and the centring below use the final
        ' size.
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
            ' Centres the dialog on the parent's bounds, e.g. parent Left 100 and Width 800 with a
            ' dialog Width of 300 gives Left 100 + 400 - 150 = 350.
            Me.Location = New Point(CInt(m_Parent.Left + m_Parent.Width / 2 - Me.Width / 2), CInt(m_Parent.Top + m_Parent.Height / 2 - Me.Height / 2))
        End If

        ' The dialog opens invisible; gMsgBox_Shown starts ShowTimer, which adds 0.1 per tick, so
        ' it reaches full opacity after about ten ticks.
        Opacity = 0

        ShowDialog()
        ' Read after ShowDialog returns, so the ByRef output reflects any toggling the user did
        ' while the dialog was open.
        OutputCheckState = chbDoNotShow.Checked

        Return m_Result

    End Function

#End Region

#Region "Layout subs"

    Private Sub SetText()
        ' SizeF.ToSize truncates the fractional size, and the BORDER_PADDING added to the width
        ' keeps the label from clipping its last characters.
        messageText.Size = m_MeasureGraphics.MeasureString(messageText.Text, messageText.Font).ToSize()
        messageText.Width += BORDER_PADDING
    End Sub

    Private Sub SetButtons()
        ' Buttons are added in a fixed order (Abort, OK, Yes, Retry, No, Cancel, Ignore, User1,
        ' User2), and this order sets both their left-to-right placement and the index that
        ' SetButtonFocus selects, e.g. YesNoCancel gives Yes, No, Cancel.
        If m_Buttons = Buttons.AbortRetryIgnore Then
            AddButton(m_ButtonAbort, My.Resources.ButtonAbort, My.Resources.LabelAbort)
        End If

        If m_Buttons = Buttons.OK OrElse m_Buttons = Buttons.OKCancel OrElse m_Buttons = Buttons.OKCancelUser1 Then
            AddButton(m_ButtonOk, My.Resources.ButtonOK, My.Resources.LabelOK)
        End If

        If m_Buttons = Buttons.YesNo OrElse m_Buttons = Buttons.YesNoCancel OrElse m_Buttons = Buttons.YesNoUser1 Then
            AddButton(m_ButtonYes, My.Resources.ButtonYes, My.Resources.LabelYes)
        End If

        If m_Buttons = Buttons.AbortRetryIgnore OrElse m_Buttons = Buttons.RetryCancel Then
            AddButton(m_ButtonRetry, My.Resources.ButtonRetry, My.Resources.LabelRetry)
        End If

        If m_Buttons = Buttons.YesNo OrElse m_Buttons = Buttons.YesNoCancel OrElse m_Buttons = Buttons.YesNoUser1 Then
            AddButton(m_ButtonNo, My.Resources.ButtonNo, My.Resources.LabelNo)
        End If

        If m_Buttons = Buttons.OKCancel OrElse m_Buttons = Buttons.OKCancelUser1 OrElse m_Buttons = Buttons.RetryCancel OrElse m_Buttons = Buttons.YesNoCancel Then
            AddButton(m_ButtonCancel, My.Resources.ButtonCancel, My.Resources.LabelCancel)
        End If

        If m_Buttons = Buttons.AbortRetryIgnore Then
            AddButton(m_ButtonIgnore, My.Resources.ButtonIgnore, My.Resources.LabelIgnore)
        End If

        If m_Buttons = Buttons.OKCancelUser1 OrElse m_Buttons = Buttons.User1User2 OrElse m_Buttons = Buttons.YesNoUser1 OrElse m_Buttons = Buttons.User1 Then
            AddButton(m_ButtonUser1, My.Resources.ButtonUser1, Me.m_ButtonUser1Cap)
        End If

        If m_Buttons = Buttons.User1User2 Then
            AddButton(m_ButtonUser2, My.Resources.ButtonUser2, Me.m_ButtonUser2Cap)
        End If

        SetButtonsSize()
    End Sub

    ''' <summary>
    ''' Gives every button the same width, the widest caption plus 40, so SetButtonsLayout can treat
    ''' Controls(0).Width as the width of all of them.
    ''' </summary>
    Private Sub SetButtonsSize()
        Dim max_size As Integer = 0

        For Each B As Control In pnlButtons.Controls
            Dim btnsize As SizeF = Me.m_MeasureGraphics.MeasureString(B.Text, B.Font)
            ' E.g. captions measuring 31.2 and 52.4 give widths 71 and 92, so every button becomes
            ' 92 wide.
            max_size = Math.Max(Convert.ToInt32(btnsize.Width + 40), _
                                max_size)
        Next

        For Each B As Control In pnlButtons.Controls
            ' Height is the panel height less 3 with Top at 2, leaving a one-pixel margin above
            ' and below.
            B.Size = New Size(max_size, pnlButtons.Height - 3)
            B.Top = 2
        Next
    End Sub

    ''' <summary>
    ''' Name is set to a resource key that Handle_button_Click matches to pick the result, while
    ''' Text carries the caption shown to the user; ByRef stores the new button in the caller's
    ''' field.
    ''' </summary>
    Private Sub AddButton(ByRef The_Button As Button, ByVal Name As String, ByVal Caption As String)
        The_Button = New Button
        With The_Button
            .FlatStyle = FlatStyle.Popup
            .UseVisualStyleBackColor = True
            .Font = System.Drawing.SystemFonts.MessageBoxFont
            .Name = Name
            .Text = Caption
            .BackColor = Color.Transparent
        End With

        AddHandler The_Button.Click, AddressOf Me.Handle_button_Click
        pnlButtons.Controls.Add(The_Button)
    End Sub

    ''' <summary>
    ''' The index follows the order in which buttons were added; if the default index is beyond the
    ''' button count, no button is selected.
    ''' </summary>
    Private Sub SetButtonFocus()
        If m_DefaultButton = MessageBoxDefaultButton.Button1 AndAlso pnlButtons.Controls.Count > 0 Then
            pnlButtons.Controls(0).Select()
        End If

        If m_DefaultButton = MessageBoxDefaultButton.Button2 AndAlso pnlButtons.Controls.Count > 1 Then
            pnlButtons.Controls(1).Select()
        End If

        If m_DefaultButton = MessageBoxDefaultButton.Button3 AndAlso pnlButtons.Controls.Count > 2 Then
            pnlButtons.Controls(2).Select()
        End If
    End Sub

    Private Sub SetCheckBox(ByVal CheckState As Boolean)
        chbDoNotShow.Text = Me.m_CheckBox_label
        ' Bitwise And on the flags, so any value carrying the Show bit makes the check box
        ' visible.
        chbDoNotShow.Visible = (m_checkBox And UserCheckBox.Show) <> 0I
        chbDoNotShow.TextAlign = CType(IIf((m_checkBox And UserCheckBox.RightAligned) <> 0I, _
                                           ContentAlignment.BottomRight, _
                                           ContentAlignment.BottomLeft), ContentAlignment)
        chbDoNotShow.CheckAlign = CType(IIf((Me.m_checkBox And UserCheckBox.RightAligned) <> 0I, _
                                            ContentAlignment.MiddleRight, _
                                            ContentAlignment.MiddleLeft), ContentAlignment)
        chbDoNotShow.Checked = CheckState
    End Sub

    Private Sub SetIcon()
        ' Without an icon the first table column collapses to zero width, so the message takes its
        ' place.
        If m_Icon = InfoIcon.None Then
            pcbIcon.Visible = False
            pcbIcon.Image = Nothing
            tlpMain.ColumnStyles(0).Width = 0
        Else
            pcbIcon.Visible = True
            tlpMain.ColumnStyles(0).Width = ICON_PANEL_WIDTH


            Select Case m_Icon
                Case InfoIcon.Error : pcbIcon.Image = SystemIcons.Error.ToBitmap
                Case InfoIcon.Exclamation : pcbIcon.Image = SystemIcons.Exclamation.ToBitmap
                Case InfoIcon.Information : pcbIcon.Image = SystemIcons.Information.ToBitmap
                Case InfoIcon.Question : pcbIcon.Image = SystemIcons.Question.ToBitmap
                Case InfoIcon.Warning : pcbIcon.Image = SystemIcons.Warning.ToBitmap
                Case InfoIcon.Application : pcbIcon.Image = SystemIcons.Application.ToBitmap
                Case InfoIcon.Asterisk : pcbIcon.Image = SystemIcons.Asterisk.ToBitmap
            End Select
        End If

        ' The title bar icon is hidden whether or not the dialog shows an icon.
        ShowIcon = False
    End Sub

    Private Sub SetLayout()
        ClientSize = New Size(Screen.PrimaryScreen.WorkingArea.Width - 40, Screen.PrimaryScreen.WorkingArea.Height - 40)

        ' Setting form size
        Dim _IDEAL_FORM_HEIGHT As Integer = 200
        Dim _IDEAL_FORM_WIDTH As Integer = 0

        ' Measures the form caption (Text was set to Caption in Show) in the caption font, plus 50
        ' in all, so the title is not cut off.
        Dim MsgTextWidth As Integer = Convert.ToInt32(Me.m_MeasureGraphics.MeasureString(Text, SystemFonts.CaptionFont).Width) + 30
        MsgTextWidth += 20 ' + padding

        ' Adds the check box text width plus 40 only when the Show flag is set; otherwise this
        ' width is 0 and cannot widen the form.
        Dim ChkBoxWidth As Integer = CInt(IIf((Me.m_checkBox And UserCheckBox.Show) <> 0I, CInt(Me.m_MeasureGraphics.MeasureString(Me.chbDoNotShow.Text, Me.chbDoNotShow.Font).Width) + 40, 0))
        Dim BtnsRowWidth As Integer = 0
        ' Footer width is one BORDER_PADDING per button plus four more, plus the button widths,
        ' e.g. 3 buttons 92 wide give 70 + 276 = 346.
        Dim FooterWidth As Integer = (pnlButtons.Controls.Count + 4) * BORDER_PADDING

        For Each B As Control In pnlButtons.Controls
            FooterWidth += B.Width
        Next

        ' Icon width
        If m_Icon <> InfoIcon.None Then
            BtnsRowWidth += ICON_PANEL_WIDTH
        End If

        ' The message row counts the label width plus 20, on top of the icon column when an icon
        ' is shown.
        BtnsRowWidth += messageText.Width + 20

        ' The form is as wide as the widest of footer, message row, caption and check box, before
        ' being capped below.
        _IDEAL_FORM_WIDTH = Math.Max(Math.Max(Math.Max(FooterWidth, BtnsRowWidth), MsgTextWidth), ChkBoxWidth)


        If (m_checkBox And UserCheckBox.Show) = 0 Then
            Me.chbDoNotShow.Visible = False
            ' When the check box is hidden, the bottom panel shrinks by its height so the footer
            ' leaves no empty room for it.
            Me.pnlBas.Height -= Me.chbDoNotShow.Height
        End If

        Dim IconHeight As Integer = 0
        If m_Icon <> InfoIcon.None Then IconHeight = pcbIcon.Height

        Dim msgBodyHeight As Integer = messageText.Height
        ' Body height is the taller of icon and text, plus 20, plus the bottom panel; a message
        ' row wider than the working area less 100 adds another 20.
        _IDEAL_FORM_HEIGHT = Math.Max(IconHeight, msgBodyHeight) + 20 + Me.pnlBas.Height
        If BtnsRowWidth > Screen.PrimaryScreen.WorkingArea.Width - 100 Then _IDEAL_FORM_HEIGHT += 20

        ' Width is capped at the working area width less 40, so a long message cannot push the
        ' dialog off the screen.
        ClientSize = New Size(Math.Min(Screen.PrimaryScreen.WorkingArea.Width - 40, _IDEAL_FORM_WIDTH), _IDEAL_FORM_HEIGHT)

        pcbIcon.Left = BORDER_PADDING
        pcbIcon.Top = BORDER_PADDING

        SetButtonsLayout()
    End Sub

    Private Sub SetButtonsLayout()

        ' Positions come from Controls(0).Width because SetButtonsSize gave every button the same
        ' width.
        Dim controlsCount As Integer = pnlButtons.Controls.Count
        Dim Count As Integer = 0
        Dim StartPos As Integer = 0
        Dim Spacing As Integer = 0

        Select Case m_ButtonsLayout
            Case ButtonsLayout.GroupLeft
                StartPos = BORDER_PADDING
                Spacing = BORDER_PADDING

            Case ButtonsLayout.GroupMiddle
                Spacing = BORDER_PADDING
                If controlsCount = 1 Then
                    ' A single button sits in the middle of the outer form width, e.g. Width 300
                    ' and button 90 give (300 - 90) / 2 = 105.
                    StartPos += Convert.ToInt32((Me.Width - controlsCount * pnlButtons.Controls(0).Width) / (controlsCount + 1))
                Else
                    ' Several buttons are centred as one group of (width + padding) slots across
                    ' the outer form width.
                    StartPos = Convert.ToInt32((Me.Width - controlsCount * (pnlButtons.Controls(0).Width + BORDER_PADDING)) / 2)
                End If

            Case ButtonsLayout.GroupRight
                Spacing = BORDER_PADDING
                ' Starts so that the last button ends BORDER_PADDING from the right edge of the
                ' client area.
                StartPos = Me.ClientSize.Width - (controlsCount * (pnlButtons.Controls(0).Width + BORDER_PADDING))

            Case ButtonsLayout.Separate
                ' Equal gaps at both edges and between buttons, e.g. client width 400 and three
                ' 80-wide buttons give (400 - 240) / 4 = 40, with lefts at 40, 160 and 280.
                Spacing = Convert.ToInt32((Me.ClientSize.Width - controlsCount * pnlButtons.Controls(0).Width) / (controlsCount + 1))
                StartPos = Spacing
        End Select

        For Each B As Control In pnlButtons.Controls
            ' Each button is placed at StartPos + index * (Spacing + Width).
            B.Left = StartPos + Spacing * Count + B.Width * Count
            Count += 1
        Next
    End Sub
#End Region


#Region "Events"
    Private Sub Handle_button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Matches on the Name set in AddButton, not on the caption, so user captions cannot change
        ' which result is chosen.
        Select Case (TryCast(sender, Button).Name)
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
        ' Setting DialogResult closes the modal dialog; its value is not used, because Show
        ' returns m_Result.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub gMsgBox_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Covers closing without pressing a button, and an unmatched button Name, both of which
        ' leave None.
        If m_Result = MessageBoxResult.None Then
            m_Result = MessageBoxResult.Cancel
        End If
    End Sub

    Private Sub gMsgBox_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ShowTimer.Enabled = True
    End Sub

    Private Sub ShowTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowTimer.Tick
        ' Stops the timer once the form is fully opaque.
        Opacity += 0.1
        If Opacity >= 1 Then
            ShowTimer.Enabled = False
        End If
    End Sub

    Private Sub gMsgBox_SystemColorsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SystemColorsChanged
        ' Repaints so Professional gradients or Standard colours follow the new system colours.
        Me.RenderDialog()
    End Sub

#Region "Render Dialog..."
    Private Sub RenderDialog()

        If Me.m_Render = RenderMode.Professional Then
            ' Full-form bitmap for the white-to-status-strip gradient; the second one covers only
            ' the button panel.
            Dim pb1 As New Bitmap(Me.Width, Me.Height)
            Dim pb2 As New Bitmap(pnlButtons.Width, pnlButtons.Height)
            Dim gr1 As Graphics = Graphics.FromImage(pb1)
            Dim gr2 As Graphics = Graphics.FromImage(pb2)
            Dim pb1bounds As New Rectangle(0, 0, pb1.Width, pb1.Height)
            Dim pb2bounds As New Rectangle(0, 0, pb2.Width, pb2.Height)
            Dim br1 As New LinearGradientBrush(pb1bounds, Color.White, ProfessionalColors.StatusStripGradientBegin, LinearGradientMode.Vertical)
            Dim br2 As New LinearGradientBrush(pb2bounds, ProfessionalColors.ToolStripPanelGradientBegin, ProfessionalColors.ToolStripPanelGradientEnd, LinearGradientMode.Vertical)

            gr1.FillRectangle(br1, pb1bounds)
            gr1.Dispose()
            br1.Dispose()
            gr2.FillRectangle(br2, pb2bounds)
            Using sepPen As New Pen(ProfessionalColors.SeparatorDark)
                ' Draws a dark separator line along the top edge of the button panel image.
                gr2.DrawLine(sepPen, 0, 0, pb2bounds.Width, 0)
            End Using
            gr2.Dispose()
            br2.Dispose()

            ' The new image is assigned before the old one is disposed, so repeated renders do not
            ' pile up bitmaps and a control never holds a disposed image.
            Dim oldImg2 As Image = Me.pnlButtons.BackgroundImage
            Me.pnlButtons.BackgroundImage = pb2
            If oldImg2 IsNot Nothing Then oldImg2.Dispose()
            Me.pnlButtons.BackgroundImageLayout = ImageLayout.Stretch
            Dim oldImg1 As Image = Me.BackgroundImage
            Me.BackgroundImage = pb1
            If oldImg1 IsNot Nothing Then oldImg1.Dispose()
            Me.BackgroundImageLayout = ImageLayout.Stretch
            ' Transparent backgrounds let the form's gradient show through the label and panel.
            Me.messageText.BackColor = Color.Transparent
            Me.pnlForm.BackColor = Color.Transparent
        Else
            Me.pnlButtons.BackColor = SystemColors.ControlLight
            Me.pnlForm.BackColor = SystemColors.Control
            Me.messageText.BackColor = SystemColors.Control
        End If

    End Sub
#End Region


#Region "Play sound"
    ''' <summary>
    ''' The sound follows the icon: Warning shares Hand with Error, Information and Asterisk share
    ''' Asterisk, and None or any other value falls back to Beep.
    ''' </summary>
    Private Sub PlaySound()

        Dim s As SystemSound = Nothing

        Select Case m_Icon
            Case InfoIcon.Error : s = SystemSounds.Hand
            Case InfoIcon.Exclamation : s = SystemSounds.Exclamation
            Case InfoIcon.Information : s = SystemSounds.Asterisk
            Case InfoIcon.Question : s = SystemSounds.Question
            Case InfoIcon.Warning : s = SystemSounds.Hand
            Case InfoIcon.Application : s = SystemSounds.Beep
            Case InfoIcon.Asterisk : s = SystemSounds.Asterisk
            Case Else : s = SystemSounds.Beep
        End Select

        If Not s Is Nothing Then s.Play()

    End Sub
#End Region

#End Region

End Class
