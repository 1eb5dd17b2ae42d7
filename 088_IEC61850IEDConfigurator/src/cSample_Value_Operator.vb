''' <summary>
''' How a sampled-value channel combines the values of its two merging units (the Operation of a
''' cSample_Value_Subscribing row).
''' </summary>
Public Class cSample_Value_Operator
    Public Const NoOp As Integer = 0
    Public Const Plus As Integer = 1
    Public Const Minus As Integer = 2
    Public Const SwitchOver As Integer = 3
End Class
