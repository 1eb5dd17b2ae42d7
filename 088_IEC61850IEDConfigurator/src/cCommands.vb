' Two command classes build MCL data from an SCL file and open it in an MCL editor form inside the
' main form. The ICD command summarises the IEDs in the file itself, uses the first one and takes
' the IEC edition from the file. The SCD command works on an IED identification supplied by the
' caller and takes the edition from application settings. It reuses an editor whose title already
' matches, can run in the background without showing anything, and reports its outcome through
' public fields. Both report progress to the parent's status lines and turn any failure into a new
' exception after closing a half-built editor.
Option Strict Off
Imports CIDLib
Imports MCLLib
Imports SCLLib

Public Class cMCLEditorFromICDFile
    Inherits cCommand

    Private m_ParentForm As IMainForm
    Private m_ICDFilename As String = String.Empty
    ''' <summary>
    ''' Only passed to the editor as its SourceFilename, while m_ICDFilename is what gets parsed, so
    ''' set PublicFilename before calling Execute.
    ''' </summary>
    Private m_PublicFilename As String = String.Empty
    Private m_FormTitleType As cFormTitles.MyFormType ' used for form titles
    Private m_SCL_Version As String = String.Empty
    Private m_SchemaError As String = String.Empty
    Public Sub New(ByVal ParentForm As IMainForm, ByVal ICDFilename As String,
                   ByVal FormTitleType As cFormTitles.MyFormType, ByVal Schema_ver As String, ByVal SchemaError As String)

        m_ParentForm = ParentForm
        m_ICDFilename = ICDFilename
        m_FormTitleType = FormTitleType
        m_SCL_Version = Schema_ver
        m_SchemaError = SchemaError
    End Sub

    Public Property PublicFilename() As String
        Get
            Return m_PublicFilename
        End Get
        Set(ByVal value As String)
            m_PublicFilename = value
        End Set
    End Property

    ''' <summary>
    ''' Flow is: SCL summary, then MCL generation, then any warning, then the editor form; the form
    ''' is shown only if its pre-processing succeeds.
    ''' </summary>
    Public Overrides Sub Execute()
        Dim theMCLEditor As frmMCLEditor = Nothing

        Try
            m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_GENERATING_MCL)

            'Set up SCL interface and retrieve the IED data from the SCL file
            Dim theSCL As cSCL = New cSCL(m_ICDFilename)
            ' Only the first IED in the summary is used; an empty result makes the index below
            ' throw, which ends up in the Catch.
            Dim theIEDData As cIEDIdentification() = theSCL.GenerateIEDSummary()

            'Set up the MCL library and generate the MCL data
            Dim theLibrary As cMCL = New cMCL(m_ICDFilename)
            ' Library progress text is routed to the parent's secondary status line while the MCL
            ' is generated.
            AddHandler theLibrary.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus
            Dim theMCLData As cMCLData = Nothing

            ' The edition is read from the SCL file itself, unlike the SCD command, which uses the
            ' application setting.
            If theSCL.Get_IEC_Edition() = MCLLib.IEC_Edition.Edition_1 Then
                theMCLData = theLibrary.GenerateMCLFromSCL(theIEDData(0))
            Else
                theMCLData = theLibrary.GenerateMCLFromSCLEd2(theIEDData(0))
            End If

            'Give warning to the user if there was one
            If theLibrary.Has_warning Then
                cApplicationMessageBox.Show(theLibrary.Warning, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

            'Initialise the MCL editor form
            theMCLEditor = New frmMCLEditor(theMCLData, theIEDData(0), m_FormTitleType, False, m_SCL_Version, m_SchemaError)
            'Add path to source file
            theMCLEditor.SourceFilename = m_PublicFilename

            'Set the MDI parent and show the form
            If m_ParentForm.IsMDIContainer Then
                ' The cast needs the parent to be a Form when it is an MDI container, and a
                ' Control otherwise.
                theMCLEditor.MdiParent = CType(m_ParentForm, Form)
            Else
                theMCLEditor.Parent = CType(m_ParentForm, Control)
            End If
            ' When pre-processing fails, the form is closed without ever being shown.
            If theMCLEditor.PerformPreProcessing Then

                theMCLEditor.Show()

            Else
                theMCLEditor.Close()
            End If

        Catch ex As Exception
            If theMCLEditor IsNot Nothing Then
                theMCLEditor.Close()
            End If
            ' Callers get one message: the resource prefix, a line break, then the inner error
            ' text.
            Throw New Exception(My.Resources.ERROR_FATAL_OPENING_EDITOR_FROM_ICD & ControlChars.CrLf & ex.Message)
        End Try
    End Sub
End Class

Public Class cMCLEditorFromSCDFile
    Inherits cCommand

    Private m_ParentForm As IMainForm
    Private m_SCLFilename As String = String.Empty
    ''' <summary>
    ''' The enum is kept as its numeric text, and is converted back when the title is compiled and
    ''' when the editor is created.
    ''' </summary>
    Private m_FormTitleType As String = String.Empty
    Private m_SCL_Schema As String = String.Empty
    Private m_IEDData As cIEDIdentification
    Private m_SchemaError As String = ""
    Private m_OpenInBackground As Boolean = False
    ''' <summary>
    ''' Result fields, readable after Execute: the editor that was found or opened, any warning or
    ''' error text, and whether an existing form was reused.
    ''' </summary>
    Public OpenedMCLEditor As frmMCLEditor = Nothing
    Public OpenMCLEditorMessage As String = String.Empty
    Public WasAlreadyOpened As Boolean = False
    ''' <summary>
    ''' Input, not output: set this before Execute so the new editor receives it.
    ''' </summary>
    Public OriginalSCDFileFolder As String = String.Empty

    Public Sub New(ByVal ParentForm As IMainForm, ByVal SCLFilename As String,
                   ByVal FormTitleType As cFormTitles.MyFormType, ByVal IEDRefData As cIEDIdentification,
                   ByVal Associated_Schema As String, ByVal SchemaError As String)

        MyBase.New()

        m_ParentForm = ParentForm
        m_SCLFilename = SCLFilename
        m_FormTitleType = CType(FormTitleType, String)
        ' The command keeps the clone returned by IEDRefData, not the caller's object.
        m_IEDData = DirectCast(IEDRefData.Clone(), cIEDIdentification)
        m_SCL_Schema = Associated_Schema
        m_SchemaError = SchemaError
    End Sub

    ''' <summary>
    ''' Same as the first constructor, but lets the caller request background opening; the first
    ''' overload leaves it False.
    ''' </summary>
    Public Sub New(ByVal ParentForm As IMainForm, ByVal SCLFilename As String,
                   ByVal FormTitleType As cFormTitles.MyFormType, ByVal IEDRefData As cIEDIdentification,
                   ByVal Associated_Schema As String, ByVal SchemaError As String, ByVal openInBackground As Boolean)

        MyBase.New()

        m_ParentForm = ParentForm
        m_SCLFilename = SCLFilename
        m_FormTitleType = CType(FormTitleType, String)
        m_IEDData = DirectCast(IEDRefData.Clone(), cIEDIdentification)
        m_SCL_Schema = Associated_Schema
        m_SchemaError = SchemaError
        m_OpenInBackground = openInBackground
    End Sub


    Public Overrides Sub Execute()
        Dim theMCLEditor As frmMCLEditor = Nothing

        Try
            m_ParentForm.UpdatePrimaryStatus(My.Resources.STATUS_GENERATING_MCL)

            'Set up the MCL library and generate the MCL data
            Dim theLibrary As cMCL = New cMCL(m_SCLFilename)
            AddHandler theLibrary.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus
            Dim theMCLData As cMCLData = Nothing

            ' A setting value of 1 selects Edition 1 generation; any other numeric value selects
            ' Edition 2.
            If CDbl(My.Settings.IEC_Edition) = 1 Then
                theMCLData = theLibrary.GenerateMCLFromSCL(m_IEDData)
            Else
                theMCLData = theLibrary.GenerateMCLFromSCLEd2(m_IEDData)
            End If
            ' The handler is detached once generation finishes, so later library messages no
            ' longer reach the status bar.
            RemoveHandler theLibrary.StatusMessage, AddressOf m_ParentForm.UpdateSecondaryStatus

            'Initialise the MCL editor form
            Dim theFormTitleObj As New cFormTitles(m_IEDData)
            ' The compiled title is how an already-open editor for this IED is recognised.
            Dim FormTitle As String = theFormTitleObj.CompileFormTitle(CType(m_FormTitleType, cFormTitles.MyFormType))

            'If the form is already opened, bring the form to focus, otherwise open a new instance
            Dim found_existing As Boolean = False
            ' MCL data is always generated first, even when a matching form is found here and the
            ' new data goes unused.
            For Each aForm As Form In m_ParentForm.TheMDIChildren
                If aForm.[GetType]() Is GetType(frmMCLEditor) Then
                    Dim theEditor As frmMCLEditor = DirectCast(aForm, frmMCLEditor)

                    ' Titles must match exactly, using ordinal comparison.
                    If String.Equals(theEditor.GetFormText(), FormTitle) Then
                        OpenedMCLEditor = theEditor
                        found_existing = True
                        WasAlreadyOpened = True
                        ' a background request does not bring the existing form to the front
                        If m_OpenInBackground Then
                            Exit For
                        End If

                        aForm.Focus()
                        Exit For
                    End If
                End If
            Next
            If Not found_existing Then
                theMCLEditor = New frmMCLEditor(theMCLData, m_IEDData, CType(CInt(m_FormTitleType), cFormTitles.MyFormType), False, m_SCL_Schema, m_SchemaError)
                ' Show or don't show message box when opening MCL(IED) form
                theMCLEditor.ShowMsgs = Not m_OpenInBackground

                theMCLEditor.OriginalSCDFileFolder = OriginalSCDFileFolder
                'Set the MDI parent and show the form
                If m_ParentForm.IsMDIContainer Then
                    theMCLEditor.MdiParent = CType(m_ParentForm, Form)
                Else
                    theMCLEditor.Parent = CType(m_ParentForm, Control)
                End If
                If theMCLEditor.PerformPreProcessing Then

                    'Give warning to the user if there was one
                    If theLibrary.Has_warning AndAlso theMCLData.Version.Equals(theMCLEditor.GetMCLScratchpad().Version) Then
                        OpenMCLEditorMessage = theLibrary.Warning
                        If Not m_OpenInBackground Then
                            cApplicationMessageBox.Show(theLibrary.Warning, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End If

                    ' With no associated ICD file, OpenedMCLEditor stays Nothing. In the
                    ' background the form is discarded, while in the foreground it is still shown.
                    If String.IsNullOrEmpty(theMCLEditor.Associated_ICD_file) Then
                        OpenMCLEditorMessage = String.Format("{0}.", My.Resources.REQ10_CouldNotFindMatchingTemplateFile)
                        If m_OpenInBackground Then
                            theMCLEditor.Close()
                        End If
                    Else
                        OpenedMCLEditor = theMCLEditor
                    End If

                    ' In the background, a successful editor is left hidden and handed back
                    ' through OpenedMCLEditor.
                    If Not m_OpenInBackground Then
                        theMCLEditor.Show()
                    End If
                Else
                    ' make sure that the user is notified if there was an error opening the selected file
                    OpenMCLEditorMessage = String.Format("{0}.", My.Resources.REQ10_CouldNotOpenTemplateFile)
                    theMCLEditor.Close()
                End If
            End If

        Catch ex As Exception
            If theMCLEditor IsNot Nothing Then
                theMCLEditor.Close()
            End If
            ' The message is also stored in the field, so it stays readable on this object after
            ' the exception propagates.
            OpenMCLEditorMessage = My.Resources.ERROR_FATAL_OPENING_EDITOR_FROM_SCD & ControlChars.CrLf & ex.Message
            Throw New Exception(OpenMCLEditorMessage)
        End Try
    End Sub
End Class
