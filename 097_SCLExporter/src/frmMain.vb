' Exports MCL configuration into an SCL file for a chosen schema version, run either from
' command-line arguments or through a two-page wizard. Load fills the input and output paths from
' the command line and shows the wizard only when a required path is missing. Shown then starts a
' background worker, which picks the matching schema entry and runs its conversion delegate. That
' conversion decodes the MCL, loads the ICD-based SCL, patches it and saves it. Every step writes
' to one temporary log, whose warning flag the completion handler reads before it shows or deletes
' the log and exits.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.IO
Imports gMsgBox.MessageBox
Imports gProgressCircle
Imports MCLLib
Imports SCL_Exporter.SCL_Exporter
Imports SCLLib

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Arguments are matched by prefix on an upper-cased copy, so "-mcl:C:\In\a.mcb" matches, and
    ''' the value kept is the rest of the original text, "C:\In\a.mcb", with its case unchanged.
    ''' </summary>
    Private Const CMD_ARG_HIDE_DIALOG As String = "-HIDE"
    Private Const CMD_ARG_MCL_IN As String = "-MCL:"
    Private Const CMD_ARG_ICD_IN As String = "-ICD:"
    Private Const CMD_ARG_SCL_CLIENT_LNS_IN As String = "-SCL_CLIENT_LNS:"
    Private Const CMD_ARG_IED_NAME_IN As String = "-IEDNAME:"
    Private Const CMD_ARG_SCL_OUT As String = "-SCL:"
    Private Const CMD_ARG_SCHEME As String = "-SCHEMA:"
    Private Const ICD_IED_NAME As String = "TEMPLATE"

    Private Const SCHEMA_VER1_4 As String = "V1.4"
    Private Const SCHEMA_VER1_7 As String = "V1.7"

    Private Const NameSpaceDefinition As String = "r"
    Private Const FENNOZA_NAMESPACE_PREFIX As String = "FennoZa"

    Private m_Visible As Boolean = True

    Private m_MCL_file As String = String.Empty
    Private m_ICD_file As String = String.Empty
    Private m_SCL_with_ClientLNs_file As String = String.Empty
    Private m_IED_Name As String = String.Empty
    Private m_SCL_file As String = String.Empty
    ''' <summary>
    ''' Used when no -SCHEMA argument is given; it must equal a Version in m_Schemas, or DoWork
    ''' falls back to the last table entry.
    ''' </summary>
    Private m_SchemaVer As String = SCHEMA_VER1_7

    Private m_ShowSplash As Boolean = False

    ''' <summary>
    ''' Pairs each schema version string with its conversion routine; DoWork selects from this table
    ''' and ShowPage2 lists its versions in this order.
    ''' </summary>
    Private ReadOnly m_Schemas() As Schema = {New Schema(SCHEMA_VER1_4, AddressOf Perform_conversion_1_4),
                                              New Schema(SCHEMA_VER1_7, AddressOf Perform_conversion_1_7)}

    ''' <summary>
    ''' The stream is opened in DoWork, written by Perform_conversion's error handler and closed
    ''' before RunWorkerCompleted reads the flag and path below.
    ''' </summary>
    Private m_LogStream As StreamWriter
    Private m_AnyLogWarnings = False
    Private m_PathToLogFile As String = String.Empty

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents bgwProcessor As System.ComponentModel.BackgroundWorker
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblSubStatus As System.Windows.Forms.Label
    Friend WithEvents gpcStatus As gProgressCircle.gProgressCircle

    ''' <summary>
    ''' The form is hidden at construction so nothing appears before Load has decided between the
    ''' wizard and direct export.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Me.Hide()
        Me.Visible = False

        Set_Background()

    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Process_command_line()

        If Validate_user_input() Then
            Return
        End If

        If m_ShowSplash Then
            Dim splash = New frmSplash
            splash.ShowDialog()
        End If

        ' Starting at Move_previous forces page 1 to show first; page 2 returning Move_previous
        ' reruns page 1, Move_next leaves the loop, and Cancel on either page exits the
        ' application.
        Dim action As Wizard_Action = Wizard_Action.Move_previous
        Do While action = Wizard_Action.Move_previous
            If action = Wizard_Action.Move_previous Then
                If ShowPage1() = Wizard_Action.Cancel Then
                    Application.Exit()
                    Exit Sub
                End If
            End If
            action = ShowPage2()
            If action = Wizard_Action.Cancel Then
                Application.Exit()
                Exit Sub
            End If
        Loop
    End Sub

    Private Sub frmMain_Shown(sender As System.Object, e As EventArgs) Handles Me.Shown

        ' With -HIDE the form and labels stay hidden, but the export still runs.
        If m_Visible Then
            Me.Show()
            gpcStatus.Visible = True
        Else
            Me.Visible = False
        End If

        Set_status(My.Resources.STATUS_MAIN_TITLE)
        lblStatus.Visible = m_Visible

        Set_sub_status(My.Resources.SUB_STATUS_INITIALISING)
        lblSubStatus.Visible = m_Visible

        Me.Refresh()

        Me.UseWaitCursor = True

        '>>>    This allows the main form to be displayed.
        Threading.Thread.Sleep(500)
        ' Sleeping and then pumping messages lets the form paint before the worker starts sending
        ' status updates.
        Application.DoEvents()

        ' DoWork runs on a worker thread, so it reaches the labels only through Set_status and
        ' Set_sub_status, which marshal to the UI thread.
        bgwProcessor.RunWorkerAsync()

    End Sub

    Private Sub bgwProcessor_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwProcessor.DoWork

        ' The log is written to a fresh temporary file whose path becomes visible to
        ' RunWorkerCompleted only after the stream is closed.
        Dim path_to_temporary_log_file = Path.GetTempFileName()
        m_LogStream = New StreamWriter(path_to_temporary_log_file)

        m_LogStream.WriteLine(My.Resources.LOG_SCL_EXPORT_STARTED & " " & DateTime.Now.ToLongTimeString & " " & DateTime.Now.ToShortDateString & ".")
        m_LogStream.WriteLine(My.Resources.LOG_INPUT_SCL_FILE & " '" & m_SCL_with_ClientLNs_file & "'.")
        m_LogStream.WriteLine(My.Resources.LOG_OUTPUT_SCL_FILE & " '" & m_SCL_file & "'.")

        Dim selected_schema As Schema = Nothing
        ' The match is exact and case-sensitive: "-SCHEMA:v1.4" matches nothing, so the loop ends
        ' with the last entry, V1.7, still selected.
        For Each item In m_Schemas
            selected_schema = item

            If m_SchemaVer.Equals(item.Version) Then
                Exit For
            End If
        Next

        Set_status(My.Resources.STATUS_MAIN_EXPORT_MCL.Replace("%s", selected_schema.Version))

        ' The conversion runs synchronously on this worker thread; Perform_conversion catches its
        ' own exceptions, so the log is still closed afterwards.
        selected_schema.SCLFct.Invoke()

        Threading.Thread.Sleep(500)

        ' The log must be flushed and closed before the completion handler opens it in Notepad or
        ' deletes it.
        m_LogStream.Flush()
        m_LogStream.Close()

        m_PathToLogFile = path_to_temporary_log_file
    End Sub

    Private Sub bgwProcessor_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwProcessor.RunWorkerCompleted

        ' This prompt is shown even in -HIDE mode. Yes leaves the log file in place for Notepad;
        ' otherwise the log is deleted, and a failed delete is only traced.
        If m_AnyLogWarnings Then
            If gMsgBox.MessageBox.Show(My.Resources.DIALOG_LOG_MESSAGES, My.Application.Info.Title, gMsgBox.Buttons.YesNo, gMsgBox.InfoIcon.Information) = gMsgBox.MessageBoxResult.Yes Then
                Process.Start("notepad.exe", m_PathToLogFile)
            Else
                Try
                    File.Delete(m_PathToLogFile)
                Catch ex As Exception
                    Trace.WriteLine("Cannot delete the file " & m_PathToLogFile & ":")
                    Trace.WriteLine(ex.ToString)
                End Try
            End If
        Else
            Try
                File.Delete(m_PathToLogFile)
            Catch ex As Exception
                Trace.WriteLine("Cannot delete the file " & m_PathToLogFile & ":")
                Trace.WriteLine(ex.ToString)
            End Try
        End If

        Application.Exit()
    End Sub

    ''' <summary>
    ''' When called from the worker thread, InvokeRequired is true and the method calls itself again
    ''' on the UI thread through Invoke, which blocks until the label has been updated.
    ''' </summary>
    Private Sub Set_status(ByVal Text As String)

        If lblStatus.InvokeRequired Then
            Dim d As New dStatus_fct(AddressOf Set_status)
            lblStatus.Invoke(d, New Object() {Text})
        Else
            lblStatus.Text = Text
            lblStatus.Refresh()
        End If
    End Sub

    Private Sub Set_sub_status(ByVal Text As String)

        If lblSubStatus.InvokeRequired Then
            Dim d As New dStatus_fct(AddressOf Set_sub_status)
            lblSubStatus.Invoke(d, New Object() {Text})
        Else
            lblSubStatus.Text = Text
            lblSubStatus.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Binds the generic conversion to one schema's SCL class so it fits the parameterless delegate
    ''' stored in m_Schemas.
    ''' </summary>
    Private Sub Perform_conversion_1_4()
        Perform_conversion(Of SCL_Processor1_4.SCL)()
    End Sub

    Private Sub Perform_conversion_1_7()
        Perform_conversion(Of SCL_Processor1_7.SCL)()
    End Sub

    Private Sub Set_Background()

        ' Paints a vertical gradient at the form's size at construction time; resizing the form
        ' later does not repaint it.
        Dim bmpBG As New Bitmap(Me.Width, Me.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bmpBG)

        'First create a Rectangle with the size of the form
        Dim rect As New RectangleF(0, 0, Me.Size.Width, Me.Size.Height)

        'Possible here to create a gradient from top to bottom or from left to right direction
        Dim lgBrush As New System.Drawing.Drawing2D.LinearGradientBrush(rect, ProfessionalColors.ToolStripGradientBegin, ProfessionalColors.ToolStripGradientEnd, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        g.FillRectangle(lgBrush, rect)
        lgBrush.Dispose()
        g.Dispose()

        'Set the form's background
        Me.BackgroundImage = bmpBG
    End Sub

    Private Sub Process_command_line()

        ' Unrecognised arguments are ignored, and a repeated argument overwrites the earlier value
        ' of the same kind.
        If My.Application.CommandLineArgs.Count > 0 Then
            For Each sCmd In My.Application.CommandLineArgs
                If sCmd.ToUpper.StartsWith(CMD_ARG_HIDE_DIALOG) Then
                    m_Visible = False
                ElseIf sCmd.ToUpper.StartsWith(CMD_ARG_MCL_IN) Then
                    m_MCL_file = sCmd.Remove(0, CMD_ARG_MCL_IN.Length)
                ElseIf sCmd.ToUpper.StartsWith(CMD_ARG_ICD_IN) Then
                    m_ICD_file = sCmd.Remove(0, CMD_ARG_ICD_IN.Length)
                ElseIf sCmd.ToUpper.StartsWith(CMD_ARG_SCL_CLIENT_LNS_IN) Then
                    m_SCL_with_ClientLNs_file = sCmd.Remove(0, CMD_ARG_SCL_CLIENT_LNS_IN.Length)
                ElseIf sCmd.ToUpper.StartsWith(CMD_ARG_IED_NAME_IN) Then
                    m_IED_Name = sCmd.Remove(0, CMD_ARG_IED_NAME_IN.Length)
                ElseIf sCmd.ToUpper.StartsWith(CMD_ARG_SCL_OUT) Then
                    m_SCL_file = sCmd.Remove(0, CMD_ARG_SCL_OUT.Length)
                ElseIf sCmd.ToUpper.StartsWith(CMD_ARG_SCHEME) Then
                    m_SchemaVer = sCmd.Remove(0, CMD_ARG_SCHEME.Length)
                End If
            Next
        End If
    End Sub

    Private Function Validate_user_input() As Boolean

        ' Returns True only when the MCL, ICD and output SCL paths are all non-empty; the
        ' client-LN SCL and IED name are optional, and a True result makes Load skip the wizard.
        Dim bContinue As Boolean
        '>>>    Check for minimum required arguments.
        '>>>    SCL cannot reliably be inferred from MCL or ICD file - IED ambiguities can result from MCLs V1.6 ( MPAC-1174).
        '>>>    If no SCL is provided then ask for user input.
        If String.IsNullOrEmpty(m_MCL_file) OrElse
           String.IsNullOrEmpty(m_ICD_file) OrElse
           String.IsNullOrEmpty(m_SCL_file) Then
            bContinue = False
        Else
            bContinue = True
        End If

        Return bContinue
    End Function

    Private Sub Perform_conversion(Of T)()

        Try
            Dim encoder = New cMCB
            ' The SCL model is loaded from the ICD file, not from the client-LN SCL file.
            Dim scl_reader = New Reader(Of T)(m_ICD_file)            'Use 'F_ICD_file' to get ICD data if SCL file contains reference to it
            Dim mcl_reader = New cMCLData
            Dim info As New cIEDIdentification

            ' If decoding fails, the method returns without logging or writing output, so the
            ' warning flag stays False and the log is deleted.
            If Not encoder.DecodeMCLFromMCB(m_MCL_file, mcl_reader, info) Then
                Exit Sub
            End If

            For Each DA_definition In mcl_reader.Configurable_DA.Definitions
                ' A BOOLEAN value of "True" becomes "true".
                If DA_definition.Datatype = enumBaseDataType.BOOLEAN Then               'Ensure CFC boolean values are in lower case.
                    DA_definition.Value = DA_definition.Value.ToString.ToLower
                End If
            Next

            Dim scl_data = scl_reader.SCL_Data()

            '>>>    This is required to find the default dataset(s) which get added for LPHD/LLN0 upon import.
            Dim sclObj As New cSCL(m_ICD_file)                               'Use 'F_ICD_file' to get ICD data if SCL file contains reference to it
            ' The IED name comes from the decoded MCB identification, not from m_IED_Name.
            If sclObj.Get_configurable_Dataset_support(info.IEDName) Then
                '>>>    Remove the existing dataset(s) created upon LPHD/LLN0 import from ICD.
                '>>>    This is required to add a configurable dataset to an empty dataset list.
                Clear_All_DataSets(Of T)(scl_data, info.IEDName)
            End If

            '>>>    Export the MCL contents into the output SCL file.
            Patch_MCL_into_SCL(Of T)(mcl_reader, scl_data)

            Set_sub_status(My.Resources.SUB_STATUS_FINALISING)

            ' The writer is built only after all patches are applied, because it saves the
            ' scl_data object as it stands.
            Dim scl_writer = New Writer(Of T)(m_SCL_file, scl_data)
            scl_writer.Save()

            Threading.Thread.Sleep(500)

        Catch ex As Exception

            ' Any failure in decoding, patching or saving is logged and flags warnings, so the
            ' completion handler offers the log; the output file may then be missing or
            ' incomplete.
            Set_sub_status(My.Resources.SUB_STATUS_ERROR)
            m_LogStream.WriteLine(ex.ToString)
            m_AnyLogWarnings = True
            Threading.Thread.Sleep(500)

        End Try
    End Sub

    ''' <summary>
    ''' SCL is late-bound as Object so that one sequence of patch steps serves both schema classes;
    ''' the steps run in this order against the same object.
    ''' </summary>
    Private Sub Patch_MCL_into_SCL(Of SCL_Type)(ByVal MCL As cMCLData, ByRef SCL As Object)

        '>>>    Constrain export to valid path(s).
        Patch_SCL_Header(Of SCL_Type)(MCL, SCL)
        Patch_IED_Name(Of SCL_Type)(MCL, SCL)

        Patch_Communications(Of SCL_Type)(MCL, SCL)

        Patch_SNTP(Of SCL_Type)(MCL, SCL)

        Patch_Configurable_DA(Of SCL_Type)(MCL, SCL)

        Patch_Datasets(Of SCL_Type)(MCL, SCL)
        Patch_External_Binding(Of SCL_Type)(MCL, SCL)

        Patch_Publishing(Of SCL_Type)(MCL, SCL)

        Patch_ReportControlBlocks(Of SCL_Type)(MCL, SCL)
        ' Report control blocks are enabled only when a client-LN SCL file was supplied.
        If Not String.IsNullOrEmpty(m_SCL_with_ClientLNs_file) Then
            Patch_ReportControlBlock_RptEnabled(Of SCL_Type)(MCL.IEDDetails, MCL.CommunicationsConfig.APName, SCL)
        End If

    End Sub

    Private Function ShowPage1() As Wizard_Action

        ' The dialog is pre-filled with the current values, which are copied back only when the
        ' user does not cancel.
        Dim dlg_action As Wizard_Action = Wizard_Action.Cancel

        Dim w1 As New frmWizard1_Input(m_MCL_file, m_ICD_file, m_SCL_with_ClientLNs_file, m_IED_Name)
        w1.ShowDialog()

        If Not w1.Cancelled Then
            m_MCL_file = w1.MCLFile
            m_ICD_file = w1.ICDFile
            m_SCL_with_ClientLNs_file = w1.SCLFileWithClientLNs
            m_IED_Name = w1.IedName
            Return Wizard_Action.Move_next
        End If

        Return dlg_action
    End Function

    Private Function ShowPage2() As Wizard_Action

        Dim dlg_action As Wizard_Action = Wizard_Action.Cancel
        Dim schemas As New ArrayList

        For Each item In m_Schemas
            schemas.Add(item.Version)
        Next

        Dim w2 As New frmWizard2_Output(schemas, m_SCL_file, m_SchemaVer)
        w2.ShowDialog()

        ' Previous is checked before Cancelled, and on Previous the output path and schema are not
        ' taken from the dialog.
        If w2.Previous Then
            Return Wizard_Action.Move_previous
        Else
            If Not w2.Cancelled Then
                m_SCL_file = w2.SCLFile
                m_SchemaVer = w2.SchemaVersion

                dlg_action = Wizard_Action.Move_next
            End If
        End If

        Return dlg_action

    End Function

    Private Sub Patch_SCL_Header(Of SCL_Type)(ByVal MCL As cMCLData, ByRef SCL As Object)

        Set_sub_status(My.Resources.SUB_STATUS_EXPORTING_SCL_HEADER)

        Try
            Dim scl_id As String = MCL.IEDDetails.SCLID
            ' Only a trailing "(edited)" triggers the strip, which cuts at the first occurrence,
            ' so "A1(edited)" becomes "A1".
            If scl_id.EndsWith("(edited)") Then
                scl_id = scl_id.Substring(0, scl_id.IndexOf("(edited)"))
            End If

            Dim scl_version As String = MCL.IEDDetails.SCLVersion
            If scl_version.EndsWith("(edited)") Then
                scl_version = scl_version.Substring(0, scl_version.IndexOf("(edited)"))
            End If

            SCL.Header.Identifier = scl_id
            SCL.Header.Version = scl_version

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Patch_IED_Name(Of SCL_Type)(ByVal MCL As cMCLData, ByRef SCL As Object)

        Set_sub_status(My.Resources.SUB_STATUS_EXPORTING_IED_NAME)

        ' The schema-specific helper is chosen by the generic type and renames only the first IED;
        ' any other type throws, which Perform_conversion catches and logs.
        If GetType(SCL_Type) Is GetType(SCL_Processor1_4.SCL) Then
            SCL_Processor1_4.IED_Helper.Rename_device(SCL.IEDs(0), MCL.IEDDetails.IEDName)
        ElseIf GetType(SCL_Type) Is GetType(SCL_Processor1_7.SCL) Then
            SCL_Processor1_7.IED_Helper.Rename_device(SCL.IEDs(0), MCL.IEDDetails.IEDName)
        Else
            Throw New NotImplementedException("Passed schema version not supported...")
        End If

        ' Only the first connected access point of the first subnetwork is renamed, and only when
        ' both collections are present.
        If SCL.Communication.SubNetworks IsNot Nothing AndAlso SCL.Communication.SubNetworks(0).ConnectedAccessPoints IsNot Nothing Then
            SCL.Communication.SubNetworks(0).ConnectedAccessPoints(0).IEDName = MCL.IEDDetails.IEDName
        End If
    End Sub

End Class
