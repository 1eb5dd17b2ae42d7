''' <summary>
''' One step of a long running Courier transfer, raised in the Progress event: a text, the step
''' reached and the number of steps.
''' </summary>
Public Class c32cs_progress_data

    Public Progress_text As String
    Public Current_step As Long
    Public Total_number_of_steps As Long

    Public Sub New(ByVal Text As String, ByVal Current As Long, ByVal Total As Long)
        Progress_text = Text
        Current_step = Current
        Total_number_of_steps = Total
    End Sub

End Class
