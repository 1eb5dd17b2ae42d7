''' <summary>
''' Holds a control object's path and two settings, defaulting to the status-only model and a 30000
''' ms SBO timeout.
''' </summary>
Public Class cControlObject
    Public Const DEFAULT_SBO_TIMEOUT As Long = 30000 'ms
    Public Const DEFAULT_CONTROL_MODEL As String = "status-only"

    Public id As New cPath
    Public ctlModel As New cConfItem(DEFAULT_CONTROL_MODEL)
    Public sboTimeout As New cConfItem(DEFAULT_SBO_TIMEOUT)
End Class
