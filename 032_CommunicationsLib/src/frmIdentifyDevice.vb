Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports TeldiagKlassen
Imports CommunicationsLib.cCommsCommand.PRODUCT_TYPE

''' --------------------------------------------------------------------------------
''' <summary>
'''     A screen informing the user on which device wants to be configured.
''' </summary>
''' --------------------------------------------------------------------------------
Public Class frmIdentifyDevice
    ''' <summary>
    ''' False unless Cancel or Escape closed the form.
    ''' </summary>
    Private m_Cancelled As Boolean = False                          ' Indicator if Cancel was pressed
    ''' <summary>
    ''' Stays Unknown until an item is selected, and goes back to Unknown whenever the item is
    ''' deselected.
    ''' </summary>
    Private m_Selected_product As cCommsCommand.PRODUCT_TYPE = Unknown

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles the Click event of the Cancel_ToolStripButton control. Sets
    '''     the Cancelled flag and closes the form.
    ''' </summary>
    ''' 
    ''' <param name="sender">
    '''     The source of the event.
    ''' </param>
    ''' <param name="e">
    '''     The <see cref="System.EventArgs" /> instance containing the event data.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub Cancel_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Cancel_ToolStripButton.Click
        ' The flag is set before Close so a caller can read Cancelled once ShowDialog returns.
        ' SelectedIED keeps the highlighted type even after a cancel, so check Cancelled first.
        m_Cancelled = True
        Close()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles the DoubleClick event of the lvIEDTypes control. Starts
    '''     the selection request.
    ''' </summary>
    ''' 
    ''' <param name="sender">
    '''     The source of the event.
    ''' </param>
    ''' <param name="e">
    '''     The <see cref="EventArgs" /> instance containing the event data.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub lvIEDTypes_DoubleClick(sender As Object, e As EventArgs) Handles lvIEDTypes.DoubleClick
        ' Without a selected type the dialog would close with Unknown and Cancelled still False,
        ' so a double-click on empty space does nothing.
        If (m_Selected_product <> Unknown) Then Select_ToolStripButton.PerformClick()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles the ItemSelectionChanged event of the lvIEDTypes control.
    '''     Updates the selected product type and the Select button state.
    ''' </summary>
    ''' 
    ''' <param name="sender">
    '''     The source of the event.
    ''' </param>
    ''' <param name="e">
    '''     The <see cref="ListViewItemSelectionChangedEventArgs" /> instance containing
    '''     the event data.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub lvIEDTypes_ItemSelectionChanged(sender As Object, e As ListViewItemSelectionChangedEventArgs) Handles lvIEDTypes.ItemSelectionChanged
        ' With MultiSelect off, moving the highlight raises a deselect for the old item and then a
        ' select for the new one, so the select branch runs last.
        If (Not e.IsSelected) Then
            Select_ToolStripButton.Enabled = False
            m_Selected_product = Unknown
            Exit Sub
        End If

        ' Convert the selected text back to the product type
        m_Selected_product = Get_enum_value_from_description_attr(e.Item.Text)
        Select_ToolStripButton.Enabled = True
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles the keypress event of this screen. Raises the ESC-down or ENTER-down
    '''     handlers.
    ''' </summary>
    ''' 
    ''' <param name="sender">
    '''     The source of the event.
    ''' </param>
    ''' <param name="e">
    '''     The <see cref="KeyPressEventArgs" /> instance containing the event data.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub frmIdentifyDevice_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' ESC
        If (e.KeyChar = ChrW(27)) Then
            ' Cancel current screens input "event"
            Cancel_ToolStripButton.PerformClick()
            ' KeyPreview is set, so the form sees Escape before the focused control does.
            e.Handled = True
            Exit Sub
        End If

        ' ENTER
        If (e.KeyChar = ChrW(13)) Then
            ' "OK"
            Select_ToolStripButton.PerformClick()
            ' PerformClick raises Click only while the button is enabled, so Enter does nothing
            ' until a type is selected. Handled keeps the key from also reaching the focused list
            ' view.
            e.Handled = True
            Exit Sub
        End If

        ' Other keys go on to the focused control.
        e.Handled = False
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Handles the "Select" related action for the currently selected item.
    ''' </summary>
    ''' 
    ''' <param name="sender">
    '''     The source of the event.
    ''' </param>
    ''' <param name="e">
    '''     The <see cref="EventArgs" /> instance containing the event data.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub Select_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Select_ToolStripButton.Click
        Me.Close()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Shows the form. Activates initial fade-in-effect.
    ''' </summary>
    ''' 
    ''' <param name="sender">
    '''     The source of the event.
    ''' </param>
    ''' <param name="e">
    '''     The <see cref="EventArgs" /> instance containing the event data.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub frmIdentifyDevice_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ShowTimer.Enabled = True
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Called on every ShowTimer cycle. Handles Form fade-in of the opacity rate.
    ''' </summary>
    ''' 
    ''' <param name="sender">
    '''     The source of the event.
    ''' </param>
    ''' <param name="e">
    '''     The <see cref="EventArgs" /> instance containing the event data.
    ''' </param>
    ''' --------------------------------------------------------------------------------
    Private Sub ShowTimer_Tick(sender As Object, e As EventArgs) Handles ShowTimer.Tick
        ' With a 30 ms interval and steps of 0.1, full opacity takes roughly ten ticks, about a
        ' third of a second.
        Me.Opacity += 0.1
        ' The timer stops once the form is opaque, so later ticks cannot change Opacity.
        If (Me.Opacity >= 1) Then ShowTimer.Enabled = False
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Initializes a new instance of the <see cref="frmIdentifyDevice" /> class.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Public Sub New()
        Me.InitializeComponent()

        ' Set a custom render so that we don't get all the borders
        Wizard_ToolStrip.Renderer = New WizardRenderer

        ' It provides the same effects as the ToolStripProfessionalRenderer except that since
        ' it does not paint the extra borders and outline we have to custom paint those.
        ' This is enough to make it look like most MS forms (Outlook Task Pad) as the background
        ' is a gradient.

        Dim bmp As Bitmap = New Bitmap(Me.Size.Width, Me.Size.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Drawing.Graphics.FromImage(bmp)
        ' The gradient is sized to the form's size right after InitializeComponent. The fixed
        ' tool-window border keeps the form from being resized, so it is never redrawn.
        Dim r As RectangleF = New RectangleF(0, 0, Me.Size.Width, Me.Size.Height)
        Dim brush As LinearGradientBrush = _
            New LinearGradientBrush(r, ProfessionalColors.RaftingContainerGradientEnd, Color.White, _
                                    LinearGradientMode.Vertical)
        g.FillRectangle(brush, r)
        brush.Dispose()
        ' The bitmap stays in use as the form's background, so only the Graphics is disposed here.
        Me.BackgroundImage = bmp

        ' The form starts fully transparent and only becomes visible once Shown starts the fade
        ' timer.
        Me.Opacity = 0         ' Initial "first time" opacity
        g.Dispose()
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Under taking initial pre-processing.
    ''' </summary>
    ''' 
    ''' <returns>
    '''     <c>true</c> if successful; otherwise, <c>false</c>.
    ''' </returns>
    ''' --------------------------------------------------------------------------------
    Public Function PerformPreProcessing() As Boolean
        ' GetValues returns the values ordered by their underlying value, which sets the order of
        ' the list.
        For Each prod As cCommsCommand.PRODUCT_TYPE In [Enum].GetValues(GetType(cCommsCommand.PRODUCT_TYPE))
            ' Unknown means "nothing selected" and is never offered as a choice.
            If (prod = Unknown) Then Continue For

            ' Get the description of each value by the extended description attribute
            Dim prod_txt As String = Get_enum_description_from_attr(prod)
            ' The helper falls back to the enum name, so this is empty only when a Description
            ' attribute is empty. Such types are left out of the list.
            If (Not String.IsNullOrEmpty(prod_txt)) Then
                lvIEDTypes.Items.Add(prod_txt, imgIEDs.Images.IndexOfKey("Arrow"))
            End If
        Next

        ' False means no type can be offered, and the dialog should not be shown.
        Return CBool(IIf(lvIEDTypes.Items.Count > 0, True, False))
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <value>
    '''     Returns m_Cancelled of this class.
    ''' </value>
    ''' --------------------------------------------------------------------------------
    Public ReadOnly Property Cancelled As Boolean
        Get
            Return m_Cancelled
        End Get
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <value>
    '''     Returns the selected product type m_Selected_product of this class.
    ''' </value>
    ''' --------------------------------------------------------------------------------
    Public ReadOnly Property SelectedIED As cCommsCommand.PRODUCT_TYPE
        Get
            Return m_Selected_product
        End Get
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     A helper function to get the description attribute of the enum value passed
    '''     as parameter.
    ''' </summary>
    ''' 
    ''' <param name="Value">
    '''     The prouct type of which the description value should be returned.
    ''' </param>
    ''' <returns>
    '''     A type of <see cref="string" /> containing the alternate description of
    '''     the product type value passed.
    ''' </returns>
    ''' --------------------------------------------------------------------------------
    Private Function Get_enum_description_from_attr(Value As cCommsCommand.PRODUCT_TYPE) As String
        ' GetField returns Nothing for a value that is not a single defined name, for example a
        ' number with no member. The name from ToString is then used.
        Dim fi As Reflection.FieldInfo = Value.GetType().GetField(Value.ToString())
        If (Not fi Is Nothing) Then
            Dim attrs As DescriptionAttribute() = _
                DirectCast(fi.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())

            ' Only the first Description attribute is used.
            If (Not attrs Is Nothing) AndAlso (attrs.Length > 0) Then
                Return attrs(0).Description
            End If
        End If

        Return Value.ToString()
    End Function

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     A helper function to convert a string representation to an actual cCommsCommand.PRODUCT_TYPE
    ''' </summary>
    ''' 
    ''' <param name="Desc">
    '''     A type of <see cref="String" /> containing the value representing a
    '''     prouct type.
    ''' </param>
    ''' <returns>
    '''     A type of <see cref="cCommsCommand.PRODUCT_TYPE" /> containing the converted
    '''     value of the string representation passed.
    ''' </returns>
    ''' --------------------------------------------------------------------------------
    Private Function Get_enum_value_from_description_attr(Desc As String) As cCommsCommand.PRODUCT_TYPE
        For Each prod As cCommsCommand.PRODUCT_TYPE In [Enum].GetValues(GetType(cCommsCommand.PRODUCT_TYPE))
            ' Descriptions must be unique, because the first enum value whose description equals
            ' the text wins. A value without a Description attribute is compared by its name, so
            ' its name must not equal another value's description.
            If (String.Equals(Get_enum_description_from_attr(prod), Desc)) Then Return prod
        Next
        ' Text that matches no description maps to Unknown.
        Return cCommsCommand.PRODUCT_TYPE.Unknown
    End Function

    ''' <summary>
    ''' Professional renderer that paints a gradient across the whole strip and a one-pixel border
    ''' around each button.
    ''' </summary>
    Friend Class WizardRenderer : Inherits ToolStripProfessionalRenderer
        Public Sub New()
        End Sub

        Protected Overrides Sub Initialize(ts As ToolStrip)
            MyBase.Initialize(ts)
        End Sub

        ''' <summary>
        ''' The gradient is painted over the base background, running top to bottom.
        ''' </summary>
        Protected Overrides Sub OnRenderToolStripBackground(e As ToolStripRenderEventArgs)
            MyBase.OnRenderToolStripBackground(e)

            ' Paint gradient for the full width of the toolstrip
            Using brush As New LinearGradientBrush(e.ToolStrip.ClientRectangle,
                                                   ProfessionalColors.ToolStripGradientBegin,
                                                   ProfessionalColors.ToolStripGradientEnd,
                                                   90.0F,
                                                   True)
                e.Graphics.FillRectangle(brush, e.AffectedBounds)
            End Using
        End Sub

        Protected Overrides Sub OnRenderButtonBackground(
            e As ToolStripItemRenderEventArgs)
            MyBase.OnRenderButtonBackground(e)
            Dim g = e.Graphics
            Dim item As ToolStripButton = CType(e.Item, ToolStripButton)

            ' Width and height are reduced by one because DrawRectangle with a one-pixel pen
            ' covers one pixel beyond the given size. A scale of 1 leaves them unchanged.
            Dim scale As Integer = 1

            ' Draw custom border around button
            Dim bounds = New Rectangle(0, 0, (e.Item.Width - 1)*scale,
                                       (e.Item.Height - 1)*scale)
            Dim borderPen = New Pen(ProfessionalColors.ToolStripBorder)

            If borderPen IsNot Nothing Then
                g.DrawRectangle(borderPen, bounds)
                borderPen.Dispose()
            End If
        End Sub
    End Class
End Class
