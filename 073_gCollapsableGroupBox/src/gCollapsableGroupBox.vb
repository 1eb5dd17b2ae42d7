' Implements a collapsible group box that paints its own caption band, control box and pane
' background, and animates between an expanded height and a height equal to the caption. A left
' click in the caption band calls Collapse or Expand, which go through Toggle_state; that method
' either runs Quick_toggle at once or starts Timer1, whose Animation_Tick handler moves Height one
' step per tick. Both paths share m_GroupState, m_ControlHeight, m_TransitionSizeDelta and
' m_TransitionAlphaChannel, and m_GroupState must be Ready before another toggle is accepted.
' OnPaint picks one of four caption drawing routines, and each of them places its text through
' Draw_caption.
Option Explicit On
Option Infer Off
Imports System.Drawing.Drawing2D
Imports System.ComponentModel


''' <summary>
''' SimpleGroupBox control.
''' </summary>
<Designer(GetType(gCollapsableGroupBoxDesigner)), _
DesignTimeVisible(True)> _
Public Class gCollapsableGroupBox


    ' define state and caption style
    Enum CaptionStyleEnum
        ''' <summary>
        ''' Selects the caption drawing routine in OnPaint; None and any unlisted value both go to
        ''' Draw_caption_with_no_style.
        ''' </summary>
        Normal = 0
        FlatLine = 1
        WrapAroundLine = 2
        None = 3
    End Enum
    ''' <summary>
    ''' User paints with the colors held in this control's properties; Professional paints with
    ''' ProfessionalColors values and ignores the caption and pane color properties.
    ''' </summary>
    Enum RenderMode
        User = 0
        Professional = 1
    End Enum
    ''' <summary>
    ''' Used by Draw_caption to shift the measured text within the rectangle it is given, and by the
    ''' flat-line and no-style routines to decide which side gets the control box.
    ''' </summary>
    Enum CaptionTextAlignment
        Left = 0
        Middle = 1
        Right = 2
    End Enum
    Enum ControlBoxAlignment
        Left = 0
        Right = 1
    End Enum
    ''' <summary>
    ''' Image draws bitmaps only in the Normal caption style; Triangle and PlusMinus are drawn with
    ''' the caption text color; None draws no control box.
    ''' </summary>
    Enum ControlBoxStyleEnum
        Image = 0
        Triangle = 1
        PlusMinus = 2
        None = 3
    End Enum
    ''' <summary>
    ''' NoWrap sets StringFormatFlags.NoWrap in Draw_caption; Wrap leaves the default format flags,
    ''' so long captions may break onto more lines within the caption rectangle.
    ''' </summary>
    Enum FormatFlag
        NoWrap = 0
        Wrap = 1
    End Enum
    ''' <summary>
    ''' Expanding and Collapsing last for the whole transition; OnMouseDown, Expand and Collapse act
    ''' only in Ready, so a transition cannot be restarted before it ends.
    ''' </summary>
    Enum GroupState
        Expanding = 0
        Collapsing = 1
        Ready = 2
    End Enum
    ''' <summary>
    ''' Height of the caption band and also the height the control shrinks to when collapsed.
    ''' </summary>
    Dim m_CaptionHeight As Integer = 25 ' height of caption
    ''' <summary>
    ''' Height to restore on expand; Toggle_state overwrites it with the current Height each time a
    ''' collapse starts.
    ''' </summary>
    Dim m_ControlHeight As Integer = 10 ' height of control
    ''' <summary>
    ''' Pixels moved per animation tick; it grows by 12 each tick, and at the last tick it holds the
    ''' final partial step that the events report.
    ''' </summary>
    Dim m_TransitionSizeDelta As Integer = 0
    ''' <summary>
    ''' Fade alpha that rises by 10 per tick and stops at 250, because a step that would reach 255
    ''' adds zero instead.
    ''' </summary>
    Dim m_TransitionAlphaChannel As Integer = 0
    ''' <summary>
    ''' Radius of the rounded caption corners; the setter clamps negatives to zero, and zero makes
    ''' the drawing code skip its arcs.
    ''' </summary>
    Dim m_CaptionCurveRadius As Integer = 7
    Dim m_Caption_can_highlight As Boolean = False
    Dim m_MinCaptionHeight As Integer = 25
    ''' <summary>
    ''' Current settled state, changed only when a transition finishes.
    ''' </summary>
    Dim m_Expanded As Boolean = True
    ''' <summary>
    ''' True while the pointer is over the caption and highlighting is enabled; it selects the
    ''' highlight text color and the highlighted control box images.
    ''' </summary>
    Dim m_IsCaptionHighlighted As Boolean = False
    Dim m_PaneTopLeftColor As Color = Color.White
    Dim m_PaneBottomRightColor As Color = Color.FromArgb(214, 223, 247)
    Dim m_PaneOutlineColor As Color = Color.White
    ''' <summary>
    ''' Grayscale attributes built in Load and used to draw the header image when the control is
    ''' disabled.
    ''' </summary>
    Dim m_GrayAttributes As System.Drawing.Imaging.ImageAttributes
    Dim m_GrayMatrix As System.Drawing.Imaging.ColorMatrix
    Dim m_AnimationTime As Integer = 100
    ''' <summary>
    ''' One tooltip for the whole control; it is switched on only while the pointer is over the
    ''' caption.
    ''' </summary>
    Dim m_Tooltip As New ToolTip
    Dim m_Can_toggle As Boolean = True
    Dim m_ShowTooltips As Boolean = True
    Dim m_IsAnimated As Boolean = False
    ''' <summary>
    ''' Guards against a second toggle while Timer1 is still running.
    ''' </summary>
    Private m_GroupState As GroupState = GroupState.Ready
    Private m_Draw_ControlBox As Boolean = False

    ''' <summary>
    ''' The four control box bitmaps start as Nothing; Draw_control_box_image returns zero width for
    ''' a missing one, while the setters replace Nothing with a 1x1 bitmap.
    ''' </summary>
    Private m_CollapsedImage As Bitmap = Nothing
    Private m_CollapsedImage_highlighted As Bitmap = Nothing
    Private m_ExpandedImage As Bitmap = Nothing
    Private m_ExpandedImage_highlighted As Bitmap = Nothing
    Private m_CaptionLeftColor As Color = Color.White
    Private m_CaptionRightColor As Color = Color.FromArgb(198, 210, 248)
    Private m_CaptionTextColor As Color = Color.FromArgb(33, 93, 198)
    Private m_CaptionTextHighlightColor As Color = Color.FromArgb(66, 142, 255)
    Private m_CaptionText As String = "Collapsable GroupBox"
    Private m_CaptionFont As New System.Drawing.Font("Microsoft Sans Serif", 8, FontStyle.Bold)
    Private m_CaptionColor As System.Drawing.Color = Color.FromArgb(198, 210, 248)
    ''' <summary>
    ''' Optional header image drawn at the top left in the Normal caption style; when set, the
    ''' caption shape is pushed down by m_ImageOffsetY.
    ''' </summary>
    Private m_HeaderImage As System.Drawing.Image
    Private m_CaptionStyle As CaptionStyleEnum = CaptionStyleEnum.Normal

    Private m_TooltipText As String = String.Empty
    Private m_BorderStyle As System.Windows.Forms.Border3DStyle = Border3DStyle.Flat
    Private m_Draw_border As Boolean = False
    Private m_ControlBoxStyle As ControlBoxStyleEnum = ControlBoxStyleEnum.PlusMinus
    Private m_CaptionTextAlign As CaptionTextAlignment = CaptionTextAlignment.Left
    Private m_CaptionFormatFlag As FormatFlag = FormatFlag.NoWrap

    ''' <summary>
    ''' Vertical offset applied to the caption shape, control box and text, only when a header image
    ''' is set.
    ''' </summary>
    Private m_ImageOffsetY As Integer = 10
    Private m_UseFading As Boolean = False
    Private m_RenderMode As RenderMode = RenderMode.User
    ''' <summary>
    ''' When False, the pane is filled with a single color instead of a gradient.
    ''' </summary>
    Private m_Use_Panel_gradient As Boolean = True
    ''' <summary>
    ''' Set by the SuspendLayout overload and cleared by both ResumeLayout overloads; while True,
    ''' OnPaintBackground skips the pane gradient.
    ''' </summary>
    Private m_SuspendLayout As Boolean = False
    ''' <summary>
    ''' When True, Quick_toggle turns AutoSize on after expanding and off after collapsing.
    ''' </summary>
    Private m_DynamicControl As Boolean = False

    ''' <summary>
    ''' The Resize_reqd argument is True when raised from Quick_toggle and False when raised at the
    ''' end of an animation; the delta argument of the step handlers is the pixel change of that
    ''' tick.
    ''' </summary>
    Public Delegate Sub GroupBoxCollapsedHandler(ByVal sender As gCollapsableGroupBox, ByVal Resize_reqd As Boolean)
    Public Delegate Sub GroupBoxCollapsingHandler(ByVal sender As gCollapsableGroupBox, ByVal delta As Integer)
    Public Delegate Sub GroupBoxExpandedHandler(ByVal sender As gCollapsableGroupBox, ByVal Resize_reqd As Boolean)
    Public Delegate Sub GroupBoxExpandingHandler(ByVal sender As gCollapsableGroupBox, ByVal delta As Integer)

    ''' <summary>
    ''' The Collapsing and Expanding events fire once per animation tick, including the tick that
    ''' reaches the final height; the Collapsed and Expanded events fire once per completed toggle.
    ''' </summary>
    Public Event GroupBoxCollapsing As GroupBoxCollapsingHandler
    Public Event GroupBoxCollapsed As GroupBoxCollapsedHandler
    Public Event GroupBoxExpanding As GroupBoxCollapsingHandler
    Public Event GroupBoxExpanded As GroupBoxExpandedHandler

    ''' <summary>
    ''' Consturctor.
    ''' </summary>
    Public Sub New()
        ' Sets paint styles before the first paint: UserPaint and AllPaintingInWmPaint send all
        ' drawing through OnPaintBackground and OnPaint, DoubleBuffer reduces flicker during
        ' animation, and ResizeRedraw repaints the caption shapes on every resize.
        MyBase.New()


        'This call is required by the Windows.Forms Form Designer.
        Me.InitializeComponent()

        'This ensures that the base class renders the background color properly
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' SupportsTransparentBackColor must be enabled before Load assigns Color.Transparent,
        ' because a control without this style rejects a transparent BackColor.
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.ContainerControl, True)
        ' This color is replaced by Color.Transparent in Load, so the pane look comes from the
        ' background painting instead.
        BackColor = Color.FromArgb(214, 223, 247)
    End Sub

    ''' <summary>
    ''' Right/dark GRADIENT color of caption.
    ''' </summary>
    <Category("Caption"), _
    DefaultValue(GetType(Color), "198, 210, 248"), _
    Description("Determines the ending (dark) color of the caption gradient fill.")> _
    Public Property CaptionRightColor() As Color
        Get
            Return Me.m_CaptionRightColor
        End Get
        Set(ByVal Value As Color)
            Me.m_CaptionRightColor = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The offset is used by Draw_caption_normal_style only while Image is not Nothing.
    ''' </summary>
    <Category("Caption"), _
    DefaultValue(10), _
    Description("Offset for image above the caption.")> _
    Public Property ImageOffset() As Integer
        Get
            Return Me.m_ImageOffsetY
        End Get
        Set(ByVal Value As Integer)
            Me.m_ImageOffsetY = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Used only by Draw_caption_normal_style, and only when DrawBorder is True, for the 3D frame
    ''' around the pane area below the caption.
    ''' </summary>
    <Category("Appearance"), _
    DefaultValue(GetType(Border3DStyle), "Border3DStyle.Flat"), _
    Description("Determines the border style.")> _
    Public Property BorderStyle() As Border3DStyle
        Get
            Return Me.m_BorderStyle
        End Get
        Set(ByVal Value As Border3DStyle)
            Me.m_BorderStyle = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Caption"), _
    DefaultValue(GetType(CaptionTextAlignment), "CaptionTextAlignment.Left"), _
    Description("Determines the Caption Text Alignment.")> _
    Public Property CaptionTextAlign() As CaptionTextAlignment
        Get
            Return Me.m_CaptionTextAlign
        End Get
        Set(ByVal Value As CaptionTextAlignment)
            Me.m_CaptionTextAlign = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Caption"), _
    DefaultValue(GetType(FormatFlag), "FormatFlag.NoWrap"), _
    Description("Format flags for Caption Text.")> _
    Public Property CaptionFormatFlag() As FormatFlag
        Get
            Return Me.m_CaptionFormatFlag
        End Get
        Set(ByVal Value As FormatFlag)
            Me.m_CaptionFormatFlag = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Appearance"), _
    DefaultValue(False), _
    Description("Specify whether to draw a border or not.")> _
    Public Property DrawBorder() As Boolean
        Get
            Return Me.m_Draw_border
        End Get
        Set(ByVal Value As Boolean)
            Me.m_Draw_border = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Left/light GRADIENT color of caption.
    ''' </summary>
    <Category("Caption"), _
    DefaultValue(GetType(Color), "255,255,255"), _
    Description("Determines the starting (light) color of the caption gradient fill.")> _
    Public Property CaptionLeftColor() As Color
        Get
            Return Me.m_CaptionLeftColor
        End Get
        Set(ByVal Value As Color)
            Me.m_CaptionLeftColor = Value
            Me.Invalidate()
        End Set
    End Property


    ''' <summary>
    ''' Height of caption.
    ''' </summary>
    <Category("Caption"), _
    DefaultValue(25), _
    Description("Height of caption.")> _
    Public Property CaptionHeight() As Integer
        Get
            Return Me.m_CaptionHeight
        End Get
        Set(ByVal Value As Integer)
            ' Children are shifted by the difference before the new height is stored, because
            ' CaptionHeight still returns the old value here; for example, going from 25 to 35
            ' moves every direct child down by 10 pixels, and going back moves them up by 10.
            Me.Reposition_child_controls(Value - CaptionHeight)
            Me.m_CaptionHeight = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Curve radius.
    ''' </summary>
    <Category("Caption"), _
    DefaultValue(7), _
    Description("Caption curve radius.")> _
    Public Property CaptionCurveRadius() As Integer
        Get
            Return Me.m_CaptionCurveRadius
        End Get
        Set(ByVal Value As Integer)
            ' Negative radii are stored as zero, so the arc drawing in the caption routines is
            ' skipped instead of being given a negative size.
            If Value < 0 Then
                Me.m_CaptionCurveRadius = 0
            Else
                Me.m_CaptionCurveRadius = Value
            End If
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Caption text.
    ''' </summary>
    <Category("Caption"), _
    DefaultValue(""), _
    Description("Caption text."), _
    Localizable(True)> _
    Public Property CaptionText() As String
        Get
            Return Me.m_CaptionText
        End Get
        Set(ByVal Value As String)
            Me.m_CaptionText = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Pane outline color.
    ''' </summary>
    <Category("Appearance"), _
    DefaultValue(GetType(Color), "255, 255, 255"), _
    Description("Pane Outline color.")> _
    Public Property PaneOutlineColor() As Color
        Get
            Return Me.m_PaneOutlineColor
        End Get
        Set(ByVal Value As Color)
            Me.m_PaneOutlineColor = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Pane render mode
    ''' </summary>
    <Category("Appearance"), _
    DefaultValue(GetType(RenderMode), "user"), _
    Description("Pane render mode.")> _
    Public Property PaneRenderMode() As RenderMode
        Get
            Return Me.m_RenderMode
        End Get
        Set(ByVal Value As RenderMode)
            Me.m_RenderMode = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Appearance"), _
    DefaultValue(GetType(RenderMode), "user"), _
    Description("Pane render mode.")> _
    Public Property PaneUsesGradient() As Boolean
        Get
            Return Me.m_Use_Panel_gradient
        End Get
        Set(ByVal Value As Boolean)
            Me.m_Use_Panel_gradient = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Pane Top Left color.
    ''' </summary>
    <Category("Appearance"), _
    DefaultValue(GetType(Color), "255, 255, 255"), _
    Description("Pane Top Left color.")> _
    Public Property PaneTopLeftColor() As Color
        Get
            Return Me.m_PaneTopLeftColor
        End Get
        Set(ByVal Value As Color)
            Me.m_PaneTopLeftColor = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Pane Bottom Right color.
    ''' </summary>
    <Category("Appearance"), _
    DefaultValue(GetType(Color), "214, 223, 247"), _
    Description("Pane Bottom Right color.")> _
    Public Property PaneBottomRightColor() As Color
        Get
            Return Me.m_PaneBottomRightColor
        End Get
        Set(ByVal Value As Color)
            Me.m_PaneBottomRightColor = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Color of caption text.
    ''' </summary>
    <Category("Caption"), _
    DefaultValue(GetType(Color), "33,93,198"), _
    Description("Caption text color.")> _
    Public Property CaptionTextColor() As Color
        Get
            Return Me.m_CaptionTextColor
        End Get
        Set(ByVal Value As Color)
            Me.m_CaptionTextColor = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Caption"), _
    DefaultValue(GetType(Color), "66, 142, 255"), _
    Description("Caption text color when the mouse is hovering over it.")> _
    Public Property CaptionTextHighlightColor() As Color
        Get
            Return Me.m_CaptionTextHighlightColor
        End Get
        Set(ByVal Value As Color)
            Me.m_CaptionTextHighlightColor = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Caption highlight during MouseMove.
    ''' </summary>
    <Category("Caption"), _
    DefaultValue(GetType(Boolean), "False"), _
    Description("Caption supports highlight text colour during MouseOver.")> _
    Public Property CaptionSupportsHighlight() As Boolean
        Get
            Return Me.m_Caption_can_highlight
        End Get
        Set(ByVal Value As Boolean)
            Me.m_Caption_can_highlight = Value
            Me.Invalidate()
        End Set
    End Property

    <Category("Caption"), _
    DefaultValue(GetType(Image), "Nothing"), _
    Description("Image to be shown in Header")> _
      Public Property Image() As Image
        Get
            Return m_HeaderImage
        End Get
        Set(ByVal value As Image)
            ' Returns before Invalidate when both the old and the new image are Nothing, because
            ' that assignment changes nothing.
            If m_HeaderImage Is Nothing And value Is Nothing Then Exit Property
            m_HeaderImage = value
            Me.Invalidate()
        End Set
    End Property

    <Category("Control Box"), _
    Description("Image of Collapsed control box")> _
      Public Property CollapsedImage() As Bitmap
        Get
            Return Me.m_CollapsedImage
        End Get
        Set(ByVal value As Bitmap)
            ' A Nothing value is stored as a 1x1 bitmap, so Draw_control_box_image still draws
            ' something and reports a width of 1 instead of 0. The other three image setters below
            ' follow the same rule.
            If value Is Nothing Then
                Me.m_CollapsedImage = New Bitmap(1, 1)
            Else
                Me.m_CollapsedImage = value
            End If
            Me.Invalidate()
        End Set
    End Property
    <Category("Control Box"), _
    Description("Image of Expanded Control Box")> _
    Public Property ExpandedImage() As Bitmap
        Get
            Return Me.m_ExpandedImage
        End Get
        Set(ByVal value As Bitmap)
            If value Is Nothing Then
                Me.m_ExpandedImage = New Bitmap(1, 1)
            Else
                Me.m_ExpandedImage = value
            End If
            Me.Invalidate()
        End Set
    End Property
    <Category("Control Box"), _
    Description("Image of Collapsed Control Box when highlighted")> _
    Public Property CollapsedHighlightImage() As Bitmap
        Get
            Return Me.m_CollapsedImage_highlighted
        End Get
        Set(ByVal value As Bitmap)
            If value Is Nothing Then
                Me.m_CollapsedImage_highlighted = New Bitmap(1, 1)
            Else
                Me.m_CollapsedImage_highlighted = value
            End If
            Me.Invalidate()
        End Set
    End Property
    <Category("Control Box"), _
    Description("Image of Expanded Control Box when highlighted")> _
    Public Property ExpandedHighlightImage() As Bitmap
        Get
            Return Me.m_ExpandedImage_highlighted
        End Get
        Set(ByVal value As Bitmap)
            If value Is Nothing Then
                Me.m_ExpandedImage_highlighted = New Bitmap(1, 1)
            Else
                Me.m_ExpandedImage_highlighted = value
            End If
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' The font is used for both measuring and drawing in Draw_caption, so changing it changes how
    ''' the text is trimmed as well as how it looks.
    ''' </summary>
    <Category("Caption"), _
    Description("Caption Font.")> _
      Public Property CaptionFont() As Font
        Get
            Return Me.m_CaptionFont
        End Get
        Set(ByVal value As Font)
            Me.m_CaptionFont = value
            Me.Invalidate()
        End Set
    End Property


    ''' <summary>
    ''' Also the first Timer1 interval in milliseconds; values below 5 make every toggle immediate
    ''' even when Animated is True.
    ''' </summary>
    <Category("Behavior"), _
    DefaultValue(100), _
    Description("Time taken to Collapse or Expand")> _
      Public Property AnimationTime() As Integer
        Get
            Return Me.m_AnimationTime
        End Get
        Set(ByVal value As Integer)
            ' Changing this during a transition affects how Animation_Tick shortens the interval,
            ' but not the interval already set on the timer.
            Me.m_AnimationTime = value
        End Set
    End Property

    <Category("Behavior"), _
    DefaultValue(True), _
    Description("Can the user toggle between collapsed/expanded states.")> _
      Public Property CanToggle() As Boolean
        Get
            Return Me.m_Can_toggle
        End Get
        Set(ByVal value As Boolean)
            Me.m_Can_toggle = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Read at paint time only, so switching style needs just the Invalidate that follows.
    ''' </summary>
    <Category("Control Box"), _
      DefaultValue(GetType(ControlBoxStyleEnum), "ChevronStyleEnum.Image"), _
      Description("Control Box Style.")> _
    Public Property ControlBoxStyle() As ControlBoxStyleEnum
        Get
            Return Me.m_ControlBoxStyle
        End Get
        Set(ByVal value As ControlBoxStyleEnum)
            Me.m_ControlBoxStyle = value
            Invalidate()
        End Set
    End Property

    <Category("Caption"), _
      DefaultValue(GetType(CaptionStyleEnum), "CaptionStyleEnum.Normal"), _
      Description("Caption Style.")> _
      Public Property CaptionStyle() As CaptionStyleEnum
        Get
            Return Me.m_CaptionStyle
        End Get
        Set(ByVal value As CaptionStyleEnum)
            Me.m_CaptionStyle = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Has an effect only together with AnimationTime of at least 5 and a toggle that is not forced
    ''' to be quick.
    ''' </summary>
    <Category("Behavior"), _
    DefaultValue(False), _
    Description("Groupbox is animated during collapse/expand events.")> _
      Public Property Animated() As Boolean
        Get
            Return Me.m_IsAnimated
        End Get
        Set(ByVal value As Boolean)
            Me.m_IsAnimated = value
        End Set
    End Property

    ''' <summary>
    ''' Fading changes the alpha of child colors and of the stored pane colors while the animation
    ''' runs.
    ''' </summary>
    <Category("Behavior"), _
   DefaultValue(False), _
   Description("Groupbox is fades in/out during animated collapse/expand events.")> _
     Public Property AnimateWithFade() As Boolean
        Get
            Return Me.m_UseFading
        End Get
        Set(ByVal value As Boolean)
            Me.m_UseFading = value
        End Set
    End Property
    <Category("Behavior"), _
    DefaultValue(True), _
    Description("Show tooltips.")> _
      Public Property ShowTooltips() As Boolean
        Get
            Return Me.m_ShowTooltips
        End Get
        Set(ByVal Value As Boolean)
            Me.m_ShowTooltips = Value
            ' Turning tooltips off deactivates the tooltip at once; turning them on does not
            ' activate it, since OnMouseMove does that when the pointer next enters the caption.
            If Me.m_ShowTooltips = False Then Me.m_Tooltip.Active = False
        End Set
    End Property

    <Category("Behavior"), _
    Description("Tooltip Text")> _
     Public Property TooltipText() As String
        Get
            Return Me.m_TooltipText
        End Get
        Set(ByVal value As String)
            ' Only stores the text; the tooltip receives it through SetToolTip in Load.
            Me.m_TooltipText = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid but persisted, so a height set at design time is the one
    ''' restored by the first Expand.
    ''' </summary>
    <Browsable(False), _
    DesignOnly(True), _
    Description("Height of the control when expanded")> _
    Public Property ExpandedHeight() As Integer
        Get
            Return m_ControlHeight
        End Get
        Set(ByVal value As Integer)
            m_ControlHeight = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; the state changes only through Expand, Collapse and the transitions they start.
    ''' </summary>
    <Browsable(False), _
    DesignOnly(False), _
    Description("Expanded state of the GroupBox")> _
     Public ReadOnly Property Expanded() As Boolean
        Get
            Return Me.m_Expanded
        End Get
    End Property

    ''' <summary>
    ''' Read by Quick_toggle only, which is why the animated path never changes AutoSize.
    ''' </summary>
    Public Property DynamicControl() As Boolean
        Get
            Return m_DynamicControl
        End Get
        Set(ByVal value As Boolean)
            Me.m_DynamicControl = value
        End Set
    End Property

    ''' <summary>
    ''' Finishes setup once the control loads: it reserves the caption band for docked children,
    ''' prepares the grayscale attributes and tooltip, and builds a fallback background bitmap.
    ''' </summary>
    Private Sub gCollapsableGroupBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Docked child controls start below the caption band instead of covering it.
        Me.DockPadding.Top = m_CaptionHeight
        Me.BackColor = Color.Transparent
        ' Create the color matrix and set the grayscale
        ' color matrix's values.
        Me.m_GrayMatrix = New System.Drawing.Imaging.ColorMatrix
        ' Every output red, green and blue channel gets a third of each input channel, so each
        ' pixel becomes the average of its channels; for example, (90, 150, 210) becomes (150,
        ' 150, 150).
        Me.m_GrayMatrix.Matrix00 = 1 / 3
        Me.m_GrayMatrix.Matrix01 = 1 / 3
        Me.m_GrayMatrix.Matrix02 = 1 / 3
        Me.m_GrayMatrix.Matrix10 = 1 / 3
        Me.m_GrayMatrix.Matrix11 = 1 / 3
        Me.m_GrayMatrix.Matrix12 = 1 / 3
        Me.m_GrayMatrix.Matrix20 = 1 / 3
        Me.m_GrayMatrix.Matrix21 = 1 / 3
        Me.m_GrayMatrix.Matrix22 = 1 / 3

        ' Create image attributes.
        Me.m_GrayAttributes = New System.Drawing.Imaging.ImageAttributes

        ' Attach the color matrix to the image attributes object.
        Me.m_GrayAttributes.SetColorMatrix(Me.m_GrayMatrix, _
            Drawing.Imaging.ColorMatrixFlag.Default, _
            Drawing.Imaging.ColorAdjustType.Bitmap)

        ' SetColor tooltips
        Me.m_Tooltip.AutoPopDelay = 2000
        ' The tooltip stays inactive until the pointer is over the caption; OnMouseMove turns it
        ' on there and off over the pane.
        Me.m_Tooltip.InitialDelay = 500
        Me.m_Tooltip.ReshowDelay = 300
        If Me.m_ShowTooltips Then
            Me.m_Tooltip.SetToolTip(Me, Me.m_TooltipText)
            Me.m_Tooltip.Active = False
        End If


        ' A zero size would make the Bitmap constructor fail, so a square of caption height plus
        ' 20 is used instead, for example 45 by 45 with the default caption height of 25.
        Dim canvas_width As Integer = CInt(IIf(Me.Size.Width > 0, Me.Size.Width, Me.m_CaptionHeight + 20))
        Dim canvas_height As Integer = CInt(IIf(Me.Size.Height > 0, Me.Size.Height, Me.m_CaptionHeight + 20))
        Try

            ' If the control is exactly as tall as the caption, the pane rectangle has zero height
            ' and the gradient brush constructor throws, so the Catch leaves BackgroundImage
            ' unchanged.
            Dim canvas As Bitmap = New Bitmap(canvas_width, canvas_height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            Dim g As Graphics = Graphics.FromImage(canvas)
            Dim rectCaption As New RectangleF(0, 0, canvas_width, Me.m_CaptionHeight)
            Dim rectPane As New RectangleF(0, Me.m_CaptionHeight, canvas_width, canvas_height - Me.m_CaptionHeight)
            Dim backgroundbrsh As LinearGradientBrush = New LinearGradientBrush(rectPane, ProfessionalColors.StatusStripGradientBegin, ProfessionalColors.StatusStripGradientEnd, LinearGradientMode.Vertical)
            g.FillRectangle(New SolidBrush(Color.Transparent), rectCaption)
            g.FillRectangle(backgroundbrsh, rectPane)

            ' The bitmap is stretched to the control size; OnPaintBackground then paints the pane
            ' gradient over it unless layout is suspended.
            Me.BackgroundImage = canvas
            Me.BackgroundImageLayout = ImageLayout.Stretch
            g.Dispose()
        Catch
        End Try

    End Sub

    ' Causes control to be repainted.
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' Anti-aliasing here smooths the rounded caption path, arcs and triangles drawn by the
        ' style routines.
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias

        ' The disabled text color is the default; the enabled branch replaces it with the normal
        ' or the highlight color for the active render mode.
        Dim CaptionTextColor As Color = CType(IIf(Me.m_RenderMode = RenderMode.User, SystemColors.GrayText, ProfessionalColors.SeparatorDark), Color)
        If Me.Enabled = True Then
            Dim captioncolor As Color = CType(IIf(Me.m_RenderMode = RenderMode.User, Me.m_CaptionTextColor, ProfessionalColors.OverflowButtonGradientEnd), Color)
            Dim captionhighlightcolor As Color = CType(IIf(Me.m_RenderMode = RenderMode.User, Me.m_CaptionTextHighlightColor, ProfessionalColors.OverflowButtonGradientBegin), Color)
            CaptionTextColor = CType(IIf(Me.m_IsCaptionHighlighted = False, captioncolor, captionhighlightcolor), Color)
        End If
        ' The caption style decides both the caption drawing and the outline: Normal draws the
        ' pane outline here, WrapAroundLine draws its own frame, and FlatLine and None draw no
        ' frame.
        Select Case Me.CaptionStyle
            Case CaptionStyleEnum.Normal
                Draw_caption_normal_style(e.Graphics, CaptionTextColor)
                ' The side and bottom lines are drawn only when the pane is visible, meaning the
                ' control is taller than the caption.
                If Me.Height > Me.m_CaptionHeight Then
                    Dim outline_pen As Pen = New Pen(Me.m_PaneOutlineColor)
                    ' draw left line
                    e.Graphics.DrawLine(outline_pen, 0, Me.CaptionHeight, 0, Me.Height)
                    'draw right line
                    e.Graphics.DrawLine(outline_pen, Me.Width - 1, Me.CaptionHeight, Me.Width - 1, Me.Height)
                    'draw bottom
                    e.Graphics.DrawLine(outline_pen, 0, Me.Height - 1, Me.Width - 1, Me.Height - 1)
                    outline_pen.Dispose()


                End If
            Case CaptionStyleEnum.FlatLine
                Draw_caption_flat_line_style(e.Graphics, CaptionTextColor)
            Case CaptionStyleEnum.WrapAroundLine
                Draw_caption_wrap_around_line_style(e.Graphics, CaptionTextColor)
            Case CaptionStyleEnum.None
                Draw_caption_with_no_style(e.Graphics, CaptionTextColor)
            Case Else
                Draw_caption_with_no_style(e.Graphics, CaptionTextColor)
        End Select
    End Sub
    ''' <summary>
    ''' Fills the pane area below the caption with a vertical gradient; the caption band itself is
    ''' left to OnPaint.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        MyBase.OnPaintBackground(e)

        ' Skipped while this control's SuspendLayout flag is set, so the base background shows
        ' through.
        If Not m_SuspendLayout Then
            If Me.Height > Me.CaptionHeight Then

                Dim LGB As LinearGradientBrush
                Dim bounds As New Rectangle(0, Me.CaptionHeight, Me.Width, Me.Height - Me.CaptionHeight)
                If Me.m_RenderMode = RenderMode.User Then
                    ' Without a gradient, both ends use the top-left color, which gives a solid
                    ' fill.
                    Dim bottomrightcolor As Color = CType(IIf(m_Use_Panel_gradient, Me.m_PaneBottomRightColor, Me.m_PaneTopLeftColor), Color)
                    LGB = New LinearGradientBrush(bounds, Me.m_PaneTopLeftColor, bottomrightcolor, LinearGradientMode.Vertical)
                Else
                    ' In Professional mode, turning off the gradient makes both ends
                    ' StatusStripGradientEnd, which again gives a solid fill.
                    Dim bottomrightcolor As Color = CType(IIf(m_Use_Panel_gradient, ProfessionalColors.StatusStripGradientBegin, ProfessionalColors.StatusStripGradientEnd), Color)
                    LGB = New LinearGradientBrush(bounds, bottomrightcolor, ProfessionalColors.StatusStripGradientEnd, LinearGradientMode.Vertical)
                End If
                ' Speed is favoured here because the pane is refilled at every animation step.
                e.Graphics.SmoothingMode = SmoothingMode.HighSpeed
                e.Graphics.FillRectangle(LGB, bounds)
                LGB.Dispose()

            End If
        End If
    End Sub
    ''' <summary>
    ''' Tracks whether the pointer is over the caption band (Y up to CaptionHeight) to set the hand
    ''' cursor, highlight state and tooltip activity.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim last_result As Boolean = Me.m_IsCaptionHighlighted
        If e.Y <= Me.CaptionHeight Then
            If Me.m_Can_toggle Then Cursor.Current = Cursors.Hand
            If Me.m_Caption_can_highlight Then
                Me.m_IsCaptionHighlighted = True
            End If
            If Me.m_ShowTooltips Then
                Me.m_Tooltip.Active = True
            End If
        Else
            Cursor.Current = Cursors.Default
            Me.m_IsCaptionHighlighted = False
            Me.m_Tooltip.Active = False
        End If
        If Me.m_Caption_can_highlight Then
            ' Repaints only when the highlight state actually changes, so moving within the same
            ' band does not trigger repeated paints.
            If last_result <> Me.m_IsCaptionHighlighted Then Me.Invalidate()
        End If


    End Sub
    ''' <summary>
    ''' A toggle requires the left button, a point in the caption band, a Ready state and CanToggle;
    ''' otherwise the click is ignored.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        ' Determine whether the caption was clicked.

        If e.Button = MouseButtons.Left And _
            e.Y <= Me.CaptionHeight And _
            Me.m_GroupState = GroupState.Ready And _
            Me.m_Can_toggle Then

            If Me.m_Expanded Then
                ' Collapse the paneel.
                Me.Collapse()
            Else
                ' Expand the paneel.
                Me.Expand()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears a highlight left behind when the pointer exits the control without first moving over
    ''' the pane.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        If Me.m_IsCaptionHighlighted Then
            Me.m_IsCaptionHighlighted = False
            Cursor.Current = Cursors.Default
            If Me.m_Caption_can_highlight Then
                Me.Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides the base method by signature so that pane painting can be paused along with layout.
    ''' </summary>
    Public Overloads Sub SuspendLayout()
        MyBase.SuspendLayout()
        Me.m_SuspendLayout = True
    End Sub

    Public Overloads Sub ResumeLayout()
        MyBase.ResumeLayout()
        Me.m_SuspendLayout = False
    End Sub
    ''' <summary>
    ''' Unlike the parameterless overload, this one repaints when performLayout is True, so a pane
    ''' skipped during suspension gets drawn.
    ''' </summary>
    Public Overloads Sub ResumeLayout(ByVal performLayout As Boolean)
        MyBase.ResumeLayout(performLayout)
        Me.m_SuspendLayout = False
        If performLayout Then
            Me.Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' Does nothing if already expanded or while a transition is running.
    ''' </summary>
    Public Sub Expand()
        If Me.m_Expanded = False Then
            If Me.m_GroupState = GroupState.Ready Then
                Me.Toggle_state()
            End If
        End If
    End Sub
    Public Sub Collapse()
        If Me.m_Expanded = True Then
            If Me.m_GroupState = GroupState.Ready Then
                Me.Toggle_state()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Passing True forces an immediate collapse even when Animated is set; passing False behaves
    ''' like the parameterless Collapse.
    ''' </summary>
    Public Sub Collapse(ByVal Do_not_animate As Boolean)
        If Me.m_Expanded = True Then
            If Me.m_GroupState = GroupState.Ready Then
                Me.Toggle_state(Do_not_animate)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Marks the transition direction, suspends layout on all nested children, and then either
    ''' starts Timer1 or finishes at once. Collapsing first saves the current Height as the height
    ''' to restore on the next expand.
    ''' </summary>
    Private Sub Toggle_state(Optional ByVal Always_quick_toggle As Boolean = False)
        ' init expand/collapse vars
        If Me.m_Expanded Then
            Me.m_GroupState = GroupState.Collapsing
            Me.m_ControlHeight = Me.Height
        Else
            Me.m_GroupState = GroupState.Expanding
        End If

        ' Disable controls
        Me.Set_controls_state(Me, True)

        ' On the animated path, children stay suspended until Animation_Tick reaches its Ready
        ' branch; on the quick path they are resumed right after Quick_toggle.
        If Me.m_IsAnimated AndAlso Me.m_AnimationTime >= 5 AndAlso Not Always_quick_toggle Then
            Timer1.Interval = Me.m_AnimationTime
            Timer1.Enabled = True
        Else
            Me.Quick_toggle()
            Me.Set_controls_state(Me, False)
        End If
    End Sub

    ''' <summary>
    ''' Recurses through the whole control tree, so nested containers are suspended or resumed along
    ''' with direct children.
    ''' </summary>
    Private Sub Set_controls_state(ByVal Parent As Control, ByVal State As Boolean)
        For Each c As Control In Parent.Controls
            If State Then
                c.SuspendLayout()
            Else
                c.ResumeLayout()
            End If

            If c.HasChildren Then Me.Set_controls_state(c, State)
        Next
    End Sub
    ''' <summary>
    ''' Runs one animation step. The timer is stopped at the start and restarted at the end, so a
    ''' slow step cannot overlap the next tick. The tick after the final height is reached finds
    ''' state Ready and does the cleanup.
    ''' </summary>
    Private Sub Animation_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        If m_TransitionSizeDelta = 0 Then m_TransitionSizeDelta = 1
        ' The interval drops by a fifth of AnimationTime per tick until it is no longer above that
        ' fifth; with 100 ms it goes 100, 80, 60, 40, 20 and then stays at 20.
        If Timer1.Interval > Me.m_AnimationTime / 5 Then
            If (Timer1.Interval - Me.m_AnimationTime / 5) <= 0 Then
                Timer1.Interval = 1
            Else
                Timer1.Interval -= Me.m_AnimationTime / 5
            End If

        End If
        ' The step grows by 12 each tick, so movement speeds up; starting from 0 the steps are 13,
        ' 25, 37, 49, 61.
        Me.m_TransitionSizeDelta += 12
        Me.m_TransitionAlphaChannel += CInt(IIf(Me.m_TransitionAlphaChannel + 10 < 255, 10, 0))
        If Me.m_GroupState = GroupState.Expanding Then
            ' For example, expanding from 25 to 200 gives heights 38, 63, 100 and 149; the next
            ' step of 61 would overshoot, so the height is set to 200 and the reported delta
            ' becomes 51.
            If Me.Height + Me.m_TransitionSizeDelta < Me.m_ControlHeight Then
                If Me.m_UseFading Then
                    Me.Set_opacity(Me.m_TransitionAlphaChannel)
                    Me.Rework_gradient(Me.m_TransitionAlphaChannel)
                End If
                Me.Height = Me.Height + Me.m_TransitionSizeDelta
            Else
                If Me.m_UseFading Then
                    Me.Set_opacity(255)
                    Me.Rework_gradient(255)
                End If
                Me.m_TransitionAlphaChannel = 0
                ' The delta is recomputed as the remaining gap, so the Expanding event for the
                ' last tick reports the real pixel change.
                Me.m_TransitionSizeDelta = Me.m_ControlHeight - Me.Height
                Me.Height = Me.m_ControlHeight
                Me.m_Expanded = True
                Me.m_GroupState = GroupState.Ready
            End If
            Me.Ensure_visible()
            RaiseEvent GroupBoxExpanding(Me, Me.m_TransitionSizeDelta)
            Timer1.Enabled = True
        ElseIf Me.m_GroupState = GroupState.Collapsing Then
            ' For example, collapsing from 200 with a caption of 25 gives heights 187, 162, 125
            ' and 76; the next step of 61 would go below 25, so the height is set to 25 and the
            ' delta becomes 51.
            If Me.Height - Me.m_TransitionSizeDelta > Me.CaptionHeight Then
                If Me.m_UseFading Then
                    Me.Set_opacity(Me.m_TransitionAlphaChannel)
                    ' Children fade using 255 minus alpha inside Set_opacity, and the pane colors
                    ' get the same decreasing alpha here.
                    Me.Rework_gradient((255 - Me.m_TransitionAlphaChannel))
                End If
                Me.Height = Me.Height - Me.m_TransitionSizeDelta
            Else
                Me.m_TransitionAlphaChannel = 0
                If Me.m_UseFading Then
                    Me.Set_opacity(0)
                    Me.Rework_gradient(0)
                End If
                ' The sign is flipped so the reported delta is the positive distance just
                ' collapsed.
                Me.m_TransitionSizeDelta = (Me.CaptionHeight - Me.Height) * -1
                Me.Height = Me.CaptionHeight
                Me.m_Expanded = False
                Me.m_GroupState = GroupState.Ready
            End If
            Me.Ensure_visible()
            RaiseEvent GroupBoxCollapsing(Me, Me.m_TransitionSizeDelta)
            Timer1.Enabled = True
        ElseIf Me.m_GroupState = GroupState.Ready Then
            Timer1.Enabled = False
            Me.m_TransitionSizeDelta = 0
            Me.Set_controls_state(Me, False)
            If Me.Expanded Then
                RaiseEvent GroupBoxExpanded(Me, False)
            Else
                RaiseEvent GroupBoxCollapsed(Me, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaces the alpha of the stored pane colors, so the faded values persist and are what the
    ''' pane color properties return afterwards.
    ''' </summary>
    Private Sub Rework_gradient(ByVal Base_color As Integer)
        Me.m_PaneBottomRightColor = Color.FromArgb(Base_color, Me.m_PaneBottomRightColor)
        Me.m_PaneTopLeftColor = Color.FromArgb(Base_color, Me.m_PaneTopLeftColor)
        Me.m_PaneOutlineColor = Color.FromArgb(Base_color, Me.m_PaneOutlineColor)

    End Sub
    ''' <summary>
    ''' While collapsing, children get alpha 255 minus the value; while expanding, they get the
    ''' value itself. In Ready state nothing changes. Only direct children are touched.
    ''' </summary>
    Private Sub Set_opacity(ByVal opacity As Integer) ' 0 - 255
        For Each c As Control In Me.Controls
            Try
                If Me.m_GroupState = GroupState.Collapsing Then
                    ' Transparent back colors are left alone. An exception from any color setter,
                    ' such as a control that does not accept a translucent back color, is
                    ' swallowed so the loop goes on to the next child.
                    If Not c.BackColor.ToArgb = Color.Transparent.ToArgb Then c.BackColor = Color.FromArgb(255 - opacity, c.BackColor)
                    c.ForeColor = Color.FromArgb(255 - opacity, c.ForeColor)
                ElseIf Me.m_GroupState = GroupState.Expanding Then
                    If Not c.BackColor.ToArgb = Color.Transparent.ToArgb Then c.BackColor = Color.FromArgb(opacity, c.BackColor)
                    c.ForeColor = Color.FromArgb(opacity, c.ForeColor)
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' When collapsed, children whose Top lies above the caption bottom are hidden; every other
    ''' child, and all children when expanded, are set Visible.
    ''' </summary>
    Private Sub Ensure_visible()

        For Each c As Control In Me.Controls
            c.Visible = CBool(IIf(c.Top < Me.CaptionHeight And Not Me.Expanded, False, True))
        Next
    End Sub

    ''' <summary>
    ''' Jumps straight to the end state of the current transition, restoring full or zero alpha,
    ''' sets the height, marks the group Ready and raises the completed event with Resize_reqd True.
    ''' </summary>
    Private Sub Quick_toggle()
        If Me.m_GroupState = GroupState.Expanding Then
            ' ensure that the group is fully expanded 
            Me.Set_opacity(255)
            Me.Rework_gradient(255)
            Me.m_TransitionAlphaChannel = 0
            ' AutoSize is switched on before Height is set, so with DynamicControl the auto-sizing
            ' may decide the final height.
            If Me.m_DynamicControl Then Me.AutoSize = True
            Me.Height = Me.m_ControlHeight
            Me.m_Expanded = True
            Me.m_GroupState = GroupState.Ready
            Me.Ensure_visible()
            RaiseEvent GroupBoxExpanded(Me, True)
        ElseIf Me.m_GroupState = GroupState.Collapsing Then
            ' Ensure that the group is fully collapsed.
            Me.Set_opacity(0)
            Me.m_TransitionAlphaChannel = 0
            Me.Rework_gradient(0)
            If Me.m_DynamicControl Then Me.AutoSize = False
            Me.Height = Me.CaptionHeight
            Me.m_Expanded = False
            Me.m_GroupState = GroupState.Ready
            Me.Ensure_visible()
            RaiseEvent GroupBoxCollapsed(Me, True)
        End If
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Moves each direct child by the same vertical offset; a zero offset returns at once.
    ''' </summary>
    Private Sub Reposition_child_controls(ByVal Offset As Integer)
        If Offset = 0 Then Exit Sub
        For Each C As Control In Me.Controls
            C.Top += Offset
        Next
    End Sub

    ''' <summary>
    ''' Measures the caption within the given rectangle, aligns it horizontally, draws it and
    ''' returns the rectangle the text uses, so callers can place lines next to it. For example,
    ''' with a 200 pixel wide rectangle and 80 pixel wide text, Middle moves it 60 pixels right and
    ''' Right moves it 120.
    ''' </summary>
    Private Function Draw_caption(ByVal g As Graphics, ByVal rect As RectangleF, ByVal Caption_color As Color) As RectangleF
        Dim sf As New StringFormat
        sf.Trimming = StringTrimming.EllipsisCharacter
        If Me.m_CaptionFormatFlag = FormatFlag.NoWrap Then sf.FormatFlags = StringFormatFlags.NoWrap
        ' The measurement uses the same trimming and wrap flags as the drawing, so the returned
        ' width matches what is drawn.
        Dim SZ As SizeF = g.MeasureString(Me.CaptionText, Me.CaptionFont, New SizeF(rect.Width, rect.Height), sf)
        Dim Xpos As Single = rect.Left
        If Me.m_CaptionTextAlign = CaptionTextAlignment.Right Then
            Xpos += (rect.Width - SZ.Width)
        ElseIf Me.m_CaptionTextAlign = CaptionTextAlignment.Middle Then
            Xpos += ((rect.Width / 2) - (SZ.Width / 2))
        End If
        Dim New_rect As New RectangleF(Xpos, rect.Top, SZ.Width, rect.Height)
        If Me.Enabled = True Then
            g.DrawString(Me.CaptionText, Me.CaptionFont, New SolidBrush(Caption_color), New_rect, sf)
        Else
            ' A disabled control draws embossed gray text and ignores the color passed in.
            ControlPaint.DrawStringDisabled(g, Me.CaptionText, Me.CaptionFont, SystemColors.GrayText, New_rect, sf)
        End If
        Return New_rect
    End Function
    ''' <summary>
    ''' Draws the caption text near the top and a rounded frame of the outline color around the
    ''' whole control, leaving a gap where the text is. Line_path runs from the text's right end
    ''' around the right side and bottom; Empty_line runs up the left side back to the text's left
    ''' edge.
    ''' </summary>
    Private Sub Draw_caption_wrap_around_line_style(ByVal g As Graphics, ByVal Caption_color As Color)
        Dim Line_path As New GraphicsPath
        Dim Empty_line As New GraphicsPath
        Dim BorderOffset As Integer = 1
        ' With the default radius of 7, the text starts 13 pixels in from each side and 5 pixels
        ' down.
        Dim Xoff As Single = Me.m_CaptionCurveRadius + BorderOffset + 5
        Dim Yoff As Single = 5
        Dim Cheight As Single = Me.m_CaptionHeight
        Dim Cwidth As Single = Me.Width - (Xoff * 2)
        Dim Drect As RectangleF = Me.Draw_caption(g, New RectangleF(Xoff, Yoff, Cwidth, Cheight), Caption_color)

        ' justify y
        Dim ary As Single = Drect.Top + 5


        ' The top-right segment is added only when there is room between the text and the corner
        ' arc.
        If Drect.Right + BorderOffset < Me.Width - (Me.m_CaptionCurveRadius * 2) Then
            Line_path.AddLine(Drect.Right + BorderOffset, ary, Me.Width - (Me.m_CaptionCurveRadius * 2), ary)
        End If
        If Me.m_CaptionCurveRadius > 0 Then
            Line_path.AddArc(Me.Width - (Me.m_CaptionCurveRadius * 2), ary, m_CaptionCurveRadius * 2, ary + (Me.m_CaptionCurveRadius * 2), 270, 90)
        End If

        ' When collapsed, the frame closes at the caption bottom instead of the control bottom.
        If Me.m_Expanded Then
            Line_path.AddLine(Me.Width - BorderOffset, Me.m_CaptionCurveRadius + ary, Me.Width - BorderOffset, Me.Height - BorderOffset)
            Line_path.AddLine(Me.Width - BorderOffset, Me.Height - BorderOffset, BorderOffset, Me.Height - BorderOffset)
            Empty_line.AddLine(BorderOffset, Me.Height - BorderOffset, BorderOffset, Me.m_CaptionCurveRadius + ary + 2)
        Else
            Line_path.AddLine(Me.Width - BorderOffset, Me.m_CaptionCurveRadius + ary, Me.Width - BorderOffset, Me.CaptionHeight - BorderOffset)
            Line_path.AddLine(Me.Width - BorderOffset, Me.CaptionHeight - BorderOffset, BorderOffset, Me.CaptionHeight - BorderOffset)
            Empty_line.AddLine(BorderOffset, Me.CaptionHeight - BorderOffset, BorderOffset, Me.m_CaptionCurveRadius + ary + 2)
        End If
        If Me.m_CaptionCurveRadius > 0 Then
            Empty_line.AddArc(BorderOffset, ary, m_CaptionCurveRadius * 2 + 1, ary + (Me.m_CaptionCurveRadius * 2), 180, 90)
        End If
        Empty_line.AddLine(Me.m_CaptionCurveRadius, ary, Drect.Left - BorderOffset, ary)
        Dim aPen As Pen = New Pen(Me.m_PaneOutlineColor)
        g.DrawPath(aPen, Line_path)
        g.DrawPath(aPen, Empty_line)
        aPen.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the caption text, an optional control box at one end, and a horizontal line through
    ''' the middle of the caption band filling the rest of the width.
    ''' </summary>
    Private Sub Draw_caption_flat_line_style(ByVal g As Graphics, ByVal Caption_color As Color)
        Dim captionwidth As Single
        Dim control_box_width As Integer = 0
        If Me.m_Can_toggle Then
            Dim control_xpos As Integer = 0
            ' For Left and Middle alignment the control box sits 8 pixels from the right edge; for
            ' Right alignment it stays at x = 0.
            If Me.m_CaptionTextAlign = CaptionTextAlignment.Left Or Me.m_CaptionTextAlign = CaptionTextAlignment.Middle Then
                control_xpos = Me.Width - 8
            End If
            If Me.m_ControlBoxStyle = ControlBoxStyleEnum.Triangle Then
                control_box_width = Me.Draw_control_box_triangle(g, control_xpos, CInt(Me.m_CaptionHeight / 2), 8, 2, Caption_color)
            ElseIf Me.m_ControlBoxStyle = ControlBoxStyleEnum.PlusMinus Then
                ' Offsetting by 4 centers the 8 pixel square on the caption's midline.
                control_box_width = Me.Draw_control_box_plus_minus(g, control_xpos, CInt(Me.m_CaptionHeight / 2 - 4), 8, Caption_color)
            End If

        End If
        captionwidth = CInt(Me.Width - control_box_width - 4)
        Dim caption_left As Integer = 0
        ' Middle alignment reserves 18 pixels on the left and 28 in total, which leaves room for a
        ' line segment on each side of the text.
        If Me.m_CaptionTextAlign = CaptionTextAlignment.Middle Then
            caption_left = 18
            captionwidth -= 28
        ElseIf Me.m_CaptionTextAlign = CaptionTextAlignment.Right Then
            caption_left = (control_box_width + 4)
        End If
        Dim R As RectangleF = Me.Draw_caption(g, New RectangleF(caption_left, 0, captionwidth, Me.m_CaptionHeight), Caption_color)

        Dim aPen As New Pen(Caption_color)
        Dim startX As Integer = 0
        Dim stopX As Integer = 0

        Dim startY As Integer = CInt(Me.m_CaptionHeight / 2)
        Dim stopY As Integer = CInt(Me.m_CaptionHeight / 2)

        If Me.m_CaptionTextAlign = CaptionTextAlignment.Right Then

            startX = 0
            ' With right-aligned text, the line runs from the left edge to 10 pixels before the
            ' text and is never shorter than 8 pixels.
            stopX = CInt(R.Left - 10)
            If stopX < 8 Then stopX = 8
        ElseIf Me.m_CaptionTextAlign = CaptionTextAlignment.Left Then
            ' The line starts 10 pixels after the text. For example, with Width 300 and 90 pixel
            ' wide text it runs from 100 to 300; if the text leaves less than 8 pixels, the start
            ' is pulled back so at least 8 pixels are drawn.
            startX = CInt(R.Width + 10)
            stopX = Me.Width
            If stopX - startX < 8 Then startX = stopX - 8
        ElseIf Me.m_CaptionTextAlign = CaptionTextAlignment.Middle Then
            startX = 0
            stopX = CInt(R.Left - 10)
            If stopX < 8 Then stopX = 8
            ' draw left segment before draw right segment
            g.DrawLine(aPen, startX, startY, stopX, stopY)
            startX = CInt(R.Left + R.Width + 10)
            stopX = Me.Width
            If stopX - startX < 8 Then startX = stopX - 8
        End If
        g.DrawLine(aPen, startX, startY, stopX, stopY)
        aPen.Dispose()
    End Sub
    ''' <summary>
    ''' Fills a caption shape with rounded top corners using a horizontal gradient, then draws the
    ''' optional pane border, the header image, the control box and finally the text, which is
    ''' placed using the widths of the image and the control box.
    ''' </summary>
    Private Sub Draw_caption_normal_style(ByVal g As Graphics, ByVal Caption_color As Color)

        Dim rCaption As New Rectangle(0, 0, Me.Width, Me.CaptionHeight)
        Dim gpCaption As New GraphicsPath
        ' With a header image, the caption shape starts ImageOffset pixels lower so the image,
        ' drawn at (2, 2), can rise above the rounded top.
        Dim CrnOff As Integer = CInt(IIf(Not Me.Image Is Nothing, Me.m_ImageOffsetY, 0))
        Dim image_offsetX As Integer = 2
        ' The path runs clockwise: top edge, top-right arc, right side, bottom, left side,
        ' top-left arc. The arcs are skipped when the radius is zero, which leaves square corners.
        gpCaption.AddLine(Me.m_CaptionCurveRadius, CrnOff, Me.Width - (Me.m_CaptionCurveRadius * 2), CrnOff)
        If Me.m_CaptionCurveRadius > 0 Then
            gpCaption.AddArc(Me.Width - (Me.m_CaptionCurveRadius * 2) - 1, CrnOff, Me.m_CaptionCurveRadius * 2, Me.m_CaptionCurveRadius * 2, 270, 90)
        End If
        gpCaption.AddLine(Me.Width, Me.m_CaptionCurveRadius + CrnOff, Me.Width, Me.CaptionHeight)
        gpCaption.AddLine(Me.Width, Me.CaptionHeight, 0, Me.CaptionHeight)
        gpCaption.AddLine(0, Me.CaptionHeight, 0, Me.m_CaptionCurveRadius + CrnOff)
        If Me.m_CaptionCurveRadius > 0 Then
            gpCaption.AddArc(0, CrnOff, Me.m_CaptionCurveRadius * 2, Me.m_CaptionCurveRadius * 2, 180, 90)
        End If

        Dim lgbCaption As LinearGradientBrush
        If Me.m_RenderMode = RenderMode.User Then
            lgbCaption = New LinearGradientBrush(rCaption, Me.m_CaptionLeftColor, Me.m_CaptionRightColor, LinearGradientMode.Horizontal)
        Else
            lgbCaption = New LinearGradientBrush(rCaption, Color.WhiteSmoke, ProfessionalColors.ImageMarginGradientMiddle, LinearGradientMode.Horizontal)
        End If
        g.FillPath(lgbCaption, gpCaption)
        lgbCaption.Dispose()
        If Me.m_Draw_border Then ControlPaint.DrawBorder3D(g, New Rectangle(0, Me.CaptionHeight, Me.Width, Me.Height - Me.CaptionHeight), Me.m_BorderStyle)
        If Not Me.Image Is Nothing Then
            ' The text moves right by the image width plus 2; for example, a 16 pixel image makes
            ' image_offsetX 20 and the text starts at x = 30.
            image_offsetX += (Me.Image.Width + 2)

            Dim ImageCliprectg As RectangleF = Me.Image.GetBounds(GraphicsUnit.Display)

            Dim ImageRect As New Rectangle(2, 2, Me.Image.Width, Me.Image.Height)
            If Me.Enabled Then
                g.DrawImage(Me.Image, ImageRect, ImageCliprectg.Left, ImageCliprectg.Top, ImageCliprectg.Width, ImageCliprectg.Height, GraphicsUnit.Pixel)
            Else
                ' The disabled case draws the image through the grayscale attributes built in
                ' Load; if Load has not run yet, those attributes are still Nothing.
                g.DrawImage(Me.Image, ImageRect, ImageCliprectg.Left, ImageCliprectg.Top, ImageCliprectg.Width, ImageCliprectg.Height, GraphicsUnit.Display, Me.m_GrayAttributes)
            End If

        End If
        ' Triangle and PlusMinus boxes are 8 pixels wide and sit 15 pixels from the right edge;
        ' the Image style replaces the width with the chosen bitmap's width.
        Dim control_box_width As Integer = 8
        If Me.m_Can_toggle Then
            If Me.m_ControlBoxStyle = ControlBoxStyleEnum.Image Then
                control_box_width = Me.Draw_control_box_image(g, 2 + CrnOff)
            ElseIf Me.m_ControlBoxStyle = ControlBoxStyleEnum.Triangle Then
                control_box_width = Me.Draw_control_box_triangle(g, Me.Width - control_box_width - 7, CrnOff + 10, control_box_width, 0, Caption_color)
            ElseIf Me.m_ControlBoxStyle = ControlBoxStyleEnum.PlusMinus Then
                control_box_width = Me.Draw_control_box_plus_minus(g, Me.Width - control_box_width - 7, CrnOff + 4, control_box_width, Caption_color)
            End If

        End If
        Dim Xpos As Single = 10 + image_offsetX
        Dim Ypos As Single = CrnOff + 4
        Dim Height As Single = Me.m_CaptionHeight - CrnOff
        ' For example, with Width 200, no image and an 8 pixel control box, the text starts at 12
        ' and gets 173 pixels.
        Dim caption_width As Single = CSng(Me.Width - Xpos - 7 - IIf(Me.m_Can_toggle, control_box_width, 0))
        Me.Draw_caption(g, New RectangleF(Xpos, Ypos, caption_width, Height), Caption_color)

    End Sub
    ''' <summary>
    ''' Draws only the caption text and an optional control box, with no fill or lines; the control
    ''' box position follows the same alignment rule as the flat-line style.
    ''' </summary>
    Private Sub Draw_caption_with_no_style(ByVal g As Graphics, ByVal Caption_color As Color)
        Dim Xpos As Single = 0
        Dim Ypos As Single = 0

        Dim control_box_width As Integer = 0
        Dim control_box_margin As Integer = 0
        If Me.m_Can_toggle Then
            Dim control_xpos As Integer = 0
            If Me.m_CaptionTextAlign = CaptionTextAlignment.Left Or Me.m_CaptionTextAlign = CaptionTextAlignment.Middle Then
                control_xpos = Me.Width - 8
            End If
            If Me.m_ControlBoxStyle = ControlBoxStyleEnum.Triangle Then
                control_box_width = Me.Draw_control_box_triangle(g, control_xpos, CInt(Me.m_CaptionHeight / 2), 8, 2, Caption_color)
                control_box_margin = 4
            ElseIf Me.m_ControlBoxStyle = ControlBoxStyleEnum.PlusMinus Then
                ' The plus/minus box sits one pixel higher here than in the flat-line style.
                control_box_width = Me.Draw_control_box_plus_minus(g, control_xpos, CInt(Me.m_CaptionHeight / 2 - 4 - 1), 8, Caption_color)
                control_box_margin = 4
            End If

        End If
        Dim captionwidth As Single = CSng(Me.Width - control_box_width - control_box_margin)

        If Me.m_CaptionTextAlign = CaptionTextAlignment.Right Then
            ' Right-aligned text starts after the control box and its margin, because the box is
            ' at x = 0 in that case.
            Xpos = control_box_width + control_box_margin
        End If
        Me.Draw_caption(g, New RectangleF(Xpos, Ypos, captionwidth, Me.m_CaptionHeight), Caption_color)

    End Sub

    ''' <summary>
    ''' Fills a triangle whose point faces up when expanded and down when collapsed. X_offset moves
    ''' the base away from y. For example, at y = 10 with size 8 and offset 0, the expanded base is
    ''' at y 10 and the point at y 2. It returns Base_size as the width taken.
    ''' </summary>
    Private Function Draw_control_box_triangle(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal Base_size As Integer, _
                                            ByVal X_offset As Integer, ByVal ControlBox_color As Color) As Integer
        ' draw arrow indicating state of control
        Dim pst As New GraphicsPath
        If Me.Expanded Then
            pst.AddLine(x, y - X_offset, x + Base_size, y - X_offset)
            pst.AddLine(x + Base_size, y - X_offset, x + CInt(Base_size / 2), y - Base_size)
            pst.AddLine(x + CInt(Base_size / 2), y - Base_size, x, y - X_offset)
        Else
            pst.AddLine(x, y + X_offset, x + Base_size, y + X_offset)
            pst.AddLine(x + Base_size, y + X_offset, x + CInt(Base_size / 2), y + Base_size)
            pst.AddLine(x + CInt(Base_size / 2), y + Base_size, x, y + X_offset)
        End If
        g.FillPath(New SolidBrush(ControlBox_color), pst)
        Return Base_size
    End Function

    ''' <summary>
    ''' Draws a square Width pixels wide with a horizontal bar, adding the vertical bar only when
    ''' collapsed, so it shows a plus when collapsed and a minus when expanded. The bars are inset 2
    ''' pixels; with Width 8 the vertical bar runs from y+2 to y+6 at x+4.
    ''' </summary>
    Private Function Draw_control_box_plus_minus(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal Width As Integer, _
                                        ByVal ControlBox_color As Color) As Integer
        ' draw plus/minus box indicating state of control
        Dim pst As New GraphicsPath
        Dim sqr_width As Integer = Width
        Dim border As Integer = 2
        Dim box_pen As New Pen(ControlBox_color)
        g.DrawRectangle(box_pen, New Rectangle(x, y, Width, sqr_width))
        If Not Me.Expanded Then g.DrawLine(box_pen, CInt(x + Width / 2), y + border, CInt(x + Width / 2), y + sqr_width - border)
        g.DrawLine(box_pen, x + border, CInt(y + sqr_width / 2), x + Width - border, CInt(y + sqr_width / 2))
        box_pen.Dispose()
        Return Width
    End Function
    ''' <summary>
    ''' Chooses the expanded or collapsed bitmap, using the disabled rendering when the control is
    ''' disabled and the highlighted bitmap when the caption is highlighted. The image is
    ''' right-aligned with a 7 pixel margin. The method returns the image's width, or Nothing, which
    ''' becomes 0, if the chosen bitmap was never set.
    ''' </summary>
    Private Function Draw_control_box_image(ByVal g As Graphics, ByVal Y_Offset As Single) As Integer
        ' draw image indicating state of control
        Dim control_box_width As Integer
        If Me.m_Expanded Then
            If Me.Enabled = False Then

                If Me.m_ExpandedImage Is Nothing Then
                    Return Nothing
                Else
                    ' The disabled image is rendered against the caption's right gradient color,
                    ' which is the color behind the control box at the right end.
                    ControlPaint.DrawImageDisabled(g, Me.m_ExpandedImage, Me.Width - Me.m_ExpandedImage.Width - 7, CInt(2 + Y_Offset), Me.CaptionRightColor)
                End If

                control_box_width = Me.m_ExpandedImage.Width
            ElseIf Me.m_IsCaptionHighlighted Then
                If Me.m_ExpandedImage_highlighted Is Nothing Then
                    Return Nothing
                Else
                    g.DrawImage(Me.m_ExpandedImage_highlighted, Me.Width - Me.m_ExpandedImage_highlighted.Width - 7, 2 + Y_Offset)
                End If

                control_box_width = Me.m_ExpandedImage_highlighted.Width
            Else
                If Me.m_ExpandedImage Is Nothing Then
                    Return Nothing
                Else
                    g.DrawImage(Me.m_ExpandedImage, Me.Width - Me.m_ExpandedImage.Width - 7, 2 + Y_Offset)
                End If

                control_box_width = Me.m_ExpandedImage.Width
            End If
        Else
            If Me.Enabled = False Then
                If Me.m_CollapsedImage Is Nothing Then
                    Return Nothing
                Else
                    ControlPaint.DrawImageDisabled(g, Me.m_CollapsedImage, Me.Width - Me.m_CollapsedImage.Width - 7, CInt(2 + Y_Offset), Me.CaptionRightColor)
                End If

                control_box_width = Me.m_CollapsedImage.Width
            ElseIf Me.m_IsCaptionHighlighted Then
                If Me.m_CollapsedImage_highlighted Is Nothing Then
                    Return Nothing
                Else
                    g.DrawImage(Me.m_CollapsedImage_highlighted, Me.Width - Me.m_CollapsedImage_highlighted.Width - 7, 2 + Y_Offset)
                End If

                control_box_width = Me.m_CollapsedImage_highlighted.Width
            Else
                If Me.m_CollapsedImage Is Nothing Then
                    Return Nothing
                Else
                    g.DrawImage(Me.m_CollapsedImage, Me.Width - Me.m_CollapsedImage.Width - 7, 2 + Y_Offset)
                End If

                control_box_width = Me.m_CollapsedImage.Width
            End If
        End If

        Return control_box_width
    End Function

End Class
