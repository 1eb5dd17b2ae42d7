Imports SCLLib
Imports MCLLib
Imports CommonsLib

Imports System.Configuration
Imports cFileHandlingApplicationSpecific
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

#Region "Saving configuration"


    Private Function AutomaticSaveEd2(ByVal saveFilePath As String) As Boolean
        Dim status As Boolean
        ' With no unsaved changes and a file already saved, the existing file is reused without
        ' prompting.
        If (GetDataChangeMarkerState() = False) AndAlso (String.IsNullOrEmpty(m_SavedFilename) = False) Then

            status = True
        Else
            ' When ShowMsgs is False the confirmation is skipped and the save proceeds silently.
            If (Me.ShowMsgs = False) OrElse (cApplicationMessageBox.Show(My.Resources.MSGBOX_AUTO_SAVE & vbNewLine & _
                                        My.Resources.MSGBOX_WISH_TO_CONTINUE, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes) Then
                ' A failed communication prevalidation aborts without saving.
                If PrevalidateCommunication(False) = True Then
                    status = SaveFileEd2(saveFilePath)
                Else
                    status = False
                End If
            Else
                status = False
            End If
        End If
        Return status
    End Function

    Private Function SaveFileEd2(ByVal saveFilePath As String) As Boolean
        Dim status As Boolean = False
        Try

            UpdateMCL_Manager()
            'cmanager--> m_MCLDataScratchPad
            Dim targetPath As String = If(String.IsNullOrEmpty(m_SavedFilename), saveFilePath, m_SavedFilename)

            ' ToUpper makes the check case-insensitive, so "template" is refused too. Nothing has
            ' been written at this point.
            If m_MCLDataScratchPad.IEDDetails.IEDName.ToUpper = "TEMPLATE" Then
                If Me.ShowMsgs Then
                    cApplicationMessageBox.Show(My.Resources.MSGBOX_NOSAVE_AS_IEDNAME_TEMPLATE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End If
            Dim oldFname As String = String.Empty
            ' When both names are set, the save goes to the source file name and the source is
            ' cleared. The previous saved path is kept so its folder can be removed once the save
            ' succeeds.
            If (String.IsNullOrEmpty(Me.m_SavedFilename) = False) _
                 AndAlso (String.IsNullOrEmpty(Me.m_SourceFilename) = False) Then
                oldFname = Me.m_SavedFilename
                Me.m_SavedFilename = m_SourceFilename
                targetPath = Me.m_SavedFilename
                Me.m_SourceFilename = String.Empty

            End If

            ' With VLANs configured, the interface addresses are reset to defaults before saving.
            If Me.m_MCLDataScratchPad.IEDDetails.VLANSupport = True AndAlso Me.m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigured = True Then
                ClearCommunicationsData()
            End If

            If (Me.CheckDatasetsInProcessBusPublishing = False) Then
                Return False
            End If

            Dim saveObj As cSaveConfiguration = New cSaveConfiguration(Me.MyParentControl, targetPath, _
                                         cSaveConfiguration.SAVEACTION.SAVE, _
                                         Me.m_MCLDataScratchPad, Me.m_IED, Me.MyParentControl.TheRecentFileList, _
                                         My.Resources.VALUE_SAVE & " '" & Me.Text & "' " & My.Resources.VALUE_AS_DOTS, m_Associated_ICD_file)
            ' m_Save holds the saver while Execute runs so its WithEvents handlers fire. Finally
            ' clears it.
            m_Save = saveObj
            saveObj.ShowMessages = Me.ShowMsgs

            saveObj.Execute()

            ' A save error is recorded even when a file name was also returned.
            If Not String.IsNullOrEmpty(saveObj.ErrorMessage) Then Me.ErrorMsgs.Add(saveObj.ErrorMessage)
            If Not String.IsNullOrEmpty(saveObj.SavedFilename) Then
                ' The change marker is captured before it is cleared for the new save.
                m_EditedFlagOnLoad = Me.GetDataChangeMarkerState
                SetDataChangeMarkerState(False)
                m_SavedFilename = saveObj.SavedFilename
                Me.Text = saveObj.ShortSavedFilename
                status = True
                'in case of save as we should delete temporary folder used as a sourcefilename
                If Not String.IsNullOrEmpty(oldFname) Then
                    ' This deletes the whole folder of the previous saved path, recursively. It
                    ' runs only after the save reported a file name.
                    System.IO.Directory.Delete(System.IO.Path.GetDirectoryName(oldFname), True)
                End If
            End If
            Return status
        Catch ex As Exception
            Dim errMsg As String
            errMsg = ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED
            Me.ErrorMsgs.Add(errMsg)
            If Me.ShowMsgs Then cApplicationMessageBox.Show(errMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            m_Save = Nothing
        End Try
        Return status
    End Function


    Private Sub mnuMain_File_SaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMain_File_SaveAs.Click
        Try
            If PrevalidateCommunication(True) = True Then
                '1.Update internal structure
                UpdateMCL_Manager() 'cmanager--> m_MCLDataScratchPad
                ' Edition1 data skips the template-name and dataset checks.
                If (m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1) Then
                    If (m_MCLDataScratchPad.IEDDetails.IEDName.ToUpper = "TEMPLATE") Then
                        cApplicationMessageBox.Show(My.Resources.MSGBOX_NOSAVE_AS_IEDNAME_TEMPLATE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return
                    End If
                    If (Me.CheckDatasetsInProcessBusPublishing() = False) Then Return
                End If
                Dim oldFname As String = String.Empty
                If (String.IsNullOrEmpty(Me.m_SavedFilename) = False) _
                     AndAlso (String.IsNullOrEmpty(Me.m_SourceFilename) = False) Then
                    oldFname = Me.m_SavedFilename
                    Me.m_SavedFilename = m_SourceFilename
                    Me.SourceFilename = String.Empty

                End If

                Dim saveObj As cSaveConfiguration = New cSaveConfiguration(Me.MyParentControl, m_SavedFilename, _
                            cSaveConfiguration.SAVEACTION.SAVEAS, _
                            Me.m_MCLDataScratchPad, Me.m_IED, Me.MyParentControl.TheRecentFileList, My.Resources.VALUE_SAVE & " '" & Me.Text & "' " & My.Resources.VALUE_AS_DOTS, m_Associated_ICD_file)
                m_Save = saveObj
                saveObj.Execute()
                If Not String.IsNullOrEmpty(saveObj.SavedFilename) Then

                    m_EditedFlagOnLoad = Me.GetDataChangeMarkerState
                    SetDataChangeMarkerState(False)
                    m_SavedFilename = saveObj.SavedFilename
                    Me.Text = saveObj.ShortSavedFilename

                    'in case of save as we we should delete temporary folder used as a sourcefilename
                    If Not String.IsNullOrEmpty(oldFname) Then
                        System.IO.Directory.Delete(System.IO.Path.GetDirectoryName(oldFname), True)
                    End If

                    ' For Edition2 the newly saved file becomes the associated ICD and the IED
                    ' file name used by later exports.
                    If m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_2 Then
                        m_Associated_ICD_file = m_SavedFilename
                        m_IED.Filename = m_SavedFilename
                    End If
                End If

            End If
        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
        m_Save = Nothing
    End Sub


    Private Sub ClearCommunicationsData()
        Dim commData As cCommsConfig
        commData = Me.m_MCLDataScratchPad.CommunicationsConfig

        ' A Nothing or empty VLAN array leaves that interface's addresses untouched. So does a
        ' missing address block.
        If (commData.VLANsConfigs IsNot Nothing) Then
            If (commData.VLANsConfigs.Length <> 0) AndAlso (commData.Addresses Is Nothing = False) Then
                commData.Addresses.IPAddress = cIPAddress.DefaultAddress
                commData.Addresses.Gateway = cIPAddress.DefaultAddress
                commData.Addresses.SubNetMask = cIPAddress.DefaultAddress
                If Not commData.Addresses.PortsAssigned Is Nothing Then
                    commData.Addresses.PortsAssigned = Nothing
                End If
                ' The interface control is reset too, so the form shows the cleared addresses.
                ethInterface1Control.SetDefaultControlState()
            End If
        End If
        If (commData.VLANsEth2Configs IsNot Nothing) Then
            If (commData.VLANsEth2Configs.Length <> 0) AndAlso (commData.AddrEth2 Is Nothing = False) Then
                commData.AddrEth2.IPAddress = cIPAddress.DefaultAddress
                commData.AddrEth2.Gateway = cIPAddress.DefaultAddress
                commData.AddrEth2.SubNetMask = cIPAddress.DefaultAddress
                If Not commData.AddrEth2.PortsAssigned Is Nothing Then
                    commData.AddrEth2.PortsAssigned = Nothing
                End If
                ethInterface2Control.SetDefaultControlState()
            End If
        End If
        commData = Nothing

    End Sub

    Private Sub mnuMain_Tools_ExportConfigSummary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMain_Tools_ExportConfigSummary.Click
        Try

            ' The edition setting is parsed as a number; values other than 1 or 2 export without
            ' saving. A non-numeric value throws and is reported by the handler.
            If CDbl(My.Settings.IEC_Edition) = 2 Then
                If AutomaticSaveEd2() = False Then
                    cApplicationMessageBox.Show(String.Format("{0} - {1}!", My.Resources.ERROR_CONF_NOT_SAVED, My.Resources.ExportConfigurationSummaryAborted), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
            ElseIf CDbl(My.Settings.IEC_Edition) = 1 Then
                If AutomaticSaveEd1() = False Then
                    cApplicationMessageBox.Show(String.Format("{0} - {1}!", My.Resources.ERROR_CONF_NOT_SAVED, My.Resources.ExportConfigurationSummaryAborted), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
            End If
            UpdateMCL_Manager() 'cmanager--> m_MCLDataScratchPad
            Dim targetPath As String = Show_export_XML_DialogBox()
            If Not String.IsNullOrEmpty(targetPath) Then

                Dim summaryMCLData As cMCLData
                summaryMCLData = New cMCLData
                ' The summary is written from the filtered data, not from the scratchpad itself.
                Call New cMCLFilter().FilterMCLData(Me.m_MCLDataScratchPad, summaryMCLData)
                Dim genSummary As cMCLSummary_XML = New cMCLSummary_XML
                ' The export format follows the data's edition, while the save above follows the
                ' edition setting.
                If (Me.m_MCLDataScratchPad.IEC_Ed = MCLLib.IEC_Edition.Edition_1) Then
                    Call genSummary.Execute(Me.m_IED, summaryMCLData, targetPath) 'Ed1
                Else
                    genSummary.Execute_Ed2(Me.m_IED, summaryMCLData, targetPath) 'Ed2
                End If

            End If
        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Both menu items share this handler; the export runs only after a successful save.
    ''' </summary>
    Private Sub mnuMain_Tools_ExportConfigSCL_Click(sender As Object, e As EventArgs) Handles mnuMain_Tools_ExportConfigSCL.Click, Export_IEDMenuStrip.Click
        If Me.SaveConfiguration(String.Empty) = True Then
            ExportConfiguration(String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Errors are always added to ErrorMsgs and shown only when ShowMsgs is set. An edition setting
    ''' other than 1 or 2 returns True without saving.
    ''' </summary>
    Public Function SaveConfiguration(ByVal saveFilePath As String) As Boolean

        If CDbl(My.Settings.IEC_Edition) = 2 Then
            If AutomaticSaveEd2(saveFilePath) = False Then
                Dim errMsg As String
                errMsg = String.Format("{0} - {1}!", My.Resources.ERROR_CONF_NOT_SAVED, My.Resources.ExportConfigurationAborted)
                Me.ErrorMsgs.Add(errMsg)
                If Me.ShowMsgs Then
                    cApplicationMessageBox.Show(errMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End If
        ElseIf CDbl(My.Settings.IEC_Edition) = 1 Then
            If AutomaticSaveEd1(saveFilePath) = False Then
                Dim errMsg As String
                errMsg = String.Format("{0} - {1}!", My.Resources.ERROR_CONF_NOT_SAVED, My.Resources.ExportConfigurationAborted)
                Me.ErrorMsgs.Add(errMsg)
                If Me.ShowMsgs Then
                    cApplicationMessageBox.Show(errMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End If
        End If
        Return True
    End Function

    Public Function ExportConfiguration(ByVal dstFilePath As String) As Boolean
        Dim mcbPath As String = String.Empty
        Dim errMsg As String = String.Empty
        Dim supportedVersions As New ArrayList

        ' Schema versions the exporter accepts; any other value forces the schema dialog.
        supportedVersions.Add("V1.4")
        supportedVersions.Add("V1.7")
        supportedVersions.Add("V03.1")
        supportedVersions.Add("V03.1-2011.02.22")

        Try
            If Me.m_MCLDataScratchPad.IEDDetails.IEDName.ToUpper = "TEMPLATE" And (Me.m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1) Then
                errMsg = "The file cannot be exported as the IED name is TEMPLATE"
                Me.ErrorMsgs.Add(errMsg)
                If (Me.ShowMsgs) Then
                    cApplicationMessageBox.Show(errMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End If

            ' The schema dialog is needed when the form's version differs from the setting or is
            ' not in the supported list. Silent callers just get an error.
            If (Me.m_SCL_Schema_ver <> My.Settings.SCL_SchemaVersion) Or (supportedVersions.Contains(Me.m_SCL_Schema_ver) = False) Then
                If Me.ShowMsgs = False Then
                    Me.ErrorMsgs.Add(String.Format("{0}.", My.Resources.REQ10_SchemaVersionNotSupported))
                    Return False
                Else
                    Dim superDialog As frmSchemaVersion = New frmSchemaVersion
                    Dim errorMsg As String
                    errorMsg = Me.m_SchemaErr

                    ' An error stored on the form is preferred. Otherwise the message is derived
                    ' from the setting: empty, supported but mismatched, or unsupported.
                    If String.IsNullOrEmpty(m_SchemaErr) Then
                        If (My.Settings.SCL_SchemaVersion = "") Then
                            errorMsg = "There is no Schema for Validation. "
                        Else
                            If supportedVersions.Contains(My.Settings.SCL_SchemaVersion) Then
                                errorMsg = "Some of Schema files removed " & "from Schema version " & My.Settings.SCL_SchemaVersion & "."
                            Else
                                errorMsg = "Schema version " & My.Settings.SCL_SchemaVersion & " is not supported."
                            End If
                        End If
                    End If
                    superDialog.SetErrorMessage(errorMsg & vbNewLine & My.Resources.DIALOG_SCHEMA_SELECTION)

                    If superDialog.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
                        Me.ErrorMsgs.Add("DialogResultSchemaVerSelection canceled")
                        Return False

                    Else

                        ' The chosen version applies only to this form's exports;
                        ' My.Settings.SCL_SchemaVersion is not changed.
                        Me.m_SCL_Schema_ver = superDialog.SchemaVersion
                    End If
                End If
            End If

            '1.Update internal structure
            UpdateMCL_Manager() 'cmanager--> m_MCLDataScratchPad

            Dim targetPath As String
            ' In silent mode the caller's path is used as is. An empty path, or a cancelled
            ' dialog, exports nothing.
            targetPath = If(Me.ShowMsgs, Show_export_SCL_DialogBox(), dstFilePath)


            If Not String.IsNullOrEmpty(targetPath) Then
                Me.MyParentControl.Refresh()
                ' Non-Edition1 data goes through SCLExportHelper. The menu items are enabled again
                ' whether or not it succeeds; the outer Finally restores the cursor and close state.
                If (m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1) Then
                    MyParentControl.SetWaitCursor(True)
                    Me.Export_IEDMenuStrip.Enabled = False
                    Me.mnuMain_Tools_ExportConfigSCL.Enabled = False
                    MyParentControl.SetCanClose(False)

                    Try
                        SCLExportHelper(Me.m_MCLDataScratchPad, targetPath)
                    Finally
                        Me.Export_IEDMenuStrip.Enabled = True
                        Me.mnuMain_Tools_ExportConfigSCL.Enabled = True
                    End Try
                Else
                    Dim filteredData As cMCLData = New cMCLData
                    Call New cMCLFilter().FilterMCLData(Me.m_MCLDataScratchPad, filteredData)

                    ' GetTempFileName creates an empty file, so it is deleted at once; File.Exists
                    ' below then shows only whether EncodeMCLToMCB actually wrote the file.
                    mcbPath = System.IO.Path.GetTempFileName
                    System.IO.File.Delete(mcbPath)


                    Call New cMCB().EncodeMCLToMCB(filteredData, Me.m_IED, mcbPath)


                    If System.IO.File.Exists(mcbPath) Then
                        ' The external exporter is resolved relative to the application's startup
                        ' folder.
                        Dim iidFilePath As String = System.IO.Path.Combine(Application.StartupPath, My.Resources.SCLExporter_path)


                        If System.IO.File.Exists(iidFilePath) Then

                            ' A stored source SCL file is reused for client logical nodes only
                            ' when it exists and is not an .ICD file. Otherwise the user is asked.
                            If Not String.IsNullOrEmpty(m_Source_SCL_filename) _
                              AndAlso (m_Source_SCL_filename.EndsWith(".ICD", StringComparison.InvariantCultureIgnoreCase) = False) _
                              AndAlso (System.IO.File.Exists(m_Source_SCL_filename) = True) Then

                                ' Shell with Wait True and timeout -1 blocks this thread until the
                                ' exporter process exits.
                                Shell(iidFilePath & " -MCL:""" & mcbPath & """ -ICD:""" & Me.m_Associated_ICD_file & """ -SCL:""" & targetPath & """ -SCL_CLIENT_LNS:""" & Me.m_Source_SCL_filename & """ -IEDNAME:""" & Me.m_Source_IED_Name & """ -SCHEMA:""" & Me.m_SCL_Schema_ver & """", AppWinStyle.NormalFocus, True, -1)
                            Else
                                ' With ShowMsgs False the prompt is skipped by AndAlso, so silent
                                ' exports always run without client logical nodes.
                                If ShowMsgs AndAlso (cApplicationMessageBox.Show(My.Resources.MSGBOX_COPY_CLIENTLNS, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes) Then
                                    Dim scl_Client_LNs As String = String.Empty

                                    Dim dlgScl As New OpenFileDialog
                                    dlgScl.Multiselect = False
                                    dlgScl.Title = My.Resources.TITLE_CHOOSE_SCL
                                    dlgScl.Filter = My.Resources.FILETYPE_SCD & " (scd)|*.scd|" & My.Resources.FILETYPE_CID & " (cid)|*.cid|" & My.Resources.FILETYPE_IID & " (iid)|*.iid"
                                    If (dlgScl.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
                                        scl_Client_LNs = dlgScl.FileName
                                        Dim attr As New CSupportFileExtension(scl_Client_LNs, CSupportFileExtension.OPERATION.OPEN, My.Settings.IEC_Edition)
                                        attr.Execute()
                                        If (attr.IsSupported = True) Then
                                            Dim iedName As String = String.Empty
                                            If OpenSubstationConfigFile(scl_Client_LNs, iedName) = Windows.Forms.DialogResult.OK AndAlso Not String.IsNullOrEmpty(iedName) Then
                                                Shell(iidFilePath & " -MCL:""" & mcbPath & """ -ICD:""" & Me.m_Associated_ICD_file & """ -SCL:""" & targetPath & """ -SCL_CLIENT_LNS:""" & scl_Client_LNs & """ -IEDNAME:""" & iedName & """ -SCHEMA:""" & Me.m_SCL_Schema_ver & """", AppWinStyle.NormalFocus, True, -1)
                                            End If
                                        Else
                                            errMsg = My.Resources.ERROR_UNSUPPORTED_FILE & " - " & scl_Client_LNs & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED
                                            Me.ErrorMsgs.Add(errMsg)
                                            If (Me.ShowMsgs) Then
                                                cApplicationMessageBox.Show(errMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            End If
                                        End If
                                    End If
                                Else
                                    Shell(iidFilePath & " -MCL:""" & mcbPath & """ -ICD:""" & Me.m_Associated_ICD_file & """ -SCL:""" & targetPath & """ -SCHEMA:""" & Me.m_SCL_Schema_ver & """", AppWinStyle.NormalFocus, True, -1)
                                End If
                            End If

                        Else
                            errMsg = My.Resources.ERROR_FATAL_IID_EXPORT
                            Me.ErrorMsgs.Add(errMsg)
                            If Me.ShowMsgs Then
                                cApplicationMessageBox.Show(errMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End If
                        End If
                        ' The target only exists if the exporter wrote it. If it is missing, no
                        ' transformation runs and no message is added.
                        If IO.File.Exists(targetPath) Then
                            Dim substationSclFilePath As String = String.Empty
                            Dim isSclSaved As Boolean = False
                            Try
                                ' The transformer gets TCMS by default and Relay when m_IsP30 is
                                ' set.
                                Dim sclFileType As Common.DeviceType = Common.DeviceType.TCMS
                                If (m_IsP30 = True) Then
                                    sclFileType = Common.DeviceType.Relay
                                End If
                                isSclSaved = SclMngWrapper.SclMngTransformer.ToPublic(targetPath, substationSclFilePath, Nothing, sclFileType)
                            Catch transfEx As SclMngWrapper.SclMngTransfromerException
                                ' On a failed transformation the untransformed export is deleted
                                ' so it is not left at the target. A failure to delete is ignored.
                                Try
                                    System.IO.File.Delete(targetPath)
                                Catch ex As Exception
                                End Try
                                errMsg = String.Concat(My.Resources.SclFileTransformationFailed, ".", vbNewLine, _
                                                       My.Resources.ERROR_OPERATION_TERMINATED)
                                Me.ErrorMsgs.Add(errMsg)
                                If Me.ShowMsgs Then
                                    cApplicationMessageBox.Show(errMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End If
                                Return False
                            Catch ex As Exception
                                Try
                                    System.IO.File.Delete(targetPath)
                                Catch
                                End Try
                                Trace.WriteLine(String.Format("SclMngTransformer.ToInternal() failed. Exception occured: {0}", ex.ToString()))
                                errMsg = String.Concat(My.Resources.PreparingFileToSclTransformationFailed, ".", vbNewLine, _
                                                       My.Resources.ERROR_OPERATION_TERMINATED)
                                Me.ErrorMsgs.Add(errMsg)
                                If Me.ShowMsgs Then
                                    cApplicationMessageBox.Show(errMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                End If
                                Return False
                            End Try

                            ' File.Copy does not overwrite, so the exporter's file is deleted
                            ' first. Then the transformed copy's whole folder is removed
                            ' recursively.
                            If isSclSaved Then
                                System.IO.File.Delete(targetPath)
                                System.IO.File.Copy(substationSclFilePath, targetPath)
                                System.IO.Directory.Delete(IO.Path.GetDirectoryName(substationSclFilePath), True)
                            End If
                        End If
                    End If

                End If
            End If
        Catch ex As Exception
            errMsg = ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED
            Me.ErrorMsgs.Add(errMsg)
            If Me.ShowMsgs Then
                cApplicationMessageBox.Show(errMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Finally
            'delete temporary mcb file 
            If Not String.IsNullOrEmpty(mcbPath) AndAlso System.IO.File.Exists(mcbPath) Then
                System.IO.File.Delete(mcbPath)
            End If
            ' The parent's status, cursor and close permission are reset even on the early
            ' template and schema returns.
            Me.MyParentControl.ResetStatus()
            Me.MyParentControl.SetWaitCursor(False)
            Me.MyParentControl.SetCanClose(True)
        End Try
        Return False
    End Function

    Private Function OpenSubstationConfigFile(pathToScl As String, ByRef IEDName As String) As System.Windows.Forms.DialogResult

        Dim conv As New ConvertSSD
        Dim scdExplorerDialog As frmSCDExplorer = Nothing

        Try
            ' The IED summary is built from the file as given. Schema validation below may run on
            ' a converted revision B copy.
            Dim xSCL2 As cSCL = New cSCL(pathToScl)


            frmMain.SetWaitCursor(True)
            frmMain.UpdatePrimaryStatus(My.Resources.STATUS_READING_MODEL_TEMPLATES)

            'validate
            Dim setValidSchema As String = String.Empty
            Dim setValidschemaError As String = String.Empty
            ' Revision A files are converted before schema validation. Only the local path
            ' changes; the caller's string is untouched.
            If conv.HasRevisionA(pathToScl) = True Then
                pathToScl = conv.Change2RevisionB(pathToScl)
            End If
            ' If validation fails and the user declines, no dialog is created and Abort is
            ' returned.
            If ValidateSCLFileAgainstSchema(pathToScl, setValidSchema, setValidschemaError) = True Then
                scdExplorerDialog = New frmSCDExplorer(xSCL2.GenerateIEDSummary(True), setValidSchema)
                scdExplorerDialog.StartPosition = FormStartPosition.CenterParent
                scdExplorerDialog.Text = "Select IED"
                If (scdExplorerDialog.PerformPreProcessing()) Then

                    frmMain.UpdatePrimaryStatus(My.Resources.STATUS_TEMPLATES_READ)
                    scdExplorerDialog.ShowDialog()
                    If (scdExplorerDialog.DialogResult = Windows.Forms.DialogResult.OK) Then

                        ' Only the first selected IED is used. An empty selection gives an empty
                        ' name, which the caller treats as "do not export".
                        If scdExplorerDialog.SelectedItems Is Nothing OrElse scdExplorerDialog.SelectedItems.Length = 0 Then
                            IEDName = String.Empty
                        Else
                            IEDName = scdExplorerDialog.SelectedItems(0)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            If Not scdExplorerDialog Is Nothing Then
                scdExplorerDialog.Close()
            End If
            ' The original exception is wrapped with only its message kept.
            Throw New Exception(My.Resources.ERROR_FATAL_OPEN_CONFIGURED_SCL & vbNewLine & ex.Message)
        Finally
            frmMain.ResetStatus()
            frmMain.SetWaitCursor(False)
        End Try

        ' DialogResult is still readable after Close. When preprocessing fails the dialog is never
        ' shown, so its unset result is returned.
        If Not scdExplorerDialog Is Nothing Then
            scdExplorerDialog.Close()
            Return scdExplorerDialog.DialogResult
        Else
            Return Windows.Forms.DialogResult.Abort
        End If

    End Function

    Private Function ValidateSCLFileAgainstSchema(ByVal filePathToValidate As String, _
                                                  Optional ByRef schemaVersion As String = "", _
                                                  Optional ByRef schemaError As String = "") As Boolean

        Dim isValid As Boolean = True
        ' The error is cleared first so a valid file never returns a stale reason.
        schemaError = String.Empty


        Dim validator As New cOpenFile.cValidate_schema(filePathToValidate)

        Call validator.Execute()
        isValid = validator.Is_valid_against_schema
        schemaVersion = validator.Schema_version
        schemaError = validator.Invalidity_reason
        Dim result As CheckState = Nothing
        If Not isValid Then

            ' The user may continue with an invalid file. Ticking the box turns off schema
            ' validation in the saved settings for later sessions.
            Dim dlgRes As DialogResult = cApplicationMessageBox.Show(validator.Invalidity_reason & vbNewLine & My.Resources.MSGBOX_WISH_TO_CONTINUE, _
                                                       MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                                                       My.Resources.MSGBOX_PREVENT_SCHEMA_CHECK, CheckState.Unchecked, result)
            If result = CheckState.Checked Then
                My.Settings.Options_Always_Validate_Against_Schema = False
                My.Settings.Save()
            End If
            ' Yes makes the file count as valid, but schemaError still holds the reason it failed.
            If dlgRes = Windows.Forms.DialogResult.Yes Then
                isValid = True
            End If
        End If

        Return isValid
    End Function

    Private Sub mnuMain_Device_Validate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMain_Device_Validate.Click, tbrToolBar_Validate.Click
        Me.MyParentControl.SetWaitCursor(True)

        Try
            ' Validation runs only after communication prevalidation passes. The IED node is then
            ' selected by name when found.
            If Me.PrevalidateCommunication(True) = True Then
                'make sure IED is validated and update menus
                Me.ctlValidation_Validation_required()
                Dim iedNode As TreeNode = Me.Find_Browser_treeview_Node(tvPages.Nodes, Me.m_MCLDataScratchPad.IEDDetails.IEDName, True)
                'select IED node
                If iedNode IsNot Nothing Then
                    iedNode.EnsureVisible()
                    Me.tvPages.SelectedNode = iedNode
                End If
            End If

        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.tbrToolBar_Validate.Enabled = False
            Me.tbrToolBar_Validate.Enabled = True
            MyParentControl.SetWaitCursor(False)
        End Try
    End Sub

#End Region

End Class
