' A wizard step that asks the user for an output SCL file and a schema version, then closes and
' reports whether the user chose Next, Previous or cancel. The constructor fills the schema list
' and can preset both values. SetFile keeps the file name in a label, with the full path in its
' Tag, and ValidateForm enables Next only when that label holds a file and a schema is selected.
' After the form closes, the caller reads Cancelled and Previous, then SCLFile and SchemaVersion.
Imports System.ComponentModel
Imports System.IO
Imports gPopup
Imports gPopup.gPopup
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports gMsgBox

Public Class frmWizard2_Output


    ''' <summary>
    ''' Paints the toolstrip with a vertical gradient and draws a plain border around each button on
    ''' top of the base rendering.
    ''' </summary>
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
            ' An angle of 90 degrees runs the gradient top to bottom, and it fills only
            ' AffectedBounds.
            Using brush As New LinearGradientBrush(e.ToolStrip.ClientRectangle, ProfessionalColors.ToolStripGradientBegin, ProfessionalColors.ToolStripGradientEnd, 90.0F, True)
                e.Graphics.FillRectangle(brush, e.AffectedBounds)
            End Using
        End Sub

        Protected Overrides Sub OnRenderButtonBackground(e As ToolStripItemRenderEventArgs)
            MyBase.OnRenderButtonBackground(e)
            Dim g As Graphics = e.Graphics
            ' DirectCast throws if the item being rendered is not a ToolStripButton.
            Dim button As ToolStripButton = DirectCast(e.Item, ToolStripButton)
            Dim k As Integer = 1

            ' Width and height are reduced by one so the right and bottom edges of the border fall
            ' inside the item.
            Dim rectBorder As Rectangle = New Rectangle(0, 0, (e.Item.Width - 1) * k, (e.Item.Height - 1) * k)
            Using p As New Pen(ProfessionalColors.ToolStripBorder)
                g.DrawRectangle(p, rectBorder)
            End Using
        End Sub

    End Class

    ''' <summary>
    ''' Starts True, so closing through Cancel or the window's close box counts as cancelled; only
    ''' Next and Previous clear it.
    ''' </summary>
    Private m_Cancelled As Boolean = True
    Private m_Previous As Boolean = False
    Private m_Tooltip As New gToolTip

    Private Sub frmWizard2_Input_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Me.Focus()
    End Sub

    ''' <summary>
    ''' If the dialog is dismissed, the previously chosen file stays in place; validation runs
    ''' afterwards either way.
    ''' </summary>
    Private Sub BrowseSCL_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseSCL_Button.Click


        Dim SaveFileDialog1 As New SaveFileDialog
        With SaveFileDialog1

            Dim Filter As String
            Filter = "Configured IED Description Files (*.CID)|*.CID" & "|" & _
                     "Individual IED Description Files (*.IID)|*.IID" & "|" & _
                     "All Files (*.*)|*.*"

            Configure_FileDialog(CType(SaveFileDialog1, FileDialog), My.Resources.DIALOG_SPECIFY_SCL, Filter, "cid")

            If .ShowDialog = Windows.Forms.DialogResult.OK AndAlso Not String.IsNullOrEmpty(.FileName) Then
                SetFile(lblSCLFile, .FileName)
            End If
        End With

        lblSCLFile.Focus()
        ValidateForm()
    End Sub

    Private Sub Next_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Next_ToolStripButton.Click
        m_Cancelled = False
        Me.Close()

    End Sub

    Private Sub PreviousToolStripButton_Click(sender As Object, e As EventArgs) Handles PreviousToolStripButton.Click
        m_Cancelled = False
        ' Both flags are set so the caller can tell going back apart from going forward, since
        ' both clear m_Cancelled.
        m_Previous = True
        Me.Close()
    End Sub

    Private Sub Cancel_ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_ToolStripButton.Click
        Me.Close()

    End Sub

    Private Sub Label_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblSCLFile.MouseHover

        ' The Tag holds the full path, so the tooltip shows the whole path while the label shows
        ' only the file name; with no file set, the tooltip is skipped.
        Show_a_tooltip(My.Resources.TOOLTIP_TITLE, CStr(TryCast(sender, System.Windows.Forms.Label).Tag), sender)
    End Sub

    Private Sub Label_MouseLeave(sender As Object, e As System.EventArgs) Handles lblSCLFile.MouseLeave

        Clear_tooltip(sender)
    End Sub

    Private Sub AboutToolStripButton_Click(sender As Object, e As EventArgs) Handles AboutToolStripButton.Click

        Dim frm As New frmAbout
        frm.ShowDialog()
        frm.Dispose()

    End Sub

    ''' <summary>
    ''' OutputFile may be empty, which leaves the label unset, and Next starts disabled unless both
    ''' a file and a schema are present.
    ''' </summary>
    Public Sub New(ByVal SupportedSchemas As ArrayList, _
                   ByVal OutputFile As String, _
                   ByVal SchemaVer As String)

        InitializeComponent()
        ' Must run before SchemaVer is applied, because it fills cmbSchema with the items that
        ' SelectedItem is matched against.
        New_Common(SupportedSchemas)

        If Not String.IsNullOrEmpty(OutputFile) Then SetFile(lblSCLFile, OutputFile)
        cmbSchema.SelectedItem = SchemaVer
        ' This matches ValidateForm's rule, since SetFile has already given the label the
        ' ControlText colour.
        Next_ToolStripButton.Enabled = ((Not String.IsNullOrEmpty(OutputFile)) AndAlso (Not cmbSchema.SelectedItem Is Nothing))


    End Sub

    Public ReadOnly Property Cancelled As Boolean
        Get
            Return m_Cancelled
        End Get
    End Property

    Public ReadOnly Property Previous As Boolean
        Get
            Return m_Previous
        End Get
    End Property

    Public ReadOnly Property SCLFile As String
        Get
            Return CType(lblSCLFile.Tag, String)
        End Get
    End Property

    ''' <summary>
    ''' Calling ToString on Nothing throws when no schema is selected, so read this only after Next.
    ''' </summary>
    Public ReadOnly Property SchemaVersion As String
        Get
            Return cmbSchema.SelectedItem.ToString
        End Get
    End Property

#Region " Form common code "

    Private Sub New_Common(ByVal SupportedSchemas As ArrayList)

        Wizard_ToolStrip.Renderer = New WizardRenderer()

        Me.Text = My.Application.Info.Title
        Me.Icon = My.Resources.SCL_App_icon

        m_Tooltip.UseFading = True
        m_Tooltip.UseGradientBackground = True
        m_Tooltip.ShowDelay = 50            'Delay in ms before the tooltip appears
        m_Tooltip.DisplayTime = 3000        'how long the tooltip is displayed in ms
        m_Tooltip.Placement = enumPlacement.BestFit 'Where to place the tooltip if possible

        'Set up the background gradient
        Dim img As New Bitmap(Me.Size.Width, Me.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(img)
        Dim r As New RectangleF(0, 0, Me.Size.Width, Me.Size.Height)
        Dim b As New LinearGradientBrush(r, System.Windows.Forms.ProfessionalColors.RaftingContainerGradientEnd, Color.White, LinearGradientMode.Vertical)
        g.FillRectangle(b, r)
        b.Dispose()
        Me.BackgroundImage = img
        g.Dispose()

        ' The message box settings are shared by the library, so this form becomes the parent for
        ' later message boxes.
        gMsgBox.MessageBox.Parent = Me
        gMsgBox.MessageBox.RenderMode = gMsgBox.RenderMode.Office2003

        For Each s As String In SupportedSchemas
            cmbSchema.Items.Add(s)
        Next

    End Sub

    ''' <summary>
    ''' Setting ForeColor to ControlText is the marker that ValidateFileEntry treats as a valid
    ''' file.
    ''' </summary>
    Private Sub SetFile(ByVal DisplayCtl As Label, ByVal Filename As String)
        DisplayCtl.Text = Path.GetFileName(Filename)
        DisplayCtl.Tag = Filename
        DisplayCtl.ForeColor = SystemColors.ControlText
    End Sub


    'Apply validation, forecolor dependent upon validity
    Private Function ValidateFileEntry(ByRef Ctl As Label) As Boolean


        'if the forecolor hasn't yet been changed to controltext, it is invalid...
        If Ctl.ForeColor.Equals(SystemColors.ControlText) AndAlso (Not String.IsNullOrEmpty(Ctl.Text)) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs after each browse and each schema change, so Next always reflects the current file and
    ''' schema.
    ''' </summary>
    Public Sub ValidateForm()
        Next_ToolStripButton.Enabled = ValidateFileEntry(lblSCLFile) AndAlso (Not cmbSchema.SelectedItem Is Nothing)
    End Sub

    Private Sub cmbSchema_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSchema.SelectedIndexChanged
        ValidateForm()
    End Sub


    Private Sub Configure_FileDialog(ByRef Dialog As FileDialog, _
                                     ByVal Title As String, _
                                     ByVal Filter As String, _
                                     ByVal Default_Ext As String)

        Dialog.Title = Title
        Dialog.AddExtension = True
        Dialog.DefaultExt = Default_Ext
        Dialog.Filter = Filter
        ' Clearing FileName makes the dialog open with an empty name box instead of a previous
        ' entry.
        Dialog.FileName = String.Empty
    End Sub

#End Region
#Region " Tooltips "

    ''' <summary>
    ''' Any visible tooltip is hidden first, so hovering from one label to another never leaves two
    ''' showing. CType throws if the sender is not a Control.
    ''' </summary>
    Private Sub Show_a_tooltip(ByVal Title As String, ByVal Tooltip As String, ByVal Control As Object)

        If Control IsNot Nothing AndAlso (Not CType(Control, Control).IsDisposed) Then

            m_Tooltip.HideTooltip()

            If Not String.IsNullOrEmpty(Tooltip) Then

                m_Tooltip.Tooltip_Title = Title
                m_Tooltip.Tooltip_Text = Tooltip
                m_Tooltip.ShowTooltip(Control)

            End If
        End If
    End Sub

    Private Sub Clear_tooltip(ByVal Control As Object)
        If Control IsNot Nothing AndAlso (Not CType(Control, Control).IsDisposed) Then
            m_Tooltip.HideTooltip()
            ' Clearing the title keeps the next tooltip from reusing it if only the text is set.
            m_Tooltip.Tooltip_Title = String.Empty
        End If
    End Sub
#End Region

End Class
