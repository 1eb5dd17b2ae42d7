''' <summary>
''' Opens an SCL file in a viewer window inside the main MDI form, reusing an existing viewer whose
''' title matches the title built from the file name. The main form shows a wait cursor and loading
''' status while it works, and both are reset when it finishes, including on failure.
''' </summary>
Public Class cViewSCL : Inherits cCommand


    Private m_ParentForm As IMainForm
    Private m_Filename As String = String.Empty

    Public Sub New(ByVal ParentForm As IMainForm, ByVal Filename As String)
        m_ParentForm = ParentForm
        m_Filename = Filename
    End Sub

    Public Overrides Sub Execute()
        Dim theChild As frmSCLViewer = Nothing
        '11/09/10 Show immediate
        m_ParentForm.SetWaitCursor(True)
        m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_LOADING_SCL_FOR_BROWING)
        Try
            Dim theFormTitle As String = New cFormTitles(m_Filename).CompileFormTitle(cFormTitles.MyFormType.SCLVIEW)
            For Each entry As Form In m_ParentForm.TheMDIChildren
                ' A viewer is reused only if both its type and its title match, so each file gets
                ' at most one viewer.
                If entry.GetType Is GetType(frmSCLViewer) AndAlso String.Equals(CType(entry, frmSCLViewer).GetFormText, theFormTitle) Then
                    theChild = CType(entry, frmSCLViewer)
                    Exit For
                End If
            Next
            If theChild Is Nothing Then
                theChild = New frmSCLViewer(m_Filename, theFormTitle)
                ' The cast fails unless the object behind IMainForm is a Form; the Catch below
                ' wraps that failure.
                theChild.MdiParent = CType(m_ParentForm, Form)
            End If
            ' If preprocessing fails, the viewer is closed, whether it was reused or newly
            ' created.
            If theChild.PerformPreProcessing Then
                theChild.Show()
            Else
                theChild.Close()
            End If
        Catch ex As Exception
            ' Only the original message text is carried over; the original exception is not
            ' attached as the inner exception.
            Throw New Exception(My.Resources.ERROR_FATAL_OPENING_SCL_VIEWER & vbNewLine & ex.Message)
        Finally
            m_ParentForm.ResetStatus()
            m_ParentForm.SetWaitCursor(False)
        End Try
    End Sub


End Class
