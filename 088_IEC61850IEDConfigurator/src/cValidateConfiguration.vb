' Validates a configuration and shows the result as an HTML log in a validation window. With the
' first constructor, the data is read from an SCL file in Execute, and the same file also serves
' as the template. With the second, an MCL data object is passed in together with a separate
' template file. Execute reuses an open log window with the same title or creates one, runs
' cMCLValidation, and shows the window only when the log preprocessing succeeds.
Imports MCLLib

Public Class cValidateConfiguration
	Inherits cCommand

	Private m_ParentForm As IMainForm
	Private m_Filename As String = String.Empty
    Private m_Template_SCL_filename As String = String.Empty

    ''' <summary>
    ''' Stays empty until Execute reads the file for the file-based constructor; the other
    ''' constructor replaces it with the caller's own object rather than a clone.
    ''' </summary>
    Private m_MCLData As New cMCLData
    Private m_IED As SCLLib.cIEDIdentification

    Public Sub New(ByVal ParentForm As IMainForm, ByVal Filename As String, ByVal IED As SCLLib.cIEDIdentification)
        MyBase.New()
        m_ParentForm = ParentForm
        m_Filename = Filename
        m_Template_SCL_filename = Filename
        m_IED = CType(IED.Clone, SCLLib.cIEDIdentification)
    End Sub

    Public Sub New(ByVal ParentForm As IMainForm, ByVal MCLData As cMCLData, ByVal IED As SCLLib.cIEDIdentification, ByVal SCL_Template_file As String)
        MyBase.New()
        m_ParentForm = ParentForm
        m_MCLData = MCLData
        m_Template_SCL_filename = SCL_Template_file
        m_IED = CType(IED.Clone, SCLLib.cIEDIdentification)
    End Sub

	Public Overrides Sub Execute()
        Dim ValidationDocument As frmValidationLog = Nothing
        Dim Title, HTMLLog As String
        Dim ASCIImcl As cMCL

		m_ParentForm.SetWaitCursor(True)

		'# update status
		m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_GENERATING_MCL)

		Try

			'# if filename is specidied then read mcl file into m_mcldata
			If Not String.IsNullOrEmpty(m_Filename) Then
				ASCIImcl = New cMCL(m_Filename)
                AddHandler ASCIImcl.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus

				' The edition comes from the application settings, not from the data being
				' validated.
				If (My.Settings.IEC_Edition = SCLLib.IEC_Edition.Edition_1) Then
                    m_MCLData = CType(ASCIImcl.GenerateMCLFromSCL(m_IED).Clone, cMCLData)
                Else
                    m_MCLData = CType(ASCIImcl.GenerateMCLFromSCLEd2(m_IED).Clone, cMCLData)
                End If

            End If

            Title = New cFormTitles(m_IED).CompileFormTitle(cFormTitles.MyFormType.Validation)

            ' An existing log with the same title is hidden and reused, so repeated validations of
            ' one IED do not open extra windows.
            For Each MyForm As Form In m_ParentForm.TheMDIChildren
                If MyForm.GetType Is GetType(frmValidationLog) Then
                    If String.Equals(CType(MyForm, frmValidationLog).GetFormText, Title) Then
                        ValidationDocument = CType(MyForm, frmValidationLog)
                        ValidationDocument.Hide()
                        Exit For
                    End If
                End If
            Next

            If ValidationDocument Is Nothing Then '# no mdi child window is open
                ValidationDocument = New frmValidationLog(Title)
                ' Without an MDI container, the log is attached as a child control of the main
                ' form.
                If m_ParentForm.IsMDIContainer Then
                    ValidationDocument.MdiParent = m_ParentForm
                Else
                    ValidationDocument.Parent = m_ParentForm
                End If
            End If


            '# update status
            m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_PERFORMING_VALIDATION)

            Dim Validation As New cMCLValidation
            AddHandler Validation.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus
            HTMLLog = Validation.PerformValidation(m_IED, m_Template_SCL_filename, m_MCLData, Title)

            '# update status
            m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_LOADING_VALIDATION_LOG)

            '# show only if log is generated else exit.
            If ValidationDocument.PerformPreProcessing(HTMLLog) Then
                ValidationDocument.Show()
            Else
                ValidationDocument.Close()
            End If

        Catch ex As Exception
            ' Any failure is rewrapped with the validation error text, and the Finally block still
            ' restores the status and the cursor.
            Throw New Exception(My.Resources.ERROR_FATAL_VALIDATING_CONFIGURATION & vbNewLine & ex.Message)
        Finally
            m_ParentForm.ResetStatus()
            m_ParentForm.SetWaitCursor(False)
        End Try

    End Sub

End Class
