''' <summary>
''' Pairs an enumeration value's ordinal number with its text form.
''' </summary>
Public Class cEnumAttr
    Public Ordinal As Integer = 0
    Public Text As String = String.Empty
End Class
