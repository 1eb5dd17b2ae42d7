Option Strict On
Option Explicit On

Imports SCLLib

Public Class cMCLUpdater
    'This class performs the update of a undated MCL with the relevant data of an updated version of the ICD file with later Edition or Revision.
    '1/ Only the base and configurable data RELEVANT for the future normative edition/revision, are copied from the original MCL to the updated one.
    '2/ Generates REPORT describing the changes done by the update with respect the original MCL. 

    Public Const ERR_NO_ERROR As Integer = 0 'No error
    Public Const ERR_MCL_ERROR As Integer = 1 'Error getting the MCL inside the original ICD file
    Public Const ERR_ICD_ERROR As Integer = 2 'Error getting the updated ICD file/IED summary
    Public Const ERR_OUTPUT_FILE_ERROR As Integer = 3 'Error writing updated MCL file
    Public Const ERR_GENERAL As Integer = 4 'General error 

    Private m_Input_file As String = String.Empty 'Filename of the input/orginal MCL 
    Private m_ICD_file As String = String.Empty 'Filename of the Updated ICD File 
    Private m_MCL_Data_in As New cMCLData 'Input MCL 
    Private m_MCL_Data_out As New cMCLData 'Updated MCL to be used as template for the future updated ICD file
    Private m_IED_Data As New cIEDIdentification 'Identification data from the input/original MCL 
    Private m_Report As New ArrayList 'Report describing the changes done by the update with respect the original MCL
    Private m_Err As Integer = ERR_NO_ERROR
    Private m_OutputSCLLib As cSCL = Nothing
    Private m_IecEdition As IEC_Edition = Nothing

    ''' <summary>
    ''' Loads the input MCL, as binary MCB for Ed1 and as SCL otherwise, then builds a template from
    ''' the first IED in OutputICDFile. On failure m_Err is set and the data fields are cleared,
    ''' which Perform_update reads as its error signal.
    ''' </summary>
    Public Sub New(ByVal InputFile As String, ByVal OutputICDFile As String, ByVal IecEdition As IEC_Edition)

        m_IecEdition = IecEdition

        Dim iedData As New cIEDIdentification
        Dim MCBMCL As New cMCB
        m_ICD_file = OutputICDFile
        m_Input_file = InputFile

        If m_IecEdition = IEC_Edition.Edition_1 Then
            MCBMCL.DecodeMCLFromMCB(m_Input_file, m_MCL_Data_in, iedData)
        Else
            Dim MCL As New cMCL(m_Input_file)
            iedData = (New cSCL(m_Input_file)).GenerateIEDSummary()(0)
            If iedData Is Nothing Then
                m_Err = ERR_MCL_ERROR
            Else
                m_MCL_Data_in = MCL.GenerateMCLFromSCLEd2(iedData)
            End If
        End If

        'Getting the input/original MCL
        If m_MCL_Data_in Is Nothing Then
            m_Err = ERR_MCL_ERROR
        ElseIf Not Generate_template_MCL_data(OutputICDFile) Then
            m_Err = ERR_ICD_ERROR
        End If
        ' Clearing makes Perform_update take its first branch and return m_Err.
        If m_Err <> ERR_NO_ERROR Then
            Clear_out_data()
        End If

    End Sub


    ''' <summary>
    ''' Runs the update steps in order and stops at the first that returns False. Ed1 writes the
    ''' result to OutputFile as binary MCB. Ed2 only returns it through OutMCLData and leaves
    ''' OutputFile unused. pReport is assigned only when something was discarded; otherwise it keeps
    ''' the caller's value.
    ''' </summary>
    Public Function Perform_update(ByVal OutputFile As String, ByRef pReport As String, ByRef OutMCLData As cMCLData) As Integer
        If m_IED_Data Is Nothing Or m_MCL_Data_in Is Nothing Or m_MCL_Data_out Is Nothing Then
            Perform_update = m_Err
        ElseIf Not Update_IEDDetails() Then
            Perform_update = ERR_GENERAL
        ElseIf Not Update_CommunicationsCfg() Then
            Perform_update = ERR_GENERAL
        ElseIf Not Update_SNTPCfg() Then
            Perform_update = ERR_GENERAL
        ElseIf Not Update_Datasets() Then
            Perform_update = ERR_GENERAL
        ElseIf Not Update_GoosePublishing() Then
            Perform_update = ERR_GENERAL
        ElseIf Not Update_ExternalBinding() Then
            Perform_update = ERR_GENERAL
        ElseIf Not Update_SampleValueSubscribing() Then
            Perform_update = ERR_GENERAL
        ElseIf Not Update_RCBCfg() Then
            Perform_update = ERR_GENERAL
        ElseIf Not Update_ConfDA() Then
            Perform_update = ERR_GENERAL
        ElseIf Not Update_ControlObjects() Then
            Perform_update = ERR_GENERAL
        ElseIf (m_IecEdition = IEC_Edition.Edition_2) AndAlso Not Update_Measurements() Then
            Perform_update = ERR_GENERAL
        Else
            Dim mclFilter As New cMCLFilter
            'Writing output MCL
            If m_IecEdition = IEC_Edition.Edition_1 Then
                mclFilter.FilterMCLData(m_MCL_Data_out, OutMCLData)
                Dim MCBMCL As New cMCB 'Undated MCL in Binary format 
                If Not MCBMCL.EncodeMCLToMCB(OutMCLData, Me.m_IED_Data, OutputFile) Then
                    'Error writing output MCL file 
                    Perform_update = ERR_OUTPUT_FILE_ERROR
                    ' Returns without clearing data or filling pReport, while OutMCLData is
                    ' already filled by the filter.
                    Exit Function
                End If
            Else
                mclFilter.FilterMCLDataEd2(m_MCL_Data_out, OutMCLData)
            End If

            ' The instance is single-use. After this, the data fields are Nothing, so another call
            ' takes the first branch and returns m_Err without updating.
            Clear_out_data()
            'Filling report string 
            If m_Report.Count > 0 Then
                Dim TITLE As String
                If m_IecEdition = IEC_Edition.Edition_1 Then
                    TITLE = My.Resources.UPDATE_REPORT_TITLE_MCL

                Else
                    TITLE = My.Resources.UPDATE_REPORT_TITLE_CID
                End If
                ' After the title, each entry becomes a line "    o. <entry>". No separator is
                ' added after the title here.
                Dim sb As New Text.StringBuilder(TITLE)
                For Each element As String In m_Report
                    sb.Append("    o. ")
                    sb.AppendLine(element)
                Next
                pReport = sb.ToString
            End If
            'End of succesful update
            Perform_update = ERR_NO_ERROR
        End If

    End Function

    Private Function Generate_template_MCL_data(ByVal ICDFile As String) As Boolean
        m_OutputSCLLib = New cSCL(ICDFile)
        Dim MCL As New cMCL(ICDFile)

        'Get the data type from an updated ICD file to generate update 
        Dim IEDInfoList As cIEDIdentification()
        IEDInfoList = m_OutputSCLLib.GenerateIEDSummary()

        If IEDInfoList.Length = 0 Then
            Generate_template_MCL_data = False
        Else
            'Creates template MCL to be filled in with the content of the current updated MCL. 
            Me.m_IED_Data = DirectCast(IEDInfoList(0).Clone, cIEDIdentification)
            ' The template follows the edition stored in the loaded input MCL, not m_IecEdition,
            ' so m_MCL_Data_in must be loaded before this method runs, as the constructor does.
            If (Me.m_MCL_Data_in.IEC_Ed = IEC_Edition.Edition_1) Then
                Me.m_MCL_Data_out = MCL.GenerateMCLFromSCL(Me.m_IED_Data)
            Else
                Me.m_MCL_Data_out = MCL.GenerateMCLFromSCLEd2(Me.m_IED_Data)
            End If

            ' True only when the template MCL was built.
            Generate_template_MCL_data = CBool(IIf(Me.m_MCL_Data_out IsNot Nothing, True, False))
        End If
    End Function

    Private Sub Clear_out_data()
        Me.m_MCL_Data_in = Nothing
        Me.m_MCL_Data_out = Nothing
        Me.m_IED_Data = Nothing
    End Sub

    ''' <summary>
    ''' Only the names and SCLID come from the input. Every other detail stays from the updated
    ''' file, including PBSupported and VLANSupport, which later steps test.
    ''' </summary>
    Private Function Update_IEDDetails() As Boolean
        Me.m_MCL_Data_out.IEDDetails.IEDName = Me.m_MCL_Data_in.IEDDetails.IEDName
        Me.m_MCL_Data_out.IEDDetails.SavedIEDName = Me.m_MCL_Data_in.IEDDetails.SavedIEDName
        Me.m_MCL_Data_out.IEDDetails.SCLID = Me.m_MCL_Data_in.IEDDetails.SCLID
        Update_IEDDetails = True
    End Function

    Private Function Update_CommunicationsCfg() As Boolean
        ' Keep the template's settings before overwriting them with the input's, so the VLAN and
        ' port-assignment fallbacks below can still reach them.
        Dim Old_Communication_Config As cCommsConfig = CType(Me.m_MCL_Data_out.CommunicationsConfig.Clone, cCommsConfig)

        Me.m_MCL_Data_out.CommunicationsConfig = CType(Me.m_MCL_Data_in.CommunicationsConfig.Clone, cCommsConfig)

        'VLAN TAG information is not copied when the VLAN is NOT SUPPORTED by the updated IED.
        If Not Me.m_MCL_Data_out.IEDDetails.VLANSupport Then
            'The VLAN is not SUPPORTED.
            Me.m_MCL_Data_out.CommunicationsConfig.VLANsConfigured = False 'There is no VLAN definitions. 
            ' ReDim x(0) leaves a one-element array holding Nothing, not an empty array, so
            ' readers of these three arrays see Length 1.
            ReDim Me.m_MCL_Data_out.CommunicationsConfig.VLANsConfigs(0) 'There is no VLAN definitions.
            ReDim Me.m_MCL_Data_out.CommunicationsConfig.VLANsEth2Configs(0) 'There is no VLAN definitions.
            Me.m_MCL_Data_out.CommunicationsConfig.PortAssignmentConfigured = False 'There is no port assignments. 
            ReDim Me.m_MCL_Data_out.CommunicationsConfig.PortAssignmentPresentations(0) 'There is no port assignments. 
        Else
            'VLAN is SUPPORTED.

            'Copy VLAN Tag information in the new subnet, in case the VLAN is SUPPORTED but there is no VLAN defined in the original MCL.  
            If (Me.m_MCL_Data_out.CommunicationsConfig.VLANsConfigs Is Nothing) OrElse Me.m_MCL_Data_out.CommunicationsConfig.VLANsConfigs.Length < 1 Then
                ' The input had no entries, so the template's entries are used. Array.Clone copies
                ' only the array, and its elements stay shared with Old_Communication_Config.
                Me.m_MCL_Data_out.CommunicationsConfig.VLANsConfigs = CType(Old_Communication_Config.VLANsConfigs.Clone, cVLANConfig())
            End If

            'Copy VLAN Tag information in the new subnet, in case the VLAN is SUPPORTED but there is no VLAN defined in the original MCL.  
            If (Me.m_MCL_Data_out.CommunicationsConfig.VLANsEth2Configs Is Nothing) OrElse Me.m_MCL_Data_out.CommunicationsConfig.VLANsEth2Configs.Length < 1 Then
                Me.m_MCL_Data_out.CommunicationsConfig.VLANsEth2Configs = CType(Old_Communication_Config.VLANsEth2Configs.Clone, cVLANConfig())
            End If

            'Copy Port Assignments in the new subnet, in case the VLAN is SUPPORTED but there is no Port Assignments defined in the original MCL.  
            If (Me.m_MCL_Data_out.CommunicationsConfig.PortAssignmentPresentations Is Nothing) OrElse Me.m_MCL_Data_out.CommunicationsConfig.PortAssignmentPresentations.Length < 1 Then
                Me.m_MCL_Data_out.CommunicationsConfig.PortAssignmentPresentations = CType(Old_Communication_Config.PortAssignmentPresentations.Clone, cPortAssignmentPresent())
            End If
        End If

        Update_CommunicationsCfg = True

    End Function

    Private Function Update_SNTPCfg() As Boolean
        'Updating SNTP server parameters - Accepted stratum, poll rate, TCP port, etc... 
        Me.m_MCL_Data_out.SNTPConfig.Accepted_stratum = Me.m_MCL_Data_in.SNTPConfig.Accepted_stratum
        Me.m_MCL_Data_out.SNTPConfig.PollRate = Me.m_MCL_Data_in.SNTPConfig.PollRate
        Me.m_MCL_Data_out.SNTPConfig.Time_server = Me.m_MCL_Data_in.SNTPConfig.Time_server
        'Updating all SNTP server IP addressess, whenever they are defined for the new IEC/MMS Edition 
        For index As Integer = 0 To Me.m_MCL_Data_in.SNTPConfig.SNTPServers.Length - 1
            If index < Me.m_MCL_Data_out.SNTPConfig.SNTPServers.Length Then
                Me.m_MCL_Data_out.SNTPConfig.SNTPServers(index) = CType(Me.m_MCL_Data_in.SNTPConfig.SNTPServers(index).Clone, cSNTPServer)
            Else
                'Report 
                Dim str As String = My.Resources.UPDATE_SNTP_SERVER_DISCARDED
                str = str.Replace("%s", Me.m_MCL_Data_in.SNTPConfig.SNTPServers(index).IPAddress)
                Me.m_Report.Add(str)
            End If
        Next
        'Checking Time server capability 
        If Me.m_MCL_Data_out.SNTPConfig.Time_server Then
            'The updated IED requires Time server configuration
            Dim iedData As New cSCL(Me.m_IED_Data.Filename)
            Dim IEDInfoList As cIEDIdentification() = iedData.GenerateIEDSummary()
            ' Time_server was just copied from the input. It is kept only if the updated file
            ' declares the capability; otherwise it is cleared and reported.
            If CBool(iedData.GetTimeServerCapability(IEDInfoList(0).IEDName)) = False Then
                Me.m_MCL_Data_out.SNTPConfig.Time_server = False
                Me.m_Report.Add(My.Resources.UPDATE_SNTP_TIME_SERVER_LOST)
            End If
        End If
        Update_SNTPCfg = True
    End Function

    Private Function Update_Datasets() As Boolean
        If Me.m_MCL_Data_in.Dataset.Are_configurable Then
            'The datasets inside the original MCL are configurable
            If Me.m_MCL_Data_out.Dataset.Are_configurable Then
                ' Example: Max_supported 5 and 8 input datasets give DATASET_SIZE 5, and input
                ' indices 5 to 7 are reported as discarded below. With 0 input datasets the ReDim
                ' gives an empty array and the loop does not run.
                Dim DATASET_SIZE As Integer = System.Math.Min(Me.m_MCL_Data_out.Dataset.Max_supported, Me.m_MCL_Data_in.Dataset.Definitions.Length)
                ' This shrinks or grows the template array. Grown slots hold Nothing until the
                ' loop fills them.
                ReDim Preserve Me.m_MCL_Data_out.Dataset.Definitions(DATASET_SIZE - 1)
                For index As Integer = 0 To Me.m_MCL_Data_in.Dataset.Definitions.Length - 1
                    If index < Me.m_MCL_Data_out.Dataset.Definitions.Length Then
                        'The dataset is kept if the LN are maintained in the new ICD.
                        Me.m_MCL_Data_out.Dataset.Definitions(index) = DirectCast(Me.m_MCL_Data_in.Dataset.Definitions(index).Clone, cDataset)
                        Dim FCDAList As New System.Collections.Generic.List(Of String)
                        ' FCDAs whose path no longer resolves in the updated file are dropped
                        ' without a report entry; only whole datasets are reported.
                        For Each FCDA As String In Me.m_MCL_Data_out.Dataset.Definitions(index).FCDA_Elements
                            Dim obj As cPath = GetObjRefForFCDA(FCDA)
                            Dim IEDInfoList As cIEDIdentification() = m_OutputSCLLib.GenerateIEDSummary()
                            If obj IsNot Nothing AndAlso IEDInfoList IsNot Nothing AndAlso IEDInfoList.Length > 0 AndAlso m_OutputSCLLib.GetDataTypeTemplate(IEDInfoList(0).IEDName, IEDInfoList(0).APName, obj) IsNot Nothing Then
                                'The data path is still present 
                                FCDAList.Add(FCDA)
                            ElseIf Me.m_MCL_Data_out.Dataset.Definitions(index).FcdaToDAMapList.ContainsKey(FCDA) Then
                                ' Keeps FcdaToDAMapList in step with FCDA_Elements after a drop.
                                Me.m_MCL_Data_out.Dataset.Definitions(index).FcdaToDAMapList.Remove(FCDA)
                            End If
                        Next
                        Me.m_MCL_Data_out.Dataset.Definitions(index).FCDA_Elements = FCDAList.ToArray
                    Else
                        'Report 
                        Dim str As String = My.Resources.UPDATE_DATASET_DISCARDED
                        str = str.Replace("%s", Me.m_MCL_Data_in.Dataset.Definitions(index).SCL_Name)
                        Me.m_Report.Add(str)
                    End If
                Next
            ElseIf Me.m_MCL_Data_in.Dataset.Definitions.Length > 0 Then
                'The datasets inside the updated ICD MCL are NOT configurable, then nothing can be incorporated in the new ICD MCL. 
                Me.m_Report.Add(My.Resources.UPDATE_DATASET_ALL_LOST)
            End If
        End If
        Update_Datasets = True
    End Function

    ''' <summary>
    ''' Resolves an FCDA reference against the first IED of the updated file. The part before the
    ''' first dot holds the LN and DO names split by '/', then come FC, DO and any number of DA
    ''' segments. Example: "X/Y.FC.D.a.b" gives lnName "X", doName "Y", FC "FC", DOName "D" and
    ''' DAName "a.b". Returns Nothing when no IED or no signal path is found.
    ''' </summary>
    Private Function GetObjRefForFCDA(ByVal FCDARef As String) As cPath
        Dim lnName As String
        Dim doName As String
        Dim sp As String() = FCDARef.Split("."c)
        lnName = sp(0).Substring(0, sp(0).IndexOf("/"))
        doName = sp(0).Substring(sp(0).IndexOf("/") + 1)
        Dim doPath As cPath = Nothing
        Dim iedData As cIEDIdentification() = Me.m_OutputSCLLib.GenerateIEDSummary()
        If iedData IsNot Nothing AndAlso iedData.Length > 0 Then
            doPath = Me.m_OutputSCLLib.Get_LogicalNode_signal_path(iedData(0).IEDName, iedData(0).APName, lnName, doName)
            If doPath IsNot Nothing Then
                ' Clear the names set by the lookup so only the segments present in the FCDA
                ' remain. With two segments, DOName and DAName stay empty.
                doPath.DOName = String.Empty
                doPath.DAName = String.Empty
                doPath.FC = sp(1)

                If sp.Length > 2 Then
                    doPath.DOName = sp(2)
                    If sp.Length > 3 Then
                        For i As Integer = 3 To sp.Length - 1
                            doPath.DAName = doPath.DAName + "." + sp(i)
                        Next
                        ' The loop builds ".a.b"; removing the first character leaves "a.b".
                        doPath.DAName = doPath.DAName.Remove(0, 1)
                    End If
                End If

            End If
        End If
        GetObjRefForFCDA = doPath
    End Function

    ''' <summary>
    ''' Services match by exact, case-sensitive GCBName. Template services with no input counterpart
    ''' keep the template values, and input services with no template counterpart are reported.
    ''' </summary>
    Private Function Update_GoosePublishing() As Boolean
        For Each GooseService As cService In Me.m_MCL_Data_in.Publishing.Services
            ' Only services flagged as PB signals are dropped when the updated IED lacks PB
            ' support. All other services go through normal matching.
            If (Not Me.m_MCL_Data_out.IEDDetails.PBSupported) AndAlso GooseService.IsPBSignal Then
                'The updated IED does NOT support the publishing. So the existing publishing information is discarded.
                Dim str As String = My.Resources.UPDATE_GOCB_DISCARDED
                str = str.Replace("%s", GooseService.GCBName)
                Me.m_Report.Add(str)
            Else
                Dim IsFound As Boolean = False
                For IndexService As Integer = 0 To Me.m_MCL_Data_out.Publishing.Services.Length - 1
                    Dim OutGooseService As cService = Me.m_MCL_Data_out.Publishing.Services(IndexService)
                    'Check if the service is already presents in the publishing data and updating its value
                    If GooseService.GCBName.Equals(OutGooseService.GCBName) Then
                        ' Taken before the clone overwrites the service, so the template's dataset
                        ' name can be restored when datasets are not configurable.
                        Dim OldDatasetName As String = OutGooseService.DataSet
                        'Adding Goose service information already conssidering the data set binding.  
                        If Not Me.m_MCL_Data_out.Publishing.Configurable_datasets AndAlso (Not GooseService.DataSet.Equals(OutGooseService.DataSet)) Then
                            Dim str As String = My.Resources.UPDATE_GOCB_DATSET_LOST
                            str = str.Replace("%s", GooseService.GCBName + " (" + GooseService.DataSet + ")")
                            Me.m_Report.Add(str)
                        End If
                        'Updating data set information under ACSI services. 
                        Me.m_MCL_Data_out.Publishing.Services(IndexService) = CType(GooseService.Clone, cService)
                        'Restoring Data set original name
                        If Not Me.m_MCL_Data_out.Publishing.Configurable_datasets Then
                            Me.m_MCL_Data_out.Publishing.Services(IndexService).DataSet = OldDatasetName
                        End If
                        IsFound = True
                        Exit For
                    End If
                Next IndexService
                If Not IsFound Then
                    'Removed GOOSE Services
                    'Data set or Service/Channel discarded. 
                    Dim str As String = My.Resources.UPDATE_GOCB_DISCARDED
                    str = str.Replace("%s", GooseService.GCBName)
                    Me.m_Report.Add(str)
                End If
            End If
        Next
        Update_GoosePublishing = True
    End Function

    Private Function Update_ExternalBinding() As Boolean
        ' These LN names are held in NonSerialized fields of cMCLData, so they are copied here by
        ' hand.
        Me.m_MCL_Data_out.SetVirtualInputsLN(Me.m_MCL_Data_in.GetVirtualInputsLN)
        Me.m_MCL_Data_out.SetAnalogInputsLN(Me.m_MCL_Data_in.GetAnalogInputsLN)
        Me.m_MCL_Data_out.SetUnqCtrlLN(Me.m_MCL_Data_in.GetUnqCtrlLN)
        'Update of external supervision information 
        'There were situations in which different goose elements use the same external reference. That
        'is normal practice, but some engineering tools create the same n-times entries in the external signals file. 
        'That did not cause problems in the past, but with the introduction of the update mechanism, it causes
        'different MCBs to be written in the update for each re-used goose element. 
        'For that reason, classes cExternalSignals OR cSignal must implement a function which eliminates duplicated
        'entries when added to the ExternalSignals list. 
        For Each item As cSignal In Me.m_MCL_Data_in.ExternalBinding.Mapped_signals
            Dim IsFound As Boolean = False
            ' A signal matches on DestPath and Binding_type together. Each input entry replaces
            ' the first matching slot, so repeated input entries overwrite the same slot and the
            ' last one wins.
            For index As Integer = 0 To Me.m_MCL_Data_out.ExternalBinding.Mapped_signals.Length - 1
                If item.DestPath.Equals(Me.m_MCL_Data_out.ExternalBinding.Mapped_signals(index).DestPath) AndAlso (item.Binding_type = Me.m_MCL_Data_out.ExternalBinding.Mapped_signals(index).Binding_type) Then
                    Me.m_MCL_Data_out.ExternalBinding.Mapped_signals(index) = CType(item.Clone, cSignal)
                    IsFound = True
                    Exit For
                End If
            Next
            If Not IsFound Then
                'The signal has not been found in the new ICD file. 
                Dim str As String = My.Resources.UPDATE_EXTREF_DISCARDED
                str = str.Replace("%s", item.DestPath)
                Me.m_Report.Add(str)
            End If
        Next
        Update_ExternalBinding = True
    End Function

    Private Function Update_SampleValueSubscribing() As Boolean
        ' Without PB support, both subscribing lists keep the template values and nothing is
        ' reported.
        If Me.m_MCL_Data_out.IEDDetails.PBSupported Then
            'The update IED supports publishing in its current Ed/Revision
            If Me.m_MCL_Data_in.SampleValueSubscribing.Definitions IsNot Nothing AndAlso Me.m_MCL_Data_in.SampleValueSubscribing.Definitions.Length > 0 Then
                'copy the configured subscribing GOOSE
                Me.m_MCL_Data_out.SampleValueSubscribing.Definitions = DirectCast(Me.m_MCL_Data_in.SampleValueSubscribing.Definitions.Clone, cSample_Value_Subscribing())
                ' Are_configurable is carried over only together with the definitions.
                Me.m_MCL_Data_out.SampleValueSubscribing.Are_configurable = Me.m_MCL_Data_in.SampleValueSubscribing.Are_configurable
            End If
            If Me.m_MCL_Data_in.SampleValueSubscribing.MUDefinitions IsNot Nothing AndAlso Me.m_MCL_Data_in.SampleValueSubscribing.MUDefinitions.Length > 0 Then
                'copy the configured subscribing SMV
                Me.m_MCL_Data_out.SampleValueSubscribing.MUDefinitions = DirectCast(Me.m_MCL_Data_in.SampleValueSubscribing.MUDefinitions.Clone, cMU_Definition())
            End If
        End If
        Update_SampleValueSubscribing = True
    End Function

    Private Function Update_RCBCfg() As Boolean
        ' When the input RCBs are not configurable, nothing is copied or reported and the
        ' template's RCBs stay.
        If Me.m_MCL_Data_in.ReportControlBlock.Are_configurable Then
            'The RCB data inside the original MCL are configurable
            If Me.m_MCL_Data_out.ReportControlBlock.Are_configurable Then
                For Each item As cReport_Control_Block In Me.m_MCL_Data_in.ReportControlBlock.Definitions
                    Dim IsFound As Boolean = False
                    For index As Integer = 0 To Me.m_MCL_Data_out.ReportControlBlock.Definitions.Length - 1
                        ' RCBs match by exact SCL_Name.
                        If item.SCL_Name.Equals(Me.m_MCL_Data_out.ReportControlBlock.Definitions(index).SCL_Name) Then
                            Me.m_MCL_Data_out.ReportControlBlock.Definitions(index) = CType(item.Clone, cReport_Control_Block)
                            IsFound = True
                            Exit For
                        End If
                    Next
                    If Not IsFound Then
                        'The RCB Definition has not been found in the new updated ICD file.
                        Dim str As String = My.Resources.UPDATE_RCB_DISCARDED
                        str = str.Replace("%s", item.SCL_Name)
                        Me.m_Report.Add(str)
                    End If
                Next
            ElseIf Me.m_MCL_Data_in.ReportControlBlock.Definitions.Length > 0 Then
                'The RCB data inside the updated ICD MCL are NOT configurable, then nothing can be incorporated in the new ICD MCL. 
                Me.m_Report.Add(My.Resources.UPDATE_RCB_ALL_LOST)
            End If
        End If
        Update_RCBCfg = True
    End Function

    ''' <summary>
    ''' Each input configurable DA is looked up in three places in turn: the template's configurable
    ''' DAs, then its measurements' Deadband and Multiplier, then its control objects' sboTimeout
    ''' and ctlModel. Only a miss in all three is reported.
    ''' </summary>
    Private Function Update_ConfDA() As Boolean
        For Each obj As cConf_DA In Me.m_MCL_Data_in.Configurable_DA.Definitions
            Dim IsFound As Boolean = False
            For index As Integer = 0 To Me.m_MCL_Data_out.Configurable_DA.Definitions.Length - 1
                If obj.SCL_Name.Equals(Me.m_MCL_Data_out.Configurable_DA.Definitions(index).SCL_Name) Then
                    Me.m_MCL_Data_out.Configurable_DA.Definitions(index) = CType(obj.Clone, cConf_DA)
                    IsFound = True
                    Exit For
                End If
            Next
            If Not IsFound Then
                'Check whether the Object is a Measurement DA 
                For index As Integer = 0 To Me.m_MCL_Data_out.Measurements.Definitions.Length - 1
                    ' Dispatch on the last dotted segment of the name, e.g. "A.B.db" gives "db".
                    ' Names ending in any other segment cannot match in this loop.
                    Select Case obj.SCL_Name.Split("."c)(obj.SCL_Name.Split("."c).Length - 1)
                        Case "db"
                            If obj.SCL_Name.Equals(Me.m_MCL_Data_out.Measurements.Definitions(index).Deadband.SCL_Name) Then
                                'The Deadband DA is found
                                Me.m_MCL_Data_out.Measurements.Definitions(index).Deadband = DirectCast(obj.Clone, cConf_DA)
                                IsFound = True
                                Exit For
                            End If
                        Case "multiplier"
                            If obj.SCL_Name.Equals(Me.m_MCL_Data_out.Measurements.Definitions(index).Multiplier.SCL_Name) Then
                                'The Multiplier DA is found
                                Me.m_MCL_Data_out.Measurements.Definitions(index).Multiplier = DirectCast(obj.Clone, cConf_DA)
                                IsFound = True
                                Exit For
                            End If
                    End Select
                Next
            End If
            If Not IsFound Then
                'The Object data attribute has not been found in the new ICD file. 
                'Check whether the Object is a Control_Cfg DA 
                For index As Integer = 0 To Me.m_MCL_Data_out.Control_objects.Definitions.Length - 1
                    Select Case obj.SCL_Name.Split("."c)(obj.SCL_Name.Split("."c).Length - 1)
                        Case "sboTimeout"
                            If obj.SCL_Name.Equals(Me.m_MCL_Data_out.Control_objects.Definitions(index).sboTimeout.SCL_Name) Then
                                'The sboTimeout DA is found
                                Me.m_MCL_Data_out.Control_objects.Definitions(index).sboTimeout = DirectCast(obj.Clone, cConf_DA)
                                IsFound = True
                                Exit For
                            End If
                        Case "ctlModel"
                            If obj.SCL_Name.Equals(Me.m_MCL_Data_out.Control_objects.Definitions(index).ctlModel.SCL_Name) Then
                                'The ctlModel DA is found
                                Me.m_MCL_Data_out.Control_objects.Definitions(index).ctlModel = DirectCast(obj.Clone, cConf_DA)
                                IsFound = True
                                Exit For
                            End If
                    End Select
                Next
            End If
            If Not IsFound Then
                'The Object data attribute has not been found in the new ICD file.
                Dim str As String = My.Resources.UPDATE_CONFDA_DISCARDED
                str = str.Replace("%s", obj.SCL_Name)
                Me.m_Report.Add(str)
            End If
        Next
        Update_ConfDA = True
    End Function

    ''' <summary>
    ''' Runs only for Ed2. A matched input measurement replaces the whole template entry, including
    ''' any Deadband and Multiplier set by Update_ConfDA.
    ''' </summary>
    Private Function Update_Measurements() As Boolean
        For Each obj As cMeas_object In Me.m_MCL_Data_in.Measurements.Definitions
            Dim IsFound As Boolean = False
            For index As Integer = 0 To Me.m_MCL_Data_out.Measurements.Definitions.Length - 1
                If obj.SCL_Name.Equals(Me.m_MCL_Data_out.Measurements.Definitions(index).SCL_Name) Then
                    Me.m_MCL_Data_out.Measurements.Definitions(index) = CType(obj.Clone, cMeas_object)
                    IsFound = True
                    Exit For
                End If
            Next
            If Not IsFound Then
                'The Object data attribute has not been found in the new ICD file.
                Dim str As String = My.Resources.UPDATE_MEASDA_DISCARDED
                str = str.Replace("%s", obj.SCL_Name)
                Me.m_Report.Add(str)
            End If
        Next
        Update_Measurements = True
    End Function

    ''' <summary>
    ''' For a matched control object, ctlModel and sboTimeout come from the input only when the
    ''' template marks them configurable, even if the input did not. If only the input marked one
    ''' configurable, it is reported. If neither did, the template value stays and nothing is
    ''' reported.
    ''' </summary>
    Private Function Update_ControlObjects() As Boolean
        For Each obj As cControl_object In Me.m_MCL_Data_in.Control_objects.Definitions
            Dim IsFound As Boolean = False
            For index As Integer = 0 To Me.m_MCL_Data_out.Control_objects.Definitions.Length - 1
                If obj.SCL_Name.Equals(Me.m_MCL_Data_out.Control_objects.Definitions(index).SCL_Name) Then
                    'The Object is found for the Control access point. 
                    'Updating CtlModel
                    If Me.m_MCL_Data_out.Control_objects.Definitions(index).ctlModel.Is_configurable Then
                        'If the DA ctlModel in the new ICD is configurable, then it si modified with the value from the input/original MCL
                        Me.m_MCL_Data_out.Control_objects.Definitions(index).ctlModel = DirectCast(obj.ctlModel.Clone, cConf_DA)
                    ElseIf obj.ctlModel.Is_configurable Then
                        'If the input/original MCL defined the ctlModel as configurable, but the DA ctlModel is NOT configurable anymore, then this DA mus be discarted. 
                        Me.m_Report.Add(My.Resources.UPDATE_CTL_MODEL_DISCARDED.Replace("%s", obj.SCL_Name))
                    End If
                    'Updating SBO Timeout
                    If Me.m_MCL_Data_out.Control_objects.Definitions(index).sboTimeout.Is_configurable Then
                        Me.m_MCL_Data_out.Control_objects.Definitions(index).sboTimeout = DirectCast(obj.sboTimeout.Clone, cConf_DA)
                    ElseIf obj.sboTimeout.Is_configurable Then
                        'If the input/original MCL defined the sboTimeout as configurable, but the DA sboTimeout is NOT configurable anymore, then this DA mus be discarted. 
                        Me.m_Report.Add(My.Resources.UPDATE_CTL_TIMEOUT_DISCARDED.Replace("%s", obj.SCL_Name))
                    End If
                    IsFound = True
                    Exit For
                End If
            Next
            If Not IsFound Then
                'The Object data attribute has not been found in the new ICD file.
                Dim str As String = My.Resources.UPDATE_CTL_DISCARDED
                str = str.Replace("%s", obj.SCL_Name)
                Me.m_Report.Add(str)
            End If
        Next
        Update_ControlObjects = True
    End Function

End Class
