Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' A device's FTP service on this machine (127.0.0.1, port 21, the port cFTP dials), serving a
''' temp folder: the commands cFTP sends, with passive data connections.
''' </summary>
Public Class FtpDevice
    Implements IDisposable

    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public Password As String
    Private ReadOnly m_Listener As New TcpListener(IPAddress.Loopback, 21)

    Public Sub New(password As String)
        Me.Password = password
        Directory.CreateDirectory(Path.Combine(Root, "BANKS"))
        m_Listener.Start()
        Dim accept As New Thread(
            Sub()
                Try
                    While True
                        Dim client As TcpClient = m_Listener.AcceptTcpClient()
                        Dim session As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                        session.Start()
                    End While
                Catch ex As SocketException
                End Try
            End Sub) With {.IsBackground = True}
        accept.Start()
    End Sub

    Public Function Bank(name As String) As String
        Return Path.Combine(Root, "BANKS", name)
    End Function

    Private Sub Serve(client As TcpClient)
        Dim cwd As String = "/"
        Dim renameFrom As String = Nothing
        Dim data As TcpListener = Nothing
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream)
            Dim writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
            writer.WriteLine("220 Device ready")
            Try
                While True
                    Dim line As String = reader.ReadLine()
                    If line Is Nothing Then Exit While
                    Dim verb As String = line.Split(" "c)(0).ToUpperInvariant()
                    Dim arg As String = If(line.Length > verb.Length, line.Substring(verb.Length + 1), "")
                    Select Case verb
                        Case "USER" : writer.WriteLine("331 Password required")
                        Case "PASS" : writer.WriteLine(If(arg = Password, "230 Logged in", "530 Login incorrect"))
                        Case "TYPE" : writer.WriteLine("200 Type set")
                        Case "PWD" : writer.WriteLine("257 """ & cwd & """ is current")
                        Case "CWD"
                            Dim target As String = Resolve(cwd, arg)
                            If Directory.Exists(Local(target)) Then
                                cwd = target
                                writer.WriteLine("250 OK")
                            Else
                                writer.WriteLine("550 No such directory")
                            End If
                        Case "PASV"
                            data = New TcpListener(IPAddress.Loopback, 0)
                            data.Start()
                            Dim port As Integer = CType(data.LocalEndpoint, IPEndPoint).Port
                            writer.WriteLine(String.Format("227 Entering Passive Mode (127,0,0,1,{0},{1})", port \ 256, port Mod 256))
                        Case "NLST", "LIST"
                            If Not Directory.Exists(Local(cwd)) Then
                                data.Stop()
                                writer.WriteLine("550 No such directory")
                                Continue While
                            End If
                            writer.WriteLine("150 Listing")
                            Using channel As TcpClient = data.AcceptTcpClient(), out As New StreamWriter(channel.GetStream())
                                For Each f As String In Directory.GetFileSystemEntries(Local(cwd))
                                    out.Write(Path.GetFileName(f) & vbCrLf)
                                Next
                            End Using
                            data.Stop()
                            writer.WriteLine("226 Done")
                        Case "RETR"
                            Dim file As String = Local(Resolve(cwd, arg))
                            If Not IO.File.Exists(file) Then
                                writer.WriteLine("550 No such file")
                            Else
                                writer.WriteLine("150 Sending")
                                Using channel As TcpClient = data.AcceptTcpClient()
                                    Dim bytes As Byte() = IO.File.ReadAllBytes(file)
                                    channel.GetStream().Write(bytes, 0, bytes.Length)
                                End Using
                                data.Stop()
                                writer.WriteLine("226 Done")
                            End If
                        Case "STOR"
                            writer.WriteLine("150 Receiving")
                            Using channel As TcpClient = data.AcceptTcpClient(), file As FileStream = IO.File.Create(Local(Resolve(cwd, arg)))
                                channel.GetStream().CopyTo(file)
                            End Using
                            data.Stop()
                            writer.WriteLine("226 Done")
                        Case "RNFR"
                            renameFrom = Local(Resolve(cwd, arg))
                            writer.WriteLine(If(IO.File.Exists(renameFrom), "350 Ready", "550 No such file"))
                        Case "RNTO"
                            IO.File.Move(renameFrom, Local(Resolve(cwd, arg)))
                            writer.WriteLine("250 Renamed")
                        Case "DELE"
                            IO.File.Delete(Local(Resolve(cwd, arg)))
                            writer.WriteLine("250 Deleted")
                        Case "QUIT"
                            writer.WriteLine("221 Bye")
                            Exit While
                        Case Else : writer.WriteLine("502 Not implemented")
                    End Select
                End While
            Catch ex As IOException
            End Try
        End Using
    End Sub

    ''' <summary>A device path from the current one and an argument (absolute, relative, "..").</summary>
    Private Shared Function Resolve(cwd As String, arg As String) As String
        Dim parts As New List(Of String)
        If Not arg.StartsWith("/") Then parts.AddRange(cwd.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries))
        For Each part As String In arg.Replace("\", "/").Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            If part = ".." Then
                If parts.Count > 0 Then parts.RemoveAt(parts.Count - 1)
            ElseIf part <> "." Then
                parts.Add(part)
            End If
        Next
        Return "/" & String.Join("/", parts)
    End Function

    Private Function Local(devicePath As String) As String
        Return Path.Combine(Root, devicePath.TrimStart("/"c))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Listener.Stop()
        Directory.Delete(Root, True)
    End Sub
End Class
