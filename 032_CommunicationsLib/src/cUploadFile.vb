''' <summary>
''' Copies a bank file from the device into the file named by mFileName, over Courier, the cCS103
''' object or FTP, depending on which constructor supplied a transport. ExecuteAsync picks one path.
''' The Courier and cCS103 paths queue asynchronous transfers: their response handlers show a
''' message box on failure and call CommandFinished, while their progress handlers turn step counts
''' or percentages into status text. The FTP path runs on the calling thread and finishes inside its
''' Finally block. In every path the buffer source chooses the active bank for ACTIVE and the
''' inactive bank otherwise.
''' </summary>
Public Class cUploadFile
    Inherits cAsyncCommand

#Region "Declarations"
    Private mIEDAddress As String

    Private mFTPInstance As SimpleFTP.cFTP = Nothing
    Private mIEC103Instance As cCS103 = Nothing
    Private mCourierInstance As cCourierInstance = Nothing

    Private mFileType As cCommsCommand.FILE_TYPE
    Private mFileName As String
    ''' <summary>
    ''' Any value other than ACTIVE is treated as the inactive bank in all three paths.
    ''' </summary>
    Private mUploadSrcBuffer As cCommsCommand.eUploadBufferSource = cCommsCommand.eUploadBufferSource.INACTIVE
#End Region
    
#Region "Constructors"
    ''' <summary>
    ''' Each constructor stores exactly one transport, and ExecuteAsync tests them in the order
    ''' Courier, cCS103, FTP.
    ''' </summary>
    Sub New(ByVal CourierInstance As CommunicationsLib.cCourierInstance, m_IEDAddress As String, ByVal FileType As cCommsCommand.FILE_TYPE, ByVal FileName As String, UploadSrcBuffer As cCommsCommand.eUploadBufferSource)
        mCourierInstance = CourierInstance
        mIEDAddress = m_IEDAddress
        mFileType = FileType
        mFileName = FileName
        mUploadSrcBuffer = UploadSrcBuffer
    End Sub

    Sub New(ByVal IEC103Instance As cCS103, m_IEDAddress As String, ByVal FileType As cCommsCommand.FILE_TYPE, ByVal FileName As String, UploadSrcBuffer As cCommsCommand.eUploadBufferSource)
        mIEC103Instance = IEC103Instance
        mIEDAddress = m_IEDAddress
        mFileType = FileType
        mFileName = FileName
        mUploadSrcBuffer = UploadSrcBuffer
    End Sub

    Sub New(ByVal FTPInstance As SimpleFTP.cFTP, m_IEDAddress As String, ByVal FileType As cCommsCommand.FILE_TYPE, ByVal FileName As String, UploadSrcBuffer As cCommsCommand.eUploadBufferSource)
        mFTPInstance = FTPInstance
        mIEDAddress = m_IEDAddress
        mFileType = FileType
        mFileName = FileName
        mUploadSrcBuffer = UploadSrcBuffer
    End Sub

#End Region

    ''' <summary>
    ''' With no transport set, the command fails at once and shows no message.
    ''' </summary>
    Public Overrides Sub ExecuteAsync()
        If Not (mCourierInstance Is Nothing) Then
            Upload_file_Courier()
        ElseIf Not (mIEC103Instance Is Nothing) Then
            Upload_file_IEC103()
        ElseIf Not mFTPInstance Is Nothing Then
            Upload_file_FTP()
        Else
            CommandFinished(False)
        End If
    End Sub

#Region "Courier"
    ''' <summary>
    ''' Completion is reported from Courier_BlockUploadResultHandler, not by this function's return
    ''' value, which ExecuteAsync ignores.
    ''' </summary>
    Private Function Upload_file_Courier() As Boolean
        Dim cellAddress As Integer
        cellAddress = IIf(mUploadSrcBuffer = cCommsCommand.eUploadBufferSource.ACTIVE, 0, 1)       ' 0 = ACTIVE, 1 = INACTIVE
        Dim domain As Integer
        ' Uses the same file type to domain mapping as the compatibility check, so both address
        ' the same domain.
        domain = cCommsCommand.GetCourierDomain(mFileType)

        Dim msg As New c32cs_net_wrapper.c32cs_Block_transfer_upload("BlockUpload", mIEDAddress, mFileName, domain, cellAddress, c32cs_net_wrapper.c32cs_block_transfer.Transfer_mode.Generic)

        ' Both handlers are attached before the request is queued, so no response or progress
        ' event is missed.
        AddHandler msg.Response, AddressOf Courier_BlockUploadResultHandler
        AddHandler msg.Progress, AddressOf Courier_ProgressHandler
        mCourierInstance.Courier.Add_request(msg)
    End Function
    Private Sub Courier_BlockUploadResultHandler(ByVal Owner As Object, ByVal Data As c32cs_net_wrapper.c32cs_data, ByVal Result As Boolean)
        If Result = False Then
            ' Response code 18 gets the aborted text and any other failure gets the generic
            ' failure text. Success shows no message.
            If Data.c32cs_response_code = 18 Then
                Show_MessageBox(My.Resources.ERROR_UPLOAD_FAILED & My.Resources.OperationAborted, My.Resources.ERROR_UPLOAD_TITLE, gMsgBox.InfoIcon.Error)
            Else
                Show_MessageBox(My.Resources.ERROR_UPLOAD_FAILED & My.Resources.ERROR_UPLOAD_FAILURE, My.Resources.ERROR_UPLOAD_TITLE, gMsgBox.InfoIcon.Error)
            End If
        End If
        CommandFinished(Result)
    End Sub


    Private Sub Courier_ProgressHandler(ByVal Sender As Object, ByVal Progress As c32cs_net_wrapper.c32cs_progress_data)
        Dim Pct As Double
        ' For example, 3 of 8 steps gives 100 / 8 * 3 = 37.5. CInt rounds half to even, so the
        ' status shows 38%.
        Pct = (100 / Progress.Total_number_of_steps) * Progress.Current_step


        Dim pctCompleteString As String = CInt(Pct).ToString()

        Dim StatusMessage As String = My.Resources.STATE_UPLOAD_IN_PROGRESS & " (" & pctCompleteString & "%)"

        CommandStatusChanged(StatusMessage)
    End Sub
#End Region

#Region "IEC-103"

    ''' <summary>
    ''' Upload MCL file
    ''' </summary>
    ''' <returns>TRUE on success</returns>
    ''' <remarks>Distribution list and aliases not supported here.</remarks>
    Private Function Upload_file_IEC103() As Boolean
        ' Both bank reads share the same response and progress callbacks, so only the bank choice
        ' differs.
        If (mUploadSrcBuffer = cCommsCommand.eUploadBufferSource.ACTIVE) Then
            mIEC103Instance.UploadActiveBank(mIEDAddress, mFileName, AddressOf Upload_task_IEC103_response, AddressOf IEC103_progress_fct)
        Else
            mIEC103Instance.UploadInactiveBank(mIEDAddress, mFileName, AddressOf Upload_task_IEC103_response, AddressOf IEC103_progress_fct)
        End If
    End Function

    ''' <summary>
    ''' Upload MCL file (Response function)
    ''' </summary>
    ''' <param name="Result">IEC103 result enumeration</param>
    ''' <remarks></remarks>
    Private Sub Upload_task_IEC103_response(ByVal Result As cCS103.eResult)
        ' The result code is turned into text. An unmapped code yields an empty string, so the
        ' message shows only the "upload failed" prefix.
        If Result <> cCS103.eResult.Success Then
            Dim ErrMsg As String
            ErrMsg = IEC103_get_error(Result)
            Show_MessageBox(My.Resources.ERROR_UPLOAD_FAILED & ErrMsg, My.Resources.ERROR_UPLOAD_TITLE, gMsgBox.InfoIcon.Error)
        End If
        Me.CommandFinished(Result = cCS103.eResult.Success)
    End Sub

    ''' <summary>
    ''' IEC103 progress function
    ''' </summary>
    ''' <param name="PctComplete">Process completion in percent</param>
    ''' <remarks></remarks>
    Private Sub IEC103_progress_fct(ByVal PctComplete As Integer)
        ' The percentage comes ready-made from the cCS103 object, unlike the Courier path, which
        ' works it out from step counts.
        Dim StatusMessage As String = (My.Resources.STATE_UPLOAD_IN_PROGRESS & " (" & PctComplete & "%)")
        CommandStatusChanged(StatusMessage)
    End Sub

    ''' <summary>
    ''' Get error from IEC103 result code
    ''' </summary>
    ''' <param name="Code">Result code</param>
    ''' <returns>Result code as string</returns>
    ''' <remarks></remarks>
    Private Function IEC103_get_error(ByVal Code As cCS103.eResult) As String
        ' Covers six result codes. Any other code returns an empty string.
        If Code = cCS103.eResult.Failure_initialisation Then
            IEC103_get_error = My.Resources.ERROR_FAILED_COMMS_INITIALISATION
        ElseIf Code = cCS103.eResult.Failure_Cant_save_mcl Then
            IEC103_get_error = My.Resources.ERROR_UPLOAD_FAILURE
        ElseIf Code = cCS103.eResult.Failure_Device_not_ready Then
            IEC103_get_error = My.Resources.ERROR_DEV_NOT_READY
        ElseIf Code = cCS103.eResult.Failure_general Then
            IEC103_get_error = My.Resources.VALUE_FAILURE
        ElseIf Code = cCS103.eResult.Failure_timeout Then
            IEC103_get_error = My.Resources.ERROR_NO_RESPONSE
        ElseIf Code = cCS103.eResult.Operation_aborted Then
            IEC103_get_error = My.Resources.OperationAborted
        Else
            IEC103_get_error = String.Empty
        End If
    End Function
#End Region

#Region "FTP"

    Private Function Upload_file_FTP() As Boolean
        ' Errors is True only when the bank was fetched without an exception, and it is passed to
        ' CommandFinished as the success value.
        Dim Errors As Boolean = True

        Dim ActiveBankDir As String
        ' Picks the bank name that the directory listing is searched for.
        ActiveBankDir = IIf(mUploadSrcBuffer = cCommsCommand.eUploadBufferSource.ACTIVE, My.Resources.Mx70_ACTIVE_BANK, My.Resources.Mx70_INACTIVE_BANK)
        Try
            ' Changes to the bank directory on the FTP object before listing it, so the names
            ' compared below come from that directory.
            mFTPInstance.ChDir_to_MCL_Banks()
            Dim FtpMCLs() As String = mFTPInstance.DirShort("")
            Errors = False
            For Each File As String In FtpMCLs
                ' The bank is fetched when a listing entry matches its name, ignoring case.
                ' With no match nothing is fetched and the command reports failure.
                If String.Equals(File, ActiveBankDir, StringComparison.OrdinalIgnoreCase) Then
                    mFTPInstance.GetFile(File, mFileName)
                    Errors = True
                    Exit For
                End If
            Next
            ' Reached when the listing has no entry matching the bank name.
            If Not Errors Then
                Show_MessageBox(My.Resources.ERROR_UPLOAD_FAILED & My.Resources.ERROR_UPLOAD_FAILURE, My.Resources.ERROR_UPLOAD_TITLE, gMsgBox.InfoIcon.Error)
            End If

        Catch
            ' Any exception from changing directory, listing or fetching lands here and reports
            ' failure.
            Errors = False
            Show_MessageBox(My.Resources.ERROR_UPLOAD_FAILED & My.Resources.ERROR_UPLOAD_FAILURE, My.Resources.ERROR_UPLOAD_TITLE, gMsgBox.InfoIcon.Error)
        Finally
            ' The one-second pause runs on every outcome, including after an exception, before
            ' completion is signalled.
            Threading.Thread.Sleep(1000)
            Me.CommandFinished(Errors)
        End Try
    End Function

#End Region

#Region "GUI Messages"
    ''' <summary>
    ''' All error reports in this class go through here, with an OK button in horizontal layout.
    ''' </summary>
    Private Sub Show_MessageBox(ByVal Message As String, ByVal Title As String, ByVal Icon As gMsgBox.InfoIcon)
        gMsgBox.MessageBox.Show(Message, Title, gMsgBox.Buttons.OK, Icon, gMsgBox.ButtonsLayout.Horizontal)
    End Sub
#End Region

End Class
