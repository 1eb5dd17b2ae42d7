' Saves the current configuration to disk as a command object. Edition 1 data is filtered and
' encoded into a binary MCB file through a temporary file. Other editions go through the Ed2
' filter and, for Edition 2, are exported by SaveSCL as an SCL file built on a template file.
' Execute decides whether to ask for a name through ShowSaveDialogBox, runs the path for the
' edition and records the saved path in the recent file list; the SCL path also raises
' CIDFileNameChanged and NewFileSaved. On cancel or encoding failure, SavedFilename and
' ShortSavedFilename end up empty, which tells callers that nothing was written.
Imports CommonsLib
Imports MCLLib
Imports SCLLib
Imports CIDLib
Imports CIDLib.SCL_DATA_MODEL

Public Class cSaveConfiguration
    Inherits cCommand

    Public Enum SAVEACTION
        SAVE
        SAVEAS
    End Enum

    Private m_ParentForm As IMainForm
    ''' <summary>
    ''' Destination path. Empty means no name has been chosen yet, and it is empty again after
    ''' Execute if the user cancelled or encoding failed.
    ''' </summary>
    Private m_SavedFilename As String = String.Empty
    Private m_Action As SAVEACTION
    Private m_MCLData As cMCLData
    Private m_IEDData As SCLLib.cIEDIdentification
    ''' <summary>
    ''' Short form of the saved path from cShortPathName; it is cleared together with
    ''' m_SavedFilename on failure.
    ''' </summary>
    Private m_ShortFilename As String = String.Empty
    Private m_RecentFileEngine As cRecentFileListEngine
    Private m_DialogTitle As String = String.Empty
    ''' <summary>
    ''' Template used instead of the IED's own file when that file has an .scd extension; only the
    ''' second constructor sets it.
    ''' </summary>
    Private m_AssociatedICDFile As String = String.Empty
    ''' <summary>
    ''' Decides whether SaveSCL raises NewFileSaved. It is set when a dialog was shown, or when a
    ''' save with an existing name runs with messages turned off.
    ''' </summary>
    Private m_IsFileSavedNew As Boolean = False

    ''' <summary>
    ''' Last error text from the dialog, the MCB encoder or the SCL exporter.
    ''' </summary>
    Public ErrorMessage As String = String.Empty
    ''' <summary>
    ''' When false, message boxes are suppressed and the flag is also passed on to the encoders.
    ''' </summary>
    Public ShowMessages As Boolean = True

    Public Event CIDFileNameChanged(ByVal NewFileID As String)
    Public Event NewFileSaved(ByVal NewFileName As String)

    Public Sub New(ByVal ParentForm As IMainForm, ByVal Filename As String, ByVal Action As SAVEACTION, ByVal MCLData As cMCLData, ByVal IEDData As cIEDIdentification, ByVal RecentFileEngine As cRecentFileListEngine)
        MyBase.new()
        m_ParentForm = ParentForm
        m_SavedFilename = Filename
        m_Action = Action
        m_MCLData = CType(MCLData.Clone, cMCLData)
        m_IEDData = CType(IEDData.Clone, cIEDIdentification)
        m_RecentFileEngine = RecentFileEngine
    End Sub

    ''' <summary>
    ''' After cloning, the logical node lists and each mapped signal's SrcLDInst are copied again
    ''' from the source object. The signal loop pairs entries by index, so it relies on the clone
    ''' having as many mapped signals as the source.
    ''' </summary>
    Public Sub New(ByVal ParentForm As IMainForm, ByVal Filename As String, ByVal Action As SAVEACTION, ByVal MCLData As cMCLData, ByVal IEDData As cIEDIdentification, ByVal RecentFileEngine As cRecentFileListEngine, ByVal DialogTitle As String, Optional ByVal AssocICDFile As String = "")
        MyBase.new()
        m_ParentForm = ParentForm
        m_SavedFilename = Filename
        m_Action = Action
        m_MCLData = CType(MCLData.Clone, cMCLData)
        m_IEDData = CType(IEDData.Clone, cIEDIdentification)
        m_RecentFileEngine = RecentFileEngine
        m_DialogTitle = DialogTitle
        m_AssociatedICDFile = AssocICDFile

        '# Update missed DO LNs
        m_MCLData.SetVirtualInputsLN(MCLData.GetVirtualInputsLN)
        m_MCLData.SetUnqCtrlLN(MCLData.GetUnqCtrlLN)
        m_MCLData.SetAnalogInputsLN(MCLData.GetAnalogInputsLN)

        '# update missed scrlnodes
        For indx As Integer = 0 To m_MCLData.ExternalBinding.Mapped_signals.Length - 1
            m_MCLData.ExternalBinding.Mapped_signals(indx).SrcLDInst = MCLData.ExternalBinding.Mapped_signals(indx).SrcLDInst
        Next

    End Sub

    Public ReadOnly Property SavedFilename() As String
        Get
            Return m_SavedFilename
        End Get
    End Property

    Public ReadOnly Property ShortSavedFilename() As String
        Get
            Return m_ShortFilename
        End Get
    End Property

    ''' <summary>
    ''' Only forms whose exact type is frmMCLEditor are checked. The name comparison is ordinal and
    ''' case-sensitive, so the same path written with different casing is not seen as open.
    ''' </summary>
    Public Function IsFileOpen(ByVal FileName As String) As Boolean
        Dim IsFileOpenValue As Boolean = False
        For Each MyForm As Form In m_ParentForm.TheMDIChildren
            If MyForm.GetType Is GetType(frmMCLEditor) Then
                If String.Equals(CType(MyForm, frmMCLEditor).GetFileName, FileName) Then
                    IsFileOpenValue = True
                    Exit For
                End If
            End If
        Next
        Return IsFileOpenValue
    End Function

    Public Overrides Sub Execute()
        ' GetTempFileName creates an empty file at once. It is written only on the Edition 1 path,
        ' but the Finally block always removes it.
        Dim tmpFile As String = System.IO.Path.GetTempFileName

        m_ParentForm.SetWaitCursor(True)

        '# update status
        If SCLLib.IEC_Edition.Edition_1 <> m_MCLData.IEC_Ed Then
            m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_SAVING_SCL_FILE)
        Else
            m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_SAVING_BINARY_FILE)
        End If

        Try

            ' SAVE with an existing name writes without a dialog, while SAVE without a name and
            ' SAVEAS always ask. A silent save with ShowMessages off still counts as a new file,
            ' so NewFileSaved is raised.
            If m_Action = SAVEACTION.SAVE Then
                If String.IsNullOrEmpty(m_SavedFilename) Then
                    ShowSaveDialogBox()
                    m_IsFileSavedNew = True
                ElseIf Not ShowMessages Then
                    m_IsFileSavedNew = True
                End If
            Else
                ShowSaveDialogBox()
                m_IsFileSavedNew = True
            End If

            ' An empty name here means the dialog was cancelled, and the whole save is skipped.
            If Not String.IsNullOrEmpty(m_SavedFilename) Then

                '# get short filename
                Dim ComputeShortFilename As New cShortPathName(m_SavedFilename)
                ComputeShortFilename.Execute()
                m_ShortFilename = ComputeShortFilename.ShortPathName

                '# create the MCL data & creare MCB file
                Dim OutputMCLData As New cMCLData
                Dim mcl_filter As New MCLLib.cMCLFilter

                ' Any edition other than Edition 1 takes the SCL route, but SaveSCL itself exports
                ' only for Edition 2.
                If SCLLib.IEC_Edition.Edition_1 <> m_MCLData.IEC_Ed Then
                    mcl_filter.FilterMCLDataEd2(m_MCLData, OutputMCLData)

                    '# update status
                    m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_SAVING_MCL_DATA)

                    SaveSCL(OutputMCLData)

                Else
                    mcl_filter.FilterMCLData(m_MCLData, OutputMCLData)

                    '# update status
                    m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_GENERATING_MCB)

                    Dim MCB As New MCLLib.cMCB
                    AddHandler MCB.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus

                    MCB.ShowMessages = Me.ShowMessages
                    ' The encoder writes only into the temporary file, so when encoding fails the
                    ' destination file is not copied over.
                    If MCB.EncodeMCLToMCB(OutputMCLData, m_IEDData, tmpFile) Then

                        '# update status
                        m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_SAVING_FILE_TO_DISK)

                        '# save the file in the location specified.
                        Try
                            ' Overwrites any existing file, and the path is added to the recent
                            ' list only after the copy succeeds.
                            System.IO.File.Copy(tmpFile, m_SavedFilename, True)
                            If m_RecentFileEngine IsNot Nothing Then
                                m_RecentFileEngine.Add(m_SavedFilename)
                            End If
                        Catch ex As Exception
                            Throw New Exception(My.Resources.ERROR_FILE_CREATION_FAILED & vbNewLine & ex.Message)
                        End Try

                    Else

                        '# since we could not create the mcb then store nothing under saved filename.
                        m_SavedFilename = String.Empty
                        m_ShortFilename = String.Empty
                    End If

                    Me.ErrorMessage = MCB.ErrorMessage

                End If

            End If

        Catch ex As Exception
            ' Rewraps every failure, including the ones already wrapped above, as a plain
            ' Exception that carries only the message.
            Throw New Exception(ex.Message)
        Finally
            '# clean up.
            If System.IO.File.Exists(tmpFile) Then
                System.IO.File.Delete(tmpFile)
            End If

            '# update status
            m_ParentForm.ResetStatus()
            m_ParentForm.SetWaitCursor(False)

            ' Lets an editor that already shows the saved file refresh its manual edit state. This
            ' also runs after a failed save, when m_SavedFilename is empty.
            For Each MyForm As Form In m_ParentForm.TheMDIChildren
                If MyForm.GetType Is GetType(frmMCLEditor) Then
                    If String.Equals(CType(MyForm, frmMCLEditor).GetFileName, m_SavedFilename) Then
                        CType(MyForm, frmMCLEditor).RefreshManualEditMode()
                        Exit For
                    End If
                End If
            Next

        End Try
    End Sub

    ''' <summary>
    ''' Fills in and filters the dialog by edition: any edition other than Edition 1 proposes the
    ''' IED's SCLID with .cid, and Edition 1 proposes the current name with .mcl. The loop repeats
    ''' until the user cancels or picks a file that is not open in an editor.
    ''' </summary>
    Private Sub ShowSaveDialogBox()
        Dim SaveAsDialog As SaveFileDialog

        Try
            SaveAsDialog = New SaveFileDialog
            SaveAsDialog.CheckPathExists = True
            If String.IsNullOrEmpty(m_DialogTitle) Then
                SaveAsDialog.Title = My.Resources.TITLE_SAVE_FILE_AS
            Else
                SaveAsDialog.Title = m_DialogTitle
            End If
            SaveAsDialog.AddExtension = True

            If SCLLib.IEC_Edition.Edition_1 <> m_MCLData.IEC_Ed Then
                Dim ied_name As String = m_MCLData.IEDDetails.SCLID
                SaveAsDialog.FileName = ied_name & ".cid"
                SaveAsDialog.DefaultExt = ".cid"
                SaveAsDialog.Filter = My.Resources.FILETYPE_CID & " (cid)|*.cid|" & My.Resources.FILETYPE_ALL_FILES & " (*.*)|*.*"
            Else
                SaveAsDialog.FileName = m_SavedFilename
                SaveAsDialog.DefaultExt = ".mcl"
                SaveAsDialog.Filter = My.Resources.FILETYPE_MCB & " (mcl)|*.mcl|" & My.Resources.FILETYPE_ALL_FILES & " (*.*)|*.*"
            End If

            Do
                '# reset. This allows for saving new file again if an open name is given
                m_SavedFilename = String.Empty

                Dim Result As DialogResult = SaveAsDialog.ShowDialog(m_ParentForm)
                If Result = System.Windows.Forms.DialogResult.OK Then

                    '# check that file extension is not incorrect. If no extension is provided take the default value.
                    If String.IsNullOrEmpty(System.IO.Path.GetExtension(SaveAsDialog.FileName)) Then
                        m_SavedFilename = SaveAsDialog.FileName & SaveAsDialog.DefaultExt
                    Else
                        m_SavedFilename = SaveAsDialog.FileName
                    End If
                Else
                    Exit Do
                End If

                ' Choosing a file that an editor already has open shows an error (if messages are
                ' on) and opens the dialog again.
                If Not IsFileOpen(m_SavedFilename) Then
                    Exit Do
                End If

                '# user has selected a file name that is already open.
                Me.ErrorMessage = My.Resources.MSGBOX_FILE_ALREADY_OPEN
                If ShowMessages Then
                    cApplicationMessageBox.Show(My.Resources.MSGBOX_FILE_ALREADY_OPEN, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

            Loop

        Catch ex1 As Security.SecurityException
            ' Permission failures and other dialog failures are rewrapped, each with its own
            ' resource text.
            Throw New Exception(My.Resources.ERROR_INCORRECT_PRIVILEGES & vbNewLine & ex1.Message)
        Catch ex As Exception
            Throw New Exception(My.Resources.ERROR_FATAL_SAVING_CONFIGURATION & vbNewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Exports only for Edition 2. When the schema version setting contains the draft version
    ''' string, the draft processor is used; otherwise the default one is. In both cases, the
    ''' template is the associated ICD file when the IED file has an .scd extension (compared
    ''' without regard to case), and the IED file itself otherwise.
    ''' </summary>
    Private Sub SaveSCL(ByVal MCLDataOutput As MCLLib.cMCLData)

        If (SCLLib.IEC_Edition.Edition_2 = m_MCLData.IEC_Ed) Then
            If My.Settings.SCL_SchemaVersion.Contains("V03.1-2011.02.22") Then

                Dim MySCL_Report_v3_1 As New SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.cSCLExport3_1

                '# SCL encoding to CID - status messages
                AddHandler MySCL_Report_v3_1.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus

                Dim fname As String = ""
                If System.IO.Path.GetExtension(m_IEDData.Filename).ToUpperInvariant.Equals(".SCD") Then
                    fname = m_AssociatedICDFile
                Else
                    fname = m_IEDData.Filename
                End If

                ' On success, any new file ID is reported, NewFileSaved is raised for a newly
                ' named file, and the path goes to the recent list. On failure, both names are
                ' cleared so callers see that nothing was saved.
                If CType(MySCL_Report_v3_1, cSclMCL).EncodeMCLDataIntoSCL(Of SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.SCL)(MCLDataOutput, fname, m_SavedFilename) Then

                    If Not String.IsNullOrEmpty(MySCL_Report_v3_1.NewFileID) Then
                        RaiseEvent CIDFileNameChanged(MySCL_Report_v3_1.NewFileID)
                    End If

                    If m_IsFileSavedNew Then
                        RaiseEvent NewFileSaved(m_SavedFilename)
                    End If

                    If m_RecentFileEngine IsNot Nothing Then
                        m_RecentFileEngine.Add(m_SavedFilename)
                    End If

                Else
                    ' This branch copies the exporter's error only on failure, while the default
                    ' branch copies it in either case.
                    If Not String.IsNullOrEmpty(CType(MySCL_Report_v3_1, cSclMCL).ErrorMessage) Then
                        Me.ErrorMessage = CType(MySCL_Report_v3_1, cSclMCL).ErrorMessage
                    End If
                    m_SavedFilename = String.Empty
                    m_ShortFilename = String.Empty
                    Return
                End If

            Else

                '# default
                Dim MySCL_Report As New SCL_DATA_MODEL.SCL_Processor3_1.cSCLExport3_1

                '# SCL encoding to CID - status messages
                AddHandler MySCL_Report.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus

                Dim fname As String = ""
                If System.IO.Path.GetExtension(m_IEDData.Filename).ToUpperInvariant.Equals(".SCD") Then
                    fname = m_AssociatedICDFile
                Else
                    fname = m_IEDData.Filename
                End If

                ' Only the default processor receives the ShowMessages flag.
                MySCL_Report.ShowMessages = ShowMessages

                If CType(MySCL_Report, cSclMCL).EncodeMCLDataIntoSCL(Of SCL_DATA_MODEL.SCL_Processor3_1.SCL)(MCLDataOutput, fname, m_SavedFilename) Then

                    If Not String.IsNullOrEmpty(MySCL_Report.NewFileID) Then
                        RaiseEvent CIDFileNameChanged(MySCL_Report.NewFileID)
                    End If

                    If m_IsFileSavedNew Then
                        RaiseEvent NewFileSaved(m_SavedFilename)
                    End If

                    If m_RecentFileEngine IsNot Nothing Then
                        m_RecentFileEngine.Add(m_SavedFilename)
                    End If

                Else
                    ' Clearing both names signals the failure to callers through SavedFilename.
                    m_SavedFilename = String.Empty
                    m_ShortFilename = String.Empty
                End If

                If Not String.IsNullOrEmpty(CType(MySCL_Report, cSclMCL).ErrorMessage) Then
                    Me.ErrorMessage = CType(MySCL_Report, cSclMCL).ErrorMessage
                End If

            End If
        End If
    End Sub

End Class
