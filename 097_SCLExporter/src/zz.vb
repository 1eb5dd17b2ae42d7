Namespace Global.gPopup
Public Class gToolTip
Public Property DisplayTime As Integer
Public Property Placement As gPopup.enumPlacement
Public Property ShowDelay As Integer
Public Property UseFading As Boolean
Public Property UseGradientBackground As Boolean
Public Property Tooltip_Title As String
Public Property Tooltip_Text As String
Public Property Tag As Object
Public Sub ShowTooltip(c As System.Windows.Forms.Control)
End Sub
Public Sub HideTooltip()
End Sub
End Class
End Namespace
