' Creates, exports and opens IEC 61850 configuration files as command objects driven from the main
' form. cNewConfiguration shows the template picker. In NEWCONFIG mode it checks and converts the
' chosen template through SclMngTransformer.ToInternal and hands the result to cOpenFile. In
' EXPORTICD mode it converts with ToPublic and copies the result to a user-chosen .icd path.
' cOpenFile routes a file by its extension and the configured IEC edition to an explorer view or
' an MCL editor command, after optional schema validation by the nested cValidate_schema. Each
' Execute sets the wait cursor and status on the parent form and restores them in a Finally block.
Imports System.IO
Imports CommonsLib
Imports CommonsLib.PathUtils
Imports CommonsLib.SclMngWrapper
Imports IEC61850_IED_Configurator.My.Resources

''' <summary>
''' Command that lets the user pick a model template and then either opens a new configuration from
''' it or exports it as an ICD file, depending on the mode given at construction.
''' </summary>
Public Class cNewConfiguration
    Inherits cCommand


    ''' <summary>
    ''' NEWCONFIG converts the template and opens it through cOpenFile; EXPORTICD only writes the
    ''' converted template to a file the user names and opens nothing.
    ''' </summary>
    Public Enum NEWCONFIG_MODE
        NEWCONFIG
        EXPORTICD
    End Enum

    Dim m_ParentForm As IMainForm
    ''' <summary>
    ''' Holds the picked template path, then the transformer's output path when the transform
    ''' reports success; ShowExportDialogBox reads it for its default file name, so it must be set
    ''' before that dialog is shown.
    ''' </summary>
    Dim m_NewTemplateFilename As String = String.Empty
    Dim m_Mode As NEWCONFIG_MODE

    Public Sub New(ByVal ParentForm As IMainForm, ByVal Mode As NEWCONFIG_MODE)
        MyBase.New()

        m_ParentForm = ParentForm
        m_Mode = Mode
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: load templates, show the picker, read the chosen file name, then
    ''' branch on m_Mode. Transform failures show a message and leave early, while the Finally block
    ''' still restores the status and cursor. Any other exception closes the picker and is rethrown,
    ''' wrapped with the fatal new-configuration message.
    ''' </summary>
    Public Overrides Sub Execute()

        Dim myForm As frmNewMCL = Nothing

        Try

            m_ParentForm.SetWaitCursor(True)
            ' Cleared on each run so a name left from an earlier Execute cannot be reused when the
            ' picker is cancelled.
            m_NewTemplateFilename = String.Empty
            m_ParentForm.UpdatePrimaryStatus(STATUS_READING_MODEL_TEMPLATES)

            myForm = New frmNewMCL()

            '
            ' Read in primary templates
            '
            If myForm.PerformPreProcessing = True Then

                ' In export mode the picker may only offer its built-in templates, so browsing for
                ' an arbitrary file is turned off before the dialog is shown.
                If m_Mode = NEWCONFIG_MODE.EXPORTICD Then
                    myForm.AllowBrowse = False
                End If

                m_ParentForm.UpdatePrimaryStatus(STATUS_TEMPLATES_READ)
                If m_ParentForm IsNot Nothing Then
                    ' Shown modally with the main form as owner so the picker stays above it.
                    myForm.ShowDialog(m_ParentForm)
                Else
                    myForm.ShowDialog()
                End If

                '
                ' Grab filename
                '
                m_NewTemplateFilename = myForm.Template_filename
                ' A cancelled dialog or an empty template name ends the command without any
                ' message.
                If myForm.Cancelled = False AndAlso Not String.IsNullOrEmpty(m_NewTemplateFilename) Then

                    '
                    ' export ICD - allow for export only
                    '
                    Select Case m_Mode
                        Case NEWCONFIG_MODE.NEWCONFIG
                            ' cSupportFileExtension decides whether the template can start a new
                            ' configuration under the configured edition; only its IsSupported
                            ' result is used here.
                            Dim OpenCmd As New cSupportFileExtension(m_NewTemplateFilename, cSupportFileExtension.OPERATION.NEW_CONFIG, My.Settings.IEC_Edition)

                            OpenCmd.Execute()

                            If OpenCmd.IsSupported Then
                                '
                                ' Convert the newly created file and open it
                                '
                                Dim publicFileName As String = String.Empty
                                Dim actionDone As Boolean = False
                                Try
                                    ' ToInternal writes the converted file's path into
                                    ' publicFileName by reference. When it returns False, the
                                    ' original template path is kept and opened unchanged.
                                    actionDone = SclMngTransformer.ToInternal(m_NewTemplateFilename, publicFileName)
                                Catch ex As SclMngTransfromerException
                                    ' A transformer-specific failure gets its own message;
                                    ' returning from inside the Try still runs the outer Finally,
                                    ' so the cursor and status are restored.
                                    cApplicationMessageBox.Show($"{SclFileTransformationFailed}.{vbCrLf}{ERROR_OPERATION_TERMINATED}", MessageBoxButtons.OK, MessageBoxIcon.Error)

                                    Exit Sub
                                Catch ex As Exception
                                    Trace.WriteLine($"SclMngTransformer.ToInternal() failed. Exception occured: {ex.ToString()}")
                                    cApplicationMessageBox.Show($"{PreparingFileToSclTransformationFailed}.{vbCrLf}{ERROR_OPERATION_TERMINATED}", MessageBoxButtons.OK, MessageBoxIcon.Error)

                                    Exit Sub
                                End Try

                                If actionDone Then
                                    m_NewTemplateFilename = publicFileName
                                End If

                                ' An empty public file name makes cOpenFile take the original
                                ' folder from the opened file itself.
                                Dim myCommand As New cOpenFile(m_ParentForm, m_NewTemplateFilename, String.Empty)

                                myCommand.Execute()
                            Else
                                cApplicationMessageBox.Show(ERROR_UNSUPPORTED_FILE & " - " & m_NewTemplateFilename & vbCrLf & ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                        Case NEWCONFIG_MODE.EXPORTICD
                            ' An empty result means the user cancelled or lacked privileges, and
                            ' nothing is exported.
                            Dim exportedFilename As String = ShowExportDialogBox()

                            '
                            ' Do we wish to create the template?
                            '
                            If String.IsNullOrEmpty(exportedFilename) = False Then
                                Dim pubicfileName As String = String.Empty
                                Dim actionDone As Boolean = False
                                Try
                                    Dim deviceType As Common.DeviceType = Common.DeviceType.IEDCONFIG
                                    ' The Length check keeps Template_Type(2) in range. A template
                                    ' type whose third character is "3" is exported with
                                    ' DeviceType.UNDEFINED; every other type uses IEDCONFIG.
                                    If DirectCast(myForm, frmNewMCL).Template_Type.Length > 2 AndAlso DirectCast(myForm, frmNewMCL).Template_Type(2).ToString().Equals("3") Then
                                        deviceType = Common.DeviceType.UNDEFINED
                                    End If

                                    ' On success pubicfileName receives the path of the converted
                                    ' public file, which replaces the template path below.
                                    actionDone = SclMngTransformer.ToPublic(m_NewTemplateFilename, pubicfileName, Nothing, deviceType)
                                Catch ex As SclMngTransfromerException
                                    cApplicationMessageBox.Show($"{SclFileTransformationFailed}.{vbCrLf}{ERROR_OPERATION_TERMINATED}", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                Catch ex As Exception
                                    Trace.WriteLine($"SclMngTransformer.ToInternal() failed. Exception occured: {ex.ToString()}")
                                    cApplicationMessageBox.Show($"{PreparingFileToSclTransformationFailed}.{vbCrLf}{ERROR_OPERATION_TERMINATED}", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Exit Sub
                                End Try
                                If actionDone Then
                                    m_NewTemplateFilename = pubicfileName
                                End If

                                '
                                ' overwrite exported misnamed file
                                '
                                File.Copy(m_NewTemplateFilename, exportedFilename, True)

                                ' Remove if ToPublic succeeded to avoid application errors
                                If actionDone Then
                                    ' Deletes the whole folder holding the converted file,
                                    ' recursively. This happens only after a successful transform,
                                    ' because otherwise the path still points at the template and
                                    ' its folder must be kept.
                                    Directory.Delete(Path.GetDirectoryName(m_NewTemplateFilename), True)
                                End If
                            End If

                    End Select

                End If
            Else
                ' Preprocessing failed, so the picker is disposed of without being shown.
                myForm.Close() ' clean up form
            End If

        Catch ex As Exception
            If myForm IsNot Nothing Then
                myForm.Close()
            End If
            ' The original message is kept in the new exception's text, but its type and stack
            ' trace are not.
            Throw New Exception(My.Resources.ERROR_FATAL_NEW_CONFIGURATION & vbCrLf & ex.Message)
        Finally
            m_ParentForm.ResetStatus()
            m_ParentForm.SetWaitCursor(False)
        End Try
    End Sub
    ''' <summary>
    ''' Asks for the export target with a save dialog and returns the full path, or an empty string
    ''' when the dialog is cancelled or a SecurityException occurs.
    ''' </summary>
    Private Function ShowExportDialogBox() As String
        Dim exportedFilename As String = String.Empty

        Try

            '
            ' Show dialog box to get ICD file name
            '
            Dim dlg As New SaveFileDialog

            dlg.CheckPathExists = True
            dlg.Title = My.Resources.TITLE_EXPORT_FILE
            dlg.AddExtension = True
            dlg.DefaultExt = ".icd"
            dlg.Filter = My.Resources.FILETYPE_ICD & " (icd)|*.icd"
            ' Suggests the template's base name; for example, a template named relay.icd is
            ' offered as relay.
            dlg.FileName = Path.GetFileNameWithoutExtension(m_NewTemplateFilename)

            If dlg.ShowDialog(m_ParentForm) = DialogResult.OK Then
                '
                ' Default to ICD file extension if none is provided by user
                '
                If String.IsNullOrEmpty(Path.GetExtension(dlg.FileName)) Then
                    exportedFilename = dlg.FileName & "." & dlg.DefaultExt
                Else
                    exportedFilename = dlg.FileName
                End If
            End If
        Catch ex As System.Security.SecurityException
            ' A privilege problem is reported as information and produces an empty result, which
            ' makes the caller skip the export.
            cApplicationMessageBox.Show(My.Resources.ERROR_INCORRECT_PRIVILEGES & vbCrLf & ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Information)
            exportedFilename = String.Empty
        End Try

        Return exportedFilename
    End Function

End Class

''' <summary>
''' Command that opens an SCL or MCL file in the right view for its extension and the configured IEC
''' edition.
''' </summary>
Public Class cOpenFile
    Inherits cCommand

    Dim m_ParentForm As IMainForm
    Dim m_Filename As String = String.Empty
    ''' <summary>
    ''' Optional; it is Nothing when the three-argument constructor is used, and then opened files
    ''' are not added to the recent-file list.
    ''' </summary>
    Dim m_RecentFileEngine As cRecentFileListEngine
    ''' <summary>
    ''' When non-empty, its folder becomes the explorer's original SCD folder, and for .cid files it
    ''' is passed on to the MCL editor command.
    ''' </summary>
    Dim m_PublicFilename As String = String.Empty

    Public Sub New(ByVal ParentForm As IMainForm, ByVal Filename As String, ByVal PublicFilename As String)
        MyBase.New()

        m_ParentForm = ParentForm
        m_Filename = Filename
        m_RecentFileEngine = Nothing
        m_PublicFilename = PublicFilename
    End Sub

    Public Sub New(ByVal ParentForm As IMainForm, ByVal Filename As String, ByVal PublicFilename As String, ByVal RecentFileEngine As cRecentFileListEngine)
        MyBase.New()

        m_ParentForm = ParentForm
        m_Filename = Filename
        m_RecentFileEngine = RecentFileEngine
        m_PublicFilename = PublicFilename
    End Sub

    ''' <summary>
    ''' SetCanClose(False) keeps the main form from closing while a file is loading. The Finally
    ''' block re-enables closing, resets the status and refreshes the title even when opening
    ''' throws.
    ''' </summary>
    Public Overrides Sub Execute()

        m_ParentForm.SetCanClose(False)
        m_ParentForm.SetWaitCursor(True)
        m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_OPENING_FILE)

        Try
            '
            ' Does user want us to import an ICD, a MCL file or a fully fledged SCD file?
            '

            If My.Settings.IEC_Edition = 1 Then
                '
                ' We are working in IEC61850 edition 1 ONLY
                '
                Select Case Path.GetExtension(m_Filename).ToLowerInvariant()
                    Case ".scd", ".cid", ".iid"
                        OpenConfiguredSCLFile()
                    Case ".icd"
                        OpenUnConfiguredSCLFile()
                    Case ".mcl"
                        ' Only a successful MCL open (edition 1) or .cid open (edition 2) is
                        ' recorded in the recent list; the other branches never add to it.
                        If OpenMCLFile() Then
                            If (m_RecentFileEngine IsNot Nothing) Then
                                m_RecentFileEngine.Add(m_Filename)
                            End If
                        End If
                End Select
            Else

                '
                ' We are working in IEC61850 edition 2
                '
                Select Case Path.GetExtension(m_Filename).ToLowerInvariant()
                    Case ".scd", ".iid"
                        OpenConfiguredSCLFile()
                    Case ".icd"
                        OpenUnConfiguredSCLFile()
                    Case ".cid"
                        If OpenUnConfiguredSCLFile() Then
                            If (m_RecentFileEngine IsNot Nothing) Then
                                m_RecentFileEngine.Add(m_Filename)
                            End If
                        End If
                    Case ".mcl"
                        cApplicationMessageBox.Show(ERROR_INVALID_EDITION & vbCrLf & ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Select
            End If

        Catch ex As System.Security.SecurityException
            ' Privilege errors are reported with their own message; every other failure gets the
            ' generic file-access message. Both include the file path.
            Throw New Exception(ERROR_INCORRECT_PRIVILEGES & "." & vbCrLf & m_Filename & vbCrLf & ex.Message)
        Catch ex As Exception
            Throw New Exception(ERROR_FATAL_ERROR_FOR_FILE_ACCESS & "." & vbCrLf & m_Filename & vbCrLf & ex.Message)
        Finally
            m_ParentForm.ResetStatus()
            m_ParentForm.SetWaitCursor(False)
            m_ParentForm.SetCanClose(True)
            m_ParentForm.UpdateTitle()
        End Try
    End Sub

    ''' <summary>
    ''' Opens a configured SCL file in the explorer view. The file must match the configured edition
    ''' and pass, or be accepted past, schema validation. An explorer already showing the same file
    ''' is closed first, so the new view replaces it.
    ''' </summary>
    Private Sub OpenConfiguredSCLFile()

        Dim myForm As frmExplorer = Nothing

        Try
            '
            ' Prepare for opening of SCD
            '
            Dim myScl As SCLLib.cSCL = New SCLLib.cSCL(m_Filename)
            Dim myIEDIdentReports As SCLLib.cIEDIdentification() = myScl.GenerateIEDSummary

            Dim schemaVer As String = String.Empty
            Dim schemaError As String = ""
            '
            ' Make sure the file matches the configured IEC61850 edition
            '
            If myScl.Get_IEC_Edition = My.Settings.IEC_Edition Then
                If ValidateSCLFileAgainstSchema(schemaVer, schemaError) Then

                    '
                    ' Let's check whether a corebase view of the file is already open
                    '
                    Dim formTitle As String = New cFormTitles(m_Filename).CompileFormTitle(cFormTitles.MyFormType.EXPLORER)

                    For Each myChild As Form In m_ParentForm.TheMDIChildren()
                        If myChild.GetType Is GetType(frmExplorer) AndAlso String.Equals(DirectCast(myChild, frmExplorer).GetFormText(), formTitle) Then
                            myChild.Close()
                            Exit For
                        End If
                    Next

                    m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_OPENING_EXPLORER_VIEW)

                    myForm = New frmExplorer(schemaVer, schemaError)

                    ' The explorer joins the main form as an MDI child when the main form is an
                    ' MDI container, and as a plain child control otherwise.
                    If m_ParentForm.IsMDIContainer Then
                        myForm.MdiParent = m_ParentForm
                    Else
                        myForm.Parent = m_ParentForm
                    End If

                    myForm.Tag = m_Filename
                    ' Prefers the public file's folder; for example, m_Filename C:\tmp\x\a.scd
                    ' with m_PublicFilename D:\proj\a.scd gives D:\proj, and an empty public name
                    ' gives C:\tmp\x.
                    myForm.OriginalSCDFileFolder = If(String.IsNullOrEmpty(m_PublicFilename), Path.GetDirectoryName(m_Filename), Path.GetDirectoryName(m_PublicFilename))

                    If myForm.PerformPreProcessing = True Then
                        myForm.Show()
                    Else
                        myForm.Close()
                    End If

                End If
            Else

                cApplicationMessageBox.Show(ERROR_INVALID_EDITION & vbCrLf & ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            ' Closes any half-built explorer before rethrowing, so no orphaned view stays in the
            ' MDI list.
            If myForm IsNot Nothing Then myForm.Close()
            Throw New Exception(ERROR_FATAL_OPEN_CONFIGURED_SCL & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to cMCLEditorFromMCBFile and returns True when it finishes; any failure is
    ''' rethrown wrapped, so the caller never receives False.
    ''' </summary>
    Private Function OpenMCLFile() As Boolean


        Try

            Dim myCommand As cMCLEditorFromMCBFile = New cMCLEditorFromMCBFile(m_ParentForm, m_Filename, cFormTitles.MyFormType.MCLEDITOR_MCB_DISK)
            myCommand.Execute()

            Return True
        Catch ex As Exception
            Throw New Exception(ERROR_FATAL_OPEN_MCL_FILE & vbCrLf & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Opens an ICD or CID file in an MCL editor and returns True only when the editor command ran.
    ''' A rejected edition, an existing CID view, failed validation or a missing unique ID all
    ''' return False.
    ''' </summary>
    Private Function OpenUnConfiguredSCLFile() As Boolean
        Dim retval As Boolean

        Try

            '
            ' Prepare for opening of SCD
            '
            Dim schemaVer As String = String.Empty
            Dim myScl As SCLLib.cSCL = New SCLLib.cSCL(m_Filename)
            Dim myIEDIdentReports As SCLLib.cIEDIdentification() = myScl.GenerateIEDSummary

            '
            ' Check Icd/Cid version to make sure it is compatible with version generated
            '
            If myScl.Get_IEC_Edition = My.Settings.IEC_Edition Then

                '
                ' Let's check whether a configuration is already open for this ICD file (ie user has already provided Hard Sync information
                '
                Dim bFoundView As Boolean = False
                Dim myFormType As cFormTitles.MyFormType = cFormTitles.MyFormType.MCLEDITOR_ICD
                ' Only .cid files are checked for an existing editor. Its title comes from the
                ' first IED in the summary, and when one is found that view is focused instead of
                ' opening another. An .icd file always gets a new editor.
                If Path.GetExtension(m_Filename).ToLowerInvariant = ".cid" Then
                    myFormType = cFormTitles.MyFormType.MCLEDITOR_CID

                    Dim formTitle As String = New cFormTitles(myIEDIdentReports(0)).CompileFormTitle(myFormType)

                    For Each myChild As Form In m_ParentForm.TheMDIChildren()
                        If myChild.GetType Is GetType(frmMCLEditor) AndAlso String.Equals(DirectCast(myChild, frmMCLEditor).GetFormText(), formTitle) Then
                            myChild.Focus()
                            bFoundView = True
                            Exit For
                        End If
                    Next
                End If

                If bFoundView = False Then
                    Dim schemaError As String = ""
                    If ValidateSCLFileAgainstSchema(schemaVer, schemaError) Then

                        ' The first IED must have a non-empty unique ID in the file; otherwise the
                        ' file is reported as an incompatible ICD.
                        If String.IsNullOrEmpty(myScl.GetUniqueID(myIEDIdentReports(0).IEDName)) = False Then
                            Dim myCommand As cMCLEditorFromICDFile = New cMCLEditorFromICDFile(m_ParentForm, m_Filename, myFormType, schemaVer, schemaError)

                            ' Only CID editors get the public file name; ICD editors keep the
                            ' default.
                            If Path.GetExtension(m_Filename).ToLowerInvariant.Equals(".cid") Then
                                myCommand.PublicFilename = Me.m_PublicFilename
                            End If

                            myCommand.Execute()
                            retval = True
                        Else
                            cApplicationMessageBox.Show(ERROR_INCOMPATIABLE_ICD_FILE & vbCrLf & ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If

                    End If
                End If

            Else
                cApplicationMessageBox.Show(ERROR_INVALID_EDITION & vbCrLf & ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception
            Throw New Exception(ERROR_FATAL_OPEN_UNCONFIGURED_SCL & vbCrLf & ex.Message)
        End Try

        Return retval
    End Function
    '
    ' Now validate schema
    '
    Private Function ValidateSCLFileAgainstSchema(Optional ByRef pSchema_ver As String = "", Optional ByRef pSchemaErr As String = "") As Boolean
        Dim bRetval As Boolean = True
        pSchemaErr = ""

        If My.Settings.Options_Always_Validate_Against_Schema Then

            m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_SCHEMA_VALIDATION)

            Dim myValidate_Schema_Command As cValidate_schema = New cValidate_schema(m_Filename)
            myValidate_Schema_Command.Execute()

            bRetval = myValidate_Schema_Command.Is_valid_against_schema
            pSchema_ver = myValidate_Schema_Command.Schema_version
            pSchemaErr = myValidate_Schema_Command.Invalidity_reason

            If bRetval = False Then
                Dim myRes As System.Windows.Forms.CheckState
                Dim myDR As System.Windows.Forms.DialogResult

                ' myRes receives the checkbox state and myDR the Yes/No answer from the same
                ' message box.
                myDR = cApplicationMessageBox.Show(myValidate_Schema_Command.Invalidity_reason & vbCrLf & My.Resources.MSGBOX_WISH_TO_CONTINUE, MessageBoxButtons.YesNo, MessageBoxIcon.Question, My.Resources.MSGBOX_PREVENT_SCHEMA_CHECK, CheckState.Unchecked, myRes)
                If myRes = CheckState.Checked Then
                    My.Settings.Options_Always_Validate_Against_Schema = False
                    My.Settings.Save()
                End If
                If myDR = System.Windows.Forms.DialogResult.Yes Then
                    bRetval = True
                End If

            End If
        End If

        Return bRetval

    End Function

    ''' <summary>
    ''' Finds the newest schema version in the edition's schema bank that the SCL file validates
    ''' against, and reports that version, the result and the last failure reason.
    ''' </summary>
    Public Class cValidate_schema
        Inherits cCommand


        Dim m_File As String = String.Empty
        ''' <summary>
        ''' Stays empty when validation succeeds; holds the last validation exception's message when
        ''' no version matched.
        ''' </summary>
        Dim m_Invalidity_reason As String
        Dim m_SchemaVer As String = String.Empty
        ''' <summary>
        ''' Stays False when no file name was given, so an empty path counts as invalid.
        ''' </summary>
        Dim m_Result As Boolean
        Private m_ApplicationPath As String


        Public Sub New(ByVal SCL_Filename As String)
            MyBase.New()

            m_File = SCL_Filename
            m_Invalidity_reason = String.Empty
            m_Result = False
            ' the schema banks ship in Schemas beside the configurator's own files
            m_ApplicationPath = Path.GetDirectoryName(GetType(cValidate_schema).Assembly.Location)
        End Sub

        ''' <summary>
        ''' Opens the bank for the configured edition and starts from its latest version. Each try
        ''' extracts that version into a new temporary folder and validates against its scl.xsd. A
        ''' thrown validation error moves back one version, until one passes or none is left.
        ''' </summary>
        Public Overrides Sub Execute()

            If String.IsNullOrEmpty(m_File) = False Then

                Dim tmpFolder As String = String.Empty

                Try
                    '
                    ' Now loop through and find which schema version of the SCL file..
                    '
                    Dim validated As Boolean = True
                    Dim myScl As SCLLib.cSCL = New SCLLib.cSCL(m_File)

                    '
                    ' Check which schema is compatiable
                    '
                    Dim sclBankPath As String = System.IO.Path.Combine(m_ApplicationPath, "Schemas")

                    Dim binFile As String

                    ' Edition 1 and edition 2 each have their own bank file in the Schemas folder.
                    If My.Settings.IEC_Edition = 1 Then
                        binFile = System.IO.Path.Combine(sclBankPath, "SCL_Bank.bin")
                    ElseIf My.Settings.IEC_Edition = 2 Then
                        binFile = System.IO.Path.Combine(sclBankPath, "SCL_Bank_Ed2.bin")
                    End If

                    Dim myBank As SCLLib.cSchema = New SCLLib.cSchema(binFile)
                    myBank.OpenBank()

                    Dim verInBank As String = myBank.LatestSchemaVersion

                    ' The bank's latest version is stored in the settings even if the file later
                    ' matches an older version.
                    My.Settings.SCL_SchemaVersion = verInBank

                    ' An empty bank skips the loop entirely: the version becomes "Unknown" and the
                    ' result stays False.
                    If String.IsNullOrEmpty(verInBank) Then
                        validated = False
                        m_SchemaVer = "Unknown"
                    End If

                    ' Here validated means still searching. Example: with bank versions C
                    ' (latest), B and A, a failure on C moves to B, and a pass on B stops the loop
                    ' with m_SchemaVer B and a True result. If A also fails, the previous version
                    ' is empty, so m_SchemaVer becomes VALUE_INVALID, the last error message is
                    ' kept and the result is False.
                    While validated

                        Try
                            ' Each attempt removes the previous attempt's folder before making a
                            ' new unique one, so only one extracted schema exists on disk at a
                            ' time.
                            If Not String.IsNullOrEmpty(tmpFolder) AndAlso Directory.Exists(tmpFolder) Then
                                Directory.Delete(tmpFolder, True)
                            End If
                            tmpFolder = GetUniqueTempFolder()
                            Directory.CreateDirectory(tmpFolder)

                            myBank.Extract(verInBank, tmpFolder)

                            Dim fileName As String
                            fileName = Path.Combine(tmpFolder, "scl.xsd")

                            myScl.Validate(fileName)
                            validated = False
                            m_SchemaVer = verInBank
                        Catch ex As Exception
                            verInBank = myBank.PreviousSchemaVersion(verInBank)
                            If String.IsNullOrEmpty(verInBank) Then
                                m_SchemaVer = VALUE_INVALID
                                m_Invalidity_reason = ex.Message
                                Exit While
                            End If
                        End Try
                    End While

                    myBank.CloseBank()

                    ' True only when the loop ended by passing and a version was still selected;
                    ' ending through Exit While leaves validated True and verInBank empty.
                    m_Result = Not validated AndAlso Not String.IsNullOrEmpty(verInBank)

                Catch ex As Exception
                    ' Only the message is carried over; the original exception type and stack
                    ' trace are dropped.
                    Throw New Exception(ex.Message)
                Finally
                    ' Removes the last extracted schema folder on every path, including failures.
                    If (String.IsNullOrEmpty(tmpFolder) = False) Then
                        If (Directory.Exists(tmpFolder)) Then
                            Directory.Delete(tmpFolder, True)
                        End If
                    End If
                End Try

            End If
        End Sub

        Public ReadOnly Property Schema_version() As String
            Get
                Return m_SchemaVer
            End Get
        End Property

        Public ReadOnly Property Invalidity_reason() As String
            Get
                Return m_Invalidity_reason
            End Get
        End Property

        Public ReadOnly Property Is_valid_against_schema() As Boolean
            Get
                Return m_Result
            End Get
        End Property

        ''' <summary>
        ''' A setter value that is empty or names a missing directory falls back to the assembly's
        ''' own folder, so the Schemas path is always rebuilt from an existing base.
        ''' </summary>
        Public Property ApplicationPath() As String
            Get
                Return m_ApplicationPath
            End Get
            Set(ByVal value As String)
                If Not String.IsNullOrEmpty(value) AndAlso Directory.Exists(value) Then
                    m_ApplicationPath = value
                Else
                    ' the schema banks ship in Schemas beside the configurator's own files
                    m_ApplicationPath = Path.GetDirectoryName(GetType(cValidate_schema).Assembly.Location)
                End If
            End Set
        End Property
    End Class


End Class
