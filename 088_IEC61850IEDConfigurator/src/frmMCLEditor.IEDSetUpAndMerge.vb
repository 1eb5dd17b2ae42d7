Imports System.Drawing
Imports System.Security
Imports System.Windows.Forms
Imports MCLLib
Imports SCLLib

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

#Region "Controls"

#End Region

#Region "Public controls and values"

#End Region

#Region "Constants"

#End Region

#Region "Private control variables"

#End Region

#Region "Private properties"
    Private Sub UpdateSCLVersionEditAttribute()
        Dim sMCLfilename As String = m_IED.Filename
        ' Once the configuration has been saved, the saved MCL name decides the case instead of
        ' the IED's source file.
        If Not String.IsNullOrEmpty(m_SavedFilename) Then sMCLfilename = m_SavedFilename

        ' The comparison is on upper case, so ".mcl" matches ".MCL". A file with no extension
        ' falls to Case Else.
        Dim sExt As String = IO.Path.GetExtension(sMCLfilename).ToUpperInvariant
        Select Case sExt
            Case ".MCL"
                If GetDataChangeMarkerState() Or m_EditedFlagOnLoad Then
                    ' The version is padded to 20 characters before the flag. "2.1" gets 17 spaces
                    ' and then "(edited)", 28 characters in total. A version of 20 or more
                    ' characters gets the flag directly.
                    Do While m_MCLDataScratchPad.IEDDetails.SCLVersion.Length < MCL_EDITED_MAXTEXTLENGTH
                        m_MCLDataScratchPad.IEDDetails.SCLVersion &= " "
                    Loop
                    m_MCLDataScratchPad.IEDDetails.SCLVersion &= MCL_EDITED_FLAG_FOR_VERSION_ID
                End If
            Case ".ICD"
                ' no attribute 
            Case Else
                ' SCD
                If m_ChangeIsSCDRelated Then ' Then apply edited flag only if eively edit is within current MCL version, not for addtional MCL in SCD that is not open
                    Do While m_MCLDataScratchPad.IEDDetails.SCLVersion.Length < MCL_EDITED_MAXTEXTLENGTH
                        m_MCLDataScratchPad.IEDDetails.SCLVersion &= " "
                    Loop
                    m_MCLDataScratchPad.IEDDetails.SCLVersion &= MCL_EDITED_FLAG_FOR_VERSION_ID
                End If
        End Select

        ' space out to some extent to make it easier to see

    End Sub

    ''' <summary>
    ''' Get parent form pointer as IMainForm 
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Private ReadOnly Property MyParentControl() As IMainForm
        Get
            ' Uses MdiParent for an MDI child, otherwise Parent. A parent that is set but does not
            ' implement IMainForm makes the cast throw.
            Return CType(IIf(Me.IsMdiChild, Me.MdiParent, Me.Parent), IMainForm)
        End Get
    End Property

#End Region

#Region "Set up code for IED"

    ''' <summary>
    ''' Finds the ICD template associated with this MCL, showing the template dialog box if needed
    ''' </summary>
    ''' <returns>The template filename, or an empty string if none was selected</returns>
    Private Function Get_associated_ICD_Filename(ByVal Template_title As String, ByVal UniqueID As String, _
                                                 Optional ByRef Dialog_Shown As Boolean = False, _
                                                 Optional ByRef Dialog_cancelled As Boolean = False) As String
        Dim sFilename As String
        Dim oNewMCL As New frmNewMCL(UniqueID)

        oNewMCL.OpenedSCDFileFolder = OriginalSCDFileFolder
        oNewMCL.FpnTemplateVersionToFind = m_IED.FpnTemplateVersion

        ' False means the template is taken without asking. True means the dialog is needed, and
        ' it is shown only when ShowMsgs is set.
        If Not oNewMCL.PerformPreProcessing() Then
            Dialog_Shown = False
            Dialog_cancelled = False
            sFilename = oNewMCL.Template_filename
        ElseIf ShowMsgs Then
            If Not String.IsNullOrEmpty(Template_title) Then oNewMCL.Set_title(Template_title)
            DirectCast(oNewMCL, Form).ShowDialog()
            Dialog_Shown = True
            Dialog_cancelled = oNewMCL.Cancelled
            If Not oNewMCL.Cancelled Then
                sFilename = oNewMCL.Template_filename
            Else
                sFilename = String.Empty
            End If
        Else
            ' Neither ByRef flag is written on this path, so callers must initialise them.
            sFilename = String.Empty
        End If

        oNewMCL.Dispose()
        Return sFilename
    End Function

    ''' <summary>
    ''' Gets the schema version of an SCL file
    ''' </summary>
    ''' <returns>The schema version, or an empty string if the file is not valid against the schema</returns>
    Private Function Get_SCL_Schema_Version(ByVal SCL_File As String, Optional ByRef pSchemaErr As String = "") As String
        ' Cleared first so a reason left from an earlier call is not returned for an empty
        ' filename.
        pSchemaErr = ""
        Dim sVersion As String

        If String.IsNullOrEmpty(SCL_File) Then
            sVersion = String.Empty
        Else
            Dim oValidate As New cOpenFile.cValidate_schema(SCL_File)
            oValidate.Execute()
            ' The reason is copied even for a valid file. Callers should test the returned
            ' version, not the reason.
            pSchemaErr = oValidate.Invalidity_reason
            If oValidate.Is_valid_against_schema Then
                sVersion = oValidate.Schema_version
            Else
                sVersion = String.Empty
            End If
        End If

        Return sVersion
    End Function

    ''' <summary>
    ''' Handles detecting the best ICD template associated with this MCL
    ''' </summary>
    ''' <returns>True if some form of error occurred or the user cancelled
    ''' the dialog box</returns>
    Private Function DetermineCapability() As Boolean
        Dim bError As Boolean = False

        Dim sMsg As String = String.Empty

        '************* Step 1. Determine associated ICD ********************
        Dim sICDFilename As String
        Dim bDialogShown As Boolean
        Dim bDialogCancelled As Boolean

        sICDFilename = Get_associated_ICD_Filename(My.Resources.MERGE_CONFIGURATION_TITLE, m_MCLDataScratchPad.IEDDetails.UniqueID, bDialogShown, bDialogCancelled)

        If Not String.IsNullOrEmpty(sICDFilename) Then
            Dim oSCL As New SCLLib.cSCL(sICDFilename)
            ' Only the first IED summarised from the template is used for the capability and for
            ' the filenames below.
            Dim aTemplates() As cIEDIdentification = oSCL.GenerateIEDSummary

            Dim oMCL As New MCLLib.cMCL(sICDFilename)
            AddHandler oMCL.StatusMessage, AddressOf MyParentControl.UpdateSecondaryStatus
            Dim MCLTemplate As MCLLib.cMCLData

            MCLTemplate = oMCL.GenerateMCLFromSCL(aTemplates(0))

            ' From here on both the source and the associated filename name the ICD.
            m_Source_SCL_filename = aTemplates(0).Filename  ' MCL file uses ICD because capability unknown
            m_Associated_ICD_file = aTemplates(0).Filename

            sMsg = MergeMCLDataStructures(m_IED, m_MCLDataScratchPad, aTemplates(0), MCLTemplate)

            If Not String.IsNullOrEmpty(sMsg) Then
                cApplicationMessageBox.Show(String.Format("{0}.{1}{2}.", My.Resources.ERROR_PROBLEM_WITH_MERGING_CAPABILITIES, vbNewLine, sMsg), _
                                            MessageBoxButtons.OK, MessageBoxIcon.Error)
                bError = True
            End If

        End If

        Dim State As CheckState

        ' VB binds And tighter than Or, so this reads as "cancelled, or shown with no template
        ' chosen". A template found by preprocessing without the dialog never reaches this prompt.
        If bDialogCancelled Or bDialogShown And String.IsNullOrEmpty(sICDFilename) Then
            ' Once the box is ticked and Yes chosen, the prompt never appears again and the editor
            ' opens restricted without asking.
            If Not My.Settings.Always_Open_For_Restricted_Editing_MsgBox Then
                Dim dr As DialogResult = _
                    cApplicationMessageBox.Show(My.Resources.MSGBOX_OPEN_FOR_RESTRICTED_EDITING, MessageBoxButtons.YesNo, MessageBoxIcon.Question, My.Resources.MSGBOX_ALWAYS_RESTRICTED_EDITING_WHEN_NO_TEMPLATE_FOUND, CheckState.Unchecked, State)
                ' The choice is remembered only for a tick with Yes; a tick with No is not saved.
                If State = CheckState.Checked And dr = DialogResult.Yes Then
                    My.Settings.Always_Open_For_Restricted_Editing_MsgBox = True
                    My.Settings.Save()
                End If
                ' No sets bError so the caller treats the open as failed. Yes keeps whatever the
                ' merge returned.
                If dr = DialogResult.No Then bError = True
            End If
        End If

        Return bError
    End Function

    ''' <summary>Merge data by finding the corresponding elements in the template and copying the relevant information
    '   This routine MUST be  called prior to SetndMCLDataToSCL()
    '   because it initialises the IED structure.
    '   Any structure not found in the ICD is removed from the Scratchpad MCL so is lost.
    '   cIEDData object is assumed to be initialised to Nothing
    ''' </summary>
    Private Function MergeMCLDataStructures(ByRef MyIED As cIEDIdentification _
                                , ByRef MyMCLData As cMCLData _
                                , TemplateIED As cIEDIdentification _
                                , TemplateMCLData As cMCLData) As String

        Dim sWarningMsg As String = My.Resources.WARNING_MCL_MERGE_INTRO
        Dim bWarningMsgDisplayed As Boolean = False
        Dim sErrorMsg As String = String.Empty

        '************* Step 0 General Settings  ***********************
        ' needed to avoid default entries in combo box not from the ICD
        '
        MyIED.APDescription = TemplateIED.APDescription
        MyIED.ConfigRev = TemplateIED.ConfigRev
        MyIED.IEDDescription = TemplateIED.IEDDescription
        MyIED.IEDType = TemplateIED.IEDType 'Configure the current object to load all the settings
        MyMCLData.IEDDetails.UniqueID = TemplateMCLData.IEDDetails.UniqueID
        ' IEC_Ed always comes from the template, so edits to it here are lost on merge.
        MyMCLData.IEC_Ed = TemplateMCLData.IEC_Ed 'Take IEC_Ed from template MCL as dialog box to set
        '  it out of scope, so cannot be change here.


        'Assume that unless CommunicationsAddressing() set something to NOT allowed, it's allowed
        '               as now content is validated anyway (in section 2)
        MyIED.ModelNumbers = TemplateIED.ModelNumbers.Clone
        MyMCLData.Version = TemplateMCLData.Version.Clone

        ' Names already set in the MCL are kept; the template fills only empty ones. The IED then
        ' mirrors the result.
        If String.IsNullOrEmpty(MyMCLData.CommunicationsConfig.APName) Then MyMCLData.CommunicationsConfig.APName = TemplateMCLData.CommunicationsConfig.APName
        If String.IsNullOrEmpty(MyMCLData.CommunicationsConfig.Subnetwork_name) Then MyMCLData.CommunicationsConfig.Subnetwork_name = TemplateMCLData.CommunicationsConfig.Subnetwork_name
        MyIED.APName = MyMCLData.CommunicationsConfig.APName
        MyIED.SubNetworkName = MyMCLData.CommunicationsConfig.Subnetwork_name

        'Recover values from con veniooence values for default media
        ' This should be done by MCL file to allow for change to default Media when that acually happens
        If Not MyMCLData.CommunicationsConfig.DefaultMedia_Present _
            AndAlso TemplateMCLData.CommunicationsConfig.DefaultMedia_Present Then
            MyMCLData.CommunicationsConfig.DefaultMedia = TemplateMCLData.CommunicationsConfig.DefaultMedia
        End If

        '************* Step 2. Mark capability for each feature as evident by ICD file  ***********************


        '************* Step 2.1. Mark support for N_SNTP servers  ***********************
        If TemplateMCLData.SNTPConfig.SNTPServers.Length < MyMCLData.SNTPConfig.SNTPServers.Length Then
            sErrorMsg = My.Resources.ERROR_SNTP_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE
        End If

        'If the MCL allows for more SNTP serevrs than the SCL/template, then added to array (but of null);
        'This will later mark as not allowed any controls included in the supplied MCL are not allowed in the SCL
        If TemplateMCLData.SNTPConfig.SNTPServers.Length > MyMCLData.SNTPConfig.SNTPServers.Length Then
            'Resize the array to be the same as the allocated one
            Dim Temp(-1) As MCLLib.cSNTPServer
            Temp = TemplateMCLData.SNTPConfig.SNTPServers.Clone
            Dim i As Integer = 0

            ' Servers are matched by position, not content. With 4 template servers and 2 in the
            ' MCL, slots 0 and 1 hold clones of the MCL servers and slots 2 and 3 keep the
            ' template entries.
            For Each Server As MCLLib.cSNTPServer In MyMCLData.SNTPConfig.SNTPServers
                Temp(i) = DirectCast(Server.Clone, MCLLib.cSNTPServer)
                i += 1
            Next

            Array.Resize(MyMCLData.SNTPConfig.SNTPServers, 0) ' to free memory
            MyMCLData.SNTPConfig.SNTPServers = Temp.Clone
        End If


        '************* Step 2.2. Mark configurable reporting/publishing elements  as per template ***********************
        ' expanded here to include everything that might have been missed.
        If TemplateMCLData.Publishing.Services.Length < MyMCLData.Publishing.Services.Length Then
            sErrorMsg = My.Resources.ERROR_PUBLISHING_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE
        End If

        ' publishing
        If TemplateMCLData.Publishing.Configurable_datasets <> MyMCLData.Publishing.Configurable_datasets Then
            ' The template value always wins. A warning is added only when the MCL had True and
            ' the template False.
            If MyMCLData.Publishing.Configurable_datasets Then
                sWarningMsg &= My.Resources.WARNING_MERGE_GCB_DATSET_MCL_SUPPORTED
                bWarningMsgDisplayed = True
            End If
            MyMCLData.Publishing.Configurable_datasets = TemplateMCLData.Publishing.Configurable_datasets
        End If


        'Now update IDs for pubising and sets all GCB are included, any that
        '   is not incuded in the capability are excluded .
        If TemplateMCLData.Publishing.Services.Length > MyMCLData.Publishing.Services.Length Then
            'Resize Publishing information if the MCL file extends the services provided by
            ' the original template. Allow more memory to be allocated.
            Dim Temp(-1) As cService
            Temp = TemplateMCLData.Publishing.Services.Clone
            For Each T As cService In Temp ' Update GoID etc from template file
                ' Only a leading "TEMPLATE" is replaced. For example, GoID "TEMPLATEgcb01" with
                ' IEDName "Bay1" becomes "Bay1gcb01".
                If T.GoID.StartsWith("TEMPLATE") Then T.GoID = MyMCLData.IEDDetails.IEDName & T.GoID.Substring("TEMPLATE".Length)
                If T.DataSet.StartsWith("TEMPLATE") Then T.DataSet = MyMCLData.IEDDetails.IEDName & T.DataSet.Substring("TEMPLATE".Length)
            Next

            ' An MCL service replaces the template slot with the same GCBName as a whole, so its
            ' own GoID and DataSet are kept. MCL services whose name is not in the template are
            ' dropped.
            For Each M As cService In MyMCLData.Publishing.Services ' Copy information from current data source to template structure where data exists
                Dim i As Integer = 0
                For Each T As cService In Temp
                    If String.Equals(T.GCBName, M.GCBName) Then
                        Temp(i) = DirectCast(M.Clone, cService)
                        Exit For
                    End If
                    i += 1
                Next
            Next
            Array.Resize(MyMCLData.Publishing.Services, 0) ' to free memory
            MyMCLData.Publishing.Services = Temp.Clone
        End If
        ' end of copying services

        '************* Step 2.3. Mark EXTREF's supported as per template ***********************
        If TemplateMCLData.ExternalBinding.Mapped_signals.Length < MyMCLData.ExternalBinding.Mapped_signals.Length Then
            ' sErrorMsg is overwritten, not appended. Only the last mismatch found is returned:
            ' RCB beats EXTREF, EXTREF beats publishing, and publishing beats SNTP.
            sErrorMsg = My.Resources.ERROR_EXTREF_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE
        End If

        If TemplateMCLData.ExternalBinding.Mapped_signals.Length > MyMCLData.ExternalBinding.Mapped_signals.Length Then
            'Resize Publishing information if the MCL file extends the services provided by
            ' the original template. Allow more memory to be allocated.
            Dim Temp(-1) As cSignal
            Temp = TemplateMCLData.ExternalBinding.Mapped_signals.Clone

            ' Signals are matched on DestPath. MCL signals with no template match are dropped.
            For Each M As cSignal In MyMCLData.ExternalBinding.Mapped_signals ' Copy information from current data source to template structure where data exists
                Dim i As Integer = 0
                For Each T As cSignal In Temp
                    If String.Equals(T.DestPath, M.DestPath) Then
                        ' The template's DestPath_FC is kept aside so it can be restored when the
                        ' MCL signal carries none.
                        Dim h As String = Temp(i).DestPath_FC
                        Temp(i) = DirectCast(M.Clone, cSignal)
                        ' The MCL FC wins when set. If it is empty and the template has "ST", the
                        ' slot ends with "ST".
                        If Not String.IsNullOrEmpty(Temp(i).DestPath_FC) Then Exit For
                        Temp(i).DestPath_FC = h
                        Exit For
                    End If
                    i += 1
                Next
            Next
            Array.Resize(MyMCLData.ExternalBinding.Mapped_signals, 0) ' to free memory
            MyMCLData.ExternalBinding.Mapped_signals = Temp.Clone
        End If
        ' end of copying signals

        '************* Step 2.4. Mark whether datasets configurable as per template ***********************
        MyMCLData.Dataset.Max_supported = TemplateMCLData.Dataset.Max_supported
        '               as now content is validated anyway (in section 2)

        If TemplateMCLData.Dataset.Are_configurable <> MyMCLData.Dataset.Are_configurable Then
            If MyMCLData.Dataset.Are_configurable Then
                sWarningMsg &= My.Resources.WARNING_MERGE_DATASET_MCL_SUPPORTED
                bWarningMsgDisplayed = True
            End If
            MyMCLData.Dataset.Are_configurable = TemplateMCLData.Dataset.Are_configurable
        End If

        ' Clearing before the copy below means a non-configurable dataset section ends with
        ' exactly the template's definitions, or none if the template has none.
        If Not MyMCLData.Dataset.Are_configurable _
            AndAlso MyMCLData.Dataset.Definitions.Length > 0 Then
            Array.Resize(MyMCLData.Dataset.Definitions, 0)
        End If

        If Not MyMCLData.Dataset.Are_configurable _
            AndAlso TemplateMCLData.Dataset.Definitions.Length > 0 Then
            MyMCLData.Dataset.Definitions = TemplateMCLData.Dataset.Definitions.Clone
        End If

        '************* Step 2.5. Mark whether RCB configurable as per template and update constsraints etc ***********************
        '               Note that this is then updated during processing to mark those that are
        '               included n the included IED.
        If TemplateMCLData.ReportControlBlock.Are_configurable <> MyMCLData.ReportControlBlock.Are_configurable Then
            If MyMCLData.ReportControlBlock.Are_configurable Then
                sWarningMsg &= My.Resources.WARNING_MERGE_RCB_MCL_SUPPORTED
                bWarningMsgDisplayed = True
            End If
            MyMCLData.ReportControlBlock.Are_configurable = TemplateMCLData.ReportControlBlock.Are_configurable
        End If

        ' Once the definitions are cleared, the length check below takes every template RCB.
        If Not MyMCLData.ReportControlBlock.Are_configurable _
            AndAlso MyMCLData.ReportControlBlock.Definitions.Length > 0 Then
            Array.Resize(MyMCLData.ReportControlBlock.Definitions, 0)
        End If

        'Detect if the MCL file contains information that is not supported by the template file used to controlled the MCL file.
        If TemplateMCLData.ReportControlBlock.Definitions.Length < MyMCLData.ReportControlBlock.Definitions.Length Then
            sErrorMsg = My.Resources.ERROR_RCB_CAPABILITIES_DIFFER_FROM_TEMPLATE_FILE
        End If

        If TemplateMCLData.ReportControlBlock.Definitions.Length > MyMCLData.ReportControlBlock.Definitions.Length Then
            Dim Temp(-1) As cReport_Control_Block
            Temp = TemplateMCLData.ReportControlBlock.Definitions.Clone

            For Each RCB As cReport_Control_Block In Temp
                ' Template RCBs start with no dataset and ConfRev 0. A matching MCL block by
                ' SCL_Name replaces them whole.
                RCB.Dataset = String.Empty
                RCB.ConfRev = 0
                If RCB.Report_id.StartsWith("TEMPLATE") Then RCB.Report_id = MyMCLData.IEDDetails.IEDName & RCB.Report_id.Substring("TEMPLATE".Length)
            Next

            For Each RCB As cReport_Control_Block In MyMCLData.ReportControlBlock.Definitions ' Copy information from current data source to template structure where data exists
                Dim i As Integer = 0
                For Each Service As cReport_Control_Block In Temp
                    If String.Equals(RCB.SCL_Name, Service.SCL_Name) Then
                        ' FilterTrgOps and FilterOptFields must run before Temp(i) is replaced,
                        ' because the template entry in Temp(i) is the base. Any trigger option or
                        ' optional field the template leaves as Nothing is cleared in the MCL
                        ' block, and that block is then cloned into the slot.
                        FilterTrgOps(RCB.Trigger_options, Temp(i).Trigger_options)
                        FilterOptFields(RCB.Option_fields, Temp(i).Option_fields)
                        Temp(i) = DirectCast(RCB.Clone, cReport_Control_Block)
                        Exit For
                    End If
                    i += 1
                Next
            Next
            Array.Resize(MyMCLData.ReportControlBlock.Definitions, 0) ' to free memory
            MyMCLData.ReportControlBlock.Definitions = Temp.Clone
        End If

        '************* Step 2.6. Copy control object for IED if undefined ready for user to check and update ***********************
        If MyMCLData.Control_objects Is Nothing OrElse MyMCLData.Control_objects.Definitions.Length < 1 Then
            MyMCLData.Control_objects = TemplateMCLData.Control_objects.Clone
        End If

        '************* Step 2.7. Copy measurement objects for IED if undefined ready for user to check and update ***********************
        If MyMCLData.Measurements Is Nothing OrElse MyMCLData.Measurements.Definitions.Length < 1 Then
            MyMCLData.Measurements = TemplateMCLData.Measurements.Clone
        End If

        '************* Step 2.8. Copy new parameters for IED ready for user to check and update ***********************
        ' note for the IED this could replace parameters when constraints have changed, or have data from earlier version so can deleted

        ' creates empty array to store entries
        Dim ExistingMCLDA(-1) As cConf_DA
        ' Processes all M

        For Each DA As cConf_DA In MyMCLData.Configurable_DA.Definitions
            Dim Extant As Boolean = False
            For Each Ctrl As cControl_object In MyMCLData.Control_objects.Definitions
                If String.Equals(DA.MMS_ObjRef, Ctrl.ctlModel.MMS_ObjRef) Then
                    ' With PreserveEnum True and RestrictEnumName False, the object takes
                    ' everything from the DA except its enum definition, which it keeps.
                    CopyConfDA(Ctrl.ctlModel, DA, True, False)
                    Extant = True
                    Exit For
                ElseIf String.Equals(DA.MMS_ObjRef, Ctrl.sboTimeout.MMS_ObjRef) Then
                    CopyConfDA(Ctrl.sboTimeout, DA, True, False)
                    Extant = True
                    Exit For
                End If
            Next

            ' check if it is a measured value data
            If Not Extant Then
                For Each M As cMeas_object In MyMCLData.Measurements.Definitions
                    If DA.MMS_ObjRef.Equals(M.Deadband.MMS_ObjRef) Then
                        CopyConfDA(M.Deadband, DA, True, False)
                        Extant = True
                        Exit For
                    End If
                    If DA.MMS_ObjRef.Equals(M.Range_max.MMS_ObjRef) Then
                        CopyConfDA(M.Range_max, DA, True, False)
                        Extant = True
                        Exit For
                    End If
                    If DA.MMS_ObjRef.Equals(M.Range_min.MMS_ObjRef) Then
                        CopyConfDA(M.Range_min, DA, True, False)
                        Extant = True
                        Exit For
                    End If
                    If DA.MMS_ObjRef.Equals(M.Multiplier.MMS_ObjRef) Then
                        CopyConfDA(M.Multiplier, DA, True, False)
                        Extant = True
                        Exit For
                    End If
                Next
            End If

            ' if not objectr or measured value update settings
            If Not Extant Then
                Array.Resize(ExistingMCLDA, ExistingMCLDA.Length + 1)
                ExistingMCLDA(ExistingMCLDA.Length - 1) = DirectCast(DA.Clone, cConf_DA)
            End If
        Next

        MyMCLData.Configurable_DA.Definitions = ExistingMCLDA.Clone

        'Retain user settings for these if possible. THy can lose data if
        ' no longer configurable as IED changes, but there is a good chance
        ' that the user wants this to be preserved when the IED does not change.
        For Each TemplateDA As cConf_DA In TemplateMCLData.Configurable_DA.Definitions
            For Each MCL_DA As cConf_DA In MyMCLData.Configurable_DA.Definitions
                If MCL_DA.MMS_ObjRef.Equals(TemplateDA.MMS_ObjRef) Then
                    ' This writes into the template's own DA objects before they are cloned.
                    TemplateDA.Value = MCL_DA.Value
                    Exit For
                End If
            Next
        Next
        MyMCLData.Configurable_DA = DirectCast(TemplateMCLData.Configurable_DA.Clone, cConfDA_configurations)

        ' if warning messages display then show pop up on new page
        If bWarningMsgDisplayed AndAlso String.IsNullOrEmpty(sErrorMsg) Then
            cApplicationMessageBox.Show(sWarningMsg, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Return sErrorMsg

    End Function

    Private Sub FilterTrgOps(trgOps As cReport_Trig_ops, baseTrgOps As cReport_Trig_ops)

        If baseTrgOps.Data_change Is Nothing Then
            trgOps.Data_change = Nothing
        End If

        If baseTrgOps.Data_update Is Nothing Then
            trgOps.Data_update = Nothing
        End If

        If baseTrgOps.General_interrogation Is Nothing Then
            trgOps.General_interrogation = Nothing
        End If

        If baseTrgOps.Integrity_period Is Nothing Then
            trgOps.Integrity_period = Nothing
        End If

        If baseTrgOps.Quality_change Is Nothing Then
            trgOps.Quality_change = Nothing
        End If

    End Sub

    Private Sub FilterOptFields(optFields As cReport_Opt_fields, baseOptFields As cReport_Opt_fields)

        If baseOptFields.Buffer_overflow_included Is Nothing Then
            optFields.Buffer_overflow_included = Nothing
        End If

        If baseOptFields.Config_revision_included Is Nothing Then
            optFields.Config_revision_included = Nothing
        End If

        If baseOptFields.DataRef_included Is Nothing Then
            optFields.DataRef_included = Nothing
        End If
        If baseOptFields.Dataset_included Is Nothing Then
            optFields.Dataset_included = Nothing
        End If
        If baseOptFields.EntryID_included Is Nothing Then
            optFields.EntryID_included = Nothing
        End If
        If baseOptFields.Reason_code_included Is Nothing Then
            optFields.Reason_code_included = Nothing
        End If
        If baseOptFields.Seq_num_included Is Nothing Then
            optFields.Seq_num_included = Nothing
        End If
        If baseOptFields.Timestamp_included Is Nothing Then
            optFields.Timestamp_included = Nothing
        End If
    End Sub

    Private Sub CopyConfDA(ByRef Dest As cConf_DA, ByRef Src As cConf_DA, PreserveEnum As Boolean, RestrictEnumName As Boolean)
        Dim Old As cConf_DA = DirectCast(Dest.Clone, cConf_DA)
        Dest = DirectCast(Src.Clone, cConf_DA)

        ' Dest always becomes a clone of Src. Its old enum definition is put back when
        ' PreserveEnum is set, unless RestrictEnumName is set and the associated enum names
        ' differ.
        If PreserveEnum AndAlso Not (RestrictEnumName And Not Dest.Associated_enum.Equals(Old.Associated_enum)) Then
            Dest.Enum_definition = DirectCast(Old.Enum_definition.Clone, cConf_DA.cEnumValues)
        End If
    End Sub


#End Region

#Region "Public event handlers for IED"

    ''' <summary>
    ''' Convert seconds to mins rounding to nearest min
    ''' </summary>
    ''' <param name="Value">Value provides the time in seconds</param>
    ''' <returns>The value in minutes, rounded to the nearest minute</returns>
    ''' <remarks>Transmis is ver in seconds but displayed in mins</remarks>
    Private Function ConvertSecsToMinsAndRound(Value As Decimal) As Decimal
        ' Math.Round on Decimal rounds halves to even. 90 s becomes 1.5 and then 2 min; 150 s
        ' becomes 2.5 and then 2 min; 30 s becomes 0. A round trip through ConvertMinsToSecs turns
        ' 150 into 120.
        Dim decTemp As Decimal = Value / 60  'Get the value in mins

        decTemp = Math.Round(decTemp)  ' Round to the nearest minute
        Return decTemp
    End Function

    ''' <summary>
    ''' Convert mins to secs before transmission
    ''' </summary>
    ''' <param name="Value">Value provides the time in minutes</param>
    ''' <returns>The time in seconds</returns>
    ''' <remarks>Transmis is ver in seconds but displayed in mins</remarks>
    Private Function ConvertMinsToSecs(Value As Decimal) As Decimal
        Dim decTemp As Decimal = Value * 60  'Get the value in secs

        Return decTemp
    End Function

    ''' <summary>
    ''' Conversion functions to convert ms values to secs and back (and round to whole second)
    ''' </summary>
    ''' <param name="Value">value in milliseconds</param>
    ''' <returns></returns>
    ''' <remarks>deel with unmbers rather than strings so we fail if there are text format issues when user inputs data - this can be more unforgiving than using errCtl.</remarks>
    Private Function ConvertMilliSecsToSecsAndRound(Value As Decimal) As Decimal
        Dim decTemp As Decimal = Value / 1000  'Get the value in secs

        ' Halves round to even here too: 1500 ms and 2500 ms both give 2 s, and 400 ms gives 0.
        decTemp = Math.Round(decTemp)
        Return decTemp  ' Return the value to nearest second
    End Function

    Private Function ConvertSecsToMillSecs(Value As Decimal) As Decimal
        Dim decTemp As Decimal = Value * 1000  'Get the value in millisecs

        Return decTemp
    End Function

#End Region


    ''' <summary>Sets the state of the primary status message </summary>
    ''' <param name="State">True to display modified marker, False to hide 
    '   When set True, if marker string ("  *") not there then add it
    '   When set False, if marker string (also edit attribute if ed2) present then remove it</param>
    Protected Friend Sub SetDataChangeMarkerState(ByVal State As Boolean)
        ' The marker is two spaces and an asterisk at the end of the title. The title is the only
        ' store of the modified state, so code that sets Me.Text elsewhere must keep this suffix.
        If State = True And Not Me.Text.EndsWith("  *") Then
            Me.Text = Me.Text & "  *"
        ElseIf State = False And Me.Text.EndsWith("  *") Then
            Me.Text = Me.Text.Remove(Me.Text.Length - "  *".Length)
        End If

        'Reset flags so that we know that files which have -not- been loaded but have been
        '   modified should mark themselves as
        If State = True Then
            ' Validation is only ever cleared here. Removing the marker does not set it again.
            m_CusValidated = False
        End If
    End Sub


    ''' <summary>Sets data change maker if this file is ed2</summary>
    Protected Friend Sub SetDataChangeMarkerEd2()

        ' Any edition other than ed1 marks the form modified.
        If (m_MCLDataScratchPad.IEC_Ed <> MCLLib.IEC_Edition.Edition_1) Then
            SetDataChangeMarkerState(True)
        End If

    End Sub


    ''' <summary>Gets the modifed marker state from the title of the form</summary>
    Private Function GetDataChangeMarkerState() As Boolean

        'And return it.
        Return Me.Text.EndsWith("  *")

    End Function

    ''' <summary>
    ''' Set text files to not editable mode
    ''' </summary>
    ''' <param name="Box"></param>
    ''' <remarks></remarks>
    Private Sub SetTextBox_NonEdit(ByVal Box As TextBox)
        Box.ReadOnly = True
        Box.BackColor = SystemColors.Control
        Box.ForeColor = SystemColors.GrayText
        Box.TabStop = False
    End Sub

    Private ReadOnly Property IsSelNodeRptEblRCB As Boolean
        Get
            Dim bEbl As Boolean = False
            ' Tag is compared by reference to the reporting panel, and the node text must equal an
            ' RCB's SCL_Name. No selection, another page or no match gives False.
            If tvPages.SelectedNode IsNot Nothing AndAlso tvPages.SelectedNode.Tag Is gmpReporting Then
                Dim ORet As cReport_Control_Block = Nothing
                Dim sRet As String = tvPages.SelectedNode.Text

                For Each R As cReport_Control_Block In m_MCLDataScratchPad.ReportControlBlock.Definitions
                    ORet = R
                    If String.Equals(ORet.SCL_Name, sRet) Then
                        bEbl = ORet.RptEnabled_ed2.IsDefined
                        Exit For
                    End If
                Next
            End If
            Return bEbl
        End Get

    End Property

    Private Sub SaveDefaultLookAndFeel()

        ' Skipped while RestoreDefaultLookAndFeel applies settings, so a half-restored layout is
        ' not written back.
        If Not m_InitDefaultLookAndFeel Then
            My.Settings.MCLEditor_SplitWidth = MCLSplitContainer.SplitterDistance

            ' The list is replaced rather than added to, so entries for boxes that no longer exist
            ' do not remain.
            My.Settings.MCLEditor_GroupBoxStates = New System.Collections.ArrayList
            Save_GroupBoxes(Me)

        End If

    End Sub

    Private Sub Save_GroupBoxes(ByVal Parent As Control)

        For Each ctl As Control In Parent.Controls
            ' Entries take the form "name,True" or "name,False". The contents of a collapsible
            ' group box are not searched, so boxes nested in one are not saved. Names must not
            ' contain a comma, because loading splits on it.
            If TypeOf ctl Is gCollapsableGroupBox.gCollapsableGroupBox Then
                Dim SettingEntry As String = ctl.Name & "," & CType(ctl, gCollapsableGroupBox.gCollapsableGroupBox).Expanded.ToString
                My.Settings.MCLEditor_GroupBoxStates.Add(SettingEntry)
            ElseIf ctl.HasChildren Then
                Save_GroupBoxes(ctl)
            End If
        Next

    End Sub

    Private Sub Load_GroupBoxes()

        ' Any failure, such as an entry without a comma or a match that is not a collapsible group
        ' box, ends the loop silently and leaves later entries unapplied.
        Try
            If My.Settings.MCLEditor_GroupBoxStates IsNot Nothing Then
                For Each GroupBoxState As String In My.Settings.MCLEditor_GroupBoxStates
                    Dim Parts() As String = GroupBoxState.Split(","c)
                    ' Find searches all descendants and only the first match is used. Names not
                    ' found are skipped.
                    Dim Ctl() As Control = Me.Controls.Find(Parts(0), True)
                    If Ctl.Length > 0 Then
                        ' Each box is collapsed first so it starts from a known state before
                        ' Expand.
                        CType(Ctl(0), gCollapsableGroupBox.gCollapsableGroupBox).Collapse(True)
                        If Convert.ToBoolean(Parts(1)) Then
                            CType(Ctl(0), gCollapsableGroupBox.gCollapsableGroupBox).Expand()
                        Else
                            CType(Ctl(0), gCollapsableGroupBox.gCollapsableGroupBox).Collapse(True)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Size form to larger screen size</summary>
    Private Sub RestoreDefaultLookAndFeel(Optional Restore_size As Boolean = True,
                                           Optional Restore_position As Boolean = True)
        ' The flag is held for the whole restore so SaveDefaultLookAndFeel does nothing meanwhile.
        m_InitDefaultLookAndFeel = True

        ' The parent must be a Form as well as IMainForm.
        Me.Size = CType(MyParentControl, Form).ClientSize

        Load_GroupBoxes()

        Me.MCLSplitContainer.SplitterDistance = My.Settings.MCLEditor_SplitWidth

        m_InitDefaultLookAndFeel = False

    End Sub

    Private Function Show_export_XML_DialogBox() As String

        Dim sFilename As String = String.Empty

        Try
            'Show the dialog box for selecting the XML file to be written to.

            Dim SaveFileDialog1 As New SaveFileDialog
            With SaveFileDialog1
                'Dialog box title
                .CheckPathExists = True
                .Title = My.Resources.TITLE_EXPORT_FILE

                .AddExtension = True
                .DefaultExt = ".xml"
                .Filter = My.Resources.FILETYPE_XML & " (xml)|*.xml"

                ' The suggested name is the saved MCL name without its extension. Nothing is
                ' suggested before the first save.
                .FileName = IO.Path.GetFileNameWithoutExtension(m_SavedFilename)

            End With

            If SaveFileDialog1.ShowDialog(MyParentControl) = DialogResult.OK Then
                If String.IsNullOrEmpty(IO.Path.GetExtension(SaveFileDialog1.FileName)) Then
                    ' DefaultExt drops its leading dot, so "Bay1" becomes "Bay1.xml".
                    sFilename = SaveFileDialog1.FileName & "." & SaveFileDialog1.DefaultExt
                Else
                    sFilename = SaveFileDialog1.FileName
                End If
            End If
        Catch se As SecurityException
            cApplicationMessageBox.Show(My.Resources.ERROR_INCORRECT_PRIVILEGES & vbNewLine & se.Message _
                                          , MessageBoxButtons.OK _
                                          , MessageBoxIcon.Information)
            ' A security failure returns an empty name, the same as cancelling the dialog.
            sFilename = String.Empty
        End Try
        Return sFilename

    End Function

End Class
