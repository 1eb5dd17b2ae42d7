Imports CommunicationsLib
Imports CommunicationsLib.cCommsCommand
Imports gMsgBox
Imports IEDCommon
Imports System.IO
Imports MCLLib
Imports SCLLib

''' <summary>
''' Uploads the latest configuration from the active device and opens it in the editor.
''' </summary>
Public Class cUploadConfiguration
    Inherits cCommand

#Region "Class Variables"

    Private m_ParentForm As IMainForm
    Private m_OwnerForm As Form
    Private m_SrcBuffer As eUploadBufferSource
    Private Comms As cCommsCommand
    Private m_ExtSCLID As String = ""

#End Region

    Public Sub New(ByVal ParentForm As IMainForm, _
                   ByVal Owner As Form, _
                   ByVal SourceBuffer As eUploadBufferSource, _
                   ByVal ExtSCLID As String, _
                   ByVal CommsOperationInstance As cCommsCommand)

        m_ParentForm = ParentForm
        m_SrcBuffer = SourceBuffer
        m_OwnerForm = Owner
        Comms = CommsOperationInstance
        m_ExtSCLID = ExtSCLID

    End Sub
    ''' <summary>
    ''' Performs upload of an online build.
    ''' </summary>
    Public Overrides Sub Execute()

        ' This is declared outside the Try so that Finally can still reach the path for
        ' cleanup.
        Dim strDownloadConfigurationFilename As String = String.Empty
        Try

            m_ParentForm.SetWaitCursor(True)
            m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_PERFORMING_UPLOAD)

            ' In V1.09 requirement for -CORE_CFG.XML file is removed. The file check must be done based on
            ' device type and if FixedSCL is to be uploaded.
            strDownloadConfigurationFilename = System.IO.Path.GetTempFileName()

            'Based on current editor change the file extension.(Also handled on cMCLContentsReader module).
            If My.Settings.IEC_Edition = 1 Then
                ' Edition 1 uses a .mcl file and any other edition uses .ccid. The same
                ' edition setting later picks the matching editor, so both choices must stay
                ' in step.
                strDownloadConfigurationFilename = System.IO.Path.ChangeExtension(strDownloadConfigurationFilename, "mcl")
            Else
                strDownloadConfigurationFilename = System.IO.Path.ChangeExtension(strDownloadConfigurationFilename, "ccid")
            End If

            'Initiate a upload from the active configuration in the device
            Comms.Operation = cCommsCommand.eOperation.UPLOAD
            Comms.UploadBufferSource = m_SrcBuffer
            Comms.Filename = strDownloadConfigurationFilename
            Comms.Execute()

            ' The edition check runs only for this product type when edition 1 is selected.
            ' Other devices and editions go straight to the result check.
            If Comms.GetProductType() = cCommsCommand.PRODUCT_TYPE.Mx70 AndAlso My.Settings.IEC_Edition = 1 Then

                Dim objMCB As New cMCB
                Dim objMCL As New cMCLData
                Dim ObjIedIdent As New SCLLib.cIEDIdentification
                Dim Strm As FileStream = Nothing
                Dim oBinaryReader As BinaryReader = Nothing

                Strm = New FileStream(strDownloadConfigurationFilename, FileMode.Open, FileAccess.Read, FileShare.Read)
                Try

                    'Check FW version delay reading the file
                    If (Not objMCB.DecodeProtocolHeader(strDownloadConfigurationFilename, oBinaryReader, objMCL, ObjIedIdent)) Then
                        Call gMsgBox.MessageBox.Show("Connected device is not matching the IED Configurator edition. Please check the edition in IED Configurator!", "Error", gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Error, gMsgBox.ButtonsLayout.HorizontalOrientation)
                        Strm.Close()
                        ' Exit Sub still runs the Finally block, so the temporary files are
                        ' deleted and the cursor is reset on this path too.
                        Exit Sub
                    End If
                Finally
                    Strm.Close()
                End Try
            End If

            ' When the upload reports failure, no editor is opened, but cleanup still runs.
            If Comms.OperationResult Then

                If My.Settings.IEC_Edition = 1 Then
                    Call New cMCLEditorFromMCBFile(m_ParentForm, strDownloadConfigurationFilename, cFormTitles.MyFormType.MCLEDITOR_MCB_IED).Execute()
                Else
                    Call New cMCLEditorFromCCIDFile(m_ParentForm, strDownloadConfigurationFilename, m_ExtSCLID, cFormTitles.MyFormType.MCLEDITOR_CID, String.Empty).Execute()
                End If

            End If

        Catch ex As Exception
            ' If any errors occurred during the upload process then throw a fatal error for the application. Don't
            ' bother trying to handle the error by this routine. We should exit and the program should shutdown

            Throw New Exception(My.Resources.ERROR_FATAL_UPLOADING & vbNewLine & ex.Message)

        Finally

            'Cleanup the temporary files
            If File.Exists(strDownloadConfigurationFilename) Then
                ' This runs only after the editor's Execute returns, so the editor must finish
                ' with the file by then.
                Call File.Delete(strDownloadConfigurationFilename)
            End If

            ' GetTempFileName already created an empty .tmp file on disk. ChangeExtension only
            ' changed the path string, so that original file is still there and must be
            ' deleted separately here.
            strDownloadConfigurationFilename = Path.ChangeExtension(strDownloadConfigurationFilename, "tmp")
            If File.Exists(strDownloadConfigurationFilename) Then
                Call File.Delete(strDownloadConfigurationFilename) 'Delete the TMP files otherwise may impact next upload
            End If

            'Tidy up and change the mouse cursor to indicate that the thread has finished.
            m_ParentForm.ResetStatus()
            ' This sits in Finally, so the wait cursor is cleared even when the upload throws.
            m_ParentForm.SetWaitCursor(False)

        End Try

    End Sub
End Class
