' Collects the inputs for one wizard step: an MCL binary file, an ICD template, and, when client
' LNs are to be exported, an SCL file and an IED name. Each chosen path is kept in a label's Tag
' while the label shows only the file name, and the public read-only properties read those values
' back for the caller once the form closes. At construction the application directory tree is
' scanned for ICD templates and their unique IDs, so choosing an MCL can suggest a matching ICD.
' Every input change calls ValidateForm to enable or disable Next. Next also checks that the IED
' name exists in the SCL before clearing the cancelled flag.
Imports System.Drawing.Drawing2D

Public Class frmWizard1_Input
    Private Const DEFAULT_IED_NAME As String = "TEMPLATE"


#Region "This class is used to overcome the flicker of VisualStylebackgroundTransparent"
    ''' <summary>
    ''' Assigned to the wizard tool strip in New_Common; paints its own gradient background and a
    ''' border around each button on top of the professional renderer's drawing.
    ''' </summary>
    Friend Class WizardRenderer
        Inherits ToolStripProfessionalRenderer

        Protected Overrides Sub Initialize(ByVal ts As ToolStrip)
            MyBase.Initialize(ts)
        End Sub

        Protected Overrides Sub OnRenderToolStripBackground(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
            MyBase.OnRenderToolStripBackground(e)
            'Draw the background
            Using brush As New LinearGradientBrush(e.ToolStrip.ClientRectangle,
                    ProfessionalColors.ToolStripGradientBegin,
                    ProfessionalColors.ToolStripGradientEnd,
                    90.0F, True)
                e.Graphics.FillRectangle(brush, e.AffectedBounds)
            End Using
        End Sub

        Protected Overrides Sub OnRenderButtonBackground(ByVal e As ToolStripItemRenderEventArgs)
            MyBase.OnRenderButtonBackground(e)

            'Draw a border around the button
            Dim g As Graphics = e.Graphics
            Dim item As ToolStripButton = e.Item
            Dim borderSize = 1
            ' The rectangle is one pixel short in each direction because DrawRectangle draws its
            ' right and bottom edges on the pixel past the size; with borderSize 1 a 23x22 button
            ' gets a 22x21 rectangle whose edges land on pixels 0..22 and 0..21.
            Dim r As New Rectangle(0, 0, (e.Item.Width - 1) * borderSize, (e.Item.Height - 1) * borderSize)

            Using p As New Pen(ProfessionalColors.ToolStripBorder)
                If p IsNot Nothing Then
                    g.DrawRectangle(p, r)
                End If
            End Using
        End Sub

    End Class

#End Region

    ''' <summary>
    ''' Pairs an ICD file found at startup with the unique ID read from it for the template IED
    ''' name; ToString gives "ID: path".
    ''' </summary>
    Private Class cTemplateFile
        Public Filename As String
        Public UniqueID As String

        Public Overrides Function ToString() As String
            Return UniqueID & ": " & Filename
        End Function
    End Class

    ''' <summary>
    ''' Filled once by New_Common and searched in insertion order by Find_template_icd, so the first
    ''' file with a given unique ID wins.
    ''' </summary>
    Private m_Templates As New ArrayList
    ''' <summary>
    ''' Starts True so that any close other than a successful Next reports the wizard as cancelled.
    ''' </summary>
    Private m_Cancelled As Boolean = True
    Private m_Tooltip As New gPopup.gToolTip
    Private Sub frmWizard1_Input_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Me.Focus()
    End Sub
    Private Sub BrowseMCL_Button_Click(sender As Object, e As EventArgs) Handles BrowseMCLButton.Click
        Dim fileDialog As New OpenFileDialog
        Dim filter As String = "MCL Binary Files (*.MCL)|*.MCL|" & _
            "All Files (*.*)|*.*"
        Configure_FileDialog(fileDialog, My.Resources.DIALOG_SELECT_MCL, filter, "mcl")
        If fileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            If Not String.IsNullOrEmpty(fileDialog.FileName) Then
                SetFile(lblMCLFile, fileDialog.FileName)

                Dim ICDTemplateFile = Find_template_icd(fileDialog.FileName)
                ' A suggestion is considered only when a template matched and it differs from the
                ' ICD already chosen.
                If Not ICDTemplateFile.Equals(Me.ICDFile) And Not String.IsNullOrEmpty(ICDTemplateFile) Then
                    Dim Decision As gMsgBox.MessageBoxResult = gMsgBox.MessageBoxResult.No
                    ' With no valid ICD set, Decision stays No and the template is applied without
                    ' asking. Otherwise the user is asked: a Custom result maps to OK, which keeps
                    ' the current ICD, and any other result maps to No, which applies the
                    ' template.
                    If ValidateFileEntry(lblICDFile) Then
                        Decision = gMsgBox.MessageBox.Show(My.Resources.DIALOG_CHANGE_ICD,
                                                           My.Application.Info.Title,
                                                           gMsgBox.Buttons.Custom,
                                                           "Keep Existing",
                                                           "Change template",
                                                           gMsgBox.InfoIcon.Question,
                                                           MessageBoxDefaultButton.Button2,
                                                           gMsgBox.ButtonsLayout.Horizontal)
                        If Decision = gMsgBox.MessageBoxResult.Custom Then
                            Decision = gMsgBox.MessageBoxResult.OK
                        Else
                            Decision = gMsgBox.MessageBoxResult.No
                        End If
                    End If
                    If Decision = gMsgBox.MessageBoxResult.No Then SetFile(lblICDFile, ICDTemplateFile)
                End If
            End If
        End If
        ' Focus and revalidation run even when the dialog was cancelled.
        lblMCLFile.Focus()
        ValidateForm()
    End Sub
    Private Sub BrowseICD_Button_Click(sender As Object, e As EventArgs) Handles BrowseICDButton.Click
        Dim fileDialog As New OpenFileDialog
        Dim filter As String = "IED Capability Description Files (*.ICD)|*.ICD|" & _
            "All Files (*.*)|*.*"
        Configure_FileDialog(fileDialog, My.Resources.DIALOG_SELECT_ICD, filter, "icd")
        If fileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            If Not String.IsNullOrEmpty(fileDialog.FileName) Then SetFile(lblICDFile, fileDialog.FileName)
        End If
        lblICDFile.Focus()
        ValidateForm()
    End Sub
    Private Sub Next_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Next_ToolStripButton.Click
        ' The property returns an empty string while the checkbox is unticked, so the IED lookup
        ' runs only when client LNs are exported.
        If Not String.IsNullOrEmpty(Me.SCLFileWithClientLNs) Then
            Dim scl As New SCLLib.cSCL(Me.SCLFileWithClientLNs)
            Dim ieds As SCLLib.cIEDIdentification() = scl.GenerateIEDSummary(True)
            ' List.Contains compares names exactly and case-sensitively, so "ied1" does not match
            ' "IED1".
            If Not (From ied As SCLLib.cIEDIdentification In ieds Select ied.IEDName).ToList.Contains(Me.IedName) Then
                gMsgBox.MessageBox.Show(String.Format(My.Resources.DIALOG_IED_NOT_FOUND_IN_SCL, Me.IedName), My.Application.Info.Title)
                Exit Sub
            End If

        End If

        ' This is the only place the cancelled flag is cleared, and it runs just after every check
        ' above has passed.
        m_Cancelled = False
        Me.Close()

    End Sub
    Private Sub Cancel_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Cancel_ToolStripButton.Click
        Me.Close()
    End Sub
    Private Sub Label_MouseHover(sender As Object, e As EventArgs) Handles lblMCLFile.MouseHover, lblICDFile.MouseHover
        ' The tooltip text is the full path kept in the Tag, so a label with no file chosen shows
        ' no tooltip.
        Show_a_tooltip(My.Resources.TOOLTIP_TITLE, CStr(TryCast(sender, Label).Tag), sender)
    End Sub
    Private Sub Label_MouseLeave(sender As Object, e As EventArgs) Handles lblMCLFile.MouseLeave, lblICDFile.MouseLeave
        Clear_tooltip(sender)
    End Sub

    Private Sub AboutToolStripButton_Click(sender As Object, e As EventArgs) Handles AboutToolStripButton.Click
        Dim About As New frmAbout
        About.ShowDialog()
        About.Dispose()
    End Sub
    Public Sub New(ByVal MCL_File As String, ByVal ICD_File As String, SCL_With_ClientLNs_File As String, IED_Name As String)
        InitializeComponent()
        ' Must run before Find_template_icd below, because it fills m_Templates. With an empty
        ' list, no ICD can be suggested.
        New_Common()

        If Not String.IsNullOrEmpty(MCL_File) Then SetFile(lblMCLFile, MCL_File)
        If Not String.IsNullOrEmpty(ICD_File) Then SetFile(lblICDFile, ICD_File)
        ' Ticking the checkbox raises CheckedChanged, which shows the SCL and IED name controls.
        If Not String.IsNullOrEmpty(SCL_With_ClientLNs_File) Then
            ExportClientLNsCheckBox.Checked = True
            SetFile(lblSclFile, SCL_With_ClientLNs_File)
        End If

        If Not String.IsNullOrEmpty(IED_Name) Then txtIedName.Text = IED_Name

        ' An ICD is looked up from the MCL only when the caller supplied no ICD of its own.
        If Not String.IsNullOrEmpty(MCL_File) AndAlso String.IsNullOrEmpty(ICD_File) Then
            ICD_File = Find_template_icd(MCL_File)
            If Not String.IsNullOrEmpty(ICD_File) Then SetFile(lblICDFile, ICD_File)
        End If
        ' Runs after the checkbox and name are filled, so Next reflects every entry, including
        ' a suggested ICD.
        ValidateForm()
    End Sub
    Public ReadOnly Property Cancelled As Boolean
        Get
            Return m_Cancelled
        End Get
    End Property
    ''' <summary>
    ''' Holds the full path set by SetFile, and Nothing until a file is chosen.
    ''' </summary>
    Public ReadOnly Property MCLFile As String
        Get
            Return CStr(lblMCLFile.Tag)
        End Get
    End Property
    Public ReadOnly Property ICDFile As String
        Get
            Return CStr(lblICDFile.Tag)
        End Get
    End Property
    Public ReadOnly Property SCLFileWithClientLNs As String
        Get
            ' The file counts only while the client LNs are to be exported.
            Return If(ExportClientLNsCheckBox.Checked, CStr(lblSclFile.Tag), String.Empty)
        End Get
    End Property
    Public ReadOnly Property IedName As String
        Get
            ' Returned as typed, without trimming.
            Return txtIedName.Text
        End Get
    End Property

    Private Sub New_Common()
        Wizard_ToolStrip.Renderer = New WizardRenderer
        Me.Text = My.Application.Info.Title
        Me.Icon = My.Resources.SCL_App_icon
        With m_Tooltip
            .UseFading = True
            .UseGradientBackground = True
            .ShowDelay = 50
            .DisplayTime = 3000
            .Placement = gPopup.gPopup.enumPlacement.BottomRight_TopCenter
        End With

        ' The gradient bitmap is sized to the form as it is at construction and runs vertically
        ' from the rafting container color to white.
        Dim bm As New Bitmap(Me.Size.Width, Me.Size.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bm)
        Dim gradientRect As New RectangleF(0F, 0F, Me.Size.Width, Me.Size.Height)
        Dim myBrush As New System.Drawing.Drawing2D.LinearGradientBrush(gradientRect, ProfessionalColors.RaftingContainerGradientEnd, Color.White, Drawing2D.LinearGradientMode.Vertical)
        g.FillRectangle(myBrush, gradientRect)
        myBrush.Dispose()
        Me.BackgroundImage = bm
        g.Dispose()

        ' Parent and RenderMode are set on gMsgBox.MessageBox itself, not on a single message box,
        ' so every later message box uses this form and the professional style.
        gMsgBox.MessageBox.Parent = Me
        gMsgBox.MessageBox.RenderMode = gMsgBox.RenderMode.Professional

        ' Every .icd file under the application directory and all its subdirectories is parsed
        ' here, so startup time grows with the number of templates. Files whose unique ID for the
        ' template IED name is empty are left out.
        For Each filename As String In My.Computer.FileSystem.GetFiles(My.Application.Info.DirectoryPath, FileIO.SearchOption.SearchAllSubDirectories, "*.icd")
            Dim scl As New SCLLib.cSCL(filename)
            If scl Is Nothing = False Then
                Dim uniqueID As String = scl.GetUniqueID(DEFAULT_IED_NAME)
                If Not String.IsNullOrEmpty(uniqueID) Then
                    Dim template As New cTemplateFile
                    template.Filename = filename
                    template.UniqueID = uniqueID
                    m_Templates.Add(template)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Tag keeps the full path and Text only the file name. Resetting ForeColor to ControlText is
    ''' what makes ValidateFileEntry accept the label.
    ''' </summary>
    Private Sub SetFile(DisplayCtl As Label, Filename As String)
        DisplayCtl.Text = IO.Path.GetFileName(Filename)
        DisplayCtl.Tag = Filename
        DisplayCtl.ForeColor = SystemColors.ControlText
    End Sub
    Private Function ValidateFileEntry(ByRef Ctl As Label) As Boolean
        ' Valid only when both hold: the text color is ControlText and the label shows some text.
        If Ctl.ForeColor.Equals(SystemColors.ControlText) AndAlso Not String.IsNullOrEmpty(Ctl.Text) Then Return True
        Return False
    End Function
    ''' <summary>
    ''' FileName is cleared so the dialog opens without a preset name. AddExtension appends
    ''' Default_Ext when the typed name has no extension.
    ''' </summary>
    Private Sub Configure_FileDialog(ByRef Dialog As FileDialog, Title As String, Filter As String, Default_Ext As String)
        Dialog.Title = Title
        Dialog.AddExtension = True
        Dialog.DefaultExt = Default_Ext
        Dialog.Filter = Filter
        Dialog.FileName = String.Empty
    End Sub
    ''' <summary>
    ''' Decodes the MCL to get its unique ID and returns the first template whose ID matches
    ''' exactly. It returns an empty string when decoding fails or nothing matches, and callers
    ''' treat that as no suggestion.
    ''' </summary>
    Private Function Find_template_icd(ByVal MCL_File As String) As String
        Dim mcb As New MCLLib.cMCB
        Dim mcl As New MCLLib.cMCLData
        Dim ied As New SCLLib.cIEDIdentification
        If mcb.DecodeMCLFromMCB(MCL_File, mcl, ied) Then
            For Each t As cTemplateFile In m_Templates
                If t.UniqueID.Equals(mcl.IEDDetails.UniqueID) Then Return t.Filename
            Next
        End If
        Return String.Empty
    End Function
    Public Sub ValidateForm()
        ' Next requires valid ICD and MCL entries. When the checkbox is ticked it also requires a
        ' valid SCL file and a non-empty IED name; for example, with ICD and MCL set, the box
        ' ticked and the name blank, Next stays disabled. When the box is unticked the SCL entries
        ' are ignored.
        Next_ToolStripButton.Enabled = ValidateFileEntry(lblICDFile) AndAlso
                                        ValidateFileEntry(lblMCLFile) AndAlso
                                        If(ExportClientLNsCheckBox.Checked,
                                            ValidateFileEntry(lblSclFile) AndAlso
                                            Not String.IsNullOrEmpty(txtIedName.Text),
                                            True)
    End Sub
    Private Sub Show_a_tooltip(ByVal Title As String, ByVal Tooltip As String, ByVal Control As Object)
        If Not Control Is Nothing AndAlso CType(Control, Control).IsDisposed = False Then
            ' Any tooltip already shown is hidden first, so an empty text only hides it.
            m_Tooltip.HideTooltip()
            If Not String.IsNullOrEmpty(Tooltip) Then
                m_Tooltip.Tooltip_Title = Title
                m_Tooltip.Tooltip_Text = Tooltip
                m_Tooltip.ShowTooltip(CType(Control, Control))
            End If
        End If
    End Sub
    Private Sub Clear_tooltip(ByVal Control As Object)
        If Not Control Is Nothing AndAlso CType(Control, Control).IsDisposed = False Then
            ' The title is cleared as well as the popup being hidden, so nothing from the last
            ' label carries over.
            m_Tooltip.HideTooltip()
            m_Tooltip.Tooltip_Title = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Unchecking only hides the controls; lblSclFile.Tag keeps any chosen path for a later
    ''' checking, but SCLFileWithClientLNs gives no file while unchecked.
    ''' </summary>
    Private Sub ExportClientLNsCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles ExportClientLNsCheckBox.CheckedChanged
        lblIedNameDesc.Visible = ExportClientLNsCheckBox.Checked
        txtIedName.Visible = ExportClientLNsCheckBox.Checked
        lblSclFileDesc.Visible = ExportClientLNsCheckBox.Checked
        lblSclFile.Visible = ExportClientLNsCheckBox.Checked
        BrowseSclButton.Visible = ExportClientLNsCheckBox.Checked
        ' Ticking or unticking changes which entries are required, so Next must be re-evaluated.
        ValidateForm()
    End Sub

    Private Sub SclBrowseButton_Click(sender As Object, e As EventArgs) Handles BrowseSclButton.Click
        Dim fileDialog As New OpenFileDialog
        Dim filter As String = "IID Files (*.iid)|*.iid|" &
            "CID Files (*.cid)|*.cid|" &
            "SCD Files (*.scd)|*.scd|" &
            "All Files (*.*)|*.*"
        Configure_FileDialog(fileDialog, My.Resources.DIALOG_SELECT_SCL_WITH_CLIENTLNS, filter, "scl")
        If fileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' A cancelled dialog leaves any earlier SCL choice in place.
            If Not String.IsNullOrEmpty(fileDialog.FileName) Then SetFile(lblSclFile, fileDialog.FileName)
        End If
        lblSclFile.Focus()
        ValidateForm()
    End Sub

    Private Sub LblIedName_TextChanged(sender As Object, e As EventArgs) Handles txtIedName.TextChanged
        ' Each edit of the name re-evaluates Next, since an empty name blocks it while the
        ' checkbox is ticked.
        ValidateForm()
    End Sub
End Class
