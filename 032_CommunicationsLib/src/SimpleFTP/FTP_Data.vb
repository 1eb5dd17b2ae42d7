' Implements a small FTP client over a raw TCP control connection, with each data transfer run on
' a fresh passive-mode socket. The constructor connects and checks the greeting. After that, every
' command goes through Send_command, which writes one CRLF-terminated line and reads the reply
' with Read_reply. Validate_response then turns the reply into a cResponse, which is stored as the
' last response, or throws an IOException. Transfer methods send PASV, connect to the returned
' endpoint, send the transfer command, move the data, close the data stream, and only then read
' the closing 226 or 250 reply. Most public commands check the initialised flag and socket state
' before sending, and the Boolean Login adds a default-then-dialog credential flow on top of
' Login(Username, Password).
Imports System.IO
Imports System.Net
Imports System.Net.sockets
Imports System.text
Imports System.Windows.Forms

Namespace SimpleFTP

    ''' <summary>
    ''' Immutable pair of a three-character reply code and the reply text after the separator, as
    ''' split by Validate_response.
    ''' </summary>
    Public Class cResponse
        Private m_ReplyCode As String = String.Empty
        Private m_ReplyText As String = String.Empty

        Public Sub New(ByVal ReplyCode As String, ByVal ReplyText As String)
            Me.m_ReplyCode = ReplyCode
            Me.m_ReplyText = ReplyText
        End Sub

        Public ReadOnly Property ReplyCode() As String
            Get
                Return Me.m_ReplyCode
            End Get
        End Property

        Public ReadOnly Property ReplyText() As String
            Get
                Return Me.m_ReplyText
            End Get
        End Property
    End Class

    Public Class cFTP
        Private Const FTP_PORT As Integer = 21

        Private m_Host_EP As IPEndPoint
        Private m_Socket As Socket
        ''' <summary>
        ''' Replaced by each transfer with a fresh passive socket; the NetworkStream built over it
        ''' owns it, so closing the data reader or writer also closes this socket.
        ''' </summary>
        Private m_DataSocket As Socket
        Private m_SocketStream As NetworkStream
        Private m_SocketReader As StreamReader
        Private m_SocketWriter As StreamWriter
        ''' <summary>
        ''' Set by every successful Send_cmd_and_validate_response; Dir, DirShort, Pwd and
        ''' Create_passive_data_socket read its code or text right after their own command.
        ''' </summary>
        Private m_Last_Response As cResponse
        ''' <summary>
        ''' Set only once the greeting has been read and accepted as 220; a connect that times out
        ''' leaves it False, so later commands throw as not connected.
        ''' </summary>
        Private m_Initialised As Boolean = False
        Public Enum Transfer_mode
            ASCII
            BINARY
        End Enum
        ''' <summary>
        ''' Holds the TYPE last requested through TransferMode; GetFile and PutFile choose byte
        ''' copying or text copying from it, and the ASCII default is never sent to the server by
        ''' itself.
        ''' </summary>
        Private m_TransferMode As Transfer_mode = Transfer_mode.ASCII
        ''' <summary>
        ''' Stays empty until Login succeeds; User compares against these to decide whether to log
        ''' in again.
        ''' </summary>
        Private m_Username As String = String.Empty
        Private m_Password As String = String.Empty
        Private m_Host As String = String.Empty

#Region " INIT "

        Public Sub New(ByVal Hostname As String)
            Me.m_Host = Hostname

            ' Only the first address returned by DNS is tried, on a socket of its address family.
            Dim IPEntry As IPHostEntry = Dns.GetHostEntry(Hostname)
            Dim IP As IPAddress = IPEntry.AddressList(0)
            Me.m_Host_EP = New IPEndPoint(IP, FTP_PORT)
            Me.m_Socket = New Socket(IP.AddressFamily, SocketType.Stream, ProtocolType.Tcp)

            ' Waits at most 1000 ms for the connect to complete; on timeout the streams stay unset
            ' and the object is left uninitialised instead of throwing.
            If Me.m_Socket.BeginConnect(Me.m_Host_EP, Nothing, Nothing).AsyncWaitHandle.WaitOne(1000, True) Then
                ' The stream owns the socket, so closing the reader or writer below also closes
                ' the control socket.
                Me.m_SocketStream = New NetworkStream(Me.m_Socket, True)
                Me.m_SocketReader = New StreamReader(Me.m_SocketStream)
                Me.m_SocketWriter = New StreamWriter(Me.m_SocketStream)
                ' The greeting must be read before any command is sent; a greeting other than 220
                ' throws out of the constructor and the flag is never set.
                Me.Validate_connection()
                Me.m_Initialised = True
            End If

        End Sub

        ''' <summary>
        ''' Closes the control connection and clears the flag, which makes later calls throw as
        ''' not connected.
        ''' </summary>
        Public Sub Dispose()
            Me.m_Initialised = False
            If Me.m_SocketWriter IsNot Nothing Then Me.m_SocketWriter.Close()
            If Me.m_SocketReader IsNot Nothing Then Me.m_SocketReader.Close()
            Me.m_Socket.Close()
        End Sub
#End Region


#Region " PUBLIC METHODS "

        ''' <summary>
        ''' Sends USER and requires 331, then PASS and requires 230; the credentials are stored only
        ''' after both replies are accepted, so a rejected login keeps the previous pair.
        ''' </summary>
        Public Sub Login(ByVal Username As String, ByVal Password As String)
            If Not Me.m_Initialised Or Not Me.Connected Then
                Me.Throw_not_connected()
            End If

            Dim User As String = "USER " & Username
            Dim Pass As String = "PASS " & Password

            Me.Send_cmd_and_validate_response(User, "331")
            Me.Send_cmd_and_validate_response(Pass, "230")
            Me.m_Username = Username
            Me.m_Password = Password
        End Sub

        Public Sub Logout()
            If Not Me.m_Initialised Or Not Me.Connected Then
                Me.Throw_not_connected()
            End If

            ' Accepts 221 or 226 as the reply to QUIT; closing the reader and writer then closes
            ' the shared stream and with it the control socket.
            Me.Send_cmd_and_validate_response("QUIT", New String() {"221", "226"})
            Me.m_SocketReader.Close()
            Me.m_SocketWriter.Close()
        End Sub

        ''' <summary>
        ''' Logs in only when the given pair differs from the one stored by the last successful
        ''' Login, so repeated calls with the same credentials send nothing.
        ''' </summary>
        Public Sub User(ByVal Username As String, ByVal Password As String)
            If Not Me.m_Username.Equals(Username) OrElse Not Me.m_Password.Equals(Password) Then
                Me.Login(Username, Password)
            End If
        End Sub

        ''' <summary>
        ''' The passive data connection is opened before LIST because the listing arrives on it; if
        ''' the LIST reply is rejected, the data socket is closed before the exception is rethrown.
        ''' </summary>
        Public Function Dir(Optional ByVal Directory As String = "") As String()
            If Not Me.m_Initialised Or Not Me.Connected Then
                Me.Throw_not_connected()
            End If

            Dim dir_valid_resp_opening As String() = {"125", "150", "550"}
            Dim dir_valid_resp_closing As String() = {"226", "250"}

            Me.m_DataSocket = Me.Create_passive_data_socket()
            Try
                Me.Send_cmd_and_validate_response("LIST", dir_valid_resp_opening)
            Catch
                Me.m_DataSocket.Close()
                Throw
            End Try
            ' A 550 reply means no listing follows, so the data socket is closed and Nothing is
            ' returned rather than an empty array.
            If Not Me.m_Last_Response.ReplyCode.Equals("550") Then
                Dim DataStream As New NetworkStream(Me.m_DataSocket, True)
                Dim DataReader As New StreamReader(DataStream)
                Dim finished As Boolean = False
                Dim dirinfo As New ArrayList

                ' Reads until the end of the data stream or the first empty line, whichever comes
                ' first; each non-empty line is kept as one raw LIST entry.
                While Not finished
                    Dim line As String = DataReader.ReadLine()
                    If String.IsNullOrEmpty(line) Then
                        finished = True
                    Else
                        dirinfo.Add(line)
                    End If
                End While

                ' Closing the reader closes the data stream and its socket; the closing 226 or 250
                ' reply is read only after that.
                DataReader.Close()
                Me.m_Last_Response = Me.Validate_response(Me.Read_reply(), dir_valid_resp_closing)
                Return DirectCast(dirinfo.ToArray(GetType(String)), String())
            End If
            Me.m_DataSocket.Close()
            Return Nothing
        End Function

        ''' <summary>
        ''' Same flow as Dir but with NLST, so each returned line is a bare name; on 550 it also
        ''' returns Nothing.
        ''' </summary>
        Public Function DirShort(Optional ByVal Directory As String = "") As String()
            If Not Me.m_Initialised Or Not Me.Connected Then
                Me.Throw_not_connected()
            End If

            Me.m_DataSocket = Me.Create_passive_data_socket()

            Try
                Me.Send_cmd_and_validate_response("NLST", New String() {"125", "150", "550"})
            Catch
                Me.m_DataSocket.Close()
                Throw
            End Try
            If Not Me.m_Last_Response.ReplyCode.Equals("550") Then
                Dim dataStream As New NetworkStream(Me.m_DataSocket, True)
                Dim dataReader As New StreamReader(dataStream)
                Dim finished As Boolean = False
                Dim dirList As New ArrayList

                While Not finished
                    Dim line As String = dataReader.ReadLine()
                    If String.IsNullOrEmpty(line) Then
                        finished = True
                    Else
                        dirList.Add(line)
                    End If
                End While
                dataReader.Close()

                Me.m_Last_Response = Me.Validate_response(Me.Read_reply(), New String() {"226", "250"})

                Return DirectCast(dirList.ToArray(GetType(String)), String())
            End If
            Me.m_DataSocket.Close()
            Return Nothing
        End Function

        ''' <summary>
        ''' Directory is concatenated as an Object, so any value is turned into text before CWD is
        ''' sent; only 250 counts as success.
        ''' </summary>
        Public Sub ChDir(ByVal Directory As Object)
            If Not Me.m_Initialised Or Not Me.Connected Then
                Me.Throw_not_connected()
            End If

            Dim argument As String = "CWD " & Directory
            Me.Send_cmd_and_validate_response(argument, "250")
        End Sub

        ''' <summary>
        ''' Sends RETR over a new passive connection; 125 or 150 must come back before any data is
        ''' read, otherwise the data socket is closed and the exception rethrown.
        ''' </summary>
        Public Sub GetFile(ByVal Remote_filename As String, ByVal Local_filename As String)
            If Not Me.m_Initialised Or Not Me.Connected Then
                Me.Throw_not_connected()
            End If

            Dim filexfer_err As IOException = Nothing
            Dim DataStream As NetworkStream
            Me.m_DataSocket = Me.Create_passive_data_socket()
            Dim opening_param As String = "RETR " & Remote_filename

            Try
                Me.Send_cmd_and_validate_response(opening_param, New String() {"125", "150"})
            Catch
                Me.m_DataSocket.Close()
                Throw
            End Try

            'Create local file to recieve data and setup readers/writers.
            Dim L_file As New FileInfo(Local_filename)
            ' The data stream owns the data socket, so closing the reader in either branch also
            ' ends the data connection.
            DataStream = New NetworkStream(Me.m_DataSocket, True)
            If Me.m_TransferMode = Transfer_mode.BINARY Then
                'Setup readers and write for binary transfer
                Dim FTP_DataReader As New BinaryReader(DataStream)
                Dim File_Writer As New BinaryWriter(New FileStream(L_file.FullName, FileMode.Create))

                'Setup and initialise data transfer variables
                Dim bytes(4096) As Byte
                ' The buffer declared with upper bound 4096 holds 4097 bytes; Read returns 0 once
                ' the server closes the data connection, which ends the loop.
                Dim bytes_read As Integer = 1

                Try
                    While bytes_read > 0
                        bytes_read = FTP_DataReader.Read(bytes, 0, bytes.Length)
                        If bytes_read > 0 Then File_Writer.Write(bytes, 0, bytes_read)
                    End While
                Catch ex As IOException
                    ' Only IOException is caught here: the partial local file is deleted in
                    ' Finally and the exception rethrown, so the closing reply is not read on that
                    ' path.
                    filexfer_err = ex
                Finally
                    'Clean up objects
                    File_Writer.Close()
                    FTP_DataReader.Close()

                    'Check for Exception. If an Exception is thrown, the target file should be deleted.
                    If Not filexfer_err Is Nothing AndAlso L_file.Exists Then L_file.Delete()
                End Try

                'Check for exception and throw it.
                If Not filexfer_err Is Nothing Then Throw filexfer_err
            Else
                'Setup readers and writers for ASCII transfer
                Dim FTP_DataReader As New StreamReader(DataStream)
                ' Characters are decoded and re-encoded one at a time with the reader's and
                ' writer's default encodings, and line endings are written exactly as received.
                Dim File_Writer As New StreamWriter(L_file.FullName)

                'Setup and initialise data transfer variables
                Dim bytes As String = String.Empty

                Try
                    While Not FTP_DataReader.EndOfStream
                        bytes = ChrW(FTP_DataReader.Read())
                        If Not String.IsNullOrEmpty(bytes) Then
                            File_Writer.Write(bytes)
                        End If
                    End While
                Catch ex As IOException
                    filexfer_err = ex
                Finally
                    'Clean up objects
                    File_Writer.Close()
                    FTP_DataReader.Close()

                    'Check for Exception. If an Exception is thrown, the target file should be deleted. 
                    If Not filexfer_err Is Nothing AndAlso L_file.Exists Then L_file.Delete()
                End Try

                'Check for exception and throw it.
                If Not filexfer_err Is Nothing Then Throw filexfer_err
            End If


            ' Read only after the data connection is closed; 226 or 250 confirms the transfer.
            Me.Validate_response(Me.Read_reply(), New String() {"226", "250"})
        End Sub

        Public Sub PutFile(ByVal Local_filename As String, ByVal Remote_filename As String, _
                ByVal Optional Append As Boolean = False)

            If Not Me.m_Initialised Or Not Me.Connected Then
                Me.Throw_not_connected()
            End If

            ' The local file is opened before any server command, so a missing file throws before
            ' PASV is sent.
            Dim L_file As New FileStream(Local_filename, FileMode.Open, FileAccess.Read)
            Dim DataStream As NetworkStream
            Try
                Me.m_DataSocket = Me.Create_passive_data_socket()
                ' Append selects APPE, which adds to an existing remote file, instead of STOR.
                Dim opening_param As String = String.Concat(IIf(Append = False, "STOR ", "APPE "), Remote_filename)

                Me.Send_cmd_and_validate_response(opening_param, New String() {"125", "150"})

                DataStream = New NetworkStream(Me.m_DataSocket, True)
                If Me.m_TransferMode = Transfer_mode.BINARY Then
                    'Setup readers and write for binary transfer
                    Dim File_Reader As New BufferedStream(L_file)
                    Dim FTP_DataWriter As New BinaryWriter(DataStream)

                    'Setup and initialise data transfer variables
                    Dim bytes(512) As Byte
                    ' The buffer declared with upper bound 512 holds 513 bytes; the copy ends when
                    ' the local read returns 0.
                    Dim bytes_read As Integer = 1

                    While bytes_read > 0
                        bytes_read = File_Reader.Read(bytes, 0, bytes.Length)
                        If bytes_read > 0 Then
                            FTP_DataWriter.Write(bytes, 0, bytes_read)
                        End If
                    End While

                    ' Flush, then close: closing the writer closes the data socket, which tells
                    ' the server the upload is complete before its closing reply is read.
                    FTP_DataWriter.Flush()

                    'Clean up objects
                    FTP_DataWriter.Close()
                    File_Reader.Close()
                Else
                    'Setup readers and write for ASCII transfer
                    Dim File_Reader As New StreamReader(L_file)
                    Dim FTP_DataWriter As New StreamWriter(DataStream)

                    'Setup and initialise data transfer variables
                    Dim line As String

                    ' Every line is sent with CRLF regardless of the local line ending, blank lines
                    ' included.
                    While Not File_Reader.EndOfStream
                        line = File_Reader.ReadLine()

                        If line IsNot Nothing Then
                            FTP_DataWriter.Write(line)
                            FTP_DataWriter.Write(ChrW(13) + ChrW(10)) ' equivalent to \r\n.
                        End If
                    End While

                    FTP_DataWriter.Flush()

                    'Clean up objects
                    FTP_DataWriter.Close()
                    File_Reader.Close()
                End If
            Catch
                ' Any failure, including a rejected STOR or APPE, closes the local file and the
                ' data socket before rethrowing.
                L_file.Close()
                If Me.m_DataSocket IsNot Nothing Then Me.m_DataSocket.Close()
                Throw
            End Try

            ' Read only after the data socket was closed; 226 or 250 confirms the upload.
            Me.Validate_response(Me.Read_reply(), New String() {"226", "250"})
        End Sub

        ''' <summary>
        ''' RNFR must get 350 before RNTO is sent; a failed RNFR throws, and RNTO is then never
        ''' sent.
        ''' </summary>
        Public Sub Rename(ByVal From As String, ByVal [To] As String)
            If Not Me.m_Initialised Or Not Me.Connected Then
                Me.Throw_not_connected()
            End If

            Dim rnfr As String = "RNFR " & From
            Dim rnto As String = "RNTO " & [To]

            Me.Send_cmd_and_validate_response(rnfr, "350")
            Me.Send_cmd_and_validate_response(rnto, "250")
        End Sub

        Public Sub Delete(ByVal Remote_filename As String)
            If Not Me.m_Initialised Or Not Me.Connected Then
                Me.Throw_not_connected()
            End If

            Dim rnfr As String = "DELE " & Remote_filename

            Me.Send_cmd_and_validate_response(rnfr, "250")
        End Sub

        ''' <summary>
        ''' Returns the text between the first and last double quote of the 257 reply, e.g. reply
        ''' text "/a/b" is current gives /a/b; without such a pair the whole reply text is returned,
        ''' and no connection check is made first.
        ''' </summary>
        Public Function Pwd() As String
            Me.Send_cmd_and_validate_response("PWD", "257")
            Dim FirstQuotePos As Integer = Me.m_Last_Response.ReplyText.IndexOf(""""c)
            Dim LastQuotePos As Integer = Me.m_Last_Response.ReplyText.LastIndexOf(""""c)
            If FirstQuotePos >= 0 AndAlso LastQuotePos > FirstQuotePos Then
                Return Me.m_Last_Response.ReplyText.Substring(FirstQuotePos + 1, LastQuotePos - (FirstQuotePos + 1))
            Else : Return Me.m_Last_Response.ReplyText
            End If
        End Function

        Public Property TransferMode() As Transfer_mode
            Get
                Return Me.m_TransferMode
            End Get
            Set(ByVal value As Transfer_mode)
                If Not Me.m_Initialised Or Not Me.Connected Then
                    Me.Throw_not_connected()
                End If

                Me.m_TransferMode = value
                Select Case Me.m_TransferMode
                    Case Transfer_mode.ASCII
                        Me.Send_cmd_and_validate_response("TYPE A", "200")
                    Case Else
                        Me.Send_cmd_and_validate_response("TYPE I", "200")
                End Select
            End Set
        End Property

        ''' <summary>
        ''' Tries the built-in credentials first and falls back to the password dialog; when the
        ''' socket is not connected, it shows an error box and returns False without sending
        ''' anything.
        ''' </summary>
        Public Function Login() As Boolean
            If Me.Connected Then
                If Me.DefaultLoginFTP Then
                    Return True
                ElseIf Me.CustomLoginFTP Then
                    Return True
                Else : Return False
                End If
            Else
                Show_MessageBox(String.Format("{0}.", My.Resources.ERROR_NO_DEVICE_CONNECTION), My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error_Icon)
                Return False
            End If
        End Function

        ''' <summary>
        ''' Any exception from the login attempt, including a rejected password, is swallowed and
        ''' reported as False so that the dialog can be offered next.
        ''' </summary>
        Private Function DefaultLoginFTP() As Boolean
            Try
                Login(My.Resources.Mx70_USERNAME, "AAAA")
                Return True
            Catch ex As Exception

            End Try
            Return False
        End Function

        Private Function CustomLoginFTP() As Boolean

            Dim FTPLogin As New FTPPasswordDialog("AAAA")

            ' Loops until a password is accepted or the dialog closes with anything other than OK;
            ' each rejection shows an error in the dialog and reopens it.
            While True
                If FTPLogin.ShowDialog() = DialogResult.OK Then
                    Try
                        Login(My.Resources.Mx70_USERNAME, FTPLogin.Password)
                        Return True
                    Catch ex As Exception
                        FTPLogin.Set_error(My.Resources.ERROR_NOTIFY_PASSWORD_REJECTED, True)
                        Continue While
                    End Try
                Else : Return False
                End If
            End While

        End Function

        Public ReadOnly Property LastResponse() As cResponse
            Get
                Return Me.m_Last_Response
            End Get
        End Property

        ''' <summary>
        ''' Reflects the socket state as of its last send or receive, as Socket.Connected does, so a
        ''' dropped link is noticed only after an operation on it.
        ''' </summary>
        Public ReadOnly Property Connected() As Boolean
            Get
                Return Me.m_Socket.Connected
            End Get
        End Property

        Public ReadOnly Property Hostname() As String
            Get
                Return Me.m_Host
            End Get
        End Property

        Public ReadOnly Property Username() As String
            Get
                Return Me.m_Username
            End Get
        End Property

        Public ReadOnly Property Password() As String
            Get
                Return Me.m_Password
            End Get
        End Property
#End Region

#Region "MessageBox/Inputbox"

        Private Sub Show_MessageBox(ByVal Message As String, ByVal Title As String, ByVal Icon As gMsgBox.InfoIcon)
            gMsgBox.MessageBox.Show(Message, Title, gMsgBox.Buttons.OK, Icon, gMsgBox.ButtonsLayout.Horizontal)
        End Sub


#End Region

#Region "Validate Response"

        'Sends and validates that the command sent to the server returns the expected response to indicate
        'success. Raises Good_command if success else Bad_command action.
        Private Sub Send_cmd_and_validate_response(ByVal Command As String, ByVal ReplyCode As String)
            ' Overload for commands with one acceptable code; the stored last response changes
            ' only when the reply matches, because a mismatch throws first.
            Dim Response As String = Me.Send_command(Command)
            Me.m_Last_Response = Me.Validate_response(Response, ReplyCode)
        End Sub

        Private Sub Send_cmd_and_validate_response(ByVal Command As String, ByVal ReplyCodes() As String)
            Dim Response As String = Me.Send_command(Command)
            Me.m_Last_Response = Me.Validate_response(Response, ReplyCodes)
        End Sub

        ''' <summary>
        ''' Reads one reply from the control connection; an empty or missing first line throws, and
        ''' the first line needs at least four characters for the code and marker checks.
        ''' </summary>
        Private Function Read_reply() As String
            Dim FtpReply_line1 As String = Me.m_SocketReader.ReadLine

            If String.IsNullOrEmpty(FtpReply_line1) Then Me.Throw_unexpected_null_reply()

            Dim FtpReply As New StringBuilder(FtpReply_line1)

            Dim rComplete As String = FtpReply.ToString.Substring(0, 3)
            If String.Equals(FtpReply(3), "-") Then
                Dim fin As Boolean = False

                While Not fin
                    Dim [line] As String = Me.m_SocketReader.ReadLine

                    If String.IsNullOrEmpty([line]) Then Me.Throw_unexpected_null_reply()

                    ' The block ends at a line with the same code and a space as its fourth
                    ' character. Its text after the code is appended with no separator; every
                    ' other line is appended after a space.
                    If [line].Length > 3 AndAlso [line].Substring(0, 3).Equals(rComplete) AndAlso [line](3) = " "c Then
                        FtpReply.Append([line].Substring(3))
                        fin = True
                    Else
                        FtpReply.Append(" ")
                        FtpReply.Append([line])
                    End If
                End While
            End If
            Return FtpReply.ToString()
        End Function

        'Validates the connection by checking the first response from the host is 220.
        Private Sub Validate_connection()
            Dim conn_response As String = Me.Read_reply()

            Me.Validate_response(conn_response, "220")
        End Sub

        'Validates a response meets a single response value.
        Private Function Validate_response(ByVal Resp As String, ByVal Expected_ReplyCode As String) As cResponse
            ' Splits at fixed positions: a three-character code, one separator, then the text; for
            ' "331 Password required" the code is 331 and the text is "Password required", and
            ' replies shorter than four characters throw here.
            Dim ReplyCode As String = Resp.Substring(0, 3)
            Dim ReplyText As String = Resp.Substring(4)

            If ReplyCode.Equals(Expected_ReplyCode) Then
                Return New cResponse(ReplyCode, ReplyText)
            Else
                Me.Throw_Bad_response(ReplyText)
                Return Nothing
            End If
        End Function

        'Validates a response meets one of several response values.
        Private Function Validate_response(ByVal Resp As String, ByVal Expected_ReplyCodes() As String) As cResponse
            Dim ReplyCode As String = Resp.Substring(0, 3)
            Dim ReplyText As String = Resp.Substring(4)

            ' Codes are compared in order and the first match wins; if none matches, the reply
            ' text goes into the thrown exception.
            For Each code As String In Expected_ReplyCodes
                If ReplyCode.Equals(code) Then Return New cResponse(ReplyCode, ReplyText)
            Next

            Me.Throw_Bad_response(ReplyText)
            Return Nothing
        End Function
#End Region

#Region "Data Transfers"
        Private Function Send_command(ByVal Cmd As String) As String
            ' Flushed at once because the reply is read straight after; without the flush, the
            ' command could sit in the writer's buffer while Read_reply waits.
            Me.m_SocketWriter.Write(Cmd & vbCrLf)
            Me.m_SocketWriter.Flush()
            Return Me.Read_reply()
        End Function

        Private Function Create_passive_data_socket() As Socket
            ' Parses the six comma-separated numbers of the 227 reply: the first four form the
            ' IPv4 host and the last two the port as high*256+low, so a reply ending ",19,137)"
            ' gives port 19*256+137 = 5001.
            Me.Send_cmd_and_validate_response("PASV", "227")
            Dim pasv_return As String = Me.m_Last_Response.ReplyText
            Dim pasv_conn As String()
            Dim StartBracket As Integer = pasv_return.IndexOf("(")
            Dim EndBracket As Integer = pasv_return.IndexOf(")")

            ' Only when neither bracket is present are the numbers taken from after the last MODE,
            ' skipping it and the one character that follows, up to the end of the text.
            If StartBracket < 0 AndAlso EndBracket < 0 Then
                StartBracket = pasv_return.ToUpperInvariant.LastIndexOf("MODE") + 4
                EndBracket = pasv_return.Length
            End If

            pasv_conn = pasv_return.Substring(StartBracket + 1, EndBracket - (StartBracket + 1)).Split(","c)

            Dim host As String = pasv_conn(0) & "." & _
                    pasv_conn(1) & "." & _
                    pasv_conn(2) & "." & _
                    pasv_conn(3)
            Dim DataSocketPort As Integer = Convert.ToInt32(pasv_conn(4)) * 256 + Convert.ToInt32(pasv_conn(5))

            Dim DataSocketEndPoint As New IPEndPoint(IPAddress.Parse(host), DataSocketPort)
            ' Always an IPv4 socket, matching the dotted four-part host built above; the connect
            ' blocks the caller until it succeeds or throws.
            Dim dataSocket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

            dataSocket.Connect(DataSocketEndPoint)
            Return dataSocket
        End Function
#End Region

#Region "Placeholder Methods"
        Public Sub ChDir_to_MCL_Banks()
            ' Only the server path is upper-cased before the check; if it does not already end
            ' with the bank directory resource, the client moves to a sibling directory of that
            ' name.
            If Not Me.Pwd().ToUpperInvariant.EndsWith(My.Resources.Mx70_BANK_DIR) Then
                Me.ChDir("../" & My.Resources.Mx70_BANK_DIR)
            End If
        End Sub

        Public Function Find_ICD_File() As String
            Me.ChDir_to_MCL_Banks()
            ' A 550 from NLST yields Nothing, which is treated as an empty list; the first name
            ' whose extension is .ICD in any letter case is returned, otherwise an empty string.
            For Each File As String In If(Me.DirShort(), New String() {})
                If Path.GetExtension(File).ToUpper.Equals(".ICD") Then Return File
            Next

            Return String.Empty
        End Function

#End Region

#Region "Error status"
        Private Sub Throw_unexpected_null_reply()
            Throw New IOException("Unexpected null reply received.")
        End Sub

        ''' <summary>
        ''' The server's reply text travels as the inner exception's message, while the outer
        ''' message stays fixed.
        ''' </summary>
        Private Sub Throw_Bad_response(ByVal Response As String)
            Dim inner As New Exception(Response)
            Throw New IOException("Unexpected response received", inner)
        End Sub

        Private Sub Throw_not_connected()
            Throw New IOException("Not connected to host.")
        End Sub

        Private Sub Throw_No_host_response()
            Throw New IOException("Failed to connect to host. No response received.")
        End Sub
#End Region

    End Class

End Namespace
