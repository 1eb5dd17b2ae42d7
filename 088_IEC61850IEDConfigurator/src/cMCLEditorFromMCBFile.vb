Imports System.Windows.Forms
Imports MCLLib
''' <summary>
''' Class to import and edit an MCL from an MCB file
''' </summary>
''' <remarks>
''' Execute command
''' </remarks>
Public Class cMCLEditorFromMCBFile
    Inherits cCommand

    Private m_ParentForm As IMainForm
    Private m_MCBFilename As String = String.Empty
    Private m_FormTitleType As cFormTitles.MyFormType

    ''' <summary>
    ''' Create a new editor within a MDI container from given parent
    ''' </summary>
    ''' <param name="ParentForm">parent form</param>
    ''' <param name="MCBFilename">MCB file</param>
    ''' <param name="FormTitleType">MCL form type</param>
    ''' <remarks>
    ''' New MCL editor form displaying an MCL only
    ''' </remarks>
    Public Sub New(ByVal ParentForm As IMainForm, ByVal MCBFilename As String, ByVal FormTitleType As cFormTitles.MyFormType)
        m_ParentForm = ParentForm
        m_MCBFilename = MCBFilename
        m_FormTitleType = FormTitleType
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
        ' Declared outside the Try so the Catch can close a half-built editor.
        Dim fEditor As frmMCLEditor = Nothing
        Try
            'Do not ignore exceptions raised by Import and 
            'instead pass any exceptions to the calling routine
            m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_GENERATING_MCL)
            Dim myMCB As New cMCB()
            ' Decoding progress is shown on the secondary status line.
            AddHandler myMCB.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus
            Dim myMCLData As New cMCLData
            Dim TheIEDInfo As New SCLLib.cIEDIdentification
            ' Decoding fills myMCLData and TheIEDInfo. False means the data is not valid, which
            ' ends the command with a message and no exception.
            If myMCB.DecodeMCLFromMCB(m_MCBFilename, myMCLData, TheIEDInfo) Then
                Dim blExit As Boolean = False
                Dim FormTitle As String = New cFormTitles(TheIEDInfo).CompileFormTitle(m_FormTitleType)
                'Check first if the form is already open.
                For Each frmMDI As Form In m_ParentForm.TheMDIChildren
                    If frmMDI.GetType Is GetType(frmMCLEditor) Then
                        'Check if the form is already open
                        If String.Equals(CType(frmMDI, frmMCLEditor).GetFormText, FormTitle) Then
                            frmMDI.Focus()
                            blExit = True
                            Exit For
                        End If
                    End If
                Next

                'Open a new editor form
                If Not blExit Then
                    fEditor = New frmMCLEditor(myMCLData, TheIEDInfo, m_FormTitleType, True)
                    If m_ParentForm.IsMDIContainer Then
                        ' In an MDI container the editor becomes an MDI child; otherwise it is
                        ' parented as a control.
                        fEditor.MdiParent = DirectCast(m_ParentForm, Form)
                    Else
                        fEditor.Parent = DirectCast(m_ParentForm, Control)
                    End If
                    ' The editor is shown only when preprocessing succeeds; otherwise it is
                    ' closed.
                    If fEditor.PerformPreProcessing() Then
                        fEditor.Show()
                    Else
                        fEditor.Close()
                    End If
                End If
            Else
                cApplicationMessageBox.Show(My.Resources.ERROR_CONFIG_DATA_NOT_VALID & ControlChars.NewLine _
                                & m_MCBFilename & ControlChars.NewLine _
                                & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Catch ex As Exception
            ' Close a partly initialised editor so no broken window remains before rethrowing.
            If Not fEditor Is Nothing Then fEditor.Close()
            Throw New Exception(My.Resources.ERROR_FATAL_OPENING_EDITOR_FROM_MCL & ControlChars.NewLine & ex.Message)
        End Try
    End Sub
End Class
