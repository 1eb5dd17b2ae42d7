Namespace Global.gCollapsableGroupBox

    ''' <summary>
    ''' A group box list whose group boxes are made at run time (the communication sections, one
    ''' per interface found in the configuration).
    ''' </summary>
    Public Class gDynamicCollapsableGroupBoxList
        Inherits gCollapsableGroupBoxList
    End Class

End Namespace
