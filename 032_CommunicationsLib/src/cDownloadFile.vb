' Downloads a named file to a device over Courier block transfer, IEC103 configuration download or
' FTP, depending on which transport instance the constructor received. ExecuteAsync dispatches to
' one path. The Courier and IEC103 paths only start the transfer and rely on their response
' callbacks to call CommandFinished, while the FTP path runs synchronously and finishes itself.
' Courier and IEC103 progress becomes a percentage status string passed to CommandStatusChanged.
' Failures are shown in a one-button error box before the finish is reported.
Imports System.IO.File
Imports System.Math
Imports System.Threading
Imports c32cs_net_wrapper
Imports System.Collections.Specialized.StringDictionary
Imports gMsgBox
Imports CommunicationsLib.cCommsCommand
Imports CommunicationsLib.SimpleFTP

Public Class cDownloadFile
    Inherits cAsyncCommand

    Private mIEDAddress As String
    Private mFileType As FILE_TYPE
    Private mFileName As String

    Private mFTPInstance As cFTP = Nothing
    Private mIEC103Instance As cCS103 = Nothing
    Private mCourierInstance As cCourierInstance = Nothing

    ''' <summary>
    ''' Each of the three constructors sets one transport field; whichever field is left non-Nothing
    ''' decides the path ExecuteAsync takes.
    ''' </summary>
    Public Sub New(ByVal CourierInstance As cCourierInstance,
                   ByVal IEDAddress As String,
                   ByVal FileType As FILE_TYPE,
                   ByVal FileName As String)

        mCourierInstance = CourierInstance
        mIEDAddress = IEDAddress
        mFileType = FileType
        mFileName = FileName

    End Sub

    Public Sub New(ByVal IEC103Instance As cCS103,
                   ByVal IEDAddress As String,
                   ByVal FileType As FILE_TYPE,
                   ByVal FileName As String)

        mIEC103Instance = IEC103Instance
        mIEDAddress = IEDAddress
        mFileType = FileType
        mFileName = FileName

    End Sub

    Public Sub New(ByVal FTPInstance As cFTP,
                   ByVal IEDAddress As String,
                   ByVal FileType As FILE_TYPE,
                   ByVal FileName As String)

        mFTPInstance = FTPInstance
        mIEDAddress = IEDAddress
        mFileType = FileType
        mFileName = FileName

    End Sub

    Public Overrides Sub ExecuteAsync()

        ' Priority is Courier, then IEC103, then FTP; with no transport set the command fails
        ' immediately.
        If Not mCourierInstance Is Nothing Then
            Download_file_Courier()
            Exit Sub
        End If
        If Not mIEC103Instance Is Nothing Then
            Download_file_IEC103()
            Exit Sub
        End If
        If Not mFTPInstance Is Nothing Then
            Download_file_FTP()
            Exit Sub
        End If
        CommandFinished(False)

    End Sub

    Private Function Download_file_Courier() As Boolean

        ' The target domain is derived from the file type rather than supplied by the caller.
        Dim DomainIndex As Integer = GetCourierDomain(mFileType)

        Dim BlockDownload As New c32cs_Block_transfer_download("BlockDownload", CByte(mIEDAddress), mFileName, CUInt(DomainIndex), 1, c32cs_block_transfer.Transfer_mode.Generic)

        BlockDownload.Validate_model = False
        BlockDownload.Force_domain_selection = False
        ' The response handler is the only place this path calls CommandFinished.
        AddHandler BlockDownload.Response, AddressOf Courier_BlockDownloadResultHandler
        AddHandler BlockDownload.Progress, AddressOf Courier_ProgressHandler
        mCourierInstance.Courier.Add_request(BlockDownload)


    End Function

    Private Sub Courier_BlockDownloadResultHandler(Owner As Object, Data As c32cs_data, Result As Boolean)

        Dim errorMsg As String = String.Empty

        ' Only failures build a message. A file-read I/O error gets text only when it was a
        ' cancellation, and an incompatible-device error has its own text. Any other error gets
        ' the generic failure prefix followed by either the abort or the failure reason.
        If Result = False Then

            If Data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_FILE_READ_IO Then
                If Data.c32cs_response_code = C32status.LAYER_CANCEL_OPERATION Then
                    errorMsg = My.Resources.OperationAborted
                End If

            ElseIf Data.Error_number = c32cs_data.c32cs_data_ERROR.W_MAKE_SUPPORTED_FAILED Then
                'IED with error response number 0xc
                errorMsg = My.Resources.ERROR_TRANSFER_TO_INCOMPATIBLE_DEVICE

            Else
                If Data.c32cs_response_code = C32status.LAYER_CANCEL_OPERATION Then
                    errorMsg = My.Resources.ERROR_DOWNLOAD_FAILED & My.Resources.OperationAborted
                Else
                    errorMsg = My.Resources.ERROR_DOWNLOAD_FAILED & My.Resources.ERROR_DOWNLOAD_FAILURE
                End If
            End If

            Show_MessageBox(errorMsg, My.Resources.ERROR_DOWNLOAD_TITLE, InfoIcon.Error)
        End If
        ' Runs for success and failure alike, passing the transfer result through unchanged.
        CommandFinished(Result)

    End Sub

    Private Sub Courier_ProgressHandler(Sender As Object, Progress As c32cs_progress_data)

        ' The percentage is 100 divided by the step count, times the current step, rounded by
        ' CInt: step 3 of 8 gives 37.5, which CInt rounds to 38.
        Dim perComplete As String = CStr(CInt((100 / Progress.Total_number_of_steps) * Progress.Current_step))
        Dim status As String = My.Resources.STATE_DOWNLOAD_IN_PROGRESS & " (" & perComplete & "%)"
        CommandStatusChanged(status)

    End Sub

    Private Function Download_file_IEC103() As Boolean

        ' The response and progress routines are passed as delegates; completion is reported only
        ' through Download_task_IEC103_response.
        mIEC103Instance.DownloadConfiguration(mIEDAddress, mFileName, AddressOf Download_task_IEC103_response, AddressOf IEC103_progress_fct)

    End Function

    Private Sub Download_task_IEC103_response(ByVal Result As cCS103.eResult)

        ' Non-success codes are mapped to text and appended to the generic failure prefix; the
        ' command result is True only for Success.
        If Result <> cCS103.eResult.Success Then
            'ErrorNumber to string message to user
            Dim ResultAsString As String = IEC103_get_error(Result)
            Show_MessageBox(My.Resources.ERROR_DOWNLOAD_FAILED & ResultAsString, My.Resources.ERROR_DOWNLOAD_TITLE, InfoIcon.Error)
        End If
        CommandFinished(Result = cCS103.eResult.Success)

    End Sub

    Private Sub IEC103_progress_fct(ByVal PctComplete As Integer)

        Dim status As String = My.Resources.STATE_DOWNLOAD_IN_PROGRESS & " (" & PctComplete & "%)"
        CommandStatusChanged(status)

    End Sub

    Private Function IEC103_get_error(ByVal Code As cCS103.eResult) As String

        Dim errorStr As String

        If Code = cCS103.eResult.Failure_initialisation Then
            errorStr = My.Resources.ERROR_FAILED_COMMS_INITIALISATION
        ElseIf Code = cCS103.eResult.Failure_Cant_save_mcl Then
            errorStr = My.Resources.ERROR_UPLOAD_FAILURE
        ElseIf Code = cCS103.eResult.Failure_Device_not_ready Then
            errorStr = My.Resources.ERROR_DEV_NOT_READY
        ElseIf Code = cCS103.eResult.Failure_general Then
            errorStr = My.Resources.VALUE_FAILURE
        ElseIf Code = cCS103.eResult.Failure_timeout Then
            errorStr = My.Resources.ERROR_NO_RESPONSE
        ElseIf Code = cCS103.eResult.Operation_aborted Then
            errorStr = My.Resources.OperationAborted
        Else
            errorStr = String.Empty
        End If
        Return errorStr

    End Function

    Private Function Download_file_FTP() As Boolean

        Dim FileTransferSuccessful As Boolean = False

        Try
            ' The working directory is changed to the MCL banks before the upload, and the
            ' resource inactive-bank name is given as PutFile's second argument.
            mFTPInstance.ChDir_to_MCL_Banks()
            mFTPInstance.PutFile(mFileName, My.Resources.Mx70_INACTIVE_BANK, False)
            FileTransferSuccessful = True
        Catch

            FileTransferSuccessful = False
            Show_MessageBox(My.Resources.ERROR_DOWNLOAD_FAILED & My.Resources.ERROR_DOWNLOAD_FAILURE, My.Resources.ERROR_DOWNLOAD_TITLE, InfoIcon.Error)

        Finally
            ' Waits one second and then reports the outcome, so this path calls CommandFinished
            ' once whether or not the transfer threw.
            Thread.Sleep(1000)
            CommandFinished(FileTransferSuccessful)
        End Try


    End Function

    ''' <summary>
    ''' Every error box in this class goes through here with a single OK button and empty custom
    ''' captions.
    ''' </summary>
    Private Sub Show_MessageBox(ByVal Message As String, ByVal Title As String, ByVal Icon As gMsgBox.InfoIcon)

        gMsgBox.MessageBox.Show(Message:=Message,
                                Caption:=Title,
                                ShowButtons:=gMsgBox.Buttons.OK,
                                User1Caption:=String.Empty,
                                User2Caption:=String.Empty,
                                Icon:=Icon,
                                DefaultButton:=MessageBoxDefaultButton.Button1,
                                Layout:=gMsgBox.ButtonsLayout.OneButton)

    End Sub

End Class
