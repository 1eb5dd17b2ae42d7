''' <summary>
''' A tree node for logical node contents: children go in Nodes, and each node receives its tree's
''' root when constructed.
''' </summary>
Public Class cLogicalNode_contents
    Public Name As String = String.Empty
    Public id As New cPath
    Public Element_type As String = String.Empty
    Public Nodes() As cLogicalNode_contents = {}
    Public Root_node As cLogicalNode_contents

    Public Sub New(ByRef The_root_node As cLogicalNode_contents)
        Root_node = The_root_node
    End Sub
End Class
