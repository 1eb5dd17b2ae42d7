' Holds the Courier communication object built from the saved Courier port and timing settings,
' and exposes it through Courier. Also keeps two flags for callers: whether the device supports
' the CS feature and whether the default password has been sent. Execute creates the object.
' Dispose waits until the object is no longer busy before disposing it.
Imports CommunicationsLib.cCommsCommand
Imports c32cs_net_wrapper
Imports c32cs_net_wrapper.c32cs

Public Class cCourierInstance
    Inherits cCommand
    Implements IDisposable

    Public Const DefaultPassword = "AAAA"

    Private m_CourierInstance As c32cs
    Private m_IsCSDevice As Boolean
    Public Property IsDefaultPasswordSent As Boolean

    Public ReadOnly Property Courier As c32cs
        Get
            Return m_CourierInstance
        End Get
    End Property

#Region "Constructors and destructor"

    ''' <summary>
    ''' Each call builds a new object from the current settings and clears IsDefaultPasswordSent.
    ''' The transaction timing values are applied right after construction, before any request can
    ''' be queued.
    ''' </summary>
    Public Overrides Sub Execute()
        Try
            Me.IsDefaultPasswordSent = False
            Dim CourierCfg As frmOptionsTab.cCommsCfg_Courier = frmOptionsTab.Read_Comms_cfg_Courier()
            m_CourierInstance = New c32cs("COMInstance", CourierCfg.Port, CourierCfg.BaudRate, CourierCfg.Parity, CourierCfg.DataBits, CourierCfg.StopBits, True)
            m_CourierInstance.Set_transaction_values(CourierCfg.BusyHoldOffTime, CourierCfg.BusyCount, CourierCfg.ResetResponseTime, CourierCfg.ResponseTime, CourierCfg.TryCount, CourierCfg.TransmitDelayTime, CourierCfg.GlobalTransmitTime)
        Catch ex As Exception
            gMsgBox.MessageBox.Show(ex.Message, My.Resources.ERROR_CANNOT_CREATE_COURIER_INSTANCE, gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Error, gMsgBox.ButtonsLayout.Horizontal)
            ' On any failure the error is shown and Courier returns Nothing, so callers must check Courier
            ' before sending requests.
            m_CourierInstance = Nothing
        End Try
    End Sub

#End Region

    Public Function IsCSDevice() As Boolean
        Return m_IsCSDevice
    End Function

    ''' <summary>
    ''' Only stores the flag that IsCSDevice returns; nothing in this class acts on it.
    ''' </summary>
    Public Sub SetCSDeviceSupport(supported As Boolean)
        m_IsCSDevice = supported
    End Sub

    ' IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' When disposing, the busy loop keeps processing UI messages, so the application stays
    ''' responsive until the object is idle. disposedValue is set even when disposing is False, so
    ''' any later call does nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If (Not (Me.m_CourierInstance) Is Nothing) Then
                    ' Fix timing and multithread related issues in 16250 during port disconnect.
                    Do While m_CourierInstance.Is_busy = True
                        Application.DoEvents()
                    Loop
                    m_CourierInstance.Dispose()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
