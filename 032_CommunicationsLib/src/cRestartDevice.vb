' Restarts a device over FTP as an asynchronous command, then checks that the device can be
' reached again. ExecuteAsync raises AllowDeviceRestart. If a handler vetoes, BankToggled(True) is
' raised and the command finishes successfully without a restart. Otherwise a background thread
' logs in, uploads an empty temporary file named restart.now, waits up to 60 seconds and
' reconnects. DeviceRestarted reports the reconnection, while BankToggled and CommandFinished
' report the Result value captured when the thread started. The m_IsAborted flag shortens the wait
' and the retries, and it is cleared at each exit.
Imports CommunicationsLib.c32cs_dtd150


Public Class cRestartDevice
    Inherits cAsyncCommand

#Region "Public Events"
    ''' <summary>
    ''' Passed ByRef so a handler can set Allow_restart to False and cancel the restart.
    ''' </summary>
    Public Event AllowDeviceRestart(ByRef Allow_restart As Boolean)
    Public Event DeviceRestarted(ByVal Comms_Established As Boolean)
    Public Event BankToggled(ByVal Result As Boolean)
#End Region

#Region "Private Fields"
    Private mIEDAddress As String
    Private mFTPInstance As SimpleFTP.cFTP = Nothing
#End Region

#Region "Public Methods"
    Public Sub New(ByVal FTPInstance As SimpleFTP.cFTP, ByVal m_IEDAddress As String)
        mFTPInstance = FTPInstance
        mIEDAddress = m_IEDAddress
    End Sub
    Public Overrides Sub ExecuteAsync()
        If mFTPInstance IsNot Nothing Then
            Restart_device_FTP()
        Else
            '-- If we are not able to find a valid communication interface for the device, end the command and return.
            Me.CommandFinished(False)
        End If
    End Sub
#End Region

#Region "Public Functions"
#End Region

#Region "Protected Methods"
#End Region

#Region "Protected Functions"
#End Region

#Region "Private Methods"
#End Region

#Region "Private Functions"
    Private Function Restart_device_FTP() As Boolean
        Dim RestartThread As Threading.Thread = Nothing
        Dim Allow_restart As Boolean = True
        ' Starts as True, so with no handlers attached the restart always proceeds.
        RaiseEvent AllowDeviceRestart(Allow_restart)
        If Allow_restart Then
            RestartThread = New Threading.Thread(AddressOf Restart_task_FTP)
            ' Me.Result is handed to the thread and becomes the command's final outcome,
            ' independent of whether the reconnection worked.
            If RestartThread IsNot Nothing Then RestartThread.Start(Me.Result)
        Else
            RaiseEvent BankToggled(True)
            Me.CommandFinished(True)
        End If
    End Function

    Private Sub Restart_task_FTP(ByVal Result As Object)
        Dim Restarted As Boolean = False
        Dim m_Username As String = mFTPInstance.Username
        Dim m_Password As String = mFTPInstance.Password

        Dim temp_file As String = Nothing
        Try
            ' Logs in as user "C" with the stored password before moving to the upload directory.
            mFTPInstance.User("C", m_Password)
            mFTPInstance.ChDir("..\UPLOAD") 'go to special directory
            temp_file = System.IO.Path.GetTempFileName
            mFTPInstance.PutFile(temp_file, "restart.now", False)
        Catch
            ' On any failure the temp file is removed and the abort flag cleared, so a later run
            ' does not start aborted. The command then finishes False.
            If temp_file IsNot Nothing Then System.IO.File.Delete(temp_file)
            m_IsAborted = False
            RaiseEvent BankToggled(CBool(Result))
            Me.CommandFinished(False)
            Return
        End Try
        System.IO.File.Delete(temp_file)
        ' Sixty one-second sleeps, checking the abort flag after each one.
        For count As Integer = 1 To 60 '-- The wait for device to restart
            Threading.Thread.Sleep(1000)
            If m_IsAborted Then Exit For
        Next
        If Not m_IsAborted Then
            ' Allows up to 30 failures before giving up, reusing the credentials read before the
            ' restart.
            Restarted = Restart_Client_connection(30, m_Username, m_Password) '-- Reconnect to device if possible as Client.
        End If
        m_IsAborted = False
        RaiseEvent DeviceRestarted(Restarted)
        RaiseEvent BankToggled(CBool(Result))
        Me.CommandFinished(CBool(Result))
    End Sub

    ''' <summary>
    ''' Success means three logins, each on a new cFTP. The first two are logged out after 1.5
    ''' seconds, and the third stays open as mFTPInstance. A failure waits 5 seconds, and the loop
    ''' stops on abort or once failures exceed Retry_count. For example, 30 allows 31 failures, at
    ''' least 155 seconds. Failures do not reset the login count.
    ''' </summary>
    Private Function Restart_Client_connection(ByVal Retry_count As Integer, Optional ByVal Username As String = "", Optional ByVal Password As String = "") As Boolean
        Dim Logged_in As Integer = 0
        Dim FailureCount As Integer = 0
        Dim m_Hostname As String = mFTPInstance.Hostname
        ' Empty or missing arguments fall back to the credentials on the current FTP instance.
        Dim m_username As String = IIf(String.IsNullOrEmpty(Username), mFTPInstance.Username, Username)
        Dim m_password As String = IIf(String.IsNullOrEmpty(Password), mFTPInstance.Password, Password)

        While Logged_in < 3
            Try
                mFTPInstance = New SimpleFTP.cFTP(m_Hostname)
                mFTPInstance.Login(m_username, m_password)
                mFTPInstance.TransferMode = SimpleFTP.cFTP.Transfer_mode.BINARY
                Logged_in += 1
                If Logged_in < 3 Then
                    Threading.Thread.Sleep(1500)
                    mFTPInstance.Logout()
                End If
            Catch
                mFTPInstance.Dispose()
                Threading.Thread.Sleep(5000)
                If m_IsAborted Then Exit While
                FailureCount += 1
                If FailureCount > Retry_count Then
                    Exit While
                End If
            End Try
        End While
        Return Logged_in >= 3
    End Function
#End Region

End Class
