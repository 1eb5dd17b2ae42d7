' Contains a nested helper whose constructor stores the owning parser and an IED name for later
' data size computations.
Option Strict On

Partial Public Class cSCL

#Region "Computation of DATASET and Logic Nodes data element size."
    Partial Private Class cASN1_Processing

        Public Sub New(ByRef pSCL_Parser As cSCL, ByVal IEDName As String)
            m_Parser = pSCL_Parser
            m_IED = IEDName
        End Sub

    End Class
#End Region

End Class
