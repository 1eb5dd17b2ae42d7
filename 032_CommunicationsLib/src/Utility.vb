' Reads and switches the two configuration banks of a connected device over one of three
' transports: a Courier request queue, an FTP session or an IEC-103 link. Each of the three
' command classes stores the one transport passed to its constructor, and ExecuteAsync dispatches
' to the path for whichever transport is not Nothing. Courier and IEC-103 paths run as callback
' chains, where each response handler issues the next request, so the result is ready only when
' the chain calls CommandFinished, not when ExecuteAsync returns. FTP paths first move into the
' bank directory and then work on the bank files there. Results are read through properties after
' CommandFinished reports success or failure.
Option Explicit On

Imports c32cs_net_wrapper
Imports System.IO

''' <summary>
''' Collects four values, the active and inactive bank identifiers and versions, into BankDetails;
''' on any failure the missing keys are filled with the not-available text so readers can still
''' index them.
''' </summary>
Public Class cReadBankDetails
    Inherits cAsyncCommand
    ''' <summary>
    ''' Converted with CByte for Courier requests and CLng for IEC-103, so it must be a numeric
    ''' string; for Courier it must also fit in 0 to 255, or the conversion throws.
    ''' </summary>
    Public m_IEDAddress As String
    ''' <summary>
    ''' Only one of these three fields is set, by the constructor that was called; the others stay
    ''' Nothing and steer the dispatch in ExecuteAsync.
    ''' </summary>
    Private m_CourierInstance As cCourierInstance = Nothing
    Private m_FTPInstance As SimpleFTP.cFTP = Nothing
    Private m_IEC103Instance As cCS103 = Nothing

    Public Sub New(CourierInstance As cCourierInstance, ByVal IEDAddress As String)
        m_IEDAddress = IEDAddress
        m_CourierInstance = CourierInstance
    End Sub
    Public Sub New(FTPInstance As SimpleFTP.cFTP, ByVal IEDAddress As String)
        m_IEDAddress = IEDAddress
        m_FTPInstance = FTPInstance
    End Sub
    Public Sub New(IEC103Instance As cCS103, ByVal IEDAddress As String)
        m_IEDAddress = IEDAddress
        m_IEC103Instance = IEC103Instance
    End Sub
    Public Overrides Sub ExecuteAsync()
        ' A fresh dictionary on each run is required because every fill uses Dictionary.Add, which
        ' throws on a key left over from an earlier run.
        m_BankDetails = New Dictionary(Of cCommsCommand.DATA_TYPE, String)

        ' Transports are tried in the order Courier, FTP, IEC-103; with none set, all four keys
        ' get not-available and the command fails.
        If Not m_CourierInstance Is Nothing Then
            Read_bank_details_Courier()
        ElseIf m_FTPInstance IsNot Nothing Then
            Read_bank_details_FTP()
        ElseIf (Not m_IEC103Instance Is Nothing) Then
            Read_bank_details_IEC103()
        Else
            Raise_bank_details_event(True, My.Resources.Resources.VALUE_NOT_AVAILABLE, My.Resources.Resources.VALUE_NOT_AVAILABLE)
            Raise_bank_details_event(False, My.Resources.Resources.VALUE_NOT_AVAILABLE, My.Resources.Resources.VALUE_NOT_AVAILABLE)
            CommandFinished(False)
        End If
    End Sub

    ''' <summary>
    ''' Counts Courier responses in the current chain; four successes or any failure end the chain
    ''' and reset it.
    ''' </summary>
    Private m_BankDetailCounter As Integer = 0

    Private m_BankDetails As Dictionary(Of cCommsCommand.DATA_TYPE, String)
    ''' <summary>
    ''' Returns the live dictionary, which is replaced at each ExecuteAsync and is complete only
    ''' after CommandFinished.
    ''' </summary>
    Public ReadOnly Property BankDetails() As Dictionary(Of cCommsCommand.DATA_TYPE, String)
        Get
            Return m_BankDetails
        End Get
    End Property

#Region "Read Bank Details Courier"
    Private Sub Read_bank_details_Courier()
        ' The cell name is the routing key: C32CSResultHandler switches on it to decide which
        ' value arrived and which request to queue next.
        Dim readCell As New c32cs_std_read_cell("ActiveSCLFileID", CByte(m_IEDAddress), &H1910)
        AddHandler readCell.Response, AddressOf C32CSResultHandler
        m_CourierInstance.Courier.Add_request(readCell)
    End Sub
    ''' <summary>
    ''' Shared handler for the chain of cells &amp;H1910, &amp;H1911, &amp;H1920, &amp;H1921, read
    ''' strictly one after another because each success queues the next read.
    ''' </summary>
    Private Sub C32CSResultHandler(ByVal pOwner As Object, ByVal pData As c32cs_data, ByVal pResult As Boolean)
        Dim Value As New cdStdValue
        m_BankDetailCounter += 1

        ' Only a failed response with code 18 is treated as an abort; any other failed response
        ' ends the chain with not-available values, and a successful one continues the chain.
        If pResult = False AndAlso pData.c32cs_response_code = 18 Then
            m_IsAborted = True
            gMsgBox.MessageBox.Show(My.Resources.Resources.ERROR_BANK_DETAILS_FAIL & My.Resources.Resources.OperationAborted, My.Resources.Resources.ERROR_BANK_TITLE, gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Warning, gMsgBox.ButtonsLayout.Lines)
        End If

        ' Also true while m_IsAborted is still set, so a response that reports success is still
        ' handled as failed once the abort flag is raised.
        Dim ReadFailed As Boolean = m_IsAborted OrElse pResult = False

        ' Late-bound access to Name on the sender, which must be one of the four cells created in
        ' this class.
        Select Case pOwner.Name

            Case "ActiveSCLFileID"

                ' On failure, this key and every later key are filled with not-available, so the
                ' dictionary still holds all four entries when the command finishes.
                If ReadFailed Then
                    m_BankDetails.Add(cCommsCommand.DATA_TYPE.ACTIVE_SCLID, My.Resources.Resources.VALUE_NOT_AVAILABLE)
                    m_BankDetails.Add(cCommsCommand.DATA_TYPE.ACTIVE_SCLVERSION, My.Resources.Resources.VALUE_NOT_AVAILABLE)
                    m_BankDetails.Add(cCommsCommand.DATA_TYPE.INACTIVE_SCLID, My.Resources.Resources.VALUE_NOT_AVAILABLE)
                    m_BankDetails.Add(cCommsCommand.DATA_TYPE.INACTIVE_SCLVERSION, My.Resources.Resources.VALUE_NOT_AVAILABLE)
                Else
                    ' Stores the decoded value under enum value 0, then queues the active version
                    ' read with this same handler.
                    m_BankDetails.Add(CType(0, cCommsCommand.DATA_TYPE), CStr(Value.Decode_value(pData.Data)))
                    Dim readCellSCLFileVersion As New c32cs_std_read_cell("ActiveSCLFileVersion", CByte(m_IEDAddress), &H1911)
                    AddHandler readCellSCLFileVersion.Response, AddressOf C32CSResultHandler
                    m_CourierInstance.Courier.Add_request(readCellSCLFileVersion)
                End If

            ' Worked case: if this second read fails, the counter is 2, three not-available
            ' entries join the one stored earlier, giving four keys, and the chain finishes with
            ' False.
            Case "ActiveSCLFileVersion"
                If ReadFailed Then
                    m_BankDetails.Add(cCommsCommand.DATA_TYPE.ACTIVE_SCLVERSION, My.Resources.Resources.VALUE_NOT_AVAILABLE)
                    m_BankDetails.Add(cCommsCommand.DATA_TYPE.INACTIVE_SCLID, My.Resources.Resources.VALUE_NOT_AVAILABLE)
                    m_BankDetails.Add(cCommsCommand.DATA_TYPE.INACTIVE_SCLVERSION, My.Resources.Resources.VALUE_NOT_AVAILABLE)
                Else
                    m_BankDetails.Add(CType(1, cCommsCommand.DATA_TYPE), CStr(Value.Decode_value(pData.Data)))
                    Dim readCellSCLFileID As New c32cs_std_read_cell("InActiveSCLFileID", CByte(m_IEDAddress), &H1920)
                    AddHandler readCellSCLFileID.Response, AddressOf C32CSResultHandler
                    m_CourierInstance.Courier.Add_request(readCellSCLFileID)
                End If

            Case "InActiveSCLFileID"
                If ReadFailed Then
                    m_BankDetails.Add(cCommsCommand.DATA_TYPE.INACTIVE_SCLID, My.Resources.Resources.VALUE_NOT_AVAILABLE)
                    m_BankDetails.Add(cCommsCommand.DATA_TYPE.INACTIVE_SCLVERSION, My.Resources.Resources.VALUE_NOT_AVAILABLE)
                Else
                    m_BankDetails.Add(CType(2, cCommsCommand.DATA_TYPE), CStr(Value.Decode_value(pData.Data)))

                    Dim readCellSCLFileVersion As New c32cs_std_read_cell("InActiveSCLFileVersion", CByte(m_IEDAddress), &H1921)
                    AddHandler readCellSCLFileVersion.Response, AddressOf C32CSResultHandler
                    m_CourierInstance.Courier.Add_request(readCellSCLFileVersion)
                End If

            Case "InActiveSCLFileVersion"
                If ReadFailed Then
                    m_BankDetails.Add(cCommsCommand.DATA_TYPE.INACTIVE_SCLVERSION, My.Resources.Resources.VALUE_NOT_AVAILABLE)
                Else
                    ' Last link, so no further request is queued; on success the counter reaches 4
                    ' here and the command finishes with True.
                    m_BankDetails.Add(CType(3, cCommsCommand.DATA_TYPE), CStr(Value.Decode_value(pData.Data)))
                End If

        End Select

        ' Reset so the same object can run the chain again; a failed read finishes at once, without
        ' waiting for four responses.
        If m_BankDetailCounter >= 4 Or ReadFailed Then
            m_BankDetailCounter = 0
            CommandFinished(Not ReadFailed)
        End If
    End Sub
#End Region 'Read Bank Details Courier

#Region "Read Bank Details FTP"
    ''' <summary>
    ''' Reads both bank files from the device listing; a bank whose file is absent gets
    ''' not-available entries, and the command still finishes with True even if neither file is
    ''' found.
    ''' </summary>
    Private Sub Read_bank_details_FTP()
        Dim Active_read As Boolean = False
        Dim Inactive_read As Boolean = False

        ' Blocks the calling thread for one second before any FTP command is sent.
        System.Threading.Thread.Sleep(1000)
        ChDir_to_MCL_Banks()

        For Each FI As String In m_FTPInstance.DirShort(String.Empty)
            ' Only the listed name is uppercased, so the resource names must be upper case for a
            ' match.
            If String.Equals(FI.ToUpperInvariant, My.Resources.Mx70_ACTIVE_BANK) Then
                Read_bank_details_from_file(FI, True)
                Active_read = True
            ElseIf String.Equals(FI.ToUpperInvariant, My.Resources.Mx70_INACTIVE_BANK) Then
                Read_bank_details_from_file(FI, False)
                Inactive_read = True
            End If
        Next

        If Not Active_read Then
            Raise_bank_details_event(True, My.Resources.VALUE_NOT_AVAILABLE, My.Resources.VALUE_NOT_AVAILABLE)
        End If

        If Not Inactive_read Then
            Raise_bank_details_event(False, My.Resources.VALUE_NOT_AVAILABLE, My.Resources.VALUE_NOT_AVAILABLE)
        End If

        CommandFinished(True)
    End Sub
    Private Sub Read_bank_details_from_file(ByVal Filename As String, ByVal Active_bank_file As Boolean)
        ' Path.GetTempFileName creates an empty file at the returned path; it is deleted so the
        ' download starts with no file there.
        Dim fnTemp As String = Path.GetTempFileName

        If File.Exists(fnTemp) Then
            File.Delete(fnTemp)
        End If
        m_FTPInstance.GetFile(Filename, fnTemp)

        Dim MCB_Handler As New MCLLib.cMCB
        Dim IEDDetails As New SCLLib.cIEDIdentification
        Dim MCLData As New MCLLib.cMCLData

        ' On success the identifier and version are taken from MCLData.IEDDetails; the separate
        ' IEDDetails object passed in is not read afterwards.
        If MCB_Handler.DecodeMCLFromMCB(fnTemp, MCLData, IEDDetails) Then
            Raise_bank_details_event(Active_bank_file, MCLData.IEDDetails.SCLID, MCLData.IEDDetails.SCLVersion)
        Else
            Raise_bank_details_event(Active_bank_file, My.Resources.VALUE_NOT_AVAILABLE, My.Resources.VALUE_NOT_AVAILABLE)
        End If

        ' Removes the downloaded copy once its values have been stored.
        If File.Exists(fnTemp) Then
            File.Delete(fnTemp)
        End If
    End Sub
    Private Sub ChDir_to_MCL_Banks()
        Dim CurrentDir As String = m_FTPInstance.Pwd
        ' Only the current path is uppercased, so a match needs the resource value in upper case;
        ' if it matches, no directory change is made.
        If CurrentDir.ToUpperInvariant.EndsWith(My.Resources.Mx70_BANK_DIR) Then
            Exit Sub
        End If
        ' The relative path goes up one level and then down, so it reaches the bank directory only
        ' from a directory that shares its parent.
        m_FTPInstance.ChDir("../" & My.Resources.Mx70_BANK_DIR)
    End Sub
#End Region 'Read Bank Details FTP

#Region "Read Bank Details IEC-103"
    Public Sub Read_bank_details_IEC103()
        ' Clears any error text from a previous run before the asynchronous request starts.
        m_Err = String.Empty
        ' Starts a two-step chain: the active reply handler requests the inactive details, and the
        ' inactive handler ends the command.
        m_IEC103Instance.GetActiveBankDetails(CLng(m_IEDAddress), AddressOf Read_bank_details_IEC103_Active)
    End Sub

    Public Sub Read_bank_details_IEC103_Active(ByVal Result As cCS103.eResult, ByRef ID As String, ByRef Ver As String)
        ' Zero is handled as success; any other code shows a message, fills both banks with
        ' not-available and fails without asking for the inactive bank.
        If Result = 0 Then
            Raise_bank_details_event(True, ID, Ver)
            m_IEC103Instance.GetInactiveBankDetails(CLng(m_IEDAddress), AddressOf Read_bank_details_IEC103_InActive)
        Else
            IEC103_show_error(Result)
            Raise_bank_details_event(True, My.Resources.VALUE_NOT_AVAILABLE, My.Resources.VALUE_NOT_AVAILABLE)
            Raise_bank_details_event(False, My.Resources.VALUE_NOT_AVAILABLE, My.Resources.VALUE_NOT_AVAILABLE)
            CommandFinished(False)
        End If
    End Sub
    Private Sub Read_bank_details_IEC103_InActive(ByVal Result As cCS103.eResult, ByRef ID As String, ByRef Ver As String)
        ' Only the inactive entries are added here, because the active pair was stored by the
        ' first step.
        If Result = 0 Then
            Raise_bank_details_event(False, ID, Ver)
            CommandFinished(True)
        Else
            IEC103_show_error(Result)
            Raise_bank_details_event(False, My.Resources.VALUE_NOT_AVAILABLE, My.Resources.VALUE_NOT_AVAILABLE)
            CommandFinished(False)
        End If
    End Sub
    ''' <summary>
    ''' Maps a failure code to message text shown after a fixed prefix; an unlisted code shows the
    ''' prefix alone, and an abort also sets m_IsAborted.
    ''' </summary>
    Private Sub IEC103_show_error(ByVal Code As cCS103.eResult)
        Dim Msg As String = String.Empty
        If Code = cCS103.eResult.Failure_initialisation Then
            Msg = My.Resources.ERROR_FAILED_COMMS_INITIALISATION
        ElseIf Code = cCS103.eResult.Failure_Device_not_ready Then
            Msg = My.Resources.ERROR_DEV_NOT_READY
        ElseIf Code = cCS103.eResult.Failure_general Then
            Msg = My.Resources.VALUE_FAILURE
        ElseIf Code = cCS103.eResult.Failure_timeout Then
            Msg = My.Resources.ERROR_NO_RESPONSE
        ElseIf Code = cCS103.eResult.Operation_aborted Then
            Msg = My.Resources.OperationAborted
            m_IsAborted = True
        Else
            Msg = String.Empty
        End If
        gMsgBox.MessageBox.Show(My.Resources.ERROR_BANK_DETAILS_FAIL & Msg, My.Resources.ERROR_BANK_TITLE, gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Warning, gMsgBox.ButtonsLayout.Lines)
    End Sub
#End Region 'Read Bank Details IEC-103

    ''' <summary>
    ''' Adds an identifier and version pair under the active or inactive keys; since Dictionary.Add
    ''' throws on a duplicate key, each bank may be filled only once per run.
    ''' </summary>
    Private Sub Raise_bank_details_event(ByVal Active_bank As Boolean, ByVal ID As String, ByVal Ver As String)
        If Active_bank Then
            m_BankDetails.Add(cCommsCommand.DATA_TYPE.ACTIVE_SCLID, ID)
            m_BankDetails.Add(cCommsCommand.DATA_TYPE.ACTIVE_SCLVERSION, Ver)
        Else
            m_BankDetails.Add(cCommsCommand.DATA_TYPE.INACTIVE_SCLID, ID)
            m_BankDetails.Add(cCommsCommand.DATA_TYPE.INACTIVE_SCLVERSION, Ver)
        End If
    End Sub
End Class

''' <summary>
''' Reads a major and minor version number from the device; both stay 0 when no version can be
''' found.
''' </summary>
Public Class cReadMCLVersion
    Inherits cAsyncCommand
    Private m_IEDAddress As String
    Private m_FTPInstance As SimpleFTP.cFTP = Nothing
    Private m_IEC103Instance As cCS103 = Nothing
    Private m_MinorVersion As Byte = 0
    Private m_MajorVerison As Byte = 0

    Public Sub New(FTPInstance As SimpleFTP.cFTP, IEDAddress As String)
        m_IEDAddress = IEDAddress
        m_FTPInstance = FTPInstance
    End Sub

    Public Sub New(IEC103Instance As cCS103, IEDAddress As String)
        m_IEDAddress = IEDAddress
        m_IEC103Instance = IEC103Instance
    End Sub

    Public Overrides Sub ExecuteAsync()
        ' FTP is tried before IEC-103; this class has no Courier path.
        If Not (m_FTPInstance Is Nothing) Then
            Read_version_details_FTP()
        ElseIf Not (m_IEC103Instance Is Nothing) Then
            Read_version_details_IEC103()
        Else
            m_MajorVerison = 0
            m_MinorVersion = 0
            CommandFinished(False)
        End If
    End Sub

    Public ReadOnly Property MinorVersion As Byte
        Get
            MinorVersion = m_MinorVersion
        End Get
    End Property

    Public ReadOnly Property MajorVersion As Byte
        Get
            MajorVersion = m_MajorVerison
        End Get
    End Property

#Region "Read Version Details FTP"
    ''' <summary>
    ''' Uses the first listed file whose extension contains ICD and whose name has a lowercase v.
    ''' Example: a name ending in v2p5.icd yields the text 2p5, split on p into major 2 and minor 5.
    ''' </summary>
    Private Sub Read_version_details_FTP()
        System.Threading.Thread.Sleep(1000)
        ChDir_to_MCL_Banks()
        For Each FI As String In m_FTPInstance.DirShort(String.Empty)
            If Path.GetExtension(FI).ToUpperInvariant.Contains("ICD") Then
                ' The check is case-sensitive, so an uppercase V does not count; such a file
                ' resets both numbers and the scan moves on.
                If FI.Contains("v") Then
                    ' The last lowercase v is used, so any earlier v in the name does not affect
                    ' the result.
                    Dim firstIndexOfV As Integer = FI.LastIndexOf("v")
                    Dim indexOfICD As Integer = FI.ToUpperInvariant.IndexOf(".ICD")
                    ' The text between that v and .ICD must be two numbers from 0 to 255 joined by
                    ' p for the CByte conversions to succeed.
                    Dim versions As String() = FI.Substring(firstIndexOfV + 1, indexOfICD - firstIndexOfV - 1).Split("p"c)
                    m_MajorVerison = CByte(versions(0))
                    m_MinorVersion = CByte(versions(1))
                    CommandFinished(True)
                    Return
                Else
                    m_MajorVerison = 0
                    m_MinorVersion = 0
                End If
            End If
        Next
        ' Reached when no ICD file with a usable name is listed, so the command reports failure.
        m_MajorVerison = 0
        m_MinorVersion = 0
        CommandFinished(False)
    End Sub
    Private Sub ChDir_to_MCL_Banks()
        Dim CurrentDir As String = m_FTPInstance.Pwd
        If CurrentDir.ToUpperInvariant.EndsWith(My.Resources.Mx70_BANK_DIR) Then
            Exit Sub
        End If
        m_FTPInstance.ChDir("../" & My.Resources.Mx70_BANK_DIR)
    End Sub
#End Region 'Read Version Details FTP

#Region "Read Version Details IEC-103"
    Private Sub Read_version_details_IEC103()
        m_IEC103Instance.GetMCLVersion(CLng(m_IEDAddress), AddressOf Read_version_details_IEC103_handler)
    End Sub
    Private Sub Read_version_details_IEC103_handler(Result As cCS103.eResult, Version As String)
        If Result = 0 Then
            ' Strips uppercase V from both ends and splits on dots; for example V1.3 gives major 1
            ' and minor 3.
            Dim Version_str() As String = Version.Trim("V"c).Split("."c)
            m_MajorVerison = CByte(Version_str(0))
            m_MinorVersion = CByte(Version_str(1))
            CommandFinished(True)
        Else
            m_MajorVerison = 0
            m_MinorVersion = 0
            CommandFinished(False)

            ' The error text is chosen only after CommandFinished has been called; this path shows
            ' no message box and only stores the text in m_Err.
            If Result = cCS103.eResult.Failure_Device_not_ready Then
                m_Err = My.Resources.ERROR_DEV_NOT_READY
            ElseIf Result = cCS103.eResult.Failure_timeout Then
                m_Err = My.Resources.ERROR_NO_RESPONSE
            ElseIf Result = cCS103.eResult.Failure_initialisation Then
                m_Err = My.Resources.ERROR_FAILED_COMMS_INITIALISATION
            ElseIf Result = cCS103.eResult.Operation_aborted Then
                m_Err = My.Resources.OperationAborted
                m_IsAborted = True
            Else
                m_Err = My.Resources.VALUE_FAILURE
            End If
        End If
    End Sub
#End Region 'Read Version Details IEC-103
End Class

''' <summary>
''' Swaps which bank is active, either by writing a device cell, by renaming the two bank files over
''' FTP, or by one IEC-103 request.
''' </summary>
Public Class cSwitchBank
    Inherits cAsyncCommand
    Dim m_IEDAddress As String = String.Empty
    Private m_CourierInstance As cCourierInstance = Nothing
    Private m_FTPInstance As SimpleFTP.cFTP = Nothing
    Private m_IEC103Instance As cCS103 = Nothing

    Public Sub New(CourierInstance As cCourierInstance, ByVal IEDAddress As String)
        m_IEDAddress = IEDAddress
        m_CourierInstance = CourierInstance
    End Sub
    Public Sub New(FTPInstance As SimpleFTP.cFTP, ByVal IEDAddress As String)
        m_IEDAddress = IEDAddress
        m_FTPInstance = FTPInstance
    End Sub
    Public Sub New(IEC103Instance As cCS103, ByVal IEDAddress As String)
        m_IEDAddress = IEDAddress
        m_IEC103Instance = IEC103Instance
    End Sub
    Public Overrides Sub ExecuteAsync()
        ' Transports are tried in the order Courier, IEC-103, FTP.
        If Not m_CourierInstance Is Nothing Then
            Switch_Banks_Courier()
        ElseIf Not m_IEC103Instance Is Nothing Then
            Switch_Banks_IEC103()
        ElseIf Not m_FTPInstance Is Nothing Then
            Switch_Banks_FTP()
        Else
            CommandFinished(False)
        End If

    End Sub
    Private Sub Switch_Banks_Courier()
        ' Reads the limits of cell &H1905 first, because the write in the handler encodes its
        ' value using those limits.
        Dim SwitchLimitsCell As New c32cs_std_read_cell_limits("SwitchBankLimits", CByte(m_IEDAddress), &H1905)
        AddHandler SwitchLimitsCell.Response, AddressOf C32CSResultHandler
        m_CourierInstance.Courier.Add_request(SwitchLimitsCell)

    End Sub
    Private Sub C32CSResultHandler(ByVal pOwner As Object, ByVal pData As c32cs_data, ByVal pResult As Boolean)
        ' Every response, successful or not, is delayed by half a second on the thread that
        ' delivers it.
        System.Threading.Thread.Sleep(500)

        If pResult = True Then
            Dim outputValue As New cdStdValue
            Select Case pOwner.Name
                Case "SwitchBankLimits"
                    Dim inputValue As New ceStdValue
                    ' Encodes the value 1 against the first element of the returned list, which
                    ' must be a byte array, and writes it back to the same cell &H1905.
                    Dim writeCell As New c32cs_std_write_cell("SwitchBank", CByte(m_IEDAddress), &H1905, inputValue.Encode_value(CType(CType(pData.Data, ArrayList)(0), Byte()), 1))
                    AddHandler writeCell.Response, AddressOf C32CSResultHandler
                    m_CourierInstance.Courier.Add_request(writeCell)
                ' The write response ends the command; for this name only the success flag is
                ' passed on.
                Case "SwitchBank"
                    CommandFinished(pResult)
            End Select
        Else
            ' Code 18 is reported as an abort and sets m_IsAborted; any other failed read or write
            ' shows the general switch failure, and both finish with False.
            If pData.c32cs_response_code = 18 Then
                gMsgBox.MessageBox.Show(My.Resources.OperationAborted, My.Resources.ERROR_SWITCH_BANK_TITLE, gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Warning, gMsgBox.ButtonsLayout.Lines)
                m_IsAborted = True
            Else
                gMsgBox.MessageBox.Show(My.Resources.ERROR_CONFIGURATION_FAILED & My.Resources.ERROR_UNABLE_TO_SWITCH_BANKS, My.Resources.ERROR_SWITCH_BANK_TITLE, gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Warning, gMsgBox.ButtonsLayout.Lines)
            End If
            CommandFinished(pResult)
        End If
    End Sub

#Region "Switch Bank FTP"
    Private Sub Switch_Banks_FTP()
        ' The renames run on a new thread, so ExecuteAsync returns at once and CommandFinished is
        ' called from that thread.
        Dim Thread As System.Threading.Thread = New System.Threading.Thread(AddressOf task_Switch_Banks_FTP)
        Thread.Start()
    End Sub
    ''' <summary>
    ''' Swaps the bank files in two stages because renaming one file directly to the other's name
    ''' would collide with the file still holding it. With both present, the active file becomes
    ''' .AMF and the inactive becomes .IMF, then the .AMF file takes the inactive name and the .IMF
    ''' file takes the active name.
    ''' </summary>
    Private Sub task_Switch_Banks_FTP()
        System.Threading.Thread.Sleep(500)
        Dim ActiveBank As String = String.Empty
        Dim InactiveBank As String = String.Empty
        Try
            ChDir_to_MCL_Banks()

            For Each FI As String In m_FTPInstance.DirShort(String.Empty)
                If String.Equals(FI.ToUpperInvariant, My.Resources.Mx70_ACTIVE_BANK) Then
                    ActiveBank = Path.ChangeExtension(FI, "AMF")
                    m_FTPInstance.Rename(FI, ActiveBank)
                ElseIf String.Equals(FI.ToUpperInvariant, My.Resources.Mx70_INACTIVE_BANK) Then
                    InactiveBank = Path.ChangeExtension(FI, "IMF")
                    m_FTPInstance.Rename(FI, InactiveBank)
                End If

                ' Stops scanning once both files are found and renamed.
                If Not String.IsNullOrEmpty(ActiveBank) AndAlso Not String.IsNullOrEmpty(InactiveBank) Then
                    Exit For
                End If
            Next

            ' Fails only when neither file was found; with just one found, that file alone takes
            ' the other bank's name and the switch reports success.
            If String.IsNullOrEmpty(ActiveBank) AndAlso String.IsNullOrEmpty(InactiveBank) Then
                CommandFinished(False)
            Else
                If Not String.IsNullOrEmpty(ActiveBank) Then
                    m_FTPInstance.Rename(ActiveBank, My.Resources.Mx70_INACTIVE_BANK)
                End If
                If Not String.IsNullOrEmpty(InactiveBank) Then
                    m_FTPInstance.Rename(InactiveBank, My.Resources.Mx70_ACTIVE_BANK)
                End If
                CommandFinished(True)
            End If
        Catch
            gMsgBox.MessageBox.Show(My.Resources.ERROR_CONFIGURATION_FAILED & My.Resources.ERROR_UNABLE_TO_SWITCH_BANKS, My.Resources.ERROR_SWITCH_BANK_TITLE, gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Warning, gMsgBox.ButtonsLayout.Lines)
            CommandFinished(False)
        End Try
    End Sub
    Private Sub ChDir_to_MCL_Banks()
        Dim CurrentDir As String = m_FTPInstance.Pwd
        If CurrentDir.ToUpperInvariant.EndsWith(My.Resources.Mx70_BANK_DIR) Then
            Exit Sub
        End If
        m_FTPInstance.ChDir("../" & My.Resources.Mx70_BANK_DIR)
    End Sub
#End Region 'Switch Bank FTP

#Region "Switch Bank IEC-103"
    Private Sub Switch_Banks_IEC103()
        m_IEC103Instance.SwitchBanks(CLng(m_IEDAddress), AddressOf Switch_Banks_IEC103_handler)
    End Sub
    Private Sub Switch_Banks_IEC103_handler(ByVal Result As cCS103.eResult)
        ' Only eResult.Success counts as success; every other code shows a message and fails.
        Dim Success As Boolean = CBool(IIf(Result = cCS103.eResult.Success, True, False))

        If Success = False Then
            Dim errStr As String = String.Empty
            If Result = cCS103.eResult.Failure_Device_not_ready Then
                errStr = My.Resources.ERROR_DEV_NOT_READY
            ElseIf Result = cCS103.eResult.Failure_timeout Then
                errStr = My.Resources.ERROR_NO_RESPONSE
            ElseIf Result = cCS103.eResult.Failure_initialisation Then
                errStr = My.Resources.ERROR_FAILED_COMMS_INITIALISATION
            ElseIf Result = cCS103.eResult.Operation_aborted Then
                ' An abort also sets m_IsAborted, in addition to showing the message.
                errStr = My.Resources.OperationAborted
                m_IsAborted = True
            Else
                ' Codes not listed above fall back to the general switch-failure text.
                errStr = My.Resources.ERROR_UNABLE_TO_SWITCH_BANKS
            End If
            gMsgBox.MessageBox.Show(My.Resources.ERROR_CONFIGURATION_FAILED & errStr, My.Resources.ERROR_SWITCH_BANK_TITLE, gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Warning, gMsgBox.ButtonsLayout.Lines)
        End If

        CommandFinished(Success)
    End Sub
#End Region 'Switch Bank IEC-103

End Class
