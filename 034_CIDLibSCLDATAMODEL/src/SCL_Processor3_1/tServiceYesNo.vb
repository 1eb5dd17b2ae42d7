' Declares tServiceYesNo with no members; any meaning comes from where it is used.
Namespace SCL_Processor3_1
Public Class tServiceYesNo
End Class
End Namespace
