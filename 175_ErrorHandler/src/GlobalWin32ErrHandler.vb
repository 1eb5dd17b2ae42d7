Imports System.IO
Imports System.Threading

''' <summary>
''' Catches the exceptions no code handled, in the UI thread and in the others: writes the
''' exception text (and a picture of the screen) to a log file in the temp folder and hands the
''' text and the log file's path to the program's own display handler.
''' </summary>
Public NotInheritable Class GlobalWin32ErrHandler

    ''' <summary>Shows the exception text; LogFile is the written log, or empty.</summary>
    Public Delegate Function ExceptionDisplayHandler(ByVal TheExceptionText As String, ByVal LogFile As String) As Boolean

    Private Shared m_Handler As ExceptionDisplayHandler

    Public Shared Property Log_screenshot As Boolean
    Public Shared Property Log_to_file As Boolean

    Private Sub New()
    End Sub

    Public Shared Sub Install(ByVal Handler As ExceptionDisplayHandler)
        m_Handler = Handler
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(sender As Object, e As ThreadExceptionEventArgs) Report(e.Exception)
        AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(sender As Object, e As UnhandledExceptionEventArgs) Report(TryCast(e.ExceptionObject, Exception))
    End Sub

    Private Shared Sub Report(ByVal Ex As Exception)
        Dim Text As String = If(Ex Is Nothing, String.Empty, Ex.ToString())
        Dim LogFile As String = String.Empty
        If Log_to_file Then
            Dim Stamp As String = Date.Now.ToString("yyyyMMdd_HHmmss")
            LogFile = Path.Combine(Path.GetTempPath(), Application.ProductName & "_" & Stamp & ".log")
            File.WriteAllText(LogFile, Date.Now.ToString("u") & Environment.NewLine & Text)
            If Log_screenshot Then
                Try
                    Dim Area As Rectangle = Screen.PrimaryScreen.Bounds
                    Using Shot As New Bitmap(Area.Width, Area.Height)
                        Using g As Graphics = Graphics.FromImage(Shot)
                            g.CopyFromScreen(Area.Location, Point.Empty, Area.Size)
                        End Using
                        Shot.Save(Path.ChangeExtension(LogFile, ".png"), Imaging.ImageFormat.Png)
                    End Using
                Catch
                    ' no picture where the screen can't be read
                End Try
            End If
        End If
        If m_Handler IsNot Nothing Then m_Handler(Text, LogFile)
    End Sub

End Class
