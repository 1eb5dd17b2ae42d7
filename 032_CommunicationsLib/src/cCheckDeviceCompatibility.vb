' Works out which IEC 61850 mode a device supports for the chosen file type, over whichever
' transport a constructor supplied: Courier, FTP or the cCS103 object. ExecuteAsync picks one
' path, and that path ends in a single CommandFinished call, either directly or from the last
' callback in its chain. The Courier path may send a second read after the domain list. The cCS103
' path chains up to four requests, and each handler either starts the next one or finishes. Each
' path clears DeviceMode and the two flags when its first answer arrives (FTP clears them at
' once), and callers read them after completion.
Imports c32cs_net_wrapper
Imports c32cs_net_wrapper.c32cs
Imports CommunicationsLib.cCommsCommand

Public Class cCheckDeviceCompatibility
    Inherits cAsyncCommand

    ''' <summary>
    ''' cCS103 software versions at or above this value go on to the IEC group check. Lower numeric
    ''' versions finish with success and leave DeviceMode as Unknown.
    ''' </summary>
    Private Const MCL_SUPPORTED_MIN_SOFTWARE_VERSION As Integer = 610
    ''' <summary>
    ''' Versions at or above this value are asked for their device mode. A version from 610 to 659
    ''' that passes both enable checks becomes IEC61850Ed1Only. For example, 650 passes 610, fails
    ''' 660, and so ends as Ed1Only.
    ''' </summary>
    Private Const CID_SUPPORTED_MIN_SOFTWARE_VERSION As Integer = 660          'Engg Specs ID : 8301

    Private m_IEDAddress As String = String.Empty
    Private m_FileType As FILE_TYPE

    Private m_CourierInstance As cCourierInstance = Nothing
    Private m_IEC103Instance As cCS103 = Nothing
    Private m_FTPInstance As SimpleFTP.cFTP = Nothing
    ''' <summary>
    ''' Parsed in GetSoftwareVersionResult and read again two callbacks later in
    ''' IsGeneralEnableUserEnabledResult, so that stage depends on the value kept here.
    ''' </summary>
    Private m_IEC103SoftwareVersion As Integer = 0

    ''' <summary>
    ''' Unknown is both the starting value and the value left whenever no stage decides a mode.
    ''' </summary>
    Private m_DeviceMode As cCS103.DeviceModeEnum = cCS103.DeviceModeEnum.Unknown

    ''' <summary>
    ''' Set only by the cCS103 path; the Courier and FTP paths only clear these flags.
    ''' </summary>
    Private m_IsFunctionGroupIECDisabled As Boolean
    Private m_IsGeneralEnableUserSetToNo As Boolean

#Region "Constructors"

    ''' <summary>
    ''' Each constructor stores exactly one transport, and ExecuteAsync chooses its path by which
    ''' transport field is not Nothing.
    ''' </summary>
    Public Sub New(ByVal CourierInstance As cCourierInstance, ByVal IEDAddress As String, FileType As FILE_TYPE)
        Me.m_IEDAddress = IEDAddress
        Me.m_CourierInstance = CourierInstance
        Me.m_FileType = FileType
    End Sub

    Public Sub New(ByVal FTPInstance As SimpleFTP.cFTP, ByVal IEDAddress As String, FileType As FILE_TYPE)
        Me.m_IEDAddress = IEDAddress
        Me.m_FTPInstance = FTPInstance
        Me.m_FileType = FileType
    End Sub

    ''' <summary>
    ''' Leaves m_FileType at its default, because the cCS103 path never reads it.
    ''' </summary>
    Public Sub New(ByVal IEC103Instance As cCS103, ByVal IEDAddress As String)
        Me.m_IEDAddress = IEDAddress
        Me.m_IEC103Instance = IEC103Instance
    End Sub

#End Region

    ''' <summary>
    ''' Transports are tested in the order Courier, FTP, cCS103. With none set, the command fails at
    ''' once with mode Unknown.
    ''' </summary>
    Public Overrides Sub ExecuteAsync()
        If Not (Me.m_CourierInstance Is Nothing) Then
            Check_compatibility_Courier()
        ElseIf Not (Me.m_FTPInstance Is Nothing) Then
            Check_compatibility_FTP()
        ElseIf Not (Me.m_IEC103Instance Is Nothing) Then
            Check_compatibility_IEC103()
        Else
            m_DeviceMode = cCS103.DeviceModeEnum.Unknown
            Me.CommandFinished(False)
        End If
    End Sub

    Public ReadOnly Property DeviceMode As cCS103.DeviceModeEnum
        Get
            Return m_DeviceMode
        End Get
    End Property

    Public ReadOnly Property IsFunctionGroupIECDisabledMode As Boolean
        Get
            Return m_IsFunctionGroupIECDisabled
        End Get
    End Property

    Public ReadOnly Property IsGeneralEnableUserSetToNo As Boolean
        Get
            Return m_IsGeneralEnableUserSetToNo
        End Get
    End Property

#Region "Courier"
    ''' <summary>
    ''' Asks for the supported domain list; the answer arrives in Courier_OperationCallBack.
    ''' </summary>
    Private Sub Check_compatibility_Courier()
        Dim msg As New c32cs_Block_transfer_get_supported_domains("CompatiableDomainTest", Me.m_IEDAddress)
        AddHandler msg.Response, New c32cs.Ic32cs_Request.ResponseEventHandler(AddressOf Courier_OperationCallBack)
        m_CourierInstance.Courier.Add_request(msg)
    End Sub

    Private Sub Courier_OperationCallBack(ByVal Owner As Object, ByVal pData As c32cs_data, ByVal Result As Boolean)
        m_DeviceMode = cCS103.DeviceModeEnum.Unknown
        m_IsFunctionGroupIECDisabled = False
        m_IsGeneralEnableUserSetToNo = False
        ' Response code 18 is recorded as an abort before Result is checked, so the abort flag is
        ' set whatever Result says.
        If pData.c32cs_response_code = 18 Then
            m_IsAborted = True
        End If
        If Result = False Then
            Me.CommandFinished(Result)
            Return
        End If

        ' The file type's domain number is used as an index into the returned list.
        Dim cellAddress As Integer = GetCourierDomain(Me.m_FileType)
        Dim domainList As List(Of String) = DirectCast(pData.Data, List(Of String))
        ' A missing or empty list still finishes with Result (True here), but the mode stays
        ' Unknown.
        If domainList Is Nothing OrElse domainList.Count = 0 Then
            Me.CommandFinished(Result)
            Return
        End If

        If cellAddress < domainList.Count Then
            ' An entry starting with "Not Available" means the requested domain is unsupported;
            ' the command finishes without setting a mode.
            If domainList(cellAddress).ToString.StartsWith("Not Available") Then
                Me.CommandFinished(Result)
                Return
            End If

            ' When the Ed2 domain entry is present, the edition is read from the device. Otherwise
            ' the mode simply follows the requested file type.
            If IsRequiredToCheckIec61850Mode(domainList) Then
                ' found IEC61850 Edition
                Dim cmd As New c32cs_std_read_cell("CompatiableDomainTest2", m_IEDAddress, 21)
                AddHandler cmd.Response, New c32cs.Ic32cs_Request.ResponseEventHandler(AddressOf IEC61850EditionObtained)
                m_CourierInstance.Courier.Add_request(cmd)
            Else
                If (Me.m_FileType = FILE_TYPE.Ed1MCL) Then
                    m_DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed1
                ElseIf (Me.m_FileType = FILE_TYPE.Ed2CCID) Then
                    m_DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed2
                End If
                Me.CommandFinished(Result)
            End If
            ' Returning here keeps the final CommandFinished from running a second time.
            Return
        Else
            ' The requested index lies past the list. For an Ed2 request, the code falls back to
            ' the Ed1 domain, and an available Ed1 entry gives IEC61850Ed1Only. If the Ed1 index
            ' is also past the list, the mode stays Unknown.
            If Me.m_FileType = FILE_TYPE.Ed2CCID Then
                Dim ed1Cellid As Integer = GetCourierDomain(FILE_TYPE.Ed1MCL)
                If ed1Cellid < domainList.Count Then
                    If domainList(ed1Cellid).ToString.StartsWith("Not Available") Then
                        Me.CommandFinished(Result)
                        Return
                    Else
                        m_DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed1Only
                    End If
                End If
            End If
        End If

        Me.CommandFinished(Result)
    End Sub

    ''' <summary>
    ''' Returns True only when the Ed2 domain index lies inside the list and its entry does not
    ''' start with "Not Available".
    ''' </summary>
    Private Function IsRequiredToCheckIec61850Mode(ByVal supportedDomains As List(Of String))
        Dim ed2Cellid = GetCourierDomain(FILE_TYPE.Ed2CCID)
        If ed2Cellid < supportedDomains.Count() Then
            If supportedDomains(ed2Cellid).ToString.StartsWith("Not Available") Then
                Return False                ' cell is not available
            Else
                Return True
            End If
        End If
        Return False                        'cell not found
    End Function

    Private Sub IEC61850EditionObtained(ByVal Owner As Object, ByVal pData As c32cs_data, ByVal Result As Boolean)
        If Result = False Then
            Me.CommandFinished(Result)
            Return
        End If
        Dim dataCnv As cdStdValue = New cdStdValue
        Dim iec61850edition As Integer = dataCnv.Decode_value(pData.Data)

        ' Edition values other than 1 or 2 leave the mode Unknown, but the command still finishes
        ' with Result.
        If iec61850edition = 1 Then
            m_DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed1
        ElseIf iec61850edition = 2 Then
            m_DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed2
        End If
        Me.CommandFinished(Result)

    End Sub

#End Region

#Region "FTP"
    ''' <summary>
    ''' Success is always reported here. The mode is set only if some listing entry has a .ICD
    ''' extension in any letter case, and the first such entry decides.
    ''' </summary>
    Private Sub Check_compatibility_FTP()
        m_DeviceMode = cCS103.DeviceModeEnum.Unknown
        m_IsFunctionGroupIECDisabled = False
        m_IsGeneralEnableUserSetToNo = False
        ChDir_to_MCL_Banks()
        Dim FtpMCLs() As String = m_FTPInstance.DirShort("")
        For Each File As String In FtpMCLs
            If IO.Path.GetExtension(File).ToUpper.Equals(".ICD") Then
                If (Me.m_FileType = FILE_TYPE.Ed1MCL) Then
                    m_DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed1
                ElseIf (Me.m_FileType = FILE_TYPE.Ed2CCID) Then
                    m_DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed2
                End If
                Exit For
            End If
        Next
        Me.CommandFinished(True)
    End Sub

    ''' <summary>
    ''' Does nothing if the current directory already ends with the bank directory name. Otherwise
    ''' it moves to a sibling directory of that name.
    ''' </summary>
    Private Sub ChDir_to_MCL_Banks()
        Dim Cur_dir As String
        Cur_dir = m_FTPInstance.Pwd()

        If Cur_dir.ToUpperInvariant.EndsWith(My.Resources.Mx70_BANK_DIR) Then Return

        m_FTPInstance.ChDir("../" & My.Resources.Mx70_BANK_DIR)
    End Sub
#End Region

#Region "IEC103"

    ''' <summary>
    ''' Starts the chain: software version, then IEC group enabled, then general enable user, then
    ''' device mode.
    ''' </summary>
    Private Sub Check_compatibility_IEC103()
        Me.m_IEC103Instance.GetSoftwareVersion(Me.m_IEDAddress, AddressOf GetSoftwareVersionResult)
    End Sub

    Private Sub GetSoftwareVersionResult(Result As cCS103.eResult, SoftwareVersion As String)
        m_DeviceMode = cCS103.DeviceModeEnum.Unknown
        m_IsFunctionGroupIECDisabled = False
        m_IsGeneralEnableUserSetToNo = False
        m_IEC103SoftwareVersion = 0
        If Result = cCS103.eResult.Success Then
            ' Valdazo Softwares version are numeric only.
            If (Integer.TryParse(SoftwareVersion.Trim(), m_IEC103SoftwareVersion)) Then
                If (m_IEC103SoftwareVersion >= MCL_SUPPORTED_MIN_SOFTWARE_VERSION) Then
                    Me.m_IEC103Instance.IsIECGroupEnabled(Me.m_IEDAddress, AddressOf IsIECGroupEnabledResult)
                Else
                    Me.CommandFinished(Result = cCS103.eResult.Success)
                End If
            Else
                ' SOFTWARE VERSION is non numeric. Allow MCL upload
                Me.CommandFinished(Result = cCS103.eResult.Success)
            End If
        ElseIf Result = cCS103.eResult.Failure_timeout Then
            ' Timeout, initialisation failure and abort each store their own message in m_Err and
            ' finish with False.
            m_Err = My.Resources.ERROR_NO_RESPONSE
            Me.CommandFinished(Result = cCS103.eResult.Success)
        ElseIf Result = cCS103.eResult.Failure_initialisation Then
            m_Err = My.Resources.ERROR_FAILED_COMMS_INITIALISATION
            Me.CommandFinished(Result = cCS103.eResult.Success)
        ElseIf Result = cCS103.eResult.Operation_aborted Then
            m_Err = My.Resources.OperationAborted
            m_IsAborted = True
            Me.CommandFinished(Result = cCS103.eResult.Success)
        Else
            ' Any other result finishes with False and leaves m_Err unchanged.
            Me.CommandFinished(Result = cCS103.eResult.Success)
            Return
        End If
    End Sub

    ''' <summary>
    ''' An enabled group moves on to the next check. A disabled group sets its flag and finishes
    ''' with success. A failed query finishes with False.
    ''' </summary>
    Private Sub IsIECGroupEnabledResult(Result As cCS103.eResult, isEnabled As Boolean)
        If Result = cCS103.eResult.Success Then
            If isEnabled = True Then
                Me.m_IEC103Instance.IsGeneralEnableUserEnabled(Me.m_IEDAddress, AddressOf IsGeneralEnableUserEnabledResult)
                Return
            Else
                m_IsFunctionGroupIECDisabled = True
            End If
        End If
        Me.CommandFinished(Result = cCS103.eResult.Success)
    End Sub

    ''' <summary>
    ''' Enabled with version 660 or higher asks for the device mode. Enabled with a version from 610
    ''' to 659 gives IEC61850Ed1Only. Disabled sets IsGeneralEnableUserSetToNo.
    ''' </summary>
    Private Sub IsGeneralEnableUserEnabledResult(Result As cCS103.eResult, isEnabled As Boolean)
        If Result = cCS103.eResult.Success Then
            If isEnabled = True Then
                If (m_IEC103SoftwareVersion >= CID_SUPPORTED_MIN_SOFTWARE_VERSION) Then
                    Me.m_IEC103Instance.GetDeviceMode(Me.m_IEDAddress, AddressOf GetDeviceModeResult)
                    Return
                Else
                    m_DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed1Only
                End If
            Else
                m_IsGeneralEnableUserSetToNo = True
            End If
        End If
        Me.CommandFinished(Result = cCS103.eResult.Success)
    End Sub

    ''' <summary>
    ''' Only Ed1, Ed2 and IEC60870_5_104 are copied. Any other reported mode leaves Unknown, and
    ''' success still finishes as True.
    ''' </summary>
    Private Sub GetDeviceModeResult(Result As cCS103.eResult, mode As cCS103.DeviceModeEnum)

        If Result = cCS103.eResult.Success Then
            If (mode = cCS103.DeviceModeEnum.IEC61850Ed1) Then
                m_DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed1
            ElseIf (mode = cCS103.DeviceModeEnum.IEC61850Ed2) Then
                m_DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed2
            ElseIf mode = cCS103.DeviceModeEnum.IEC60870_5_104 Then
                m_DeviceMode = cCS103.DeviceModeEnum.IEC60870_5_104
            End If
        End If
        Me.CommandFinished(Result = cCS103.eResult.Success)
    End Sub


#End Region


End Class
