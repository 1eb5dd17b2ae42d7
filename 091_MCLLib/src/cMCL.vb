' Builds an in-memory MCL configuration (cMCLData) for one IED by reading an SCL file through
' SCLLib.cSCL. There are two passes: GenerateMCLFromSCL, and GenerateMCLFromSCLEd2, which also
' copies VLAN, port assignment, fixed-offset and PB data and, when supported, sampled-value
' subscriptions. Both run the same stages in the same order: version and IED details,
' communications, SNTP, GOOSE publishing, external bindings, a cleanup of incomplete mapped
' signals, datasets, report control blocks, control objects, configurable attributes and
' measurement grouping. StatusMessage is raised before each stage, and the private helpers convert
' SCL type names, binding codes and attribute values into MCL enumerations. Each run ends with
' cMCL_version_validator, whose outcome sets the warning state read through Has_warning and
' Warning, so that state reflects only the most recent run.
Imports MCLLib.cMCLData.cDatasets.cDataset
Imports MCLLib.cMCLData.cPublishing
Imports MCLLib.cMCLData.cReportControlBlocks.cReport_Control_Block
Imports MCLLib.cMCLData.cExternal_binding
Imports MCLLib.cMCL_conf_data_attributes.cConf_DA
Imports MCLLib.cMCLData.cfcdamartix.cFCDA

''' <summary>
''' Holds only the SCL file name and the warning state of the last generation. Each generate call
''' opens its own cSCL reader, so one instance can be reused for several IEDs of the same file.
''' </summary>
Public Class cMCL

    ''' <summary>
    ''' Tri-state used only by the Ed.2 generator. IGNORE is for IED types that do not match
    ''' P40_TYPE. NO is for matching types until a high-performance GOOSE dataset is found, and YES
    ''' once one is found.
    ''' </summary>
    Public Enum HpgAvailable
        NO
        YES
        IGNORE
    End Enum

    ''' <summary>
    ''' Compared case-insensitively against dataset definitions in the Ed.2 pass. Only a dataset of
    ''' this name in LD instance System with LN class LLN0 turns HpgSupport to YES.
    ''' </summary>
    Public Const PRE_CONF_GOOSE_DATASET_NAME As String = "HighPerformGOOSE"
    Public Const PRE_CONF_GCB_NAME As String = "gcb01"
    ''' <summary>
    ''' Written in the LD/LN$dataset form used for dataset references in the publishing section, but
    ''' without the IED-name prefix that section puts directly in front of the LD instance.
    ''' </summary>
    Public Const PRE_CONF_GCB01_DATASET_REF As String = "System/LLN0$HighPerformGOOSE"
    ''' <summary>
    ''' Backslash-separated like the GCBName values built from LD instance, LN name and control
    ''' block name in the publishing section.
    ''' </summary>
    Public Const PRE_CONF_GCB_NAME_FULL As String = "System\LLN0\gcb01"

    ''' <summary>
    ''' Pattern for the VB Like operator: a P, then any single character, then a 4, then anything.
    ''' An IED type that matches it starts HpgSupport at NO instead of IGNORE.
    ''' </summary>
    Public Const P40_TYPE As String = "P?4*"

    Public Const VO_LN_NAME As String = "GosGGIO2"

    ''' <summary>
    ''' Raised with a resource text at the start of each generation stage so a caller can show
    ''' progress. Handlers run synchronously inside the generate call, so a slow handler delays
    ''' generation.
    ''' </summary>
    Public Event StatusMessage(ByVal Msg As String)

    ''' <summary>
    ''' Set only by the constructor. When it is Nothing or empty, both generate functions return
    ''' Nothing before touching the warning state.
    ''' </summary>
    Private m_SCLFilename As String = String.Empty

    ''' <summary>
    ''' Overwritten at the end of every successful generate call with the negation of the
    ''' validator's result, and read through Has_warning.
    ''' </summary>
    Private m_Warning_indicator As Boolean = False
    ''' <summary>
    ''' Passed to Validate_contents at the end of each run and exposed through the Warning property.
    ''' It starts out empty.
    ''' </summary>
    Private m_Warning_infomation As String = String.Empty

    ''' <summary>
    ''' Stores the path without checking it. An empty path is only detected later, when a generate
    ''' call returns Nothing.
    ''' </summary>
    Public Sub New(SCLFilename As String)
        m_SCLFilename = SCLFilename
    End Sub

    ''' <summary>
    ''' Ed.1 variant. Opens the SCL file, fills a fresh cMCLData section by section for the IED and
    ''' access point named in IEDIdentification, and returns it. When validation reports a problem,
    ''' it returns the validator's clone instead. Convert calls on SCL text propagate
    ''' FormatException or OverflowException to the caller when the text is not a valid number.
    ''' </summary>
    Public Function GenerateMCLFromSCL(IEDIdentification As SCLLib.cIEDIdentification) As cMCLData

        If String.IsNullOrEmpty(m_SCLFilename) Then Return Nothing

        Dim SCL As New SCLLib.cSCL(m_SCLFilename)

        Dim MCLData = New cMCLData

        ' Shared index into the target arrays. Each section resets it before its own loop, so its
        ' value must not be relied on across sections.
        Dim cnt As Integer

        ' The version numbers are copied into MCLData.Version before IsRejuvenated is read on the
        ' next statement.
        Dim MCLVersion = SCL.Get_MCL_version(IEDIdentification.IEDName)
        MCLData.Version.Major_version = MCLVersion.Major_version
        MCLData.Version.Minor_version = MCLVersion.Minor_version

        ' Captured once. It decides whether second-Ethernet details, the bPublishIx1 flag and Ix2
        ' GOOSE addressing are copied later in this function.
        Dim SupportsEd2 = MCLData.IsRejuvenated

        MCLData.IEC_Ed = SCL.Get_IEC_Edition

        RaiseEvent StatusMessage(My.Resources.STATUS_IED_DETAILS)

        MCLData.IEDDetails.SCLID = IEDIdentification.SCLHeader.HeaderID
        MCLData.IEDDetails.SCLVersion = IEDIdentification.SCLHeader.HeaderVersion

        ' SCLVersion becomes HeaderVersion, plus a dot and HeaderRevision when a revision exists.
        ' For example, version 2 with revision A gives 2.A, while version 2 with no revision stays
        ' 2.
        If Not String.IsNullOrEmpty(IEDIdentification.SCLHeader.HeaderRevision) Then
            MCLData.IEDDetails.SCLVersion += "."
            MCLData.IEDDetails.SCLVersion += IEDIdentification.SCLHeader.HeaderRevision
        End If

        MCLData.IEDDetails.IEDName = IEDIdentification.IEDName
        MCLData.IEDDetails.SavedIEDName = IEDIdentification.IEDName
        MCLData.IEDDetails.UniqueID = SCL.GetUniqueID(IEDIdentification.IEDName)


        RaiseEvent StatusMessage(My.Resources.STATUS_ETHERNET_CONFIGURATION)
        MCLData.CommunicationsConfig.APName = IEDIdentification.APName
        MCLData.CommunicationsConfig.Subnetwork_name = IEDIdentification.SubNetworkName


        ' Address details of the first Ethernet port for this IED and access point are copied as a
        ' whole by CopyEth1. Media and timeout are then handled separately because they arrive as
        ' text.
        Dim ethcfg = SCL.ExtractAddressConfiguration(IEDIdentification.IEDName, IEDIdentification.APName)


        MCLData.CommunicationsConfig.CopyEth1(ethcfg)

        ' Only the exact, case-sensitive text 10BaseT selects BaseT10. Any other non-empty media
        ' text selects FOC, and an empty one leaves the default set by cMCLData.
        If Not String.IsNullOrEmpty(ethcfg.DefaultMedia) Then
            MCLData.CommunicationsConfig.DefaultMedia = IIf( _
                String.Equals(ethcfg.DefaultMedia, "10BaseT"), _
                MediaType.BaseT10, MediaType.FOC)
        End If
        ' Convert.ToUInt32 throws on non-numeric or negative text, so a malformed timeout stops
        ' the whole generation instead of being skipped.
        If Not String.IsNullOrEmpty((ethcfg.Timeout)) Then MCLData.CommunicationsConfig.Timeout = Convert.ToUInt32(ethcfg.Timeout)

        MCLData.CommunicationsConfig.TCPKeepAlive = SCL.GetTCPKeepAliveEd2(IEDIdentification.IEDName, IEDIdentification.APName)

        If SupportsEd2 Then MCLData.CommunicationsConfig.CopyEth2(SCL.GetEth2AddressDetails(IEDIdentification.IEDName, IEDIdentification.APName))
        RaiseEvent StatusMessage(My.Resources.STATUS_SNTP_CONFIGURATION)

        ' The capability arrives as text giving the number of SNTP server slots. Convert.ToInt16
        ' turns it into a count, and a count of zero skips the whole server block, leaving
        ' SNTPServers as cMCLData created it.
        Dim sntp_cap As String = SCL.GetSNTPServerCapability(IEDIdentification.IEDName)

        MCLData.SNTPConfig.Time_server = SCL.Get_clock_source_support(IEDIdentification.IEDName, IEDIdentification.APName)
        If Convert.ToInt16(sntp_cap) <> 0 Then
            ' The array is resized to exactly the capability, then every slot gets a new
            ' cSNTPServer so later code can assign into any index without a null check. For
            ' example, a capability of 2 gives slots 0 and 1.
            Array.Resize(Of cSNTPServer)(MCLData.SNTPConfig.SNTPServers, Convert.ToInt16(sntp_cap))
            cnt = 0
            For Each sntp_server In MCLData.SNTPConfig.SNTPServers
                MCLData.SNTPConfig.SNTPServers(cnt) = New cSNTPServer
                cnt += 1
            Next

            ' Servers described in the communication section take priority. The Ed.2 parameter
            ' lookup below is only a fallback used when that list is empty.
            Dim sntpServers As SCLLib.cSNTPServer() = SCL.ExtractSNTPServers()

            If sntpServers.Length = 0 Then
                '*******************************************************************************
                'See if the Ed.2 SNTP address can be extracted, this needs to be done as 
                'these Ed.2 IEDs do no need to include an ErSetEthMsg in their IED GOOSE
                'and/or start/end of SG's
                '*******************************************************************************
                Dim ED2_SNTPIpAdd_primary As String = String.Empty
                Dim ED2_SNTPIpAdd_secondary As String = String.Empty

                ' PollRate is handed to the same lookup as the two address strings. The primary
                ' address is written only when it is non-empty and the capability, read again with
                ' CDbl, gives at least one slot, which guarantees index 0 exists.
                SCL.GetSNTPParametersEd2(IEDIdentification.IEDName, MCLData.SNTPConfig.PollRate, ED2_SNTPIpAdd_primary, ED2_SNTPIpAdd_secondary)
                '*******************************************************************************
                '*******************************************************************************
                If Not String.IsNullOrEmpty(ED2_SNTPIpAdd_primary) AndAlso CDbl(sntp_cap) > 0 Then
                    MCLData.SNTPConfig.SNTPServers(0).IPAddress = ED2_SNTPIpAdd_primary

                    ' The secondary address needs a primary address, its own non-empty text, and
                    ' at least two slots, so that index 1 exists.
                    If Not String.IsNullOrEmpty(ED2_SNTPIpAdd_secondary) AndAlso CDbl(sntp_cap) > 1 Then
                        MCLData.SNTPConfig.SNTPServers(1).IPAddress = ED2_SNTPIpAdd_secondary
                    End If
                End If
            Else
                cnt = 0
                For Each sntpServer In sntpServers
                    ' A server is skipped only when both its IED name and its access point equal
                    ' this IED's, so an IED never lists itself. A server matching on just one of
                    ' the two still counts as a different server.
                    If Not String.Equals(sntpServer.IEDName, IEDIdentification.IEDName) _
                        Or Not String.Equals(sntpServer.APName, IEDIdentification.APName) Then
                        ' Unconnected servers are ignored and do not use up a slot. Slots fill in
                        ' the order the SCL returns the servers.
                        If sntpServer.Connected Then
                            '**************************************
                        MCLData.SNTPConfig.SNTPServers(cnt).IEDName = sntpServer.IEDName
                        MCLData.SNTPConfig.SNTPServers(cnt).APName = sntpServer.APName
                        MCLData.SNTPConfig.SNTPServers(cnt).SubNetwork = sntpServer.SubNetworkName

                        ' An empty IP address leaves whatever the slot already holds, rather than
                        ' clearing it.
                        If Not String.IsNullOrEmpty(sntpServer.IPAddress) Then MCLData.SNTPConfig.SNTPServers(cnt).IPAddress = sntpServer.IPAddress
                        '**************************************
                        cnt += 1
                        ' Stops once every slot is used. For example, with two slots and three
                        ' connected foreign servers, the third server is dropped.
                        If cnt = MCLData.SNTPConfig.SNTPServers.Length Then Exit For '**
                        End If
                    End If
                Next
            End If
        End If


        RaiseEvent StatusMessage(My.Resources.STATUS_PUBLISHING_CONFIGURATION)

        MCLData.Publishing.Configurable_datasets = SCL.Get_configurable_GCB_Dataset_support(IEDIdentification.IEDName)

        ' One cService is created per GOOSE control block of this IED and access point, in the
        ' same order. The fill loop then uses cnt as a shared index, so Services(cnt) always
        ' belongs to the current block.
        Dim gcbs As SCLLib.cGooseControlBlock() = _
            SCL.ExtractGooseControlBlocks(IEDIdentification.IEDName, IEDIdentification.APName)

        ' When there are no blocks, Services is left as cMCLData created it.
        If gcbs.Length <> 0 Then
            Array.Resize(Of cService)(MCLData.Publishing.Services, gcbs.Length)
            cnt = 0
            For Each sv_transmitter In MCLData.Publishing.Services
                MCLData.Publishing.Services(cnt) = New cService
                cnt += 1
            Next

            cnt = 0
            For Each gcb In gcbs
                ' Only the exact type text GSSE yields the GSSE service. Anything else, including
                ' an empty type, is treated as GOOSE.
                MCLData.Publishing.Services(cnt).Type = _
                    IIf(String.Equals(gcb.Type, "GSSE"), _
                    eCommsService.GSSE, eCommsService.GOOSE)
                ' GCBName has the form LD\LN\name, where LN joins prefix, class and instance. For
                ' example, LD System, LN LLN0 and block gcb01 give System\LLN0\gcb01.
                MCLData.Publishing.Services(cnt).GCBName = gcb.LDName.Inst & "\" & _
                    gcb.LNName.Prefix & gcb.LNName.lnClass & gcb.LNName.Inst & "\" & _
                    gcb.Name

                ' The dataset reference puts the IED name directly in front of the LD instance
                ' with no separator, then /LN$dataset. For example, IED1, System, LLN0 and DS1
                ' give IED1System/LLN0$DS1. A block without a dataset leaves the service's default
                ' DataSet.
                If Not String.IsNullOrEmpty(gcb.DataSet) Then MCLData.Publishing.Services(cnt).DataSet = _
                    IEDIdentification.IEDName & gcb.LDName.Inst & "/" & _
                    gcb.LNName.Prefix & gcb.LNName.lnClass & gcb.LNName.Inst & "$" & gcb.DataSet

                MCLData.Publishing.Services(cnt).GoID = gcb.GoID


                If Not String.IsNullOrEmpty(gcb.ConfRev) Then
                    MCLData.Publishing.Services(cnt).ConfRev = Convert.ToUInt32(gcb.ConfRev)
                End If
                ' Address settings are looked up by block name and LD instance. When the block is
                ' not connected, the service keeps only its type, name, dataset, GoID and ConfRev.
                Dim gcbadd = SCL.ExtractGooseAddressConfiguration( _
                    IEDIdentification.IEDName, IEDIdentification.APName, _
                    gcb.Name, gcb.LDName.Inst)

                If gcbadd.Connected Then
                    MCLData.Publishing.Services(cnt).CopyIx1(gcbadd)
                    If Not String.IsNullOrEmpty(gcbadd.MinTime) Then MCLData.Publishing.Services(cnt).MinTime = Convert.ToUInt32(gcbadd.MinTime)
                    If Not String.IsNullOrEmpty(gcbadd.MaxTime) Then MCLData.Publishing.Services(cnt).MaxTime = Convert.ToUInt32(gcbadd.MaxTime)

                    ' Second-interface data is read only for rejuvenated data. A Nothing result
                    ' from the Ix2 lookup leaves the Ix2 settings at their defaults.
                    If SupportsEd2 Then
                        MCLData.Publishing.Services(cnt).bPublishIx1 = gcbadd.bPublish
                        Dim gcb_ed2_add = SCL.ExtractGooseIx2AddressConfig( _
                            IEDIdentification.IEDName, IEDIdentification.APName, _
                            gcb.Name, gcb.LDName.Inst)


                        If gcb_ed2_add IsNot Nothing Then MCLData.Publishing.Services(cnt).CopyIx2(gcb_ed2_add)
                    End If
                End If

                cnt += 1
            Next
        End If

        RaiseEvent StatusMessage(My.Resources.STATUS_EXTERNAL_BINDING)

        ' The signals the IED supports for external binding become Mapped_signals, one entry each
        ' and in the same order. That shared ordering is what lets the matching loop further down
        ' use its position counter as an index into Mapped_signals.
        Dim ext_bnd_sigs As SCLLib.cExternalBoundSignal() = _
            SCL.IEDSupportedExternalSignals(IEDIdentification.IEDName, IEDIdentification.APName)


        If ext_bnd_sigs.Length <> 0 Then
            Array.Resize(Of cSignal)(MCLData.ExternalBinding.Mapped_signals, ext_bnd_sigs.Length)


            cnt = 0
            For Each bndsig In ext_bnd_sigs
                MCLData.ExternalBinding.Mapped_signals(cnt) = New cSignal
                MCLData.ExternalBinding.Mapped_signals(cnt).DestPath_LD = bndsig.LDName.Inst
                MCLData.ExternalBinding.Mapped_signals(cnt).DestPath_LN = bndsig.LNName.SCL_name
                MCLData.ExternalBinding.Mapped_signals(cnt).DestPath_FC = bndsig.ExtRef.InternalAddress_FC
                MCLData.ExternalBinding.Mapped_signals(cnt).DestPath_DA = bndsig.ExtRef.InternalAddress
                ' The SCL binding code goes through Convert_binding_type_to_mcl. Codes other than
                ' VI, OrdRun and ANI become UNKNOWN.
                MCLData.ExternalBinding.Mapped_signals(cnt).Binding_type = Convert_binding_type_to_mcl(bndsig.Binding_type)

                cnt += 1
            Next


            ' This second list holds the bindings actually configured for the IED. Each one is
            ' matched to a supported signal and given its source details, or it is added to
            ' Unmapped_signals or Invalid_signals.
            Dim extbndsigs As SCLLib.cExternalBoundSignal() = _
                SCL.ExtractExternalBoundSignals(IEDIdentification.IEDName, IEDIdentification.APName)

            For Each extbnd In extbndsigs
                Dim sig_found = False
                Dim new_sig As cSignal = Nothing
                cnt = 0

                '****************************************************************************
                'Check if the signal has an Internal Address specified, the internal address
                'may not be specified and the documenteation may make reference to the fact
                '****************************************************************************
                If String.IsNullOrEmpty(extbnd.ExtRef.InternalAddress) Then
                    Dim LN_match As Boolean = False
                    ' Declared before the loop so that, after Exit For, it still refers to the
                    ' matched supported signal. The unmapped entry below reads its binding type
                    ' and destination from it.
                    Dim map_sig As SCLLib.cExternalBoundSignal = Nothing

                    '*********************************************************************
                    'Find the validated signal so that a valid Internal address can be used
                    '*********************************************************************
                    For Each map_sig In ext_bnd_sigs
                        ' Without an internal address the match is coarser: only the LD instance
                        ' and the LN name must agree. The first supported signal of that logical
                        ' node therefore supplies the binding type and destination.
                        If extbnd.LDName.Inst.Equals(map_sig.LDName.Inst) AndAlso _
                            extbnd.LNName.SCL_name.Equals(map_sig.LNName.SCL_name) Then
                            LN_match = True
                            Exit For
                        End If
                    Next
                    '****************************************************************************
                    '****************************************************************************

                    If LN_match Then
                        ' Unmapped_signals grows by one for each such match. The new element is
                        ' created first and then filled through new_sig, which refers to that same
                        ' array element.
                        cnt = MCLData.ExternalBinding.Unmapped_signals.Length
                        Array.Resize(Of cSignal)(MCLData.ExternalBinding.Unmapped_signals, cnt + 1)
                        MCLData.ExternalBinding.Unmapped_signals(cnt) = New cSignal
                        new_sig = MCLData.ExternalBinding.Unmapped_signals(cnt)


                        new_sig.Binding_type = Convert_binding_type_to_mcl(map_sig.Binding_type)
                        new_sig.DestPath_LD = map_sig.LDName.Inst
                        new_sig.DestPath_LN = map_sig.LNName.SCL_name

                        sig_found = True
                    End If
                Else
                    ' With an internal address, LD instance, LN prefix, class, instance and
                    ' internal address must all agree. The plain And evaluates all five
                    ' comparisons. cnt counts positions in ext_bnd_sigs, which matches positions
                    ' in Mapped_signals.
                    For Each Sig In ext_bnd_sigs
                        If Sig.LDName.Inst = extbnd.LDName.Inst And _
                        Sig.LNName.Prefix = extbnd.LNName.Prefix And _
                        Sig.LNName.lnClass = extbnd.LNName.lnClass And _
                        Sig.LNName.Inst = extbnd.LNName.Inst And _
                        Sig.ExtRef.InternalAddress = extbnd.ExtRef.InternalAddress Then
                            ' new_sig now refers to the existing mapped entry, so the updates
                            ' below change Mapped_signals in place rather than adding a copy.
                            new_sig = MCLData.ExternalBinding.Mapped_signals(cnt)
                            sig_found = True
                            Exit For
                        End If
                        cnt += 1
                    Next
                End If

                Dim srcLDstr As String = Nothing

                If sig_found Then
                    ' The source path is IED\LD\LN\DO, plus .DA when a DA name exists. For
                    ' example, IED2, LD1, GGIO1, Ind1 and stVal give IED2\LD1\GGIO1\Ind1.stVal.
                    ' TrimEnd then removes the trailing backslash left when the DO name is empty.
                    new_sig.SrcPath = extbnd.ExtRef.SrcIEDName & "\" & _
                        extbnd.ExtRef.SrcPath.LD.Inst & "\" & _
                        extbnd.ExtRef.SrcPath.LN.Prefix & _
                        extbnd.ExtRef.SrcPath.LN.lnClass & _
                        extbnd.ExtRef.SrcPath.LN.Inst & "\" & _
                        extbnd.ExtRef.SrcPath.DOName & _
                        IIf(Not String.IsNullOrEmpty(extbnd.ExtRef.SrcPath.DAName), ".", "") & _
                        extbnd.ExtRef.SrcPath.DAName

                    new_sig.SrcPath = new_sig.SrcPath.TrimEnd("\"c)
                    ' This is the search key for datasets: LD/LN.DO, then a dot only when a DA
                    ' name exists, then q. For example, it gives LD1/GGIO1.Ind1.q when a DA name
                    ' exists and LD1/GGIO1.Ind1q when it does not.
                    srcLDstr = extbnd.ExtRef.SrcPath.LD.Inst & "/" & _
                        extbnd.ExtRef.SrcPath.LN.Prefix & _
                        extbnd.ExtRef.SrcPath.LN.lnClass & _
                        extbnd.ExtRef.SrcPath.LN.Inst & "." & _
                        extbnd.ExtRef.SrcPath.DOName & _
                        IIf(Not String.IsNullOrEmpty(extbnd.ExtRef.SrcPath.DAName), ".", "") & "q"

                    Dim enumName As String = String.Empty

                    ' enumName is handed to the type lookup together with the source IED and path.
                    ' An empty type text skips all further enrichment, so the signal keeps only
                    ' its source path.
                    Dim sclDType = SCL.GetDataElementType(extbnd.ExtRef.SrcIEDName, extbnd.ExtRef.SrcPath, enumName)

                    If Not String.IsNullOrEmpty(sclDType) Then
                        ' ENUM_INT8 is only a starting value. Only a type reported as ENUM (any
                        ' case) asks the SCL for its real size, which then chooses Int8, Int16 or
                        ' Int32 in Get_GSE_Base_datatype.
                        Dim enumsize = SCLLib.cSCL.ENUM_SIZE.ENUM_INT8

                        If String.Equals(sclDType.ToUpperInvariant, "ENUM") Then
                            enumsize = SCL.DetermineEnumerationSize(enumName)
                        End If

                        new_sig.DataType = Get_GSE_Base_datatype(sclDType, enumsize)

                        ' Unknown and Quality types are not searched for in datasets, so such
                        ' signals get no GoID, dataset, indices or address from this step.
                        If new_sig.DataType <> enumGSEBaseType.Unknown And new_sig.DataType <> enumGSEBaseType.Quality Then

                            ' Every dataset of the source IED that contains the signal is visited,
                            ' and within each, every GOOSE block publishing it. The Exit For
                            ' further down leaves only the block loop, so a later dataset with
                            ' blocks overwrites the values written for an earlier one.
                            Dim DSREF = SCL.ExtractDataSetsThatContainASignalForGSE(extbnd.ExtRef.SrcIEDName, extbnd.ExtRef.SrcPath, srcLDstr)


                            For Each ds In DSREF
                                Dim ds_gcbs = SCL.ExtractGooseControlBlocksByDataSetName(extbnd.ExtRef.SrcIEDName, ds.APName, ds.Name)
                                For Each GCB In ds_gcbs
                                    new_sig.Type = IIf(String.Equals(GCB.Type, "GSSE"), eCommsService.GSSE, eCommsService.GOOSE)
                                    new_sig.GoID = GCB.GoID
                                    new_sig.DataSet = extbnd.ExtRef.SrcIEDName & GCB.LDName.Inst & "/" & GCB.LNName.Prefix & GCB.LNName.lnClass & GCB.LNName.Inst & "$" & ds.Name
                                    If Not String.IsNullOrEmpty(GCB.ConfRev) Then
                                        new_sig.ConfRev = Convert.ToUInt32(GCB.ConfRev)
                                    End If
                                    new_sig.DataObjectIndex = ds.Indexes.DataObjectIndex
                                    new_sig.DataAttributeIndex = ds.Indexes.DataAttributeIndex
                                    ' For SPS and DPS (and Unknown), the quality is a sibling
                                    ' attribute inside the same data object, at attribute index 2.
                                    ' Otherwise it is taken from the dataset's quality object at
                                    ' attribute index 1.
                                    If Is_complex_datatype(new_sig.DataType) Then
                                        new_sig.QualObjectIndex = ds.Indexes.DataObjectIndex
                                        new_sig.QualAttributeIndex = 2
                                    Else
                                        new_sig.QualObjectIndex = ds.Indexes.QualityObjectIndex
                                        new_sig.QualAttributeIndex = 1
                                    End If
                                    ' A zero quality object index means no quality member was
                                    ' found. The flag records that, and the index is forced to 1,
                                    ' so the stored index is never 0.
                                    If new_sig.QualObjectIndex = 0 Then
                                        new_sig.QualObjectFlag = False
                                        new_sig.QualObjectIndex = 1
                                    Else
                                        new_sig.QualObjectFlag = True
                                    End If
                                    Dim gcbaddress = SCL.ExtractGooseAddressConfiguration(extbnd.ExtRef.SrcIEDName, ds.APName, GCB.Name, GCB.LDName.Inst)
                                    If gcbaddress.Connected Then
                                        ' The APPID text is parsed as hexadecimal, since &H10 is
                                        ' base 16. For example, 3FFF gives 16383. An empty APPID
                                        ' keeps the value from an earlier pass.
                                        If Not String.IsNullOrEmpty(gcbaddress.AppID) Then new_sig.AppID = Convert.ToUInt32(gcbaddress.AppID, &H10)
                                        ' Any connected block ends the block loop, whether or not
                                        ' it carries a MAC address. Unconnected blocks are skipped
                                        ' and the next block is tried, so the values can come from
                                        ' a block with no address.
                                        If String.IsNullOrEmpty(gcbaddress.MACAddress) Then
                                            Exit For
                                        Else
                                            new_sig.MACAddress = gcbaddress.MACAddress
                                            Exit For
                                        End If
                                    End If
                                Next

                            Next
                        End If
                    End If

                Else
                    ' When no supported signal matched, the binding is listed in Invalid_signals
                    ' with only its source path (built as for mapped signals) and its destination
                    ' LD and LN.
                    Dim inv_cnt = MCLData.ExternalBinding.Invalid_signals.Length
                    Array.Resize(Of cSignal)(MCLData.ExternalBinding.Invalid_signals, inv_cnt + 1)
                    MCLData.ExternalBinding.Invalid_signals(inv_cnt) = New cSignal
                    MCLData.ExternalBinding.Invalid_signals(inv_cnt).SrcPath = (extbnd.ExtRef.SrcIEDName & "\" & _
                        extbnd.ExtRef.SrcPath.LD.Inst & "\" & _
                        extbnd.ExtRef.SrcPath.LN.Prefix & _
                        extbnd.ExtRef.SrcPath.LN.lnClass & _
                        extbnd.ExtRef.SrcPath.LN.Inst & "\" & _
                        extbnd.ExtRef.SrcPath.DOName & _
                        IIf(Not String.IsNullOrEmpty(extbnd.ExtRef.SrcPath.DAName), ".", "") & _
                        extbnd.ExtRef.SrcPath.DAName).TrimEnd("\"c)
                    MCLData.ExternalBinding.Invalid_signals(inv_cnt).DestPath_LD = extbnd.LDName.Inst
                    MCLData.ExternalBinding.Invalid_signals(inv_cnt).DestPath_LN = extbnd.LNName.SCL_name
                End If
            Next


        End If

        '#########################################################
        '#########################################################
        '#########################################################

        Dim invalid_ext_bindings As New List(Of String)
        ' Held as Object and tested with CBool below. It becomes True once any mapped signal has
        ' been cleared.
        Dim invaild_bindings_exist As Object

        invaild_bindings_exist = False

        ' Cleanup pass. A mapped signal is cleared when it lacks the minimal subscription data for
        ' its binding type but still carries a non-default MAC address or source path. Signals
        ' with neither are left as they are.
        For sig_cnt As Integer = 0 To MCLData.ExternalBinding.Mapped_signals.Length - 1
            If Not HasMinimalConfigSet(MCLData.ExternalBinding.Mapped_signals(sig_cnt)) AndAlso _
                HasAnyNotRequiredData(MCLData.ExternalBinding.Mapped_signals(sig_cnt)) Then
                ' Only the service type, binding type and the four destination path parts survive.
                ' They are saved in locals first, because the element is then replaced by a new
                ' cSignal that carries default values for every other field.
                Dim comms_type As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).Type
                Dim binding_type As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).Binding_type
                Dim LD As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_LD
                Dim LN As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_LN
                Dim FC As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_FC
                Dim DA As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_DA

                MCLData.ExternalBinding.Mapped_signals(sig_cnt) = New cSignal
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).Type = comms_type
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).Binding_type = binding_type
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_LD = LD
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_LN = LN
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_FC = FC
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_DA = DA
                '*************************************************************
                'Dont need to add the complete path to the list as the whole path
                'doesnt need to be added to the MCL file
                If MCLData.ExternalBinding.Mapped_signals(sig_cnt).Binding_type = eBindingType.UNIQUENESS_OF_CONTROL Then
                    MCLData.ExternalBinding.Mapped_signals(sig_cnt).DataType = enumGSEBaseType.Boolean
                ElseIf MCLData.ExternalBinding.Mapped_signals(sig_cnt).Binding_type = eBindingType.ANALOG_INPUTS Then
                    MCLData.ExternalBinding.Mapped_signals(sig_cnt).DataType = enumGSEBaseType.Float32
                End If

                invaild_bindings_exist = True

                ' The cleared signal's DestPath is collected for the warning dialog. Its source
                ' details are gone, so only the destination identifies it.
                invalid_ext_bindings.Add(MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath)
            End If
        Next

        ' Marks the data as internally modified, because the mapped signals no longer match the
        ' SCL. It then shows a single dialog, with an OK button only, listing every cleared
        ' destination path.
        If CBool(invaild_bindings_exist) Then
            MCLData.SetInternallyModified(True)
            gMsgBox.MessageBox.ShowWithLog(String.Format("{0}. {1}:", My.Resources.INVALID_EXTERNAL_BINDING_CONFIGURATION_DETECTED, My.Resources.FOLLOWING_MAPPINGS_CLEARED), My.Resources.WARINING, invalid_ext_bindings.ToArray, gMsgBox.Buttons.OKOnly, gMsgBox.InfoIcon.ExclamationIcon, gMsgBox.ButtonsLayout.VerticallythenLeftToRight)
        End If


        '#########################################################
        '#########################################################
        '#########################################################

        RaiseEvent StatusMessage(My.Resources.STATUS_DATASETS)
        ' Dataset section. Configurability and the maximum definition count are read first, then
        ' each SCL dataset definition becomes one cDataset with its members flattened to text.
        MCLData.Dataset.Are_configurable = SCL.Get_configurable_Dataset_support(IEDIdentification.IEDName)
        MCLData.Dataset.Max_supported = SCL.Get_max_num_dataset_defs(IEDIdentification.IEDName)

        Dim DsDefs As SCLLib.cDataSet_definition() = SCL.Extract_Dataset_definitions(IEDIdentification.IEDName, IEDIdentification.APName)
        cnt = 0
        If DsDefs.Length <> 0 Then
            ' Definitions is sized to the SCL definitions, and the iteration is driven by cnt, so
            ' DsDefs(cnt) is the source of Definitions(cnt). Nothing is added when the SCL has no
            ' definitions.
            Array.Resize(Of cDataset)(MCLData.Dataset.Definitions, DsDefs.Length)
            For Each Ds In MCLData.Dataset.Definitions
                Dim AttribCountInDS As Integer = 0
                MCLData.Dataset.Definitions(cnt) = New cDataset
                MCLData.Dataset.Definitions(cnt).Name = DsDefs(cnt).Name
                MCLData.Dataset.Definitions(cnt).LD_inst = DsDefs(cnt).Location.LD.Inst
                MCLData.Dataset.Definitions(cnt).LN_inst = DsDefs(cnt).Location.LN.Prefix & DsDefs(cnt).Location.LN.lnClass & DsDefs(cnt).Location.LN.Inst

                ' FCDA_Elements gets one slot per member, filled through AttribCountInDS in member
                ' order.
                Array.Resize(MCLData.Dataset.Definitions(cnt).FCDA_Elements, DsDefs(cnt).FCDA_elements.Length)

                For Each DaRef In DsDefs(cnt).FCDA_elements
                    ' Member text is LD/ (when an LD instance exists), then the LN, then .FC (or a
                    ' bare FC when the LN is empty), a dot before a DO, the DO and .DA. For
                    ' example, System, LLN0, ST, Beh and stVal give System/LLN0.ST.Beh.stVal.
                    Dim LDst As String = IIf(DaRef.LD.Inst.Length > 0, DaRef.LD.Inst & "/", "")
                    Dim LNst As String = DaRef.LN.Prefix & DaRef.LN.lnClass & DaRef.LN.Inst
                    Dim FCst As String = IIf(LNst.Length > 0, "." & DaRef.FC, DaRef.FC) & _
                        IIf(DaRef.DOName.Length > 0, ".", "")
                    Dim DaStr As String = DaRef.DOName & _
                        IIf(DaRef.DAName.Length > 0, ".", "") & DaRef.DAName

                    MCLData.Dataset.Definitions(cnt).FCDA_Elements(AttribCountInDS) = LDst & LNst & FCst & DaStr
                    '****************************************************
                    AttribCountInDS += 1
                Next

                cnt += 1
            Next
        End If


        RaiseEvent StatusMessage(My.Resources.STATUS_RCB_CONFIG)
        ' Report control blocks are read only when the IED allows configuring them. Otherwise
        ' Definitions is left as cMCLData created it.
        MCLData.ReportControlBlock.Are_configurable = SCL.Get_configurable_RCB_Dataset_support(IEDIdentification.IEDName)

        If MCLData.ReportControlBlock.Are_configurable Then
            Dim RCBDefs As SCLLib.cRCB_definition() = SCL.Get_ReportControlBlocks(IEDIdentification.IEDName, IEDIdentification.APName)

            If RCBDefs.Length <> 0 Then
                Array.Resize(Of cReport_Control_Block)(MCLData.ReportControlBlock.Definitions, RCBDefs.Length)

                cnt = 0
                ' Iteration is driven by cnt. Each block's name, location, report id, dataset
                ' reference (built like the GOOSE one, with the IED name prefixed), revision,
                ' buffering, times, trigger options and optional fields are copied one for one.
                For Each RCBDef In MCLData.ReportControlBlock.Definitions
                    MCLData.ReportControlBlock.Definitions(cnt) = New cReport_Control_Block
                    MCLData.ReportControlBlock.Definitions(cnt).Name = RCBDefs(cnt).Name
                    MCLData.ReportControlBlock.Definitions(cnt).LD_inst = RCBDefs(cnt).Location.LD.Inst
                    MCLData.ReportControlBlock.Definitions(cnt).LN_inst = RCBDefs(cnt).Location.LN.Prefix & RCBDefs(cnt).Location.LN.lnClass & RCBDefs(cnt).Location.LN.Inst
                    MCLData.ReportControlBlock.Definitions(cnt).Report_id = RCBDefs(cnt).Report_id
                    If Not String.IsNullOrEmpty(RCBDefs(cnt).Dataset) Then MCLData.ReportControlBlock.Definitions(cnt).Dataset = _
                        IEDIdentification.IEDName & RCBDefs(cnt).Location.LD.Inst & "/" & _
                        RCBDefs(cnt).Location.LN.Prefix & RCBDefs(cnt).Location.LN.lnClass & RCBDefs(cnt).Location.LN.Inst & "$" & _
                        RCBDefs(cnt).Dataset
                    MCLData.ReportControlBlock.Definitions(cnt).ConfRev = RCBDefs(cnt).ConfRev
                    MCLData.ReportControlBlock.Definitions(cnt).Buffered = RCBDefs(cnt).Buffered
                    MCLData.ReportControlBlock.Definitions(cnt).Description = RCBDefs(cnt).Description
                    MCLData.ReportControlBlock.Definitions(cnt).BufTime = RCBDefs(cnt).BufTime
                    MCLData.ReportControlBlock.Definitions(cnt).IntgPd = RCBDefs(cnt).IntgPd
                    MCLData.ReportControlBlock.Definitions(cnt).Trigger_options.Data_change = RCBDefs(cnt).Trigger_options.Data_change
                    MCLData.ReportControlBlock.Definitions(cnt).Trigger_options.Data_update = RCBDefs(cnt).Trigger_options.Data_update
                    MCLData.ReportControlBlock.Definitions(cnt).Trigger_options.Integrity_period = RCBDefs(cnt).Trigger_options.Integrity_period
                    MCLData.ReportControlBlock.Definitions(cnt).Trigger_options.Quality_change = RCBDefs(cnt).Trigger_options.Quality_change
                    MCLData.ReportControlBlock.Definitions(cnt).Trigger_options.General_interrogation = RCBDefs(cnt).Trigger_options.General_interrogation
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Config_revision_included = RCBDefs(cnt).Option_fields.Config_revision_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.DataRef_included = RCBDefs(cnt).Option_fields.DataRef_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Dataset_included = RCBDefs(cnt).Option_fields.Dataset_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.EntryID_included = RCBDefs(cnt).Option_fields.EntryID_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Reason_code_included = RCBDefs(cnt).Option_fields.Reason_code_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Seq_num_included = RCBDefs(cnt).Option_fields.Seq_num_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Timestamp_included = RCBDefs(cnt).Option_fields.Timestamp_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Buffer_overflow_included = RCBDefs(cnt).Option_fields.Buffer_overflow_included
                    cnt += 1
                Next
            End If
        End If

        RaiseEvent StatusMessage(My.Resources.STATUS_CONTROL)
        ' Control objects are read here and are also passed to ExtractConfigurableDataAttributes
        ' later, so this call must stay ahead of the configurable-attribute section.
        Dim ctl_objs As SCLLib.cControlObject() = SCL.ExtractControlObjects(IEDIdentification.IEDName, IEDIdentification.APName)

        If ctl_objs.Length <> 0 Then
            Array.Resize(Of cControl_object)(MCLData.Control_objects.Definitions, ctl_objs.Length)

            cnt = 0
            For Each ctl_obj In MCLData.Control_objects.Definitions
                MCLData.Control_objects.Definitions(cnt) = New cControl_object
                ' Name is the DO name alone, and LD and LN come from the control object's own
                ' path. ctlModel and sboTimeout each carry their own attribute paths, copied
                ' below.
                MCLData.Control_objects.Definitions(cnt).Name = ctl_objs(cnt).id.DOName
                MCLData.Control_objects.Definitions(cnt).LD_inst = ctl_objs(cnt).id.LD.Inst
                MCLData.Control_objects.Definitions(cnt).LN_inst = ctl_objs(cnt).id.LN.SCL_name

                Dim datatype = String.Empty
                Dim enumname As String = String.Empty
                Dim enum_value As Integer = 0


                MCLData.Control_objects.Definitions(cnt).ctlModel.DA_LD = ctl_objs(cnt).ctlModel.id.LD.Inst
                MCLData.Control_objects.Definitions(cnt).ctlModel.DA_LN = ctl_objs(cnt).ctlModel.id.LN.SCL_name
                MCLData.Control_objects.Definitions(cnt).ctlModel.DA_FC = ctl_objs(cnt).ctlModel.id.FC
                ' The attribute name joins DO and DA with a dot only when a DA name exists. For
                ' example, DO ctlModel with no DA stays ctlModel.
                MCLData.Control_objects.Definitions(cnt).ctlModel.Name = ctl_objs(cnt).ctlModel.id.DOName & _
                    IIf(Not String.IsNullOrEmpty(ctl_objs(cnt).ctlModel.id.DAName), "." & ctl_objs(cnt).ctlModel.id.DAName, "")
                MCLData.Control_objects.Definitions(cnt).ctlModel.Is_configurable = ctl_objs(cnt).ctlModel.Configurable
                ' For a configurable ctlModel, the SCL type is resolved. For an enumeration, its
                ' values are loaded so the SCL text can be stored as the ordinal that
                ' Enum_definition holds for it. A lookup result of -1 is replaced by 0.
                If ctl_objs(cnt).ctlModel.Configurable Then

                    datatype = SCL.GetDataElementType(IEDIdentification.IEDName, ctl_objs(cnt).ctlModel.id, enumname)
                    MCLData.Control_objects.Definitions(cnt).ctlModel.Datatype = Get_Base_datatype(datatype)
                    If MCLData.Control_objects.Definitions(cnt).ctlModel.Datatype = enumBaseDataType.ENUM Then
                        MCLData.Control_objects.Definitions(cnt).ctlModel.Associated_enum = enumname
                        BuildEnumeration_def(SCL, enumname, MCLData.Control_objects.Definitions(cnt).ctlModel.Enum_definition)
                    End If
                    ' This checks the enumeration name rather than the data type. So a
                    ' configurable ctlModel that is not enumerated stores enum_value's initial 0
                    ' unless Associated_enum was already set.
                    If Not String.IsNullOrEmpty(MCLData.Control_objects.Definitions(cnt).ctlModel.Associated_enum) Then
                        enum_value = MCLData.Control_objects.Definitions(cnt).ctlModel.Enum_definition.GetOrdinal(ctl_objs(cnt).ctlModel.Value)
                        If enum_value = -1 Then enum_value = 0
                    End If
                    MCLData.Control_objects.Definitions(cnt).ctlModel.Value = enum_value
                Else
                    ' A non-configurable ctlModel keeps its raw SCL value, with no type
                    ' resolution.
                    MCLData.Control_objects.Definitions(cnt).ctlModel.Value = ctl_objs(cnt).ctlModel.Value
                End If

                MCLData.Control_objects.Definitions(cnt).sboTimeout.DA_LD = ctl_objs(cnt).sboTimeout.id.LD.Inst
                MCLData.Control_objects.Definitions(cnt).sboTimeout.DA_LN = ctl_objs(cnt).sboTimeout.id.LN.SCL_name
                MCLData.Control_objects.Definitions(cnt).sboTimeout.DA_FC = ctl_objs(cnt).sboTimeout.id.FC
                MCLData.Control_objects.Definitions(cnt).sboTimeout.Name = ctl_objs(cnt).sboTimeout.id.DOName & _
                    IIf(Not String.IsNullOrEmpty(ctl_objs(cnt).sboTimeout.id.DAName), "." & ctl_objs(cnt).sboTimeout.id.DAName, "")
                MCLData.Control_objects.Definitions(cnt).sboTimeout.Is_configurable = ctl_objs(cnt).sboTimeout.Configurable
                ' sboTimeout's raw value is always copied. For a configurable one, only the data
                ' type and enumeration are resolved; the value itself is never converted to an
                ' ordinal.
                MCLData.Control_objects.Definitions(cnt).sboTimeout.Value = ctl_objs(cnt).sboTimeout.Value
                If ctl_objs(cnt).sboTimeout.Configurable Then
                    datatype = SCL.GetDataElementType(IEDIdentification.IEDName, ctl_objs(cnt).sboTimeout.id, enumname)
                    MCLData.Control_objects.Definitions(cnt).sboTimeout.Datatype = Get_Base_datatype(datatype)
                    If MCLData.Control_objects.Definitions(cnt).sboTimeout.Datatype = enumBaseDataType.ENUM Then
                        MCLData.Control_objects.Definitions(cnt).sboTimeout.Associated_enum = enumname
                        BuildEnumeration_def(SCL, enumname, MCLData.Control_objects.Definitions(cnt).sboTimeout.Enum_definition)
                    End If
                End If


                cnt += 1
            Next
        End If

        RaiseEvent StatusMessage(My.Resources.STATUS_CONF_DA)

        ' Configurable attributes of the IED are read with the control objects passed in. Each
        ' becomes a cConf_DA whose value is converted by Decode_ConfDA_value according to the
        ' resolved base type.
        Dim conf_das As SCLLib.cConfItem() = SCL.ExtractConfigurableDataAttributes(IEDIdentification.IEDName, IEDIdentification.APName, ctl_objs)

        If conf_das.Length <> 0 Then
            Array.Resize(Of cConf_DA)(MCLData.Configurable_DA.Definitions, conf_das.Length)
            cnt = 0
            For Each conf_da In conf_das
                MCLData.Configurable_DA.Definitions(cnt) = New cConf_DA
                MCLData.Configurable_DA.Definitions(cnt).DA_LD = conf_da.id.LD.Inst
                MCLData.Configurable_DA.Definitions(cnt).DA_LN = conf_da.id.LN.SCL_name
                MCLData.Configurable_DA.Definitions(cnt).DA_FC = conf_da.id.FC
                MCLData.Configurable_DA.Definitions(cnt).Name = conf_da.id.DOName & _
                    IIf(Not String.IsNullOrEmpty(conf_da.id.DAName), "." & conf_da.id.DAName, "")
                MCLData.Configurable_DA.Definitions(cnt).Is_configurable = conf_da.Configurable
                Dim enumname As String = String.Empty
                Dim datatype = SCL.GetDataElementType(IEDIdentification.IEDName, conf_da.id, enumname)
                MCLData.Configurable_DA.Definitions(cnt).Datatype = Get_Base_datatype(datatype)
                If MCLData.Configurable_DA.Definitions(cnt).Datatype = enumBaseDataType.ENUM Then
                    MCLData.Configurable_DA.Definitions(cnt).Associated_enum = enumname
                    BuildEnumeration_def(SCL, enumname, MCLData.Configurable_DA.Definitions(cnt).Enum_definition)
                End If

                ' Enum_definition was built just above when the type is ENUM, so the decoder can
                ' turn the SCL text into an ordinal. For other types the definition is passed but
                ' not consulted.
                MCLData.Configurable_DA.Definitions(cnt).Value = _
                    Decode_ConfDA_value(MCLData.Configurable_DA.Definitions(cnt).Datatype, _
                    conf_da.Value, MCLData.Configurable_DA.Definitions(cnt).Enum_definition)

                cnt += 1
            Next
        End If

        '*************************************************************
        Dim filtered_conf_das As New List(Of cConf_DA)
        ' Deadband attributes become cMeas_object entries collected here. The measurement limits
        ' fetched next are matched to them by name.
        Dim measObjects As New List(Of cMeas_object)

        '*******************************************************************************
        'Extract the Measurements Limit Information here
        '*******************************************************************************
        Dim measLimit As SCLLib.MeasurementsLimit() = SCL.GetMeasurementsLimit(
            IEDIdentification.IEDName, IEDIdentification.APName)

        '*******************************************************************************
        For Each conf_da In MCLData.Configurable_DA.Definitions

            ' Each attribute ending in .db starts one measurement object. Its rangeC min, rangeC
            ' max and units.multiplier siblings in the same data object are attached to it and
            ' later removed from the plain configurable list.
            If conf_da.SCL_Name.EndsWith(".db") Then

                Dim meas_object As New cMeas_object
                meas_object.LD_inst = conf_da.DA_LD
                meas_object.LN_inst = conf_da.DA_LN
                ' The name is the attribute name up to the first .db. For example, TotW.db gives
                ' TotW.
                meas_object.Name = conf_da.Name.Substring(0, conf_da.Name.IndexOf(".db"))
                meas_object.Deadband = CType(conf_da.Clone, cConf_DA)

                ' Siblings are found by SCL_Name starting with the measurement's SCL_Name plus a
                ' dot. The first of the three patterns that fits decides the role, and a later
                ' sibling of the same role replaces an earlier one.
                For Each conf_da2 In MCLData.Configurable_DA.Definitions
                    If Not conf_da2.SCL_Name.Equals(conf_da.SCL_Name) Then
                        If conf_da2.SCL_Name.StartsWith(meas_object.SCL_Name & ".") Then
                            If conf_da2.SCL_Name.Contains(".rangeC.min.") Then
                                meas_object.Range_min = CType(conf_da2.Clone, cConf_DA)
                            ElseIf conf_da2.SCL_Name.Contains(".rangeC.max.") Then
                                meas_object.Range_max = CType(conf_da2.Clone, cConf_DA)
                            ElseIf conf_da2.SCL_Name.EndsWith(".units.multiplier") Then
                                meas_object.Multiplier = CType(conf_da2.Clone, cConf_DA)
                            End If
                        End If
                    End If
                Next

                ' Parts that are not configurable get their value straight from the SCL object
                ' reference. For example, for TotW the multiplier is read from
                ' TotW.units.multiplier and the range from rangeC.min.f and rangeC.max.f. A
                ' Nothing result means the SCL holds no value there.
                If Not meas_object.Multiplier.Is_configurable Then
                    meas_object.Multiplier.Value = Get_ConfDA_value_from_SCL(SCL, IEDIdentification.IEDName, IEDIdentification.APName, meas_object.LD_inst, meas_object.LN_inst, "FC", meas_object.Name, "units.multiplier")
                End If
                If Not meas_object.Range_min.Is_configurable Then
                    meas_object.Range_min.Value = Get_ConfDA_value_from_SCL(SCL, IEDIdentification.IEDName, IEDIdentification.APName, meas_object.LD_inst, meas_object.LN_inst, "FC", meas_object.Name, "rangeC.min.f")
                End If
                If Not meas_object.Range_max.Is_configurable Then
                    meas_object.Range_max.Value = Get_ConfDA_value_from_SCL(SCL, IEDIdentification.IEDName, IEDIdentification.APName, meas_object.LD_inst, meas_object.LN_inst, "FC", meas_object.Name, "rangeC.max.f")
                End If
                '*******************************************************************************
                '*******************************************************************************
                For Each limit In measLimit
                    ' The first limit whose name plus a dot occurs anywhere in the deadband's
                    ' SCL_Name supplies the limits. Both branches below leave the loop, so once
                    ' one limit matches, later limits are never examined.
                    If limit IsNot Nothing Then
                        If conf_da.SCL_Name.Contains(limit.Name & ".") Then
                            If limit.MinLimit IsNot String.Empty Then
                                meas_object.min_limit = limit.MinLimit
                            End If
                            If limit.MaxLimit Is String.Empty Then
                                Exit For
                            Else
                                meas_object.max_limit = limit.MaxLimit
                                Exit For
                            End If
                        End If
                    End If
                Next
                '*******************************************************************************
                '*******************************************************************************
                measObjects.Add(meas_object)
                '*******************************************************************************
            End If
        Next

        '********************************************************************
        'Populate a new list with all non deadband attributes
        '********************************************************************
        For Each conf_da In MCLData.Configurable_DA.Definitions
            Dim addskip As Boolean = False

            For Each meas_obj In measObjects

                ' An attribute is dropped when its SCL_Name equals the deadband, range minimum,
                ' range maximum or multiplier of any measurement object. Or evaluates all four
                ' comparisons before the test.
                If meas_obj.Deadband.SCL_Name.Equals(conf_da.SCL_Name) Or _
                    meas_obj.Range_min.SCL_Name.Equals(conf_da.SCL_Name) Or _
                    meas_obj.Range_max.SCL_Name.Equals(conf_da.SCL_Name) Or _
                    meas_obj.Multiplier.SCL_Name.Equals(conf_da.SCL_Name) Then
                    addskip = True
                    Exit For
                End If


            Next



            If Not addskip Then
                filtered_conf_das.Add(conf_da)
            End If


        Next

        ' The configurable list is replaced, so from here on deadband-related attributes are
        ' reachable only through Measurements.
        MCLData.Configurable_DA.Definitions = filtered_conf_das.ToArray
        '********************************************************************


        measObjects.Sort()
        ' The measurements are sorted with cMeas_object's default comparer before being stored as
        ' an array.
        MCLData.Measurements.Definitions = measObjects.ToArray
        '*************************************************************

        RaiseEvent StatusMessage(My.Resources.STATUS_FINALISING)

        ' Validation runs last, on the fully built data. When it reports failure, the warning flag
        ' is set and the returned object is a clone of the validator's MCLData instead of the one
        ' built here.
        Dim mcl_validator = New cMCL_version_validator(MCLData)
        m_Warning_indicator = Not mcl_validator.Validate_contents(m_Warning_infomation)

        If m_Warning_indicator Then
            MCLData = mcl_validator.MCLData.Clone()
        End If

        Return MCLData
    End Function

    ''' <summary>
    ''' Decides whether a mapped signal has enough subscription data. For OrdRun and analogue
    ''' inputs, it is enough that any one of AppID, GoID, DataSet or ConfRev is set. Unknown binding
    ''' types always pass.
    ''' </summary>
    Private Function HasMinimalConfigSet(signal As cSignal) As [Object]
        Dim MinimalsDetected As Boolean

        Select Case signal.Binding_type
            Case eBindingType.UNIQUENESS_OF_CONTROL
                MinimalsDetected = Not (signal.AppID = 0 AndAlso [String].IsNullOrEmpty(signal.GoID) AndAlso [String].IsNullOrEmpty(signal.DataSet) AndAlso signal.ConfRev = 0)
            Case eBindingType.ANALOG_INPUTS
                MinimalsDetected = Not (signal.AppID = 0 AndAlso [String].IsNullOrEmpty(signal.GoID) AndAlso [String].IsNullOrEmpty(signal.DataSet) AndAlso signal.ConfRev = 0)
            Case eBindingType.VIRTUAL_INPUTS
                ' AndAlso binds tighter than OrElse. So virtual inputs pass only when one of the
                ' four fields is set and the data type is not Unknown. For example, a GoID with an
                ' Unknown type still fails.
                MinimalsDetected = Not (signal.AppID = 0 AndAlso [String].IsNullOrEmpty(signal.GoID) AndAlso [String].IsNullOrEmpty(signal.DataSet) AndAlso signal.ConfRev = 0 OrElse signal.DataType = enumGSEBaseType.Unknown)
            Case Else
                MinimalsDetected = True
        End Select

        Return MinimalsDetected
    End Function

    ''' <summary>
    ''' Returns True when the MAC address or source path differs from that of a freshly constructed
    ''' cSignal, meaning the signal carries source data beyond its destination.
    ''' </summary>
    Private Function HasAnyNotRequiredData(signal As cSignal) As [Object]
        Dim DataDetected As Boolean
        Dim defaultSignal As New cSignal()

        If Not signal.MACAddress.Equals(defaultSignal.MACAddress) OrElse Not signal.SrcPath.Equals(defaultSignal.SrcPath) Then
            DataDetected = True
        Else
            DataDetected = False
        End If

        Return DataDetected
    End Function

    ''' <summary>
    ''' Public counterpart of the Ed.2 dataset loop. It fills ds from one SCL definition, including
    ''' FcdaToDAMapList, and formats members exactly as the generators do.
    ''' </summary>
    Public Sub CopyDataset(ByVal dsDef As SCLLib.cDataSet_definition, ByRef ds As cDataset)
        ds.Name = dsDef.Name
        ds.LD_inst = dsDef.Location.LD.Inst
        ds.LN_inst = dsDef.Location.LN.Prefix & dsDef.Location.LN.lnClass & dsDef.Location.LN.Inst

        Array.Resize(ds.FCDA_Elements, dsDef.FCDA_elements.Length)

        Dim dsAttribCount As Integer = 0

        For Each DaRef As SCLLib.cPath In dsDef.FCDA_elements
            Dim LDst As String = IIf(DaRef.LD.Inst.Length > 0, DaRef.LD.Inst & "/", "")
            Dim LNst As String = DaRef.LN.Prefix & DaRef.LN.lnClass & DaRef.LN.Inst
            Dim FCst As String = IIf(LNst.Length > 0, "." & DaRef.FC, DaRef.FC) & IIf(DaRef.DOName.Length > 0, ".", "")
            Dim DaStr As String = DaRef.DOName & _
                IIf(DaRef.DAName.Length > 0, ".", "") & DaRef.DAName

            Dim attribFullName As String = LDst & LNst & FCst & DaStr

            ds.FCDA_Elements(dsAttribCount) = attribFullName

            ' FcdaToDAMapList keeps the DA count of the first member with a given text. A
            ' duplicate member still takes its own slot in FCDA_Elements but leaves the map entry
            ' unchanged.
            If Not ds.FcdaToDAMapList.ContainsKey(attribFullName) Then
                ds.FcdaToDAMapList.Add(attribFullName, DaRef.nDACount)
            End If

            dsAttribCount += 1
        Next
    End Sub

    ''' <summary>
    ''' Ed.2 variant with the same stage order as GenerateMCLFromSCL. It reads CID rather than MCL
    ''' version numbers and always copies second-Ethernet and Ix2 data. It adds VLAN, port
    ''' assignment, PB and sampled-value data, and takes subscription details for mapped signals
    ''' straight from the SCL ExtRef entries.
    ''' </summary>
    Public Function GenerateMCLFromSCLEd2(IEDIdentification As SCLLib.cIEDIdentification) As cMCLData

        If String.IsNullOrEmpty(m_SCLFilename) Then Return Nothing

        Dim SCL As New SCLLib.cSCL(m_SCLFilename)

        Dim MCLData = New cMCLData

        Dim cnt As Integer

        Dim CIDVersion = SCL.Get_CID_version(IEDIdentification.IEDName)
        MCLData.Version.Major_version = CIDVersion.Major_version
        MCLData.Version.Minor_version = CIDVersion.Minor_version

        '***************************************************************
        '***************************************************************

        MCLData.IEC_Ed = SCL.Get_IEC_Edition
        RaiseEvent StatusMessage(My.Resources.STATUS_IED_DETAILS)

        '**********************************************************
        '**********************************************************
        MCLData.IEDDetails.SCLID = IEDIdentification.SCLHeader.HeaderID
        MCLData.IEDDetails.SCLVersion = IEDIdentification.SCLHeader.HeaderVersion
        ' The header revision is stored in its own field here, instead of being appended to
        ' SCLVersion as the Ed.1 pass does.
        MCLData.IEDDetails.SCLRevision_ed2 = IEDIdentification.SCLHeader.HeaderRevision
        '**********************************************************
        '**********************************************************
        MCLData.IEDDetails.IEDName = IEDIdentification.IEDName
        MCLData.IEDDetails.SavedIEDName = IEDIdentification.IEDName
        ' VLAN support decides below whether VLAN and port assignment details are copied. PB
        ' support, read two lines later, gates the PB flags, the smv exemption for invalid
        ' bindings and the sampled-value section.
        MCLData.IEDDetails.VLANSupport = IEDIdentification.VLANSupport
        MCLData.IEDDetails.UniqueID = SCL.GetUniqueID(IEDIdentification.IEDName)
        MCLData.IEDDetails.FpnSupport = SCL.GetFpnVersion(IEDIdentification.IEDName)
        MCLData.IEDDetails.PBSupported = SCL.GetPBSupported(IEDIdentification.IEDName)
        '**********************************************************
        '**********************************************************


        '**********************************************************
        '************************ Comms Config ********************
        '**********************************************************
        RaiseEvent StatusMessage(My.Resources.STATUS_ETHERNET_CONFIGURATION)
        MCLData.CommunicationsConfig.APName = IEDIdentification.APName
        MCLData.CommunicationsConfig.Subnetwork_name = IEDIdentification.SubNetworkName

        ' These two flags are stored regardless of VLANSupport. The detailed VLAN and port lists
        ' are copied only when the IED supports VLANs.
        MCLData.CommunicationsConfig.VLANsConfigured = SCL.AreVLANsConfigured(IEDIdentification.IEDName, IEDIdentification.APName)
        MCLData.CommunicationsConfig.PortAssignmentConfigured = SCL.IsPortAssignmentConfigured(IEDIdentification.IEDName, IEDIdentification.APName)

        Dim ethcfg = SCL.ExtractAddressConfiguration(IEDIdentification.IEDName, IEDIdentification.APName)

        MCLData.CommunicationsConfig.CopyEth1(ethcfg)

        ' Unlike the Ed.1 pass, no media handling happens here. Only the timeout text is parsed,
        ' and non-numeric text throws.
        If Not String.IsNullOrEmpty(ethcfg.Timeout) Then MCLData.CommunicationsConfig.Timeout = Convert.ToUInt32(ethcfg.Timeout)

        '**********************************************************
        '**********************************************************
        MCLData.CommunicationsConfig.TCPKeepAlive = SCL.GetTCPKeepAliveEd2(IEDIdentification.IEDName, IEDIdentification.APName)
        '**********************************************************
        '**********************************************************
        MCLData.CommunicationsConfig.CopyEth2(SCL.GetEth2AddressDetails(IEDIdentification.IEDName, IEDIdentification.APName))

        '**********************************************************
        '**********************************************************

        If IEDIdentification.VLANSupport Then
            MCLData.CommunicationsConfig.CopyVLANsEth1( _
                SCL.GetEth1VLANDetails(IEDIdentification.IEDName, IEDIdentification.APName))
            MCLData.CommunicationsConfig.CopyVLANsEth2( _
                SCL.GetEth2VLANDetails(IEDIdentification.IEDName, IEDIdentification.APName))
            MCLData.CommunicationsConfig.CopyPortAssignmentsPresentations( _
                SCL.GetPortAssignmentPresentations(IEDIdentification.IEDName, IEDIdentification.APName))
        End If
        '**********************************************************
        '**********************************************************


        '**********************************************************
        '************************ SNTP Config *********************
        '**********************************************************
        RaiseEvent StatusMessage(My.Resources.STATUS_SNTP_CONFIGURATION)

        '**********************************************************
        '**********************************************************

        Dim sntp_cap As String = SCL.GetSNTPServerCapability(IEDIdentification.IEDName)

        ' The Ed.2 SNTP parameters are always read, and PollRate goes to the same lookup. The two
        ' addresses prefill the first slots before the servers from the communication section are
        ' applied.
        Dim ED2_SNTPIpAdd_primary As String = Nothing
        Dim ED2_SNTPIpAdd_secondary As String = Nothing
        SCL.GetSNTPParametersEd2(IEDIdentification.IEDName,
                        MCLData.SNTPConfig.PollRate,
                        ED2_SNTPIpAdd_primary, ED2_SNTPIpAdd_secondary)


        MCLData.SNTPConfig.Time_server = SCL.Get_clock_source_support(IEDIdentification.IEDName, IEDIdentification.APName)

        ' The slot count equals the capability value. Zero skips the server list entirely,
        ' although PollRate has already been read.
        If Convert.ToInt16(sntp_cap) <> 0 Then
            Array.Resize(Of cSNTPServer)(MCLData.SNTPConfig.SNTPServers, Convert.ToInt16(sntp_cap))
            cnt = 0
            For Each sntp_server In MCLData.SNTPConfig.SNTPServers
                MCLData.SNTPConfig.SNTPServers(cnt) = New cSNTPServer
                cnt += 1
            Next

            '****************************************************************************
            'These two IP addresses are only added if the Ed.2 file is matched to Ed.1 file
            '******************************
            MCLData.SNTPConfig.SNTPServers(0).IPAddress = ED2_SNTPIpAdd_primary
            ' cnt still equals the slot count from the creation loop, so the secondary is written
            ' only when there are at least two slots. A connected server found below replaces
            ' either address when it carries a non-empty IP address.
            If cnt > 1 Then MCLData.SNTPConfig.SNTPServers(1).IPAddress = ED2_SNTPIpAdd_secondary
            '****************************************************************************
            '****************************************************************************

            Dim sntpServers As SCLLib.cSNTPServer() = SCL.ExtractSNTPServers()

            cnt = 0
            ' Same selection as the Ed.1 pass: connected servers belonging to another IED or
            ' access point fill the slots in order until all are used. There is no fallback
            ' depending on the list being empty.
            For Each sntpServer In sntpServers
                If Not String.Equals(sntpServer.IEDName, IEDIdentification.IEDName) _
                    Or Not String.Equals(sntpServer.APName, IEDIdentification.APName) Then
                    If sntpServer.Connected Then
                        '**************************************
                        MCLData.SNTPConfig.SNTPServers(cnt).IEDName = sntpServer.IEDName
                        MCLData.SNTPConfig.SNTPServers(cnt).APName = sntpServer.APName
                        MCLData.SNTPConfig.SNTPServers(cnt).SubNetwork = sntpServer.SubNetworkName
                        If Not String.IsNullOrEmpty(sntpServer.IPAddress) Then MCLData.SNTPConfig.SNTPServers(cnt).IPAddress = sntpServer.IPAddress
                        '**************************************
                        cnt += 1
                        If cnt = MCLData.SNTPConfig.SNTPServers.Length Then Exit For '**
                    End If
                End If
            Next
        End If


        '**********************************************************
        '************************ Publishing Config ***************
        '**********************************************************
        RaiseEvent StatusMessage(My.Resources.STATUS_PUBLISHING_CONFIGURATION)

        '**********************************************************
        '**********************************************************
        MCLData.Publishing.Configurable_datasets = SCL.Get_configurable_GCB_Dataset_support(IEDIdentification.IEDName)

        Dim gcbs As SCLLib.cGooseControlBlock() = _
            SCL.ExtractGooseControlBlocks(IEDIdentification.IEDName, IEDIdentification.APName)
        '**********************************************************
        '**********************************************************

        If gcbs.Length <> 0 Then
            ' Services mirror the GOOSE control blocks by index as in the Ed.1 pass. The Ed.2
            ' extras are name, original name, original GoID, fixed offsets, increment, PB flag and
            ' the IEDName element.
            Array.Resize(Of cService)(MCLData.Publishing.Services, gcbs.Length)
            cnt = 0
            For Each sv_transmitter In MCLData.Publishing.Services
                MCLData.Publishing.Services(cnt) = New cService
                cnt += 1
            Next

            cnt = 0
            For Each gcb In gcbs
                MCLData.Publishing.Services(cnt).Type = _
                    IIf(String.Equals(gcb.Type, "GSSE"), _
                    eCommsService.GSSE, eCommsService.GOOSE)
                MCLData.Publishing.Services(cnt).GCBName = gcb.LDName.Inst & "\" & _
                    gcb.LNName.Prefix & gcb.LNName.lnClass & gcb.LNName.Inst & "\" & _
                    gcb.Name

                '*********************************************
                MCLData.Publishing.Services(cnt).Name = gcb.Name
                MCLData.Publishing.Services(cnt).OriName = gcb.OriName
                '*********************************************

                If Not String.IsNullOrEmpty(gcb.DataSet) Then MCLData.Publishing.Services(cnt).DataSet = _
                    IEDIdentification.IEDName & gcb.LDName.Inst & "/" & _
                    gcb.LNName.Prefix & gcb.LNName.lnClass & gcb.LNName.Inst & "$" & gcb.DataSet
                MCLData.Publishing.Services(cnt).GoID = gcb.GoID
                '*********************************************
                MCLData.Publishing.Services(cnt).OriGoID = gcb.OriGoID
                '*********************************************

                If Not String.IsNullOrEmpty(gcb.ConfRev) Then
                    MCLData.Publishing.Services(cnt).ConfRev = Convert.ToUInt32(gcb.ConfRev)
                End If

                ' fixedOffs is kept as text and copied only when present.
                If Not String.IsNullOrEmpty(gcb.fixedOffs) Then
                    MCLData.Publishing.Services(cnt).FixedOffs_ed2 = gcb.fixedOffs
                End If

                Dim gcbadd = SCL.ExtractGooseAddressConfiguration( _
                    IEDIdentification.IEDName, IEDIdentification.APName, _
                    gcb.Name, gcb.LDName.Inst)
                ' bPublishIx1, MinTime, MaxTime, Increment and the Ix2 data are set only for a
                ' connected block. Increment stays text, while the times are parsed as unsigned
                ' integers.
                If gcbadd.Connected Then
                    MCLData.Publishing.Services(cnt).CopyIx1(gcbadd)

                    '**********************************************************
                    '**********************************************************
                    MCLData.Publishing.Services(cnt).bPublishIx1 = gcbadd.bPublish
                    '**********************************************************
                    '**********************************************************

                    If Not String.IsNullOrEmpty(gcbadd.MinTime) Then MCLData.Publishing.Services(cnt).MinTime = Convert.ToUInt32(gcbadd.MinTime)
                    If Not String.IsNullOrEmpty(gcbadd.MaxTime) Then MCLData.Publishing.Services(cnt).MaxTime = Convert.ToUInt32(gcbadd.MaxTime)
                    If Not String.IsNullOrEmpty(gcbadd.Increment) Then MCLData.Publishing.Services(cnt).Increment = gcbadd.Increment

                    Dim gcb_ed2_add = SCL.ExtractGooseIx2AddressConfig( _
                        IEDIdentification.IEDName, IEDIdentification.APName, _
                        gcb.Name, gcb.LDName.Inst)

                    If gcb_ed2_add IsNot Nothing Then MCLData.Publishing.Services(cnt).CopyIx2(gcb_ed2_add)

                End If


                '*******************************************
                If MCLData.IEDDetails.PBSupported Then
                    ' Each block's PB flag is looked up only when the IED supports PB. Otherwise
                    ' IsPBSignal keeps its default.
                    MCLData.Publishing.Services(cnt).IsPBSignal = SCL.CheckGoosePBFlag(IEDIdentification.IEDName, IEDIdentification.APName, gcb.Name, gcb.LDName.Inst)
                End If
                '*******************************************

                '*******************************************
                If gcb.IEDName IsNot Nothing Then
                    ' A new cIEDName is created only when the SCL block has an IEDName element. It
                    ' copies that element's access point reference, LD, LN class, LN instance,
                    ' prefix and value.
                    MCLData.Publishing.Services(cnt).IEDName = New cIEDName
                    MCLData.Publishing.Services(cnt).IEDName.ApRef = gcb.IEDName.ApRef
                    MCLData.Publishing.Services(cnt).IEDName.LdInst = gcb.IEDName.LdInst
                    MCLData.Publishing.Services(cnt).IEDName.LnClass = gcb.IEDName.LnClass
                    MCLData.Publishing.Services(cnt).IEDName.LnInst = gcb.IEDName.LnInst
                    MCLData.Publishing.Services(cnt).IEDName.Prefix = gcb.IEDName.Prefix
                    MCLData.Publishing.Services(cnt).IEDName.Value = gcb.IEDName.Value
                End If
                '*******************************************

                cnt += 1

            Next
        End If

        '#########################################################
        '#########################################################
        '#########################################################


        RaiseEvent StatusMessage(My.Resources.STATUS_EXTERNAL_BINDING)

        '**********************************************************
        '**********************************************************
        Dim VILn = SCL.BuildBindableTypeLNName(IEDIdentification.IEDName, IEDIdentification.APName, "VI")

        ' The bindable LN names for virtual inputs (VI), uniqueness of control (OrdRun) and
        ' analogue inputs (ANI) are built from the SCL and stored before the signals are read.
        ' These are the same three codes that Convert_binding_type_to_mcl recognises.
        MCLData.SetVirtualInputsLN(VILn)
        '**********************************************************
        '**********************************************************


        '**********************************************************
        '**********************************************************
        Dim UnqCtrlLn = SCL.BuildBindableTypeLNName(IEDIdentification.IEDName, IEDIdentification.APName, "OrdRun")

        MCLData.SetUnqCtrlLN(UnqCtrlLn)
        '**********************************************************
        '**********************************************************

        '**********************************************************
        '**********************************************************
        Dim AnaInLn = SCL.BuildBindableTypeLNName(IEDIdentification.IEDName, IEDIdentification.APName, "ANI")

        MCLData.SetAnalogInputsLN(AnaInLn)
        '**********************************************************
        '**********************************************************


        '**********************************************************
        '**********************************************************
        Dim ext_bnd_sigs As SCLLib.cExternalBoundSignal() = _
            SCL.GetGosExternalSignalsEd2(IEDIdentification.IEDName, IEDIdentification.APName)

        ' The array from the GOOSE lookup is handed to the OrdRun and analogue-input lookups
        ' before its length is read. Mapped_signals is therefore sized only after all three
        ' lookups have run.
        SCL.GetOrdRunExternalSignalsEd2(IEDIdentification.IEDName, IEDIdentification.APName, ext_bnd_sigs)

        SCL.GetAnaIpExternalSignalsEd2(IEDIdentification.IEDName, IEDIdentification.APName, ext_bnd_sigs)
        '**********************************************************
        '**********************************************************

        '**********************************************************
        '**********************************************************
        If ext_bnd_sigs.Length <> 0 Then
            Array.Resize(Of cSignal)(MCLData.ExternalBinding.Mapped_signals, ext_bnd_sigs.Length)
            cnt = 0
            For Each ext_bnd_sig In ext_bnd_sigs
                MCLData.ExternalBinding.Mapped_signals(cnt) = New cSignal
                MCLData.ExternalBinding.Mapped_signals(cnt).DestPath_LD = ext_bnd_sig.LDName.Inst
                MCLData.ExternalBinding.Mapped_signals(cnt).DestPath_LN = ext_bnd_sig.LNName.SCL_name
                MCLData.ExternalBinding.Mapped_signals(cnt).DestPath_FC = ext_bnd_sig.ExtRef.InternalAddress_FC
                MCLData.ExternalBinding.Mapped_signals(cnt).DestPath_DA = ext_bnd_sig.ExtRef.InternalAddress
                MCLData.ExternalBinding.Mapped_signals(cnt).Binding_type = Convert_binding_type_to_mcl(ext_bnd_sig.Binding_type)

                '*******************************************
                MCLData.ExternalBinding.Mapped_signals(cnt).DataSet = ext_bnd_sig.ExtRef.DsRef
                ' Unlike the Ed.1 pass, the subscription details (dataset, GoID, MAC, AppID,
                ' ConfRev, data indices and source LD) are taken directly from the ExtRef. A
                ' mapped signal can therefore be complete before any dataset search.
                MCLData.ExternalBinding.Mapped_signals(cnt).GoID = ext_bnd_sig.ExtRef.GooseID
                MCLData.ExternalBinding.Mapped_signals(cnt).MACAddress = ext_bnd_sig.ExtRef.MACAddress
                MCLData.ExternalBinding.Mapped_signals(cnt).AppID = ext_bnd_sig.ExtRef.AppID
                MCLData.ExternalBinding.Mapped_signals(cnt).ConfRev = ext_bnd_sig.ExtRef.ConfRev
                MCLData.ExternalBinding.Mapped_signals(cnt).DataObjectIndex = ext_bnd_sig.ExtRef.DataObjectIndex
                MCLData.ExternalBinding.Mapped_signals(cnt).DataAttributeIndex = ext_bnd_sig.ExtRef.DataAttributeIndex
                MCLData.ExternalBinding.Mapped_signals(cnt).SrcLDInst = ext_bnd_sig.ExtRef.SrcLDInst
                ' Must follow the Binding_type assignment, because SetBndTypeRelatedValues
                ' branches on it.
                SetBndTypeRelatedValues(ext_bnd_sig, MCLData.ExternalBinding.Mapped_signals(cnt))
                '*******************************************

                cnt += 1
            Next


            '**********************************************************
            '**********************************************************
            Dim extbndsigs As SCLLib.cExternalBoundSignal() = _
                SCL.ExtractExternalBoundSignals(IEDIdentification.IEDName, IEDIdentification.APName)

            ' Same three outcomes as in the Ed.1 pass. Matched entries are updated in place,
            ' matches on logical node only go to Unmapped_signals, and the rest go to
            ' Invalid_signals unless the exemption below applies.
            For Each extbnd In extbndsigs ' (These come from the IED section)
                Dim sig_found As Boolean = False
                Dim new_sig As cSignal = Nothing
                cnt = 0

                '****************************************************************************
                'Check if the signal has an Internal Address specified, the internal address
                'may not be specified and the document may make reference to the fact
                '****************************************************************************
                If String.IsNullOrEmpty(extbnd.ExtRef.InternalAddress) Then


                    ' Must be declared before the loop, because its value after Exit For is the
                    ' matched signal used to build the unmapped entry.
                    Dim map_sig As SCLLib.cExternalBoundSignal = Nothing
                    Dim LN_match As Boolean = False

                    '*********************************************************************
                    'Find the validated signal so that a valid Internal address can be used
                    '*********************************************************************
                    For Each map_sig In ext_bnd_sigs
                        If extbnd.LDName.Inst.Equals(map_sig.LDName.Inst) AndAlso _
                            extbnd.LNName.SCL_name.Equals(map_sig.LNName.SCL_name) Then
                            LN_match = True
                            Exit For
                        End If
                    Next
                    '****************************************************************************
                    '****************************************************************************

                    If LN_match Then
                        ' The unmapped entry is built as in the Ed.1 pass and carries no ExtRef
                        ' subscription data, only binding type and destination.
                        cnt = MCLData.ExternalBinding.Unmapped_signals.Length
                        Array.Resize(Of cSignal)(MCLData.ExternalBinding.Unmapped_signals, cnt + 1)
                        MCLData.ExternalBinding.Unmapped_signals(cnt) = New cSignal
                        new_sig = MCLData.ExternalBinding.Unmapped_signals(cnt)


                        new_sig.Binding_type = Convert_binding_type_to_mcl(map_sig.Binding_type)
                        new_sig.DestPath_LD = map_sig.LDName.Inst
                        new_sig.DestPath_LN = map_sig.LNName.SCL_name

                        sig_found = True
                    End If
                Else
                    For Each Sig In ext_bnd_sigs
                        If Sig.LDName.Inst = extbnd.LDName.Inst And _
                        Sig.LNName.Prefix = extbnd.LNName.Prefix And _
                        Sig.LNName.lnClass = extbnd.LNName.lnClass And _
                        Sig.LNName.Inst = extbnd.LNName.Inst And _
                        Sig.ExtRef.InternalAddress = extbnd.ExtRef.InternalAddress Then
                            ' Beyond the Ed.1 behaviour, the GOOSE name and source LD instance of
                            ' the configured binding are written onto the matched mapped entry.
                            new_sig = MCLData.ExternalBinding.Mapped_signals(cnt)
                            new_sig.GoName = extbnd.ExtRef.GooseName
                            '*****************************************************
                            new_sig.SrcLDInst = extbnd.ExtRef.SrcLDInst
                            '*****************************************************
                            sig_found = True
                            Exit For
                        End If
                        cnt += 1
                    Next
                End If

                Dim srcLDstr As String = Nothing

                If sig_found Then
                    ' The source path is built the same way as in the Ed.1 pass and trimmed of a
                    ' trailing backslash.
                    new_sig.SrcPath = extbnd.ExtRef.SrcIEDName & "\" & _
                        extbnd.ExtRef.SrcPath.LD.Inst & "\" & _
                        extbnd.ExtRef.SrcPath.LN.Prefix & _
                        extbnd.ExtRef.SrcPath.LN.lnClass & _
                        extbnd.ExtRef.SrcPath.LN.Inst & "\" & _
                        extbnd.ExtRef.SrcPath.DOName & _
                        IIf(Not String.IsNullOrEmpty(extbnd.ExtRef.SrcPath.DAName), ".", "") & _
                        extbnd.ExtRef.SrcPath.DAName

                    new_sig.SrcPath = new_sig.SrcPath.TrimEnd("\"c)

                    srcLDstr = extbnd.ExtRef.SrcPath.LD.Inst & "/" & _
                        extbnd.ExtRef.SrcPath.LN.Prefix & _
                        extbnd.ExtRef.SrcPath.LN.lnClass & _
                        extbnd.ExtRef.SrcPath.LN.Inst & "." & _
                        extbnd.ExtRef.SrcPath.DOName & _
                        IIf(Not String.IsNullOrEmpty(extbnd.ExtRef.SrcPath.DAName), ".", "") & "q"  ' To find signals in the data set, Q must be present.

                    Dim enumName As String = String.Empty
                    ' When the SCL gives a known, non-quality type, the dataset search below can
                    ' overwrite the GoID, dataset, ConfRev, indices, AppID and MAC that were
                    ' copied from the ExtRef.
                    Dim sclDType = SCL.GetDataElementType(extbnd.ExtRef.SrcIEDName, extbnd.ExtRef.SrcPath, enumName)

                    If Not String.IsNullOrEmpty(sclDType) Then
                        Dim enumsize = SCLLib.cSCL.ENUM_SIZE.ENUM_INT8

                        If String.Equals(sclDType.ToUpperInvariant, "ENUM") Then
                            enumsize = SCL.DetermineEnumerationSize(enumName)
                        End If

                        new_sig.DataType = Get_GSE_Base_datatype(sclDType, enumsize)

                        If new_sig.DataType <> enumGSEBaseType.Unknown And new_sig.DataType <> enumGSEBaseType.Quality Then


                            ' The block loop exits at the first connected block, but the dataset
                            ' loop carries on, so the last dataset with publishing blocks decides
                            ' the final values.
                            Dim DSREF = SCL.ExtractDataSetsThatContainASignalForGSE(extbnd.ExtRef.SrcIEDName, extbnd.ExtRef.SrcPath, srcLDstr)


                            For Each ds In DSREF


                                Dim ds_gcbs = SCL.ExtractGooseControlBlocksByDataSetName(extbnd.ExtRef.SrcIEDName, ds.APName, ds.Name)
                                For Each GCB In ds_gcbs
                                    new_sig.Type = IIf(String.Equals(GCB.Type, "GSSE"), eCommsService.GSSE, eCommsService.GOOSE)
                                    new_sig.GoID = GCB.GoID
                                    ' The dataset reference is rebuilt from the publishing block:
                                    ' the source IED name directly followed by the LD instance,
                                    ' then /LN$dataset. It replaces the DsRef copied when the
                                    ' entry was created.
                                    new_sig.DataSet = extbnd.ExtRef.SrcIEDName & _
                                        GCB.LDName.Inst & "/" & _
                                        GCB.LNName.Prefix & GCB.LNName.lnClass & GCB.LNName.Inst & _
                                        "$" & ds.Name

                                    If Not String.IsNullOrEmpty(GCB.ConfRev) Then
                                        new_sig.ConfRev = Convert.ToUInt32(GCB.ConfRev)
                                    End If
                                    '**************************************************
                                    new_sig.DataObjectIndex = ds.Indexes.DataObjectIndex
                                    new_sig.DataAttributeIndex = ds.Indexes.DataAttributeIndex
                                    ' Quality placement is the same as in the Ed.1 pass: inside
                                    ' the data object at attribute index 2 for SPS and DPS,
                                    ' otherwise the dataset's quality object at index 1. A zero
                                    ' object index becomes 1 with the flag set to False.
                                    If Is_complex_datatype(new_sig.DataType) Then
                                        new_sig.QualObjectIndex = ds.Indexes.DataObjectIndex
                                        new_sig.QualAttributeIndex = 2
                                    Else
                                        new_sig.QualObjectIndex = ds.Indexes.QualityObjectIndex
                                        new_sig.QualAttributeIndex = 1
                                    End If
                                    If new_sig.QualObjectIndex = 0 Then
                                        new_sig.QualObjectFlag = False
                                        new_sig.QualObjectIndex = 1
                                    Else
                                        new_sig.QualObjectFlag = True
                                    End If
                                    '**************************************************
                                    Dim gcbaddress = SCL.ExtractGooseAddressConfiguration(extbnd.ExtRef.SrcIEDName, ds.APName, GCB.Name, GCB.LDName.Inst)
                                    If gcbaddress.Connected Then
                                        ' The APPID is parsed as hexadecimal as before. An empty
                                        ' MAC address leaves the value copied from the ExtRef in
                                        ' place.
                                        If Not String.IsNullOrEmpty(gcbaddress.AppID) Then new_sig.AppID = Convert.ToUInt32(gcbaddress.AppID, &H10)
                                        If String.IsNullOrEmpty(gcbaddress.MACAddress) Then
                                            Exit For
                                        Else
                                            new_sig.MACAddress = gcbaddress.MACAddress
                                            Exit For
                                        End If
                                    End If
                                Next

                            Next
                        End If
                    End If
                Else
                    '**********************************************************
                    '**********************************************************
                    If Not MCLData.IEDDetails.PBSupported OrElse String.IsNullOrEmpty(extbnd.ExtRef.Service_type) OrElse Not extbnd.ExtRef.Service_type.ToLower().Equals("smv") Then
                        '**********************************************************
                        '**********************************************************
                        Dim inv_cnt = MCLData.ExternalBinding.Invalid_signals.Length
                        Array.Resize(Of cSignal)(MCLData.ExternalBinding.Invalid_signals, inv_cnt + 1)
                        MCLData.ExternalBinding.Invalid_signals(inv_cnt) = New cSignal
                        MCLData.ExternalBinding.Invalid_signals(inv_cnt).SrcPath = (extbnd.ExtRef.SrcIEDName & "\" & _
                            extbnd.ExtRef.SrcPath.LD.Inst & "\" & _
                            extbnd.ExtRef.SrcPath.LN.Prefix & _
                            extbnd.ExtRef.SrcPath.LN.lnClass & _
                            extbnd.ExtRef.SrcPath.LN.Inst & "\" & _
                            extbnd.ExtRef.SrcPath.DOName & _
                            IIf(Not String.IsNullOrEmpty(extbnd.ExtRef.SrcPath.DAName), ".", "") & _
                            extbnd.ExtRef.SrcPath.DAName).TrimEnd("\"c)
                        MCLData.ExternalBinding.Invalid_signals(inv_cnt).DestPath_LD = extbnd.LDName.Inst
                        MCLData.ExternalBinding.Invalid_signals(inv_cnt).DestPath_LN = extbnd.LNName.SCL_name
                    End If

                End If
            Next


            '**********************************************************
            '**********************************************************
        End If
        '**********************************************************
        '**********************************************************


        '#########################################################
        '#########################################################
        '#########################################################

        Dim invalid_ext_bindings As New List(Of String)
        Dim invaild_bindings_exist As Object

        invaild_bindings_exist = False

        ' Same cleanup pass as in the Ed.1 function. Here the fields HasMinimalConfigSet checks
        ' may already hold ExtRef values copied when the entry was created.
        For sig_cnt As Integer = 0 To MCLData.ExternalBinding.Mapped_signals.Length - 1
            If Not HasMinimalConfigSet(MCLData.ExternalBinding.Mapped_signals(sig_cnt)) AndAlso _
                HasAnyNotRequiredData(MCLData.ExternalBinding.Mapped_signals(sig_cnt)) Then
                Dim comms_type As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).Type
                Dim binding_type As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).Binding_type
                Dim LD As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_LD
                Dim LN As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_LN
                Dim FC As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_FC
                Dim DA As Object = MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_DA

                MCLData.ExternalBinding.Mapped_signals(sig_cnt) = New cSignal
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).Type = comms_type
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).Binding_type = binding_type
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_LD = LD
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_LN = LN
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_FC = FC
                MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath_DA = DA
                '*************************************************************
                'Dont need to add the complete path to the list as the whole path
                'doesnt need to be added to the MCL file
                If MCLData.ExternalBinding.Mapped_signals(sig_cnt).Binding_type = eBindingType.UNIQUENESS_OF_CONTROL Then
                    MCLData.ExternalBinding.Mapped_signals(sig_cnt).DataType = enumGSEBaseType.Boolean
                ElseIf MCLData.ExternalBinding.Mapped_signals(sig_cnt).Binding_type = eBindingType.ANALOG_INPUTS Then
                    MCLData.ExternalBinding.Mapped_signals(sig_cnt).DataType = enumGSEBaseType.Float32
                End If

                invalid_ext_bindings.Add(MCLData.ExternalBinding.Mapped_signals(sig_cnt).DestPath)
                invaild_bindings_exist = True

            End If
        Next

        ' A single dialog covers all cleared mappings, shown only after the whole list has been
        ' checked.
        If CBool(invaild_bindings_exist) Then
            MCLData.SetInternallyModified(True)
            gMsgBox.MessageBox.ShowWithLog(String.Format("{0}. {1}:", My.Resources.INVALID_EXTERNAL_BINDING_CONFIGURATION_DETECTED, My.Resources.FOLLOWING_MAPPINGS_CLEARED), My.Resources.WARINING, invalid_ext_bindings.ToArray, gMsgBox.Buttons.OKOnly, gMsgBox.InfoIcon.ExclamationIcon, gMsgBox.ButtonsLayout.VerticallythenLeftToRight)
        End If

        '#########################################################
        '#########################################################
        '#########################################################


        RaiseEvent StatusMessage(My.Resources.STATUS_DATASETS)
        MCLData.Dataset.Are_configurable = SCL.Get_configurable_Dataset_support(IEDIdentification.IEDName)
        '***********************************************************
        '***********************************************************
        MCLData.Dataset.Max_supported = SCL.Get_max_num_dataset_defs(IEDIdentification.IEDName)
        ' Ed.2 also records the maximum number of attributes allowed per dataset.
        MCLData.Dataset.Max_Attributes = SCL.Get_max_dataset_attrs(IEDIdentification.IEDName)
        ' IIf evaluates both branches and returns an Object, which is converted back to
        ' HpgAvailable here. The result is NO only for IED types matching P40_TYPE, otherwise
        ' IGNORE.
        Dim HpgSupport As HpgAvailable = IIf(IEDIdentification.IEDType Like P40_TYPE, HpgAvailable.NO, HpgAvailable.IGNORE)
        '***********************************************************
        '***********************************************************

        '***********************************************************
        '***********************************************************
        Dim DsDefs As SCLLib.cDataSet_definition() = SCL.Extract_Dataset_definitions(IEDIdentification.IEDName, IEDIdentification.APName)
        cnt = 0
        If DsDefs.Length <> 0 Then
            Array.Resize(Of cDataset)(MCLData.Dataset.Definitions, DsDefs.Length)
            For Each Ds In MCLData.Dataset.Definitions
                Dim AttribCountInDS = 0
                MCLData.Dataset.Definitions(cnt) = New cDataset
                MCLData.Dataset.Definitions(cnt).Name = DsDefs(cnt).Name
                MCLData.Dataset.Definitions(cnt).LD_inst = DsDefs(cnt).Location.LD.Inst
                MCLData.Dataset.Definitions(cnt).LN_inst = DsDefs(cnt).Location.LN.Prefix & _
                    DsDefs(cnt).Location.LN.lnClass & DsDefs(cnt).Location.LN.Inst

                ' The name check ignores case, but LD instance System and LN class LLN0 must match
                ' exactly. Once HpgSupport is YES, later definitions cannot change it, and an
                ' IGNORE start can never reach YES.
                If HpgSupport = HpgAvailable.NO AndAlso DsDefs(cnt).Name.ToUpper() = PRE_CONF_GOOSE_DATASET_NAME.ToUpper() AndAlso DsDefs(cnt).Location.LD.Inst = "System" AndAlso DsDefs(cnt).Location.LN.lnClass = "LLN0" Then
                    HpgSupport = HpgAvailable.YES
                End If

                Array.Resize(MCLData.Dataset.Definitions(cnt).FCDA_Elements, DsDefs(cnt).FCDA_elements.Length)

                For Each DaRef In DsDefs(cnt).FCDA_elements
                    Dim LDst As String = IIf(DaRef.LD.Inst.Length > 0, DaRef.LD.Inst & "/", "")
                    Dim LNst As String = DaRef.LN.Prefix & _
                        DaRef.LN.lnClass & DaRef.LN.Inst
                    Dim FCst As String = _
                        IIf(LNst.Length > 0, "." & DaRef.FC, DaRef.FC) & _
                        IIf(DaRef.DOName.Length > 0, ".", "")
                    Dim DaStr As String = DaRef.DOName & _
                        IIf(DaRef.DAName.Length > 0, ".", "") & DaRef.DAName
                    Dim attribFullName As String = LDst & LNst & FCst & DaStr
                    MCLData.Dataset.Definitions(cnt).FCDA_Elements(AttribCountInDS) = attribFullName
                    ' Same duplicate rule as in CopyDataset: the first member with a given text
                    ' owns the DA count in FcdaToDAMapList.
                    If Not MCLData.Dataset.Definitions(cnt).FcdaToDAMapList.ContainsKey(attribFullName) Then
                        MCLData.Dataset.Definitions(cnt).FcdaToDAMapList.Add(attribFullName, DaRef.nDACount)
                    End If
                    AttribCountInDS += 1
                Next

                cnt += 1
            Next
        End If

        '***********************************************************
        '***********************************************************


        RaiseEvent StatusMessage(My.Resources.STATUS_RCB_CONFIG)
        MCLData.ReportControlBlock.Are_configurable = SCL.Get_configurable_RCB_Dataset_support(IEDIdentification.IEDName)

        '***********************************************************
        '***********************************************************
        If MCLData.ReportControlBlock.Are_configurable Then
            Dim RCBDefs As SCLLib.cRCB_definition() = SCL.Get_ReportControlBlocks(IEDIdentification.IEDName, IEDIdentification.APName)

            If RCBDefs.Length <> 0 Then
                Array.Resize(Of cReport_Control_Block)(MCLData.ReportControlBlock.Definitions, RCBDefs.Length)

                cnt = 0
                ' Same copy as the Ed.1 pass, plus the original name, RptEnabled (converted by the
                ' target's own Convert method) and the single-client flag.
                For Each RCBDef In MCLData.ReportControlBlock.Definitions
                    MCLData.ReportControlBlock.Definitions(cnt) = New cReport_Control_Block
                    MCLData.ReportControlBlock.Definitions(cnt).Name = RCBDefs(cnt).Name
                    '*******************************************************************
                    MCLData.ReportControlBlock.Definitions(cnt).OrgName_ed2 = RCBDefs(cnt).OriName
                    '*******************************************************************
                    MCLData.ReportControlBlock.Definitions(cnt).LD_inst = RCBDefs(cnt).Location.LD.Inst
                    MCLData.ReportControlBlock.Definitions(cnt).LN_inst = RCBDefs(cnt).Location.LN.Prefix & _
                        RCBDefs(cnt).Location.LN.lnClass & RCBDefs(cnt).Location.LN.Inst
                    MCLData.ReportControlBlock.Definitions(cnt).Report_id = RCBDefs(cnt).Report_id
                    If Not String.IsNullOrEmpty(RCBDefs(cnt).Dataset) Then MCLData.ReportControlBlock.Definitions(cnt).Dataset = _
                        IEDIdentification.IEDName & _
                        RCBDefs(cnt).Location.LD.Inst & "/" & _
                        RCBDefs(cnt).Location.LN.Prefix & RCBDefs(cnt).Location.LN.lnClass & _
                        RCBDefs(cnt).Location.LN.Inst & "$" & RCBDefs(cnt).Dataset
                    MCLData.ReportControlBlock.Definitions(cnt).ConfRev = RCBDefs(cnt).ConfRev
                    MCLData.ReportControlBlock.Definitions(cnt).Buffered = RCBDefs(cnt).Buffered
                    MCLData.ReportControlBlock.Definitions(cnt).Description = RCBDefs(cnt).Description
                    MCLData.ReportControlBlock.Definitions(cnt).BufTime = RCBDefs(cnt).BufTime
                    MCLData.ReportControlBlock.Definitions(cnt).IntgPd = RCBDefs(cnt).IntgPd
                    MCLData.ReportControlBlock.Definitions(cnt).Trigger_options.Data_change = RCBDefs(cnt).Trigger_options.Data_change
                    MCLData.ReportControlBlock.Definitions(cnt).Trigger_options.Data_update = RCBDefs(cnt).Trigger_options.Data_update
                    MCLData.ReportControlBlock.Definitions(cnt).Trigger_options.Integrity_period = RCBDefs(cnt).Trigger_options.Integrity_period
                    MCLData.ReportControlBlock.Definitions(cnt).Trigger_options.Quality_change = RCBDefs(cnt).Trigger_options.Quality_change
                    MCLData.ReportControlBlock.Definitions(cnt).Trigger_options.General_interrogation = RCBDefs(cnt).Trigger_options.General_interrogation
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Config_revision_included = RCBDefs(cnt).Option_fields.Config_revision_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.DataRef_included = RCBDefs(cnt).Option_fields.DataRef_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Dataset_included = RCBDefs(cnt).Option_fields.Dataset_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.EntryID_included = RCBDefs(cnt).Option_fields.EntryID_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Reason_code_included = RCBDefs(cnt).Option_fields.Reason_code_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Seq_num_included = RCBDefs(cnt).Option_fields.Seq_num_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Timestamp_included = RCBDefs(cnt).Option_fields.Timestamp_included
                    MCLData.ReportControlBlock.Definitions(cnt).Option_fields.Buffer_overflow_included = RCBDefs(cnt).Option_fields.Buffer_overflow_included
                    MCLData.ReportControlBlock.Definitions(cnt).RptEnabled_ed2.Convert(RCBDefs(cnt).RptEnabled)
                    '*******************************************************************
                    MCLData.ReportControlBlock.Definitions(cnt).bSingleClient = RCBDefs(cnt).bSingleClient
                    '*******************************************************************
                    cnt += 1
                Next
            End If
        End If
        '***********************************************************
        '***********************************************************

        '***********************************************************
        '***********************************************************
        If MCLData.IEDDetails.PBSupported Then
            ' Sampled-value subscriptions and merging-unit definitions are read only for
            ' PB-capable IEDs. Otherwise both lists stay as cMCLData created them.
            Dim SvDefs As SCLLib.cSMV_definition() = SCL.Get_SMVBlocks(IEDIdentification.IEDName, IEDIdentification.APName)

            If SvDefs.Length <> 0 Then


                ' For files whose extension is reported as exactly .SCD or .SSD, the definitions
                ' are refreshed from the SCL before copying. Other files use them as returned.
                If SCL.GetSCLFileExtension = ".SCD" OrElse SCL.GetSCLFileExtension = ".SSD" Then
                    SCL.UpdateSMVBlocksFromSCL(SvDefs)
                End If

                Array.Resize(Of cSample_Value_Subscribing)(MCLData.SampleValueSubscribing.Definitions, SvDefs.Length)

                cnt = 0
                For Each SvDef In MCLData.SampleValueSubscribing.Definitions
                    MCLData.SampleValueSubscribing.Definitions(cnt) = New cSample_Value_Subscribing
                    MCLData.SampleValueSubscribing.Definitions(cnt).IntAddr = SvDefs(cnt).IntAddr
                    MCLData.SampleValueSubscribing.Definitions(cnt).ServiceType = SvDefs(cnt).ServiceType
                    MCLData.SampleValueSubscribing.Definitions(cnt).Desc = SvDefs(cnt).Desc
                    MCLData.SampleValueSubscribing.Definitions(cnt).IedName = SvDefs(cnt).IedName
                    MCLData.SampleValueSubscribing.Definitions(cnt).LdInst = SvDefs(cnt).LdInst
                    MCLData.SampleValueSubscribing.Definitions(cnt).LnClass = SvDefs(cnt).LnClass
                    MCLData.SampleValueSubscribing.Definitions(cnt).LnInst = SvDefs(cnt).LnInst
                    MCLData.SampleValueSubscribing.Definitions(cnt).DoName = SvDefs(cnt).DoName
                    MCLData.SampleValueSubscribing.Definitions(cnt).DaName = SvDefs(cnt).DaName
                    MCLData.SampleValueSubscribing.Definitions(cnt).SrcCBName = SvDefs(cnt).SrcCBName
                    ' IntAddr is split on colons into twelve positional fields, from name through
                    ' configured flag, so it must contain at least twelve fields or the indexing
                    ' throws. For example, field 1 is the channel index and field 3 the MU number.
                    ' The split is repeated for each field.
                    MCLData.SampleValueSubscribing.Definitions(cnt).Name = SvDefs(cnt).IntAddr.Split(":"c)(0)
                    MCLData.SampleValueSubscribing.Definitions(cnt).ChannelIndex = SvDefs(cnt).IntAddr.Split(":"c)(1)
                    MCLData.SampleValueSubscribing.Definitions(cnt).ElementGroup = SvDefs(cnt).IntAddr.Split(":"c)(2)
                    MCLData.SampleValueSubscribing.Definitions(cnt).MuNumber = SvDefs(cnt).IntAddr.Split(":"c)(3)
                    MCLData.SampleValueSubscribing.Definitions(cnt).Index = SvDefs(cnt).IntAddr.Split(":"c)(4)
                    MCLData.SampleValueSubscribing.Definitions(cnt).ExtCompNum = SvDefs(cnt).IntAddr.Split(":"c)(5)
                    MCLData.SampleValueSubscribing.Definitions(cnt).Operation = SvDefs(cnt).IntAddr.Split(":"c)(6)
                    MCLData.SampleValueSubscribing.Definitions(cnt).Extended_MU = SvDefs(cnt).IntAddr.Split(":"c)(7)
                    MCLData.SampleValueSubscribing.Definitions(cnt).Extended_Index = SvDefs(cnt).IntAddr.Split(":"c)(8)
                    MCLData.SampleValueSubscribing.Definitions(cnt).TransformerRadioIndex = SvDefs(cnt).IntAddr.Split(":"c)(9)
                    MCLData.SampleValueSubscribing.Definitions(cnt).CheckSynchronization = SvDefs(cnt).IntAddr.Split(":"c)(10)
                    MCLData.SampleValueSubscribing.Definitions(cnt).Configured = SvDefs(cnt).IntAddr.Split(":"c)(11)
                    cnt += 1
                Next
            End If

            Dim EdMUDefs As SCLLib.cMU_definition() = SCL.Get_MUDefinitions(IEDIdentification.IEDName, IEDIdentification.APName)

            If EdMUDefs.Length <> 0 Then
                If SCL.GetSCLFileExtension = ".SCD" OrElse SCL.GetSCLFileExtension = ".SSD" Then
                    ' For .SCD and .SSD files, the MU definitions are refreshed together with the
                    ' sampled-value definitions read above, which are passed in as SvDefs.
                    SCL.UpdateMUDefinitionsFromSCL(EdMUDefs, SvDefs)
                End If

                Array.Resize(Of cMU_Definition)(MCLData.SampleValueSubscribing.MUDefinitions, EdMUDefs.Length)
                cnt = 0
                For Each EdMUDef In MCLData.SampleValueSubscribing.MUDefinitions
                    MCLData.SampleValueSubscribing.MUDefinitions(cnt) = New cMU_Definition
                    MCLData.SampleValueSubscribing.MUDefinitions(cnt).Type = EdMUDefs(cnt).Type
                    ' Value holds four colon-separated fields: MAC address, APPID in hexadecimal,
                    ' configuration revision and SMV identifier. For example, an APPID field of
                    ' 4000 gives 16384. Fewer than four fields makes the indexing throw.
                    MCLData.SampleValueSubscribing.MUDefinitions(cnt).MacAddress = EdMUDefs(cnt).Value.Split(":"c)(0)
                    MCLData.SampleValueSubscribing.MUDefinitions(cnt).ApplicationId = Convert.ToUInt32(EdMUDefs(cnt).Value.Split(":"c)(1), 16)
                    MCLData.SampleValueSubscribing.MUDefinitions(cnt).ConfigurationRevision = EdMUDefs(cnt).Value.Split(":"c)(2)
                    MCLData.SampleValueSubscribing.MUDefinitions(cnt).SMVIdentifier = EdMUDefs(cnt).Value.Split(":"c)(3)
                    cnt += 1
                Next
            End If
        End If
        '***********************************************************
        '***********************************************************

        '***********************************************************
        '***********************************************************
        RaiseEvent StatusMessage(My.Resources.STATUS_CONTROL)
        ' Control objects are handled exactly as in the Ed.1 pass and again feed the
        ' configurable-attribute lookup, so this stage must stay ahead of it.
        Dim ctl_objs As SCLLib.cControlObject() = SCL.ExtractControlObjects(IEDIdentification.IEDName, IEDIdentification.APName)

        If ctl_objs.Length <> 0 Then
            Array.Resize(Of cControl_object)(MCLData.Control_objects.Definitions, ctl_objs.Length)

            cnt = 0
            For Each ctl_obj In MCLData.Control_objects.Definitions
                MCLData.Control_objects.Definitions(cnt) = New cControl_object
                MCLData.Control_objects.Definitions(cnt).Name = ctl_objs(cnt).id.DOName
                MCLData.Control_objects.Definitions(cnt).LD_inst = ctl_objs(cnt).id.LD.Inst
                MCLData.Control_objects.Definitions(cnt).LN_inst = ctl_objs(cnt).id.LN.SCL_name

                Dim datatype = String.Empty
                Dim enumname As String = String.Empty
                Dim enum_value As Integer = 0

                MCLData.Control_objects.Definitions(cnt).ctlModel.DA_LD = ctl_objs(cnt).ctlModel.id.LD.Inst
                MCLData.Control_objects.Definitions(cnt).ctlModel.DA_LN = ctl_objs(cnt).ctlModel.id.LN.SCL_name
                MCLData.Control_objects.Definitions(cnt).ctlModel.DA_FC = ctl_objs(cnt).ctlModel.id.FC
                MCLData.Control_objects.Definitions(cnt).ctlModel.Name = ctl_objs(cnt).ctlModel.id.DOName & _
                    IIf(Not String.IsNullOrEmpty(ctl_objs(cnt).ctlModel.id.DAName), "." & ctl_objs(cnt).ctlModel.id.DAName, "")
                MCLData.Control_objects.Definitions(cnt).ctlModel.Is_configurable = ctl_objs(cnt).ctlModel.Configurable
                If ctl_objs(cnt).ctlModel.Configurable Then
                    datatype = SCL.GetDataElementType(IEDIdentification.IEDName, ctl_objs(cnt).ctlModel.id, enumname)
                    MCLData.Control_objects.Definitions(cnt).ctlModel.Datatype = Get_Base_datatype(datatype)
                    If MCLData.Control_objects.Definitions(cnt).ctlModel.Datatype = enumBaseDataType.ENUM Then
                        MCLData.Control_objects.Definitions(cnt).ctlModel.Associated_enum = enumname
                        BuildEnumeration_def(SCL, enumname, MCLData.Control_objects.Definitions(cnt).ctlModel.Enum_definition)
                    End If

                    If Not String.IsNullOrEmpty(MCLData.Control_objects.Definitions(cnt).ctlModel.Associated_enum) Then
                        enum_value = MCLData.Control_objects.Definitions(cnt).ctlModel.Enum_definition.GetOrdinal(ctl_objs(cnt).ctlModel.Value)
                        If enum_value = -1 Then enum_value = 0
                    End If
                    MCLData.Control_objects.Definitions(cnt).ctlModel.Value = enum_value
                Else
                    MCLData.Control_objects.Definitions(cnt).ctlModel.Value = ctl_objs(cnt).ctlModel.Value
                End If

                MCLData.Control_objects.Definitions(cnt).sboTimeout.DA_LD = ctl_objs(cnt).sboTimeout.id.LD.Inst
                MCLData.Control_objects.Definitions(cnt).sboTimeout.DA_LN = ctl_objs(cnt).sboTimeout.id.LN.SCL_name
                MCLData.Control_objects.Definitions(cnt).sboTimeout.DA_FC = ctl_objs(cnt).sboTimeout.id.FC
                MCLData.Control_objects.Definitions(cnt).sboTimeout.Name = ctl_objs(cnt).sboTimeout.id.DOName & _
                    IIf(Not String.IsNullOrEmpty(ctl_objs(cnt).sboTimeout.id.DAName), "." & ctl_objs(cnt).sboTimeout.id.DAName, "")
                MCLData.Control_objects.Definitions(cnt).sboTimeout.Is_configurable = ctl_objs(cnt).sboTimeout.Configurable
                MCLData.Control_objects.Definitions(cnt).sboTimeout.Value = ctl_objs(cnt).sboTimeout.Value
                If ctl_objs(cnt).sboTimeout.Configurable Then
                    datatype = SCL.GetDataElementType(IEDIdentification.IEDName, ctl_objs(cnt).sboTimeout.id, enumname)
                    MCLData.Control_objects.Definitions(cnt).sboTimeout.Datatype = Get_Base_datatype(datatype)
                    If MCLData.Control_objects.Definitions(cnt).sboTimeout.Datatype = enumBaseDataType.ENUM Then
                        MCLData.Control_objects.Definitions(cnt).sboTimeout.Associated_enum = enumname
                        BuildEnumeration_def(SCL, enumname, MCLData.Control_objects.Definitions(cnt).sboTimeout.Enum_definition)
                    End If
                End If


                cnt += 1
            Next
        End If
        '***********************************************************
        '***********************************************************

        '***********************************************************
        '***********************************************************
        RaiseEvent StatusMessage(My.Resources.STATUS_CONF_DA)

        ' Configurable attributes are converted the same way as in the Ed.1 pass, and
        ' Enum_definition is built before decoding so enumerated text becomes an ordinal.
        Dim conf_das As SCLLib.cConfItem() = SCL.ExtractConfigurableDataAttributes(IEDIdentification.IEDName, IEDIdentification.APName, ctl_objs)

        If conf_das.Length <> 0 Then
            Array.Resize(Of cConf_DA)(MCLData.Configurable_DA.Definitions, conf_das.Length)
            cnt = 0
            For Each conf_da In conf_das
                MCLData.Configurable_DA.Definitions(cnt) = New cConf_DA
                MCLData.Configurable_DA.Definitions(cnt).DA_LD = conf_da.id.LD.Inst
                MCLData.Configurable_DA.Definitions(cnt).DA_LN = conf_da.id.LN.SCL_name
                MCLData.Configurable_DA.Definitions(cnt).DA_FC = conf_da.id.FC
                MCLData.Configurable_DA.Definitions(cnt).Name = conf_da.id.DOName & _
                    IIf(Not String.IsNullOrEmpty(conf_da.id.DAName), "." & conf_da.id.DAName, "")
                MCLData.Configurable_DA.Definitions(cnt).Is_configurable = conf_da.Configurable
                Dim enumname As String = String.Empty
                Dim datatype = SCL.GetDataElementType(IEDIdentification.IEDName, conf_da.id, enumname)
                MCLData.Configurable_DA.Definitions(cnt).Datatype = Get_Base_datatype(datatype)
                If MCLData.Configurable_DA.Definitions(cnt).Datatype = enumBaseDataType.ENUM Then
                    MCLData.Configurable_DA.Definitions(cnt).Associated_enum = enumname
                    BuildEnumeration_def(SCL, enumname, MCLData.Configurable_DA.Definitions(cnt).Enum_definition)
                End If

                MCLData.Configurable_DA.Definitions(cnt).Value = _
                    Decode_ConfDA_value(MCLData.Configurable_DA.Definitions(cnt).Datatype, _
                    conf_da.Value, MCLData.Configurable_DA.Definitions(cnt).Enum_definition)

                cnt += 1
            Next
        End If
        '***********************************************************
        '***********************************************************

        '*************************************************************
        Dim filtered_conf_das As New List(Of cConf_DA)
        Dim measObjects As New List(Of cMeas_object)

        '*******************************************************************************
        'Extract the Measurements Limit Information here
        '*******************************************************************************
        Dim measLimit As SCLLib.MeasurementsLimit() = SCL.GetMeasurementsLimit(
            IEDIdentification.IEDName, IEDIdentification.APName)

        '*******************************************************************************
        For Each conf_da In MCLData.Configurable_DA.Definitions

            ' Measurement grouping follows the Ed.1 rules: .db attributes start objects, siblings
            ' are found by SCL_Name prefix, non-configurable parts are read from the SCL, and
            ' limits are matched by name.
            If conf_da.SCL_Name.EndsWith(".db") Then

                Dim meas_object As New cMeas_object
                meas_object.LD_inst = conf_da.DA_LD
                meas_object.LN_inst = conf_da.DA_LN
                meas_object.Name = conf_da.Name.Substring(0, conf_da.Name.IndexOf(".db"))
                meas_object.Deadband = CType(conf_da.Clone, cConf_DA)

                For Each conf_da2 In MCLData.Configurable_DA.Definitions
                    If Not conf_da2.SCL_Name.Equals(conf_da.SCL_Name) Then
                        If conf_da2.SCL_Name.StartsWith(meas_object.SCL_Name & ".") Then
                            If conf_da2.SCL_Name.Contains(".rangeC.min.") Then
                                meas_object.Range_min = CType(conf_da2.Clone, cConf_DA)
                            ElseIf conf_da2.SCL_Name.Contains(".rangeC.max.") Then
                                meas_object.Range_max = CType(conf_da2.Clone, cConf_DA)
                            ElseIf conf_da2.SCL_Name.EndsWith(".units.multiplier") Then
                                meas_object.Multiplier = CType(conf_da2.Clone, cConf_DA)
                            End If
                        End If
                    End If
                Next

                If Not meas_object.Multiplier.Is_configurable Then
                    meas_object.Multiplier.Value = Get_ConfDA_value_from_SCL(SCL, IEDIdentification.IEDName, IEDIdentification.APName, meas_object.LD_inst, meas_object.LN_inst, "FC", meas_object.Name, "units.multiplier")
                End If
                If Not meas_object.Range_min.Is_configurable Then
                    meas_object.Range_min.Value = Get_ConfDA_value_from_SCL(SCL, IEDIdentification.IEDName, IEDIdentification.APName, meas_object.LD_inst, meas_object.LN_inst, "FC", meas_object.Name, "rangeC.min.f")
                End If
                If Not meas_object.Range_max.Is_configurable Then
                    meas_object.Range_max.Value = Get_ConfDA_value_from_SCL(SCL, IEDIdentification.IEDName, IEDIdentification.APName, meas_object.LD_inst, meas_object.LN_inst, "FC", meas_object.Name, "rangeC.max.f")
                End If
                '*******************************************************************************
                '*******************************************************************************
                For Each limit In measLimit
                    If limit IsNot Nothing Then
                        ' Same first-match rule for limits. With no matching limit, min_limit and
                        ' max_limit keep the values a new cMeas_object starts with.
                        If conf_da.SCL_Name.Contains(limit.Name & ".") Then
                            If limit.MinLimit IsNot String.Empty Then
                                meas_object.min_limit = limit.MinLimit
                            End If
                            If limit.MaxLimit Is String.Empty Then
                                Exit For
                            Else
                                meas_object.max_limit = limit.MaxLimit
                                Exit For
                            End If
                        End If
                    End If
                Next
                '*******************************************************************************
                '*******************************************************************************
                measObjects.Add(meas_object)
                '*******************************************************************************
            End If
        Next

        '********************************************************************
        'Populate a new list with all non deadband attributes
        '********************************************************************
        For Each conf_da In MCLData.Configurable_DA.Definitions
            Dim addskip As Boolean = False

            For Each meas_obj In measObjects

                ' Same exclusion test as in the Ed.1 pass: any attribute already held by a
                ' measurement object stays out of the filtered list.
                If meas_obj.Deadband.SCL_Name.Equals(conf_da.SCL_Name) Or _
                    meas_obj.Range_min.SCL_Name.Equals(conf_da.SCL_Name) Or _
                    meas_obj.Range_max.SCL_Name.Equals(conf_da.SCL_Name) Or _
                    meas_obj.Multiplier.SCL_Name.Equals(conf_da.SCL_Name) Then
                    addskip = True
                    Exit For
                End If


            Next



            If Not addskip Then
                filtered_conf_das.Add(conf_da)
            End If


        Next

        MCLData.Configurable_DA.Definitions = filtered_conf_das.ToArray
        '********************************************************************


        measObjects.Sort()
        MCLData.Measurements.Definitions = measObjects.ToArray
        '*************************************************************

        RaiseEvent StatusMessage(My.Resources.STATUS_FINALISING)
        ' Validation and warning handling are the same as in the Ed.1 pass, and the warning state
        ' reflects this latest call.
        Dim mcl_validator = New cMCL_version_validator(MCLData)
        m_Warning_indicator = Not mcl_validator.Validate_contents(m_Warning_infomation)

        If m_Warning_indicator Then
            MCLData = mcl_validator.MCLData.Clone()
        End If

        Return MCLData
    End Function

    '**********************************************************
    '**********************************************************
    Sub SetBndTypeRelatedValues(ByVal InputExtBndSig As SCLLib.cExternalBoundSignal, ByRef OutputSig As cSignal)

        ' Fills the type-dependent fields of a mapped Ed.2 signal from its ExtRef, according to
        ' the binding type already set. Virtual inputs take data type, default, quality indices,
        ' expression, target and quality mask from the SCL. OrdRun signals take a default and are
        ' always Boolean. Analogue inputs are always Float32, with multiplier and SI unit. UNKNOWN
        ' leaves the signal unchanged.
        If OutputSig.Binding_type = eBindingType.VIRTUAL_INPUTS Then


            OutputSig.DefaultValue = InputExtBndSig.ExtRef.DefaultValue
            OutputSig.DataType = InputExtBndSig.ExtRef.DataType

            OutputSig.QualObjectFlag = InputExtBndSig.ExtRef.QualObjectFlag
            OutputSig.QualObjectIndex = InputExtBndSig.ExtRef.QualObjectIndex
            OutputSig.QualAttributeIndex = InputExtBndSig.ExtRef.QualAttributeIndex
            OutputSig.Expression = InputExtBndSig.ExtRef.Expression
            OutputSig.TargetValue = InputExtBndSig.ExtRef.TargetValue
            OutputSig.Quality_mask = InputExtBndSig.ExtRef.Quality_mask


        ElseIf OutputSig.Binding_type = eBindingType.UNIQUENESS_OF_CONTROL Then

            OutputSig.DefaultValue = InputExtBndSig.ExtRef.DefaultValue
            OutputSig.DataType = enumGSEBaseType.Boolean


        ElseIf OutputSig.Binding_type = eBindingType.ANALOG_INPUTS Then
            OutputSig.DataType = enumGSEBaseType.Float32
            OutputSig.Multiplier = InputExtBndSig.ExtRef.Multiplier

            OutputSig.SIUnit = InputExtBndSig.ExtRef.SIUnit

        End If

    End Sub
    '**********************************************************
    '**********************************************************


    Public Function Get_GSE_Base_datatype(SCL_Datatype As String, Associated_enum_size As SCLLib.cSCL.ENUM_SIZE) As enumGSEBaseType

        ' Maps an SCL type name to the GOOSE base type, ignoring case; for example, int16u gives
        ' UInt16. An ENUM is sized by Associated_enum_size, and names not listed give Unknown.
        Dim CheckUpperDatatype As String = SCL_Datatype.ToUpperInvariant()

        Select Case CheckUpperDatatype
            Case "BOOLEAN"
                Return enumGSEBaseType.Boolean
            Case "INT8"
                Return enumGSEBaseType.Int8
            Case "INT16"
                Return enumGSEBaseType.Int16
            Case "INT32"
                Return enumGSEBaseType.Int32
            Case "INT8U"
                Return enumGSEBaseType.UInt8
            Case "INT16U"
                Return enumGSEBaseType.UInt16
            Case "INT32U"
                Return enumGSEBaseType.UInt32
            Case "ENUM"
                ' When the size matches none of the three cases, no Return runs, and the function
                ' ends returning the zero value of enumGSEBaseType.
                Select Case Associated_enum_size
                    Case SCLLib.cSCL.ENUM_SIZE.ENUM_INT8
                        Return enumGSEBaseType.Int8
                    Case SCLLib.cSCL.ENUM_SIZE.ENUM_INT16
                        Return enumGSEBaseType.Int16
                    Case SCLLib.cSCL.ENUM_SIZE.ENUM_INT32
                        Return enumGSEBaseType.Int32
                End Select
            Case "QUALITY"
                Return enumGSEBaseType.Quality
            Case "DBPOS"
                Return enumGSEBaseType.BStr2
            Case "SPS"              '* Given to Default value in MCL
                Return enumGSEBaseType.SPS
            Case "DPS"              '* Given to Default value in MCL
                Return enumGSEBaseType.DPS
            Case "SPC"              '* Given to Default value in MCL
                Return enumGSEBaseType.SPC
            Case "DPC"              '* Given to Default value in MCL
                Return enumGSEBaseType.DPC
            Case "FLOAT32"
                Return enumGSEBaseType.Float32
            Case Else
                Return enumGSEBaseType.Unknown
        End Select

    End Function

    ''' <summary>
    ''' For the base-type enumeration, only Struct counts as complex.
    ''' </summary>
    Function Is_complex_datatype(Datatype As enumBaseDataType) As Boolean

        If Datatype = enumBaseDataType.Struct Then Return True

        Return False

    End Function

    ''' <summary>
    ''' For GOOSE types, SPS, DPS and Unknown count as complex. The generators use this to place the
    ''' quality inside the same data object at attribute index 2.
    ''' </summary>
    Function Is_complex_datatype(Datatype As enumGSEBaseType) As Boolean

        If Datatype = enumGSEBaseType.DPS OrElse Datatype = enumGSEBaseType.SPS OrElse Datatype = enumGSEBaseType.Unknown Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Finds the enumBaseDataType member whose name equals the SCL type text, ignoring case. For
    ''' ENUM it returns INT8, INT16 or INT32 by the given size. An ENUM with any other size falls
    ''' through the Select, the loop continues without another match, and UNKNOWN is returned.
    ''' </summary>
    Public Function Get_Base_datatype(SCL_Datatype As String, Associated_enum_size As SCLLib.cSCL.ENUM_SIZE) As enumBaseDataType

        For Each datatype As enumBaseDataType In System.Enum.GetValues(GetType(enumBaseDataType))
            If String.Equals(datatype.ToString.ToUpperInvariant, SCL_Datatype.ToUpperInvariant) Then
                If datatype = enumBaseDataType.ENUM Then
                    Select Case Associated_enum_size
                        Case SCLLib.cSCL.ENUM_SIZE.ENUM_INT8
                            Return enumBaseDataType.INT8
                        Case SCLLib.cSCL.ENUM_SIZE.ENUM_INT16
                            Return enumBaseDataType.INT16
                        Case SCLLib.cSCL.ENUM_SIZE.ENUM_INT32
                            Return enumBaseDataType.INT32
                    End Select
                Else
                    Return datatype
                End If
            End If
        Next

        Return enumBaseDataType.UNKNOWN

    End Function

    ''' <summary>
    ''' Same name match without resizing, so an enumerated type comes back as ENUM, which the
    ''' generators rely on to attach enumeration definitions. For example, Boolean returns BOOLEAN
    ''' and an unknown name returns UNKNOWN.
    ''' </summary>
    Public Function Get_Base_datatype(SCL_Datatype As String) As enumBaseDataType

        For Each datatype As enumBaseDataType In System.Enum.GetValues(GetType(enumBaseDataType))
            If String.Equals(datatype.ToString.ToUpperInvariant, SCL_Datatype.ToUpperInvariant) Then
                Return datatype
            End If
        Next

        Return enumBaseDataType.UNKNOWN

    End Function

    ''' <summary>
    ''' Reflects the last generate call that got past the file-name check, and is False before any
    ''' such call.
    ''' </summary>
    Public ReadOnly Property Has_warning() As Boolean
        Get
            Return m_Warning_indicator
        End Get
    End Property

    ''' <summary>
    ''' Returns the text of the warning field that was passed to the validator, which starts out
    ''' empty.
    ''' </summary>
    Public ReadOnly Property Warning() As String
        Get
            Return m_Warning_infomation
        End Get
    End Property

    '************************************************************************
    'Internal functions
    '************************************************************************
    Private Function Convert_binding_type_to_mcl(SCL_BindingType As String) As eBindingType

        ' Exact, case-sensitive match on the SCL binding codes. For example, vi or an empty string
        ' gives UNKNOWN.
        Select Case SCL_BindingType
            Case "VI"
                Return eBindingType.VIRTUAL_INPUTS
            Case "OrdRun"
                Return eBindingType.UNIQUENESS_OF_CONTROL
            Case "ANI"
                Return eBindingType.ANALOG_INPUTS
            Case Else
                Return eBindingType.UNKNOWN
        End Select

    End Function

    ''' <summary>
    ''' Appends each ordinal and text pair of the named enumeration to EnumDef, in the order the SCL
    ''' returns them. A Nothing or empty name leaves EnumDef unchanged, so callers keep an empty
    ''' definition for non-enumerated attributes.
    ''' </summary>
    Private Sub BuildEnumeration_def(ByRef SCL As SCLLib.cSCL, EnumName As String, ByRef EnumDef As cConf_DA.cEnumValues)

        If Not String.IsNullOrEmpty(EnumName) Then
            Dim enum_attrs = SCL.ExtractEnumeratedType(EnumName)

            For Each enumItem In enum_attrs
                EnumDef.AddItem(enumItem.Ordinal, enumItem.Text)
            Next


        End If

    End Sub

    ''' <summary>
    ''' Applies the same conversion rules as Decode_ConfDA_value, case for case.
    ''' </summary>
    Private Function Decode_ConfDA_value_DistExtr(ByVal Datatype As enumBaseDataType, ByVal Value As Object, Associated_enum As cConf_DA.cEnumValues) As Object

        Select Case Datatype
            Case enumBaseDataType.BOOLEAN
                If Value Is Nothing Then
                    Value = CBool(False)
                ElseIf TypeOf Value Is String AndAlso String.IsNullOrEmpty(CStr(Value)) Then
                    Value = CBool(False)
                End If
                Return Value
            Case enumBaseDataType.ENUM
                If Value Is Nothing Then
                    Return CInt(0)
                Else
                    Return Associated_enum.GetOrdinal(Value.ToString)
                End If
            Case enumBaseDataType.FLOAT32, enumBaseDataType.FLOAT64
                If Value Is Nothing Then
                    Value = CDbl(0)
                ElseIf TypeOf Value Is String AndAlso String.IsNullOrEmpty(CStr(Value)) Then
                    Value = CDbl(0)
                End If
                Return CDbl(Value)
            Case enumBaseDataType.INT8, enumBaseDataType.INT16, enumBaseDataType.INT24, enumBaseDataType.INT32, enumBaseDataType.INT128
                If Value Is Nothing Then
                    Value = CInt(0)
                ElseIf TypeOf Value Is String AndAlso String.IsNullOrEmpty(CStr(Value)) Then
                    Value = CInt(0)
                End If
                Return Convert.ToInt32(Value)
            Case enumBaseDataType.INT8U, enumBaseDataType.INT16U, enumBaseDataType.INT24U, enumBaseDataType.INT32U
                If Value Is Nothing Then
                    Value = CUInt(0)
                ElseIf TypeOf Value Is String AndAlso String.IsNullOrEmpty(CStr(Value)) Then
                    Value = CUInt(0)
                End If
                Return Convert.ToUInt32(Value)
            Case enumBaseDataType.VisString32, enumBaseDataType.VisString64, enumBaseDataType.VisString255, enumBaseDataType.Unicode255
                If Value Is Nothing Then Value = String.Empty
                Return Convert.ToString(Value)
            Case Else
                If Value Is Nothing Then Value = String.Empty
                Return Convert.ToString(Value)
        End Select

    End Function

    ''' <summary>
    ''' Converts an SCL value to the form for its base type. Nothing or empty text becomes False,
    ''' 0.0, 0 or an unsigned 0. Integers and floats are parsed with Convert.ToInt32,
    ''' Convert.ToUInt32 and CDbl, which throw on text that is not numeric. String types and all
    ''' other types become text, with Nothing turned into an empty string.
    ''' </summary>
    Private Function Decode_ConfDA_value(ByVal Datatype As enumBaseDataType, ByVal Value As Object, Associated_enum As cConf_DA.cEnumValues) As Object

        Select Case Datatype
            Case enumBaseDataType.BOOLEAN
                If Value Is Nothing Then
                    Value = CBool(False)
                ElseIf TypeOf Value Is String AndAlso String.IsNullOrEmpty(CStr(Value)) Then
                    Value = CBool(False)
                End If
                ' A non-empty Boolean value is returned unchanged, so text such as true stays text
                ' rather than becoming a Boolean.
                Return Value
            Case enumBaseDataType.ENUM
                If Value Is Nothing Then
                    Return CInt(0)
                Else
                    ' Enumerated values are looked up by their text in the associated definition,
                    ' and the ordinal it reports is returned. Nothing gives 0.
                    Return Associated_enum.GetOrdinal(Value.ToString)
                End If
            Case enumBaseDataType.FLOAT32, enumBaseDataType.FLOAT64
                If Value Is Nothing Then
                    Value = CDbl(0)
                ElseIf TypeOf Value Is String AndAlso String.IsNullOrEmpty(CStr(Value)) Then
                    Value = CDbl(0)
                End If
                Return CDbl(Value)
            Case enumBaseDataType.INT8, enumBaseDataType.INT16, enumBaseDataType.INT24, enumBaseDataType.INT32, enumBaseDataType.INT128
                If Value Is Nothing Then
                    Value = CInt(0)
                ElseIf TypeOf Value Is String AndAlso String.IsNullOrEmpty(CStr(Value)) Then
                    Value = CInt(0)
                End If
                Return Convert.ToInt32(Value)
            Case enumBaseDataType.INT8U, enumBaseDataType.INT16U, enumBaseDataType.INT24U, enumBaseDataType.INT32U
                If Value Is Nothing Then
                    Value = CUInt(0)
                ElseIf TypeOf Value Is String AndAlso String.IsNullOrEmpty(CStr(Value)) Then
                    Value = CUInt(0)
                End If
                Return Convert.ToUInt32(Value)
            Case enumBaseDataType.VisString32, enumBaseDataType.VisString64, enumBaseDataType.VisString255, enumBaseDataType.Unicode255
                If Value Is Nothing Then Value = String.Empty
                Return Convert.ToString(Value)
            Case Else
                If Value Is Nothing Then Value = String.Empty
                Return Convert.ToString(Value)
        End Select

    End Function

    ''' <summary>
    ''' Reads a value straight from the SCL. It starts from the logical node's signal path, sets FC,
    ''' DO and DA on it, and fetches the object reference value. When a value exists, it is decoded
    ''' by its SCL type after the enumeration values are loaded. The method returns Nothing when the
    ''' SCL holds no value.
    ''' </summary>
    Private Function Get_ConfDA_value_from_SCL(ByRef SCL As SCLLib.cSCL, ByVal IEDName As String, ByVal AP As String, ByVal LD As String, _
        ByVal LN As String, ByVal FC As String, ByVal DOName As String, ByVal DAName As String) As Object

        Dim DA_path As SCLLib.cPath = SCL.Get_LogicalNode_signal_path(IEDName, AP, LD, LN)

        DA_path.FC = FC
        DA_path.DOName = DOName
        DA_path.DAName = DAName

        Dim ConfDA_value As String = SCL.Get_ObjectReference_value(IEDName, AP, DA_path)

        If Not String.IsNullOrEmpty(ConfDA_value) Then
            Dim DA_datatype_name As String = String.Empty
            Dim DA_enumValues = New cConf_DA.cEnumValues
            Dim DA_SCL_datatype As String = SCL.GetDataElementType(IEDName, DA_path, DA_datatype_name)

            ' Called even when no enumeration name came back. BuildEnumeration_def then leaves the
            ' definition empty, and the decoder ignores it for non-enumerated types.
            BuildEnumeration_def(SCL, DA_datatype_name, DA_enumValues)

            Return Decode_ConfDA_value(Get_Base_datatype(DA_SCL_datatype), ConfDA_value, DA_enumValues)
        End If

        Return Nothing

    End Function

End Class
