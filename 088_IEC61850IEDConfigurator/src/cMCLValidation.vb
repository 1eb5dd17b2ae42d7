' Checks an IED configuration held in a cMCLData object, optionally against an SCL template file,
' and writes every finding to a temporary XML report. PerformValidation opens the report and runs
' the section validators in a fixed order: IED details, Ethernet, SNTP, GOOSE publishing, GOOSE
' subscription, datasets, report control blocks, control objects and measurements. It then closes
' the report with error, warning and information totals. Each validator names its section with
' CreateSection, logs through AddLog (which starts the XML Section element only at the first
' entry) and ends with CloseSection, so a section without findings leaves nothing in the file. The
' writer, the open-section flag, the current title and the three counters are instance state
' shared by all of these calls, while shared helpers turn dotted IPv4 strings into 32-bit values
' for the address and subnet arithmetic.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

Imports IEC61850_IED_Configurator.My.Resources
Imports SCLLib
Imports MCLLib

''' <summary>
''' An instance carries the report writer, section state and counters from one call to the next, so
''' one instance should run one validation at a time; the shared helpers need no instance.
''' </summary>
Public Class cMCLValidation

#Region "Constants"
    ''' <summary>
    ''' Names that start with a letter and go on with letters, digits or underscores;
    ''' ValidateReportClients applies it to client IED names and LN prefixes, so "IED_1" matches and
    ''' "1IED" does not.
    ''' </summary>
    Public Const ALPHA_INITIAL_NUM_UNDERSCORE As String = "^[A-Za-z][0-9A-Za-z_]*$"
    ''' <summary>
    ''' Like the pattern above, except that a digit may also come first; it is used for LD instances
    ''' and AP references, so both "1" and "LD0" match.
    ''' </summary>
    Public Const ALPHA_NUM_INITIAL_UNDERSCORE As String = "^[A-Za-z0-9][0-9A-Za-z_]*$"
    ''' <summary>
    ''' Matches a string of upper-case letters only, or any string that contains "LLN0", since the
    ''' second alternative has no anchors. Together with the exact length of 4 demanded by the
    ''' caller, "XCBR" and "LLN0" pass and "Xcbr" fails.
    ''' </summary>
    Public Const LN_ENUM As String = "(^[A-Z]+$)|(LLN0)"
    ''' <summary>
    ''' A natural number of 1 to 12 digits with no leading zero: "1" and "12" match, "0" and "01" do
    ''' not. For client LN instances an empty value never reaches the pattern.
    ''' </summary>
    Public Const NATURAL_INITIAL_WHOLE_NUM_MAX_12 As String = "^[1-9][0-9]{0,11}$"

    ''' <summary>
    ''' These prefixes are compared with the first 11 characters, the first four dash-separated
    ''' octets, of a multicast MAC address; a mismatch is logged as a warning, not an error.
    ''' </summary>
    Private Const GOOSE_MAC As String = "01-0C-CD-01"
    Private Const GSSE_MAC As String = "01-0C-CD-02"
    ''' <summary>
    ''' Byte reference for a GOOSE dataset, exposed through Max_dataset_size_for_GOOSE; the
    ''' percentage returned by Calculate_dataset_size_for_GOOSE is measured against it.
    ''' </summary>
    Private Const DATA_SET_MAX_GOOSE_SIZE As Integer = 1000 'bytes

    Private Const RECOMMENDED_IEDNAME_SIZE As Integer = 8 'Characters (Maximum of 4 for Substation, Bay and Voltage Level Identifiers, plus 4 for IED Type and IED Number)
    ''' <summary>
    ''' Datasets whose Name is longer than this are reported as errors by
    ''' Validate_Dataset_definitions.
    ''' </summary>
    Private Const MAX_DATASET_NAME_LENGTH As Integer = 32

#End Region

#Region "Properties"

#End Region

#Region "Member variables"

    ''' <summary>
    ''' Created by OpenOutputFile and closed by FinaliseOutputFile or by the error path of
    ''' PerformValidation; AddLog writes and counts nothing while it is Nothing.
    ''' </summary>
    Private m_ResultXmlWriter As XmlWriter
    ''' <summary>
    ''' True while a Section element is open in the XML. AddLog sets it when it starts one and
    ''' CloseSection clears it after ending one, so the flag must always match the writer's element
    ''' nesting.
    ''' </summary>
    Private m_SectionOpen As Boolean = False
    ''' <summary>
    ''' Title for the next Section element; CreateSection stores it, but the element is written only
    ''' when AddLog logs the first entry of the section.
    ''' </summary>
    Private m_SectionTitle As String = String.Empty
    ''' <summary>
    ''' The three counters are raised by AddLog, one per category, and written to the Summary;
    ''' nothing here sets them back to zero, so on a reused instance they also hold the counts of
    ''' earlier runs.
    ''' </summary>
    Private m_Counter_Errors As Integer = 0
    Private m_Counter_Informations As Integer = 0
    Private m_Counter_Warnings As Integer = 0

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised with a section's title just before that section is validated, so a caller can show
    ''' progress; Validate_Measurements raises it even when it writes no section.
    ''' </summary>
    Public Event StatusMessage(ByVal Msg As String)
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Invokes the validation process on the provided cMCLData
    ''' </summary>
    ''' <returns>Filename of the output temp file</returns>
    ''' <remarks></remarks>
    Public Function PerformValidation(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData, ByVal ValidationTitle As String) As String
        ' Path.GetTempFileName creates an empty file and returns its path; the XML writer then
        ' writes over that file.
        Dim ResultFilename As String = Path.GetTempFileName
        ' The report has to be open before any validator runs, because every check logs through
        ' m_ResultXmlWriter.
        OpenOutputFile(ResultFilename, ValidationTitle)
        Try

            ' This call order is also the order of the sections in the report. Each validator
            ' closes its own section, so a check added here must follow the same CreateSection and
            ' CloseSection pattern or the XML nesting breaks.
            Validate_IED(IED, SCL_template, MCL)
            Validate_Ethernet_config(IED, SCL_template, MCL)
            Validate_SNTP(IED, SCL_template, MCL)
            Validate_GOOSE_Publishing(IED, SCL_template, MCL)
            Validate_External_binding(IED, SCL_template, MCL)
            Validate_Dataset_definitions(IED, SCL_template, MCL)
            Validate_RCB_config(IED, SCL_template, MCL)
            Validate_Control_Objects(IED, SCL_template, MCL)
            Validate_Measurements(IED, SCL_template, MCL)
        Catch
            ' On any exception the half-written report is closed and its temporary file deleted
            ' before the exception is rethrown, so the caller gets no file to clean up.
            m_ResultXmlWriter.Close()
            File.Delete(ResultFilename)
            Throw
        End Try

        ' Reached only when every validator finished; it writes the Summary and closes the
        ' document.
        FinaliseOutputFile()

        ' The caller owns the returned file and must delete it when done.
        Return ResultFilename
    End Function

    ''' <summary>
    ''' Invokes the validation process on the provided cMCLData to return error counts only
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PerformQuickValidation(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData, ByRef Num_errors As Integer, ByRef Num_warnings As Integer, ByRef Num_messages As Integer)
        ' The full report is written and deleted at once; only the counters that AddLog raised
        ' during the run are kept and copied into the ByRef arguments.
        File.Delete(Me.PerformValidation(IED, SCL_template, MCL, "Any old title"))
        Num_errors = m_Counter_Errors
        Num_warnings = m_Counter_Warnings
        Num_messages = m_Counter_Informations
    End Sub

    ''' <summary>
    ''' Number of ERROR entries this instance has logged so far.
    ''' </summary>
    Public ReadOnly Property GetErrorCount() As Integer
        Get
            Return m_Counter_Errors
        End Get
    End Property

    ''' <summary>
    ''' Exposes the byte reference that the percentage from Calculate_dataset_size_for_GOOSE is
    ''' measured against.
    ''' </summary>
    Public ReadOnly Property Max_dataset_size_for_GOOSE() As Integer
        Get
            Return DATA_SET_MAX_GOOSE_SIZE
        End Get
    End Property

    ''' <summary>
    ''' Determines recommended size in bytes of provided Dataset
    ''' </summary>
    ''' <returns>Size of dataset in %age of total message size (which is defined by the serviceParameter). A return of zero is an error</returns>
    ''' <remarks></remarks>
    Public Function Calculate_dataset_size_for_GOOSE(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData, ByVal Dataset_ref As String, Optional ByRef pSize_in_bytes As Integer = Nothing) As Integer
        ' Stays 0 unless a dataset with the given name is found and sized, so an empty reference,
        ' an empty template path or an unknown dataset all return 0.
        Dim nGOOSESize_in_bytes As Integer = 0
        Dim SCL_IEDName As String = String.Empty

        ' An empty reference returns at once, before the template is loaded.
        If String.IsNullOrEmpty(Dataset_ref) Then Return 0

        ' Without a template there is no SCL to size data elements from, so the result stays 0.
        If Not String.IsNullOrEmpty(SCL_template) Then
            'Fetch SCL signal source
            Dim mySCL As New cSCL(SCL_template)

            ' For a template with an .ICD extension (compared without regard to case), the IED
            ' name is taken from the file only when it describes exactly one IED. Otherwise, and
            ' for other file types, the name saved in the MCL is used for the SCL lookups.
            If Path.GetExtension(SCL_template).ToUpperInvariant = ".ICD" Then
                Dim seldIEDs As cIEDIdentification() = mySCL.GenerateIEDSummary()
                If seldIEDs.Length = 1 Then SCL_IEDName = seldIEDs(0).IEDName
            End If
            If String.IsNullOrEmpty(SCL_IEDName) Then SCL_IEDName = MCL.IEDDetails.SavedIEDName

            If mySCL IsNot Nothing Then
                ' Publishing services store dataset references with the IED name in front, while
                ' definitions hold the name without it. The prefix is therefore stripped before
                ' comparing: "IED1LD0/LLN0$DS1" becomes "LD0/LLN0$DS1" when the IED is named
                ' "IED1".
                If Dataset_ref.StartsWith(IED.IEDName) Then
                    Dataset_ref = Dataset_ref.Remove(0, IED.IEDName.Length)
                End If

                ' The comparison is exact and case-sensitive.
                For Each MCLDS As cDataset In MCL.Dataset.Definitions
                    If String.Equals(MCLDS.Full_MMS_Dataset_name, Dataset_ref) Then
                        Dim nDSSize_in_bytes As Integer = 0
                        For Each DatasetElement As String In MCLDS.FCDA_Elements
                            ' An FCDA element is written as LD/LN.FC.DO[.DA...], so splitting on
                            ' "." gives the LD/LN pair, the FC, the DO and any DA parts;
                            ' "LD0/GGIO1.ST.Ind1.stVal" gives "LD0/GGIO1", "ST", "Ind1" and
                            ' "stVal".
                            Dim sDOElements() As String = DatasetElement.Split("."c)

                            ' Elements with only LD/LN and FC, two parts, add nothing to the size.
                            If sDOElements.Length > 2 Then
                                'Split into LD|LN and DO.DA components
                                Dim LD_inst As String = sDOElements(0).Substring(0, sDOElements(0).IndexOf("/"))
                                Dim LN_name As String = sDOElements(0).Substring(sDOElements(0).IndexOf("/") + 1)

                                ' The LN is looked up under the resolved IED name and the caller's
                                ' access point. If one LN is missing, the whole result is 0, which
                                ' the GOOSE publishing check treats as within the limit.
                                Dim mySignal_path As cPath = mySCL.Get_LogicalNode_signal_path(SCL_IEDName, IED.APName, LD_inst, LN_name)

                                If mySignal_path Is Nothing Then
                                    Return 0
                                End If

                                'Now construct the signal path based on SCL values for LN
                                mySignal_path.DOName = String.Empty
                                ' DO and DA are reset so that only the parts of this FCDA element
                                ' end up in the path returned by the lookup.
                                mySignal_path.DAName = String.Empty
                                mySignal_path.FC = sDOElements(1)

                                If sDOElements.Length > 2 Then
                                    mySignal_path.DOName = sDOElements(2)

                                    If sDOElements.Length > 3 Then
                                        ' Each remaining part is added with a leading "." and the
                                        ' first dot is removed afterwards, so the parts "mag" and
                                        ' "f" become "mag.f".
                                        For nSRC_DA_count As Integer = 3 To sDOElements.Length - 1
                                            mySignal_path.DAName &= "." & sDOElements(nSRC_DA_count)
                                        Next
                                        mySignal_path.DAName = mySignal_path.DAName.Remove(0, 1)
                                    End If

                                End If

                                ' The per-element sizes come from the SCL data types along the
                                ' built path and are summed over all elements of the dataset.
                                nDSSize_in_bytes += mySCL.Calculate_approximate_data_element_size(SCL_IEDName, mySignal_path)

                            End If

                        Next

                        ' 0.1 × bytes is the size as a percentage of 1000 bytes, the value of
                        ' DATA_SET_MAX_GOOSE_SIZE. The GOOSE check compares the result against
                        ' 100. Example: 850 bytes gives 85. The value is rounded up, so 1001
                        ' bytes gives 101 and is flagged.
                        nGOOSESize_in_bytes = (nDSSize_in_bytes + 9) \ 10
                        ' The optional ByRef argument receives the raw byte total, not rounded;
                        ' callers that leave it out get only the percentage.
                        pSize_in_bytes = nDSSize_in_bytes

                        ' Only the first definition with a matching name is sized.
                        Exit For
                    End If

                Next

            End If

        End If

        Return nGOOSESize_in_bytes
    End Function

#End Region

#Region "Private Methods"

    Private Sub Validate_IED(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData)
        RaiseEvent StatusMessage(SECTION_IED_DETAILS)
        ' Every entry from this method falls under the IED details section title.
        CreateSection(SECTION_IED_DETAILS)

        'SCLID
        If String.IsNullOrEmpty(MCL.IEDDetails.SCLID) Then
            AddLog(mType.WARNING, VALIDATION_IED_NO_SCLID)
        Else
            ' The 28-character limit on the SCL ID applies only to editions other than Edition 1;
            ' a longer ID in Edition 1 passes.
            If MCL.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 And MCL.IEDDetails.SCLID.Length > 28UI Then
                Dim msg As String = VALIDATION_SCL_FILE_ID_TOO_LONG.Replace("#", 28UI.ToString)
                AddLog(mType.ERROR, msg)
            End If

            ' Spaces are allowed here, so an ID such as "ID 01" passes, while one with an accented
            ' letter fails the ASCII test.
            If Not IsASCIIString(MCL.IEDDetails.SCLID, True) Then
                AddLog(mType.ERROR, VALIDATION_ACSI_NAME_INVALID.Replace("%s", VALUE_SCLID))
            End If

        End If

        'SCL Version and Revision
        If String.IsNullOrEmpty(MCL.IEDDetails.SCLVersion) Then
            AddLog(mType.WARNING, VALIDATION_IED_NO_SCLVERSION)
        Else
            If Not IsASCIIString(MCL.IEDDetails.SCLVersion, True) Then
                AddLog(mType.ERROR, VALIDATION_ACSI_NAME_INVALID.Replace("%s", VALUE_SCLVERSION))
            End If
        End If
        ' The Edition 2 revision is optional; it is checked only when a value is present.
        If Not String.IsNullOrEmpty(MCL.IEDDetails.SCLRevision_ed2) Then
            If Not IsASCIIString(MCL.IEDDetails.SCLRevision_ed2, True) Then
                AddLog(mType.ERROR, VALIDATION_ACSI_NAME_INVALID.Replace("%s", VALUE_SCLREVISION))
            End If
        End If

        'IED Name
        If String.IsNullOrEmpty(MCL.IEDDetails.IEDName) Then
            AddLog(mType.ERROR, VALIDATION_IED_NO_NAME)
        End If

        ' In Edition 1 a long name is a warning against the fixed recommendation of 8 characters.
        ' Later editions make it an error against a limit worked out from the template's LD
        ' instances, for example 57 when no instance is longer than 7 characters.
        If MCL.IEC_Ed = MCLLib.IEC_Edition.Edition_1 Then
            If MCL.IEDDetails.IEDName.Length > RECOMMENDED_IEDNAME_SIZE Then
                AddLog(mType.WARNING, VALIDATION_IED_NAME_TOO_LONG.Replace("#", RECOMMENDED_IEDNAME_SIZE.ToString))
            End If
        Else
            Dim IEDNameMaxLenght As Integer = GetIEDNameMaxLength(SCL_template, MCL.IEDDetails.SavedIEDName, MCL.CommunicationsConfig.APName)
            If MCL.IEDDetails.IEDName.Length > IEDNameMaxLenght Then
                AddLog(mType.ERROR, VALIDATION_IED_NAME_TOO_LONG.Replace("#", IEDNameMaxLenght.ToString))
            End If
        End If

        If Not cRegExpressions.IsAlphaNumeric(MCL.IEDDetails.IEDName, True) Then AddLog(mType.ERROR, VALIDATION_IED_NAME_CONTAINS_INVALID_CHAR)
        ' The first character is read only after the empty test, so an empty name cannot fail
        ' here; it has already been reported as missing.
        If Not String.IsNullOrEmpty(MCL.IEDDetails.IEDName) AndAlso Not cRegExpressions.IsAlpha(MCL.IEDDetails.IEDName.Chars(0)) Then AddLog(mType.ERROR, VALIDATION_IED_NAME_STARTS_WITH_INVALID_CHAR)

        ' Upper-casing makes "Template" and "template" fail as well.
        If String.Equals(MCL.IEDDetails.IEDName.ToUpper, "TEMPLATE") Then AddLog(mType.ERROR, VALIDATION_IED_IS_TEMPLATE)

        CloseSection()
    End Sub

    Private Sub Validate_Ethernet_config(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData)
        RaiseEvent StatusMessage(SECTION_COMMS)
        CreateSection(SECTION_COMMS)

        ' Set whenever ValidateEthernetAddresses finds a non-zero IP on a port or VLAN; it stays
        ' False only if every address checked is empty or 0.0.0.0.
        Dim At_least_one_port_configured As Boolean = False

        ' A missing subnetwork name is only information, but a name that is present must pass the
        ' ASCII test.
        If String.IsNullOrEmpty(MCL.CommunicationsConfig.Subnetwork_name) Then
            AddLog(mType.INFO, VALUE_FIRST_ETHERNET_PORT & " - " & VALIDATION_COMMS_NO_SUBNET_NAME)
        Else
            If Not IsASCIIString(MCL.CommunicationsConfig.Subnetwork_name, True) Then
                AddLog(mType.ERROR, VALUE_FIRST_ETHERNET_PORT & " - " & VALIDATION_ACSI_NAME_INVALID.Replace("%s", VALUE_SUBNETWORK))
            End If
        End If

        ' When IsRejuvenated is set, the MCL carries a second port with its own subnetwork name,
        ' address and VLAN list; otherwise only the first port is checked.
        If MCL.IsRejuvenated Then
            If String.IsNullOrEmpty(MCL.CommunicationsConfig.SubNet2Name) Then
                AddLog(mType.INFO, VALUE_SEC_ETHERNET_PORT & " - " & VALIDATION_COMMS_NO_SUBNET_NAME)
            Else
                If Not IsASCIIString(MCL.CommunicationsConfig.SubNet2Name, True) Then
                    AddLog(mType.ERROR, VALUE_SEC_ETHERNET_PORT & " - " & VALIDATION_ACSI_NAME_INVALID.Replace("%s", VALUE_SUBNETWORK))
                Else
                    If Not String.IsNullOrEmpty(MCL.CommunicationsConfig.Subnetwork_name) Then
                        ' Names are compared without regard to case, so "LAN" on one port and
                        ' "lan" on the other count as duplicates.
                        If MCL.CommunicationsConfig.Subnetwork_name.ToUpper.Equals(MCL.CommunicationsConfig.SubNet2Name.ToUpper) Then
                            AddLog(mType.ERROR, VALIDATION_SUBNET_NAME_DUPLICATE)
                        End If
                    End If

                End If
            End If

            ' VLAN addresses take the place of a port's plain address only when the IED supports
            ' VLANs and VLANs are configured; each port then uses its VLAN list if that list is
            ' non-empty, and its plain address if not.
            If MCL.IEDDetails.VLANSupport AndAlso MCL.CommunicationsConfig.VLANsConfigured Then
                If DoesVLANsExists(MCL.CommunicationsConfig.VLANsConfigs) Then
                    If DoesVLANsExists(MCL.CommunicationsConfig.VLANsEth2Configs) Then
                        'Both ports have VLANs
                        For Each VLANI In MCL.CommunicationsConfig.VLANsConfigs
                            ' Each VLAN is checked through its cAddress fields and labelled
                            ' "interface (VLAN name) parameters", so its findings can be told
                            ' apart in the report.
                            If ValidateEthernetAddresses(VLANI, , String.Format("{0} ({1}) {2}", VALUE_INTERFACE_1, VLANI.VLANName, My.Resources.Parameters)) Then
                                At_least_one_port_configured = True
                            End If
                        Next

                        For Each VLANI In MCL.CommunicationsConfig.VLANsEth2Configs
                            If ValidateEthernetAddresses(VLANI, , String.Format("{0} ({1}) {2}", VALUE_INTERFACE_2, VLANI.VLANName, My.Resources.Parameters)) Then
                                At_least_one_port_configured = True
                            End If
                        Next
                    Else
                        'Only port 1 has VLANs
                        For Each VLANI In MCL.CommunicationsConfig.VLANsConfigs
                            If ValidateEthernetAddresses(VLANI, , String.Format("{0} ({1}) {2}", VALUE_INTERFACE_1, VLANI.VLANName, My.Resources.Parameters)) Then
                                At_least_one_port_configured = True
                            End If
                        Next

                        If ValidateEthernetAddresses(MCL.CommunicationsConfig.AddrEth2, , VALUE_SEC_ETHERNET_PORT) Then At_least_one_port_configured = True
                    End If
                ElseIf DoesVLANsExists(MCL.CommunicationsConfig.VLANsEth2Configs) Then
                    'Only port 2 has VLANs
                    If ValidateEthernetAddresses(MCL.CommunicationsConfig.Addresses, , VALUE_FIRST_ETHERNET_PORT) Then At_least_one_port_configured = True

                    For Each VLANI In MCL.CommunicationsConfig.VLANsEth2Configs
                        If ValidateEthernetAddresses(VLANI, , String.Format("{0} ({1}) {2}", VALUE_INTERFACE_2, VLANI.VLANName, My.Resources.Parameters)) Then
                            At_least_one_port_configured = True
                        End If
                    Next
                Else
                    'Neither port has VLANs
                    If ValidateEthernetAddresses(MCL.CommunicationsConfig.Addresses, , VALUE_FIRST_ETHERNET_PORT) Then At_least_one_port_configured = True
                    If ValidateEthernetAddresses(MCL.CommunicationsConfig.AddrEth2, , VALUE_SEC_ETHERNET_PORT) Then At_least_one_port_configured = True
                End If
            Else
                If ValidateEthernetAddresses(MCL.CommunicationsConfig.Addresses, , VALUE_FIRST_ETHERNET_PORT) Then At_least_one_port_configured = True
                If ValidateEthernetAddresses(MCL.CommunicationsConfig.AddrEth2, , VALUE_SEC_ETHERNET_PORT) Then At_least_one_port_configured = True
            End If
        Else
            If MCL.IEDDetails.VLANSupport AndAlso MCL.CommunicationsConfig.VLANsConfigured Then
                If DoesVLANsExists(MCL.CommunicationsConfig.VLANsConfigs) Then
                    'In Edition 1 only port 1 is possible
                    For Each VLANI In MCL.CommunicationsConfig.VLANsConfigs
                        If ValidateEthernetAddresses(VLANI, , String.Format("{0} ({1}) {2}", VALUE_INTERFACE_1, VLANI.VLANName, My.Resources.Parameters)) Then
                            At_least_one_port_configured = True
                        End If
                    Next
                Else
                    If ValidateEthernetAddresses(MCL.CommunicationsConfig.Addresses, , VALUE_FIRST_ETHERNET_PORT) Then At_least_one_port_configured = True
                End If
            Else
                'In Edition 1 only port 1 and no VLANs is possible
                If ValidateEthernetAddresses(MCL.CommunicationsConfig.Addresses, , VALUE_FIRST_ETHERNET_PORT) Then At_least_one_port_configured = True
            End If
        End If

        ' VLAN ID clashes land in the communications section, because it is still open at this
        ' point.
        ValidateVLANIds(MCL)

        ' Logged once for the whole section, and only when no port or VLAN has a non-zero IP
        ' address.
        If Not At_least_one_port_configured Then AddLog(mType.ERROR, VALIDATION_ETHERNET_NO_IP_ADDRESS)

        CloseSection()
    End Sub

    ''' <summary>
    ''' Reports VLANs that share a VLAN ID within one port and, when both ports have VLANs, across
    ''' the two ports; the branches follow the same port and VLAN cases as Validate_Ethernet_config.
    ''' For each VLAN with clashes, one error lists that VLAN before the colon and every VLAN with
    ''' the same ID after it, for example "Interface 1 (A) parameters - ...: Interface 1 (B),
    ''' Interface 2 (C)". Since every VLAN is visited, a clash between A and B is reported once from
    ''' A and once from B.
    ''' </summary>
    Private Sub ValidateVLANIds(ByVal MCL As cMCLData)
        Dim somethingWrongWithVLANId As Boolean = False
        Dim forward As String = String.Empty
        Dim backward As String = String.Empty
        ' The shared message text placed between the VLAN being checked and the list of VLANs that
        ' share its ID.
        Dim VLANIdMessage As String = My.Resources.VLANIdsAreTheSame

        If MCL.IsRejuvenated Then
            If MCL.IEDDetails.VLANSupport AndAlso MCL.CommunicationsConfig.VLANsConfigured Then
                'Both ports have VLANs
                If DoesVLANsExists(MCL.CommunicationsConfig.VLANsConfigs) Then
                    If DoesVLANsExists(MCL.CommunicationsConfig.VLANsEth2Configs) Then

                        Dim index As Integer = 0
                        For Each VLANFrom1 As cVLANConfig In MCL.CommunicationsConfig.VLANsConfigs

                            ' Passing the current position stops the VLAN from matching itself in
                            ' its own list.
                            Dim duplicates As cVLANConfig() = FindElementInVLANs(VLANFrom1, index, MCL.CommunicationsConfig.VLANsConfigs, New IsVLANEqualDelegate(AddressOf IsVLANHasTheSameId))
                            If duplicates Is Nothing = False Then
                                somethingWrongWithVLANId = True
                                ' forward is still empty at this point, so backward gets only this
                                ' VLAN's label; the labels of the duplicates then build up in
                                ' forward.
                                backward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_1, VLANFrom1.VLANName))
                                For Each vl As cVLANConfig In duplicates
                                    forward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_1, vl.VLANName))
                                Next

                            End If

                            ' The other port's list is searched with -1 so that no position is
                            ' skipped; every VLAN there with the same ID counts.
                            duplicates = FindElementInVLANs(VLANFrom1, -1, MCL.CommunicationsConfig.VLANsEth2Configs, New IsVLANEqualDelegate(AddressOf IsVLANHasTheSameId))
                            If duplicates Is Nothing = False Then
                                ' The flag stops backward from being set a second time when
                                ' duplicates turned up both on the same port and on the other
                                ' port.
                                If somethingWrongWithVLANId = False Then
                                    somethingWrongWithVLANId = True
                                    backward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_1, VLANFrom1.VLANName))
                                End If

                                For Each vl As cVLANConfig In duplicates
                                    forward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_2, vl.VLANName))
                                Next
                            End If

                            ' One error is written per VLAN, after which the flag and both strings
                            ' are cleared for the next VLAN.
                            If somethingWrongWithVLANId Then
                                AddLog(mType.ERROR, String.Format("{0} parameters - {1}: {2}", backward, VLANIdMessage, forward))
                                somethingWrongWithVLANId = False
                                backward = String.Empty
                                forward = String.Empty
                            End If

                            ' index follows the position in the list being walked, matching the
                            ' position that FindElementInVLANs counts.
                            index = index + 1
                        Next

                        If somethingWrongWithVLANId = False Then
                            'checking the second eth port
                            index = 0
                            ' The second port is checked against the first port and then against
                            ' itself, so both directions of a cross-port clash are reported.
                            For Each VLANFrom2 As cVLANConfig In MCL.CommunicationsConfig.VLANsEth2Configs
                                Dim duplicates As cVLANConfig() = FindElementInVLANs(VLANFrom2, -1, MCL.CommunicationsConfig.VLANsConfigs, New IsVLANEqualDelegate(AddressOf IsVLANHasTheSameId))
                                If duplicates Is Nothing = False Then
                                    If somethingWrongWithVLANId = False Then
                                        somethingWrongWithVLANId = True
                                        backward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_2, VLANFrom2.VLANName))
                                    End If

                                    For Each vl As cVLANConfig In duplicates
                                        forward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_1, vl.VLANName))
                                    Next
                                End If

                                duplicates = FindElementInVLANs(VLANFrom2, index, MCL.CommunicationsConfig.VLANsEth2Configs, New IsVLANEqualDelegate(AddressOf IsVLANHasTheSameId))
                                If duplicates Is Nothing = False Then
                                    If somethingWrongWithVLANId = False Then
                                        somethingWrongWithVLANId = True
                                        backward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_2, VLANFrom2.VLANName))
                                    End If

                                    For Each vl As cVLANConfig In duplicates
                                        forward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_2, vl.VLANName))
                                    Next
                                End If

                                If somethingWrongWithVLANId Then
                                    AddLog(mType.ERROR, String.Format("{0} parameters - {1}: {2}", backward, VLANIdMessage, forward))
                                    somethingWrongWithVLANId = False
                                    backward = String.Empty
                                    forward = String.Empty
                                End If

                                index = index + 1
                            Next
                        End If

                    Else
                        'Only port 1 has VLANs

                        Dim index As Integer = 0
                        For Each VLANFrom1 As cVLANConfig In MCL.CommunicationsConfig.VLANsConfigs
                            Dim duplicates As cVLANConfig() = FindElementInVLANs(VLANFrom1, index, MCL.CommunicationsConfig.VLANsConfigs, New IsVLANEqualDelegate(AddressOf IsVLANHasTheSameId))
                            If duplicates Is Nothing = False Then
                                somethingWrongWithVLANId = True
                                backward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_1, VLANFrom1.VLANName))
                                For Each vl As cVLANConfig In duplicates
                                    forward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_1, vl.VLANName))
                                Next
                            End If

                            If somethingWrongWithVLANId Then
                                AddLog(mType.ERROR, String.Format("{0} paramaters - {1}: {2}", backward, VLANIdMessage, forward))
                                somethingWrongWithVLANId = False
                                backward = String.Empty
                                forward = String.Empty
                            End If

                            index = index + 1
                        Next
                    End If

                Else
                    If DoesVLANsExists(MCL.CommunicationsConfig.VLANsEth2Configs) Then
                        'Only port 2 has VLANs
                        Dim index As Integer = 0
                        For Each VLANFrom2 As cVLANConfig In MCL.CommunicationsConfig.VLANsEth2Configs
                            Dim duplicates As cVLANConfig() = FindElementInVLANs(VLANFrom2, index, MCL.CommunicationsConfig.VLANsEth2Configs, New IsVLANEqualDelegate(AddressOf IsVLANHasTheSameId))
                            If duplicates Is Nothing = False Then
                                somethingWrongWithVLANId = True
                                backward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_2, VLANFrom2.VLANName))
                                For Each vl As cVLANConfig In duplicates
                                    forward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_2, vl.VLANName))
                                Next
                            End If

                            If somethingWrongWithVLANId Then
                                AddLog(mType.ERROR, String.Format("{0} parameters - {1}: {2}", backward, VLANIdMessage, forward))
                                somethingWrongWithVLANId = False
                                backward = String.Empty
                                forward = String.Empty
                            End If

                            index = index + 1
                        Next
                    Else
                        'Neither port has VLANs
                    End If
                End If
            Else
                'Neither port has VLANs
            End If
        Else
            ' With a single port, only the first port's VLAN list can contain clashes.
            If MCL.IEDDetails.VLANSupport AndAlso MCL.CommunicationsConfig.VLANsConfigured Then
                If DoesVLANsExists(MCL.CommunicationsConfig.VLANsConfigs) Then
                    Dim index As Integer = 0

                    For Each VLANFrom1 As cVLANConfig In MCL.CommunicationsConfig.VLANsConfigs
                        Dim duplicates As cVLANConfig() = FindElementInVLANs(VLANFrom1, index, MCL.CommunicationsConfig.VLANsConfigs, New IsVLANEqualDelegate(AddressOf IsVLANHasTheSameId))
                        If duplicates Is Nothing = False Then
                            somethingWrongWithVLANId = True
                            backward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_1, VLANFrom1.VLANName))
                            For Each vl As cVLANConfig In duplicates
                                forward = AddToCommaSeparatedList(forward, String.Format("{0} ({1})", VALUE_INTERFACE_1, vl.VLANName))
                            Next
                        End If

                        If somethingWrongWithVLANId Then
                            AddLog(mType.ERROR, String.Format("{0} parameters - {1}: {2}", backward, VLANIdMessage, forward))
                            somethingWrongWithVLANId = False
                            backward = String.Empty
                            forward = String.Empty
                        End If
                        index = index + 1
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the element alone when the list is null or empty, and "list, element" otherwise; "A"
    ''' followed by "B" gives "A, B".
    ''' </summary>
    Private Function AddToCommaSeparatedList(ByVal listString As String, ByVal elementString As String) As String
        If String.IsNullOrEmpty(listString) Then
            listString = elementString
        Else
            listString = String.Format("{0}, {1}", listString, elementString)
        End If

        Return listString
    End Function

    ''' <summary>
    ''' Lets FindElementInVLANs compare with any equality rule; the only rule shown is
    ''' IsVLANHasTheSameId.
    ''' </summary>
    Private Delegate Function IsVLANEqualDelegate(ByVal first As cVLANConfig, ByVal second As cVLANConfig) As Boolean

    ''' <summary>
    ''' Only VLANId is compared; names and addresses are ignored.
    ''' </summary>
    Private Function IsVLANHasTheSameId(ByVal first As cVLANConfig, ByVal second As cVLANConfig) As Boolean
        Return first.VLANId = second.VLANId
    End Function

    ''' <summary>
    ''' Collects every element of collectionToSearch for which the comparator returns True, skipping
    ''' the position elementIndex; -1 skips nothing. The callers shown confirm with DoesVLANsExists
    ''' that the list is non-empty before searching it.
    ''' </summary>
    Private Function FindElementInVLANs(ByVal element As cVLANConfig, ByVal elementIndex As Integer, ByVal collectionToSearch As cVLANConfig(), ByVal comparator As IsVLANEqualDelegate) As cVLANConfig()
        Dim duplicates As List(Of cVLANConfig) = Nothing
        Dim searchIndex As Integer = 0

        For Each searchElement As cVLANConfig In collectionToSearch
            If searchIndex <> elementIndex AndAlso comparator.Invoke(element, searchElement) Then
                If duplicates Is Nothing Then duplicates = New List(Of cVLANConfig)
                duplicates.Add(searchElement)
            End If

            searchIndex = searchIndex + 1
        Next

        ' No match gives Nothing rather than an empty array, which is why the callers test the
        ' result with "Is Nothing".
        If duplicates Is Nothing Then
            Return Nothing
        Else
            Return duplicates.ToArray
        End If
    End Function

    ''' <summary>
    ''' Nothing and an empty array are treated the same way, so callers need no separate null test.
    ''' </summary>
    Private Function DoesVLANsExists(ByVal collection As cVLANConfig()) As Boolean
        If collection IsNot Nothing AndAlso collection.Length > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function AreIPsInSameSubNet(ByVal ip1 As String, ByVal sub1 As String, ByVal ip2 As String, ByVal sub2 As String) As Boolean
        Dim result As Boolean = False

        Dim ip1Bin As UInteger = DecodeIPAddressAsUInt32(ip1)
        Dim ip2Bin As UInteger = DecodeIPAddressAsUInt32(ip2)

        If ip1Bin <> 0 AndAlso ip2Bin <> 0 AndAlso (ip1Bin And DecodeIPAddressAsUInt32(sub1)) = (ip2Bin And DecodeIPAddressAsUInt32(sub2)) Then
            result = True
        End If

        Return result

    End Function

    ''' <summary>
    ''' The return value only tells whether an IP address is present, that is non-zero; problems
    ''' with the mask, the gateway or special addresses are logged, but the result is still True. A
    ''' Section argument gives the checks their own report section, while SubSection, the only one
    ''' the callers shown pass, prefixes each message.
    ''' </summary>
    Private Function ValidateEthernetAddresses(ByRef Addr As cAddress, Optional ByVal Section As String = "", Optional ByVal SubSection As String = "") As Boolean
        Dim fRetVal As Boolean = True

        If Not String.IsNullOrEmpty(Section) Then
            RaiseEvent StatusMessage(Section)
            CreateSection(Section)
        End If

        'Split the IP address into its component parts
        Dim Binary_IP_address As UInt32 = DecodeIPAddressAsUInt32(Addr.IPAddress)
        ' Empty strings decode to 0, so a missing address, mask or gateway is handled by the zero
        ' tests that follow.
        Dim Binary_Subnet_address As UInt32 = DecodeIPAddressAsUInt32(Addr.SubNetMask)
        Dim Binary_Gateway_address As UInt32 = DecodeIPAddressAsUInt32(Addr.Gateway)

        Dim strSubsectionPrefix As String = ""
        If Not String.IsNullOrEmpty(SubSection) Then strSubsectionPrefix = SubSection & " - "

        'If No IP Address
        If Binary_IP_address = 0 Then
            ' A missing IP skips every other check, including those on the mask and the gateway.
            fRetVal = False
        Else
            'Check on possible special IP addresses
            If Binary_IP_address = 2130706433 Then
                'IPAddress is localhost
                AddLog(mType.ERROR, strSubsectionPrefix & VALIDATION_ETHERNET_IP_ADDRESS_SET_TO_LOCAL_HOST)
            ElseIf Binary_IP_address = 4294967295 Then
                'IPAddress is broadcast
                AddLog(mType.ERROR, strSubsectionPrefix & VALIDATION_ETHERNET_IP_ADDRESS_SET_TO_BROADCAST)
            ElseIf (Binary_IP_address And (Not Binary_Subnet_address)) = (Not Binary_Subnet_address) Then
                'IP address is subnet broadcast
                AddLog(mType.ERROR, strSubsectionPrefix & VALIDATION_ETHERNET_IP_ADDRESS_SET_TO_SUBNET_BROADCAST)
            End If

            'Check Subnet Mask
            If Binary_Subnet_address = 0 Then
                ' A zero mask is reported and the contiguity test is skipped.
                AddLog(mType.ERROR, strSubsectionPrefix & VALIDATION_ETHERNET_NO_SUBNET_MASK)
            Else
                'Check for invalid subnet mask (convert to string of 1s and 0s and then check that there is only once change from zero to one)
                Dim sSubNetString As String = String.Empty
                Dim nCounter As UInt32 = Binary_Subnet_address

                Dim isOne As Boolean = False
                Do
                    If nCounter Mod 2 = 1 Then
                        isOne = True
                    ElseIf isOne Then
                        AddLog(mType.ERROR, strSubsectionPrefix & VALIDATION_ETHERNET_BAD_SUBNET)
                        Exit Do
                    End If
                    nCounter = nCounter \ 2
                Loop While nCounter <> 0
            End If

            ' A missing gateway is only information; the gateway checks below need a non-zero
            ' value.
            If Binary_Gateway_address = 0 Then
                AddLog(mType.INFO, strSubsectionPrefix & VALIDATION_ETHERNET_NO_GATEWAY_ADDRESS)
            Else
                'Check on possible special IP addresses
                If Binary_Gateway_address = 2130706433 Then
                    'Gateway address is localhost
                    AddLog(mType.ERROR, strSubsectionPrefix & VALIDATION_ETHERNET_GATEWAY_ADDRESS_SET_TO_LOCAL_HOST)
                ElseIf Binary_Gateway_address = 4294967295 Then
                    'Gateway address is broadcast
                    AddLog(mType.ERROR, strSubsectionPrefix & VALIDATION_ETHERNET_GATEWAY_ADDRESS_SET_TO_BROADCAST)
                ElseIf (Binary_Gateway_address And (Not Binary_Subnet_address)) = (Not Binary_Subnet_address) Then
                    AddLog(mType.ERROR, strSubsectionPrefix & VALIDATION_ETHERNET_GATEWAY_ADDRESS_SET_TO_SUBNET_BROADCAST)
                ElseIf Binary_Gateway_address = Binary_IP_address Then
                    AddLog(mType.ERROR, strSubsectionPrefix & VALIDATION_ETHERNET_GATEWAY_IS_IP)
                End If
            End If

            'Check gateway address, if there is one
            If Binary_Gateway_address <> 0 AndAlso (Binary_IP_address And Binary_Subnet_address) <> (Binary_Gateway_address And Binary_Subnet_address) Then
                AddLog(mType.ERROR, strSubsectionPrefix & VALIDATION_BAD_GATEWAY_ADDRESS)
            End If

        End If

        ' A section is ended only if this call opened one.
        If Not String.IsNullOrEmpty(Section) Then
            CloseSection()
        End If

        Return fRetVal
    End Function

    Private Sub Validate_SNTP(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData)
        ' True here means that no server is in use; it turns False at the first server that
        ' cMCLFilter.SNTPServerUsed accepts.
        Dim At_least_one_server_configured As Boolean = True
        Dim Binary_IP_address As UInt32
        Dim Binary_Subnet_address As UInt32
        Dim Binary_Gateway_address As UInt32

        RaiseEvent StatusMessage(SECTION_SNTP)
        CreateSection(SECTION_SNTP)

        'Initialisation
        Binary_IP_address = DecodeIPAddressAsUInt32(MCL.CommunicationsConfig.Addresses.IPAddress)
        ' The first port's address, mask and gateway are decoded once and compared with each
        ' server.
        Binary_Subnet_address = DecodeIPAddressAsUInt32(MCL.CommunicationsConfig.Addresses.SubNetMask)
        Binary_Gateway_address = DecodeIPAddressAsUInt32(MCL.CommunicationsConfig.Addresses.Gateway)

        Dim isRejuvenated As Boolean = MCL.IsRejuvenated
        Dim Binary_IP_address2 As UInt32 = 0
        Dim Binary_Subnet_address2 As UInt32 = 0
        Dim Binary_Gateway_address2 As UInt32 = 0
        ' The second-port values stay 0 on a single-port IED, and every comparison that uses them
        ' is also guarded by isRejuvenated.
        If isRejuvenated Then
            Binary_IP_address2 = DecodeIPAddressAsUInt32(MCL.CommunicationsConfig.AddrEth2.IPAddress)
            Binary_Subnet_address2 = DecodeIPAddressAsUInt32(MCL.CommunicationsConfig.AddrEth2.SubNetMask)
            Binary_Gateway_address2 = DecodeIPAddressAsUInt32(MCL.CommunicationsConfig.AddrEth2.Gateway)
        End If

        'Check there is at least one server configured
        Dim MCLFilter As New cMCLFilter
        ' Servers are numbered from 1 in list order; unused servers take a number too, so each
        ' message matches the server's position in the list.
        Dim Counter As Integer = 1
        For Each Server As MCLLib.cSNTPServer In MCL.SNTPConfig.SNTPServers
            If MCLFilter.SNTPServerUsed(Server) Then
                At_least_one_server_configured = False
                Exit For
            End If
        Next
        If At_least_one_server_configured Then
            AddLog(mType.INFO, VALIDATION_NO_SNTP_SERVERS)
        Else
            'Check there is at least one server on the local network
            For Each Server As MCLLib.cSNTPServer In MCL.SNTPConfig.SNTPServers
                If MCLFilter.SNTPServerUsed(Server) Then
                    ' Checks run in this order: the server on one of the IED's own addresses, then
                    ' on localhost, then reachability; only the first one that applies is
                    ' reported.
                    Dim SNTP_Binary_IP_address As UInt32 = DecodeIPAddressAsUInt32(Server.IPAddress)

                    'Check if Server IP Address is same as local IED IP Address
                    If SNTP_Binary_IP_address = Binary_IP_address Or (isRejuvenated AndAlso SNTP_Binary_IP_address = Binary_IP_address2) Then
                        AddLog(mType.ERROR, VALIDATION_SNTP_SERVER_USES_LOCAL_IP.Replace("#", Counter.ToString))

                        'Check if Server uses Local Host IP Address
                    ElseIf SNTP_Binary_IP_address = 2130706433 Then 'Localhost address
                        AddLog(mType.ERROR, VALIDATION_SNTP_SERVER_USES_LOCAL_HOST.Replace("#", Counter.ToString))
                    Else
                        'Check if IED VLAN(S) IP range is local to network (1st IED interface)
                        Dim NotOnLocalNetworkPort1, NotOnLocalNetworkPort2 As Boolean
                        NotOnLocalNetworkPort1 = True
                        NotOnLocalNetworkPort2 = True

                        ' A server is reported as unreachable only if both ports fail. With VLANs,
                        ' a port that has a VLAN list is tested against its gateway-less VLAN
                        ' subnets, and a port without one falls back to its plain address.
                        If MCL.IEDDetails.VLANSupport AndAlso MCL.CommunicationsConfig.VLANsConfigured Then
                            If MCL.CommunicationsConfig.VLANsConfigs IsNot Nothing AndAlso MCL.CommunicationsConfig.VLANsConfigs.Length > 0 Then
                                NotOnLocalNetworkPort1 = Check_If_SNTP_In_VLAN_Range(SNTP_Binary_IP_address, MCL.CommunicationsConfig.VLANsConfigs)
                            Else
                                ' A port with a gateway is taken to reach any server, so only a
                                ' port without a gateway is tested against its subnet.
                                If Binary_Gateway_address = 0 Then
                                    NotOnLocalNetworkPort1 = ((SNTP_Binary_IP_address And Binary_Subnet_address) <> (Binary_IP_address And Binary_Subnet_address))
                                Else
                                    NotOnLocalNetworkPort1 = False
                                End If
                            End If

                            If MCL.CommunicationsConfig.VLANsEth2Configs IsNot Nothing AndAlso MCL.CommunicationsConfig.VLANsEth2Configs.Length > 0 Then
                                NotOnLocalNetworkPort2 = Check_If_SNTP_In_VLAN_Range(SNTP_Binary_IP_address, MCL.CommunicationsConfig.VLANsEth2Configs)
                            Else
                                ' A single-port IED cannot reach the server through a second port.
                                If Not isRejuvenated Then
                                    NotOnLocalNetworkPort2 = True
                                ElseIf Binary_Gateway_address2 = 0 AndAlso NotOnLocalNetworkPort1 Then
                                    NotOnLocalNetworkPort2 = ((SNTP_Binary_IP_address And Binary_Subnet_address2) <> (Binary_IP_address2 And Binary_Subnet_address2))
                                Else
                                    NotOnLocalNetworkPort2 = False
                                End If

                            End If
                        Else
                            If Binary_Gateway_address = 0 AndAlso (Not isRejuvenated OrElse Binary_Gateway_address2 = 0) Then
                                'Port1 is only checked if no gateway is assigned to it
                                NotOnLocalNetworkPort1 = ((SNTP_Binary_IP_address And Binary_Subnet_address) <> (Binary_IP_address And Binary_Subnet_address))

                                'Port2 is checked if its address is defined and there is no gateway defined for it
                                NotOnLocalNetworkPort2 = True
                                ' Port 2 clears the failure when the server lies in its subnet.
                                If isRejuvenated AndAlso NotOnLocalNetworkPort1 AndAlso ((SNTP_Binary_IP_address And Binary_Subnet_address2) = (Binary_IP_address2 And Binary_Subnet_address2)) Then
                                    NotOnLocalNetworkPort2 = False
                                End If
                            Else
                                NotOnLocalNetworkPort1 = False
                            End If
                        End If

                        ' The error needs both flags set; a match on either port is enough to
                        ' pass.
                        If NotOnLocalNetworkPort1 Then
                            'Means that there is no IP address in network for SNTP server
                            If NotOnLocalNetworkPort2 Then
                                AddLog(mType.ERROR, VALIDATION_SNTP_SERVER_NO_ON_LOCAL_NETWORK.Replace("#", Counter.ToString))
                            End If
                        End If
                    End If
                Else
                    ' Unused servers are noted as not configured, and the numbering carries on
                    ' past them.
                    AddLog(mType.INFO, VALIDATION_WILL_NOT_BE_CONFIGURED.Replace("#", "SNTP Server " & Counter.ToString))
                End If

                Counter = Counter + 1
            Next
        End If

        CloseSection()
    End Sub

    ''' <summary>
    ''' Returns True when no VLAN in the list both lacks a gateway and holds the server inside its
    ''' subnet, so True means the server was not found locally. VLANs with a gateway never count,
    ''' and an empty list gives True.
    ''' </summary>
    Private Function Check_If_SNTP_In_VLAN_Range(ByVal SNTP_IP As UInt32, ByVal VLANCollection As cVLANConfig()) As Boolean
        Dim fRetVal As Boolean = True

        For Each VLANI As cVLANConfig In VLANCollection
            ' Each VLAN is read through its cAddress fields; the server and the VLAN IP are masked
            ' with the VLAN's own mask.
            If DecodeIPAddressAsUInt32(DirectCast(VLANI, cAddress).Gateway) = 0 AndAlso ((SNTP_IP And DecodeIPAddressAsUInt32(DirectCast(VLANI, cAddress).SubNetMask)) = (DecodeIPAddressAsUInt32(DirectCast(VLANI, cAddress).IPAddress) And DecodeIPAddressAsUInt32(DirectCast(VLANI, cAddress).SubNetMask))) Then
                fRetVal = False
                Exit For
            End If
        Next

        Return fRetVal
    End Function

    Private Sub Validate_GOOSE_Publishing(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData)
        RaiseEvent StatusMessage(SECTION_GOOSE_PUBLISHING)
        CreateSection(SECTION_GOOSE_PUBLISHING)

        Dim MCLFilter As New cMCLFilter

        ' Highest allowed GoID length: 65 characters for Edition 1 and 129 for later editions. The
        ' variable is used only in the GoID length test.
        Dim MACAddress_CharCount As UInt32 = 65
        If MCL.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
            MACAddress_CharCount = 129
            ' Like "P?4*" matches IED types made of "P", any one character, "4" and then anything.
            ' For these types, the service whose SCL_OriName is "System\LLN0\gcb01" must use the
            ' IED's HighPerformGOOSE dataset unless PBSupported is set. The loop stops at the
            ' first such service either way.
            If IED.IEDType Like "P?4*" Then
                For Each ServiceI As cService In MCL.Publishing.Services
                    If ServiceI.SCL_OriName.Equals("System\LLN0\gcb01") Then
                        If MCL.IEDDetails.PBSupported OrElse ServiceI.DataSet.Equals(IED.IEDName & "System/LLN0$HighPerformGOOSE") Then
                            Exit For
                        Else
                            AddLog(mType.WARNING, VALIDATION_GCB01_NO_HIGH_PERFORM_DS.Replace("#", ServiceI.GCBName))
                            Exit For
                        End If
                    End If
                Next
            End If
        End If

        Dim isRejuvenated As Boolean = MCL.IsRejuvenated
        Dim port1 As String = VALUE_FIRST_ETHERNET_PORT & " - "
        Dim port2 As String = VALUE_SEC_ETHERNET_PORT & " - "

        ' GCB names seen so far, upper-cased; ValidateNameUniquity adds to it and reports repeats.
        Dim CBNameList As New List(Of String)
        Dim sGCBName As String = VALIDATION_NAME_DUPLICATE.Replace("%s", VALUE_GCB)

        Get_IED_details_based_on_SCL_template(IED, SCL_template)

        If Not String.IsNullOrEmpty(SCL_template) Then
            Dim myEPSCLSource As New cSCL(SCL_template)
        End If

        For Each ServiceI As cService In MCL.Publishing.Services
            ' In editions after 1, every service, used or not, is checked for a unique GCB name
            ' and a control block name of 1 to 32 ASCII characters without spaces.
            If MCL.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
                'Check the name is unique
                ValidateNameUniquity(ServiceI.GCBName, VALUE_GCB, CBNameList)
                'Check SCL Control block name
                ValidateCBNameEd2(ServiceI.Name, VALUE_GCB, ServiceI.GCBName, 1, 32)
            End If


            ' Only services that GoCB_Used accepts and that have a dataset are checked further;
            ' the rest are noted as not configured.
            If MCLFilter.GoCB_Used(ServiceI, MCL.IEDDetails.IEDName) AndAlso Not String.IsNullOrEmpty(ServiceI.DataSet) Then
                'Check that the MAC Address matches the format for the Type
                If ServiceI.Type = eCommsService.GOOSE AndAlso ServiceI.MACAddress.Substring(0, 11) <> GOOSE_MAC Then
                    ' The test above needs MACAddress to be at least 11 characters long, as
                    ' Substring(0, 11) throws otherwise; the GOOSE or GSSE prefix is demanded
                    ' according to the service type, and other types are not checked.
                    AddLog(mType.WARNING, port1 & VALIDATION_PUBLISHING_MULTICAST_ADDRESS_OUT_OF_RANGE_GOOSE.Replace("#", ServiceI.GCBName))
                ElseIf ServiceI.Type = eCommsService.GSSE AndAlso ServiceI.MACAddress.Substring(0, 11) <> GSSE_MAC Then
                    AddLog(mType.WARNING, port1 & VALIDATION_PUBLISHING_MULTICAST_ADDRESS_OUT_OF_RANGE_GSSE.Replace("#", ServiceI.GCBName))
                End If

                'Check that if configurable datasets are supported then the dataset ref is in MCL
                Dim fDatasetFound As Boolean = False
                Dim AssociatedDataset As cDataset = Nothing

                ' With fixed datasets the dataset reference is not checked.
                If MCL.Publishing.Configurable_datasets AndAlso Not String.IsNullOrEmpty(ServiceI.DataSet) Then 'Do not perform dataset validation for Fixed Datasets
                    ' The loop variable is the outer AssociatedDataset, so after Exit For it still
                    ' holds the match that is sized below.
                    For Each AssociatedDataset In MCL.Dataset.Definitions
                        ' Services store the reference with the IED name in front, so the
                        ' definition's full name gets the same prefix before the case-sensitive
                        ' comparison.
                        If String.Equals(MCL.IEDDetails.IEDName & AssociatedDataset.Full_MMS_Dataset_name, ServiceI.DataSet) Then
                            fDatasetFound = True
                            Exit For
                        End If
                    Next

                    If Not fDatasetFound Then
                        AddLog(mType.ERROR, VALIDATION_BAD_DATASET_REF.Replace("#", ServiceI.GCBName & ": " & ServiceI.DataSet))
                    Else
                        ' A result above 100 means the dataset exceeds DATA_SET_MAX_GOOSE_SIZE
                        ' bytes after rounding up; a result of 0, for a dataset that could not be
                        ' sized, passes.
                        If Calculate_dataset_size_for_GOOSE(IED, SCL_template, MCL, AssociatedDataset.Full_MMS_Dataset_name) > 100 Then
                            'From the standard, the maximum length of the dataset can only be equal to 100% of that of Link Layer service data unit
                            'which is defined by the class in question (GOOSE/GSSE).
                            AddLog(mType.ERROR, VALIDATION_DATASET_TOO_LARGE_FOR_CB.Replace("#", ServiceI.GCBName & ": Dataset " & ServiceI.DataSet))
                        End If
                    End If
                End If

                'GoID length is checked below
                '================================================================================================

                If String.IsNullOrEmpty(ServiceI.GoID) Then
                    AddLog(mType.WARNING, VALIDATION_GOID_INVALID.Replace("#", ServiceI.GCBName))
                ElseIf Not IsASCIIString(ServiceI.GoID, True) Then
                    AddLog(mType.ERROR, ServiceI.GCBName & " - " & VALIDATION_ACSI_NAME_INVALID.Replace("%s", VALUE_GOID))
                End If
                ' The length test runs even when the GoID was reported as missing above.
                If ServiceI.GoID.Length > MACAddress_CharCount Then
                    AddLog(mType.ERROR, Replace(VALIDATION_GOID_TOO_LONG.Replace("#", ServiceI.GCBName), "%MAX%", CStr(MACAddress_CharCount)))
                End If

                '================================================================================================

                'Check that the ConfRev is not zero
                If ServiceI.ConfRev = 0 Then
                    AddLog(mType.ERROR, VALIDATION_CONFREV_INVALID.Replace("#", ServiceI.GCBName))
                End If

                'Check that the appid is not zero
                If ServiceI.AppID = 0 Then
                    AddLog(mType.WARNING, port1 & VALIDATION_APPID_INVALID.Replace("#", ServiceI.GCBName))
                End If

                'Second port checks
                If isRejuvenated Then
                    ' The port 2 MAC and AppID checks mirror those of port 1 and carry the port 2
                    ' prefix in their messages.
                    If ServiceI.Type = eCommsService.GOOSE AndAlso ServiceI.MACAddress2.Substring(0, 11) <> GOOSE_MAC Then
                        AddLog(mType.WARNING, port2 & VALIDATION_PUBLISHING_MULTICAST_ADDRESS_OUT_OF_RANGE_GOOSE.Replace("#", ServiceI.GCBName))
                    ElseIf ServiceI.Type = eCommsService.GSSE AndAlso ServiceI.MACAddress2.Substring(0, 11) <> GSSE_MAC Then
                        AddLog(mType.WARNING, port2 & VALIDATION_PUBLISHING_MULTICAST_ADDRESS_OUT_OF_RANGE_GSSE.Replace("#", ServiceI.GCBName))
                    End If

                    'Check that the appid is not zero
                    If ServiceI.AppID2 = 0 Then
                        AddLog(mType.WARNING, port2 & VALIDATION_APPID_INVALID.Replace("#", ServiceI.GCBName))
                    End If

                    ' A control block with both publish flags set is reported as an error.
                    If ServiceI.bPublishIx1 AndAlso ServiceI.bPublishIx2 Then
                        AddLog(mType.ERROR, VALIDATION_PUBLISHENABLE_INVALID.Replace("#", ServiceI.GCBName))
                    End If
                End If
            Else
                AddLog(mType.INFO, VALIDATION_WILL_NOT_BE_CONFIGURED.Replace("#", ServiceI.GCBName))
            End If
        Next

        CloseSection()
    End Sub

    Private Sub Validate_External_binding(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData)
        RaiseEvent StatusMessage(SECTION_GOOSE_SUBSCRIBE)
        CreateSection(SECTION_GOOSE_SUBSCRIBE)

        Dim MCLFilter As New cMCLFilter

        'Check that "MappedExternalReferences", "ExternalSignals" and "Signals" are defined
        For Each SignalI As cSignal In MCL.ExternalBinding.Mapped_signals
            ' This flag test accepts any binding type that includes GOOSE_SUBSCRIPTION, while the
            ' exact comparison further down marks signals that are only GOOSE subscriptions.
            If (SignalI.Binding_type And eBindingType.GOOSE_SUBSCRIPTION) = eBindingType.GOOSE_SUBSCRIPTION Then
                Dim SignalIsGOOSEReceiver As Boolean = False

                ' A signal counts as used if it has a source path or if
                ' cMCLFilter.ExternalSignal_Used accepts it; Or evaluates both operands.
                If Not String.IsNullOrEmpty(SignalI.SrcPath) Or MCLFilter.ExternalSignal_Used(SignalI) Then
                    'Check that the AppID is not zero
                    If SignalI.AppID = 0 Then
                        AddLog(mType.WARNING, VALIDATION_APPID_INVALID.Replace("#", SignalI.DestPath))
                    End If

                    'Check that the MAC Address matches the format for the Type
                    If Not String.Equals(SignalI.MACAddress.Substring(0, 11), GOOSE_MAC) Then
                        AddLog(mType.WARNING, VALIDATION_PUBLISHING_MULTICAST_ADDRESS_OUT_OF_RANGE_GOOSE.Replace("#", SignalI.DestPath))
                    End If

                    'Check that the SrcPath is not an empty or null string
                    If String.IsNullOrEmpty(SignalI.SrcPath) Then
                        AddLog(mType.INFO, VALIDATION_EXTREF_NO_SRCPATH.Replace("%s", SignalI.MMS_DestPath))
                    ElseIf SignalI.SrcPath.Split("\"c).Length < 4 Then
                        'Check that the SrcPath provided has the correct syntax (four parts, separated by "\")
                        AddLog(mType.INFO, VALIDATION_EXTREF_BAD_SRCPATH.Replace("%s", SignalI.MMS_DestPath))
                    End If

                    'Check that the GoName attribute matches ASCII rules
                    If Not String.IsNullOrEmpty(SignalI.GoName) AndAlso Not IsASCIIString(SignalI.GoName, True) Then
                        AddLog(mType.ERROR, String.Concat(SignalI.DestPath, " - ", VALIDATION_ACSI_NAME_INVALID.Replace("%s", VALUE_SOURCECBNAME)))
                    End If

                    'Check that the GoID attribute matches ASCII rules
                    If String.IsNullOrEmpty(SignalI.GoID) Then
                        AddLog(mType.WARNING, VALIDATION_GOID_INVALID.Replace("#", SignalI.DestPath))
                    ElseIf Not IsASCIIString(SignalI.GoID, True) Then
                        AddLog(mType.ERROR, String.Concat(SignalI.DestPath, " - ", VALIDATION_ACSI_NAME_INVALID.Replace("%s", VALUE_GOID)))
                    End If

                    'Check that the dataset attribute is set and matches ASCII rules
                    If String.IsNullOrEmpty(SignalI.DataSet) Then
                        AddLog(mType.ERROR, VALIDATION_DATASET_INVALID.Replace("#", SignalI.DestPath))
                    ElseIf Not IsASCIIString(SignalI.DataSet, True) Then
                        AddLog(mType.ERROR, String.Concat(SignalI.DestPath, " - ", VALIDATION_ACSI_NAME_INVALID.Replace("%s", VALUE_DATASETREF)))
                    End If

                    'Check that the ConfRev is not zero
                    If SignalI.ConfRev = 0 Then
                        AddLog(mType.ERROR, VALIDATION_CONFREV_INVALID.Replace("#", SignalI.DestPath))
                    End If

                    ' The data type and quality checks below apply only to pure GOOSE
                    ' subscriptions; SignalIsGOOSEReceiver also turns on the data type comparison
                    ' between signals further down.
                    If SignalI.Binding_type = eBindingType.GOOSE_SUBSCRIPTION Then
                        SignalIsGOOSEReceiver = True

                        'Check that datatype is not unknown
                        If SignalI.DataType = MCLLib.enumGSEBaseType.Unknown Then
                            AddLog(mType.ERROR, VALIDATION_EXTREF_DATATYPE_UNKNOWN.Replace("#", SignalI.DestPath))
                        Else
                            'Check that supplied data length is within bounds of its type (1st check if signal data will fit into data type supplied
                            Dim IsValidTargetValue As Boolean = True

                            ' Each data type bounds the target value to its own range: BOOLEAN 0
                            ' or 1, DPS 0 to 3, INT8 -128 to 127, UINT16 0 to 65535, and so on. A
                            ' type not listed leaves the value valid.
                            Select Case SignalI.DataType
                                Case MCLLib.enumGSEBaseType.BOOLEAN, MCLLib.enumGSEBaseType.Float32, MCLLib.enumGSEBaseType.Float32
                                    IsValidTargetValue = IIf(SignalI.TargetValue = 0 Or SignalI.TargetValue = 1, True, False)
                                Case MCLLib.enumGSEBaseType.DPS
                                    IsValidTargetValue = IIf(SignalI.TargetValue >= 0 AndAlso SignalI.TargetValue <= 3, True, False)
                                Case MCLLib.enumGSEBaseType.INT16
                                    IsValidTargetValue = IIf(SignalI.TargetValue >= -32768 AndAlso SignalI.TargetValue <= 32767, True, False)
                                Case MCLLib.enumGSEBaseType.INT32
                                    IsValidTargetValue = IIf(SignalI.TargetValue >= Integer.MinValue AndAlso SignalI.TargetValue <= Integer.MaxValue, True, False)
                                Case MCLLib.enumGSEBaseType.INT8
                                    IsValidTargetValue = IIf(SignalI.TargetValue >= -128 AndAlso SignalI.TargetValue <= 127, True, False)
                                Case MCLLib.enumGSEBaseType.UINT16
                                    IsValidTargetValue = IIf(SignalI.TargetValue >= 0 AndAlso SignalI.TargetValue <= 65535, True, False)
                                Case MCLLib.enumGSEBaseType.UINT32
                                    IsValidTargetValue = IIf(SignalI.TargetValue >= 0L AndAlso SignalI.TargetValue <= 4294967295L, True, False)
                                Case MCLLib.enumGSEBaseType.UINT8
                                    IsValidTargetValue = IIf(SignalI.TargetValue >= 0 AndAlso SignalI.TargetValue <= 255, True, False)
                            End Select

                            If Not IsValidTargetValue Then

                                Dim msg As String = VALIDATION_EXTREF_BAD_TARGET_VALUE.Replace("%s", SignalI.DestPath)

                                ' The enum member's Description attribute, found by reflection,
                                ' replaces "%d" with a readable type name.
                                Dim info As FieldInfo = SignalI.DataType.GetType().GetField(SignalI.DataType.ToString)
                                If info IsNot Nothing Then
                                    Dim descAttr As DescriptionAttribute() = DirectCast(info.GetCustomAttributes(GetType(DescriptionAttribute), False), DescriptionAttribute())
                                    If descAttr.Length > 0 Then msg = msg.Replace("%d", descAttr(0).Description)
                                End If

                                ' If the member has no description, the enum name fills "%d"
                                ' instead.
                                If msg.IndexOf("%d") >= 0 Then msg = msg.Replace("%d", SignalI.DataType.ToString)

                                AddLog(mType.ERROR, msg)

                            End If
                        End If

                        'Check that the DA and DOI definitions match the ACSI definition for a q/t attribute
                        If SignalI.DataType = MCLLib.enumGSEBaseType.Float32 Or SignalI.DataType = MCLLib.enumGSEBaseType.Float32 Then
                            AddLog(mType.INFO, VALIDATION_DA_IN_DO_CONSTRAINT.Replace("#", SignalI.DestPath))
                        Else
                            If SignalI.QualObjectFlag AndAlso SignalI.QualObjectIndex = SignalI.DataObjectIndex AndAlso IIf(MCL.IEC_Ed <> MCLLib.IEC_Edition.Edition_1, SignalI.QualAttributeIndex = SignalI.DataAttributeIndex, True).ToString Then
                                AddLog(mType.ERROR, VALIDATION_EXTREF_BAD_QUAL_IDX.Replace("#", SignalI.DestPath))
                            End If
                        End If
                    End If

                    ' Compares this signal with every other mapped signal, of any binding type,
                    ' that has at least one of a source path, AppID, GoID, dataset or ConfRev set.
                    ' Signals with the same GoID are taken to belong to one GOOSE message and must
                    ' agree on AppID, dataset and ConfRev.
                    For Each SignalJ As cSignal In MCL.ExternalBinding.Mapped_signals
                        If SignalJ IsNot SignalI AndAlso
                                (Not String.IsNullOrEmpty(SignalJ.SrcPath) Or CBool(SignalJ.AppID) Or Not String.IsNullOrEmpty(SignalJ.GoID) Or Not String.IsNullOrEmpty(SignalJ.DataSet) Or CBool(SignalJ.ConfRev)) Then         'Ensure we are defining a different signal
                            'And that this is a real definition, not an empty one
                            'And it has the same PDU for the GOOSE as previously mapped signal

                            'Check that GOOSE ID matches the appid dataset reference and the confrev for all the other signals in the PDU
                            If String.Equals(SignalI.GoID, SignalJ.GoID) Then
                                ' Only the first partner with a mismatch is reported for each
                                ' signal; when both signals are used subscriptions, a mismatching
                                ' pair is reported once from each side.
                                Dim fError As Boolean = False
                                Dim BadAttributes As String = String.Empty

                                'Compare AppIDs
                                If SignalI.AppID <> SignalJ.AppID Then
                                    Dim msg As String = VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_APPID.Replace("#1", SignalI.DestPath)
                                    msg = msg.Replace("#2", SignalJ.DestPath)
                                    AddLog(mType.ERROR, msg)
                                    fError = True
                                End If

                                'Compare Dataset references
                                If Not String.Equals(SignalJ.DataSet, SignalI.DataSet) Then
                                    Dim msg As String = VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_DATASET.Replace("#1", SignalI.DestPath)
                                    msg = msg.Replace("#2", SignalJ.DestPath)
                                    AddLog(mType.ERROR, msg)
                                    fError = True
                                ElseIf SignalIsGOOSEReceiver Then
                                    'if the data types do not match and the indices are the same or
                                    'if the indices are different but the DA and DO indices are the same
                                    'or datatypes are different then raise an error.
                                    If (SignalI.DataObjectIndex = SignalJ.DataObjectIndex AndAlso SignalI.DataAttributeIndex = SignalJ.DataAttributeIndex AndAlso Not SignalI.DataType = SignalJ.DataType) OrElse
                                        (SignalI.QualObjectIndex = SignalJ.DataObjectIndex AndAlso Not SignalI.DataType = SignalJ.DataType) Then
                                        Dim msg As String = VALIDATION_EXTREF_MISMATCH_DATATYPE.Replace("#1", SignalI.DestPath)
                                        msg = msg.Replace("#2", SignalJ.DestPath)
                                        AddLog(mType.ERROR, msg)
                                        fError = True
                                    End If
                                End If

                                'Compare ConfRevs
                                If SignalJ.ConfRev <> SignalI.ConfRev Then
                                    Dim msg As String = VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_CONFREV.Replace("#1", SignalI.DestPath)
                                    msg = msg.Replace("#2", SignalJ.DestPath)
                                    AddLog(mType.ERROR, msg)
                                    fError = True
                                End If

                                'If an error to be reported then exit the loop now
                                If fError Then
                                    Exit For
                                End If

                            End If
                        End If
                    Next
                Else
                    AddLog(mType.INFO, VALIDATION_WILL_NOT_BE_CONFIGURED.Replace("#", SignalI.DestPath))
                End If
            End If
        Next

        ' Each unmapped external signal is a warning that names its source path.
        For Each SignalI As cSignal In MCL.ExternalBinding.Unmapped_signals
            AddLog(mType.WARNING, VALIDATION_EXTREF_NOT_MAPPED.Replace("%s", SignalI.SrcPath))
        Next

        CloseSection()
    End Sub

    Private Sub Validate_Dataset_definitions(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData)
        RaiseEvent StatusMessage(SECTION_DATASETS)
        CreateSection(SECTION_DATASETS)

        ' Having no datasets is noted only when datasets are configurable.
        If MCL.Dataset.Definitions.Length = 0 Then
            'No dataset definitions
            If MCL.Dataset.Are_configurable Then
                AddLog(mType.INFO, VALIDATION_NO_DATASETS)
            End If
        Else
            'There are dataset definitions
            If MCL.Dataset.Are_configurable Then
                'Configurable Datasets
                Dim SCL As cSCL = Nothing
                ' The IED name and access point come from the template for files ending in "ICD",
                ' and from the caller's IED otherwise.
                Dim selIED As cIEDIdentification = Get_IED_details_based_on_SCL_template(IED, SCL_template)

                If Not String.IsNullOrEmpty(SCL_template) Then
                    SCL = New cSCL(SCL_template)
                End If

                ' The dataset count is limited by the maximum stored in the MCL.
                If MCL.Dataset.Definitions.Length > MCL.Dataset.Max_supported Then
                    Dim msg As String = Replace(VALIDATION_DATASET_TOO_MANY, "%ACTUAL%", MCL.Dataset.Definitions.Length.ToString)
                    msg = Replace(msg, "%MAX%", MCL.Dataset.Max_supported.ToString)
                    AddLog(mType.ERROR, msg)
                End If

                Dim SCL_IED_Name As String = If(MCL.IEC_Ed = MCLLib.IEC_Edition.Edition_1, selIED.IEDName, MCL.IEDDetails.SavedIEDName)    'At the moment the tool assumes the template has only one AP Reference per IED

                For Each MCLDS As cDataset In MCL.Dataset.Definitions
                    ' The name tests use Name, while the messages identify the dataset by
                    ' SCL_Name.
                    If MCLDS.Name.Length > MAX_DATASET_NAME_LENGTH Then
                        'all error messages and warnings must indicate clearly what Logical Node is involved.
                        Dim msg As String = Replace(VALIDATION_DATASET_NAME_TOO_LONG, "%DS%", MCLDS.SCL_Name)
                        msg = Replace(msg, "#", MAX_DATASET_NAME_LENGTH.ToString)
                        AddLog(mType.ERROR, msg)
                    End If

                    ' An empty name skips the first-character test.
                    If MCLDS.Name.Length > 0 AndAlso Not cRegExpressions.IsAlpha(MCLDS.Name.Chars(0)) Then
                        AddLog(mType.ERROR, MCLDS.SCL_Name & " - " & VALIDATION_DS_NAME_STARTS_WITH_INVALID_CHAR.Replace("%DS%", MCLDS.Name))
                    End If

                    If Not cRegExpressions.IsAlphaNumeric(MCLDS.Name, True) Then
                        AddLog(mType.ERROR, MCLDS.SCL_Name & " - " & VALIDATION_DATASET_NAME_CONTAINS_INVALID_CHAR.Replace("%DS%", MCLDS.Name))
                    End If

                    If MCLDS.FCDA_Elements.Length = 0 Then
                        'If dataset deo not have elements it is wrong
                        Dim msg As String = Replace(VALIDATION_NO_DATASET_ELEMENTS, "%DS%", MCLDS.SCL_Name)
                        AddLog(mType.ERROR, msg)
                    Else
                        ' FCDAs are checked against the SCL only when a template path was given.
                        If SCL IsNot Nothing Then
                            'Check that the FCDAs defined in MCL are present in the SCL
                            For Each FcdaI As String In MCLDS.FCDA_Elements
                                Dim fDatasetFCDAFound As Boolean = False
                                ' Splitting on both "/" and "." with empty parts removed turns
                                ' "LD0/MMXU1.MX.TotW.mag.f" into LD0, MMXU1, MX, TotW, mag and f;
                                ' at least LD, LN and FC are needed.
                                Dim FCDASplit() As String = FcdaI.Split(New Char() {"/"c, "."c}, StringSplitOptions.RemoveEmptyEntries)
                                If FCDASplit.Length > 2 Then
                                    ' Every LN in the LD whose SCL name matches is tried, and the
                                    ' FCDA counts as found as soon as one of them fits.
                                    For Each LNi As cLogicalNodeID In SCL.GetLogicalNodes(SCL_IED_Name, selIED.APName, FCDASplit(0))
                                        If String.Equals(LNi.SCL_name, FCDASplit(1)) Then
                                            'Check the FC exists for this LD/LN
                                            Dim mySignal_path As New cPath
                                            mySignal_path.LD.Inst = FCDASplit(0)
                                            mySignal_path.LN = LNi
                                            mySignal_path.FC = FCDASplit(2)

                                            'If we only have LD/LN specified then check that the LN contains (indirectly) the FC
                                            If FCDASplit.GetUpperBound(0) < 3 Then
                                                ' With only LD/LN.FC given, the LN's contents must
                                                ' hold that FC at some depth; Continue For moves on
                                                ' to the next LN candidate.
                                                Dim myLN_attribs As cLogicalNode_contents() = SCL.GetLogicalNodeContents(SCL_IED_Name, mySignal_path)
                                                If Not Does_LN_contain_FC(myLN_attribs, mySignal_path.FC) Then Continue For
                                                fDatasetFCDAFound = True
                                                Exit For
                                            End If

                                            'Try and find Data Element Type
                                            If FCDASplit.GetUpperBound(0) >= 3 Then
                                                mySignal_path.DOName = FCDASplit(3)
                                            End If
                                            If FCDASplit.GetUpperBound(0) >= 4 Then
                                                ' The DA parts are joined with "." after every part
                                                ' but the last, so "mag" and "f" give "mag.f".
                                                For src_da_count As Integer = 4 To FCDASplit.GetUpperBound(0)
                                                    mySignal_path.DAName &= FCDASplit(src_da_count) & IIf(src_da_count < FCDASplit.GetUpperBound(0), ".", "")
                                                Next
                                            End If
                                            ' The FCDA exists when the SCL resolves a data type
                                            ' for the built DO/DA path.
                                            If Not String.IsNullOrEmpty(SCL.GetDataElementType(SCL_IED_Name, mySignal_path)) Then
                                                fDatasetFCDAFound = True
                                                Exit For
                                            End If

                                        End If
                                    Next
                                End If

                                'For each FCDA, test it is present
                                If Not fDatasetFCDAFound Then
                                    Dim msg As String = MCLDS.SCL_Name & " " & Replace(VALIDATION_BAD_DATASET_FCDA, "%FCDA%", FcdaI)
                                    AddLog(mType.ERROR, msg)
                                End If
                            Next
                        End If
                    End If

                    If MCL.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
                        ' In editions after 1, each dataset's attribute count must not exceed the
                        ' maximum stored in the MCL.
                        If MCLDS.nAttrCount > MCL.Dataset.Max_Attributes Then
                            AddLog(mType.ERROR, Replace(VALIDATION_DATASET_MAX_ATTR, "%DS%", MCLDS.SCL_Name).Replace("%a", MCLDS.nAttrCount.ToString).Replace("%m", MCL.Dataset.Max_Attributes.ToString))
                        End If
                    End If
                Next
            Else
                ' Fixed datasets are only noted; none of them is checked.
                AddLog(mType.INFO, VALIDATION_FIXED_DATSET)
            End If
        End If

        CloseSection()
    End Sub

    Private Sub Validate_RCB_config(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData)
        RaiseEvent StatusMessage(SECTION_RCB)
        CreateSection(SECTION_RCB)

        If MCL.ReportControlBlock.Definitions.Length = 0 Then
            AddLog(mType.INFO, VALIDATION_NO_RCB_CONFIGS)
        Else
            'Trigger definitions
            Dim SCL_RCBs As cRCB_definition() = Nothing
            ' Names are stored lower-cased, so duplicate detection ignores case: "urcb01" and
            ' "URCB01" clash.
            Dim myRCBNames As New List(Of String) 'This List will hold all RCB names for checking that there are no duplicates

            ' Edition 1 checks RCB names against the template's report control blocks; without a
            ' template, SCL_RCBs stays Nothing and every name is accepted.
            If MCL.IEC_Ed = MCLLib.IEC_Edition.Edition_1 Then
                Dim selIED As cIEDIdentification = Get_IED_details_based_on_SCL_template(IED, SCL_template)

                If Not String.IsNullOrEmpty(SCL_template) Then
                    SCL_RCBs = New cSCL(SCL_template).Get_ReportControlBlocks(selIED.IEDName, selIED.APName)
                End If
            End If

            Dim MCLFilter As New cMCLFilter
            For Each ReportI As cReport_Control_Block In MCL.ReportControlBlock.Definitions
                Dim fRCBFound, fDatasetFound As Boolean

                fRCBFound = False
                fDatasetFound = False

                ' The duplicate-name test runs for every RCB, whether it is used or not.
                If MCL.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
                    Dim tempRCBName As String = ReportI.SCL_Name.ToLower
                    If myRCBNames.Contains(tempRCBName) Then
                        AddLog(mType.ERROR, ReportI.SCL_Name & " - " & ERROR_RCB_NAME_DUPLICATE)
                    Else
                        myRCBNames.Add(tempRCBName)
                    End If
                End If

                'Check that the trigger is explicitly enabled or used as a security data
                If Not MCLFilter.RCB_Used(ReportI) Then
                    AddLog(mType.INFO, VALIDATION_WILL_NOT_BE_CONFIGURED.Replace("#", ReportI.SCL_Name))
                Else
                    If MCL.IEC_Ed = MCLLib.IEC_Edition.Edition_1 Then
                        If SCL_RCBs Is Nothing Then
                            fRCBFound = True
                        Else
                            For Each SCL_RCBJ As cRCB_definition In SCL_RCBs
                                If String.Equals(ReportI.SCL_Name, SCL_RCBJ.SCL_name) Then
                                    fRCBFound = True
                                    Exit For
                                End If
                            Next
                        End If

                        If Not fRCBFound Then
                            Dim msg As String = Replace(VALIDATION_BAD_RCB_NAME, "%RCB%", ReportI.SCL_Name)
                            AddLog(mType.ERROR, msg)
                        End If
                    End If

                    If String.IsNullOrEmpty(ReportI.Report_id) Then
                        AddLog(mType.WARNING, VALIDATION_RCB_RPTID_INVALID.Replace("#", ReportI.SCL_Name))
                    End If

                    'rpt_i/identifier/id
                    Dim rptiIdentifierId_charCnt As UInt32 = 65
                    ' The Report ID limit follows the same edition rule as the GoID limit: 65
                    ' characters for Edition 1 and 129 otherwise.
                    If MCL.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
                        rptiIdentifierId_charCnt = 129
                    End If
                    If ReportI.Report_id.Length > rptiIdentifierId_charCnt Then
                        AddLog(mType.ERROR, VALIDATION_RCB_RPTID_TOO_LONG.Replace("#", ReportI.SCL_Name))
                    End If

                    If ReportI.ConfRev = 0 Then
                        'ConfRev is <rpt_i/ip_i/conf_rev>
                        AddLog(mType.ERROR, VALIDATION_CONFREV_INVALID.Replace("#", ReportI.SCL_Name))
                    End If

                    ' An empty dataset reference is accepted; a non-empty one must name a
                    ' definition once the IED name is put in front.
                    If Not String.IsNullOrEmpty(ReportI.Dataset) Then
                        For Each MCLDS As cDataset In MCL.Dataset.Definitions
                            If String.Equals(MCL.IEDDetails.IEDName & MCLDS.Full_MMS_Dataset_name, ReportI.Dataset) Then
                                fDatasetFound = True
                                Exit For
                            End If
                        Next
                        If Not fDatasetFound Then
                            AddLog(mType.ERROR, VALIDATION_BAD_DATASET_REF.Replace("#", ReportI.SCL_Name & ": " & ReportI.Dataset))
                        End If
                    End If

                    If MCL.IEC_Ed <> MCLLib.IEC_Edition.Edition_1 Then
                        If String.IsNullOrEmpty(ReportI.Name) Then
                            ' An empty name and a name longer than 30 characters get the same "1
                            ' to 30" message.
                            AddLog(mType.ERROR, ReportI.SCL_Name & " - " & Replace(ERROR_RCB_NAME_LENGTH_INCORRECT.Replace("%MIN%", CStr(1UI)), "%MAX%", CStr(30UI)))
                        Else
                            If ReportI.Name.Length > 30UI Then AddLog(mType.ERROR, ReportI.SCL_Name & " - " & Replace(ERROR_RCB_NAME_LENGTH_INCORRECT.Replace("%MIN%", CStr(1UI)), "%MAX%", CStr(30UI)))
                            If Not IsASCIIString(ReportI.Name, True) Then AddLog(mType.ERROR, ReportI.SCL_Name & " - " & ERROR_RCB_NAME_INVALID)
                        End If

                        ' Client LNs are checked only for editions after 1.
                        ValidateReportClients(ReportI)
                    End If
                End If

            Next

        End If

        CloseSection()
    End Sub

    ''' <summary>
    ''' The client attributes are checked in a fixed order joined by AndAlso, so checking stops at
    ''' the first failing attribute and each client gets at most one attribute error. The address is
    ''' checked only when every attribute passes, and a missing IP there is a warning rather than an
    ''' error. A Nothing APRef ends the chain without a message, and it is tested before its
    ''' ValidateAttrVal call because that method reads AttrVal.Length.
    ''' </summary>
    Private Sub ValidateReportClients(ByVal Report As cReport_Control_Block)
        For Each Client As cReport_ClientLN In Report.RptEnabled_ed2.ReportClients
            Dim ParentElement As String = Report.SCL_Name & ": " & Client.ClientLN

            ' Length ranges: IED name and LD instance 1 to 64, LN class exactly 4, prefix up to
            ' 11, and no upper limit (-1) for the instance and the AP reference.
            If ValidateAttrVal("IEDName", Client.IEDName, ALPHA_INITIAL_NUM_UNDERSCORE, ParentElement, 1, 64) AndAlso
                    ValidateAttrVal("LD Instance", Client.LD_inst, ALPHA_NUM_INITIAL_UNDERSCORE, ParentElement, 1, 64) AndAlso
                    ValidateAttrVal("LN Class", Client.LN_class, LN_ENUM, ParentElement, 4, 4) AndAlso
                    ValidateAttrVal("LN prefix", Client.LN_prefix, ALPHA_INITIAL_NUM_UNDERSCORE, ParentElement, 0, 11) AndAlso
                    ValidateAttrVal("LN Instance", Client.LN_inst, NATURAL_INITIAL_WHOLE_NUM_MAX_12, ParentElement, 0, -1) AndAlso
                    Client.APRef IsNot Nothing AndAlso
                    ValidateAttrVal("AP Ref", Client.APRef, ALPHA_NUM_INITIAL_UNDERSCORE, ParentElement, 0, -1) Then
                ' The client address is checked under the client's name; the return value is False
                ' only when no IP is set.
                If Not ValidateEthernetAddresses(Client.Address, , ParentElement) Then
                    AddLog(mType.WARNING, ParentElement & " - " & VALIDATION_ETHERNET_NO_IP_ADDRESS)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Length comes first: MaxLength -1 means no upper limit, and a length failure skips the
    ''' pattern. The pattern is tested only on non-empty values, so an empty value allowed by
    ''' MinLength 0 passes. An LN class "XCB" fails the 4-to-4 length rule and its pattern is never
    ''' tried. AttrVal must not be Nothing.
    ''' </summary>
    Private Function ValidateAttrVal(ByVal Attr As String, ByVal AttrVal As String, ByVal Pattern As String, ByVal ParentElement As String, Optional ByVal MinLength As UShort = 0, Optional ByVal MaxLength As Short = -1) As Boolean
        Dim fValid As Boolean = False
        Dim StrLen As UShort = AttrVal.Length

        If StrLen < MinLength OrElse (MaxLength > -1 AndAlso StrLen > MaxLength) Then
            ' The resource string receives the parent element, attribute name, minimum and maximum
            ' as placeholders {0} to {3}.
            AddLog(mType.ERROR, String.Format(ERROR_ATTR_LENGTH_INVALID, ParentElement, Attr, MinLength, MaxLength))
            fValid = False
        Else
            fValid = True
        End If

        ' Regex.IsMatch succeeds if the pattern matches anywhere, so the anchors in the patterns
        ' decide whether the whole value must fit.
        If fValid AndAlso StrLen > 0 Then
            If Not Regex.IsMatch(AttrVal, Pattern) Then
                AddLog(mType.ERROR, String.Format(ERROR_ATTR_PATTERN_MISMATCH, ParentElement, Attr, Pattern))
                fValid = False
            Else
                fValid = True
            End If
        End If

        Return fValid
    End Function

    ''' <summary>
    ''' The same length message covers both the empty and the too-long case. MinLen appears only in
    ''' the message, since with a minimum of 1 an empty name is the only one that is too short.
    ''' Spaces are not allowed in the name.
    ''' </summary>
    Private Sub ValidateCBNameEd2(ByVal CBName As String, ByVal CBType As String, ByVal CBFullName As String, ByVal MinLen As UInt32, ByVal MaxLen As UInt32)
        Dim Msg As String = Replace(VALIDATION_NAME_LENGTH_INCORRECT.Replace("%s", CBType).Replace("%MIN%", CStr(MinLen)), "%MAX%", CStr(MaxLen))

        If String.IsNullOrEmpty(CBName) Then
            AddLog(mType.ERROR, CBFullName & " - " & Msg)
        Else
            'Check the Length of the ctrl block name
            If CBName.Length > MaxLen Then
                AddLog(mType.ERROR, CBFullName & " - " & Msg)
            End If

            'Check control block name conforms to ASCII rules
            If Not IsASCIIString(CBName, False) Then
                AddLog(mType.ERROR, CBFullName & " - " & VALIDATION_ACSI_NAME_INVALID.Replace("%s", CBType))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first occurrence of a name is recorded upper-cased; later occurrences, in any case, are
    ''' reported with their original spelling, so "gcb01" followed by "GCB01" reports the second
    ''' one.
    ''' </summary>
    Private Sub ValidateNameUniquity(ByVal ElmName As String, ByVal ElmType As String, ByRef UnqElmNameLst As List(Of String))
        Dim tmpELmName As String = ElmName.ToUpper

        If UnqElmNameLst.Contains(tmpELmName) Then
            AddLog(mType.ERROR, ElmName & " - " & VALIDATION_NAME_DUPLICATE.Replace("%s", ElmType))
        Else
            UnqElmNameLst.Add(tmpELmName)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same steps as the GOOSE subscription checks for signals whose binding type is
    ''' exactly UNIQUENESS_OF_CONTROL, but without the ASCII, data type and quality tests.
    ''' </summary>
    Private Sub Validate_Control_Objects(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData)
        RaiseEvent StatusMessage(SECTION_CONTROLS)
        CreateSection(SECTION_CONTROLS)

        Dim MCLFilter As New cMCLFilter

        'Check that "MappedExternalReferences", "ExternalSignals" and "Signals" are defined
        For Each SignalI As cSignal In MCL.ExternalBinding.Mapped_signals
            'Check that the associated signals exist
            If SignalI.Binding_type = eBindingType.UNIQUENESS_OF_CONTROL Then
                ' A signal counts as used if it has a source path or if
                ' cMCLFilter.ExternalSignal_Used accepts it.
                If Not String.IsNullOrEmpty(SignalI.SrcPath) Or MCLFilter.ExternalSignal_Used(SignalI) Then
                    'Check that the AppID is not zero
                    If SignalI.AppID = 0 Then
                        AddLog(mType.WARNING, VALIDATION_APPID_INVALID.Replace("#", SignalI.DestPath))
                    End If

                    'Check that the MAC Address matches the format for the Type
                    If SignalI.MACAddress.Substring(0, 11) <> GOOSE_MAC Then
                        AddLog(mType.WARNING, VALIDATION_PUBLISHING_MULTICAST_ADDRESS_OUT_OF_RANGE_GOOSE.Replace("#", SignalI.DestPath))
                    End If

                    'Check that the GoID attribute is set
                    If String.IsNullOrEmpty(SignalI.GoID) Then
                        AddLog(mType.WARNING, VALIDATION_GOID_INVALID.Replace("#", SignalI.DestPath))
                    End If

                    'Check that the dataset attribute is set
                    If String.IsNullOrEmpty(SignalI.DataSet) Then
                        AddLog(mType.ERROR, VALIDATION_DATASET_INVALID.Replace("#", SignalI.DestPath))
                    End If

                    'Check that the ConfRev is not zero
                    If SignalI.ConfRev = 0 Then
                        AddLog(mType.ERROR, VALIDATION_CONFREV_INVALID.Replace("#", SignalI.DestPath))
                    End If

                    If String.IsNullOrEmpty(SignalI.SrcPath) Then
                        AddLog(mType.INFO, VALIDATION_EXTREF_NO_SRCPATH.Replace("%s", SignalI.MMS_DestPath))
                    ElseIf SignalI.SrcPath.Split("\"c).Length < 4 Then
                        'Check that the SrcPath provided has the correct syntax (four parts, separated by "\")
                        AddLog(mType.INFO, VALIDATION_EXTREF_BAD_SRCPATH.Replace("%s", SignalI.MMS_DestPath))
                    End If


                    ' Signals sharing a GoID must agree on AppID, dataset and ConfRev; the inner
                    ' loop stops at the first partner with a mismatch.
                    For Each SignalJ As cSignal In MCL.ExternalBinding.Mapped_signals
                        If SignalJ IsNot SignalI AndAlso
                                (Not String.IsNullOrEmpty(SignalJ.SrcPath) Or CBool(SignalJ.AppID) Or Not String.IsNullOrEmpty(SignalJ.GoID) Or Not String.IsNullOrEmpty(SignalJ.DataSet) Or CBool(SignalJ.ConfRev)) Then         'Ensure we are defining a different signal
                            'And that this is a real definition, not an empty one
                            'And it has the same PDU for the GOOSE as previously mapped signal

                            'Check that GOOSE ID matches the appid dataset reference and the confrev for all the other signals in the PDU
                            If String.Equals(SignalI.GoID, SignalJ.GoID) Then
                                Dim fError As Boolean = False
                                Dim BadAttributes As String = String.Empty

                                'Compare AppIDs
                                If SignalI.AppID <> SignalJ.AppID Then
                                    Dim msg As String = VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_APPID.Replace("#1", SignalI.DestPath)
                                    msg = msg.Replace("#2", SignalJ.DestPath)
                                    AddLog(mType.ERROR, msg)
                                    fError = True
                                End If

                                'Compare Dataset references
                                If Not String.Equals(SignalJ.DataSet, SignalI.DataSet) Then
                                    Dim msg As String = VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_DATASET.Replace("#1", SignalI.DestPath)
                                    msg = msg.Replace("#2", SignalJ.DestPath)
                                    AddLog(mType.ERROR, msg)
                                    fError = True
                                End If

                                'Compare ConfRevs
                                If SignalJ.ConfRev <> SignalI.ConfRev Then
                                    Dim msg As String = VALIDATION_EXTREF_IDENTICIAL_GOID_DIFFERING_CONFREV.Replace("#1", SignalI.DestPath)
                                    msg = msg.Replace("#2", SignalJ.DestPath)
                                    AddLog(mType.ERROR, msg)
                                    fError = True
                                End If

                                'If an error to be reported then exit the loop now
                                If fError Then
                                    Exit For
                                End If

                            End If
                        End If
                    Next
                Else
                    AddLog(mType.INFO, VALIDATION_WILL_NOT_BE_CONFIGURED.Replace("#", SignalI.DestPath))
                End If
            End If
        Next

        CloseSection()
    End Sub

    ''' <summary>
    ''' The status message is raised before anything is checked, so progress shows even when there
    ''' are no measurements; the section is created only when definitions exist.
    ''' </summary>
    Private Sub Validate_Measurements(ByVal IED As cIEDIdentification, ByVal SCL_template As String, ByVal MCL As cMCLData)
        RaiseEvent StatusMessage(SECTION_MEASUREMENTS)

        If MCL.Measurements.Definitions.Length <> 0 Then
            CreateSection(SECTION_MEASUREMENTS)

            For Each MainLNi As cMeas_object In MCL.Measurements.Definitions
                ' A deadband held as an empty string is an error. Any other value is converted
                ' with Convert.ToInt32, which throws on text that is not a number, and 0 marks an
                ' instantaneous value.
                If TypeOf MainLNi.Deadband.Value Is String AndAlso DirectCast(MainLNi.Deadband.Value, String) Is String.Empty Then
                    AddLog(mType.ERROR, String.Format("{0} {1}", String.Format(ERROR_MEASUREMENTS_MISSING_DEADBAND, MainLNi.SCL_Name), MESSAGE_CONTACT_FILE_AUTHOR))
                ElseIf Convert.ToInt32(MainLNi.Deadband.Value) = 0 Then
                    'If it is not configurable, but only one value is retrieved as settable then its an instantaneous value. Cannot put a flag in the ICL
                    AddLog(mType.INFO, VALIDATION_MEAS_INSTANTANEOUS.Replace("%s", MainLNi.SCL_Name))
                End If

                If MainLNi.Range_min.Is_configurable OrElse MainLNi.Range_max.Is_configurable Then 'The values cannot be set. Just and indication (or not) in the ICL
                    'If (the value retrieved for RangeMIN is set and the value obtained for RangeMAX is set) AND (RangeMIN>RangeMAX) then
                    If MainLNi.Range_min.Value IsNot Nothing AndAlso
                            MainLNi.Range_max.Value IsNot Nothing AndAlso
                            CDbl(MainLNi.Range_min.Value) > CDbl(MainLNi.Range_max.Value) Then
                        ' Both values must be set, and they are compared as Double: a minimum of
                        ' 100 with a maximum of 10 gives this warning.
                        AddLog(mType.WARNING, VALIDATION_MEAS_BAD_RANGE.Replace("%s", MainLNi.SCL_Name))
                    End If
                End If
            Next

            CloseSection()
        End If
    End Sub
#End Region

#Region "Public Functions"

    Public Shared Function DecodeIPAddressAsUInt32(ByVal Address As String) As UInt32
        Dim Result As UInt32

        If Not String.IsNullOrEmpty(Address) Then
            Dim Bytes() As String = Address.Split("."c)
            ' The shifts are done on Long values, so the top octet does not overflow before the
            ' result is narrowed to UInt32.
            Result = CLng(Bytes(0)) << 24
            Result = Result + (CLng(Bytes(1)) << 16)
            Result = Result + (CLng(Bytes(2)) << 8)
            Result = Result + CDbl(Bytes(3))
        End If

        Return Result
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Starts the document as an Exceptions root carrying the title as its Name attribute. Sections
    ''' and their entries are added later by AddLog, and the root stays open until
    ''' FinaliseOutputFile.
    ''' </summary>
    Private Sub OpenOutputFile(ByVal ResultFilename As String, ByVal TestTitle As String)
        Dim settings As New XmlWriterSettings()
        settings.Indent = True
        settings.Encoding = New UpperCaseUTF8Encoding()
        settings.IndentChars = "    "

        m_ResultXmlWriter = XmlWriter.Create(ResultFilename, settings)
        m_ResultXmlWriter.WriteStartElement("Exceptions")
        m_ResultXmlWriter.WriteAttributeString("Name", TestTitle)
        ' Every write step is followed by a flush, so the file on disk keeps up with the entries
        ' logged so far.
        m_ResultXmlWriter.Flush()

    End Sub

    ''' <summary>
    ''' Writes a Summary holding the three counts inside the root, then closes the root and the
    ''' file. Every section has to be closed already, which each validator does at its end;
    ''' otherwise the first WriteEndElement would end that section rather than the Summary.
    ''' </summary>
    Private Sub FinaliseOutputFile()
        If m_ResultXmlWriter IsNot Nothing Then
            m_ResultXmlWriter.WriteStartElement("Summary")
            ' The integer counters are turned into element text by implicit conversion.
            m_ResultXmlWriter.WriteElementString("Errors", m_Counter_Errors)
            m_ResultXmlWriter.WriteElementString("Warnings", m_Counter_Warnings)
            m_ResultXmlWriter.WriteElementString("Informations", m_Counter_Informations)
            m_ResultXmlWriter.WriteEndElement()
            m_ResultXmlWriter.Flush()
            ' This second end element closes the Exceptions root that OpenOutputFile started.
            m_ResultXmlWriter.WriteEndElement()
            m_ResultXmlWriter.Flush()
            m_ResultXmlWriter.Close()
        End If
    End Sub

    ''' <summary>
    ''' Only the title is recorded here; the Section element itself is started by AddLog at the
    ''' first entry, and the CloseSection call ends any section a previous validator left open.
    ''' </summary>
    Private Sub CreateSection(ByVal SectionTitle As String)
        m_SectionTitle = SectionTitle

        'To ensure that sections that have no entries are not defined.
        CloseSection()
    End Sub

    ''' <summary>
    ''' Can be called when no section is open; it does nothing then, which lets each validator call
    ''' it unconditionally at its end.
    ''' </summary>
    Private Sub CloseSection()
        If m_SectionOpen Then
            m_ResultXmlWriter.WriteEndElement()
            m_ResultXmlWriter.Flush()
            m_SectionOpen = False
        End If
    End Sub

    ''' <summary>
    ''' Severity of a report entry; each value maps to a Category attribute text and to its own
    ''' counter.
    ''' </summary>
    Private Enum mType
        [ERROR] = 0
        WARNING = 1
        INFO = 2
    End Enum

    ''' <summary>
    ''' Writes an Exception element with a Category attribute and a Description child under the
    ''' current section. For example, the first warning after CreateSection(SECTION_SNTP) writes a
    ''' Section element titled with SECTION_SNTP, then the Exception inside it. Nothing is written
    ''' or counted while the writer is Nothing.
    ''' </summary>
    Private Sub AddLog(ByVal Type As mType, ByVal Description As String)
        If m_ResultXmlWriter IsNot Nothing Then
            ' The section element is opened lazily, at the first entry after CreateSection.
            If Not m_SectionOpen Then
                m_ResultXmlWriter.WriteStartElement("Section")
                m_ResultXmlWriter.WriteAttributeString("Title", m_SectionTitle)
                m_ResultXmlWriter.Flush()
                m_SectionOpen = True
            End If

            ' Each entry closes its own Exception element before returning, so the only element
            ' left open between calls is the Section.
            m_ResultXmlWriter.WriteStartElement("Exception")

            Select Case Type
                Case mType.ERROR
                    m_ResultXmlWriter.WriteAttributeString("Category", "ERROR")
                    m_Counter_Errors += 1
                Case mType.INFO
                    m_ResultXmlWriter.WriteAttributeString("Category", "INFORMATION")
                    m_Counter_Informations += 1
                Case mType.WARNING
                    m_Counter_Warnings += 1
                    m_ResultXmlWriter.WriteAttributeString("Category", "WARNING")
            End Select

            m_ResultXmlWriter.WriteElementString("Description", Description)
            m_ResultXmlWriter.WriteEndElement()
            m_ResultXmlWriter.Flush()
        End If
    End Sub

    ''' <summary>
    ''' Returns a clone, so the caller's IED is never changed.
    ''' </summary>
    Private Function Get_IED_details_based_on_SCL_template(ByVal Original_IED As cIEDIdentification, ByVal SCL_Template As String) As cIEDIdentification
        Dim selIED As cIEDIdentification = DirectCast(Original_IED.Clone, cIEDIdentification)

        If String.IsNullOrEmpty(SCL_Template) Then
            Return selIED
        Else
            ' The test is a case-sensitive EndsWith("ICD"), so a path ending in ".icd" keeps the
            ' clone of the caller's IED.
            If SCL_Template.EndsWith("ICD") Then
                Dim myStandardSCL As New cSCL(SCL_Template)
                Dim IED_summary As cIEDIdentification() = myStandardSCL.GenerateIEDSummary

                ' The first IED in the template's summary is used when there is at least one.
                If IED_summary.Length > 0 Then selIED = DirectCast(IED_summary(0).Clone, cIEDIdentification)
                Return selIED
            Else
                Return selIED
            End If

        End If

    End Function

    ''' <summary>
    ''' Depth-first search. A node whose FC matches returns True; a node with an empty FC is treated
    ''' as a container and its Nodes are searched; a node with a different non-empty FC is not
    ''' descended into. A Nothing array gives False.
    ''' </summary>
    Private Function Does_LN_contain_FC(ByRef LN_attribs() As cLogicalNode_contents, ByVal FC As String) As Boolean
        Dim result As Boolean = False

        If LN_attribs Is Nothing Then Return False

        For Each contentsI As cLogicalNode_contents In LN_attribs
            If String.Equals(contentsI.id.FC, FC) Then
                Return True
            Else
                ' The recursion runs only under nodes without an FC of their own.
                If String.IsNullOrEmpty(contentsI.id.FC) Then
                    result = Does_LN_contain_FC(contentsI.Nodes, FC)

                End If

            End If

            If result Then
                Exit For
            End If

        Next

        Return result

    End Function

    ''' <summary>
    ''' Applies two tests. First, the ASCII round trip must give back the same text: Encoding.ASCII
    ''' replaces non-ASCII characters with "?", so any such character makes the strings differ.
    ''' Second, every byte must lie between "!" and "z", or between space and "z" when spaces are
    ''' allowed, so "{", "|", "}", "~" and tabs are rejected. A null text throws from GetBytes; the
    ''' callers shown test for null or empty first.
    ''' </summary>
    Private Function IsASCIIString(ByVal text As String, ByVal spaceAllowed As Boolean) As Boolean
        Dim bytes() As Byte
        bytes = System.Text.Encoding.ASCII.GetBytes(text)
        Dim b As String = System.Text.Encoding.ASCII.GetString(bytes)

        Dim minBoundary As Byte = &H21 '!
        Dim maxBoundary As Byte = &H7A 'z

        If spaceAllowed Then
            minBoundary = &H20
        End If

        ' The round trip fails for any character outside ASCII.
        If Not String.Equals(text, b) Then Return False

        For Each c As Byte In bytes
            If c < minBoundary OrElse c > maxBoundary Then
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Returns 64 minus the length of the longest LD instance name, with 7 as the floor for that
    ''' length: a longest instance of 10 characters gives 54, and instances of 7 characters or fewer
    ''' give 57.
    ''' </summary>
    Public Shared Function GetIEDNameMaxLength(ByVal sclFilePath As String, ByVal iedName As String, ByVal apName As String) As Integer
        Try
            Dim lds As cLogicalDeviceID() = New cSCL(sclFilePath).GetLogicalDevices(iedName, apName)

            ' Starting at 7 means that templates whose instances are all short still get a limit
            ' of 57.
            Dim max As Integer = 7
            For Each ld As cLogicalDeviceID In lds
                If ld.Inst.Length > max Then
                    max = ld.Inst.Length
                End If
            Next

            Return 64 - max
        Catch ex As Exception
            ' After the message box the limit for a template without LD instances longer than 7
            ' characters is returned.
            cApplicationMessageBox.Show(ERROR_FATAL_OPEN_CONFIGURED_SCL, MessageBoxButtons.OK, MessageBoxIcon.Hand)
            Return 64 - 7

        End Try
    End Function

#End Region


End Class
