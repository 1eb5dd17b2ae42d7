' Shows a modal input dialog and returns the text the user entered, or an empty string when the
' user cancels. Show fills in the prompt, title and watermark and fixes the buttons to OK/Cancel
' with a question icon. It then builds and sizes the buttons, measures the prompt, sets the icon,
' computes the form size, and only then calls ShowDialog. When OK is clicked, the text is checked
' against an optional regular expression; if the check fails, a gMsgBox is shown and the dialog
' stays open. The background is painted in the constructor and again when system colors change,
' and the form fades in from zero opacity on a timer.
Option Explicit On
Option Infer Off

Imports System.Text.RegularExpressions

Friend Class frmUser_Input

  ''' <summary>
  ''' Width given to the first tlpMain column when an icon is shown; SetLayout also adds it to the
  ''' message area width.
  ''' </summary>
  Private Const ICON_PANEL_WIDTH As Integer = 50
  ''' <summary>
  ''' Shared spacing: extra label width, the gap between buttons, and the icon's left and top
  ''' offset.
  ''' </summary>
  Private Const BORDER_PADDING As Integer = 10

  Private m_Parent As Form = Nothing
  ''' <summary>
  ''' Created once in the constructor and reused by SetText, SetButtonsSize and SetLayout for every
  ''' MeasureString call.
  ''' </summary>
  Private m_MeasureGraphics As Graphics = Nothing

  Private m_Render As RenderMode = RenderMode.Standard

  Private m_Buttons As Buttons = Buttons.OK
  Private m_ButtonsLayout As ButtonsLayout = ButtonsLayout.GroupMiddle

  Private m_DefaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1

  ''' <summary>
  ''' Each field is filled through AddButton's ByRef parameter only when m_Buttons includes that
  ''' button. The Enter and Escape handling relies on m_ButtonOk and m_ButtonCancel, which exist
  ''' because Show always selects OKCancel.
  ''' </summary>
  Private m_ButtonAbort As Button
  Private m_ButtonOk As Button
  Private m_ButtonYes As Button
  Private m_ButtonRetry As Button
  Private m_ButtonNo As Button
  Private m_ButtonCancel As Button
  Private m_ButtonIgnore As Button
  Private m_ButtonUser1 As Button
  Private m_ButtonUser2 As Button
  Private m_ButtonHelp As Button

  ''' <summary>
  ''' Show clears both captions, because its button set never includes a user button.
  ''' </summary>
  Private m_ButtonUser1Cap As String = "User1"
  Private m_ButtonUser2Cap As String = "User2"

  Private m_Icon As InfoIcon = InfoIcon.None

  Private m_Validation_expr As String = String.Empty
  Private m_InvalidMsg As String = String.Empty

  ''' <summary>
  ''' Set to the text box contents on a valid OK, or emptied by any other button. Show returns it
  ''' after ShowDialog ends.
  ''' </summary>
  Private m_Result As String = String.Empty

  Public Sub New(ByRef Parent As Form)
    Me.New(Parent, RenderMode.Standard)
  End Sub

  ''' <summary>
  ''' RenderDialog runs here with the designer size of the form, before SetLayout resizes it. The
  ''' gradient bitmaps are stretched to fit the final size.
  ''' </summary>
  Public Sub New(ByRef Parent As Form, ByVal Render As RenderMode)
    InitializeComponent()

    m_Parent = Parent

    m_MeasureGraphics = Me.CreateGraphics()

    Me.Prompt_Label.Font = System.Drawing.SystemFonts.MessageBoxFont
    Me.Font = SystemFonts.MessageBoxFont

    m_Render = Render
    RenderDialog()
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' The order of calls matters. SetLayout adds up the button widths from SetButtons, the label
  ''' size from SetText and the icon column from SetIcon. SetButtonsLayout, called at the end of
  ''' SetLayout, needs the final ClientSize.
  ''' </summary>
  Public Function [Show](ByVal Prompt As String, ByVal Title As String, ByVal DefaultResponse As String,
                         ByVal ValidationExpr As String, ByVal InvalidInputMessage As String) As String

    ' Tabs become four spaces before SetText measures the label, so the measured size matches the
    ' text as displayed.
    Prompt_Label.Text = Prompt.Replace(ControlChars.Tab, Space(4))
    Me.Text = Title

    ' DefaultResponse only sets the watermark; Show returns Input_TextBox.Text, not this value.
    Input_TextBox.Watermark = DefaultResponse

    m_Buttons = Buttons.OKCancel

    m_ButtonUser1Cap = String.Empty
    m_ButtonUser2Cap = String.Empty

    m_Icon = InfoIcon.Question

    m_DefaultButton = MessageBoxDefaultButton.Button1
    m_ButtonsLayout = ButtonsLayout.GroupRight

    m_Validation_expr = ValidationExpr
    m_InvalidMsg = InvalidInputMessage

    SetButtons()
    SetText()
    SetIcon()

    SetLayout()
    SetButtonFocus()

    If (m_Parent Is Nothing) Then
      Me.StartPosition = FormStartPosition.CenterScreen
    Else
      Me.StartPosition = FormStartPosition.Manual
      ' Centres the dialog on the parent. For example, parent Left 100 and Width 800 with a dialog
      ' Width of 300 give 100 + 400 - 150 = 350.
      Me.Location = New Point(CInt(m_Parent.Left + m_Parent.Width / 2 - Me.Width / 2),
                              CInt(m_Parent.Top + m_Parent.Height / 2 - Me.Height / 2))
    End If

    ' Starts fully transparent; ShowTimer_Tick then raises the opacity by 0.1 per tick once the
    ' form is shown.
    Me.Opacity = 0

    Me.ShowDialog()

    Return m_Result

  End Function

  Private Sub RenderDialog()
    If (m_Render = RenderMode.Professional) Then
      ' Both bitmaps take the current size of the form and panel; Stretch layout scales them if
      ' the size changes later.
      Dim bmpForm As Bitmap = New Bitmap(Width, Height)
      Dim bmpPnlButtons As Bitmap = New Bitmap(pnlButtons.Width, pnlButtons.Height)

      Dim gFrb As Graphics = Graphics.FromImage(bmpForm)
      Dim gBp As Graphics = Graphics.FromImage(bmpPnlButtons)

      Dim rtFormBounds As Rectangle = New Rectangle(0, 0, bmpForm.Width, bmpForm.Height)
      Dim rtPnlButtonsBounds As Rectangle = New Rectangle(0, 0, bmpPnlButtons.Width, bmpPnlButtons.Height)

      Dim linearGradientBrush_for_form As Drawing2D.LinearGradientBrush =
        New Drawing2D.LinearGradientBrush(rtFormBounds, Color.White, ProfessionalColors.StatusStripGradientBegin,
                                          Drawing2D.LinearGradientMode.Vertical)

      Dim linearGradientBrush_for_panel_buttons As Drawing2D.LinearGradientBrush =
        New Drawing2D.LinearGradientBrush(rtPnlButtonsBounds, ProfessionalColors.ToolStripPanelGradientBegin,
                                          ProfessionalColors.ToolStripPanelGradientEnd, Drawing2D.LinearGradientMode.Vertical)

      gFrb.FillRectangle(linearGradientBrush_for_form, rtFormBounds)
      linearGradientBrush_for_form.Dispose()
      gFrb.Dispose()

      gBp.FillRectangle(linearGradientBrush_for_panel_buttons, rtPnlButtonsBounds)
      linearGradientBrush_for_panel_buttons.Dispose()
      Using separatorPen As Pen = New Pen(ProfessionalColors.SeparatorDark)
        gBp.DrawLine(separatorPen, 0, 0, rtPnlButtonsBounds.Width, 0)
      End Using
      gBp.Dispose()

      ' The new image is assigned before the old one is disposed, so the control never holds a
      ' disposed image.
      Dim oldPnlButtonsImage As Image = pnlButtons.BackgroundImage
      pnlButtons.BackgroundImage = bmpPnlButtons
      If (oldPnlButtonsImage IsNot Nothing) Then oldPnlButtonsImage.Dispose()
      pnlButtons.BackgroundImageLayout = ImageLayout.Stretch

      Dim oldFormImage As Image = BackgroundImage
      BackgroundImage = bmpForm
      If (oldFormImage IsNot Nothing) Then oldFormImage.Dispose()
      BackgroundImageLayout = ImageLayout.Stretch

      Prompt_Label.BackColor = Color.Transparent
      pnlForm.BackColor = Color.Transparent
    Else
      pnlButtons.BackColor = SystemColors.ControlLight
      pnlForm.BackColor = SystemColors.Control
      Prompt_Label.BackColor = SystemColors.Control
    End If
  End Sub

  ''' <summary>
  ''' An empty expression accepts any input. Otherwise there must be exactly one match, and it must
  ''' equal the whole text. With "\d+", "123" passes, "12a3" fails with two matches, and "abc" fails
  ''' with none. An invalid pattern makes the Regex constructor throw.
  ''' </summary>
  Private Function Validate_user_input() As Boolean
    If (String.IsNullOrEmpty(m_Validation_expr)) Then
      Return True
    End If

    Dim expr As Regex = New Regex(m_Validation_expr)
    Dim matchs As MatchCollection = expr.Matches(Me.Input_TextBox.Text)

    If (matchs.Count = 1) Then
      Return matchs(0).Value.Equals(Me.Input_TextBox.Text)
    Else
      Return False
    End If
  End Function

  Private Sub SetText()
    ' Sizes the label to its measured text plus BORDER_PADDING; SetLayout reads this size.
    Prompt_Label.Size = m_MeasureGraphics.MeasureString(Prompt_Label.Text, Prompt_Label.Font).ToSize()
    Prompt_Label.Width += BORDER_PADDING
  End Sub

  ''' <summary>
  ''' The order of the AddButton calls sets each button's index in pnlButtons.Controls.
  ''' SetButtonFocus uses that index for Button1 to Button3, and SetButtonsLayout uses it for
  ''' left-to-right placement. With OKCancel, the order is OK and then Cancel.
  ''' </summary>
  Private Sub SetButtons()
    If (m_Buttons = Buttons.AbortRetryIgnore) Then
      AddButton(m_ButtonAbort, My.Resources.ButtonAbort, My.Resources.LabelAbort)
    End If

    If (m_Buttons = Buttons.OK) OrElse (m_Buttons = Buttons.OKCancel) OrElse (m_Buttons = Buttons.OKCancelUser1) Then
      AddButton(m_ButtonOk, My.Resources.ButtonOK, My.Resources.LabelOK)
    End If

    If (m_Buttons = Buttons.YesNo) OrElse (m_Buttons = Buttons.YesNoCancel) OrElse (m_Buttons = Buttons.YesNoUser1) Then
      AddButton(m_ButtonYes, My.Resources.ButtonYes, My.Resources.LabelYes)
    End If

    If (m_Buttons = Buttons.AbortRetryIgnore) OrElse (m_Buttons = Buttons.RetryCancel) Then
      AddButton(m_ButtonRetry, My.Resources.ButtonRetry, My.Resources.LabelRetry)
    End If

    If (m_Buttons = Buttons.YesNo) OrElse (m_Buttons = Buttons.YesNoCancel) OrElse (m_Buttons = Buttons.YesNoUser1) Then
      AddButton(m_ButtonNo, My.Resources.ButtonNo, My.Resources.LabelNo)
    End If

    If (m_Buttons = Buttons.OKCancel) OrElse (m_Buttons = Buttons.OKCancelUser1) OrElse
       (m_Buttons = Buttons.RetryCancel) OrElse (m_Buttons = Buttons.YesNoCancel) Then
      AddButton(m_ButtonCancel, My.Resources.ButtonCancel, My.Resources.LabelCancel)
    End If

    If (m_Buttons = Buttons.AbortRetryIgnore) Then
      AddButton(m_ButtonIgnore, My.Resources.ButtonIgnore, My.Resources.LabelIgnore)
    End If

    If (m_Buttons = Buttons.OKCancelUser1) OrElse (m_Buttons = Buttons.User1User2) OrElse
       (m_Buttons = Buttons.YesNoUser1) OrElse (m_Buttons = Buttons.User1) Then
      AddButton(m_ButtonUser1, My.Resources.ButtonUser1, m_ButtonUser1Cap)
    End If

    If (m_Buttons = Buttons.User1User2) Then
      AddButton(m_ButtonUser2, My.Resources.ButtonUser2, m_ButtonUser2Cap)
    End If

    SetButtonsSize()
  End Sub

  ''' <summary>
  ''' Gives every button the same size: the widest measured caption plus 40, with the panel height
  ''' minus 3 and a top of 2. SetButtonsLayout depends on the equal widths.
  ''' </summary>
  Private Sub SetButtonsSize()
    Dim MaxButton As Integer = 0

    For Each c As Control In pnlButtons.Controls
      Dim LableSize As SizeF = m_MeasureGraphics.MeasureString(c.Text, c.Font)
      MaxButton = Math.Max(Convert.ToInt32(LableSize.Width + 40), MaxButton)
    Next

    For Each c As Control In pnlButtons.Controls
      c.Size = New Size(MaxButton, pnlButtons.Height - 3)
      c.Top = 2
    Next
  End Sub

  ''' <summary>
  ''' ByRef lets the caller's field receive the new button. Name is set to a resource string, and
  ''' Handle_button_Click compares against it to recognise OK.
  ''' </summary>
  Private Sub AddButton(ByRef The_Button As Button, ByVal Name As String, ByVal Caption As String)
    The_Button = New Button()

    With The_Button
      .FlatStyle = FlatStyle.Popup
      .UseVisualStyleBackColor = True
      .Font = SystemFonts.MessageBoxFont
      .Name = Name
      .Text = Caption
      .BackColor = Color.Transparent
    End With

    AddHandler The_Button.Click, AddressOf Handle_button_Click
    pnlButtons.Controls.Add(The_Button)
  End Sub

  ''' <summary>
  ''' Selects the button at the index given by the default-button setting, if that many buttons
  ''' exist. InputBox_Shown later moves focus to the text box.
  ''' </summary>
  Private Sub SetButtonFocus()
    If (m_DefaultButton = MessageBoxDefaultButton.Button1) AndAlso (pnlButtons.Controls.Count > 0) Then
      pnlButtons.Controls(0).Select()
    End If

    If (m_DefaultButton = MessageBoxDefaultButton.Button2) AndAlso (pnlButtons.Controls.Count > 1) Then
      pnlButtons.Controls(1).Select()
    End If

    If (m_DefaultButton = MessageBoxDefaultButton.Button3) AndAlso (pnlButtons.Controls.Count > 2) Then
      pnlButtons.Controls(2).Select()
    End If
  End Sub

  Private Sub SetIcon()
    If (m_Icon = InfoIcon.None) Then
      pcbIcon.Visible = False
      pcbIcon.Image = Nothing
      ' A width of 0 collapses the icon column.
      tlpMain.ColumnStyles(0).Width = 0
    Else
      pcbIcon.Visible = True
      tlpMain.ColumnStyles(0).Width = ICON_PANEL_WIDTH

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
        Case Else
          ' do nothing.
      End Select
    End If

    Me.ShowIcon = False
  End Sub

  ''' <summary>
  ''' The client size is first set to the working area minus 40, then recomputed. Width is the
  ''' largest of the button area, the message area and the caption width plus 50, capped at the
  ''' working area minus 40. Example: two 80-pixel buttons give (2+4)*10+160 = 220; an icon and a
  ''' 300-pixel label give 50+320 = 370; a 100-pixel caption gives 150; the result is 370.
  ''' </summary>
  Private Sub SetLayout()
    Me.ClientSize = New System.Drawing.Size(Screen.PrimaryScreen.WorkingArea.Width - 40,
                                            Screen.PrimaryScreen.WorkingArea.Height - 40)

    ' --------------------------------------------------------------------------------
    '  Calc width and set ideal message box width, given client width EXCLUDING border
    ' --------------------------------------------------------------------------------
    Dim minWidth As Integer = 200
    Dim idealClientWidth As Integer = 0

    ' maxWidth is the width of the caption text
    Dim size As SizeF = m_MeasureGraphics.MeasureString(Me.Text, SystemFonts.CaptionFont)
    Dim maxWidth As Integer = Convert.ToInt32(size.Width) + 30
    maxWidth += 20

    Dim msgAreaWidth As Integer = 0 'message area width
    Dim buttonAreaWidth As Integer = (pnlButtons.Controls.Count + 4) * BORDER_PADDING

    For Each control As Control In pnlButtons.Controls
      buttonAreaWidth += control.Width
    Next

    If (m_Icon <> InfoIcon.None) Then
      msgAreaWidth += ICON_PANEL_WIDTH
    End If

    msgAreaWidth += (Prompt_Label.Width + 20)

    ' width is... the largest of...
    '  width of text
    '  width necessary for buttons
    idealClientWidth = Math.Max(Math.Max(buttonAreaWidth, msgAreaWidth), maxWidth)

    ' --------------------------------------------------------------------------------
    '  Calc height and set ideal message box height, given client height EXCLUDING border/title
    ' --------------------------------------------------------------------------------

    ' Min height is large enough to fit the buttons
    Dim msgAreaHeight As Integer = 0 ' message area height
    If (m_Icon <> InfoIcon.None) Then
      msgAreaHeight = pcbIcon.Height
    End If

    Dim msgHeight As Integer = Prompt_Label.Height
    ' Height is the taller of the icon and the label, plus 20, plus pnlBas.
    Dim idealClientHeight As Integer = Math.Max(msgAreaHeight, msgHeight) + 20 + pnlBas.Height

    ' If width is fairly large, add another row
    If (msgAreaWidth > Screen.PrimaryScreen.WorkingArea.Width - 100) Then
      ' A message area close to the screen width gets 20 extra pixels of height.
      idealClientHeight += 20
    End If

    Me.ClientSize = New System.Drawing.Size(Math.Min(Screen.PrimaryScreen.WorkingArea.Width - 40,
                                                     idealClientWidth), idealClientHeight)

    pcbIcon.Left = BORDER_PADDING
    pcbIcon.Top = BORDER_PADDING

    SetButtonsLayout()
  End Sub

  ''' <summary>
  ''' Places each button at leftPad + idx*(separation + width), using the width of button 0 for all
  ''' buttons. For GroupRight, which Show always uses, a ClientSize width of 370 with two 80-pixel
  ''' buttons gives leftPad 370 - 2*90 = 190. That puts the buttons at 190 and 280, leaving 10
  ''' pixels on the right.
  ''' </summary>
  Private Sub SetButtonsLayout()
    Dim buttonsCount As Integer = pnlButtons.Controls.Count
    Dim idx As Integer = 0
    Dim leftPad As Integer = 0
    Dim btnSeparation As Integer = 0

    Select Case m_ButtonsLayout
      Case ButtonsLayout.GroupLeft
        leftPad = BORDER_PADDING
        btnSeparation = BORDER_PADDING
      Case ButtonsLayout.GroupMiddle
        btnSeparation = BORDER_PADDING

        If (buttonsCount = 1) Then
          leftPad += Convert.ToInt32((CDbl(Me.Width) - CDbl(buttonsCount * pnlButtons.Controls.Item(0).Width)) / CDbl(buttonsCount + 1))
        Else
          leftPad = Convert.ToInt32((Me.Width - buttonsCount * (pnlButtons.Controls.Item(0).Width + BORDER_PADDING)) / 2)
        End If
      Case ButtonsLayout.GroupRight
        btnSeparation = BORDER_PADDING
        leftPad = (Me.ClientSize.Width - (buttonsCount * (pnlButtons.Controls.Item(0).Width + BORDER_PADDING)))
      Case ButtonsLayout.Separate
        ' Separate spreads the buttons evenly, with equal gaps on both ends; for example, (370 -
        ' 160) / 3 = 70.
        btnSeparation = Convert.ToInt32(CDbl(Me.ClientSize.Width - buttonsCount * pnlButtons.Controls.Item(0).Width) / CDbl(buttonsCount + 1))
        leftPad = btnSeparation
    End Select

    For Each c As Control In pnlButtons.Controls
      c.Left = leftPad + (btnSeparation * idx) + (c.Width * idx)
      idx += 1
    Next
  End Sub

  ' handle OK, Cancel
  Private Sub Handle_button_Click(sender As Object, e As EventArgs)
    ' OK is recognised by the Name set in AddButton; every other button cancels.
    If ((TryCast(sender, Button)).Name = My.Resources.ButtonOK) Then
      If (Me.Validate_user_input()) Then
        m_Result = Me.Input_TextBox.Text
        Me.DialogResult = DialogResult.OK
      Else
        ' DialogResult is left unset here, so the dialog stays open for correction after the
        ' warning. The resource message is used when no invalid-input message was given.
        Dim gMB As gMsgBox = New gMsgBox(m_Parent, m_Render)
        Dim dNA As Boolean = False
        gMB.Show(CStr(IIf(String.IsNullOrEmpty(m_InvalidMsg), My.Resources.Invalid_Input, m_InvalidMsg)), Me.Text, Buttons.OK,
                 String.Empty, String.Empty, InfoIcon.Exclamation,
                 MessageBoxDefaultButton.Button1, ButtonsLayout.GroupRight, UserCheckBox.Hidden,
                 String.Empty, False, dNA)

      End If
    Else
      m_Result = String.Empty
      Me.DialogResult = DialogResult.Cancel
    End If
  End Sub

  ''' <summary>
  ''' Starts the fade-in and puts the focus in the text box for typing.
  ''' </summary>
  Private Sub InputBox_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
    Me.ShowTimer.Enabled = True
    Me.Input_TextBox.Focus()
  End Sub

  Private Sub ShowTimer_Tick(sender As Object, e As EventArgs) Handles ShowTimer.Tick
    ' About ten ticks take the form from 0 to fully opaque, then the timer stops itself.
    Me.Opacity += 0.1

    If (Me.Opacity >= 1) Then
      Me.ShowTimer.Enabled = False
    End If
  End Sub

  ''' <summary>
  ''' Repaints the gradient or system-color backgrounds to match the new system colors.
  ''' </summary>
  Private Sub InputBoxSystemColorsChanged(sender As Object, e As EventArgs) Handles Me.SystemColorsChanged
    RenderDialog()
  End Sub

  ''' <summary>
  ''' Enter and Escape trigger the OK and Cancel buttons, so validation and the result follow the
  ''' same path as a mouse click.
  ''' </summary>
  Private Sub Input_TextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles Input_TextBox.KeyDown
    If (e.KeyCode = Keys.Enter) Then
      m_ButtonOk.PerformClick()
      e.Handled = True
    ElseIf (e.KeyCode = Keys.Escape) Then
      m_ButtonCancel.PerformClick()
      e.Handled = True
    End If
  End Sub

End Class
