' Builds a cCS103 connection as a command and tears it down on disposal. Execute reads the saved
' IEC 103 comms settings and builds the instance from port, baud rate, parity and timeout. If that
' fails it shows an error and leaves the instance Nothing. Disposal waits until the instance is no
' longer busy before disposing it.
Imports gMsgBox

Public Class cIEC103Instance
    Inherits cCommand
    Implements IDisposable

    Private m_IEC103Instance As cCS103
	Private m_IsCSDevice As Boolean
	Private disposedValue As Boolean = False        ' To detect redundant calls

    Public ReadOnly Property IEC103Instance As cCS103
        Get
            Return m_IEC103Instance
        End Get
    End Property

    Public Overrides Sub Execute()
        Try
            Dim cfg As frmOptionsTab.cCommsCfg_IEC103 = frmOptionsTab.Read_Comms_cfg_IEC103()
            m_IEC103Instance = New cCS103(cfg.Port, cfg.BaudRate, cfg.Parity, cfg.Timeout)
        Catch ex As Exception
            MessageBox.Show(ex.Message, My.Resources.ERROR_CANNOT_CREATE_VDEW_INSTANCE, Buttons.OK, InfoIcon.Error, ButtonsLayout.HorizontalP100)
            ' Callers must check IEC103Instance for Nothing after Execute, because a failed
            ' construction clears it.
            m_IEC103Instance = Nothing
        End Try
    End Sub

	Public Function IsCSDevice() As Boolean
		Return m_IsCSDevice
	End Function

	Public Sub SetCSDeviceSupport(supported As Boolean)
		m_IsCSDevice = supported
	End Sub

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If m_IEC103Instance IsNot Nothing Then
                    ' Polls every 100 ms and pumps window messages so UI-driven work can finish;
                    ' there is no time limit while IsBusy stays true.
                    While m_IEC103Instance.IsBusy
                        System.Threading.Thread.Sleep(100)
                        System.Windows.Forms.Application.DoEvents()
                    End While

                    Call m_IEC103Instance.Dispose()
                End If
            End If
        End If
        ' This is set even when disposing is False, so any later call does nothing.
        Me.disposedValue = True
    End Sub

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
End Class
