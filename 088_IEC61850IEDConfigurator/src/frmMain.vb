' Acts as the main MDI window: File, View, Tools, Device, Window and Help commands are routed to
' command objects (cNewConfiguration, cOpenFile, CSupportFileExtension) and child forms, and
' IMainForm is implemented so those objects can drive the status bar, wait cursor, menus and close
' permission. Files reach cOpenFile through the Open and Import dialogs, drag-and-drop and the
' recent-file list; the first three ask CSupportFileExtension whether the file suits the current
' IEC edition setting, and non-.mcl files are first passed to SclMngTransformer.ToInternal, whose
' output is opened together with the original path. The constructor fixes UI and number cultures
' before InitializeComponent, then creates the recent-file engine and restores the saved window
' layout, which is written back to My.Settings on move, resize and close. Temporary folders are
' removed when the form closes and when the application exits.
Imports iedCommonTools
Imports ErrorHandler
Imports CommonsLib
Imports SCL_Manager
Imports MCLLib
Imports CommonsLib.SclMngWrapper
Imports System.Globalization
Imports System.Threading
Imports FPNLib

Public Class frmMain
    Implements IMainForm
    ''' <summary>
    ''' Declared WithEvents so RecentFileList_OnClick receives its click event; the same instance is
    ''' passed to every cOpenFile and to frmOptions, and is exposed through TheRecentFileList. It is
    ''' created in the constructor, so it is Nothing before InitializeComponent has run.
    ''' </summary>
    Private WithEvents m_RecentFileList As cRecentFileListEngine
    ''' <summary>
    ''' True only while RestoreDefaultLookAndFeel runs; SaveDefaultLookAndFeel checks it so a
    ''' half-restored layout is not written back to the settings.
    ''' </summary>
    Private m_InitDefaultLookAndFeel As Boolean = False

    ''' <summary>
    ''' Read by FormClosing, which cancels the close while this is False; changed only through
    ''' SetCanClose.
    ''' </summary>
    Private m_CanClose As Boolean = True
    Private m_openFpnFilePath As String = String.Empty

#Region "FPN related"
    ''' <summary>
    ''' Backing field for the FPNEngine property.
    ''' </summary>
    Private m_FpnEngine As cFPNEngine = Nothing
#End Region

    ''' <summary>
    ''' Deletes the converter's temporary folder and everything in it once the form has closed; any
    ''' failure, such as a file still in use, is only traced so closing carries on.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Try
            Dim sclConverterTempFolder As String = SclMngTransformer.GetSclMngConverterTempPath()
            If System.IO.Directory.Exists(sclConverterTempFolder) Then
                'we cannot remove the temporary folders until the application has exited.
                System.IO.Directory.Delete(sclConverterTempFolder, True)
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Close raises FormClosing, where m_CanClose may cancel it; Application.Exit then asks the
    ''' whole application to end and triggers OnApplicationExit.
    ''' </summary>
    Private Sub mnuMain_File_Exit_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_File_Exit.Click
        Me.Close()
        Application.Exit()
    End Sub
#Region "Generic Main menu functions"
    ''' <summary>
    ''' Shared by the menu item and the toolbar button; any exception from the new-configuration
    ''' flow is shown with the termination message rather than propagating.
    ''' </summary>
    Private Sub mnuMain_File_New_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_File_New.Click, tbrToolBar_New.Click
        Try
            NewOperation()
        Catch Ex As Exception
            cApplicationMessageBox.Show(Ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' The same command class runs in EXPORTICD mode from the Tools menu; this form is passed as
    ''' its owner.
    ''' </summary>
    Private Sub NewOperation()
        Dim NewConfig As New cNewConfiguration(Me, cNewConfiguration.NEWCONFIG_MODE.NEWCONFIG)
        NewConfig.Execute()
    End Sub

    ''' <summary>
    ''' Children named frmfpnMappingView are skipped, so the mapping view stays open while every
    ''' other child is asked to close.
    ''' </summary>
    Private Sub mnuMain_File_CloseAll_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_File_CloseAll.Click
        For Each childForm As Form In Me.MdiChildren
            If childForm.Name <> "frmfpnMappingView" Then
                childForm.Close()
            End If
        Next
    End Sub
    ''' <summary>
    ''' The exact-type comparison means only forms whose runtime type is frmMCLEditor are saved, not
    ''' subclasses; the Options handler uses TypeOf, which also matches subclasses.
    ''' </summary>
    Private Sub mnuMain_File_SaveAll_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_File_SaveAll.Click
        For Each childForm As Form In Me.MdiChildren
            If childForm.GetType Is GetType(frmMCLEditor) Then
                CType(childForm, frmMCLEditor).ExecuteSave()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Any exception escaping OpenOperation, including a failed CDbl on the edition setting, is
    ''' reported here.
    ''' </summary>
    Private Sub mnuMain_File_Open_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_File_Open.Click, tbrToolBar_Open.Click
        Try
            OpenOperation()
        Catch Ex As Exception
            cApplicationMessageBox.Show(Ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' The edition setting is stored as a string and parsed with CDbl. With edition 1, .mcl files
    ''' are opened directly with no conversion and an empty source path. Any other value, for
    ''' example "2", hands the same dialog to OpenCIDFileEd2, which opens .cid files through the SCL
    ''' converter.
    ''' </summary>
    Private Sub OpenOperation()
        Dim Filename As String = String.Empty

        Dim OpenDialog As New OpenFileDialog
        If CDbl(My.Settings.IEC_Edition) = 1 Then
            Try
                OpenDialog.Multiselect = True
                OpenDialog.Title = My.Resources.TITLE_OPEN_MCB
                OpenDialog.Filter = My.Resources.FILETYPE_MCB & " (mcl)|*.mcl"

                If OpenDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' Each selected file is checked on its own; an unsupported file gets an error
                    ' box and the loop moves on to the next one.
                    For Each Filename In OpenDialog.FileNames
                        Dim SupportedFiles As New CSupportFileExtension(Filename, CSupportFileExtension.OPERATION.Open, My.Settings.IEC_Edition)
                        SupportedFiles.Execute()
                        If SupportedFiles.IsSupported Then
                            Dim OpenFile As New cOpenFile(Me, Filename, String.Empty, m_RecentFileList)
                            OpenFile.Execute()
                        Else
                            cApplicationMessageBox.Show(My.Resources.ERROR_UNSUPPORTED_FILE & " - " & Filename & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                    Next
                End If
            Catch ex As Exception
                ' Because this catch lies outside the loop, an exception while opening one file
                ' leaves the files after it unopened.
                cApplicationMessageBox.Show(ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            OpenCIDFileEd2(OpenDialog)
        End If
     
    End Sub
    ''' <summary>
    ''' Single-file import. Edition 1 offers scd, cid and iid files under the Import operation;
    ''' every other edition offers only scd under ImportSCD, so CSupportFileExtension judges the
    ''' file against the matching rule set.
    ''' </summary>
    Private Sub mnuMain_File_Import_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_File_Import.Click
        Try
            Dim ImportDialog As New OpenFileDialog
            ImportDialog.Multiselect = False
            ImportDialog.Title = My.Resources.TITLE_IMPORT_SCL

            Dim ReqOperation As CSupportFileExtension.OPERATION = Nothing
            If CDbl(My.Settings.IEC_Edition) = 1 Then
                ImportDialog.Filter = My.Resources.FILETYPE_SCD & " (scd)|*.scd|" & My.Resources.FILETYPE_CID & " (cid)|*.cid|" & My.Resources.FILETYPE_IID & " (iid)|*.iid"
                ReqOperation = CSupportFileExtension.OPERATION.Import
            Else
                ImportDialog.Filter = My.Resources.FILETYPE_SCD & " (scd)|*.scd"
                ReqOperation = CSupportFileExtension.OPERATION.ImportSCD
            End If

            If ImportDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Dim SupportedFiles As New CSupportFileExtension(ImportDialog.FileName, ReqOperation, My.Settings.IEC_Edition)
                    SupportedFiles.Execute()
                    If SupportedFiles.IsSupported Then

                        Dim openMcbFilename As String = String.Empty
                        Dim conversionRes As Boolean = False
                        ' On success openMcbFilename holds the converted file, which is opened
                        ' with the chosen SCL file as its source path.
                        Try
                            conversionRes = SclMngTransformer.ToInternal(ImportDialog.FileName, openMcbFilename)

                        Catch sclEx As SclMngTransfromerException
                            cApplicationMessageBox.Show($"{My.Resources.SclFileTransformationFailed}." & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return

                        Catch ex As Exception
                            Trace.WriteLine($"SclMngTransformer.ToInternal() failed. Exception occured: {ex.ToString()}")
                            cApplicationMessageBox.Show($"{My.Resources.PreparingFileToSclTransformationFailed}." & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return
                        End Try

                        ' When ToInternal returns False without throwing, the chosen file itself
                        ' is opened with an empty source path.
                        If (conversionRes) Then
                            Dim OpenFile As New cOpenFile(Me, openMcbFilename, ImportDialog.FileName, m_RecentFileList)
                            OpenFile.Execute()
                        Else
                            Dim OpenFile As New cOpenFile(Me, ImportDialog.FileName, String.Empty, m_RecentFileList)
                            OpenFile.Execute()
                        End If
                    Else
                        cApplicationMessageBox.Show(My.Resources.ERROR_UNSUPPORTED_FILE & " - " & ImportDialog.FileName & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            Catch Ex As Exception
            cApplicationMessageBox.Show(Ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The check mark is flipped first and visibility then follows it, so menu and bar stay in
    ''' step; RestoreDefaultLookAndFeel relies on this by presetting the inverse value and calling
    ''' PerformClick.
    ''' </summary>
    Private Sub mnuMain_View_ShowToolbar_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_View_ShowToolbar.Click
        mnuMain_View_ShowToolbar.Checked = Not (mnuMain_View_ShowToolbar.Checked)
        tbrToolBar.Visible = mnuMain_View_ShowToolbar.Checked
    End Sub

    Private Sub mnuMain_View_ShowStsBar_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_View_ShowStsBar.Click
        mnuMain_View_ShowStsBar.Checked = Not (mnuMain_View_ShowStsBar.Checked)
        staStatusStrip.Visible = mnuMain_View_ShowStsBar.Checked
    End Sub

    ''' <summary>
    ''' Unlike the toolbar and status bar, the tab strip also depends on how many children are open,
    ''' so visibility goes through Handle_MdiTab_Visibility.
    ''' </summary>
    Private Sub mnuMain_View_ShowMdiTabBar_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_View_ShowMdiTabBar.Click
        mnuMain_View_ShowMdiTabBar.Checked = Not (mnuMain_View_ShowMdiTabBar.Checked)
        Handle_MdiTab_Visibility(mnuMain_View_ShowMdiTabBar.Checked)
    End Sub
    Private Sub mnuMain_Tools_ExportICD_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_Tools_ExportICD.Click
        Try
            Dim Configuration As New cNewConfiguration(Me, cNewConfiguration.NEWCONFIG_MODE.EXPORTICD)
            Configuration.Execute()
        Catch Ex As Exception
            cApplicationMessageBox.Show(Ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Finds any frmManageIED child with a Tag set, which marks a running comms process, before
    ''' deciding whether comms options may be edited.
    ''' </summary>
    Private Sub mnuMain_Tools_Options_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_Tools_Options.Click
        Dim IED_Manager_Open As Boolean = False

        For Each ChildForm As Form In Me.MdiChildren
            If ChildForm.Tag IsNot Nothing AndAlso ChildForm.GetType Is GetType(frmManageIED) Then
                '*** cannot modify comms options as there is a comms wizard/detection process active ***
                IED_Manager_Open = True
                Exit For
            End If
        Next
        Dim ResultState As CheckState
        ' The warning appears only while such a manager is open and the user has not suppressed
        ' it; ticking the do-not-show box saves the suppression at once.
        If IED_Manager_Open And (My.Settings.Inhibit_Comms_Parameters_Warning_MsgBox = False) Then
            cApplicationMessageBox.Show(My.Resources.ERROR_COMMS_OPTIONS_UNAVAILABLE, MessageBoxButtons.OK, MessageBoxIcon.Warning, My.Resources.MSGBOX_DO_NOT_SHOW_AGAIN, CheckState.Unchecked, ResultState)
            If ResultState = CheckState.Checked Then
                My.Settings.Inhibit_Comms_Parameters_Warning_MsgBox = True
                My.Settings.Save()
            End If
        End If

        ' frmOptions receives False when a manager window was found. It is shown modally, so
        ' editors are refreshed only after it closes; TypeOf also reaches subclasses of
        ' frmMCLEditor.
        Dim ChildForm1 As New frmOptions(Not (IED_Manager_Open), m_RecentFileList)
        ChildForm1.ShowDialog(Me)
        For Each ChildForm2 As Form In Me.MdiChildren
            If TypeOf ChildForm2 Is frmMCLEditor Then
                CType(ChildForm2, frmMCLEditor).RefreshOptions()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The form becomes an MDI child when this window is a container, otherwise a plain child
    ''' control. If PerformPreProcessing returns False it is closed before ever being shown.
    ''' </summary>
    Private Sub mnuMain_Device_ManageConfigBank_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_Device_ManageIED.Click, tbrToolBar_ManageIED.Click
        Dim ChildForm As New frmManageIED
        If Me.IsMdiContainer Then
            ChildForm.MdiParent = Me
        Else
            ChildForm.Parent = Me
        End If
        If ChildForm.PerformPreProcessing() = False Then
            ChildForm.Close()
        Else
            ChildForm.Show()

        End If
    End Sub

    ''' <summary>
    ''' Activates the child after the active one, wrapping round: with 3 children and index 2
    ''' active, index 0 is activated. Without an active child nothing matches and nothing happens.
    ''' </summary>
    Private Sub mnuMain_WindowNext_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_WindowNext.Click
        Dim ChildIndex As Integer = 0
        For ChildIndex = 0 To Me.MdiChildren.Length - 1
            If Me.MdiChildren(ChildIndex) Is Me.ActiveMdiChild Then
                If ChildIndex < Me.MdiChildren.Length - 1 Then
                    Me.MdiChildren(ChildIndex + 1).Activate()
                Else
                    Me.MdiChildren(0).Activate()
                End If
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Mirror of the Next handler: with 3 children and index 0 active, the last one (index 2) is
    ''' activated.
    ''' </summary>
    Private Sub mnuMain_WindowPrevious_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_WindowPrevious.Click
        Dim ChildIndex As Integer = 0
        For ChildIndex = 0 To Me.MdiChildren.Length - 1
            If Me.MdiChildren(ChildIndex) Is Me.ActiveMdiChild Then
                If ChildIndex > 0 Then
                    Me.MdiChildren(ChildIndex - 1).Activate()
                Else
                    Me.MdiChildren(Me.MdiChildren.Length - 1).Activate()
                End If
                Exit For
            End If
        Next
    End Sub

    Private Sub mnuMain_Help_About_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_Help_About.Click
        Dim AboutBox As New frmAbout
        AboutBox.ShowDialog(Me)
    End Sub

    Private Sub mnuMain_Help_View_Click(sender As System.Object, e As System.EventArgs) Handles mnuMain_Help_ViewHelp.Click
        ' The resource string is appended directly to StartupPath with no separator added, so it
        ' must carry its own leading separator.
        Dim HelpFile As String = Application.StartupPath & My.Resources.HelpFile
        If IO.File.Exists(HelpFile) Then
            Help.ShowHelp(Me, HelpFile)
        Else
            cApplicationMessageBox.Show(My.Resources.ERROR_HELP_NOT_AVAILABLE, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' The background is styled before command-line arguments are processed, and this form is
    ''' handed to the processor as its IMainForm.
    ''' </summary>
    Private Sub frmMain_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Try
            Configure_background()
            Call cCmdArgProcessor.ProcessCommandLineArgs(My.Application.CommandLineArgs, CType(Me, IMainForm))
        Catch Ex As Exception
            cApplicationMessageBox.Show(Ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Layout is saved only when closing is allowed; a cancelled close leaves the settings
        ' untouched.
        If m_CanClose Then
            SaveDefaultLookAndFeel()
            My.Settings.Save()
        Else
            'The multi-Child window system has ensured that none of the MDI Child windows will close, and the highest z - order window does not want to close
            e.Cancel = True

        End If
    End Sub

    ''' <summary>
    ''' Recomputes which File items are shown each time the active child changes. For example, two
    ''' editors plus the mapping view give MdiChildCount 3 and 2 editors, so Close All and Save All
    ''' both appear; a single editor hides both.
    ''' </summary>
    Private Sub frmMain_MdiChildActivate(sender As Object, e As System.EventArgs) Handles MyBase.MdiChildActivate
        mnuMain_File_CloseAll.Visible = False
        mnuMain_File_SaveAll.Visible = False

        Dim MdiChildCount As Integer = 0
        Dim MdiChildOfTypeFrmMCLEditorCount As Integer = 0
        Dim SemCount As Integer = 0
        For Each currentChild As Form In Me.MdiChildren
            ' A child that is being disposed is not counted, so a window in the middle of closing
            ' does not keep menu items or the tab strip visible.
            If currentChild.Disposing = False Then
                MdiChildCount += 1
                If currentChild.GetType Is GetType(frmMCLEditor) Then
                    MdiChildOfTypeFrmMCLEditorCount += 1
                End If
                If currentChild.Name <> "frmfpnMappingView" Then
                    SemCount += 1
                End If
            End If
        Next

        If 1 < SemCount Then
            mnuMain_File_CloseAll.Visible = True
        End If
        If 1 < MdiChildCount Then
            mnuMain_File_CloseAll.Visible = True
        End If
        If 1 < MdiChildOfTypeFrmMCLEditorCount Then
            mnuMain_File_SaveAll.Visible = True
        End If

        ' The count is passed in so Handle_MdiTab_Visibility does not have to walk the children
        ' again.
        Handle_MdiTab_Visibility(mnuMain_View_ShowMdiTabBar.Checked, MdiChildCount)

    End Sub

    ''' <summary>
    ''' Each dropped file is checked under the Drop operation. Files not ending in .mcl (checked
    ''' case-insensitively) are converted first, and .mcl files open directly. An unsupported file
    ''' only shows an error, but a conversion failure returns and skips every file dropped after it.
    ''' </summary>
    Private Sub frmMain_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Dim Filename As String = String.Empty
        Try
            For Each Filename In CType(e.Data.GetData(DataFormats.FileDrop), String())
                '*** Is the file of type being accepted ***
                Dim SupportedFiles As New CSupportFileExtension(Filename, CSupportFileExtension.OPERATION.Drop, My.Settings.IEC_Edition)
                SupportedFiles.Execute()
                If SupportedFiles.IsSupported Then
                    Dim openMcbFilename As String = String.Empty
                    If (Not String.Equals(IO.Path.GetExtension(Filename).ToLowerInvariant(), ".mcl")) Then
                        Dim conversionRes As Boolean = False
                        Try
                            conversionRes = SclMngTransformer.ToInternal(Filename, openMcbFilename)
                        Catch sclEx As SclMngTransfromerException
                            cApplicationMessageBox.Show($"{My.Resources.SclFileTransformationFailed}." & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return

                        Catch ex As Exception
                            Trace.WriteLine($"SclMngTransformer.ToInternal() failed. Exception occured: {ex.ToString()}")
                            cApplicationMessageBox.Show($"{My.Resources.PreparingFileToSclTransformationFailed}." & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return
                        End Try

                        If (conversionRes) Then
                            Dim OpenFile As New cOpenFile(Me, openMcbFilename, Filename, m_RecentFileList)
                            OpenFile.Execute()
                        Else
                            Dim OpenFile As New cOpenFile(Me, Filename, String.Empty, m_RecentFileList)
                            OpenFile.Execute()
                        End If
                    Else
                        Dim OpenFile As New cOpenFile(Me, Filename, String.Empty, m_RecentFileList)
                        OpenFile.Execute()
                    End If
                Else
                    cApplicationMessageBox.Show(My.Resources.ERROR_UNSUPPORTED_FILE & " - " & Filename & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Next
        Catch Ex As Exception
            cApplicationMessageBox.Show(Ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub frmMain_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' The drop is refused by default and accepted as a copy as soon as one dropped file is
        ' supported; DragDrop then checks each file again.
        e.Effect = DragDropEffects.None
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            For Each Filename As String In CType(e.Data.GetData(DataFormats.FileDrop), String())
                'Is the file of type being accepted
                Dim SupportedFiles As New CSupportFileExtension(Filename, CSupportFileExtension.OPERATION.Drop, My.Settings.IEC_Edition)
                SupportedFiles.Execute()
                If SupportedFiles.IsSupported Then
                    e.Effect = DragDropEffects.Copy
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resumes the layout suspended in ResizeBegin and persists the new bounds. Because
    ''' LocationChanged also fires during a move, settings are saved repeatedly while the window is
    ''' dragged.
    ''' </summary>
    Private Sub frmMain_LocationChanged_ResizeEnd(sender As Object, e As System.EventArgs) Handles Me.LocationChanged, Me.ResizeEnd
        'End move or resize
        If Me.ActiveMdiChild IsNot Nothing Then Resume_Layout(ActiveMdiChild)
        SaveDefaultLookAndFeel()
        My.Settings.Save()
    End Sub

    Public Sub New()

        ' Registered before anything else so temporary files are cleaned up however the
        ' application ends.
        AddHandler Application.ApplicationExit, AddressOf OnApplicationExit
        ' The C# half (template dialog) reads the same settings as this half.
        SettingsPropertyProxy.Settings = My.Settings
        'Initialize global exception handling functions.
        ErrorHandler.GlobalWin32ErrHandler.Install(AddressOf Exception_display_handler)
        ' From here on, unhandled exceptions are logged to file with a screenshot and reported
        ' through Exception_display_handler.
        ErrorHandler.GlobalWin32ErrHandler.Log_screenshot = True
        ErrorHandler.GlobalWin32ErrHandler.Log_to_file = True

        Dim TheCulture As CultureInfo
        ' With no language chosen, the thread culture is used. For anything other than en-GB,
        ' GetSatelliteAssembly throws when no resource assembly exists for it, which drops to
        ' en-GB; on success the culture's tag is stored as UserLanguage.
        If My.Settings.LanguageSelected = False Then
            'Read the local shell language and set the program language to that if applicable
            Try
                Dim HMITC As CultureInfo = Thread.CurrentThread.CurrentCulture
                If Not HMITC.IetfLanguageTag.Equals("en-GB") Then
                    'Check if the thread culture has a resource file
                    Reflection.Assembly.GetAssembly(Me.GetType()).GetSatelliteAssembly(HMITC)
                End If
                TheCulture = HMITC
                My.Settings.UserLanguage = HMITC.IetfLanguageTag.ToString
            Catch e As Exception
                'Failed to load resource file
                TheCulture = New CultureInfo("en-GB")
                My.Settings.UserLanguage = "en-GB"
            End Try
        Else
            ' A saved language is validated the same way. An unknown culture name or a missing
            ' satellite assembly reverts to en-GB and clears LanguageSelected, so the next start
            ' follows the thread culture again.
            Try
                Dim SelectLng As New CultureInfo(My.Settings.UserLanguage)
                If Not SelectLng.IetfLanguageTag.Equals("en-GB") Then
                    'Check if the thread culture has a resource file
                    Reflection.Assembly.GetAssembly(Me.GetType()).GetSatelliteAssembly(SelectLng)
                End If
                TheCulture = New CultureInfo(My.Settings.UserLanguage)
            Catch ex As Exception
                'Failed to load resource file. Defaulting to en-GB
                TheCulture = New CultureInfo("en-GB")
                My.Settings.UserLanguage = "en-GB"
                My.Settings.LanguageSelected = False
                cApplicationMessageBox.Show("Error loading the selected language. The application will now revert back to English.", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If

        SettingsPropertyProxy.Settings = My.Settings
        ' Copies the current thread culture but forces "." as the decimal separator and "," as the
        ' group separator for numbers, percentages and currency. Under de-DE, for example, 1.5
        ' would otherwise be formatted "1,5" and CDbl of "1.5" would parse differently; the UI
        ' culture still comes from TheCulture.
        Dim NewCulture As New CultureInfo(Thread.CurrentThread.CurrentCulture.Name)
        NewCulture.NumberFormat.NumberDecimalSeparator = "."
        NewCulture.NumberFormat.NumberGroupSeparator = ","
        NewCulture.NumberFormat.PercentDecimalSeparator = "."
        NewCulture.NumberFormat.PercentGroupSeparator = ","
        NewCulture.NumberFormat.CurrencyDecimalSeparator = "."
        NewCulture.NumberFormat.CurrencyGroupSeparator = ","
        Thread.CurrentThread.CurrentUICulture = TheCulture
        Thread.CurrentThread.CurrentCulture = NewCulture
        InitializeComponent()
        ' Arguments that begin with "/" are scanned and "/s" clears the flag; the splash is shown
        ' modally only when the flag is set.
        Dim displaySplashWindow As Boolean = False

        For Each str As String In My.Application.CommandLineArgs
            If (str.StartsWith("/")) Then
                If (str = "/s") Then
                    displaySplashWindow = False
                End If
            End If
        Next

        If (displaySplashWindow = True) Then
            Dim splash As New frmSplash()
            splash.ShowDialog()
        End If

        'Ensure the custom mainmenu merges with the toolstrip from the child window
        Me.MainMenuStrip = mnuMain
        ' mnuMain must be the MainMenuStrip, with merging allowed, for child forms' menus and tool
        ' strips to merge into it.
        Me.mnuMain.AllowMerge = True
        Me.tbrToolBar.AllowMerge = True
        '*** Set Application Title ***
        Me.Text = My.AppInfo.AppTitle

        '*** Initialise the recent files menu entry ***
        m_RecentFileList = New cRecentFileListEngine(Me.mnuMain_File_Recent, Me.RecentSeperator, My.Settings.NumberOfRecentFiles)

        'MessageBox Initialisation
        gMsgBox.MessageBox.Parent = Me
        ' Message and input boxes are parented to this form so they appear over it.
        gMsgBox.MessageBox.RenderMode = gMsgBox.RenderMode.Win7

        'Input Box Initialisation
        gMsgBox.InputBox.Parent = Me
        gMsgBox.InputBox.RenderMode = gMsgBox.RenderMode.Win7

        '*** Set ProgressBar Location ***
        tsProgBar.Dock = DockStyle.Right

        ' Runs after InitializeComponent because it drives the menu items and bars it creates;
        ' WindowManager gets this form only once it is fully set up.
        RestoreDefaultLookAndFeel()
        WindowManager.MainForm = Me
    End Sub

    ''' <summary>
    ''' Removes the application temp folder and everything in it; any error, including a missing
    ''' folder, is ignored.
    ''' </summary>
    Private Sub OnApplicationExit(sender As Object, e As EventArgs)
        Try
            My.Computer.FileSystem.DeleteDirectory(PathUtils.GetAppTempFolder(), FileIO.DeleteDirectoryOption.DeleteAllContents)
        Catch
            'Don't care...
        End Try
    End Sub

    ''' <summary>
    ''' Context help: finds the child containing focus, walks down to the focused control, locates
    ''' the form's HelpProvider by reflection and shows its keyword. If the provider, the control or
    ''' the keyword is missing, the ordinary help menu item runs instead. Only the first child
    ''' containing focus is considered.
    ''' </summary>
    Private Sub tbrToolBar_Help_View_Click(sender As System.Object, e As System.EventArgs) Handles tbrToolBar_Help.Click
        'Determine the focused event. This will execute the help function of the Contained child Windows
        Dim CallMainWindowHelp As Boolean = True
        If TheMDIChildren IsNot Nothing AndAlso TheMDIChildren.Length > 0 Then
            Dim ContainedIn As Form
            Dim FocusedControl As Control = Nothing
            Dim TheHelpProvider As HelpProvider
            For Each ChildForm As Form In TheMDIChildren
                If ChildForm.ContainsFocus Then
                    'Find the form that is focused and then find the Winforms control that is focused
                    ContainedIn = ChildForm
                    FocusedControl = Get_focused_control(ContainedIn)
                    TheHelpProvider = Find_help_provider(ContainedIn)
                    If TheHelpProvider Is Nothing OrElse FocusedControl Is Nothing Then
                        Exit For
                    End If
                    'Get the help context for the focused control
                    Dim HelpContext As String = TheHelpProvider.GetHelpKeyword(FocusedControl)
                    If String.IsNullOrEmpty(HelpContext) Then
                        Exit For
                    End If
                    Dim HelpFile As String = Application.StartupPath & My.Resources.HelpFile
                    Help.ShowHelp(Me, HelpFile, HelpContext)
                    CallMainWindowHelp = False
                    Exit For
                End If
            Next
        End If
        If CallMainWindowHelp Then
            mnuMain_Help_ViewHelp.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' A missing file is reported and dropped from the list. A non-.mcl file is converted, and a
    ''' conversion exception also removes the entry. For .mcl files conversionRes stays False, so
    ''' the file opens directly.
    ''' </summary>
    Private Sub RecentFileList_OnClick(FileLocation As String) Handles m_RecentFileList.RecentFileList_OnClick
        Try
            If System.IO.File.Exists(FileLocation) Then
                Dim openMcbFilename As String = String.Empty
                Dim conversionRes As Boolean = False
                If (Not System.IO.Path.GetExtension(FileLocation).ToLowerInvariant().Equals(".mcl")) Then
                    Try
                        conversionRes = SclMngTransformer.ToInternal(FileLocation, openMcbFilename)
                    Catch sclEx As SclMngTransfromerException
                        cApplicationMessageBox.Show($"{My.Resources.SclFileTransformationFailed}." & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        m_RecentFileList.Remove(FileLocation)
                        Return

                    Catch ex As Exception
                        Trace.WriteLine($"SclMngTransformer.ToInternal() failed. Exception occured: {ex.ToString()}")
                        cApplicationMessageBox.Show($"{My.Resources.PreparingFileToSclTransformationFailed}." & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        m_RecentFileList.Remove(FileLocation)
                        Return
                    End Try
                End If

                If (conversionRes) Then
                    Dim OpenFile As New cOpenFile(Me, openMcbFilename, FileLocation, m_RecentFileList)
                    OpenFile.Execute()
                Else
                    Dim OpenFile As New cOpenFile(Me, FileLocation, String.Empty, m_RecentFileList)
                    OpenFile.Execute()
                End If

            Else
                cApplicationMessageBox.Show(My.Resources.ERROR_FILE_NOT_EXIST & ": " & vbNewLine & FileLocation & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                'Try to remove the selected entry from the recent list
                m_RecentFileList.Remove(FileLocation)
            End If
        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


#End Region
#Region "IMainForm Methods"

    ''' <summary>
    ''' Writable from anywhere but readable only inside this class.
    ''' </summary>
    Public Property FPNEngine As cFPNEngine
        Private Get
            Return m_FpnEngine
        End Get
        Set(ByVal value As cFPNEngine)
            m_FpnEngine = value
        End Set
    End Property

    ''' <summary>
    ''' While busy, the progress bar shows a marquee; the IsDisposed guard skips the bar once it has
    ''' been disposed. Refresh repaints at once so the cursor and bar appear before the caller
    ''' blocks the UI thread.
    ''' </summary>
    Public Sub SetWaitCursor(State As Boolean) Implements IMainForm.SetWaitCursor
        If Me.tsProgBar.IsDisposed = False Then
            Me.tsProgBar.Visible = State
            Me.tsProgBar.Style = IIf(State, ProgressBarStyle.Marquee, ProgressBarStyle.Continuous)
        End If
        Me.UseWaitCursor = State
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Controls whether FormClosing lets the window close.
    ''' </summary>
    Public Sub SetCanClose(Value As Boolean) Implements IMainForm.SetCanClose
        m_CanClose = Value
    End Sub
    ReadOnly Property TheMenuStrip As System.Windows.Forms.MenuStrip Implements IMainForm.TheMenuStrip
        Get
            Return mnuMain
        End Get
    End Property
    ReadOnly Property TheToolStrip As System.Windows.Forms.ToolStrip Implements IMainForm.TheToolStrip
        Get
            Return tbrToolBar
        End Get
    End Property
    ReadOnly Property TheRecentFileList As cRecentFileListEngine Implements IMainForm.TheRecentFileList
        Get
            Return m_RecentFileList
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing for a non-MDI window, which is why the help handler tests for Nothing before
    ''' looping.
    ''' </summary>
    ReadOnly Property TheMDIChildren As System.Windows.Forms.Form() Implements IMainForm.TheMDIChildren
        Get
            Return IIf(Me.IsMdiContainer, Me.MdiChildren, Nothing)
        End Get
    End Property
    ReadOnly Property CanClose() As Boolean Implements IMainForm.CanClose
        Get
            Return m_CanClose
        End Get
    End Property

    Public Sub UpdatePrimaryStatus(ByVal StatusMsg As String) Implements IMainForm.UpdatePrimaryStatus
        staStatusStrip_Label.Text = StatusMsg
    End Sub
    ''' <summary>
    ''' Keeps the text before the first colon as the primary part and replaces the rest: "Loading :
    ''' step 1" with "step 2" becomes "Loading : step 2". DoEvents lets the label repaint while the
    ''' caller holds the UI thread, but it also processes any other queued input.
    ''' </summary>
    Public Sub UpdateSecondaryStatus(ByVal StatusMsg As String) Implements IMainForm.UpdateSecondaryStatus
        Dim split() As String = staStatusStrip_Label.Text.Split(":"c)
        If split.Length > 0 Then
            staStatusStrip_Label.Text = split(0).Trim & " : " & StatusMsg
        Else
            staStatusStrip_Label.Text = StatusMsg
        End If
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Puts the label back to the idle text and lets it repaint immediately.
    ''' </summary>
    Public Sub ResetStatus() Implements IMainForm.ResetStatus
        staStatusStrip_Label.Text = My.Resources.STATUS_IDLE
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Exposes the form's own Refresh through IMainForm.
    ''' </summary>
    Public Overloads Sub Refresh() Implements IMainForm.Refresh
        MyBase.Refresh()
    End Sub
    Public Overloads ReadOnly Property IsMDIContainer As Boolean Implements IMainForm.IsMDIContainer
        Get
            Return MyBase.IsMdiContainer
        End Get
    End Property
    ReadOnly Property TheIcon As Icon Implements IMainForm.TheIcon
        Get
            Return Me.Icon
        End Get
    End Property

    ''' <summary>
    ''' Stores the edition as a string, which OpenOperation and the Import handler read back with
    ''' CDbl, then rebuilds the title.
    ''' </summary>
    Public Sub SetIECEdition(ByVal Ed As Integer)
        My.Settings.IEC_Edition = CStr(Ed)
        UpdateTitle()
    End Sub

    ''' <summary>
    ''' Edition 2, for example, gives the app title, then " - Edition 2 - SCL Version " followed by
    ''' the schema setting, with " (x64)" appended in a 64-bit process.
    ''' </summary>
    Public Sub UpdateTitle() Implements IMainForm.UpdateTitle
        Dim NewTitle As String = My.AppInfo.AppTitle & " - Edition " & My.Settings.IEC_Edition & " - SCL Version " & My.Settings.SCL_SchemaVersion
        Me.Text = NewTitle
        If Environment.Is64BitProcess Then
            Me.Text = Me.Text & " (x64)"
        End If

    End Sub
#End Region
    ''' <summary>
    ''' Reuses the caller's dialog to open several .cid files, converting each through
    ''' SclMngTransformer. A conversion exception returns at once, so later selected files are not
    ''' opened; unsupported files are only reported.
    ''' </summary>
    Private Sub OpenCIDFileEd2(ByRef OpenDialog As OpenFileDialog)
        Dim CIDFilename As String = String.Empty
        Try
            OpenDialog.Multiselect = True
            OpenDialog.Title = My.Resources.TITLE_OPEN_CID
            OpenDialog.Filter = My.Resources.FILETYPE_CID & " (cid)|*.cid"

            If OpenDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                For Each CIDFilename In OpenDialog.FileNames
                    Dim SupportedFiles As New CSupportFileExtension(CIDFilename, CSupportFileExtension.OPERATION.Open, My.Settings.IEC_Edition)
                    SupportedFiles.Execute()
                    If SupportedFiles.IsSupported Then
                        Dim openMcbFilename As String = String.Empty
                        Dim conversionRes As Boolean = False
                        Try
                            conversionRes = SclMngTransformer.ToInternal(CIDFilename, openMcbFilename)
                        Catch sclEx As SclMngTransfromerException
                            cApplicationMessageBox.Show($"{My.Resources.SclFileTransformationFailed}." & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return

                        Catch ex As Exception
                            Trace.WriteLine($"SclMngTransformer.ToInternal() failed. Exception occured: {ex.ToString()}")
                            cApplicationMessageBox.Show($"{My.Resources.PreparingFileToSclTransformationFailed}." & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Return
                        End Try

                        If (conversionRes) Then
                            Dim OpenFile As New cOpenFile(Me, openMcbFilename, CIDFilename, m_RecentFileList)
                            OpenFile.Execute()
                        Else
                            Dim OpenFile As New cOpenFile(Me, CIDFilename, String.Empty, m_RecentFileList)
                            OpenFile.Execute()
                        End If

                    Else
                        cApplicationMessageBox.Show(My.Resources.ERROR_UNSUPPORTED_FILE & " - " & CIDFilename & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Next
            End If
        Catch Ex As Exception
            cApplicationMessageBox.Show(Ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' -1 means the caller passed no count, so live children are counted here. The strip is visible
    ''' only when at least one child exists and the option is on.
    ''' </summary>
    Private Sub Handle_MdiTab_Visibility(ByVal Show_MdiTab As Boolean, Optional ByVal MDIChildCount As Integer = -1)
        If MDIChildCount = -1 Then
            'Determine the number of child windows
            MDIChildCount = 0
            For Each childForm As Form In Me.MdiChildren
                If childForm.Disposing = False Then
                    MDIChildCount += 1
                End If
            Next
        End If
        Me.MdiTabStrip.Visible = ((MDIChildCount > 0) And Show_MdiTab)
    End Sub

    ''' <summary>
    ''' Size and location are stored only in the Normal state, so a maximized window does not
    ''' overwrite the bounds it restores to. Settings are not saved here; callers call
    ''' My.Settings.Save.
    ''' </summary>
    Private Sub SaveDefaultLookAndFeel()
        If m_InitDefaultLookAndFeel Then Return 'Don't save current setings if the default application settings are being loaded
        My.Settings.MainForm_WindowState = Me.WindowState
        If Me.WindowState = FormWindowState.Normal Then
            My.Settings.MainForm_Size = Size
            My.Settings.MainForm_Location = Location
        End If

        My.Settings.MainForm_Show_Toolbar = mnuMain_View_ShowToolbar.Checked
        My.Settings.MainForm_Show_MdiTab = mnuMain_View_ShowMdiTabBar.Checked
        My.Settings.MainForm_Show_StatusBar = mnuMain_View_ShowStsBar.Checked

    End Sub

    ''' <summary>
    ''' A minimized state is restored as Normal so the application never starts minimized. Each
    ''' check mark is preset to the inverse of the saved value so that PerformClick toggles it back
    ''' and applies the matching visibility. The flag covers the whole routine because moving the
    ''' window can raise LocationChanged, whose handler saves the layout.
    ''' </summary>
    Private Sub RestoreDefaultLookAndFeel()
        m_InitDefaultLookAndFeel = True

        cApplicationPositioning.PositionApplication(Me, My.Settings.MainForm_Size, My.Settings.MainForm_Location)
        If My.Settings.MainForm_WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.WindowState = My.Settings.MainForm_WindowState
        End If

        mnuMain_View_ShowToolbar.Checked = Not (My.Settings.MainForm_Show_Toolbar)
        mnuMain_View_ShowToolbar.PerformClick()
        mnuMain_View_ShowMdiTabBar.Checked = Not (My.Settings.MainForm_Show_MdiTab)
        mnuMain_View_ShowMdiTabBar.PerformClick()
        mnuMain_View_ShowStsBar.Checked = Not (My.Settings.MainForm_Show_StatusBar)
        mnuMain_View_ShowStsBar.PerformClick()

        m_InitDefaultLookAndFeel = False
    End Sub

    ''' <summary>
    ''' MdiClient is the control that hosts the MDI children; only the first one found is styled.
    ''' </summary>
    Private Sub Configure_background()
        ' Loop over controls of form.
        For Each ctl As Control In Me.Controls
            If TypeOf ctl Is MdiClient Then
                ' Get instance.
                Dim instance As MdiClient = CType(ctl, MdiClient)

                instance.BackColor = Color.White
                instance.BackgroundImageLayout = ImageLayout.Center
                instance.BackgroundImage = My.Resources.MainBackground
                instance.Refresh()
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search returning the first focused control in the tree, or Nothing when none is
    ''' focused.
    ''' </summary>
    Private Function Get_focused_control(ByRef Parent As Control) As Control
        Dim ThisControl As Control
        If Parent.Focused Then
            ThisControl = Parent
        Else
            For Each ChildControl As Control In Parent.Controls
                ThisControl = Get_focused_control(ChildControl)
                If Not ThisControl Is Nothing Then
                    Return ThisControl
                End If
            Next
            ThisControl = Nothing
        End If
        Return ThisControl
    End Function

    ''' <summary>
    ''' Scans only non-public instance fields declared on the form's own type, so a provider
    ''' declared in a base class is not found. The match is by type name, and the first match is
    ''' returned even if its value is Nothing.
    ''' </summary>
    Private Function Find_help_provider(ByRef InForm As Form) As HelpProvider
        For Each ThisFieldInfo As System.Reflection.FieldInfo In InForm.GetType.GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
            If ThisFieldInfo.FieldType.Name.Equals(GetType(HelpProvider).Name) Then
                'Retrieve the helper provider object
                Return CType(ThisFieldInfo.GetValue(InForm), HelpProvider)
            End If
        Next
        Return Nothing
    End Function

#Region "Exception Display Handler"
    ''' <summary>
    ''' Installed as the global exception callback in the constructor; %LOG% in the message resource
    ''' is replaced with the log file path.
    ''' </summary>
    Private Function Exception_display_handler(ByVal TheExceptionText As String, ByVal LogFile As String) As Boolean
        cApplicationMessageBox.Show(My.Resources.MSGBOX_EXCEPTION.Replace("%LOG%", LogFile), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Function
#End Region

    ''' <summary>
    ''' Passes the title through cShortPathName and returns that object's ShortPathName.
    ''' </summary>
    Private Function Fpn_ShortName(FormTitle As String) As String
        Dim ReturnValue = FormTitle
        Dim getShortPathName As New cShortPathName(ReturnValue)
        getShortPathName.Execute()
        ReturnValue = getShortPathName.ShortPathName

        Return ReturnValue
    End Function

    Private Sub mnuMain_File_Click(sender As Object, e As System.EventArgs) Handles mnuMain_File.Click
        DisableMenuItem()
    End Sub

    ''' <summary>
    ''' Runs on click, drop-down opening and hover so the state is current whenever the menu is
    ''' shown. While the mapping view is the active tab, Close All and Save All are disabled; with
    ''' no active tab the items keep their current state.
    ''' </summary>
    Private Sub DisableMenuItem()
        If MdiTabStrip.ActiveTab Is Nothing Then
            Return
        End If

        If MdiTabStrip.ActiveTab.Form.Name = "frmfpnMappingView" Then
            mnuMain_File_CloseAll.Enabled = False
            mnuMain_File_SaveAll.Enabled = False
        Else
            mnuMain_File_CloseAll.Enabled = True
            mnuMain_File_SaveAll.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Options is disabled while the mapping view is the active tab and enabled otherwise,
    ''' including when no tab is active.
    ''' </summary>
    Private Sub DisableToolMenuItem()
        If MdiTabStrip.ActiveTab Is Nothing Then
            mnuMain_Tools_Options.Enabled = True
            Return
        End If

        If MdiTabStrip.ActiveTab.Form.Name = "frmfpnMappingView" Then
            mnuMain_Tools_Options.Enabled = False
        Else
            mnuMain_Tools_Options.Enabled = True
        End If
    End Sub
    Private Sub mnuMain_File_DropDownOpening(sender As Object, e As System.EventArgs) Handles mnuMain_File.DropDownOpening
        DisableMenuItem()
    End Sub

    Private Sub mnuMain_File_MouseHover(sender As Object, e As System.EventArgs) Handles mnuMain_File.MouseHover
        DisableMenuItem()
    End Sub

    Private Sub mnuMain_Tools_Click(sender As Object, e As System.EventArgs) Handles mnuMain_Tools.Click
        DisableToolMenuItem()
    End Sub

    Private Sub mnuMain_Tools_DropDownOpening(sender As Object, e As System.EventArgs) Handles mnuMain_Tools.DropDownOpening
        DisableToolMenuItem()
    End Sub

    Private Sub mnuMain_Tools_MouseHover(sender As Object, e As System.EventArgs) Handles mnuMain_Tools.MouseHover
        DisableToolMenuItem()
    End Sub

    ''' <summary>
    ''' Suspends layout on the active child and all its descendants while the window is being sized,
    ''' so they are not laid out again at every step; the ResizeEnd handler resumes them.
    ''' </summary>
    Private Sub frmMain_ResizeBegin(sender As Object, e As System.EventArgs) Handles Me.ResizeBegin
        'Start Sizing
        If Me.ActiveMdiChild IsNot Nothing Then Suspend_Layout(Me.ActiveMdiChild)
    End Sub

    ''' <summary>
    ''' Recurses through every nested control, so the whole tree of the active child is suspended.
    ''' </summary>
    Private Sub Suspend_Layout(ForControl As Control)
        If ForControl IsNot Nothing Then
            ForControl.SuspendLayout()
            For Each CtrlChild As Control In ForControl.Controls
                Suspend_Layout(CtrlChild)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of Suspend_Layout: resumes each control in the tree, which lets any layout
    ''' postponed during the resize run.
    ''' </summary>
    Private Sub Resume_Layout(ForControl As Control)
        If ForControl IsNot Nothing Then
            ForControl.ResumeLayout()
            For Each CtrlChild As Control In ForControl.Controls
                Resume_Layout(CtrlChild)
            Next
        End If
    End Sub

    Private Sub mnuMain_FPN_RecentProjects_Click(sender As Object, e As EventArgs)

    End Sub
End Class
