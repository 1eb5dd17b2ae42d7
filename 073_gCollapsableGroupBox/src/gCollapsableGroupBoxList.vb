Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D


''' <summary>
'''         A containter that auto adjusts the managed gCollapsableGroupBoxes to conform
'''         to it's width. As the managed gCollapsableGroupBoxes expand, collapse, and 
'''         change size this container updates the location of all its contained 
'''         gCollapsableGroupBoxes to ensure that none overlap by ensuring that they are
'''         rendered with the appropriate padding and adequate space between each other.
''' </summary>
''' <remarks></remarks>
<Designer(GetType(gCollapsableGroupBoxListDesigner)), _
DesignTimeVisible(True)> _
Partial Public Class gCollapsableGroupBoxList

    Public Enum RenderMode
        User = 0
        Professional = 1
    End Enum

    Private Const DEFAULT_SPACING_VERTICAL As Integer = 10
    Private Const DEFAULT_SPACING_HORIZONTAL As Integer = 20
    Private Const CONTROL_SPACING As Integer = 14

    Private m_ShowTitle As Boolean = False
    Private m_Title As String = String.Empty
    Private m_TitleFont As Font = Nothing
    Private m_TitleHeight As Integer = DEFAULT_SPACING_HORIZONTAL
    Private m_TitleColorBegin As Color = c_LightBackColor
    Private m_TitleColorEnd As Color = Color.White
    Private m_BgColorLight As Color = c_LightBackColor
    Private m_BgColorDark As Color = c_DarkBackColor
    Private m_XPanderComparer As gCollapsableGroupBoxListComparer

    ''' <summary>
    ''' Entries are keyed by the integer Tag that OnControlAdded assigns, so enumeration follows
    ''' the order in which boxes were added, not their position. Code that needs the bottom box
    ''' must compare Top values, as Find_last_GroupBox does.
    ''' </summary>
    Private m_ControlList As SortedList = New SortedList(m_XPanderComparer)
    Private m_NextControlKey As Integer = 0
    Private m_RenderMode As RenderMode = RenderMode.User
    Private m_Fixed_location As Boolean = False

    ''' <summary>
    ''' Shared fields are initialized before any instance field initializer runs, so the
    ''' instance fields above can use these colors.
    ''' </summary>
    Private Shared ReadOnly c_LightBackColor As Color = Color.FromArgb(123, 162, 239)
    Private Shared ReadOnly c_DarkBackColor As Color = Color.FromArgb(99, 117, 222)

    ''' <summary>
    ''' 	Initializes a new instance of the <see cref="gCollapsableGroupBoxList" /> class.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or _
                    ControlStyles.DoubleBuffer Or _
                    ControlStyles.UserPaint Or _
                    ControlStyles.SupportsTransparentBackColor, True)

        ' Resizing does not force a full repaint. Layout changes on resize are handled in the
        ' SizeChanged handler.
        Me.SetStyle(ControlStyles.ResizeRedraw, False)
        Me.UpdateStyles()
    End Sub

    <Description("Background render mode."), Category("Appearance"), DefaultValue(GetType(RenderMode), "User")> _
    Public Property BackgroundRenderMode() As RenderMode
        Get
            Return Me.m_RenderMode
        End Get
        Set(ByVal Value As RenderMode)
            Me.m_RenderMode = Value
            MyBase.Invalidate()
        End Set
    End Property

    <Description("Show title for GroupBox collection."), Category("Appearance"), DefaultValue(GetType(Boolean), "False")> _
    Public Property ShowTitle() As Boolean
        Get
            Return Me.m_ShowTitle
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ShowTitle = Value
            MyBase.Invalidate()
        End Set
    End Property


    <Description("The title for GroupBox collection."), Category("Appearance"), DefaultValue(GetType(String), "")> _
    Public Property Title() As String
        Get
            Return Me.m_Title
        End Get
        Set(ByVal Value As String)
            Me.m_Title = Value
            MyBase.Invalidate()
        End Set
    End Property

    <Description("The font used for displaying the title."), Category("Appearance")> _
    Public Property TitleFont() As Font
        Get
            Return Me.m_TitleFont
        End Get
        Set(ByVal Value As Font)
            Me.m_TitleFont = Value
            MyBase.Invalidate()
        End Set
    End Property

    <Description("The height of the title bar."), Category("Appearance"), DefaultValue(GetType(Integer), "20")> _
    Public Property TitleHeight() As Integer
        Get
            Return Me.m_TitleHeight
        End Get
        Set(ByVal Value As Integer)
            ' When ShowTitle is on this must be positive, because a zero-height title
            ' rectangle makes the gradient brush constructor throw.
            Me.m_TitleHeight = Value
            MyBase.Invalidate()
        End Set
    End Property

    <Description("Begin color used in gradient for title bar."), Category("Appearance")> _
    Public Property TitleColorBegin() As Color
        Get
            Return Me.m_TitleColorBegin
        End Get
        Set(ByVal Value As Color)
            Me.m_TitleColorBegin = Value
            MyBase.Invalidate()
        End Set
    End Property

    <Description("End color used in gradient for title bar."), Category("Appearance")> _
    Public Property TitleColorEnd() As Color
        Get
            Return Me.m_TitleColorEnd
        End Get
        Set(ByVal Value As Color)
            Me.m_TitleColorEnd = Value
            MyBase.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The DefaultValue text must match c_LightBackColor, or the designer will serialize or
    ''' drop the property wrongly. The same applies to BackColorDark.
    ''' </summary>
    <Description("Light color used in gradient for background."), Category("Appearance"), DefaultValue(GetType(Color), "123,162,239")> _
    Public Property BackColorLight() As Color
        Get
            Return Me.m_BgColorLight
        End Get
        Set(ByVal Value As Color)
            Me.m_BgColorLight = Value
            MyBase.Invalidate()
        End Set
    End Property

    <Description("Dark color used in gradient for background."), Category("Appearance"), DefaultValue(GetType(Color), "99,117,222")> _
    Public Property BackColorDark() As Color
        Get
            Return Me.m_BgColorDark
        End Get
        Set(ByVal Value As Color)
            Me.m_BgColorDark = Value
            MyBase.Invalidate()
        End Set
    End Property

    Private m_AutoSize As Boolean = False

    <Description("Auto-size the last group box to fit the container."), Category("Behaviour"), DefaultValue(GetType(Boolean), "False")> _
    Public Property AutoSizeLastGroupBox() As Boolean
        Get
            Return Me.m_AutoSize
        End Get
        Set(ByVal Value As Boolean)
            Me.m_AutoSize = Value
            ' Nothing is passed so that no box is excluded and the last box is fitted at once.
            AutoSize_last_GroupBox(Nothing)
            MyBase.Invalidate()
        End Set
    End Property

    Private Sub gCollapsableGroupBoxList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = Me.m_BgColorDark

        ' The key counter never drops below the number of boxes already registered, e.g. 3 boxes
        ' added in InitializeComponent hold keys 0 to 2, so the next key is at least 3.
        Me.m_NextControlKey = Math.Max(Me.m_NextControlKey, Me.m_ControlList.Count)

        AutoSize_last_GroupBox(Nothing)

        Me.AutoScroll = True

        ' This hides the horizontal scrollbar, since boxes always fit the container width.
        Me.HScroll = False
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        MyBase.OnPaint(e)

        If Me.m_ShowTitle = True Then

            Dim titlegradient As LinearGradientBrush = Nothing

            ' The title is offset by the scroll position so it scrolls away with the content.
            ' The width fallback keeps the gradient brush rectangle non-empty, because
            ' LinearGradientBrush throws on a zero width or height.
            Dim titlerect As New Rectangle(0, 0 - Me.VerticalScroll.Value, IIf(Me.Width > 0, Me.Width, DEFAULT_SPACING_HORIZONTAL), Me.m_TitleHeight)

            If Me.m_RenderMode = RenderMode.Professional Then
                titlegradient = New LinearGradientBrush(titlerect, _
                                                        ProfessionalColors.RaftingContainerGradientBegin, _
                                                        Color.White, _
                                                        LinearGradientMode.Vertical)
            Else
                titlegradient = New LinearGradientBrush(titlerect, _
                                                        Me.m_TitleColorBegin, _
                                                        Me.m_TitleColorEnd, _
                                                        LinearGradientMode.Vertical)
            End If

            e.Graphics.FillRectangle(titlegradient, titlerect)
            titlegradient.Dispose()

            Dim format As StringFormat = New StringFormat()

            format.Alignment = StringAlignment.Center

            format.LineAlignment = StringAlignment.Center

            Dim drawFont As Font = Me.m_TitleFont

            If drawFont Is Nothing Then
                drawFont = Me.Font
            End If

            Using textbrush As New SolidBrush(Me.ForeColor)
                e.Graphics.DrawString(Me.m_Title, drawFont, textbrush, titlerect, format)
            End Using
            format.Dispose()

        End If

    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)

        Dim bgbrush As LinearGradientBrush

        Dim bgrect As Rectangle = New Rectangle()

        If Me.Bounds.Width > 0 AndAlso _
           Me.Bounds.Height > 0 Then
            bgrect = New Rectangle(Point.Empty, Me.Bounds.Size)
        Else
            bgrect = Me.DisplayRectangle
        End If

        ' A zero-sized control would make the gradient brush throw, so each zero dimension
        ' falls back to 20 pixels.
        If bgrect.Width = 0 Then
            bgrect.Width = DEFAULT_SPACING_HORIZONTAL
        End If

        If bgrect.Height = 0 Then
            bgrect.Height = DEFAULT_SPACING_HORIZONTAL
        End If

        If Me.m_RenderMode = RenderMode.User Then
            bgbrush = New LinearGradientBrush(bgrect, Me.m_BgColorLight, Me.m_BgColorDark, LinearGradientMode.Vertical)
        Else
            bgbrush = New LinearGradientBrush(bgrect, ProfessionalColors.ToolStripContentPanelGradientBegin, ProfessionalColors.ToolStripGradientEnd, LinearGradientMode.Vertical)
        End If

        e.Graphics.FillRectangle(bgbrush, bgrect)
        bgbrush.Dispose()

    End Sub

    ''' <summary>
    ''' Handles the Resize event of the gCollapsableGroupBoxList control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub gCollapsableGroupBoxList_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' AutoScroll is switched off while resizing and turned back on at the end of the
        ' SizeChanged handler, after every box has been resized.
        Me.AutoScroll = False
    End Sub

    ''' <summary>
    ''' Handles the Scroll event of the gCollapsableGroupBoxList control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="ScrollEventArgs"/> instance containing the event data.</param>
    Private Sub gCollapsableGroupBoxList_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles MyBase.Scroll
        ' redraw the header text when container scrolls
        Me.Invalidate(Me.Region, False)
    End Sub

    ''' <summary>
    ''' Handles the SizeChanged event of the gCollapsableGroupBoxList control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
    Private Sub gCollapsableGroupBoxList_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

        Dim enumerator As IDictionaryEnumerator = Me.m_ControlList.GetEnumerator()
        Dim GroupBox As Control

        While enumerator.MoveNext()

            GroupBox = DirectCast(enumerator.Value, System.Windows.Forms.Control)

            Size_GroupBox(GroupBox)

        End While

        AutoSize_last_GroupBox(Nothing)

        Me.AutoScroll = True

    End Sub

    ''' <summary>
    ''' Adjusts the <see cref="gCollapsableGroupBox"/>
    ''' to be properly spaced from surrounding <see cref="gCollapsableGroupBox"/> controls
    ''' and positioned appropriately.
    ''' </summary>
    ''' <param name="e">The <see cref="ControlEventArgs"/> instance containing the event data.</param>
    Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)

        MyBase.OnControlAdded(e)

        Dim _groupbox As gCollapsableGroupBox

        If TypeOf e.Control Is gCollapsableGroupBox Then

            _groupbox = DirectCast(e.Control, gCollapsableGroupBox)

            ' size and position all group boxes as they are added
            Size_GroupBox(e.Control)

            ' set event handlers for the collapsing/expanding events

            AddHandler _groupbox.GroupBoxCollapsed, AddressOf ControlCollapsed

            AddHandler _groupbox.GroupBoxExpanded, AddressOf ControlExpanded

            AddHandler _groupbox.GroupBoxCollapsing, AddressOf ControlCollapsing

            AddHandler _groupbox.GroupBoxExpanding, AddressOf ControlExpanding

            ' The box's Tag is overwritten with its list key, so any Tag the caller set is
            ' lost. Changing Tag afterwards breaks the Remove call in OnControlRemoved. Keys
            ' must stay unique, because SortedList.Add throws on a duplicate key.
            e.Control.Tag = Me.m_NextControlKey

            Me.m_NextControlKey += 1

            'add to the group box collection

            Me.m_ControlList.Add(e.Control.Tag, e.Control)

        End If

    End Sub

    ''' <summary>
    ''' Raises the ControlRemoved event and cleans up the control collection.
    ''' </summary>
    ''' <param name="e">The <see cref="ControlEventArgs"/> instance containing the event data.</param>
    Protected Overrides Sub OnControlRemoved(ByVal e As ControlEventArgs)

        If TypeOf e.Control Is gCollapsableGroupBox Then

            Dim _groupbox As gCollapsableGroupBox = DirectCast(e.Control, gCollapsableGroupBox)

            ' remove the event handlers for the collapsing/expanding events

            RemoveHandler _groupbox.GroupBoxCollapsed, AddressOf ControlCollapsed

            RemoveHandler _groupbox.GroupBoxExpanded, AddressOf ControlExpanded

            RemoveHandler _groupbox.GroupBoxCollapsing, AddressOf ControlCollapsing

            RemoveHandler _groupbox.GroupBoxExpanding, AddressOf ControlExpanding

            ' The entry is found by the Tag assigned in OnControlAdded. The event handlers are
            ' detached first so a removed box no longer moves the others.
            Me.m_ControlList.Remove(e.Control.Tag)

        End If

        MyBase.OnControlRemoved(e)

    End Sub

    ''' <summary>
    ''' Fixes the RGB value.
    ''' </summary>
    ''' <param name="RGBValue">The RGB value.</param>
    ''' <returns>The fixed RGB value</returns>
    Private Function Fix_RGB_value(ByVal RGBValue As Integer) As Integer
        Dim Result As Integer

        ' This clamps a value to the 0 to 255 range, e.g. -5 becomes 0 and 300 becomes 255.
        If RGBValue >= 0 And RGBValue <= 255 Then
            ' Value is within range
            Result = RGBValue

        ElseIf RGBValue < 0 Then

            Result = 0

        Else

            Result = 255

        End If

        Return Result
    End Function

    ''' <summary>
    ''' Adjusts the location of the <see cref="gCollapsableGroupBox"/> to ensure that it
    ''' displays properly on the parent <see cref="gCollapsableGroupBoxList"/>
    ''' control.
    ''' </summary>
    ''' <param name="GroupBox">The gCollapsableGroupBox that is being resized.</param>
    Private Sub Size_GroupBox(ByRef GroupBox As System.Windows.Forms.Control)

        Dim Actual_Width As Integer = IIf(Me.DisplayRectangle.Width > 0, Me.DisplayRectangle.Width, Me.Width)

        ' DisplayRectangle can be wider than the visible area when scrolling, so the smaller
        ' positive Bounds width wins.
        If Me.Bounds.Width < Actual_Width Then
            If Me.Bounds.Width > 0 Then
                Actual_Width = Me.Bounds.Width
            End If
        End If

        ' The box is inset 20 pixels on each side. For example, a 300-pixel container gives
        ' Left 20 and Width 260. Widths of 40 or less fall back to 10.
        Dim Set_Width As Integer = Actual_Width - DEFAULT_SPACING_HORIZONTAL - (DEFAULT_SPACING_HORIZONTAL)

        GroupBox.Left = DEFAULT_SPACING_HORIZONTAL

        GroupBox.Width = IIf(Set_Width > 0, Set_Width, DEFAULT_SPACING_VERTICAL)

        ' Anchoring Left and Top keeps the container from stretching boxes itself. Width is
        ' set explicitly in the SizeChanged handler instead.
        GroupBox.Anchor = AnchorStyles.Left Or AnchorStyles.Top

    End Sub

    ''' <summary>
    ''' Returns the last gCollapsableGroupBox from the gCollapsableGroupBox collection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function Find_last_GroupBox() As gCollapsableGroupBox

        Dim _GroupBox As gCollapsableGroupBox

        Dim last_control As Control = Nothing

        Dim ctrl As Control

        Dim enumerator As IDictionaryEnumerator = Me.m_ControlList.GetEnumerator()

        While enumerator.MoveNext()

            ctrl = DirectCast(enumerator.Value, System.Windows.Forms.Control)

            If last_control Is Nothing Then
                last_control = ctrl
            Else
                ' Strict comparison means that of two boxes with equal Top, the one enumerated
                ' first, the earlier-added one, is kept. An empty list returns Nothing.
                If ctrl.Top > last_control.Top Then
                    last_control = ctrl
                End If
            End If
        End While

        If Not last_control Is Nothing Then
            If TypeOf last_control Is gCollapsableGroupBox Then
                _GroupBox = DirectCast(last_control, gCollapsableGroupBox)
            Else
                _GroupBox = Nothing
            End If
        Else
            _GroupBox = Nothing
        End If

        Return _GroupBox

    End Function


    ''' <summary>
    ''' AutoSize last group box to fill remaining height of the container.
    ''' </summary>
    Private Sub AutoSize_last_GroupBox(ByRef Changing_Groupbox As gCollapsableGroupBox)

        ' When AutoSizeLastGroupBox is False nothing happens, so turning it off leaves the
        ' last box at whatever height it has.
        If Me.m_AutoSize = True Then

            Dim Last_Groupbox As gCollapsableGroupBox = Find_last_GroupBox()

            If Not Last_Groupbox Is Nothing Then
                ' The box that raised the event is skipped so its own expand or collapse is
                ' not overridden. Equals(Nothing) is False, so passing Nothing means the last
                ' box is always resized.
                If Not Last_Groupbox.Equals(Changing_Groupbox) Then

                    ' The last box fills from its top down to 20 pixels above the container
                    ' bottom. For example, Height 400 and Top 250 give 130. The result is
                    ' never less than CaptionHeight, so a box near the bottom still shows its
                    ' caption.
                    Dim New_Height As Integer = (Me.Height - Last_Groupbox.Top) - DEFAULT_SPACING_HORIZONTAL

                    Last_Groupbox.ExpandedHeight = IIf(New_Height > Last_Groupbox.CaptionHeight, New_Height, Last_Groupbox.CaptionHeight)

                    ' A collapsed box only has its stored ExpandedHeight updated, so it opens
                    ' at the fitted size on the next expand.
                    If Last_Groupbox.Expanded = True Then
                        Last_Groupbox.Height = Last_Groupbox.ExpandedHeight
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Event handler for the ControlExpanding event
    ''' </summary>
    ''' <param name="sender">Reference to the expanding gCollapsableGroupBox</param>
    ''' <param name="delta">delta by which the control should be moved</param>
    ''' <remarks>used at runtime only</remarks>
    Public Sub ControlExpanding(ByVal sender As gCollapsableGroupBox, ByVal delta As Integer)
        ' When the location is fixed, boxes keep their positions and the last box is not
        ' refitted.
        If Not Me.m_Fixed_location Then
            Me.AutoScroll = False
            Dim vControl As System.Windows.Forms.Control
            Dim enumerator As IDictionaryEnumerator = Me.m_ControlList.GetEnumerator()

            'All groupboxes
            While enumerator.MoveNext()

                vControl = DirectCast(enumerator.Value, System.Windows.Forms.Control)

                ' only interesed in the panels after this one
                If vControl.Top > sender.Top Then
                    ' move it down
                    vControl.Top += delta
                End If

            End While
        End If
    End Sub

    ''' <summary>
    ''' Event handler for the ControlCollapsing event
    ''' </summary>
    ''' <param name="sender">Reference to the collapsing gCollapsableGroupBox</param>
    ''' <param name="delta">delta by which the control should be moved</param>
    ''' <remarks>used at runtime only</remarks>
    Public Sub ControlCollapsing(ByVal sender As gCollapsableGroupBox, ByVal delta As Integer)
        If Not Me.m_Fixed_location Then
            ' user has changed the section N (could be collapsing the section)
            ' move section N+1 up as appropriate
            Dim vControl As System.Windows.Forms.Control
            Dim enumerator As IDictionaryEnumerator = Me.m_ControlList.GetEnumerator()

            'All groupboxes
            While enumerator.MoveNext()

                vControl = DirectCast(enumerator.Value, System.Windows.Forms.Control)

                ' only interesed in the panels after this one
                If vControl.Top > sender.Top Then
                    ' move it up
                    vControl.Top -= delta
                End If

            End While

            Me.AutoSize_last_GroupBox(sender)
        End If

    End Sub

    ''' <summary>
    ''' Event handler for the ControlExpanded event
    ''' </summary>
    ''' <param name="sender">Reference to the expanded gCollapsableGroupBox</param>
    ''' <remarks>used at runtime only</remarks>
    Public Sub ControlExpanded(ByVal sender As gCollapsableGroupBox, ByVal Resize_reqd As Boolean)
        If Not Me.m_Fixed_location Then

            Me.AutoScroll = False

            'change positions of the controls which are placed below
            If Resize_reqd = True Then

                Dim vControl As System.Windows.Forms.Control
                Dim enumerator As IDictionaryEnumerator = Me.m_ControlList.GetEnumerator()

                'All groupboxes
                While enumerator.MoveNext()

                    vControl = DirectCast(enumerator.Value, System.Windows.Forms.Control)

                    ' only interesed in the panels after this one
                    If vControl.Top > sender.Top Then
                        ' move it down
                        vControl.Top += sender.ExpandedHeight - sender.CaptionHeight
                    End If
                End While

            End If

            Me.AutoSize_last_GroupBox(sender)

            Me.AutoScroll = True

        End If
    End Sub

    ''' <summary>
    ''' Event handler for the ControlCollapsed event
    ''' </summary>
    ''' <param name="sender">Reference to the collapsed gCollapsableGroupBox</param>
    ''' <remarks>used at runtime only</remarks>
    Public Sub ControlCollapsed(ByVal sender As gCollapsableGroupBox, ByVal Resize_reqd As Boolean)
        If Not Me.m_Fixed_location Then
            ' change positions of the controls which are placed below

            If Resize_reqd = True Then

                Dim vControl As System.Windows.Forms.Control
                Dim enumerator As IDictionaryEnumerator = Me.m_ControlList.GetEnumerator()

                'All groupboxes
                While enumerator.MoveNext()

                    vControl = DirectCast(enumerator.Value, System.Windows.Forms.Control)

                    ' only interesed in the panels after this one
                    If vControl.Top > sender.Top Then
                        ' move it up
                        vControl.Top -= (sender.ExpandedHeight - sender.CaptionHeight)
                    End If
                End While

            End If

            Me.AutoSize_last_GroupBox(sender)

        End If
    End Sub


    Public Sub ExpandAll()

        Dim enumerator As IDictionaryEnumerator = Me.m_ControlList.GetEnumerator()

        While enumerator.MoveNext()
            ' Expand raises events that move other boxes while this loop runs. The enumerator
            ' stays valid because only Top changes, not the list. A handler that adds or
            ' removes boxes here would make MoveNext throw.
            DirectCast(enumerator.Value, gCollapsableGroupBox).Expand()
        End While

    End Sub

    Public Sub CollapseAll()

        Dim enumerator As IDictionaryEnumerator = Me.m_ControlList.GetEnumerator()

        While enumerator.MoveNext()
            DirectCast(enumerator.Value, gCollapsableGroupBox).Collapse()
        End While

    End Sub

End Class ' gCollapsableGroupBoxList

Public Class gCollapsableGroupBoxListComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        ' compare the vertical location of each group box to determine order
        ' in the list
        Dim panel1 As gCollapsableGroupBox = DirectCast(x, gCollapsableGroupBox)
        Dim panel2 As gCollapsableGroupBox = DirectCast(y, gCollapsableGroupBox)

        Dim result As Integer = 0

        ' Boxes with equal Top compare as 0. Arguments that are not gCollapsableGroupBox make
        ' DirectCast throw.
        If panel1.Top < panel2.Top Then
            ' panel1 is before panel2
            result = -1
        End If

        If panel1.Top > panel2.Top Then
            ' panel1 is after panel2
            result = 1
        End If

        Return result

    End Function

End Class
