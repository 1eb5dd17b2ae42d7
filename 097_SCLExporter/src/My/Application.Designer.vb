Option Strict On
Option Explicit On

Namespace My

    ''' <summary>
    ''' The exporter's start: the main form reads the command line (-MCL: -ICD: -SCL: ... [-HIDE]) and either
    ''' exports straight away or opens the wizard.
    ''' </summary>
    Partial Friend Class MyApplication

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = False
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = False
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub

        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.SCL_Exporter.frmMain
        End Sub
    End Class
End Namespace
