' Shows a user control in a borderless popup form placed against a parent control or the mouse,
' optionally animated, faded in, shadowed and resizable. The gPopup component holds the settings
' and the control; each Show, ShowDialog or ShowTooltip copies the shadow flag into a shared
' field, closes any open popup and builds a new cPopupForm. That form's constructor docks the
' control, computes the placement, flips it to fit the working area, starts timers and shows the
' window. Closing runs through DoClose, which detaches the control, restores its size and clears
' the component's reference to the form. A hosted control that implements IPopupUserControl
' receives the component and can veto closing.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms


Public Class gPopup
    Inherits System.ComponentModel.Component

#Region "Public interfaces"
    ''' <summary>
    ''' Side values are bit flags: Left and Right are the horizontal bits 1 and 2, Top and Bottom
    ''' the vertical bits 4 and 8, and each corner value is a sum, e.g. BottomRight = 8 + 2 = 10.
    ''' The popup form flips a placement by swapping one bit for its opposite.
    ''' </summary>
    Enum enumPlacement
        Left = 1
        Right = 2

        Top = 4
        Bottom = 8

        TopLeft = 5
        TopRight = 6
        BottomLeft = 9
        BottomRight = 10

        ''' <summary>
        ''' Shares no bit with the side values, so the screen-fit flipping leaves it alone; it is
        ''' only clamped to the working area.
        ''' </summary>
        AtMouse = &H100

        ' The popup's own flipping to fit the screen picks the side, starting below right.
        BestFit = BottomRight
        ' Below the parent, the popup's top centre at the parent's bottom-right corner. Its own
        ' bit, like AtMouse, so it is not flipped, only kept on screen.
        BottomRight_TopCenter = &H200
    End Enum

    ''' <summary>
    ''' Optional contract for the hosted control: AcceptPopupClosing is asked when the popup is
    ''' deactivated or closed, and returning False keeps it open; Set_popup_control_obj receives
    ''' this component from the constructors.
    ''' </summary>
    Public Interface IPopupUserControl
        Function AcceptPopupClosing() As Boolean
        Sub Set_popup_control_obj(ByRef pObj As gPopup)
    End Interface

    ''' <summary>
    ''' Shows the popup with the Win32 show-without-activating command, so the focused window keeps
    ''' focus. The shadow flag is stored before the form is built because CreateParams reads the
    ''' shared field when the window is created.
    ''' </summary>
    Sub ShowTooltip()
        cPopupForm.mShowShadow = m_ShowShadow

        Hide()
        m_PopupForm = New cPopupForm(Me, False, False)
    End Sub
    ''' <summary>
    ''' Moves the open popup down by half the new height, then applies the new size; e.g. a new
    ''' height of 120 shifts Top by 60. Does nothing when no popup is open.
    ''' </summary>
    Sub ForceResize(ByVal size As Size)
        If Not m_PopupForm Is Nothing Then
            With m_PopupForm
                .Top += size.Height / 2
                .Size = size
            End With
        End If
    End Sub

    ''' <summary>
    ''' Shows the popup and activates it, so a later loss of focus goes through OnDeactivate's close
    ''' check.
    ''' </summary>
    Sub Show()
        cPopupForm.mShowShadow = m_ShowShadow

        Hide()
        m_PopupForm = New cPopupForm(Me, False, True)
    End Sub

    ''' <summary>
    ''' Shows the popup modally; this call returns only after the popup form has closed.
    ''' </summary>
    Sub ShowDialog()
        cPopupForm.mShowShadow = m_ShowShadow

        Hide()
        m_PopupForm = New cPopupForm(Me, True)
    End Sub

    ''' <summary>
    ''' Closes only an open popup form; this component and its settings stay usable for another
    ''' Show.
    ''' </summary>
    Sub Hide()
        If Not m_PopupForm Is Nothing Then m_PopupForm.DoClose()
    End Sub

    ''' <summary>
    ''' With no popup open, closes whatever form currently contains the user control instead;
    ''' m_UserControl must be set on this path.
    ''' </summary>
    Sub Close()
        If Not m_PopupForm Is Nothing Then
            m_PopupForm.DoClose()
        Else
            Dim f As Form

            f = Me.m_UserControl.FindForm
            If Not f Is Nothing Then f.Close()
        End If
    End Sub
#End Region '/* end of public interfaces */

#Region "Inital creational methods and properties"
    Public Sub New()
        MyBase.New()

        New_common()
    End Sub

    Public Sub New(ByVal UserControl As Control)
        MyBase.New()

        New_common(UserControl)
    End Sub

    Public Sub New(ByVal UserControl As Control, ByVal Parent As Control)
        MyBase.New()

        New_common(UserControl, Parent)
    End Sub

    ''' <summary>
    ''' Only construction hands this component to an IPopupUserControl; assigning UserControl later
    ''' does not call Set_popup_control_obj.
    ''' </summary>
    Private Sub New_common(Optional ByVal UserControl As Control = Nothing, _
                    Optional ByVal Parent As Control = Nothing)
        m_Parent = Parent
        m_UserControl = UserControl

        If Not m_UserControl Is Nothing Then
            If TypeOf m_UserControl Is IPopupUserControl Then
                CType(m_UserControl, IPopupUserControl).Set_popup_control_obj(Me)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Read only when a popup form is built, so a change applies from the next Show.
    ''' </summary>
    Private m_Resizable As Boolean = False

    <DefaultValue(False)> _
    Public Property Resizable() As Boolean
        Get
            Return m_Resizable
        End Get
        Set(ByVal Value As Boolean)
            m_Resizable = Value
        End Set
    End Property

    ''' <summary>
    ''' Hosted in the popup while it is open; its size is saved when shown and restored when the
    ''' popup closes.
    ''' </summary>
    Private m_UserControl As Control
    <Browsable(False)> _
    Public Property UserControl() As Control
        Get
            Return m_UserControl
        End Get
        Set(ByVal Value As Control)
            m_UserControl = Value
        End Set
    End Property

    ''' <summary>
    ''' Needed by the popup form for every placement, AtMouse included: it supplies the owner form,
    ''' the screen whose working area bounds the popup, and the origin for side placements.
    ''' </summary>
    Private m_Parent As Control
    <Browsable(False)> _
    Public Property Parent() As Control
        Get
            Return m_Parent
        End Get
        Set(ByVal Value As Control)
            m_Parent = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied into the popup form when it is built; the form may flip its own copy to fit the
    ''' screen, leaving this value unchanged.
    ''' </summary>
    Private m_Placement As enumPlacement = enumPlacement.BottomLeft
    <DefaultValue(GetType(enumPlacement), "BottomLeft")> _
    Public Property HorizontalPlacement() As enumPlacement
        Get
            Return m_Placement
        End Get
        Set(ByVal Value As enumPlacement)
            m_Placement = Value
        End Set
    End Property

    ''' <summary>
    ''' Read on every background paint, so a change shows on the open popup's next repaint.
    ''' </summary>
    Private m_BorderColor As System.Drawing.Color = Drawing.Color.DarkGray
    <DefaultValue(GetType(Drawing.Color), "DarkGray")> _
    Public Property BorderColor() As System.Drawing.Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_BorderColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Length of the opening animation in milliseconds; zero or less puts the popup at its final
    ''' bounds at once. At 150 the form is redrawn on roughly 12 ticks of 13 ms.
    ''' </summary>
    Private m_AnimationSpeed As Integer = 150
    <DefaultValue(150)> _
    Public Property AnimationSpeed() As Integer
        Get
            Return m_AnimationSpeed
        End Get
        Set(ByVal Value As Integer)
            m_AnimationSpeed = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied into the shared cPopupForm.mShowShadow by each Show method.
    ''' </summary>
    Private m_ShowShadow As Boolean = True
    <DefaultValue(True)> _
    Public Property ShowShadow() As Boolean
        Get
            Return m_ShowShadow
        End Get
        Set(ByVal Value As Boolean)
            m_ShowShadow = Value
        End Set
    End Property

    ''' <summary>
    ''' When set, the popup starts fully transparent and a timer fades it in.
    ''' </summary>
    Private m_Fading As Boolean = False
    Public Property UseFading() As Boolean
        Get
            Return m_Fading
        End Get
        Set(ByVal Value As Boolean)
            m_Fading = Value
        End Set
    End Property
#End Region '/* end creational code */

#Region "Popup window(form)"
    ''' <summary>
    ''' Borderless form that hosts the user control for one showing; a new instance is built for
    ''' each Show call and closed through DoClose.
    ''' </summary>
    Private Class cPopupForm
        Inherits Form

        ''' <summary>
        ''' Values for the Win32 ShowWindow command: 4 shows the window without activating it, 1
        ''' shows it normally and activates it.
        ''' </summary>
        Private Const SH_SHOWWINDOW_NOACTIVATE As Integer = 4
        Private Const SH_SHOWWINDOW_NORMAL As Integer = 1

        <System.Runtime.InteropServices.DllImport("user32.dll")> Public Shared Function ShowWindow( _
                ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
        End Function

        ''' <summary>
        ''' Shared by all popups because CreateParams has no access to the component; each Show
        ''' method sets it just before building a form.
        ''' </summary>
        Public Shared mShowShadow As Boolean

        ''' <summary>
        ''' Set once closing is accepted, so later deactivation or close notifications skip the
        ''' acceptance check.
        ''' </summary>
        Private mClosing As Boolean

        Private m_Popup As gPopup
        ' Size of UserControl shown in popup

        Private m_ControlSize As Size
        ' Added some padding around control

        Const PADDING_MARGIN As Integer = 1
        ''' <summary>
        ''' Control size plus a PADDING_MARGIN strip on each side; e.g. a 200x100 control gives a
        ''' 202x102 popup.
        ''' </summary>
        Private m_PopupSize As Size

        ''' <summary>
        ''' Bottom-right resize handle, created only when the component is Resizable.
        ''' </summary>
        Friend WithEvents m_Grip_marker As Panel
        ''' <summary>
        ''' Grip image loaded once from resources and then shared by every popup form.
        ''' </summary>
        Private Shared ms_BackgroundImage As Image
        ' Animation timing stuff

        Private m_Progress As Double = 0.0
        ''' <summary>
        ''' Interval in milliseconds for both the animation timer and the fade timer.
        ''' </summary>
        Const ANIMATION_TIMER_PERIOD As Integer = 13
        Private m_Animation_timer As Timer

        ' Fading timing

        Private m_Fade_timer As Timer

        ''' <summary>
        ''' Time the animation started; progress is measured from it rather than by counting ticks,
        ''' so a late tick does not stretch the animation.
        ''' </summary>
        Private m_Ani_timer_started As Date

        ' Current state data, recalculated every time popup form relocates

        Private m_Normal_Popup_pos As Point
        ''' <summary>
        ''' Pointer position inside the grip at mouse down, used as the anchor while resizing.
        ''' </summary>
        Private m_X As Integer
        Private m_Y As Integer
        Private m_Resizing As Boolean = False

        ' Holds the bounds that are shown during animation

        Private m_Current_popup_bounds As Rectangle
        ' This is where we store the current placement, which is normally
        ' the same as the one of the containing class, but we might have
        ' to flip it, depending on the screen location

        Private m_Popup_placement As enumPlacement

        ''' <summary>
        ''' Win32 window class style that requests a drop shadow.
        ''' </summary>
        Private Const CS_DROPSHADOW As Integer = &H20000

        ''' <summary>
        ''' Adds the shadow class style only when the shared flag is set and the OS supports it.
        ''' </summary>
        Protected Overrides ReadOnly Property CreateParams() _
                As System.Windows.Forms.CreateParams
            Get
                Dim p_CreateParams As CreateParams

                p_CreateParams = MyBase.CreateParams
                If mShowShadow AndAlso DropShadowSupported() Then
                    p_CreateParams.ClassStyle = p_CreateParams.ClassStyle Or _
                                                CS_DROPSHADOW
                End If
                Return p_CreateParams
            End Get
        End Property

        ''' <summary>
        ''' Builds, positions and shows the popup in one step, so the component's user control and
        ''' parent must both be set before this runs. Show_modally blocks in ShowDialog; otherwise
        ''' Activate chooses between an activating and a non-activating ShowWindow.
        ''' </summary>
        Public Sub New(ByVal Popup_Object As gPopup, _
                        ByVal Show_modally As Boolean, _
                        Optional ByVal Activate As Boolean = False)
            MyBase.New()

            m_Popup = Popup_Object

            Me.SetStyle(ControlStyles.ResizeRedraw, True)

            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            Me.StartPosition = FormStartPosition.Manual
            Me.ShowInTaskbar = False
            ' The 1-pixel padding leaves a strip around the docked control where OnPaintBackground
            ' draws the border.
            Me.DockPadding.All = PADDING_MARGIN

            ' Calculate total popup size and save control size

            m_ControlSize = m_Popup.m_UserControl.Size
            ' Fill docking will resize the control with the form, which is why its size was saved
            ' just above for DoClose to restore.
            m_Popup.m_UserControl.Dock = DockStyle.Fill
            Me.Controls.Add(m_Popup.m_UserControl)
            m_PopupSize.Width = m_ControlSize.Width + PADDING_MARGIN * 2
            m_PopupSize.Height = m_ControlSize.Height + PADDING_MARGIN * 2

            Const PADDING As Integer = 3

            ' Make the popup appear to be an owned window of
            ' the parent.  This ensures that it cannot be sent
            ' to the background by clicking on a parent window.

            Dim f As Form

            f = m_Popup.m_Parent.FindForm
            If Not f Is Nothing Then
                f.AddOwnedForm(Me)
            End If

            If m_Popup.m_Resizable Then
                m_Grip_marker = New Panel

                ' Loaded for the first resizable popup and cached for later ones.
                If ms_BackgroundImage Is Nothing Then
                    ms_BackgroundImage = _
                        New System.Resources.ResourceManager(GetType(gPopup)). _
                                GetObject("CornerPicture.Image")
                End If
                With m_Grip_marker
                    .BackgroundImage = ms_BackgroundImage
                    .Width = 12
                    .Height = 12
                    .BackColor = Color.Red
                    ' Placed PADDING pixels in from the control's bottom-right corner and anchored
                    ' there, so it follows that corner as the form grows or shrinks.
                    .Left = m_Popup.m_UserControl.Width - (.Width + PADDING)
                    .Top = m_Popup.m_UserControl.Height - (.Height + PADDING)
                    .Cursor = Cursors.SizeNWSE
                    .Anchor = AnchorStyles.Right Or AnchorStyles.Bottom
                    .Parent = Me
                    ' Brought in front of the docked user control so the grip is not covered.
                    .BringToFront()
                End With
            End If

            ' Calculate correct screen position

            m_Popup_placement = m_Popup.m_Placement
            ' The first pass computes the position for the requested placement; the checks below
            ' flip it to the opposite side where it would leave the working area.
            Relocate_popup()
            ' Adjust screen coordinates

            Dim screen_bounds As Rectangle

            ' The working area excludes taskbars, so the popup is fitted to the usable part of the
            ' parent's screen.
            screen_bounds = Screen.FromControl(m_Popup.m_Parent).WorkingArea
            If m_Normal_Popup_pos.X + m_PopupSize.Width > screen_bounds.Right Then
                ' Only a placement holding the Right bit is flipped; e.g. BottomRight (10) becomes
                ' 10 And Not 2 = 8, Or 1 = 9, which is BottomLeft. AtMouse and
                ' BottomRight_TopCenter hold no side bit and never flip.
                If m_Popup_placement And enumPlacement.Right Then
                    m_Popup_placement = (m_Popup_placement And (Not enumPlacement.Right)) Or _
                        enumPlacement.Left
                End If
            ElseIf m_Normal_Popup_pos.X < screen_bounds.Left Then
                If m_Popup_placement And enumPlacement.Left Then
                    m_Popup_placement = (m_Popup_placement And (Not enumPlacement.Left)) Or _
                        enumPlacement.Right
                End If
            End If
            ' Same for the vertical bits; e.g. BottomRight (10) past the bottom becomes 10 And Not
            ' 8 = 2, Or 4 = 6, TopRight, so the popup opens above the parent.
            If m_Normal_Popup_pos.Y + m_PopupSize.Height > screen_bounds.Bottom Then
                If m_Popup_placement And enumPlacement.Bottom Then
                    m_Popup_placement = m_Popup_placement And (Not enumPlacement.Bottom) Or _
                        enumPlacement.Top
                End If
            ElseIf m_Normal_Popup_pos.Y < screen_bounds.Top Then
                If m_Popup_placement And enumPlacement.Top Then
                    m_Popup_placement = m_Popup_placement And (Not enumPlacement.Top) Or _
                        enumPlacement.Bottom
                End If
            End If

            ' Recomputes the position only when a flip happened.
            If m_Popup_placement <> m_Popup.m_Placement Then
                Relocate_popup()
            End If

            ' Whatever the placement, the final position is then pushed back inside the working
            ' area on each axis.
            If m_Normal_Popup_pos.X + m_PopupSize.Width > screen_bounds.Right Then
                m_Normal_Popup_pos.X = screen_bounds.Right - m_PopupSize.Width
            ElseIf m_Normal_Popup_pos.X < screen_bounds.Left Then
                m_Normal_Popup_pos.X = screen_bounds.Left
            End If
            If m_Normal_Popup_pos.Y + m_PopupSize.Height > screen_bounds.Bottom Then
                m_Normal_Popup_pos.Y = screen_bounds.Bottom - m_PopupSize.Height
            ElseIf m_Normal_Popup_pos.Y < screen_bounds.Top Then
                m_Normal_Popup_pos.Y = screen_bounds.Top
            End If

            ' The timer field is assigned before the first direct call because that call stops the
            ' timer if the animation is already complete, e.g. with a speed of 1 ms.
            If Not m_Popup.m_AnimationSpeed <= 0 Then
                m_Animation_timer = New Timer()
                AddHandler m_Animation_timer.Tick, AddressOf Popup_animator_handler
                m_Animation_timer.Interval = ANIMATION_TIMER_PERIOD
                m_Ani_timer_started = Now()
                m_Animation_timer.Start()
                ' Sets the first frame's bounds at once, so the form is not shown at another size
                ' before the first tick.
                Popup_animator_handler(Nothing, Nothing)
            Else
                Set_final_popup_location()
            End If

            If m_Popup.m_Fading Then
                m_Fade_timer = New Timer()
                AddHandler m_Fade_timer.Tick, AddressOf Fade_animator
                m_Fade_timer.Interval = ANIMATION_TIMER_PERIOD
                m_Fade_timer.Enabled = True

                Me.Opacity = 0 'initialized to fully transparent

            End If

            ' ShowDialog does not return until the popup closes; ShowWindow returns immediately.
            If Show_modally Then
                Me.ShowDialog()
            ElseIf Activate Then
                ShowWindow(Me.Handle.ToInt32, SH_SHOWWINDOW_NORMAL)
            Else
                ShowWindow(Me.Handle.ToInt32, SH_SHOWWINDOW_NOACTIVATE)
            End If
        End Sub

        ''' <summary>
        ''' True on NT-family Windows at version 5.1 or later, where the drop-shadow class style is
        ''' available.
        ''' </summary>
        Public Shared Function DropShadowSupported() As Boolean
            Dim p_osinfo As OperatingSystem = Environment.OSVersion
            Return (p_osinfo.Platform = PlatformID.Win32NT) And _
                    (p_osinfo.Version.CompareTo(New Version(5, 1, 0, 0)) >= 0)
        End Function

        ''' <summary>
        ''' Releases the animation and fade timers along with the form.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not m_Animation_timer Is Nothing Then m_Animation_timer.Dispose()
                If Not m_Fade_timer Is Nothing Then m_Fade_timer.Dispose()
            End If

            MyBase.Dispose(disposing)
        End Sub


        ''' <summary>
        ''' Losing activation closes the popup unless the hosted control refuses through
        ''' AcceptPopupClosing; a control without that interface always allows it. When refused,
        ''' mClosing stays False, so the next deactivation asks again.
        ''' </summary>
        Protected Overrides Sub OnDeactivate(ByVal e As System.EventArgs)
            If Not mClosing Then
                MyBase.OnDeactivate(e)
                If TypeOf m_Popup.m_UserControl Is IPopupUserControl Then
                    mClosing = CType(m_Popup.m_UserControl, IPopupUserControl).AcceptPopupClosing()
                Else
                    mClosing = True ' we're closing
                End If
                If mClosing Then DoClose()
            End If
        End Sub

        ''' <summary>
        ''' Draws only the one-pixel border without painting the base background; the docked control
        ''' covers the rest. Width - 1 and Height - 1 keep the right and bottom lines inside the
        ''' form.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            Using border_pen As New Pen(m_Popup.m_BorderColor)
                e.Graphics.DrawRectangle(border_pen, _
                                        0, 0, Me.Width - 1, Me.Height - 1)
            End Using
        End Sub

        ''' <summary>
        ''' Reapplies the current animation frame's bounds when the form loads.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            MyBase.OnLoad(e)

            Me.Bounds = m_Current_popup_bounds
        End Sub

        ''' <summary>
        ''' Closes started elsewhere, e.g. by the system or by a modal dialog ending, get the same
        ''' acceptance check as deactivation, and a refusal cancels the close. Once mClosing is set,
        ''' closes pass straight through, including DoClose's own Me.Close.
        ''' </summary>
        Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
            If Not mClosing Then
                If TypeOf m_Popup.m_UserControl Is IPopupUserControl Then
                    mClosing = CType(m_Popup.m_UserControl, IPopupUserControl).AcceptPopupClosing()
                Else
                    mClosing = True ' we're closing
                End If
                If mClosing Then
                    DoClose()
                Else
                    e.Cancel = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets m_Normal_Popup_pos, the popup's final screen top-left for the current placement.
        ''' Example for BottomLeft: a parent at (200, 300) sized 100x20 and a 160x80 popup give Y =
        ''' 300 + 20 = 320 and X = 200 + (100 - 160) = 140, so the right edges line up.
        ''' </summary>
        Private Sub Relocate_popup()
            Dim width As Integer
            Dim height As Integer

            width = m_PopupSize.Width
            height = m_PopupSize.Height

            ' AtMouse ignores the parent's position; the top-left lands half a cursor size right
            ' of and below the pointer, e.g. 16 pixels each way for a 32x32 cursor.
            If m_Popup_placement = enumPlacement.AtMouse Then
                m_Normal_Popup_pos = Cursor.Position
                ' Centre the popup to the mouse
                m_Normal_Popup_pos.X += Cursor.Current.Size.Width / 2
                m_Normal_Popup_pos.Y += Cursor.Current.Size.Height / 2

            Else
                ' Get screen pos of parent
                m_Normal_Popup_pos = m_Popup.m_Parent.PointToScreen(New Point(0, 0))

                ' Calculate vertical relationship

                Select Case m_Popup_placement

                    Case enumPlacement.Top, _
                        enumPlacement.TopLeft, _
                        enumPlacement.TopRight

                        ' Above the parent: the popup's bottom edge meets the parent's top edge.
                        m_Normal_Popup_pos.Y -= height

                    Case enumPlacement.Bottom, _
                            enumPlacement.BottomLeft, _
                            enumPlacement.BottomRight, _
                            enumPlacement.BottomRight_TopCenter

                        ' Below the parent: the popup's top edge meets the parent's bottom edge.
                        m_Normal_Popup_pos.Y += m_Popup.m_Parent.Height

                    Case enumPlacement.Left, _
                         enumPlacement.Right

                        ' Side placements centre the popup vertically on the parent; a popup
                        ' taller than the parent starts above the parent's top.
                        m_Normal_Popup_pos.Y += (m_Popup.m_Parent.Height - height) \ 2

                End Select


                ' Calculate horizontal relationship

                Select Case m_Popup_placement

                    Case enumPlacement.Left
                        ' Left places the popup wholly to the parent's left; Right places it
                        ' wholly to the parent's right.
                        m_Normal_Popup_pos.X -= width

                    Case enumPlacement.Right
                        m_Normal_Popup_pos.X += m_Popup.m_Parent.Width

                    ' Left corner placements align the right edges, so the popup extends leftward.
                    Case enumPlacement.TopLeft, _
                         enumPlacement.BottomLeft
                        m_Normal_Popup_pos.X += (m_Popup.m_Parent.Width - width)

                    Case enumPlacement.Top, _
                        enumPlacement.Bottom
                        m_Normal_Popup_pos.X += (m_Popup.m_Parent.Width - width) \ 2

                    Case enumPlacement.BottomRight_TopCenter
                        ' Integer division binds first, so the popup's centre sits on the parent's
                        ' right edge: a 100-wide parent and a 40-wide popup give X + 80, spanning
                        ' 80 to 120.
                        m_Normal_Popup_pos.X += m_Popup.m_Parent.Width - width \ 2

                    ' Combined values outside the enum, and the Right corner placements below,
                    ' keep the parent's left edge as the popup's left edge.
                    Case (enumPlacement.Left Or enumPlacement.Right), _
                        (enumPlacement.Top Or enumPlacement.Left Or enumPlacement.Right)
                        ' Do nothing

                    Case enumPlacement.TopRight, _
                            enumPlacement.BottomRight
                        ' Do nothing

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Progress is elapsed time over AnimationSpeed, e.g. 75 ms into a 150 ms animation gives
        ''' 0.5. At 1 or more, the timer is stopped and unhooked and the final frame is drawn.
        ''' </summary>
        Private Sub Popup_animator_handler(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Alter Progress

            m_Progress = _
                    Now.Subtract(m_Ani_timer_started).TotalMilliseconds() / m_Popup.m_AnimationSpeed

            If m_Progress >= 1 Then
                m_Animation_timer.Stop()
                RemoveHandler m_Animation_timer.Tick, AddressOf Popup_animator_handler
                Animate_popup(1.0)
            Else
                Animate_popup(m_Progress)
            End If
        End Sub

        ''' <summary>
        ''' Each 13 ms tick adds 0.15 opacity; once the value reaches 0.9, it is snapped to fully
        ''' opaque and the timer is disabled, about six ticks after showing.
        ''' </summary>
        Private Sub Fade_animator(ByVal sender As Object, ByVal e As System.EventArgs)
            ' The fade timer can still tick after the form has been closed, until it is disposed
            ' with the form.
            If Not Me.IsDisposed Then
                ' increase opacity by 15% each cycle
                Me.Opacity += 0.15
                If Me.Opacity >= 0.9 Then
                    Me.Opacity = 1.0
                    m_Fade_timer.Enabled = False ' stop the timer
                End If
            End If
        End Sub


        ''' <summary>
        ''' Used when animation is off: draws the single final frame and repaints the border.
        ''' </summary>
        Private Sub Set_final_popup_location()
            m_Progress = 1.0
            Animate_popup(m_Progress)
            Me.Invalidate()
        End Sub

        ''' <summary>
        ''' Turns progress (0.01 to 1) into bounds that grow away from the parent. The scale factors
        ''' pick how much of the control size to show and, for Top or Left placements, shift the
        ''' origin so the far edge stays fixed. At 1, every placement reaches m_Normal_Popup_pos and
        ''' the full popup size.
        ''' </summary>
        Private Sub Animate_popup(ByVal Progress As Double)
            Dim x_scale As Double = 0.0
            Dim y_scale As Double = 0.0
            Dim width_scale As Double = 0.0
            Dim height_scale As Double = 0.0
            ' Vertical

            If Progress <= 0.01 Then Progress = 0.01 ' Otherwise we risk disposing this control
                                                     ' and the timer before it has the chance
                                                     ' to complete.
            Select Case m_Popup_placement
                Case enumPlacement.Top, _
                        enumPlacement.TopLeft, _
                        enumPlacement.TopRight
                    ' Top placements keep the bottom edge fixed and grow upward: Y starts (1 -
                    ' Progress) of the control height below the final position.
                    y_scale = 1 - Progress
                    height_scale = Progress

                Case enumPlacement.Bottom, _
                        enumPlacement.BottomLeft, _
                        enumPlacement.BottomRight, _
                        enumPlacement.AtMouse, _
                        enumPlacement.BottomRight_TopCenter

                    ' Grows downward from the final top edge.
                    y_scale = 0
                    height_scale = Progress

                ' Side placements show their full height at once and grow only horizontally.
                Case enumPlacement.Left, enumPlacement.Right
                    y_scale = 0
                    height_scale = 1

                ' Combined values leave both scales at zero, so only the 2-pixel padding frame is
                ' set.
                Case enumPlacement.Left Or enumPlacement.Right, _
                        enumPlacement.Top Or enumPlacement.Left Or enumPlacement.Right
                    '     do nothing
            End Select

            ' Horizontal

            Select Case m_Popup_placement

                Case enumPlacement.Left, _
                    enumPlacement.TopLeft, _
                    enumPlacement.BottomLeft

                    ' Left placements keep the right edge fixed; e.g. a 200-wide control at 0.5
                    ' gives X + 100 and a width of 100 + 2, so the right edge already sits in its
                    ' final place.
                    x_scale = 1 - Progress
                    width_scale = Progress

                Case enumPlacement.Left Or enumPlacement.Right, _
                        enumPlacement.Top Or enumPlacement.Left Or enumPlacement.Right
                    ' Do nothing

                Case enumPlacement.Right, _
                        enumPlacement.TopRight, _
                        enumPlacement.BottomRight, _
                        enumPlacement.AtMouse
                    x_scale = 0
                    width_scale = Progress

                ' Centred placements show their full width and grow only vertically.
                Case enumPlacement.Top, _
                        enumPlacement.Bottom, _
                        enumPlacement.BottomRight_TopCenter
                    x_scale = 0
                    width_scale = 1
            End Select
            ' Setting Bounds or Location+Size slows things down,
            ' so we just write the values directly to the fields.

            m_Current_popup_bounds.X = m_Normal_Popup_pos.X + CInt(x_scale * m_ControlSize.Width)
            m_Current_popup_bounds.Y = m_Normal_Popup_pos.Y + CInt(y_scale * m_ControlSize.Height)
            ' Width and height add the padding back, so at progress 1 they equal m_PopupSize.
            m_Current_popup_bounds.Width = CInt(width_scale * m_ControlSize.Width) + PADDING_MARGIN * 2
            m_Current_popup_bounds.Height = CInt(height_scale * m_ControlSize.Height) + PADDING_MARGIN * 2
            Me.Bounds = m_Current_popup_bounds

        End Sub

        ' Close the popup
        Friend Sub DoClose()

            ' Returns the control to its state before the popup and unlinks the form from the
            ' component before closing, so Hide and Close see no open popup and a later Show can
            ' host the control again.
            With m_Popup
                Try
                Finally
                    ' Detaching the control first keeps it from being disposed together with the
                    ' form.
                    .m_UserControl.Parent = Nothing
                    ' Undoes the size changes made by Fill docking and by the resize grip.
                    .m_UserControl.Size = m_ControlSize
                    .m_PopupForm = Nothing

                    ' Don't want to wait for GC to do this.  Trust me, it's awkward,
                    ' especially when popups remain visible and you've just closed
                    ' your owner form.

                    Dim f As Form
                    f = m_Popup.m_Parent.FindForm
                    If Not f Is Nothing Then
                        f.RemoveOwnedForm(Me)
                        ' Focus returns to the parent's form once the popup goes.
                        f.Focus()
                    End If

                    Me.Close()
                End Try
            End With
        End Sub

        ''' <summary>
        ''' Ends a grip drag and repaints, so the border matches the final size.
        ''' </summary>
        Private Sub mResizingPanel_MouseUp(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Grip_marker.MouseUp
            m_Resizing = False
            Invalidate()
        End Sub

        ''' <summary>
        ''' Adds the pointer's movement since mouse down to the form size. The grip is anchored
        ''' bottom-right and moves with the form, so the pointer returns to the same spot in the
        ''' grip and each event adds only the new movement. E.g. pressing at (5, 5) and moving to
        ''' (9, 7) grows the form by 4 x 2.
        ''' </summary>
        Private Sub mResizingPanel_MouseMove(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Grip_marker.MouseMove
            Dim s As Size

            If m_Resizing Then
                s = Me.Size
                s.Width += e.X - m_X
                s.Height += e.Y - m_Y
                Me.Size = s
            End If
        End Sub

        ''' <summary>
        ''' Only the left button starts a resize; the press point inside the grip becomes the
        ''' anchor.
        ''' </summary>
        Private Sub mResizingPanel_MouseDown(ByVal sender As Object, _
                ByVal e As System.Windows.Forms.MouseEventArgs) Handles m_Grip_marker.MouseDown
            If e.Button = MouseButtons.Left Then
                m_Resizing = True
                m_X = e.X
                m_Y = e.Y
            End If
        End Sub
    End Class '/* End of popup form class */

    ''' <summary>
    ''' The open popup form, or Nothing; set by the Show methods and cleared by DoClose.
    ''' </summary>
    Private m_PopupForm As cPopupForm
#End Region '/* End of popup form and class */

#Region " Component Designer generated code "
    ''' <summary>
    ''' Designer picture box whose image resource, under the key CornerPicture.Image, is the one the
    ''' popup form loads for its grip.
    ''' </summary>
    Friend WithEvents CornerPicture As PictureBox

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(gPopup))
        Me.CornerPicture = New System.Windows.Forms.PictureBox()
        '
        'CornerPicture
        '
        Me.CornerPicture.Image = CType(resources.GetObject("CornerPicture.Image"), System.Drawing.Image)
        Me.CornerPicture.Location = New System.Drawing.Point(17, 17)
        Me.CornerPicture.Name = "CornerPicture"
        Me.CornerPicture.TabIndex = 0
        Me.CornerPicture.TabStop = False

    End Sub
#End Region

End Class
'/* End of class definition */
