Imports SCLLib
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
''' <summary>
''' Class to import and edit a MCL from a CCID file.
''' </summary>
''' <remarks></remarks>
Public Class cMCLEditorFromCCIDFile
    Inherits cCommand

    Private m_ParentForm As IMainForm
    Private m_CCIDFilename As String = String.Empty
    Private m_ExtCIDFilename As String = String.Empty
    Private m_FormTitleType As cFormTitles.MyFormType
    Private m_SCL_Version As String = String.Empty

    ''' <summary>
    ''' Import a MCL from a CID file and open a new MCL editor form
    ''' within the same MDI container as the parent form
    ''' </summary>
    ''' <param name="ParentForm">parent form</param>
    ''' <param name="CCIDFilename">CCID file name</param>
    ''' <param name="SCLID">SCL ID</param>
    ''' <param name="FormTitleType">form type</param>
    ''' <param name="Schema_ver">CCID File version</param>
    ''' <remarks>
    '''  New MCL editor form displaying an MCL only
    '''  The MMS protocol scope is always displayed in the MCL editor
    ''' To be consistent add PIXIT and TICS in the IED definition (i.e. IED associations)
    ''' </remarks>
    Public Sub New(ByVal ParentForm As IMainForm, ByVal CCIDFilename As String, ByVal SCLID As String, ByVal FormTitleType As cFormTitles.MyFormType, ByVal Schema_ver As String)
        ' The trimmed SCL ID becomes the default name offered in the save dialog.
        m_ParentForm = ParentForm
        m_CCIDFilename = CCIDFilename
        m_FormTitleType = FormTitleType
        m_SCL_Version = Schema_ver
        'SCLID.Trim() : Removes the leading and trailing blanks
        m_ExtCIDFilename = SCLID.Trim()
    End Sub

    ''' <summary>
    ''' Run command
    ''' </summary>
    ''' <remarks>
    ''' New MCL editor form displaying the MCL part of the configuration process
    ''' Do not save anything, so that if configuration is cancelled
    ''' there is no change on disk
    ''' </remarks>
    Public Overrides Sub Execute()
        Dim CIDFilename As String
        Try
            'This code converts the binary CCID file to a CID file
            m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_CONV_BIN_TO_CID)
            CIDFilename = m_CCIDFilename.Substring(0, m_CCIDFilename.Length - 5)
            If File.Exists(m_CCIDFilename) Then
                Dim objFileInfoCcid = New FileInfo(m_CCIDFilename)
                ' A missing or zero-length file ends with a message and no exception. Only a
                ' non-empty file reaches the save dialog, which replaces m_ExtCIDFilename with the
                ' chosen path.
                If objFileInfoCcid.Length <> 0 Then
                    'Get export file path
                    ShowCIDSaveDialogBox()
                Else
                    cApplicationMessageBox.Show("CID file is empty" & ControlChars.NewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
            Else
                cApplicationMessageBox.Show("No CID file Present in Device" & ControlChars.NewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Empty here means the save dialog was cancelled, so nothing is converted or opened.
            If Not String.IsNullOrEmpty(m_ExtCIDFilename) Then
                'This code is for converting that CID file(binary) to CID(user readable/XML) in the PC
                If CIDLib.cCIDBin.ConvertBinaryToCID(m_CCIDFilename, m_ExtCIDFilename) Then
                    Dim myMCLOpener As cMCLEditorFromICDFile
                    ' The converted file at the chosen path is opened with the ICD editor command.
                    myMCLOpener = New cMCLEditorFromICDFile(m_ParentForm, m_ExtCIDFilename, m_FormTitleType, "", "")
                    myMCLOpener.Execute()
                    'Add the file to the list of recently used files
                    If m_ParentForm.TheRecentFileList IsNot Nothing Then
                        ' A file is added to the recent list only after its editor command
                        ' returned without throwing.
                        m_ParentForm.TheRecentFileList.Add(m_ExtCIDFilename)
                    End If
                Else
                    cApplicationMessageBox.Show(My.Resources.ERROR_BIN_CID_CONV_FAILED & ControlChars.NewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Catch ex As Exception
            Throw New Exception(My.Resources.ERROR_FATAL_OPENING_EDITOR_FROM_CCID & ControlChars.NewLine & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Asks for the path to save the converted file. It repeats until the user picks a path not
    ''' open in an MCL editor, or cancels.
    ''' </summary>
    Private Sub ShowCIDSaveDialogBox()
        Try
            Dim File_Save_As = New SaveFileDialog()
            Dim FileList As New List(Of String)
            ' Collect the file names of open MCL editors so the chosen path can be checked against
            ' them.
            For Each frmMDI As Form In m_ParentForm.TheMDIChildren
                If frmMDI.GetType Is GetType(frmMCLEditor) Then
                    FileList.Add(CType(frmMDI, frmMCLEditor).GetFileName)
                End If
            Next
            File_Save_As.CheckPathExists = True
            File_Save_As.Title = My.Resources.TITLE_SAVE_UPLOADED_FILE_AS
            ' The default name is the trimmed SCL ID plus ".cid", for example "IED1" gives
            ' "IED1.cid".
            File_Save_As.FileName = m_ExtCIDFilename & ".cid"
            File_Save_As.AddExtension = True
            File_Save_As.DefaultExt = ".cid"
            File_Save_As.Filter = My.Resources.FILETYPE_CID & " (cid)|*.cid|" & My.Resources.FILETYPE_ALL_FILES & " (*.*)|*.*"
            Do
                ' Cleared on every pass, so a cancel leaves it empty and Execute stops.
                m_ExtCIDFilename = String.Empty
                If File_Save_As.ShowDialog(CType(m_ParentForm, IWin32Window)) = DialogResult.OK Then
                    If String.IsNullOrEmpty(IO.Path.GetExtension(File_Save_As.FileName)) Then
                        ' A name without an extension gets DefaultExt, so "C:\cfg\IED1" becomes
                        ' "C:\cfg\IED1.cid".
                        m_ExtCIDFilename = File_Save_As.FileName & File_Save_As.DefaultExt
                    Else
                        m_ExtCIDFilename = File_Save_As.FileName
                    End If
                    'Check if the file is not already open
                    If FileList.Contains(m_ExtCIDFilename) Then
                        ' The match is an exact, case-sensitive string comparison; after the
                        ' message the dialog opens again.
                        cApplicationMessageBox.Show(My.Resources.MSGBOX_FILE_ALREADY_OPEN, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Else
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop
        Catch SecEx As Security.SecurityException
            ' Missing file-system permission gets its own message, separate from other failures.
            Throw New Exception(My.Resources.ERROR_INCORRECT_PRIVILEGES & ControlChars.NewLine & SecEx.Message)
        Catch ex As Exception
            Throw New Exception(My.Resources.ERROR_FATAL_SAVING_CONFIGURATION & ControlChars.NewLine & ex.Message)
        End Try
    End Sub
End Class
