''' <summary>
''' The button sets gMsgBox and frmUser_Input lay out. OK_Only and OKOnly are the names some
''' callers use for OK.
''' </summary>
Public Enum Buttons
    OK
    OKCancel
    AbortRetryIgnore
    YesNoCancel
    YesNo
    RetryCancel
    OKCancelUser1
    YesNoUser1
    User1User2
    User1
    OK_Only = OK
    OKOnly = OK
    ' Two buttons with the caller's own captions; the first gives MessageBoxResult.Custom.
    Custom = User1User2
End Enum

''' <summary>
''' The system icon shown left of the message; None removes the icon column. Error_Icon,
''' ExclamationIcon and Attention are the names some callers use.
''' </summary>
Public Enum InfoIcon
    None
    [Error]
    Exclamation
    Information
    Question
    Warning
    Application
    Asterisk
    Error_Icon = [Error]
    ExclamationIcon = Exclamation
    Attention = Exclamation
End Enum

''' <summary>
''' How SetButtonsLayout places the button row. The other names callers use all stand for the
''' centred row, except Row1Left.
''' </summary>
Public Enum ButtonsLayout
    GroupLeft
    GroupMiddle
    GroupRight
    Separate
    Horizontal = GroupMiddle
    HorizontalP100 = GroupMiddle
    HorizontalOrientation = GroupMiddle
    Center = GroupMiddle
    Center_Aligned = GroupMiddle
    Layout1 = GroupMiddle
    OneButton = GroupMiddle
    Lines = GroupMiddle
    Stacked = GroupMiddle
    VerticallythenLeftToRight = GroupMiddle
    Row1Left = GroupLeft
End Enum

''' <summary>
''' Tested bit by bit: Show makes the checkbox visible, RightAligned puts text and box on the right.
''' </summary>
<Flags()>
Public Enum UserCheckBox
    Hidden = 0
    Show = 1
    RightAligned = 2
End Enum

''' <summary>
''' Professional paints the gradient backgrounds (Office 2003 look); Standard uses the system colours.
''' </summary>
Public Enum RenderMode
    Standard
    Professional
    Office2003 = Professional
    Win7 = Standard
End Enum
