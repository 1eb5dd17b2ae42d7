Imports System.Threading
Imports System.Runtime.InteropServices
Imports C32CSLib

Public MustInherit Class c32cs_std_read_write

    ''' <summary>
    ''' Holds the last &amp;HBF03 value decoded after a successful change. Only
    ''' SetSettingTransferCellValue writes it.
    ''' </summary>
    Private m_storedSettingTransferCellValue As Integer
    ''' <summary>
    ''' Every read, write and change wrapper overwrites this with the final engine status, and most
    ''' callers test it rather than the Boolean result. Read it immediately after the call it
    ''' belongs to. 0 and 1 are the success codes throughout.
    ''' </summary>
    Protected mLast_Status As Long

    '************************************************************************************************************************
    Protected Function EnterPassword(ByRef pEngine As C32, ByVal relayAddress As Byte, ByVal passwordAccepted As Boolean) As Long

        ' Handles a password challenge on relayAddress. It sets the setting transfer cell &HBF03
        ' to 0 when it holds another value, reads the device identity cells shown by the prompts,
        ' and logs in according to the cyber security version. It then writes the transfer value
        ' back. It returns the login status: 0 or 1 on success, 18 on cancel or setup failure.
        Dim Return_code As Long = 0
        Dim Return_code2 As Long = 0
        Dim settingTransferReplaced As Boolean = False
        Dim settingTransferDefaultValue As UInt16 = 0
        Dim settingTransferValue As UInt16 = 0


        ' Turn Setting Transfer off to ignore Transfer Range
        Return_code2 = GetSettingTransferCellValue(pEngine, relayAddress, settingTransferValue)
        ' Status 1 counts as a successful change here, as it does across this class. Only then is
        ' the transfer value restored afterwards.
        If Return_code2 = 0 Then
            If settingTransferValue <> settingTransferDefaultValue Then
                Return_code2 = SetSettingTransferCellValue(pEngine, relayAddress, settingTransferDefaultValue)
                If Return_code2 = 0 Or Return_code2 = 1 Then
                    settingTransferReplaced = True
                End If
            End If
        End If


        ' Cyber Security related cell values retrieval
        Dim cyberSecurityColumnRef As Byte = GetMenuCellValue(pEngine, relayAddress, MenuCells.CyberSecurityColumnRefMenuCell)

        ' DeviceInfo is passed to every prompt and to the accepted callback. Each text field is
        ' empty when its cell is missing or is not type 24.
        Dim device As New DeviceInfo
        device.description = GetTextCellValue(pEngine, relayAddress, MenuCells.DescriptionMenuCell)
        device.plantReference = GetTextCellValue(pEngine, relayAddress, MenuCells.PlantReferenceMenuCell)
        device.modelNumber = GetTextCellValue(pEngine, relayAddress, MenuCells.ModelNumberMenuCell)
        device.serialNumber = GetTextCellValue(pEngine, relayAddress, MenuCells.SerialNumberMenuCell)
        device.softwareReference = GetTextCellValue(pEngine, relayAddress, MenuCells.SoftwareReferenceMenuCell)
        device.doesCyberSecurityFeatureCellExist = DoesCellExist(pEngine, relayAddress, MenuCells.CyberSecurityFeatureMenuCell)


        If (device.doesCyberSecurityFeatureCellExist = 1) Then
            ' The banner is row &H01 of the CS column. For example, a column reference of &H25
            ' gives &H2501. The rows &H11, &H12 and &H21 + index used below follow the same
            ' pattern.
            device.relayBanner = GetTextCellValue(pEngine, relayAddress, (CInt(cyberSecurityColumnRef) << 8) Or &H1)
        Else
            ' not IS4 (IS3?)
            device.doesPasswordControlCellExist = DoesCellExist(pEngine, relayAddress, MenuCells.PasswordControlMenuCell)
        End If


        Dim versionCS As Integer = 0
        ' ExtractCSVersion returns 273 when the version cell does not exist and 18 on other read
        ' errors. Both take the Else branch to the legacy password. A status of 0 with a cell that
        ' is not type 36 leaves versionCS at 0, which also lands on the legacy case.
        Return_code2 = ExtractCSVersion(pEngine, relayAddress, versionCS)
        If (Return_code2 = 0) Then

            ' The versions map as follows: 0 sends a plain password to &H2; 1 sends a hashed
            ' password only; 2 sends a username plus a hashed password of up to 16 characters; 3
            ' and above use the Ed3 variant.
            Select Case (versionCS)

                Case 0
                    ' Legacy model: Cyber Security not supported, Password used as is.

                    Return_code = EnterNonCyberSecurityPassword(pEngine, relayAddress, device, passwordAccepted)

                Case 1
                    ' Cybersecurity model, Password Only used. Password is hash encrypted

                    Return_code = EnterCyberSecurityPassword(pEngine, relayAddress, device, passwordAccepted, cyberSecurityColumnRef)

                Case 2
                    ' Cybersecurity model: login and password, 16 characters.

                    Return_code = EnterCyberSecurityBrickIntegratedLoginAndPassword(pEngine, relayAddress, device, passwordAccepted, cyberSecurityColumnRef)

                Case Else
                    ' Cybersecurity model: login and password, 32 characters. ED3 version.

                    Return_code = EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3(pEngine, relayAddress, device, passwordAccepted, cyberSecurityColumnRef)

            End Select

        Else
            ' assume non Cyber Security for errors when determining CS version.

            Return_code = EnterNonCyberSecurityPassword(pEngine, relayAddress, device, passwordAccepted)

        End If

        ' The transfer value is written back only when this call changed it, whatever the login
        ' outcome. The status of that write is not returned.
        If (settingTransferReplaced) Then
            Return_code2 = SetSettingTransferCellValue(pEngine, relayAddress, settingTransferValue)
        End If

        EnterPassword = Return_code

    End Function

    '************************************************************************************************************************
    Private Function EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3(ByRef pEngine As C32, ByVal relayAddress As Byte, ByVal info As DeviceInfo, ByVal passwordAccepted As Boolean, ByVal cyberSecurityColumnRef As Byte) As Long

        Dim Return_code2 As Long = 0
        Dim retry As Boolean = True
        ' failedAttemptCode is handed to the prompt on each round. The values are: 0 for a first
        ' prompt; 2 for a first prompt after an earlier login in the same operation was accepted;
        ' 1 after acceptance; 4 after status 1041, with waitTime taken from row &H11 when it is
        ' non-zero; 5 when that row reads 0, with waitTime taken from row &H12; 9 when row &H12
        ' reports 273; 7 after 3601; 8 after 1297; 6 for any other status. waitTime is -1 whenever
        ' no value was read.
        Dim failedAttemptCode As Integer
        Dim waitTime As Integer = -1
        Dim status_code As Long
        If (passwordAccepted = False) Then
            failedAttemptCode = 0
        Else
            failedAttemptCode = 2
        End If

        Dim CSPasswordMaxLength As Integer = 0
        Dim password As String = String.Empty

        Dim CSUsernameMaxLength As Integer = 0
        Dim CSAvailableUsernames(-1) As String
        Dim CSAvailableUsernameCount As Integer = 0
        Dim selectedUsername As String = String.Empty

        Try
            ' Both maximum lengths are read once, before the loop. If either read fails, the
            ' method returns 18 before any prompt is shown.
            Return_code2 = DetermineCSPasswordMaxLength(pEngine, relayAddress, CSPasswordMaxLength)
            If (Return_code2 <> 0) Then
                EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
                Exit Function
            End If
            Return_code2 = DetermineCSUsernameMaxLength(pEngine, relayAddress, CSUsernameMaxLength)
            If (Return_code2 <> 0) Then
                EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
                Exit Function
            End If

            While (retry)

                ' The username list and count are read from the device again on every round.
                Return_code2 = ExtractCSAvailableUsernames(pEngine, relayAddress, cyberSecurityColumnRef, CSAvailableUsernames)
                If (Return_code2 <> 0) Then
                    EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
                    Exit Function
                End If

                Return_code2 = ExtractCSUsernamesCount(pEngine, relayAddress, CSAvailableUsernameCount)
                If (Return_code2 <> 0) Then
                    EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
                    Exit Function
                End If

                ' The first name is preselected only while selectedUsername is empty, so later
                ' rounds keep whatever value it holds.
                If (String.IsNullOrEmpty(selectedUsername)) Then
                    If (CSAvailableUsernames IsNot Nothing AndAlso CSAvailableUsernameCount > 0) Then
                        selectedUsername = CSAvailableUsernames(0)
                    End If
                End If
                If (c32cs_cyber_security.m_fpGetUsernameAndPasswordCSEd3Callback(info, password, CSPasswordMaxLength, CSAvailableUsernames, CSAvailableUsernameCount, selectedUsername, CSUsernameMaxLength, failedAttemptCode, waitTime) <> 0) Then
                    If (c32cs_cyber_security.m_fpAuthorizationCancelledCallback IsNot Nothing) Then
                        c32cs_cyber_security.m_fpAuthorizationCancelledCallback.Invoke()
                    End If
                    EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
                    Exit Function
                End If

                Try

                    'cyber security login
                    Dim value() As Byte = {}
                    Dim coder As New ceStdValue
                    ' The username goes to &HF1 as a type 24 value with its length in one byte.
                    ' CByte throws OverflowException above 255 characters; the inner Catch turns
                    ' that into 255 and the prompt repeats. An empty selectedUsername, when the
                    ' device reports no names, is written with length 0.
                    value = coder.Encode_value(24, CByte(selectedUsername.Length), selectedUsername)
                    Write_cell_value(pEngine, relayAddress, &HF1, value, status_code)
                    Return_code2 = mLast_Status
                    ' A rejected username or salt write ends the login with 18 instead of
                    ' prompting again. Only the status of the final &HE1 write drives the retry
                    ' codes below.
                    If (Return_code2 <> 0 AndAlso Return_code2 <> 1) Then
                        EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
                        Exit Function
                    End If

                    ' setup cryptography for password

                    ' create hashed password;
                    Dim hashedPassword As New System.Text.StringBuilder(password.ToString.TrimEnd)

                    ' create random salt for hashing the password
                    Dim salt As New System.Text.StringBuilder(16)
                    ' StringBuilder is marshalled as an LPStr buffer of its capacity, so the
                    ' native call can only write as many characters as the 64 reserved here.
                    Dim hashedSalt As New System.Text.StringBuilder(64)
                    Dim hashedCompositePassword As New System.Text.StringBuilder(64)
                    salt.Append(selectedUsername.TrimEnd)

                    ' These steps must stay in this order. The trimmed password is hashed with the
                    ' trimmed username as salt into hashedSalt. The builder is then refilled with
                    ' 16 random letters, which are written to &HE5. hashedSalt is hashed again
                    ' with that same random salt, and the result goes to &HE1. The salt must not
                    ' change between the &HE5 write and the second hash.
                    With New CsCryptoWrapper

                        ' The call to cs_crypto_sha256_with_salt_dll will salt the password (message) of messagesize according to the provided input
                        If (.cs_crypto_sha256_with_salt_dll(hashedPassword, hashedPassword.Length, salt, hashedSalt) <> 0) Then
                            EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
                            Exit Function
                        End If

                        salt.Remove(0, selectedUsername.TrimEnd.Length)

                        ' The length byte of the &HE5 value comes from salt.Length after this
                        ' call, not from the constant 16.
                        If (.cs_crypto_generateRandomAlphaString(salt, 16) <> 0) Then
                            EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
                            Exit Function
                        End If
                        ' salting the password;
                        value = coder.Encode_value(24, CByte(salt.Length), salt.ToString)
                        Write_cell_value(pEngine, relayAddress, &HE5, value, status_code)
                        Return_code2 = mLast_Status
                        If (Return_code2 <> 0 AndAlso Return_code2 <> 1) Then
                            EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
                            Exit Function
                        End If

                        If (.cs_crypto_sha256_with_salt_dll(hashedSalt, hashedSalt.Length, salt, hashedCompositePassword) <> 0) Then
                            EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
                            Exit Function
                        End If

                        ' storing password
                        Write_cell_value(pEngine, relayAddress, &HE1, coder.Encode_value(28, CByte(hashedCompositePassword.Length), hashedCompositePassword.ToString), status_code)
                    End With

                    ' This is the status of the &HE1 write of the composite hash as a type 28
                    ' value.
                    Return_code2 = mLast_Status
                    If (Return_code2 = 0) Or (Return_code2 = 1) Then
                        failedAttemptCode = 1
                        waitTime = -1
                        If (c32cs_cyber_security.m_fpUsernameAndPasswordAcceptedCallback IsNot Nothing) Then
                            c32cs_cyber_security.m_fpUsernameAndPasswordAcceptedCallback(info.modelNumber)
                        End If
                    ElseIf (Return_code2 = 1041) Then
                        '28.1 BUG 1619.0: Adding Password Retries Remaining DialogBox addition:

                        failedAttemptCode = 4
                        waitTime = -1
                        Dim readData() As Byte = {}
                        ' This is row &H11 of the CS column, with the column reference in the high
                        ' byte. For example, column &H25 gives &H2511.
                        Read_cell_value(pEngine, relayAddress, (CInt(cyberSecurityColumnRef) << 8) Or &H11, readData)
                        Dim Return_code3 As Long = mLast_Status

                        If (Return_code3 = 0 And readData IsNot Nothing) Then
                            Dim val As New cdStdValue
                            Dim decodedValue As Object = val.Decode_value(readData)
                            ' decodedValue is an Object, so this comparison with 0 is late-bound.
                            If decodedValue <> 0 Then
                                waitTime = CType(decodedValue, Integer)
                            Else
                                failedAttemptCode = 5
                                Dim reference As UInt16 = (CInt(cyberSecurityColumnRef) << 8) Or &H12
                                Read_cell_value(pEngine, relayAddress, reference, readData)
                                Return_code3 = mLast_Status
                                If (Return_code3 = 0 AndAlso readData IsNot Nothing) Then
                                    Dim val2 As New cdStdValue
                                    waitTime = CInt(val2.Decode_value(readData))
                                ElseIf (Return_code3 = 273) Then
                                    failedAttemptCode = 9
                                End If
                            End If
                        End If
                    ElseIf (Return_code2 = 3601) Then
                        failedAttemptCode = 7
                        waitTime = -1
                    ElseIf (Return_code2 = 1297) Then
                        failedAttemptCode = 8
                        waitTime = -1
                    Else
                        failedAttemptCode = 6
                        waitTime = -1
                    End If
                Catch ex As System.Runtime.InteropServices.COMException
                    ' A thrown exception sets 255, which is neither 0 nor 1. The loop therefore
                    ' prompts again, using the failedAttemptCode from the last completed attempt.
                    Return_code2 = 255
                    Trace.WriteLine(ex.ToString, "c32cs_std_read_write EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3() COMException")
                Catch ex As Exception
                    Return_code2 = 255
                    Trace.WriteLine(ex.ToString, "c32cs_std_read_write EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3() Exception")
                End Try

                ' Only 0 or 1 ends the loop. A rejected password keeps prompting until the user
                ' cancels or a setup step returns 18.
                If (Return_code2 = 0) Or (Return_code2 = 1) Then
                    retry = False
                End If

            End While
        Catch ex As Exception
            Trace.WriteLine(ex.ToString, "c32cs_std_read_write EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3() Exception")
            EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = 18
            Exit Function
        End Try
        EnterCyberSecurityBrickIntegratedLoginAndPasswordCSEd3 = Return_code2
    End Function

    '************************************************************************************************************************
    Private Function ExtractCSUsernamesCount(pEngine As C32CSLib.C32, relayAddress As Byte, ByRef usernamesCount As Integer) As Long

        'Get CS Max Number of Users for UI.
        Dim status_code As Long = 0
        ' The count comes from cell &HF2. Only status 0 with data yields a count; status 1 or no
        ' data returns 18.
        Dim Cell_data() As Byte
        ReDim Cell_data(-1)
        Read_cell_value(pEngine, relayAddress, &HF2, Cell_data)
        status_code = mLast_Status
        If (status_code = 0) And (Cell_data IsNot Nothing) Then 'CS Settings Exists so we can use them
            Dim Cell_value As New cdStdValue
            usernamesCount = Cell_value.Decode_value(Cell_data)
        Else
            'CS Settings does not exist - Return a failure code
            ExtractCSUsernamesCount = 18
            Exit Function
        End If
        ExtractCSUsernamesCount = status_code
    End Function

    '************************************************************************************************************************
    Private Function ExtractCSAvailableUsernames(pEngine As C32CSLib.C32, relayAddress As Byte, cyberSecurityColumnRef As Byte, ByRef availableUsers() As String) As Long

        Dim Return_code As Long = 0
        Dim Cell_data() As Byte
        ReDim Cell_data(-1)

        Dim CSUsernameMaxLength As Integer = 0
        Return_code = DetermineCSUsernameMaxLength(pEngine, relayAddress, CSUsernameMaxLength)
        If (Return_code <> 0) Then
            ExtractCSAvailableUsernames = Return_code
            Exit Function
        End If

        Dim CSAvailableUsernameCount As Long = 0
        Return_code = ExtractCSUsernamesCount(pEngine, relayAddress, CSAvailableUsernameCount)
        ' A count of zero or less returns 0 and leaves availableUsers as the caller passed it (an
        ' empty array in the Ed3 login), so the prompt receives no names.
        If (Return_code <> 0) Or (CSAvailableUsernameCount <= 0) Then
            ExtractCSAvailableUsernames = Return_code
            Exit Function
        End If

        'If we have a user count, make an array of that size.
        If (CSAvailableUsernameCount <> 0) Then
            ReDim availableUsers(CInt(CSAvailableUsernameCount - 1))

            'Now fill up the array with the actual usernames
            For i As Integer = 0 To CInt(CSAvailableUsernameCount - 1)
                ' Username i sits at row 33 + i (&H21 + i) of the CS column. For example, column
                ' &H25 with i = 2 gives &H2523.
                Read_cell_value(pEngine, relayAddress, (CInt(cyberSecurityColumnRef) << 8) Or (33 + CUShort(i)), Cell_data)
                Return_code = mLast_Status
                If (Return_code = 0 AndAlso (Cell_data IsNot Nothing)) Then
                    Dim Cell_value As New cdStdValue
                    availableUsers(i) = Cell_value.Decode_value(Cell_data)
                Else
                    'CS Settings does not exist - Return a failure code
                    ExtractCSAvailableUsernames = 18
                    Exit Function
                End If
            Next
        End If
        ExtractCSAvailableUsernames = Return_code
    End Function

    '************************************************************************************************************************
    Private Function DetermineCSUsernameMaxLength(ByRef pEngine As C32CSLib.C32, relayAddress As Byte, ByRef usernameLength As Object) As Long


        'Get Max Username Length.
        Dim Return_code As Long = 0
        ' Any ExtractCSVersion result other than 0, including 273 for a missing version cell,
        ' returns 18 and leaves usernameLength unchanged.
        Dim versionCS As Long = 0
        Return_code = ExtractCSVersion(pEngine, relayAddress, versionCS)
        If (Return_code = 0) Then
            Select Case (versionCS)
                Case 2  ' We are using CSEd2 with Brick Integrated login/Password, as CSEd3 hasn't been adopted by our products yet.
                    usernameLength = CSUsernameLength.MAX_COURIER_CSED2_USERNAME_LENGTH
                Case Else
                    'CS ED3, we decide what username length to use based on if the SATRefTable supports it.
                    If (ExtractCSEd3SATSupported(pEngine, relayAddress)) Then
                        usernameLength = CSUsernameLength.MAX_COURIER_CSED2_USERNAME_LENGTH
                    Else
                        usernameLength = CSUsernameLength.MAX_COURIER_CSED2_USERNAME_LENGTH
                    End If
            End Select
        Else
            'CS Settings does not exist - Return a failure code
            DetermineCSUsernameMaxLength = 18
            Exit Function
        End If
        DetermineCSUsernameMaxLength = Return_code
    End Function

    '************************************************************************************************************************
    Private Function DetermineCSPasswordMaxLength(ByRef pEngine As C32CSLib.C32, relayAddress As Byte, ByRef passwordLength As Integer) As Long

        'Get Max Password Length.
        Dim Return_code As Long = 0

        ' Maximum password length by version: 0 gives 4, 1 gives 8, 2 gives 16, and 3 or above
        ' gives 32 when ExtractCSEd3SATSupported returns True, otherwise 16. When the version
        ' cannot be read, including status 273, the length is still set to 4 but 18 is returned,
        ' and the Ed3 login treats that as failure.
        Dim versionCS As Integer = 0
        Return_code = ExtractCSVersion(pEngine, relayAddress, versionCS)

        If (Return_code = 0) Then

            Select Case (versionCS)
                Case 0  ' pre CS.
                    passwordLength = 4

                Case 1  ' CS Brick only
                    'Only 8 chars (password ccep: F4079)
                    passwordLength = 8

                Case 2  ' Brick PoC, CSEd2.
                    passwordLength = 16
                Case Else '  CSEd3 or later.

                    If (ExtractCSEd3SATSupported(pEngine, relayAddress)) Then
                        passwordLength = 32
                    Else
                        passwordLength = 16
                    End If

            End Select

            DetermineCSPasswordMaxLength = Return_code
        Else
            'CS Settings does not exist - Return a failure code
            passwordLength = 4
            DetermineCSPasswordMaxLength = 18
        End If
    End Function

    '************************************************************************************************************************
    Private Function ExtractCSEd3SATSupported(ByRef pEngine As C32, ByVal relayAddress As Byte) As Boolean

        Dim Cell_data() As Byte
        ReDim Cell_data(-1)

        'Read the Security Active Table cell sent by the device.
        Read_cell_value(pEngine, relayAddress, &HF4, Cell_data)


        ' Returns True when the read of &HF4 fails with any status other than 0 (1 included) or
        ' gives no data. Returns False when the cell reads back with status 0.
        Return (mLast_Status <> 0) OrElse (Cell_data Is Nothing)
    End Function

    '************************************************************************************************************************
    Private Function EnterCyberSecurityBrickIntegratedLoginAndPassword(ByRef pEngine As C32, ByVal RelayAddress As Byte, ByVal info As DeviceInfo, ByVal passwordAccepted As Boolean, ByVal cyberSecurityColumnRef As Byte) As Long

        ' Version 2 login with username and password, limited to 16 password characters. Hashing,
        ' salting and the retry codes match the Ed3 login, except that status 3601 has no case of
        ' its own and falls to code 6.
        Dim Return_code2 As Long = 0
        Dim retry As Boolean = True
        Dim failedAttemptCode As Integer
        Dim waitTime As Integer = -1
        Dim status_code As Long
        If (passwordAccepted = False) Then
            failedAttemptCode = &H0
        Else
            failedAttemptCode = &H2
        End If

        Dim MaxPasswordLength As Integer = 16
        Dim password As String = String.Empty

        Dim AvailableUsernameCount As Integer = 0
        Dim AvailableUsernames(-1) As String
        Dim SelectedUsernameIndex As Integer = 0
        Dim readData() As Byte
        ReDim readData(-1)
        Try
            While (retry)

                'Figure out how many users there should be.
                Read_cell_value(pEngine, RelayAddress, &HF2, readData)
                Return_code2 = mLast_Status

                If (Return_code2 = 0 AndAlso readData IsNot Nothing) Then
                    Dim val As New cdStdValue
                    AvailableUsernameCount = val.Decode_value(readData)
                    ' A count of zero or less ends this login with 18 before any prompt. The Ed3
                    ' login still prompts in that case.
                    If AvailableUsernameCount <= 0 Then
                        EnterCyberSecurityBrickIntegratedLoginAndPassword = 18
                        GoTo evil
                    End If
                Else
                    EnterCyberSecurityBrickIntegratedLoginAndPassword = 18
                    GoTo evil
                End If

                Dim actualCell(-1) As Byte

                ' ReDim takes an upper bound, so the array has AvailableUsernameCount slots.
                ' The loop reads rows 33 through 33 + count - 1, and every one of them must read back
                ' or the login stops with 18. For example, a count of 3 reads rows &H21 to &H23.
                ReDim AvailableUsernames(AvailableUsernameCount - 1)

                For i As Integer = 0 To AvailableUsernameCount - 1

                    Read_cell_value(pEngine, RelayAddress, (CInt(cyberSecurityColumnRef) << 8) Or (33 + CUShort(i)), actualCell)
                    Return_code2 = mLast_Status
                    If (Return_code2 = 0 AndAlso actualCell IsNot Nothing) Then
                        Dim val As New cdStdValue
                        AvailableUsernames(i) = val.Decode_value(actualCell)
                    Else
                        EnterCyberSecurityBrickIntegratedLoginAndPassword = 18
                        GoTo evil
                    End If
                Next

                ' SelectedUsernameIndex picks the name used both for the &HF1 write and as the
                ' first salt.
                If (c32cs_cyber_security.m_fpGetUsernameAndPasswordCallback(info, password, MaxPasswordLength, AvailableUsernames, SelectedUsernameIndex, AvailableUsernameCount, failedAttemptCode, waitTime) <> 0) Then
                    If (c32cs_cyber_security.m_fpAuthorizationCancelledCallback IsNot Nothing) Then
                        c32cs_cyber_security.m_fpAuthorizationCancelledCallback.Invoke()
                    End If
                    EnterCyberSecurityBrickIntegratedLoginAndPassword = 18
                    GoTo evil
                End If

                Try

                    'cyber security login
                    Dim value() As Byte = {}
                    Dim coder As New ceStdValue
                    value = coder.Encode_value(actualCell, AvailableUsernames(SelectedUsernameIndex))
                    Write_cell_value(pEngine, RelayAddress, &HF1, value, status_code)
                    Return_code2 = mLast_Status
                    If (Return_code2 <> 0 AndAlso Return_code2 <> 1) Then
                        EnterCyberSecurityBrickIntegratedLoginAndPassword = 18
                        GoTo evil
                    End If

                    ' setup cryptography for password

                    ' create hashed password;
                    Dim hashedPassword As New System.Text.StringBuilder(password.ToString.TrimEnd)

                    ' create random salt for hashing the password
                    Dim salt As New System.Text.StringBuilder(16)
                    Dim hashedSalt As New System.Text.StringBuilder(64)
                    Dim hashedCompositePassword As New System.Text.StringBuilder(64)
                    salt.Append(AvailableUsernames(SelectedUsernameIndex).TrimEnd)

                    With New CsCryptoWrapper

                        ' The call to cs_crypto_sha256_with_salt_dll will salt the password (message) of messagesize according to the provided input
                        If (.cs_crypto_sha256_with_salt_dll(hashedPassword, hashedPassword.Length, salt, hashedSalt) <> 0) Then
                            EnterCyberSecurityBrickIntegratedLoginAndPassword = 18
                            GoTo evil
                        End If

                        salt.Remove(0, AvailableUsernames(SelectedUsernameIndex).TrimEnd.Length)

                        If (.cs_crypto_generateRandomAlphaString(salt, 16) <> 0) Then
                            EnterCyberSecurityBrickIntegratedLoginAndPassword = 18
                            GoTo evil
                        End If


                        ' salting the password;
                        value = coder.Encode_value(24, CByte(salt.Length), salt.ToString)
                        Write_cell_value(pEngine, RelayAddress, &HE5, value, status_code)
                        Return_code2 = mLast_Status

                        If (Return_code2 <> 0 AndAlso Return_code2 <> 1) Then
                            EnterCyberSecurityBrickIntegratedLoginAndPassword = 18
                            GoTo evil
                        End If

                        If (.cs_crypto_sha256_with_salt_dll(hashedSalt, hashedSalt.Length, salt, hashedCompositePassword) <> 0) Then
                            EnterCyberSecurityBrickIntegratedLoginAndPassword = 18
                            GoTo evil
                        End If

                        ' storing password
                        Write_cell_value(pEngine, RelayAddress, &HE1, coder.Encode_value(28, CByte(hashedCompositePassword.Length), hashedCompositePassword.ToString), status_code)
                    End With

                    Return_code2 = mLast_Status
                    If (Return_code2 = 0) Or (Return_code2 = 1) Then
                        failedAttemptCode = 1
                        waitTime = -1
                        If (c32cs_cyber_security.m_fpUsernameAndPasswordAcceptedCallback IsNot Nothing) Then
                            c32cs_cyber_security.m_fpUsernameAndPasswordAcceptedCallback(info.modelNumber)
                        End If
                    ElseIf (Return_code2 = 1041) Then
                        '28.1 BUG 1619.0: Adding Password Retries Remaining DialogBox addition:

                        failedAttemptCode = 4
                        waitTime = -1
                        Dim retriesData() As Byte = {}
                        Read_cell_value(pEngine, RelayAddress, (CInt(cyberSecurityColumnRef) << 8) Or &H11, retriesData)
                        Dim Return_code3 As Long = mLast_Status

                        If (Return_code3 = 0 And retriesData IsNot Nothing) Then
                            Dim val As New cdStdValue
                            Dim decodedValue As Object = val.Decode_value(retriesData)
                            If decodedValue <> 0 Then
                                waitTime = CType(decodedValue, Integer)
                            Else
                                failedAttemptCode = 5
                                Dim reference As UInt16 = (CInt(cyberSecurityColumnRef) << 8) Or &H12
                                Read_cell_value(pEngine, RelayAddress, reference, retriesData)
                                Return_code3 = mLast_Status
                                If (Return_code3 = 0 AndAlso retriesData IsNot Nothing) Then
                                    Dim val2 As New cdStdValue
                                    waitTime = CInt(val2.Decode_value(retriesData))
                                ElseIf (Return_code3 = 273) Then
                                    failedAttemptCode = 9
                                End If
                            End If
                        End If
                    ElseIf (Return_code2 = 1297) Then
                        failedAttemptCode = 8
                        waitTime = -1
                    Else
                        failedAttemptCode = 6
                        waitTime = -1
                    End If
                Catch ex As System.Runtime.InteropServices.COMException
                    Return_code2 = 255
                    Trace.WriteLine(ex.ToString, "c32cs_std_read_write EnterCyberSecurityBrickIntegratedLoginAndPassword() COMException")
                Catch ex As Exception
                    Return_code2 = 255
                    Trace.WriteLine(ex.ToString, "c32cs_std_read_write EnterCyberSecurityBrickIntegratedLoginAndPassword() Exception")
                End Try

                If (Return_code2 = 0) Or (Return_code2 = 1) Then
                    retry = False
                End If


            End While
        Catch ex As Exception
            Trace.WriteLine(ex.ToString, "c32cs_std_read_write EnterCyberSecurityBrickIntegratedLoginAndPassword() Exception")
            EnterCyberSecurityBrickIntegratedLoginAndPassword = 18
            GoTo evil
        End Try
        EnterCyberSecurityBrickIntegratedLoginAndPassword = Return_code2
' Every early exit sets the function result before GoTo evil. The jump passes over the assignment
' above, so that result is not overwritten.
evil:

    End Function

    '************************************************************************************************************************
    Private Function EnterCyberSecurityPassword(ByRef pEngine As C32, ByVal relayAddress As Byte, ByVal info As DeviceInfo, ByVal passwordAccepted As Boolean, ByVal cyberSecurityColumnRef As Byte) As Long

        ' Version 1 login with a hashed password only. On each round the maximum length is taken
        ' from the first limit entry of &HE1; it stays 0 when the limits cannot be read.
        Dim Return_code2 As Long = 0
        Dim Cell_data() As Byte
        ReDim Cell_data(-1)
        Dim retry As Boolean = True

        Dim failedAttemptCode As Integer
        Dim waitTime As Integer = -1

        If (passwordAccepted = False) Then
            failedAttemptCode = &H0
        Else
            failedAttemptCode = &H2
        End If

        Dim newPasswordLength As Integer
        Dim list As ArrayList
        Dim success As Integer

        While (retry)
            newPasswordLength = 0
            list = New ArrayList
            Read_cell_limits(pEngine, relayAddress, &HE1, list)
            Return_code2 = mLast_Status
            If (Return_code2 = 0 AndAlso list IsNot Nothing) AndAlso list.Count >= 1 Then
                Dim t As New cdStdValue
                newPasswordLength = t.Get_Courier_data_length(list(0))        ' actual password length
                'password length excludes username length
            End If

            Dim passwordLengthMed As Integer = 0
            Dim newPassword As String = String.Empty
            Dim reenterNewPassword As String = String.Empty
            success = c32cs_cyber_security.m_fpGetPasswordCallback(info, newPassword, newPasswordLength, passwordLengthMed, failedAttemptCode, waitTime)
            If (success = 0) Then
                ReDim Cell_data(-1)
                ' &HBF10 is read after the prompt, and its decoded text becomes the second
                ' argument to Encode_encrypted_password. It stays empty if the read fails.
                Read_cell_value(pEngine, relayAddress, &HBF10, Cell_data)
                Return_code2 = mLast_Status
                If (Return_code2 = 0 AndAlso (Cell_data IsNot Nothing)) Then
                    Dim val As New cdStdValue
                    reenterNewPassword = CType(val.Decode_value(Cell_data), String)
                End If
            Else
                If (c32cs_cyber_security.m_fpAuthorizationCancelledCallback IsNot Nothing) Then
                    c32cs_cyber_security.m_fpAuthorizationCancelledCallback.Invoke()
                End If
            End If

            If (success <> 0) Then
                EnterCyberSecurityPassword = 18
                Exit Function
            End If

            Try
                Dim pwChallengeWrapper As New cePassword

                Cell_data = pwChallengeWrapper.Encode_encrypted_password(newPassword, reenterNewPassword)
                Dim rtn As Long = 0
                Change_cell_value(pEngine, relayAddress, &HE1, Cell_data, rtn)
                Return_code2 = mLast_Status
                If (Return_code2 = 0) Or (Return_code2 = 1) Then
                    failedAttemptCode = 1
                    waitTime = -1
                    ' The accepted callback runs only when passwordLengthMed is still 0 after the
                    ' prompt.
                    If (passwordLengthMed = 0) Then
                        c32cs_cyber_security.m_fpPasswordAcceptedCallback(info.modelNumber)
                    End If
                ElseIf (Return_code2 = 1041) Then
                    ' Here 1041 reads only row &H11 and 2833 reads only row &H12. There is no
                    ' fallback from one row to the other as in the username logins.
                    failedAttemptCode = 4
                    waitTime = -1
                    Dim ref As UInt16 = (CInt(cyberSecurityColumnRef) << 8) Or &H11
                    ReDim Cell_data(-1)
                    Read_cell_value(pEngine, relayAddress, ref, Cell_data)
                    If (mLast_Status = 0 AndAlso (Cell_data IsNot Nothing)) Then
                        Dim val As New cdStdValue
                        waitTime = CUInt(val.Decode_value(Cell_data))
                    End If
                ElseIf (Return_code2 = 2833) Then
                    failedAttemptCode = 5
                    waitTime = -1
                    Dim ref As UInt16 = (CInt(cyberSecurityColumnRef) << 8) Or &H12
                    ReDim Cell_data(-1)
                    Dim rCode As Long = 0
                    Read_cell_value(pEngine, relayAddress, ref, Cell_data)
                    rCode = mLast_Status
                    If (rCode = 0 AndAlso (Cell_data IsNot Nothing)) Then
                        Dim val As New cdStdValue
                        waitTime = CUInt(val.Decode_value(Cell_data))
                    ElseIf (rCode = 273) Then
                        failedAttemptCode = 9
                    End If
                Else
                    failedAttemptCode = 6
                    waitTime = -1
                End If
            Catch ex As System.Runtime.InteropServices.COMException
                Return_code2 = 255
                Trace.WriteLine(ex.ToString, "c32cs_std_read_write EnterCyberSecurityPassword() COMException")
            Catch ex As Exception
                Return_code2 = 255
                Trace.WriteLine(ex.ToString, "c32cs_std_read_write EnterCyberSecurityPassword() Exception")
            End Try

            If (Return_code2 = 0) Or (Return_code2 = 1) Then
                retry = False
            End If

        End While
        EnterCyberSecurityPassword = Return_code2
    End Function

    '************************************************************************************************************************
    Private Function EnterNonCyberSecurityPassword(ByRef pEngine As C32, ByVal relayAddress As Byte, ByVal info As DeviceInfo, ByVal passwordAccepted As Boolean) As Long

        ' Legacy device: password as is, not hash encoded

        Dim Return_code2 As Long = 0
        ' Version 0 login: limits and value both use cell &H2 and go through ChangeSetting. Status
        ' 1041 gives code 3 and no wait value is read.
        Dim Cell_data() As Byte
        ReDim Cell_data(-1)
        Dim failedAttemptCode As Integer

        Dim waitTime As Integer = -1

        If (passwordAccepted = False) Then
            failedAttemptCode = &H0
        Else
            failedAttemptCode = &H2
        End If

        Dim retry As Boolean = True

        While (retry)
            Dim newPasswordLength As Integer = 0
            Dim list As New ArrayList
            Read_cell_limits(pEngine, relayAddress, &H2, list)
            Return_code2 = mLast_Status
            If (Return_code2 = 0 AndAlso list IsNot Nothing) AndAlso list.Count >= 1 Then
                Dim t As New cdStdValue
                newPasswordLength = t.Get_Courier_data_length(list(0))        ' actual password length
                'password length excludes username length
            End If

            Dim passwordLengthMed As Integer = 0
            Dim newPassword As String = String.Empty
            Dim success As Integer = (c32cs_cyber_security.m_fpGetPasswordCallback(info, newPassword, newPasswordLength, passwordLengthMed, failedAttemptCode, waitTime))
            If (success = 0) Then
                Dim pwChallengeWrapper As New cePassword
                Cell_data = pwChallengeWrapper.Encode_password(newPassword)
            Else
                If (c32cs_cyber_security.m_fpAuthorizationCancelledCallback IsNot Nothing) Then
                    c32cs_cyber_security.m_fpAuthorizationCancelledCallback.Invoke()
                End If
            End If

            If (success <> 0) Then
                EnterNonCyberSecurityPassword = 18
                Exit Function
            End If

            Try
                Dim rtn As Long = 0
                Change_cell_value(pEngine, relayAddress, &H2, Cell_data, rtn)
                Return_code2 = mLast_Status
                If (Return_code2 = 0) Or (Return_code2 = 1) Then
                    failedAttemptCode = 1
                    retry = False
                    If (passwordLengthMed = 0) Then
                        c32cs_cyber_security.m_fpPasswordAcceptedCallback(info.modelNumber)
                    End If
                ElseIf (Return_code2 = 1041) Then
                    failedAttemptCode = 3
                Else
                    failedAttemptCode = 6
                End If
            Catch ex As System.Runtime.InteropServices.COMException
                Return_code2 = 255
                Trace.WriteLine(ex.ToString, "c32cs_std_read_write EnterNonCyberSecurityPassword() COMException")
            Catch ex As Exception
                Return_code2 = 255
                Trace.WriteLine(ex.ToString, "c32cs_std_read_write EnterNonCyberSecurityPassword() Exception")
            End Try
            If (Return_code2 = 0) Or (Return_code2 = 1) Then
                retry = False
            End If
        End While

        EnterNonCyberSecurityPassword = Return_code2
    End Function

    '************************************************************************************************************************
    Private Function ExtractCSVersion(ByRef pEngine As C32, relayAddress As Byte, ByRef csVersion As Integer) As Long

        ' The version comes from &HDF and must be type 36. Its decoded text is converted with
        ' CInt, so "2" gives 2. Text that is not numeric throws InvalidCastException out of this
        ' method.
        Dim status_code As Long = 0
        Dim Cell_data() As Byte
        ReDim Cell_data(-1)

        'Read the major release number sent by the device.
        Read_cell_value(pEngine, relayAddress, &HDF, Cell_data)
        status_code = mLast_Status
        If (status_code = 0) AndAlso (Cell_data IsNot Nothing) Then

            Dim Cell_value_string As New cdStdValue

            'Decode the value and RTE.
            If (Cell_value_string.Get_Courier_data_type(Cell_data) = 36) Then

                Dim Cell_value As String = Cell_value_string.Decode_value(Cell_data)
                csVersion = CInt(Cell_value)

            Else
                'Unexpected Cell Type
                Trace.WriteLine("Unexpected Cell Type after Read_cell_value() call", "c32cs_std_read_write ExtractCSVersion()")
            End If

        ElseIf (status_code = 273) Then
            ' This error code means the cell does not exist. i.e. either CS is not supported OR
            ' the end-date has elapsed for CS enabled "Not Send Ever" models.
        Else
            'Read error - Return a failure code
            Trace.WriteLine("Error during obtaining Cyber Security version", "c32cs_std_read_write ExtractCSVersion()")
            ExtractCSVersion = 18
            Exit Function
        End If

        ExtractCSVersion = status_code

    End Function

    '************************************************************************************************************************
    Private Function DoesCellExist(ByRef pEngine As C32, relayAddress As Byte, menuLocation As Object) As Integer

        ' Read the cell at the specified address
        Dim Cell_data() As Byte
        ' Returns 1 or 0, not a Boolean. A read with status 1 counts as absent.
        ReDim Cell_data(-1)
        Read_cell_value(pEngine, relayAddress, menuLocation, Cell_data)

        If (mLast_Status = 0) AndAlso (Cell_data IsNot Nothing) Then
            DoesCellExist = 1
        Else
            DoesCellExist = 0
        End If


    End Function

    '************************************************************************************************************************
    Private Function GetTextCellValue(ByRef pEngine As C32, relayAddress As Byte, menuLocation As Object) As String

        ' Returns an empty string on a failed read, on status 1, or when the type is not 24.
        GetTextCellValue = String.Empty

        ' Read an ASCII string cell at the specified address
        Dim Cell_data() As Byte
        ReDim Cell_data(-1)
        Read_cell_value(pEngine, relayAddress, menuLocation, Cell_data)

        If (mLast_Status = 0) AndAlso (Cell_data IsNot Nothing) Then
            Dim Cell_value_string As New cdStdValue

            'Decode the value
            If (Cell_value_string.Get_Courier_data_type(Cell_data) = 24) Then
                Dim Cell_value As String = Cell_value_string.Decode_value(Cell_data)
                Return Cell_value
            Else
                'Unexpected Cell Type
                Trace.WriteLine("Unexpected Cell Type after Read_cell_value() call", "c32cs_std_read_write GetTextCellValue()")
            End If
        End If
        Return GetTextCellValue
    End Function

    '************************************************************************************************************************
    Private Function GetMenuCellValue(ByRef pEngine As C32, relayAddress As Byte, menuLocation As Object) As Byte
        Dim retVal As Byte = 0

        ' Read a menu cell reference cell at the specified address
        Dim Cell_data() As Byte
        ReDim Cell_data(-1)
        Read_cell_value(pEngine, relayAddress, menuLocation, Cell_data)

        If (mLast_Status = 0) AndAlso (Cell_data IsNot Nothing) Then
            Dim Cell_value_string As New cdStdValue

            'Decode the value
            If (Cell_value_string.Get_Courier_data_type(Cell_data) = 68) Then
                Dim mCell As UInt32 = Cell_value_string.Decode_value(Cell_data)
                ' This keeps bits 8 to 15 of the decoded reference, so &H2500 gives &H25. The
                ' result is 0 when the cell is missing or of another type, and the derived
                ' references then fall in column 0, e.g. &H0001.
                retVal = (mCell And &HFF00) >> 8
            Else
                'Unexpected Cell Type
                Trace.WriteLine("Unexpected Cell Type after Read_cell_value() call", "c32cs_std_read_write GetMenuCellValue()")
            End If
        End If

        GetMenuCellValue = retVal

    End Function

    '************************************************************************************************************************
    Private Function SetSettingTransferCellValue(ByRef pEngine As C32, ByVal relayAddress As Byte, ByVal value As UInt16) As Long

        Dim Cell_data() As Byte
        ReDim Cell_data(-1)
        Dim status_code As Long = 0

        ' Encode the Transfer Range
        Dim limitsList As New System.Collections.ArrayList
        Dim isSettingTransferCell As Boolean = False
        ' &HBF03 is treated as a setting when its limits come back as exactly 5 entries. Otherwise
        ' its plain value is read and stands in as the first list entry. Only types 36, 40 and 80
        ' are encoded.
        Read_cell_limits(pEngine, relayAddress, &HBF03, limitsList)
        status_code = mLast_Status
        If (status_code = 0) AndAlso (limitsList IsNot Nothing) AndAlso limitsList.Count = 5 Then
            isSettingTransferCell = True
        Else
            Dim rawData() As Byte
            ReDim rawData(-1)
            Read_cell_value(pEngine, relayAddress, &HBF03, rawData)
            status_code = mLast_Status
            If (status_code = 0) AndAlso rawData.Length > 0 Then
                isSettingTransferCell = True
                limitsList = New ArrayList
                limitsList.Add(rawData)
            End If
        End If

        Dim limitsData() As Byte = limitsList(0)
        If (isSettingTransferCell) Then
            Dim dataType As Byte = (New cdStdValue).Get_Courier_data_type(limitsList(0))
            If (dataType = 36 OrElse dataType = 40 OrElse dataType = 80) Then
                Dim valueEncoder As New ceStdValue
                Cell_data = valueEncoder.Encode_value(limitsList(0), value)
            Else
                ' Error: unexpected data type in the cell Transfer Range values
                Trace.WriteLine("Unexpected Cell Type after Read_cell_limits()/Read_cell_value() call", "c32cs_std_read_write SetSettingTransferCellValue()")
            End If
        End If


        Dim t As Long = 0
        Change_cell_value(pEngine, relayAddress, &HBF03, Cell_data, t)
        status_code = mLast_Status
        If (status_code = 0) Or (status_code = 1) Then
            Dim transfer As New cdStdValue
            Dim retValue As Integer
            ' The value just sent is decoded and kept in m_storedSettingTransferCellValue. It is 0
            ' when the type is not one of the three accepted.
            Dim dataType As Byte = transfer.Get_Courier_data_type(Cell_data)
            If (dataType = 36 OrElse dataType = 40 OrElse dataType = 80) Then
                retValue = transfer.Decode_value(Cell_data)
            Else
                ' Error: unexpected data type in the cell Transfer Range value
                Trace.WriteLine("Unexpected Cell Type after Change_cell_value() call", "c32cs_std_read_write SetSettingTransferCellValue()")
            End If
            SetStoredSettingTransferCellValue(retValue)
        End If

        Return status_code

    End Function

    '************************************************************************************************************************
    Private Function GetSettingTransferCellValue(ByRef pEngine As C32, ByVal relayAddress As Byte, ByRef value As UInt16) As Long

        Dim Cell_data() As Byte

        ' Retrieve the Transfer Range
        Dim limitsList As New ArrayList
        Dim isSettingTransferCell As Boolean = False
        Read_cell_limits(pEngine, relayAddress, &HBF03, limitsList)
        Dim status_code As Long = mLast_Status
        ' Status 18 from the limits read skips the plain-value fallback, and 18 is returned.
        If (status_code = 0) AndAlso (limitsList IsNot Nothing) AndAlso limitsList.Count = 5 Then
            isSettingTransferCell = True
        ElseIf (status_code = 18) Then
            'no-op
        Else
            ReDim Cell_data(-1)
            Read_cell_value(pEngine, relayAddress, &HBF03, Cell_data)
            status_code = mLast_Status
            If (status_code = 0) AndAlso Cell_data.Length > 0 Then
                isSettingTransferCell = True
                limitsList = New ArrayList
                limitsList.Add(Cell_data)
            End If
        End If

        If (isSettingTransferCell) Then
            Dim coder As New cdStdValue
            Dim dataType As Byte = coder.Get_Courier_data_type(limitsList(0))
            If (dataType = 36 OrElse dataType = 40 OrElse dataType = 80) Then
                value = coder.Decode_value(limitsList(0))
            Else
                ' Error: unexpected data type in the cell Transfer Range values
                Trace.WriteLine("Unexpected Cell Type after Read_cell_limits()/Read_cell_value() call", "c32cs_std_read_write GetSettingTransferCellValue()")
            End If
        End If

        Return status_code
    End Function

    '************************************************************************************************************************
    Private Function GetStoredSettingTransferCellValue() As Integer
        Return Me.m_storedSettingTransferCellValue
    End Function

    Private Sub SetStoredSettingTransferCellValue(ByVal value As Integer)
        Me.m_storedSettingTransferCellValue = value
    End Sub

    Protected Function HandleCyberSecurity() As Boolean
        ' True when any of the three prompt callbacks is registered. When none is, status 1553 or
        ' 3345 is returned to the caller unchanged.
        If (c32cs_cyber_security.m_fpGetPasswordCallback IsNot Nothing) Or (c32cs_cyber_security.m_fpGetUsernameAndPasswordCallback IsNot Nothing) Or (c32cs_cyber_security.m_fpGetUsernameAndPasswordCSEd3Callback IsNot Nothing) Then
            HandleCyberSecurity = True
        Else
            HandleCyberSecurity = False
        End If

    End Function
    '************************************************************************************************************************

    Protected Function Read_cell_value(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByRef Cell_data() As Byte) As Boolean

        '
        '---------------------------------------------------------------------------
        '
        '  Description
        '  -----------
        '  This procedure calls the GetValue method of the sentinel C32 object and returns data
        '  to the calling procedure
        '
        '  Parameters
        '  ----------
        '  pEngine                             Pointer to the C32 object instance
        '  Relay_address            The relay address
        '  Cell_ref                      The cell reference
        '  Cell_data                     The cell data/values to be read (passed back by reference)
        '
        '  Pre-requisites
        '  --------------
        '  None
        '
        '  Return value
        '  ------------
        '  True                            On a successful read
        '  False                          On a read error i.e. if the number of bytes read differs to
        '                                     the expected frame length (status code 255) or if any other error is returned
        '
        '---------------------------------------------------------------------------
        '

        Dim Cell_type As Object = Nothing
        Dim Cell_length As Object = Nothing
        Dim Cell_data_array As Object = Nothing

        Dim i As Integer
        Dim Return_code As Long = 0
        Dim NotificationMode As Boolean = False

        Dim repeat As Boolean = True
        While (repeat)
            'Read the value of the cell
            Return_code = pEngine.GetValue(Relay_address, Cell_ref, Cell_type, Cell_length, Cell_data_array)

            ' Status 7 is retried every 5 ms with no upper bound, so a device that keeps answering
            ' 7 holds this thread in the loop.
            If (Return_code = 7) Then
                'Let's add a delay of 5 msecs to reduce load on the C32, and then retry.
                Thread.Sleep(5)
            ElseIf (Return_code = 1553) OrElse (Return_code = 3345) Then
                ' Check if Password/CS handling callback have been defined

                If (HandleCyberSecurity()) Then

                    ' Enter Password
                    ' Enter password callback - from password challenge dialog password will either be in clear text (legacy mode)
                    ' or may have been hash + salt encoded (if a password challenge brick is fitted and hash + salt encoded for the session)
                    ' enter password event triggered here.
                    Return_code = EnterPassword(pEngine, Relay_address, NotificationMode)

                    ' EnterPassword reads and writes cells through these same wrappers, so a
                    ' challenge raised during login re-enters EnterPassword from inside itself.
                    ' Any login result other than 0, 1 or 18 goes back to GetValue and may prompt
                    ' again. Only 18 (cancel or a failed setup step) leaves the loop, and that 18
                    ' becomes mLast_Status.
                    If (Return_code <> 0) AndAlso (Return_code <> 1) Then
                        If (Return_code = 18) Then
                            repeat = False
                            Continue While
                        Else
                            Continue While
                        End If
                    End If
                    ' After a successful login the read is repeated. From now on EnterPassword
                    ' starts its prompt with failedAttemptCode 2 instead of 0, which marks a
                    ' challenge that follows an accepted login in the same operation.
                    NotificationMode = True

                Else
                    'no password/challenge callbacks defined
                    repeat = False
                    'Allow code to continue so Return_code is processed later
                End If
            Else
                repeat = False
            End If


        End While

        'Save the return code
        mLast_Status = Return_code
        'We have an ACKed read (0 or 1).  Even if this is a NACK, we may have a code.
        'so still process the variables
        Read_cell_value = IIf((mLast_Status = 0) OrElse (mLast_Status = 1), True, False)

        ' mLast_Status is written only after the loop, so it replaces any status left by the calls
        ' EnterPassword made meanwhile. Callers read it straight after this call, before any other
        ' wrapper overwrites it.
        If (Read_cell_value) Then
            ' Cell_data is laid out as [type, length, payload...], so it holds length + 2 bytes.
            ' For example, type 24 with a 3-byte value gives 5 bytes, with the payload at indexes
            ' 2 to 4; a zero length leaves just the two header bytes. On a failed read Cell_data
            ' is not touched and keeps whatever the caller passed in, so callers must check
            ' mLast_Status as well as Cell_data.
            ReDim Cell_data(CInt(Cell_length) + 1)

            Cell_data(0) = Cell_type
            Cell_data(1) = Cell_length

            For i = 0 To Cell_length - 1
                Cell_data(2 + i) = Cell_data_array(i)
            Next
        End If

    End Function

    '************************************************************************************************************************
    '  Description
    '  -----------
    '  This procedure calls the GetText method of the sentinel C32 object and returns data to
    '  the calling procedure
    '
    '  Parameters
    '  ----------
    '  pEngine                             Pointer to the C32 object instance
    '  Relay_address            The relay address
    '  Cell_ref                      The cell reference
    '  Cell_text                       The cell text (passed back by reference)
    '
    '  Pre-requisites
    '  --------------
    '  None
    '
    '  Return value
    '  ------------
    '  True                            On a successful read
    '  False                          On a read error i.e. if the number of bytes read differs to
    '                                     the expected frame length (status code 255) or if any other error is returned
    '
    '---------------------------------------------------------------------------
    '
    Protected Function Read_cell_text(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByRef Cell_text() As Byte) As Boolean

        Dim return_code As Long = 0
        Dim NotificationMode As Boolean = False

        Dim repeat As Boolean = True
        While (repeat)
            'Read the value of the cell
            return_code = pEngine.GetText(Relay_address, Cell_ref, Cell_text)

            If (return_code = 7) Then
                'Let's add a delay of 5 msecs to reduce load on the C32, and then retry.
                Thread.Sleep(5)
            ElseIf (return_code = 1553) OrElse (return_code = 3345) Then
                ' Check if Password/CS callbacks have been defined
                If (HandleCyberSecurity()) Then
                    ' Enter Password
                    ' Enter password callback - from password challenge dialog password will either be in clear text (legacy mode)
                    ' or may have been hash + salt encoded (if a password challenge brick is fitted and hash + salt encoded for the session)
                    ' enter password event triggered here.
                    return_code = EnterPassword(pEngine, Relay_address, NotificationMode)

                    If (return_code <> 0) AndAlso (return_code <> 1) Then
                        If (return_code = 18) Then
                            repeat = False
                            Continue While
                        Else
                            Continue While
                        End If
                    End If
                    NotificationMode = True
                Else
                    'no password/challenge callbacks defined
                    repeat = False
                    'Allow code to continue so Return_code is processed later
                End If
            Else
                repeat = False
            End If


        End While

        'Save the return code
        mLast_Status = return_code
        'We have an ACKed read (0 or 1).  Even if this is a NACK, we may have a code.
        'so still process the variables
        Read_cell_text = IIf((mLast_Status = 0) OrElse (mLast_Status = 1), True, False)

    End Function

    '************************************************************************************************************************
    '  Description
    '  -----------
    '  This procedure calls the GetsettingLimits method of the sentinel C32 object and returns data
    '  to the calling procedure
    '
    '  Parameters
    '  ----------
    '  pEngine                             Pointer to the C32 object instance
    '  relayAddress            The relay address
    '  cellRef                      The cell reference
    '  cell_data                     The cell data/values by reference
    '  List_limits               Flag indicating whether limits are required (passed back by reference)
    '
    '  Pre-requisites
    '  --------------
    '  None
    '
    '  Return value
    '  ------------
    '  True                            On a successful read
    '  False                          On a read error i.e. if the number of bytes read differs to
    '                                     the expected frame length (status code 255) or if any other error is returned
    '
    '---------------------------------------------------------------------------
    '
    Protected Function Read_cell_limits(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByRef Cell_data As ArrayList) As Boolean

        Dim Cell_limit_data As Object = Nothing

        Dim i As Integer
        Dim Return_code As Long = 0
        Dim NotificationMode As Boolean = False

        Dim repeat As Boolean = True
        While (repeat)
            'Read the value of the cell
            Return_code = pEngine.GetSettingLimits(Relay_address, Cell_ref, Cell_limit_data)

            If (Return_code = 7) Then
                'Let's add a delay of 5 msecs to reduce load on the C32, and then retry.
                Thread.Sleep(5)
            ElseIf (Return_code = 1553) OrElse (Return_code = 3345) Then
                ' Check if Password/CS callbacks have been defined
                If (HandleCyberSecurity()) Then
                    ' Enter Password
                    ' Enter password callback - from password challenge dialog password will either be in clear text (legacy mode)
                    ' or may have been hash + salt encoded (if a password challenge brick is fitted and hash + salt encoded for the session)
                    ' enter password event triggered here.
                    Return_code = EnterPassword(pEngine, Relay_address, NotificationMode)

                    If (Return_code <> 0) AndAlso (Return_code <> 1) Then
                        If (Return_code = 18) Then
                            repeat = False
                            Continue While
                        Else
                            Continue While
                        End If
                    End If
                    NotificationMode = True
                Else
                    ' no password callback defined
                    repeat = False
                    'Allow code to continue so Return_code is processed later
                End If
            Else
                repeat = False
            End If

        End While

        'Save the return code
        mLast_Status = Return_code
        'We have an ACKed read (0 or 1).  Even if this is a NACK, we may have a code.
        'so still process the variables
        Read_cell_limits = IIf((mLast_Status = 0) OrElse (mLast_Status = 1), True, False)

        If (Read_cell_limits) Then
            ' Entries are appended, not replaced, so Cell_data must be a list instance, usually a
            ' new one.
            For i = 0 To CType(Cell_limit_data, Array).GetUpperBound(0)
                Cell_data.Add(Cell_limit_data(i))
            Next
        End If

    End Function

    '************************************************************************************************************************
    '  Description
    '  -----------
    '  This procedure calls the GetStrings method of the sentinel C32 object and returns data
    '  to the calling procedure
    '
    '  Parameters
    '  ----------
    '  pEngine                             Pointer to the C32 object instance
    '  relayAddress            The relay address
    '  cellRef                      The cell reference
    '  cellStrings                   The cell strings
    '
    '  Pre-requisites
    '  --------------
    '  None
    '
    '  Return value
    '  ------------
    '  True                            On a successful read
    '  False                          On a read error i.e. if the number of bytes read differs to
    '                                     the expected frame length (status code 255) or if any other error is returned
    '
    '---------------------------------------------------------------------------
    '
    Protected Function Read_cell_strings(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByRef Cell_strings As ArrayList) As Boolean

        Dim Strings_data As Object = Nothing

        Dim i As Integer
        Dim Return_code As Long = 0
        Dim NotificationMode As Boolean = False

        'Read the strings available
        Dim repeat As Boolean = True
        While (repeat)
            'Read the strings
            Return_code = pEngine.GetStrings(Relay_address, Cell_ref)

            If (Return_code = 7) Then
                'Let's add a delay of 5 msecs to reduce load on the C32, and then retry.
                Thread.Sleep(5)
            ElseIf (Return_code = 1553) OrElse (Return_code = 3345) Then
                ' Check if Password/CS callbacks have been defined
                If (HandleCyberSecurity()) Then
                    ' Enter Password
                    ' Enter password callback - from password challenge dialog password will either be in clear text (legacy mode)
                    ' or may have been hash + salt encoded (if a password challenge brick is fitted and hash + salt encoded for the session)
                    ' enter password event triggered here.
                    Return_code = EnterPassword(pEngine, Relay_address, NotificationMode)

                    If (Return_code <> 0) AndAlso (Return_code <> 1) Then
                        If (Return_code = 18) Then
                            repeat = False
                            Continue While
                        Else
                            Continue While
                        End If
                    End If
                    NotificationMode = True
                Else
                    ' no password callback defined
                    repeat = False
                    'Allow code to continue so Return_code is processed later
                End If
            Else
                repeat = False
            End If
        End While


        ' GetStringsData runs only after GetStrings returns 0 or 1. Each step has its own wait and
        ' challenge loop, and mLast_Status is set only once both have finished.
        If (Return_code = 0) Or (Return_code = 1) Then
            'Read the returned values
            repeat = True
            While (repeat)
                'Read the values
                Return_code = pEngine.GetStringsData(Strings_data)

                If (Return_code = 7) Then
                    'Let's add a delay of 5 msecs to reduce load on the C32, and then retry.
                    Thread.Sleep(5)
                ElseIf (Return_code = 1553) OrElse (Return_code = 3345) Then
                    ' ignore if S7 cell handle cyber security in this case
                    ' Password handling callback OK?
                    If (HandleCyberSecurity()) Then
                        ' Enter Password
                        ' Enter password callback - from password challenge dialog password will either be in clear text (legacy mode)
                        ' or may have been hash + salt encoded (if a password challenge brick is fitted and hash + salt encoded for the session)
                        ' enter password event triggered here.
                        Return_code = EnterPassword(pEngine, Relay_address, NotificationMode)

                        If (Return_code <> 0) AndAlso (Return_code <> 1) Then
                            If (Return_code = 18) Then
                                repeat = False
                                Continue While
                            Else
                                Continue While
                            End If
                        End If
                        NotificationMode = True
                    Else
                        repeat = False
                        'Allow code to continue so Return_code is processed later
                    End If
                Else
                    repeat = False
                End If
            End While
        End If

        If (Return_code = 0) OrElse (Return_code = 1) Then
            ' On success each string is appended to Cell_strings; the list is not cleared first.
            For i = 0 To UBound(Strings_data)
                Cell_strings.Add(Strings_data(i))
            Next
            Read_cell_strings = True
        Else
            Read_cell_strings = False
        End If

        mLast_Status = Return_code
    End Function

    '************************************************************************************************************************
    '  Description
    '  -----------
    '  This procudure calls the SetValue method of the sentinel C32 object and passes the return
    '  code back to the calling procedure
    '
    '  Parameters
    '  ----------
    '  pEngine                             Pointer to the C32 object instance
    '  relayAddress            The relay address
    '  cellRef                      The cell reference
    '  cellData                       The cell data ByReference
    '  Return_code                Return code (by reference)
    '
    '  Pre-requisites
    '  --------------
    '  None
    '
    '  Return value
    '  ------------
    '  True                            On a successful read/write
    '  False                          On a read/write error i.e. if the number of bytes read differs to
    '                                     the expected frame length (status code 255) or if any other error is returned
    '
    '---------------------------------------------------------------------------
    '
    Protected Function Write_cell_value(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByVal Cell_data() As Byte, ByRef Return_code As Long) As Boolean

        Dim successFlag As Boolean
        Dim retryCount As Integer = 0
        Dim repeat As Boolean = True
        Dim NotificationMode As Boolean = False

        While (repeat)

            'Call the set value method
            Return_code = pEngine.SetValue(Relay_address, Cell_ref, Cell_data)

            ' Handle S7 error codes for cyber security cell handling
            ' Check if Password/CS callbacks have been defined
            If (Return_code = 1553) OrElse (Return_code = 3345) Then

                ' Password handling callback OK?
                If (HandleCyberSecurity()) Then
                    ' Enter Password
                    ' Enter password callback - from password challenge dialog password will either be in clear text (legacy mode)
                    ' or may have been hash + salt encoded (if a password challenge brick is fitted and hash + salt encoded for the session)
                    ' enter password event triggered here.

                    ' Enter Password
                    Return_code = EnterPassword(pEngine, Relay_address, NotificationMode)

                    If (Return_code <> 0) AndAlso (Return_code <> 1) Then
                        If (Return_code = 18) Then
                            repeat = False
                            Continue While
                        Else
                            Continue While
                        End If

                    End If

                    NotificationMode = True
                    Continue While
                Else
                    ' No password callback defined.
                    'Allow code to continue so Return_code is processed later
                End If
            End If

            retryCount += 1
            ' Status 8 is retried up to three SetValue calls in all; any other status stops the
            ' loop at once. For example, 8, 8, 8 ends with 8 after three calls, and 8 then 0 ends
            ' with 0 after two. A successful password challenge jumps past this counter with
            ' Continue While, so logins do not use up attempts. Status 7 is not retried here,
            ' unlike in the read wrappers.
            If (Not (retryCount < 3)) Or (Not (Return_code = 8)) Then
                repeat = False
            End If
        End While
        'check the return code
        mLast_Status = Return_code
        ' 3089 also yields True here. The login code tests mLast_Status for 0 or 1 only, so a 3089
        ' on &HF1 or &HE5 still ends a login with 18.
        successFlag = IIf(mLast_Status = 0 Or mLast_Status = 1 Or mLast_Status = 3089, True, False)

        Write_cell_value = successFlag

    End Function

    '************************************************************************************************************************
    '  Description
    '  -----------
    '  This procudure calls the ChangeSetting method of the sentinel C32 object and passes the return
    '  code back to the calling procedure
    '
    '  Parameters
    '  ----------
    '  pEngine                             Pointer to the C32 object instance
    '  relayAddress            The relay address
    '  cellRef                      The cell reference
    '  cellData                       The cell data ByReference
    '  Return_code                Return code (by reference)
    '
    '  Pre-requisites
    '  --------------
    '  None
    '
    '  Return value
    '  ------------
    '  True                            On a successful read/write
    '  False                          On a read/write error i.e. if the number of bytes read differs to
    '                                     the expected frame length (status code 255) or if any other error is returned
    '
    '---------------------------------------------------------------------------
    '
    Protected Function Change_cell_value(ByRef pEngine As C32, ByVal Relay_address As Byte, ByVal Cell_ref As Integer, ByVal Cell_data() As Byte, ByRef Return_code As Long) As Boolean

        Dim successFlag As Boolean
        Dim retryCount As Integer = 0
        Dim repeat As Boolean = True
        Dim NotificationMode As Boolean = False

        While (repeat)
            'Call the set value method
            Return_code = pEngine.ChangeSetting(Relay_address, Cell_ref, Cell_data)

            ' Handle S7 error codes for cyber security cell handling
            ' Check if Password/CS callbacks have be enabled
            If (Return_code = 1553) OrElse (Return_code = 3345) Then

                ' Password handling callback OK?
                If (HandleCyberSecurity()) Then
                    ' Enter Password
                    Return_code = EnterPassword(pEngine, Relay_address, NotificationMode)

                    If (Return_code <> 0) AndAlso (Return_code <> 1) Then
                        If (Return_code = 18) Then
                            repeat = False
                            Continue While
                        Else
                            Continue While
                        End If
                    End If

                    NotificationMode = True
                    Continue While
                Else
                    ' no password callback defined
                    'Allow code to continue so Return_code is processed later
                End If
            End If

            retryCount += 1
            If (Not (retryCount < 3)) Or (Not (Return_code = 8)) Then
                repeat = False
            End If

        End While
        'check the return code
        mLast_Status = Return_code
        ' Unlike Write_cell_value, only 0 and 1 count as success here.
        successFlag = IIf(mLast_Status = 0 OrElse mLast_Status = 1, True, False)

        Change_cell_value = successFlag

    End Function

    '************************************************************************************************************************
    Public Class CsCryptoWrapper

        ''' <summary>
        ''' The native functions are bound by ordinal. Text is passed as ANSI, so characters in a
        ''' password or username outside the ANSI code page are converted before hashing.
        ''' </summary>
        <DllImport("SEGenToolbox.dll", EntryPoint:="#1", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
        Public Shared Function _cs_crypto_sha256_dll(<MarshalAs(UnmanagedType.LPStr)> ByVal Data As System.Text.StringBuilder, ByVal DataSize As UInteger, <MarshalAs(UnmanagedType.LPStr)> ByVal hashedstring As System.Text.StringBuilder) As UInteger
        End Function

        <DllImport("SEGenToolbox.dll", EntryPoint:="#2", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
        Public Shared Function _cs_crypto_sha256_with_salt_dll(<MarshalAs(UnmanagedType.LPStr)> ByVal Data As System.Text.StringBuilder, ByVal DataSize As UInteger, <MarshalAs(UnmanagedType.LPStr)> ByVal salt As System.Text.StringBuilder, <MarshalAs(UnmanagedType.LPStr)> ByVal hashedstring As System.Text.StringBuilder) As UInteger
        End Function

        <DllImport("SEGenToolbox.dll", EntryPoint:="#9", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
        Public Shared Function _cs_crypto_generateRandomAlphaString(<MarshalAs(UnmanagedType.LPStr)> ByVal RandomStringBuffer As System.Text.StringBuilder, ByVal Size As UInteger) As UInteger
        End Function

        <DllImport("SEGenToolbox_x64.dll", EntryPoint:="#1", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
        Public Shared Function _cs_crypto_sha256_dll64(<MarshalAs(UnmanagedType.LPStr)> ByVal Data As System.Text.StringBuilder, ByVal DataSize As UInteger, <MarshalAs(UnmanagedType.LPStr)> ByVal hashedstring As System.Text.StringBuilder) As UInteger
        End Function

        <DllImport("SEGenToolbox_x64.dll", EntryPoint:="#2", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
        Public Shared Function _cs_crypto_sha256_with_salt_dll64(<MarshalAs(UnmanagedType.LPStr)> ByVal Data As System.Text.StringBuilder, ByVal DataSize As UInteger, <MarshalAs(UnmanagedType.LPStr)> ByVal salt As System.Text.StringBuilder, <MarshalAs(UnmanagedType.LPStr)> ByVal hashedstring As System.Text.StringBuilder) As UInteger
        End Function

        <DllImport("SEGenToolbox_x64.dll", EntryPoint:="#9", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)>
        Public Shared Function _cs_crypto_generateRandomAlphaString64(<MarshalAs(UnmanagedType.LPStr)> ByVal RandomStringBuffer As System.Text.StringBuilder, ByVal Size As UInteger) As UInteger
        End Function

        Public Function cs_crypto_sha256_dll(ByVal Data As System.Text.StringBuilder, ByVal DataSize As UInteger, ByVal hashedstring As System.Text.StringBuilder) As UInteger
            ' The 64-bit DLL is required in a 64-bit process; loading the 32-bit one there fails.
            If (Environment.Is64BitProcess) Then
                Return _cs_crypto_sha256_dll64(Data, DataSize, hashedstring)
            Else
                Return _cs_crypto_sha256_dll(Data, DataSize, hashedstring)
            End If
        End Function

        Public Function cs_crypto_sha256_with_salt_dll(ByVal Data As System.Text.StringBuilder, ByVal DataSize As UInteger, ByVal salt As System.Text.StringBuilder, ByVal hashedstring As System.Text.StringBuilder) As UInteger
            If (Environment.Is64BitProcess) Then
                Return _cs_crypto_sha256_with_salt_dll64(Data, DataSize, salt, hashedstring)
            Else
                Return _cs_crypto_sha256_with_salt_dll(Data, DataSize, salt, hashedstring)
            End If
        End Function

        Public Function cs_crypto_generateRandomAlphaString(ByVal RandomStringBuffer As System.Text.StringBuilder, ByVal Size As UInteger) As UInteger
            If (Environment.Is64BitProcess) Then
                Return _cs_crypto_generateRandomAlphaString64(RandomStringBuffer, Size)
            Else
                Return _cs_crypto_generateRandomAlphaString(RandomStringBuffer, Size)
            End If
        End Function
    End Class
End Class
