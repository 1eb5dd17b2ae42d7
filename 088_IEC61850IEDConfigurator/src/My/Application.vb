' Handles startup for a single-instance WinForms application. It maps requests for two named
' library assemblies to architecture-specific DLLs in the executable's folder. Before the main
' form is created, an initialization check must pass, otherwise the process exits. Command lines
' from later instances are forwarded to the running main form. AppInfo builds title and version
' strings from the assembly info.
Option Strict On
Option Explicit On

Imports System.Reflection
Imports System.IO
Imports Microsoft.VisualBasic.ApplicationServices

Namespace My
    Partial Friend Class MyApplication

        ''' <summary>
        ''' Returns Nothing for any assembly except InitLib or TeldiagKlassenLib, so the runtime
        ''' keeps searching; for example, "InitLib, Version=…" loads Init_x64.dll in a 64-bit
        ''' process and Init.dll otherwise.
        ''' </summary>
        Public Shared Function AssemblyResolve(sender As Object, args As System.ResolveEventArgs) As [Assembly]
            Dim arr As String() = args.Name.Split(","c)
            ' The first comma-separated field is the simple name, and GetFileName strips any
            ' directory part before the comparison.
            arr(0) = Path.GetFileName(arr(0))
            If String.Compare(arr(0), "InitLib") <> 0 AndAlso String.Compare(arr(0), "TeldiagKlassenLib") <> 0 Then Return Nothing
            ' Every "Lib" occurrence is removed, so TeldiagKlassenLib becomes TeldiagKlassen.
            Dim arr0 As String = arr(0).Replace("Lib", "")
            Dim Dir As String = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            If System.Environment.Is64BitProcess Then
                arr0 = Path.Combine(Dir, $"{arr0}_x64.dll")
            Else
                arr0 = Path.Combine(Dir, $"{arr0}.dll")
            End If

            Return [Assembly].LoadFrom(arr0)
        End Function

        Private Sub MyApplication_StartupNextInstance(sender As Object, e As StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            Try
                ' If the main form does not implement IMainForm, the new instance's arguments are
                ' ignored.
                Dim Proc As IMainForm = TryCast(My.Application.MainForm, IMainForm)

                If Proc IsNot Nothing Then
                    cCmdArgProcessor.ProcessCommandLineArgs(e.CommandLine, Proc)
                    e.BringToForeground = True
                    My.Application.MainForm.BringToFront()
                End If
            Catch ex As Exception
                ' The error is shown instead of rethrown, so the running instance stays open.
                cApplicationMessageBox.Show(ex.Message & vbCrLf & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        <Global.System.Diagnostics.DebuggerStepThrough()>
        Protected Overrides Sub OnCreateMainForm()
            Dim DependentModule As String = String.Empty

            If Not Init.InitClass.Init(DependentModule) Then

                ' DependentModule is read after Init, so the message names the module it reports.
                MessageBox.Show($"{String.Format(My.Resources.IS_MISSING, DependentModule)}. { My.Resources.CLOSING } { My.Resources.PRODUCT_NAME }.",
                                My.Resources.ERROR_STRING, MessageBoxButtons.OK, MessageBoxIcon.Error)


                Init.InitClass.UnInit()
                ' Ends the process with code 1 before MainForm is assigned.
                System.Environment.Exit(1)
                Return
            End If

            Me.MainForm = frmMain
        End Sub

    End Class

    Public NotInheritable Class AppInfo

        Private Sub New()
            MyBase.New()
        End Sub
        Public Shared ReadOnly Property AppTitle() As String
            Get

                Return $"{My.Application.Info.Title} V{AppVersion}"

            End Get
        End Property

        Public Shared ReadOnly Property AppVersion() As String
            Get

                Return My.Application.Info.Version.Major.ToString() & "." & My.Application.Info.Version.Minor.ToString() & "." & My.Application.Info.Version.Build.ToString()

            End Get
        End Property
        Public Shared ReadOnly Property AppFullVersion() As String
            Get

                ' Unlike AppVersion, this uses the full Version string.
                Return $"Version: { My.Application.Info.Version }"

            End Get
        End Property


    End Class
End Namespace
