' Runs a validation through cMCLValidation, reads the XML report file it returns, and shows its
' Exception elements as a filterable, numbered list. Parse_validation_results turns each Exception
' into a ListViewItem cached in m_Log_entries and keeps the parsed document in m_xNav. Display_log
' refills the list view from that cache whenever the error, warning or information toggles or the
' section filter combo change. Export_log rebuilds its text from m_xNav rather than the cache, so
' a validation must have run before the save button is used. The host hears of refresh requests
' and double-clicked entries only through the two events.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections
Imports System.Windows.Forms
Imports System.Xml.XPath
Imports System.ComponentModel

Public Class ctlValidationLog

    ''' <summary>
    ''' Raised by the refresh button; the control does not validate by itself, so the handler must
    ''' call Validate_MCL.
    ''' </summary>
    Public Event Validation_required()
    ''' <summary>
    ''' Category gets the entry's ImageKey (ERROR, WARNING or INFORMATION as read from the report),
    ''' Group gets its section title and Description its text.
    ''' </summary>
    Public Event Entry_double_clicked(ByVal Category As String, ByVal Group As String, ByVal Description As String)

    ''' <summary>
    ''' Parsed report kept after the report file is deleted; Export_log reads from it, so it must be
    ''' set by a parse before any export.
    ''' </summary>
    Private m_xNav As XPathNavigator = Nothing
    ''' <summary>
    ''' Each counter holds the next number to hand out, so it starts at 1 and ends one past the
    ''' count of that kind of entry.
    ''' </summary>
    Private m_Error_num As Integer = 1
    Private m_Warning_num As Integer = 1
    Private m_Message_num As Integer = 1
    ''' <summary>
    ''' ListViewItems built once per parse; Display_log re-adds subsets of these same objects
    ''' instead of rebuilding them.
    ''' </summary>
    Private m_Log_entries As New ArrayList
    ''' <summary>
    ''' While True, the filter combo handler and the display at the end of a parse do nothing.
    ''' </summary>
    Private m_Init As Boolean = False
    Private m_Default_txt_Error As String = String.Empty
    Private m_Default_txt_Warning As String = String.Empty
    Private m_Default_txt_Info As String = String.Empty
    ''' <summary>
    ''' Designer caption of the jump-to menu item, holding a "%s" placeholder that ctxMenu_Opening
    ''' replaces each time the menu opens.
    ''' </summary>
    Private m_Default_menu As String = String.Empty

    Private Sub RefreshStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshStripButton.Click
        RaiseEvent Validation_required()
    End Sub

    Private Sub lvEntries_ColumnReordered(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnReorderedEventArgs) Handles lvEntries.ColumnReordered
        With My.Settings
            .Log_Col_order_icon = Me.colIcon.DisplayIndex
            .Log_Col_order_Num = Me.colNum.DisplayIndex
            .Log_Col_order_Desc = Me.colDescription.DisplayIndex
            .Log_Col_order_Cat = Me.colCat.DisplayIndex
            .Save()
        End With
    End Sub

    Private Sub ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Warnings_ToolStripButton.Click, Errors_ToolStripButton.Click, Messages_ToolStripButton.Click

        Dim Tb As ToolStripButton = CType(sender, ToolStripButton)
        ' Checked is flipped here, before the redraw, so Display_log sees the state the click has
        ' just produced.
        Tb.Checked = Not Tb.Checked

        ' Index 0 is the "<No filter>" entry added by Reset_log; it maps to an empty string, which
        ' AddItems treats as no section filter.
        Dim MyCatFilter As String = CType(IIf(Filter_ToolStripComboBox.SelectedIndex <> 0, _
                                                Filter_ToolStripComboBox.SelectedItem, String.Empty), String)
        Display_log(Me.Errors_ToolStripButton.Checked, Me.Warnings_ToolStripButton.Checked, Me.Messages_ToolStripButton.Checked, MyCatFilter)

    End Sub

    Private Sub Filter_ToolStripComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Filter_ToolStripComboBox.SelectedIndexChanged

        If Not m_Init Then

            Dim MyCatFilter As String = CType(IIf(Filter_ToolStripComboBox.SelectedIndex <> 0, _
                                                   Filter_ToolStripComboBox.SelectedItem, String.Empty), String)
            Display_log(Me.Errors_ToolStripButton.Checked, Me.Warnings_ToolStripButton.Checked, Me.Messages_ToolStripButton.Checked, MyCatFilter)

        End If
    End Sub

    Private Sub SaveToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveToolStripButton.Click

        Dim ExportFileName As String = String.Empty

        Try

            Dim ExportFile As New SaveFileDialog
            ExportFile.CheckPathExists = True
            ExportFile.Title = My.Resources.TITLE_EXPORT_FILE
            ExportFile.AddExtension = True
            ExportFile.DefaultExt = ".txt"
            ExportFile.Filter = My.Resources.FILETYPE_TXT + " (txt)|*.txt|" + My.Resources.FILETYPE_RTF + " (rtf)|*.rtf|" + My.Resources.FILETYPE_ALL_FILES + " (*.*)|*.*"

            ' Export only happens on OK; a cancelled dialog writes nothing.
            If (ExportFile.ShowDialog() = Windows.Forms.DialogResult.OK) Then

                ExportFileName = ExportFile.FileName
                Export_log(ExportFileName)

            End If

        Catch es As System.Security.SecurityException
            ' Only a SecurityException is caught here; failures while writing the file are
            ' reported inside Export_log.
            cApplicationMessageBox.Show(My.Resources.ERROR_INCORRECT_PRIVILEGES & ControlChars.NewLine & es.Message, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    Private Sub lvEntries_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvEntries.DoubleClick

        If Me.lvEntries.SelectedItems.Count > 0 Then
            For Each lvi As ListViewItem In Me.lvEntries.SelectedItems
                ' One event per selected entry, so a multi-selection raises several events in
                ' selection order.
                RaiseEvent Entry_double_clicked(lvi.ImageKey, lvi.SubItems(Me.colCat.Index).Text, lvi.SubItems(Me.colDescription.Index).Text)
            Next

        End If

    End Sub

    Private Sub JumpToMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles JumpToMenuItem.Click
        Me.lvEntries_DoubleClick(sender, New EventArgs)
    End Sub

    Private Sub ctxMenu_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles ctxMenu.Opening

        If Me.lvEntries.SelectedItems.Count > 0 Then
            ' Information entries offer no jump, so the menu is cancelled for them and when
            ' nothing is selected.
            If Not Me.lvEntries.SelectedItems(0).ImageKey.Equals("INFORMATION") Then
                ' Any key other than ERROR gets the warning wording, e.g. a caption "Go to %s"
                ' becomes "Go to " plus VALUE_WARNING for a WARNING entry.
                Me.JumpToMenuItem.Text = m_Default_menu.Replace("%s", CType(IIf(Me.lvEntries.SelectedItems(0).ImageKey.Equals("ERROR"), _
                                           My.Resources.VALUE_ERROR, My.Resources.VALUE_WARNING), String))
            Else
                e.Cancel = True
            End If
        Else
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' Restores the saved column order and captures the designer captions before any parse
    ''' overwrites the toolbar texts with counts.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.colIcon.DisplayIndex = My.Settings.Log_Col_order_icon
        Me.colNum.DisplayIndex = My.Settings.Log_Col_order_Num
        Me.colDescription.DisplayIndex = My.Settings.Log_Col_order_Desc
        Me.colCat.DisplayIndex = My.Settings.Log_Col_order_Cat
        Me.m_Default_txt_Error = Me.Errors_ToolStripButton.Text
        Me.m_Default_txt_Warning = Me.Warnings_ToolStripButton.Text
        Me.m_Default_txt_Info = Me.Messages_ToolStripButton.Text
        Me.m_Default_menu = Me.JumpToMenuItem.Text

    End Sub

    ''' <summary>
    ''' Validates, parses the report, deletes the report file, then shows the list unfiltered with
    ''' the current toggle states.
    ''' </summary>
    Public Sub Validate_MCL(ByRef IED As SCLLib.cIEDIdentification, ByRef MCLScratchPad As MCLLib.cMCLData, ByVal SCL_Template As String)
        'Perform the validation
        Dim MCLval As New cMCLValidation
        Dim Report As String = MCLval.PerformValidation(IED, SCL_Template, MCLScratchPad, "Validation")

        'Parse validation results and generate
        Call Parse_validation_results(Report)
        ' The file is removed once parsed; the data lives on only in m_xNav and m_Log_entries.
        Call System.IO.File.Delete(Report)

        ' Back to "<No filter>"; this can fire SelectedIndexChanged, which redraws once more
        ' before the explicit call below.
        Filter_ToolStripComboBox.SelectedIndex = 0
        Display_log(Me.Errors_ToolStripButton.Checked, Me.Warnings_ToolStripButton.Checked, Me.Messages_ToolStripButton.Checked)

    End Sub

    Public ReadOnly Property ValErrCount() As Integer
        Get
            ' Counters start at 1, so three ERROR entries leave m_Error_num at 4 and this returns
            ' 3; it stays 0 before any parse.
            Return m_Error_num - 1
        End Get
    End Property

    ''' <summary>
    ''' Clears the old state, then loads the report, sets the toolbar counts from the Summary
    ''' element, and builds entries and filter choices section by section in document order.
    ''' </summary>
    Private Function Parse_validation_results(ByVal Log_file As String) As Boolean

        'reset the log controls
        Call Reset_log()

        'create an xpath navigator to access the elements and attributes of the VLog
        m_xNav = New XPathDocument(Log_file).CreateNavigator

        'Set exceptions summary values in toolbar
        Me.Errors_ToolStripButton.Text = Get_SingleNode_value(m_xNav, "./Exceptions/Summary/Errors") + " " + m_Default_txt_Error
        Me.Warnings_ToolStripButton.Text = Get_SingleNode_value(m_xNav, "./Exceptions/Summary/Warnings") + " " + m_Default_txt_Warning
        Me.Messages_ToolStripButton.Text = Get_SingleNode_value(m_xNav, "./Exceptions/Summary/Informations") + " " + m_Default_txt_Info

        'Process each section in the log
        Dim xNodeIter As XPathNodeIterator = m_xNav.Select("./Exceptions/Section/@Title")
        If Not xNodeIter Is Nothing Then
            For Each xNav As XPathNavigator In xNodeIter
                Process_log_section(xNav.Value)
                ' Each section title becomes a filter choice after "<No filter>", so combo index 1
                ' is the first section.
                Me.Filter_ToolStripComboBox.Items.Add(xNav.Value)
            Next
        End If

        'Display log
        If Not m_Init Then Display_log(Me.Errors_ToolStripButton.Checked, Me.Warnings_ToolStripButton.Checked, Me.Messages_ToolStripButton.Checked)

        Return True

    End Function

    ''' <summary>
    ''' Returns an empty string when the path matches nothing, so a missing summary node gives a
    ''' caption that starts with a space.
    ''' </summary>
    Private Function Get_SingleNode_value(ByRef xNav As XPathNavigator, ByVal xPath As String) As String

        Dim Value As String = String.Empty
        Dim xNode As XPathNavigator = xNav.SelectSingleNode(xPath)

        If Not xNode Is Nothing Then Value = xNode.Value

        Return Value

    End Function

    ''' <summary>
    ''' Must run before a parse, or entries and filter choices from the previous report would be
    ''' mixed in and numbering would continue from the old counts.
    ''' </summary>
    Private Sub Reset_log()

        'Reset log collections 
        m_Log_entries.Clear()

        'Init number of entries
        Me.m_Error_num = 1
        Me.m_Warning_num = 1
        Me.m_Message_num = 1

        Me.Filter_ToolStripComboBox.Items.Clear()
        ' Fixed as index 0; the filter handlers rely on this position to mean no filter.
        Me.Filter_ToolStripComboBox.Items.Add("<No filter>")
        Me.Filter_ToolStripComboBox.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Appends one cached entry per Exception of the named section, numbering each category on its
    ''' own, so ERROR, WARNING, ERROR are numbered 1, 1, 2.
    ''' </summary>
    Private Sub Process_log_section(ByVal Section_title As String)

        If Not Me.m_xNav Is Nothing Then

            Dim xNodeIter As XPathNodeIterator

            ' The title is placed between double quotes in the XPath, so a title that holds a
            ' double quote yields a different query.
            xNodeIter = m_xNav.Select("./Exceptions/Section[@Title=""" + Section_title + """]/Exception")

            If Not xNodeIter Is Nothing Then

                For Each xNav As XPathNavigator In xNodeIter

                    Dim MyCat As String = Get_SingleNode_value(xNav, "./@Category")
                    Dim MyDesc As String = Get_SingleNode_value(xNav, "./Description")

                    'Add the item
                    Dim TempLVI As New ListViewItem

                    'Add subitems - must match the number of subitems
                    TempLVI.SubItems.Add("")
                    ' A new ListViewItem already has one subitem for its own text; three more give
                    ' four, one per column, so SubItems(column.Index) is in range.
                    TempLVI.SubItems.Add("")
                    TempLVI.SubItems.Add("")

                    'Set the Log image
                    Dim MyLogNum As Integer = 1
                    ' Any category other than ERROR or WARNING is numbered with the messages, but
                    ' its ImageKey stays the raw category, and AddItems matches on that key.
                    If String.Equals(MyCat, "ERROR") Then
                        MyLogNum = Me.m_Error_num
                        Me.m_Error_num += 1
                    ElseIf String.Equals(MyCat, "WARNING") Then
                        MyLogNum = Me.m_Warning_num
                        Me.m_Warning_num += 1
                    Else
                        MyLogNum = Me.m_Message_num
                        Me.m_Message_num += 1
                    End If
                    TempLVI.ImageKey = MyCat
                    ' Column.Index is the column's position in the collection, not its
                    ' DisplayIndex, so user reordering does not change which subitem is written.
                    TempLVI.SubItems(Me.colNum.Index).Text = MyLogNum.ToString
                    TempLVI.SubItems(Me.colDescription.Index).Text = MyDesc
                    TempLVI.SubItems(Me.colCat.Index).Text = Section_title
                    TempLVI.ToolTipText = MyDesc

                    Me.m_Log_entries.Add(TempLVI)

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Name is matched exactly and case-sensitively against ImageKey; an empty Category_filter
    ''' accepts every section.
    ''' </summary>
    Private Sub AddItems(ByVal Name As String, Optional ByVal Category_filter As String = "")

        'Add Items to listview
        Dim Filter_ok As Boolean

        For Each Entry As ListViewItem In m_Log_entries

            Filter_ok = False
            If String.Equals(Entry.ImageKey, Name) Then

                If String.IsNullOrEmpty(Category_filter) Then
                    Filter_ok = True
                Else
                    Filter_ok = String.Equals(Entry.SubItems(Me.colCat.Index).Text, Category_filter)
                End If
            End If

            If Filter_ok Then Me.lvEntries.Items.Add(Entry)

        Next

    End Sub

    ''' <summary>
    ''' Entries come out grouped by kind (errors, then warnings, then messages) and keep their parse
    ''' order within each group.
    ''' </summary>
    Private Sub Display_log(ByVal Show_Errors As Boolean, ByVal Show_warnings As Boolean, ByVal Show_messages As Boolean, Optional ByVal Category_filter As String = "")

        'prepare the listview for items insertion
        Me.lvEntries.BeginUpdate()
        ' Clearing detaches the cached items so they can be added again; an item cannot belong to
        ' two list views at once.
        Me.lvEntries.Items.Clear()
        'add items according to the selected filter
        If Show_Errors Then Call AddItems("ERROR", Category_filter)
        If Show_warnings Then Call AddItems("WARNING", Category_filter)
        If Show_messages Then Call AddItems("INFORMATION", Category_filter)
        'Make the listview to process the inserted items
        Me.lvEntries.EndUpdate()
        ' Save is disabled when the filters leave the list empty, even though the report may still
        ' hold hidden entries.
        Me.SaveToolStripButton.Enabled = Me.lvEntries.Items.Count > 0

    End Sub


    ''' <summary>
    ''' Builds formatted text in an off-screen RichTextBox by setting SelectedText, which inserts at
    ''' the caret using the selection font, colour and bullet set just before.
    ''' </summary>
    Private Sub Export_log(ByVal DestinationFilename As String)

        'Exports all the log including hidden Category
        Dim OutputText As New RichTextBox
        Dim TitleFont As New Font("Arial", 12, FontStyle.Bold)
        Dim SectionFont As New Font("Arial", 8, FontStyle.Underline)
        Dim EntryFont As New Font("Arial", 8, FontStyle.Regular)
        OutputText.SelectionFont = TitleFont
        OutputText.SelectionColor = Color.Black
        OutputText.SelectedText = ControlChars.NewLine + Get_SingleNode_value(m_xNav, "./Exceptions/@Name") + ControlChars.NewLine

        'Process each section in the log
        Dim xNodeIter As XPathNodeIterator = m_xNav.Select("./Exceptions/Section")
        ' A report with no Section elements gets a single "no exceptions" line instead.
        If xNodeIter.Count > 0 Then

            For Each xNav As XPathNavigator In xNodeIter
                OutputText.SelectionFont = SectionFont
                OutputText.SelectionColor = Color.Black
                ' Bullets are turned off so the section title is not indented like the entries
                ' below it.
                OutputText.SelectionBullet = False
                OutputText.SelectedText = ControlChars.NewLine + Get_SingleNode_value(xNav, "./@Title") + ControlChars.NewLine + ControlChars.NewLine

                Dim xExceptionsNodeIter As XPathNodeIterator = xNav.Select("Exception")

                For Each xExceptionNav As XPathNavigator In xExceptionsNodeIter

                    Dim Tmp1 As String = String.Empty

                    OutputText.SelectionFont = EntryFont
                    OutputText.SelectionColor = Color.Black
                    OutputText.SelectionBullet = True
                    OutputText.BulletIndent = 20

                    ' The toolbar toggles still apply: an unchecked kind is skipped with Continue
                    ' For, which moves on to the next Exception.
                    Select Case xExceptionNav.GetAttribute("Category", "").ToString()

                        Case "ERROR"
                            If Me.Errors_ToolStripButton.Checked Then
                                Tmp1 = My.Resources.VALUE_ERROR
                                OutputText.SelectionColor = Color.Red
                            Else
                                Continue For
                            End If

                        Case "INFORMATION"
                            If Me.Messages_ToolStripButton.Checked Then
                                Tmp1 = My.Resources.VALUE_INFORMATION
                                OutputText.SelectionColor = Color.Blue
                            Else
                                Continue For
                            End If

                        Case "WARNING"
                            If Me.Warnings_ToolStripButton.Checked Then
                                Tmp1 = My.Resources.VALUE_WARNING
                                OutputText.SelectionColor = Color.OrangeRed
                            Else
                                Continue For
                            End If
                    End Select

                    Dim Node As XPathNavigator = xExceptionNav.SelectSingleNode("Description")
                    ' A category outside the three cases keeps an empty label and black text, so
                    ' its line starts with ": ".
                    OutputText.SelectedText = Tmp1 + ": " + Node.Value + ControlChars.NewLine
                    ' Reset after each entry so the next section title is written without a
                    ' bullet.
                    OutputText.SelectionBullet = False

                Next

            Next

        Else
            OutputText.SelectionFont = EntryFont
            OutputText.SelectionColor = Color.Black
            OutputText.SelectedText = ControlChars.NewLine + My.Resources.VALIDATION_NO_EXCEPTIONS_FOUND + ControlChars.NewLine + ControlChars.NewLine
        End If

        Try

            ' The extension is compared in upper case, so "log.Rtf" saves as rich text; any
            ' extension but .RTF gives plain text.
            Select Case System.IO.Path.GetExtension(DestinationFilename).ToUpperInvariant()

                Case ".RTF"
                    OutputText.SaveFile(DestinationFilename, RichTextBoxStreamType.RichText)

                Case ".TXT"
                    OutputText.SaveFile(DestinationFilename, RichTextBoxStreamType.PlainText)

                Case Else
                    OutputText.SaveFile(DestinationFilename, RichTextBoxStreamType.PlainText)

            End Select

        Catch ex As Exception
            ' Any save failure, such as a locked or read-only path, becomes a message box; the
            ' disposals below still run.
            cApplicationMessageBox.Show(My.Resources.ERROR_FILE_CREATION_FAILED, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        OutputText.Dispose()
        TitleFont.Dispose()
        SectionFont.Dispose()
        EntryFont.Dispose()
        OutputText = Nothing

    End Sub

End Class
