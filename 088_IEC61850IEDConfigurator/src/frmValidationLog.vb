' Loads a validation log XML file, turns each Exception element into a list item kept in memory,
' and shows a filtered subset of those items in the list view. PerformPreProcessing must run
' before the form is shown, because it parses the file, builds m_Log_entries and fills the section
' filter. The Shown event then displays everything and clears m_Init. After that, the toolbar
' buttons and the combo box re-filter the cached items without reading the XML again. Export_log
' walks the same navigator again to write an RTF or plain-text report.
Imports System.Windows.Forms

Imports System.ComponentModel
Imports System.Drawing
Imports System.Xml.XPath
Imports System.IO

Public Class frmValidationLog
    Private m_xNav As XPathNavigator = Nothing
    ''' <summary>
    ''' Running numbers per category, starting at 1; each new entry takes the current value and
    ''' increments it, and Reset_log puts all three back to 1.
    ''' </summary>
    Private m_Error_num As Integer = 1
    Private m_Warning_num As Integer = 1
    Private m_Message_num As Integer = 1
    ''' <summary>
    ''' ListViewItem objects built once per load; Display_log re-adds these same instances instead
    ''' of creating new ones.
    ''' </summary>
    Private m_Log_entries As New ArrayList
    ''' <summary>
    ''' Stays True until the form is shown, so SelectedIndexChanged raised during setup does not
    ''' redraw and PerformPreProcessing leaves the first display to the Shown handler.
    ''' </summary>
    Private m_Init As Boolean = True
    ''' <summary>
    ''' Designer captions captured once in the constructor, so each load prefixes a fresh count
    ''' instead of stacking counts onto an already prefixed caption.
    ''' </summary>
    Private m_Default_txt_Error As String = String.Empty
    Private m_Default_txt_Warning As String = String.Empty
    Private m_Default_txt_Info As String = String.Empty

    ' Method for closing
    Private Sub frmNewLog_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Save settings
        With My.Settings
            ' Column order
            .Log_Col_order_icon = Me.colIcon.DisplayIndex
            .Log_Col_order_Num = Me.colNum.DisplayIndex
            .Log_Col_order_Desc = Me.colDescription.DisplayIndex
            .Log_Col_order_Cat = Me.colCat.DisplayIndex
            ' Persists the current column DisplayIndex values so the constructor can restore the
            ' user's column order next time.
            .Save()
        End With
    End Sub

    ' Method for showing
    Private Sub frmNewLog_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Set icon
        Icon = MyParentControl.TheIcon

        ' Setting index 0 raises SelectedIndexChanged, but m_Init is still True so that handler
        ' does nothing; the display is done explicitly below.
        Filter_ToolStripComboBox.SelectedIndex = 0 ' Display all

        ' Display all
        Display_log(True, True, True)

        ' Can choose filters
        m_Init = False
    End Sub

    ' Method for filtering entries
    Private Sub ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles Errors_ToolStripButton.Click, Warnings_ToolStripButton.Click, Messages_ToolStripButton.Click
        ' The handler flips Checked itself, then rebuilds the view from the new state of all three
        ' buttons.
        Dim Tool As ToolStripButton = DirectCast(sender, ToolStripButton)
        Tool.Checked = Not Tool.Checked

        ' Index 0 is the "<No filter>" placeholder and maps to an empty string, which Display_log
        ' treats as no section filter; any other index passes the section title, e.g. the title at
        ' index 2.
        Dim SelectedText As String = CStr(IIf(Filter_ToolStripComboBox.SelectedIndex <> 0, Filter_ToolStripComboBox.SelectedItem, String.Empty))
        Display_log(Errors_ToolStripButton.Checked, Warnings_ToolStripButton.Checked, Messages_ToolStripButton.Checked, SelectedText)
    End Sub

    ' Method for filtering entries using a filter combobox
    Private Sub Filter_ToolStripComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles Filter_ToolStripComboBox.SelectedIndexChanged

        ' Skips redisplay while m_Init is True, which covers the index changes made by Reset_log
        ' and by the Shown handler.
        If m_Init = False Then
            Dim SelectedText As String = CStr(IIf(Filter_ToolStripComboBox.SelectedIndex <> 0, Filter_ToolStripComboBox.SelectedItem, String.Empty))
            Display_log(Errors_ToolStripButton.Checked, Warnings_ToolStripButton.Checked, Messages_ToolStripButton.Checked, SelectedText)
        End If

    End Sub

    ' Method for Save button
    Private Sub SaveToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripButton.Click
        Dim Filepath As String = String.Empty

        Try
            Dim SFD As New SaveFileDialog
            SFD.CheckPathExists = True
            SFD.Title = My.Resources.TITLE_EXPORT_FILE ' "Export File"
            SFD.AddExtension = True ' Enable file extension
            SFD.DefaultExt = ".txt" ' Default file extension

            ' Filter files by extension
            SFD.Filter = My.Resources.FILETYPE_TXT & " (txt)|*.txt|" & My.Resources.FILETYPE_RTF & " (rtf)|*.rtf|" & My.Resources.FILETYPE_ALL_FILES & " (*.*)|*.*"

            ' Cancelling the dialog writes nothing; only SecurityException is caught below, so
            ' other exceptions from Export_log reach the caller.
            If SFD.ShowDialog(MyParentControl) = Windows.Forms.DialogResult.OK Then
                Filepath = SFD.FileName
                Export_log(Filepath)
            End If

        Catch ex As System.Security.SecurityException
            cApplicationMessageBox.Show(My.Resources.ERROR_INCORRECT_PRIVILEGES & ControlChars.NewLine & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End Try
    End Sub

    ' Method for initializing components
    Public Sub New(ByVal Title As String)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' Load preferences on column display index
        With My.Settings
            ' Restoring column order must follow InitializeComponent, because the columns exist
            ' only after it runs.
            Me.colIcon.DisplayIndex = .Log_Col_order_icon
            Me.colNum.DisplayIndex = .Log_Col_order_Num
            Me.colDescription.DisplayIndex = .Log_Col_order_Desc
            Me.colCat.DisplayIndex = .Log_Col_order_Cat
        End With

        ' Set title
        Me.Text = Title

        ' Series buttons text
        m_Default_txt_Error = Errors_ToolStripButton.Text
        m_Default_txt_Warning = Warnings_ToolStripButton.Text
        m_Default_txt_Info = Messages_ToolStripButton.Text

        ' Provide help
        MyHelpProvider.HelpNamespace = Application.StartupPath & My.Resources.HelpFile
    End Sub

    ' Method for interpreting XML log file
    Public Function PerformPreProcessing(ByVal Log_file As String) As Boolean
        ' Reset log
        Reset_log()

        ' Set help
        Register_controls_help_keyword(Me.Controls, MyHelpProvider.GetHelpKeyword(Me))

        ' Parse XML file
        Dim xdoc As New XPathDocument(Log_file)
        ' The navigator is kept in a field because Process_log_section and Export_log query it
        ' again later.
        m_xNav = xdoc.CreateNavigator()

        ' Summary
        Errors_ToolStripButton.Text = Get_SingleNode_value(m_xNav, "./Exceptions/Summary/Errors") & " " & m_Default_txt_Error
        ' A missing summary node yields an empty string, so the caption becomes a leading space
        ' plus the default text; a node value of 3 gives "3 " followed by the designer caption.
        Warnings_ToolStripButton.Text = Get_SingleNode_value(m_xNav, "./Exceptions/Summary/Warnings") & " " & m_Default_txt_Warning
        Messages_ToolStripButton.Text = Get_SingleNode_value(m_xNav, "./Exceptions/Summary/Informations") & " " & m_Default_txt_Info

        ' Exceptions
        Dim xItr As XPathNodeIterator = m_xNav.Select("./Exceptions/Section/@Title")
        If Not (xItr Is Nothing) Then
            Dim Seen_titles As New ArrayList
            ' A title is processed once even if several sections share it, because
            ' Process_log_section selects every section with that title; their entries are
            ' numbered together, and the combo gets one item per distinct title.
            For Each xNav As XPathNavigator In xItr
                If Not Seen_titles.Contains(xNav.Value) Then
                    Seen_titles.Add(xNav.Value)
                    Process_log_section(xNav.Value)
                    Me.Filter_ToolStripComboBox.Items.Add(xNav.Value)
                End If
            Next
        End If

        ' When reloading an already shown form, this redraws with the current buttons and no
        ' section filter, since Reset_log put the combo back on its placeholder.
        If Not m_Init Then
            Display_log(Errors_ToolStripButton.Checked, Warnings_ToolStripButton.Checked, Messages_ToolStripButton.Checked)
        End If

        Return True
    End Function

    Public Function GetFormText() As String
        Return Me.Text
    End Function

    Private ReadOnly Property MyParentControl() As IMainForm
        Get
            ' IIf evaluates both arguments; the chosen container must implement IMainForm for the
            ' cast to succeed.
            Return DirectCast(IIf(Me.IsMdiChild, Me.MdiParent, Me.Parent), IMainForm)
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string when the path matches nothing, so callers can concatenate the result
    ''' without checking for Nothing.
    ''' </summary>
    Private Function Get_SingleNode_value(ByRef xNav As XPathNavigator, ByVal xPath As String) As String
        Dim value As String = String.Empty
        Dim xtemp As XPathNavigator = xNav.SelectSingleNode(xPath)
        If Not (xtemp Is Nothing) Then
            value = xtemp.Value
        End If
        Return value
    End Function

    ' Builds an XPath string literal for any text
    Private Function Get_XPath_literal(ByVal Value As String) As String
        If Value Is Nothing Then
            Value = String.Empty
        End If

        ' Text without double quotes is wrapped in double quotes; otherwise, text without
        ' apostrophes is wrapped in apostrophes.
        If Not Value.Contains("""") Then
            Return """" & Value & """"
        ElseIf Not Value.Contains("'") Then
            Return "'" & Value & "'"
        End If

        ' Text containing both quote kinds is split at each double quote and rebuilt with concat,
        ' e.g. a"b'c becomes concat("a", '"', "b'c").
        Return "concat(""" & Value.Replace("""", """, '""', """) & """)"
    End Function

    Private Sub Reset_log()
        m_Log_entries.Clear()
        m_Error_num = 1
        m_Warning_num = 1
        m_Message_num = 1

        ' Filter combo-box
        Filter_ToolStripComboBox.Items.Clear()
        ' The placeholder must stay at index 0, because both filter handlers treat index 0 as no
        ' filter.
        Filter_ToolStripComboBox.Items.Add("<No filter>")
        Filter_ToolStripComboBox.SelectedIndex = 0
    End Sub

    Private Sub Process_log_section(ByVal Section_title As String)
        If Not m_xNav Is Nothing Then
            ' The title is turned into an XPath literal so titles containing quotes still form a
            ' valid predicate.
            Dim xItr As XPathNodeIterator = m_xNav.Select("./Exceptions/Section[@Title=" & Get_XPath_literal(Section_title) & "]/Exception")

            If Not (xItr Is Nothing) Then
                For Each xNav As XPathNavigator In xItr
                    Dim Category As String = Get_SingleNode_value(xNav, "./@Category")
                    Dim Desc As String = Get_SingleNode_value(xNav, "./Description")

                    ' A new item already holds subitem 0 as its own text; three more give the four
                    ' slots addressed by the column Index values below.
                    Dim Li As New ListViewItem
                    Li.SubItems.Add("")
                    Li.SubItems.Add("")
                    Li.SubItems.Add("")

                    ' ERROR and WARNING have their own counters, and any other category value,
                    ' including a missing one, uses the message counter; for example ERROR,
                    ' INFORMATION, ERROR are numbered 1, 1, 2.
                    Dim Code As Integer = 1
                    If String.Equals(Category, "ERROR") Then
                        Code = m_Error_num
                        m_Error_num += 1
                    ElseIf String.Equals(Category, "WARNING") Then
                        Code = m_Warning_num
                        m_Warning_num += 1
                    Else
                        Code = m_Message_num
                        m_Message_num += 1
                    End If

                    ' The raw category string serves both as the image list key and as the value
                    ' Display_log filters on.
                    Li.ImageKey = Category
                    Li.SubItems(colNum.Index).Text = Code.ToString
                    Li.SubItems(colDescription.Index).Text = Desc
                    Li.SubItems(colCat.Index).Text = Section_title

                    ' Set tooltip
                    Li.ToolTipText = Desc

                    ' Add entry
                    m_Log_entries.Add(Li)
                Next
            End If
        End If
    End Sub

    Private Sub Display_log(ByVal Show_Errors As Boolean, _
                            ByVal Show_warnings As Boolean, _
                            ByVal Show_messages As Boolean, _
                            Optional ByVal Category_filter As String = "")

        ' BeginUpdate and EndUpdate suspend repainting while the whole list is rebuilt.
        lvEntries.BeginUpdate()

        ' Reset view
        lvEntries.Items.Clear()

        ' Items are cleared from the view first because a ListViewItem can belong to only one list
        ' at a time, so re-adding the cached instances would otherwise fail.
        For Each Li As ListViewItem In m_Log_entries
            ' Add item
            Dim Add_item As Boolean = False

            ' Only exact ERROR, WARNING or INFORMATION keys can pass, so an entry with any other
            ' category is numbered but never shown.
            If ((String.Equals(Li.ImageKey, "ERROR") AndAlso Show_Errors) Or _
                (String.Equals(Li.ImageKey, "WARNING") AndAlso Show_warnings) Or _
                (String.Equals(Li.ImageKey, "INFORMATION") AndAlso Show_messages)) Then

                If String.IsNullOrEmpty(Category_filter) Then
                    Add_item = True
                Else
                    ' The section filter is an exact, case-sensitive match on the title stored in
                    ' the section column.
                    Add_item = String.Equals(Li.SubItems(colCat.Index).Text, Category_filter)
                End If
            End If

            ' Add item
            If Add_item Then
                lvEntries.Items.Add(Li)
            End If
        Next

        lvEntries.EndUpdate()
    End Sub

    Private Sub Export_log(ByVal DestinationFilename As String)
        ' Prepare to output log
        Using TitleFont As New Font("Arial", 12, FontStyle.Bold), SectionFont As New Font("Arial", 8, FontStyle.Underline),
              EntryFont As New Font("Arial", 8, FontStyle.Regular), rtb As New RichTextBox()

            ' Root element
            rtb.SelectionFont = TitleFont
            rtb.SelectionColor = Color.Black
            ' The report heading comes from the root Name attribute and is empty when that
            ' attribute is absent.
            rtb.SelectedText = ControlChars.NewLine & Get_SingleNode_value(m_xNav, "./Exceptions/@Name") & ControlChars.NewLine

            Dim xItr As XPathNodeIterator = m_xNav.Select("./Exceptions/Section")

            If (xItr.Count > 0) Then
                For Each ModuleNav As XPathNavigator In xItr
                    rtb.SelectionFont = SectionFont
                    rtb.SelectionColor = Color.Black
                    rtb.SelectionBullet = False
                    ' Unlike the list view, export walks sections in document order, so sections
                    ' that share a title are written as separate headings.
                    rtb.SelectedText = ControlChars.NewLine & Get_SingleNode_value(ModuleNav, "./@Title") & ControlChars.NewLine & ControlChars.NewLine

                    ' Process exceptions
                    Dim xSectionItr As XPathNodeIterator = ModuleNav.Select("Exception")

                    For Each ExceptionNav As XPathNavigator In xSectionItr
                        Dim Category As String = String.Empty

                        rtb.SelectionFont = EntryFont
                        rtb.SelectionColor = Color.Black
                        rtb.SelectionBullet = True
                        rtb.BulletIndent = 20

                        ' The category selects a localized label and a colour; an unknown category
                        ' leaves the label empty and the colour black, giving a line starting with
                        ' ": ".
                        Select Case ExceptionNav.GetAttribute("Category", String.Empty).ToString
                            Case "ERROR"
                                Category = My.Resources.VALUE_ERROR : rtb.SelectionColor = Color.Red
                            Case "INFORMATION"
                                Category = My.Resources.VALUE_INFORMATION : rtb.SelectionColor = Color.Blue
                            Case "WARNING"
                                Category = My.Resources.VALUE_WARNING : rtb.SelectionColor = Color.OrangeRed
                        End Select

                        ' Get exception
                        Dim DescriptionNav As XPathNavigator = ExceptionNav.SelectSingleNode("Description")
                        ' Each exception becomes one bulleted line, and bulleting is switched off
                        ' afterwards so the next section heading is not bulleted.
                        rtb.SelectedText = Category & ": " & DescriptionNav.Value & ControlChars.NewLine

                        ' End bullet
                        rtb.SelectionBullet = False
                    Next
                Next

            Else
                ' No exceptions
                rtb.SelectionFont = EntryFont
                rtb.SelectionColor = Color.Black
                rtb.SelectedText = ControlChars.NewLine & My.Resources.VALIDATION_NO_EXCEPTIONS_FOUND & ControlChars.NewLine & ControlChars.NewLine
            End If

            ' Save log
            Dim fExtension As String = System.IO.Path.GetExtension(DestinationFilename).ToUpperInvariant

            ' Select filetype
            Select Case fExtension
                Case ".RTF"
                    rtb.SaveFile(DestinationFilename, RichTextBoxStreamType.RichText)
                Case ".TXT"
                    rtb.SaveFile(DestinationFilename, RichTextBoxStreamType.PlainText)
                Case Else
                    rtb.SaveFile(DestinationFilename, RichTextBoxStreamType.PlainText)
            End Select

            ' Close document
        End Using
    End Sub

    Private Sub Register_controls_help_keyword(ByRef Parent As Object, ByVal HelpKeyword As String)

        ' Walks the control tree recursively; a control that already has a keyword keeps it, but
        ' its children are still visited and given the form's keyword if they have none.
        For Each childControl As Control In DirectCast(Parent, IEnumerable)
            If String.IsNullOrEmpty(MyHelpProvider.GetHelpKeyword(childControl)) Then
                MyHelpProvider.SetHelpKeyword(childControl, HelpKeyword)
                MyHelpProvider.SetHelpNavigator(childControl, HelpNavigator.Topic)
            End If

            If childControl.Controls.Count > 0 Then
                Register_controls_help_keyword(childControl.Controls, HelpKeyword)
            End If
        Next
    End Sub
End Class
