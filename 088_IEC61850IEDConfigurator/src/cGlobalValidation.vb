#Region "Imports directives"
Imports System.Windows.Forms
Imports SCLLib
Imports System.IO
Imports System.Xml
Imports MCLLib
#End Region

''' <summary>
''' Functions to validate the associated XML
''' </summary>
''' <remarks></remarks>
Public Class cGlobalValidation

#Region "MCL Validation"
    ''' <summary>
    ''' Validate an xml document against its schema and the MCIDS
    ''' and display/save validation results
    ''' </summary>
    ''' <param name="FileName">File containing MCIDS</param>
    ''' <param name="IED">IED ID</param>
    ''' <param name="MCLData">Element containing the MCIDS</param>
    ''' <param name="ParentForm">parent</param>
    ''' <remarks>
    ''' MCIDS refers to the instantiated IED
    ''' </remarks>
    Public Shared Function Validate(ByVal FileName As String, ByVal IED As cIEDIdentification, ByVal MCLData As cMCLData, ByVal ParentForm As IMainForm) As Boolean
        ' True only when schema validation passes and the rule check then reports zero errors.
        Validate = False
        Dim ResultFile As String = ""
        Dim valresult As Integer

        Try
            ParentForm.SetWaitCursor(True)
            ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_PERFORMING_VALIDATION)
            ' Schema validation runs first; the rule check runs only on a file that passes the
            ' schema.
            Dim schema_val = New cOpenFile.cValidate_schema(FileName)
            schema_val.Execute()
            Validate = schema_val.Is_valid_against_schema
            If Validate Then
                'Schema Validation is successful
                Dim FormTitle As String
                'Now do the MCL validation
                FormTitle = New cFormTitles(IED).CompileFormTitle(cFormTitles.MyFormType.VALIDATION)
                Dim mcl_val As New cMCLValidation
                valresult = 0
                ' PerformValidation writes the results to a file whose path is returned; the error
                ' count is read afterwards.
                ResultFile = mcl_val.PerformValidation(IED, FileName, MCLData, FormTitle)
                valresult = mcl_val.GetErrorCount
                'set return code if document is valid
                Validate = IIf(valresult = 0, True, False)
                If Not Validate Then
                    'Display validation result because some errors have been found in the document
                    cApplicationMessageBox.Show(My.Resources.ERROR_VALIDATION_ERROR.Replace("%NUM%", valresult.ToString).Replace("%VAL%", My.Resources.VALUE_CUSTOM_VAL), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    DisplayValResult(ResultFile, ParentForm, FormTitle)
                End If
            Else
                'Displaying reason for XML schema validation failure
                cApplicationMessageBox.Show(My.Resources.ERROR_VALIDATION_ERROR.Replace("%NUM%", 1).Replace("%VAL%", My.Resources.VALUE_SCHEMA_VAL) & ControlChars.NewLine & schema_val.Invalidity_reason, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception
            ' Every failure is rethrown as a new exception whose message includes the inner
            ' message.
            Throw New Exception(My.Resources.ERROR_FATAL_VALIDATING_CONFIGURATION & ControlChars.NewLine & ex.Message)
        Finally
            ' The result file is deleted on every path, so the log form must already have read it
            ' in PerformPreProcessing. An empty path fails File.Exists and is skipped.
            If IO.File.Exists(ResultFile) Then IO.File.Delete(ResultFile)
            ' Status and cursor are restored even when validation throws.
            ParentForm.ResetStatus()
            ParentForm.SetWaitCursor(False)
        End Try
    End Function
    ''' <summary>
    ''' Display validation result
    ''' </summary>
    ''' <param name="ResultFile">validation result file</param>
    ''' <param name="ParentForm">parent</param>
    ''' <param name="ValTitle">form title</param>
    ''' <remarks>Result file is an XDocument to be displayed in the form</remarks>
    Private Shared Function DisplayValResult _
        (ByVal ResultFile As String _
          , ByVal ParentForm As IMainForm _
          , ByVal ValTitle As String) As Boolean
        ' Reuses an open log form with the same title, so each IED has at most one log window. A
        ' reused form stays hidden while it reloads.
        Dim ValResultForm As frmValidationLog = Nothing
        Try

            DisplayValResult = False
            For Each frmMDI As Form In ParentForm.TheMDIChildren
                If frmMDI.GetType Is GetType(frmValidationLog) Then
                    'Check if the form is already open
                    If String.Equals(CType(frmMDI, frmValidationLog).GetFormText, ValTitle) Then
                        ValResultForm = CType(frmMDI, frmValidationLog)
                        ValResultForm.Hide()
                        Exit For
                    End If
                End If
            Next

            If ValResultForm Is Nothing Then
                ValResultForm = New frmValidationLog(ValTitle)
                ' In an MDI container the log becomes an MDI child; otherwise it is parented as a
                ' control.
                If ParentForm.IsMDIContainer Then
                    ValResultForm.MdiParent = DirectCast(ParentForm, Form)
                Else
                    'Set parent form
                    ValResultForm.Parent = DirectCast(ParentForm, Control)
                End If
            End If
            ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_LOADING_VALIDATION_LOG)
            ' Reads ResultFile now, while the file still exists.
            DisplayValResult = ValResultForm.PerformPreProcessing(ResultFile)
            If DisplayValResult Then
                ValResultForm.Show()
            Else
                ' A form that fails to load is closed, and that includes a reused one.
                ValResultForm.Close()
            End If
        Catch ex As Exception
            ' Close a partly built form before rethrowing.
            If Not ValResultForm Is Nothing Then ValResultForm.Close()
            Throw New Exception(ex.Message)
        End Try
    End Function

#End Region

End Class
