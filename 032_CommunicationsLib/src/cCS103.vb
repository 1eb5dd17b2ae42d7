' Runs requests against a relay device over a serial port, a TCP address or an existing tunnel
' handle, all on one private thread per instance. Each public request method packs its arguments
' and the current login handlers into a parameter object, appends it to m_Queue with a task
' delegate, and returns True at once. task_Main runs the queued jobs one at a time in FIFO order.
' Each job calls the matching TeldiagKlassen.P30MCLKlass routine, maps the outcome to eResult and
' reports it through the caller's callback. Shared cancel state lets CancelCurrentOperation abort
' work in every instance, and Dispose stops the thread.
Imports System.Windows.Forms

''' <summary>
''' Instances are linked only through the Shared members SyncObject, CurrentOperationWorker and
''' CancelOperationFlag. A cancel raised for one instance therefore also aborts jobs of every other
''' instance until InitOperation is called.
''' </summary>
Public Class cCS103
    Implements IDisposable

    ''' <summary>
    ''' Outcome codes passed to every result callback. ProcessException maps exception types onto
    ''' the failure values. Operation_aborted also comes from the shared cancel flag or from a
    ''' cancelled login prompt. A job that sets no other value reports Failure_general, because each
    ''' task starts Res there.
    ''' </summary>
    Enum eResult
        Success
        Failure_timeout
        Failure_initialisation
        Failure_Cant_save_mcl
        Failure_Device_not_ready
        Failure_general
        Failure_login
        Operation_aborted
    End Enum

    ''' <summary>
    ''' Set by the constructor. Together with m_TunnelHandle it selects one of three library call
    ''' variants in each job: serial, Ethernet through a tunnel handle, or Ethernet through an IP
    ''' address.
    ''' </summary>
    Private Enum ConnectionTypeEnum
        SerialConnection
        EthernetConnection
    End Enum

    ''' <summary>
    ''' Numeric values are Success 0, ConfigurationError 1, CommunicationError 2 and
    ''' LoginRequiredError 6. The explicit 6 leaves 3 to 5 unnamed, so casting an integer in that
    ''' range gives a value with no name.
    ''' </summary>
    Enum SwitchBankResult
        Success
        ConfigurationError
        CommunicationError
        LoginRequiredError = 6
    End Enum

    ''' <summary>
    ''' task_GetDeviceMode builds these values from the library's integer reply. IEC61850Ed1Only is
    ''' not among the values that mapping produces.
    ''' </summary>
    Public Enum DeviceModeEnum
        Unknown
        IEC61850Ed1Only
        IEC61850Ed1
        IEC61850Ed2
        IEC60870_5_104
    End Enum

    ''' <summary>
    ''' One queue entry: the task delegate and the parameter object it receives. task_Main invokes
    ''' TaskFunction with TaskData, and each task DirectCasts the data back to its own parameter
    ''' class. A mismatched pair therefore throws InvalidCastException on the queue thread.
    ''' </summary>
    Private Class cQitem
        Private m_TaskFct As dTaskFct = Nothing
        Private m_TaskData As Object = Nothing

        Property TaskFunction() As dTaskFct
            Get
                Return m_TaskFct
            End Get
            Set(ByVal value As dTaskFct)
                m_TaskFct = value
            End Set
        End Property

        Property TaskData() As Object
            Get
                Return m_TaskData
            End Get
            Set(ByVal value As Object)
                m_TaskData = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Parameters for task_LogOff. Unlike the other parameter classes it carries no login handlers,
    ''' so a log-off never registers any with the library. LogOff overwrites the Address default
    ''' from settings.
    ''' </summary>
    Private Class cLogOffParams
        Public Address As Integer = My.Settings.Options_DefaultAddress_103
        Public CallbackFct As dLogOff_delegate = Nothing
    End Class

    ''' <summary>
    ''' Per-request state for the two bank-detail tasks. The login delegates are taken from the
    ''' instance fields when the request is queued, so handlers set later do not reach jobs already
    ''' waiting. IsLoginCancelled is written by LoginCancelled. The task reads it after the library
    ''' call and in its Catch block.
    ''' </summary>
    Private Class cBankParams
        Public Address As Integer = My.Settings.Options_DefaultAddress_103
        Public CallbackFct As dBankDetails_delegate = Nothing
        Public LoginRequiredFct As dLoginRequiredCS_delegate = Nothing
        Public LoginAcceptedFct As dLoginAcceptedCS_delegate = Nothing
        Public LoginCancelledFct As dLoginCancelledCS_delegate = Nothing
        Public IsLoginCancelled As Boolean

        ''' <summary>
        ''' Registered with the library as this job's login-required callback. All arguments pass
        ''' through unchanged. username and password are ByRef on both sides, so whatever the
        ''' captured handler writes flows back to the caller of this method. Returns -1 when no
        ''' handler was captured.
        ''' </summary>
        Public Function GetLoginAndPassword(type As String,
                                    softwareVersion As String,
                                    fNumber As String,
                                    availableUsernames As String(),
                                    ByRef username As String,
                                    usernameMaxLength As Integer,
                                    ByRef password As String,
                                    passwordMaxLength As Integer,
                                    errorCode As Integer,
                                    errorArg As Integer,
                                    authenticationMode As Integer,
                                    failedLoginCnt As Integer,
                                    lastSuccessfulLogin As String,
                                    lastFailedLogin As String,
                                    configDisabled As Boolean,
                                    defaultPasswordAllowed As Boolean,
                                    signatureKeysSupport As Integer) As Integer

            If (LoginRequiredFct IsNot Nothing) Then
                Return LoginRequiredFct(type,
                                     softwareVersion,
                                     fNumber,
                                     availableUsernames,
                                     username,
                                     usernameMaxLength,
                                     password,
                                     passwordMaxLength,
                                     errorCode,
                                     errorArg,
                                     authenticationMode,
                                     failedLoginCnt,
                                     lastSuccessfulLogin,
                                     lastFailedLogin,
                                     configDisabled,
                                     defaultPasswordAllowed,
                                     signatureKeysSupport)
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Passes the accepted-login notice, with device type and software version, to the captured
        ''' handler and returns its integer. Returns -1 if no handler was set.
        ''' </summary>
        Public Function LoginAccepted(type As String, softwareVersion As String) As Integer
            If (LoginAcceptedFct IsNot Nothing) Then
                Return LoginAcceptedFct(type, softwareVersion)
            Else
                Return -1
            End If
        End Function

        Public Sub LoginCancelled()
            ' The flag is set before the optional handler runs. Even with no handler, the task
            ' still reports Operation_aborted once the library call returns or throws.
            IsLoginCancelled = True

            If (LoginCancelledFct IsNot Nothing) Then LoginCancelledFct()
        End Sub
    End Class

    ''' <summary>
    ''' Same login forwarding as cBankParams, paired with a dSwitch_delegate result callback that
    ''' receives only an eResult.
    ''' </summary>
    Private Class cSwitchParams
        Public Address As Integer = My.Settings.Options_DefaultAddress_103
        Public CallbackFct As dSwitch_delegate = Nothing
        Public LoginRequiredFct As dLoginRequiredCS_delegate = Nothing
        Public LoginAcceptedFct As dLoginAcceptedCS_delegate = Nothing
        Public LoginCancelledFct As dLoginCancelledCS_delegate = Nothing
        Public IsLoginCancelled As Boolean

        ''' <summary>
        ''' The parameter list mirrors dLoginRequiredCS_delegate one to one. Prompt details such as
        ''' failedLoginCnt, lastFailedLogin and configDisabled reach the handler exactly as the
        ''' library passes them.
        ''' </summary>
        Public Function GetLoginAndPassword(type As String,
                                    softwareVersion As String,
                                    fNumber As String,
                                    availableUsernames As String(),
                                    ByRef username As String,
                                    usernameMaxLength As Integer,
                                    ByRef password As String,
                                    passwordMaxLength As Integer,
                                    errorCode As Integer,
                                    errorArg As Integer,
                                    authenticationMode As Integer,
                                    failedLoginCnt As Integer,
                                    lastSuccessfulLogin As String,
                                    lastFailedLogin As String,
                                    configDisabled As Boolean,
                                    defaultPasswordAllowed As Boolean,
                                    signatureKeysSupport As Integer) As Integer

            If (LoginRequiredFct IsNot Nothing) Then
                Return LoginRequiredFct(type,
                                     softwareVersion,
                                     fNumber,
                                     availableUsernames,
                                     username,
                                     usernameMaxLength,
                                     password,
                                     passwordMaxLength,
                                     errorCode,
                                     errorArg,
                                     authenticationMode,
                                     failedLoginCnt,
                                     lastSuccessfulLogin,
                                     lastFailedLogin,
                                     configDisabled,
                                     defaultPasswordAllowed,
                                     signatureKeysSupport)
            Else
                Return -1
            End If
        End Function

        Public Function LoginAccepted(type As String, softwareVersion As String) As Integer
            If (LoginAcceptedFct IsNot Nothing) Then
                Return LoginAcceptedFct(type, softwareVersion)
            Else
                Return -1
            End If
        End Function

        Public Sub LoginCancelled()
            ' Setting the flag here is what makes task_SwitchBanks report Operation_aborted
            ' instead of Success or a mapped exception.
            IsLoginCancelled = True

            If (LoginCancelledFct IsNot Nothing) Then LoginCancelledFct()
        End Sub
    End Class

    ''' <summary>
    ''' Used by both the upload tasks and task_Download. Filename goes to the library unchanged.
    ''' ProgressFct is set only by the overloads that take pProgressFct; otherwise it stays Nothing
    ''' and progress reports are dropped.
    ''' </summary>
    Private Class cTransferParams
        Public Address As Integer = My.Settings.Options_DefaultAddress_103
        Public Filename As String = String.Empty
        Public CallbackFct As dTransfer_delegate = Nothing
        Public ProgressFct As dProgress_delegate = Nothing
        Public LoginRequiredFct As dLoginRequiredCS_delegate = Nothing
        Public LoginAcceptedFct As dLoginAcceptedCS_delegate = Nothing
        Public LoginCancelledFct As dLoginCancelledCS_delegate = Nothing
        Public IsLoginCancelled As Boolean

        ''' <summary>
        ''' Same forwarding as the other parameter classes. The handler's return value is returned
        ''' to the library untouched, and -1 stands for no handler.
        ''' </summary>
        Public Function GetLoginAndPassword(type As String,
                                    softwareVersion As String,
                                    fNumber As String,
                                    availableUsernames As String(),
                                    ByRef username As String,
                                    usernameMaxLength As Integer,
                                    ByRef password As String,
                                    passwordMaxLength As Integer,
                                    errorCode As Integer,
                                    errorArg As Integer,
                                    authenticationMode As Integer,
                                    failedLoginCnt As Integer,
                                    lastSuccessfulLogin As String,
                                    lastFailedLogin As String,
                                    configDisabled As Boolean,
                                    defaultPasswordAllowed As Boolean,
                                    signatureKeysSupport As Integer) As Integer

            If (LoginRequiredFct IsNot Nothing) Then
                Return LoginRequiredFct(type,
                                     softwareVersion,
                                     fNumber,
                                     availableUsernames,
                                     username,
                                     usernameMaxLength,
                                     password,
                                     passwordMaxLength,
                                     errorCode,
                                     errorArg,
                                     authenticationMode,
                                     failedLoginCnt,
                                     lastSuccessfulLogin,
                                     lastFailedLogin,
                                     configDisabled,
                                     defaultPasswordAllowed,
                                     signatureKeysSupport)
            Else
                Return -1
            End If
        End Function

        Public Function LoginAccepted(type As String, softwareVersion As String) As Integer
            If (LoginAcceptedFct IsNot Nothing) Then
                Return LoginAcceptedFct(type, softwareVersion)
            Else
                Return -1
            End If
        End Function

        Public Sub LoginCancelled()
            ' During a transfer, the task checks this flag after the library returns. A cancelled
            ' login therefore overrides a completed transfer and yields Operation_aborted.
            IsLoginCancelled = True

            If (LoginCancelledFct IsNot Nothing) Then LoginCancelledFct()
        End Sub
    End Class

    ''' <summary>
    ''' Parameters for task_Identify. The callback receives the identity string read by the serial
    ''' identify routine.
    ''' </summary>
    Private Class cIdParams
        Public Address As Integer = My.Settings.Options_DefaultAddress_103
        Public CallbackFct As dIdentify_delegate = Nothing
        Public LoginRequiredFct As dLoginRequiredCS_delegate = Nothing
        Public LoginAcceptedFct As dLoginAcceptedCS_delegate = Nothing
        Public LoginCancelledFct As dLoginCancelledCS_delegate = Nothing
        Public IsLoginCancelled As Boolean

        Public Function GetLoginAndPassword(type As String,
                                    softwareVersion As String,
                                    fNumber As String,
                                    availableUsernames As String(),
                                    ByRef username As String,
                                    usernameMaxLength As Integer,
                                    ByRef password As String,
                                    passwordMaxLength As Integer,
                                    errorCode As Integer,
                                    errorArg As Integer,
                                    authenticationMode As Integer,
                                    failedLoginCnt As Integer,
                                    lastSuccessfulLogin As String,
                                    lastFailedLogin As String,
                                    configDisabled As Boolean,
                                    defaultPasswordAllowed As Boolean,
                                    signatureKeysSupport As Integer) As Integer

            If (LoginRequiredFct IsNot Nothing) Then
                Return LoginRequiredFct(type,
                                     softwareVersion,
                                     fNumber,
                                     availableUsernames,
                                     username,
                                     usernameMaxLength,
                                     password,
                                     passwordMaxLength,
                                     errorCode,
                                     errorArg,
                                     authenticationMode,
                                     failedLoginCnt,
                                     lastSuccessfulLogin,
                                     lastFailedLogin,
                                     configDisabled,
                                     defaultPasswordAllowed,
                                     signatureKeysSupport)
            Else
                Return -1
            End If
        End Function

        Public Function LoginAccepted(type As String, softwareVersion As String) As Integer
            If (LoginAcceptedFct IsNot Nothing) Then
                Return LoginAcceptedFct(type, softwareVersion)
            Else
                Return -1
            End If
        End Function

        Public Sub LoginCancelled()
            IsLoginCancelled = True

            If (LoginCancelledFct IsNot Nothing) Then LoginCancelledFct()
        End Sub
    End Class

    ''' <summary>
    ''' Parameters for task_GetSoftwareVersion. Its callback receives only the part of the identify
    ''' reply after the first dash.
    ''' </summary>
    Private Class cGetSVParams
        Public Address As Integer = My.Settings.Options_DefaultAddress_103
        Public CallbackFct As dGetSoftwareVersion_delegate = Nothing
        Public LoginRequiredFct As dLoginRequiredCS_delegate = Nothing
        Public LoginAcceptedFct As dLoginAcceptedCS_delegate = Nothing
        Public LoginCancelledFct As dLoginCancelledCS_delegate = Nothing
        Public IsLoginCancelled As Boolean

        Public Function GetLoginAndPassword(type As String,
                                    softwareVersion As String,
                                    fNumber As String,
                                    availableUsernames As String(),
                                    ByRef username As String,
                                    usernameMaxLength As Integer,
                                    ByRef password As String,
                                    passwordMaxLength As Integer,
                                    errorCode As Integer,
                                    errorArg As Integer,
                                    authenticationMode As Integer,
                                    failedLoginCnt As Integer,
                                    lastSuccessfulLogin As String,
                                    lastFailedLogin As String,
                                    configDisabled As Boolean,
                                    defaultPasswordAllowed As Boolean,
                                    signatureKeysSupport As Integer) As Integer

            If (LoginRequiredFct IsNot Nothing) Then
                Return LoginRequiredFct(type,
                                     softwareVersion,
                                     fNumber,
                                     availableUsernames,
                                     username,
                                     usernameMaxLength,
                                     password,
                                     passwordMaxLength,
                                     errorCode,
                                     errorArg,
                                     authenticationMode,
                                     failedLoginCnt,
                                     lastSuccessfulLogin,
                                     lastFailedLogin,
                                     configDisabled,
                                     defaultPasswordAllowed,
                                     signatureKeysSupport)
            Else
                Return -1
            End If
        End Function

        Public Function LoginAccepted(type As String, softwareVersion As String) As Integer
            If (LoginAcceptedFct IsNot Nothing) Then
                Return LoginAcceptedFct(type, softwareVersion)
            Else
                Return -1
            End If
        End Function

        Public Sub LoginCancelled()
            IsLoginCancelled = True

            If (LoginCancelledFct IsNot Nothing) Then LoginCancelledFct()
        End Sub
    End Class

    ''' <summary>
    ''' Parameters for task_IsIECGroupEnabled. The callback receives a Boolean alongside the
    ''' eResult.
    ''' </summary>
    Private Class cIsIECGroupEnabledParams
        Public Address As Integer = My.Settings.Options_DefaultAddress_103
        Public CallbackFct As dIsIECGroupEnabled_delegate = Nothing
        Public LoginRequiredFct As dLoginRequiredCS_delegate = Nothing
        Public LoginAcceptedFct As dLoginAcceptedCS_delegate = Nothing
        Public LoginCancelledFct As dLoginCancelledCS_delegate = Nothing
        Public IsLoginCancelled As Boolean

        Public Function GetLoginAndPassword(type As String,
                                    softwareVersion As String,
                                    fNumber As String,
                                    availableUsernames As String(),
                                    ByRef username As String,
                                    usernameMaxLength As Integer,
                                    ByRef password As String,
                                    passwordMaxLength As Integer,
                                    errorCode As Integer,
                                    errorArg As Integer,
                                    authenticationMode As Integer,
                                    failedLoginCnt As Integer,
                                    lastSuccessfulLogin As String,
                                    lastFailedLogin As String,
                                    configDisabled As Boolean,
                                    defaultPasswordAllowed As Boolean,
                                    signatureKeysSupport As Integer) As Integer

            If (LoginRequiredFct IsNot Nothing) Then
                Return LoginRequiredFct(type,
                                     softwareVersion,
                                     fNumber,
                                     availableUsernames,
                                     username,
                                     usernameMaxLength,
                                     password,
                                     passwordMaxLength,
                                     errorCode,
                                     errorArg,
                                     authenticationMode,
                                     failedLoginCnt,
                                     lastSuccessfulLogin,
                                     lastFailedLogin,
                                     configDisabled,
                                     defaultPasswordAllowed,
                                     signatureKeysSupport)
            Else
                Return -1
            End If
        End Function

        Public Function LoginAccepted(type As String, softwareVersion As String) As Integer
            If (LoginAcceptedFct IsNot Nothing) Then
                Return LoginAcceptedFct(type, softwareVersion)
            Else
                Return -1
            End If
        End Function

        Public Sub LoginCancelled()
            IsLoginCancelled = True

            If (LoginCancelledFct IsNot Nothing) Then LoginCancelledFct()
        End Sub
    End Class

    ''' <summary>
    ''' Parameters for task_IsGeneralEnableUserEnabled, built the same way as
    ''' cIsIECGroupEnabledParams.
    ''' </summary>
    Private Class cIsGeneralEnableUserEnabledParams
        Public Address As Integer = My.Settings.Options_DefaultAddress_103
        Public CallbackFct As dIsGeneralEnableUserEnabled_delegate = Nothing
        Public LoginRequiredFct As dLoginRequiredCS_delegate = Nothing
        Public LoginAcceptedFct As dLoginAcceptedCS_delegate = Nothing
        Public LoginCancelledFct As dLoginCancelledCS_delegate = Nothing
        Public IsLoginCancelled As Boolean

        Public Function GetLoginAndPassword(type As String,
                                    softwareVersion As String,
                                    fNumber As String,
                                    availableUsernames As String(),
                                    ByRef username As String,
                                    usernameMaxLength As Integer,
                                    ByRef password As String,
                                    passwordMaxLength As Integer,
                                    errorCode As Integer,
                                    errorArg As Integer,
                                    authenticationMode As Integer,
                                    failedLoginCnt As Integer,
                                    lastSuccessfulLogin As String,
                                    lastFailedLogin As String,
                                    configDisabled As Boolean,
                                    defaultPasswordAllowed As Boolean,
                                    signatureKeysSupport As Integer) As Integer

            If (LoginRequiredFct IsNot Nothing) Then
                Return LoginRequiredFct(type,
                                     softwareVersion,
                                     fNumber,
                                     availableUsernames,
                                     username,
                                     usernameMaxLength,
                                     password,
                                     passwordMaxLength,
                                     errorCode,
                                     errorArg,
                                     authenticationMode,
                                     failedLoginCnt,
                                     lastSuccessfulLogin,
                                     lastFailedLogin,
                                     configDisabled,
                                     defaultPasswordAllowed,
                                     signatureKeysSupport)
            Else
                Return -1
            End If
        End Function

        Public Function LoginAccepted(type As String, softwareVersion As String) As Integer
            If (LoginAcceptedFct IsNot Nothing) Then
                Return LoginAcceptedFct(type, softwareVersion)
            Else
                Return -1
            End If
        End Function

        Public Sub LoginCancelled()
            IsLoginCancelled = True

            If (LoginCancelledFct IsNot Nothing) Then LoginCancelledFct()
        End Sub
    End Class

    ''' <summary>
    ''' Parameters for task_GetDeviceMode. The callback receives a DeviceModeEnum rather than the
    ''' raw integer.
    ''' </summary>
    Private Class cGetDeviceModeParams
        Public Address As Integer = My.Settings.Options_DefaultAddress_103
        Public CallbackFct As dGetDeviceMode_delegate = Nothing
        Public LoginRequiredFct As dLoginRequiredCS_delegate = Nothing
        Public LoginAcceptedFct As dLoginAcceptedCS_delegate = Nothing
        Public LoginCancelledFct As dLoginCancelledCS_delegate = Nothing
        Public IsLoginCancelled As Boolean

        Public Function GetLoginAndPassword(type As String,
                                    softwareVersion As String,
                                    fNumber As String,
                                    availableUsernames As String(),
                                    ByRef username As String,
                                    usernameMaxLength As Integer,
                                    ByRef password As String,
                                    passwordMaxLength As Integer,
                                    errorCode As Integer,
                                    errorArg As Integer,
                                    authenticationMode As Integer,
                                    failedLoginCnt As Integer,
                                    lastSuccessfulLogin As String,
                                    lastFailedLogin As String,
                                    configDisabled As Boolean,
                                    defaultPasswordAllowed As Boolean,
                                    signatureKeysSupport As Integer) As Integer

            If (LoginRequiredFct IsNot Nothing) Then
                Return LoginRequiredFct(type,
                                     softwareVersion,
                                     fNumber,
                                     availableUsernames,
                                     username,
                                     usernameMaxLength,
                                     password,
                                     passwordMaxLength,
                                     errorCode,
                                     errorArg,
                                     authenticationMode,
                                     failedLoginCnt,
                                     lastSuccessfulLogin,
                                     lastFailedLogin,
                                     configDisabled,
                                     defaultPasswordAllowed,
                                     signatureKeysSupport)
            Else
                Return -1
            End If
        End Function

        Public Function LoginAccepted(type As String, softwareVersion As String) As Integer
            If (LoginAcceptedFct IsNot Nothing) Then
                Return LoginAcceptedFct(type, softwareVersion)
            Else
                Return -1
            End If
        End Function

        Public Sub LoginCancelled()
            IsLoginCancelled = True

            If (LoginCancelledFct IsNot Nothing) Then LoginCancelledFct()
        End Sub
    End Class

    ''' <summary>
    ''' Parameters for task_Version. The captured login handlers are registered even though the
    ''' version routines receive no worker.
    ''' </summary>
    Private Class cVerParams
        Public Address As Integer = My.Settings.Options_DefaultAddress_103
        Public CallbackFct As dVersion_delegate = Nothing
        Public LoginRequiredFct As dLoginRequiredCS_delegate = Nothing
        Public LoginAcceptedFct As dLoginAcceptedCS_delegate = Nothing
        Public LoginCancelledFct As dLoginCancelledCS_delegate = Nothing
        Public IsLoginCancelled As Boolean

        Public Function GetLoginAndPassword(type As String,
                                    softwareVersion As String,
                                    fNumber As String,
                                    availableUsernames As String(),
                                    ByRef username As String,
                                    usernameMaxLength As Integer,
                                    ByRef password As String,
                                    passwordMaxLength As Integer,
                                    errorCode As Integer,
                                    errorArg As Integer,
                                    authenticationMode As Integer,
                                    failedLoginCnt As Integer,
                                    lastSuccessfulLogin As String,
                                    lastFailedLogin As String,
                                    configDisabled As Boolean,
                                    defaultPasswordAllowed As Boolean,
                                    signatureKeysSupport As Integer) As Integer

            If (LoginRequiredFct IsNot Nothing) Then
                Return LoginRequiredFct(type,
                                     softwareVersion,
                                     fNumber,
                                     availableUsernames,
                                     username,
                                     usernameMaxLength,
                                     password,
                                     passwordMaxLength,
                                     errorCode,
                                     errorArg,
                                     authenticationMode,
                                     failedLoginCnt,
                                     lastSuccessfulLogin,
                                     lastFailedLogin,
                                     configDisabled,
                                     defaultPasswordAllowed,
                                     signatureKeysSupport)
            Else
                Return -1
            End If
        End Function

        Public Function LoginAccepted(type As String, softwareVersion As String) As Integer
            If (LoginAcceptedFct IsNot Nothing) Then
                Return LoginAcceptedFct(type, softwareVersion)
            Else
                Return -1
            End If
        End Function

        Public Sub LoginCancelled()
            IsLoginCancelled = True

            If (LoginCancelledFct IsNot Nothing) Then LoginCancelledFct()
        End Sub
    End Class

    ''' <summary>
    ''' Milliseconds each task sleeps between checks of m_Busy while waiting to start. With 500, a
    ''' task sees a cleared flag up to half a second late.
    ''' </summary>
    Private Const WAIT_PERIOD = 500

    'fields used for communication via serial connection
    Private m_Port As String = "COM1"
    ''' <summary>
    ''' The serial constructor overwrites these values. The Ethernet constructors keep the defaults,
    ''' and the tasks that call only serial routines (identify, software version, IEC group, general
    ''' enable user, device mode) then use them.
    ''' </summary>
    Private m_Baud As Long = 19200L
    Private m_Parity As IO.Ports.Parity = IO.Ports.Parity.Even

    'fields used for communication via Ethernet connection
    Private m_IpAddress As String = "0.0.0.0"
    ''' <summary>
    ''' Non-zero only after the tunnel constructor. Every Ethernet branch tests it first and uses
    ''' the IP address, bay address and TCP port only when it is IntPtr.Zero.
    ''' </summary>
    Private m_TunnelHandle As System.IntPtr = System.IntPtr.Zero
    Private m_BayAddress As Long = 0L
    Private m_TcpPort As Long = 0L

    'common fields
    Private m_Timeout As Long = 10000L
    Private m_ConnectionType As ConnectionTypeEnum = ConnectionTypeEnum.SerialConnection

    ''' <summary>
    ''' True while a task is past its wait loop and talking to the device. Tasks set and clear it
    ''' themselves, task_Main reads it before taking the next entry, and IsBusy exposes it. It is a
    ''' plain field written without a lock.
    ''' </summary>
    Private m_Busy As Boolean = False
    ''' <summary>
    ''' Shared by all instances. Guards the start-of-job check of CancelOperationFlag and each
    ''' access to CurrentOperationWorker.
    ''' </summary>
    Private Shared SyncObject As New Object
    ''' <summary>
    ''' m_Running keeps task_Main looping. Dispose clears it and then waits for task_Main to set
    ''' m_Stopped on its way out.
    ''' </summary>
    Private m_Running As Boolean = True
    Private m_Stopped As Boolean = False
    ''' <summary>
    ''' FIFO list of cQitem entries. Additions and removals lock the list itself. An entry stays at
    ''' index 0 while its task runs and is removed only after the task returns, so Count includes
    ''' the running job.
    ''' </summary>
    Private m_Queue As New ArrayList()

    ''' <summary>
    ''' These three fields are written only by vBankDetails.
    ''' </summary>
    Private m_bankresult As eResult
    Private m_BankID As String = Nothing
    Private m_Bankversion As String = Nothing
    Private SWITCHBANK_RESULTCONST As Integer = &H6A

    Const SWITCHBANK_ADDR_HIGH As Integer = &H68
    Const SWITCHBANK_ADDR_LOW As Integer = &H2B
    Const SWITCHBANK_TELEGRAMTYP As Integer = &H29

    Const COMMUNICATIONLINK_ADDR_HIGH As Integer = &H69
    Const COMMUNICATIONLINK_ADDR_LOW As Integer = &HB4

    ''' <summary>
    ''' Worker of the job currently running in any instance. Each task replaces it at job start. In
    ''' Finally a task clears it only if it still holds that task's own worker, so an older job
    ''' cannot wipe a newer job's worker.
    ''' </summary>
    Private Shared CurrentOperationWorker As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Shared cancel latch. Once set, every job of every instance that reaches its start-of-job
    ''' check returns Operation_aborted without touching the device. This lasts until InitOperation
    ''' clears it.
    ''' </summary>
    Private Shared CancelOperationFlag As Boolean
    ''' <summary>
    ''' Filled by the Set...Handler methods. Each request method copies the current values into its
    ''' parameter object at queue time.
    ''' </summary>
    Private loginRequiredFct As dLoginRequiredCS_delegate
    Private loginAcceptedFct As dLoginAcceptedCS_delegate
    Private loginCancelledFct As dLoginCancelledCS_delegate

    ''' <summary>
    ''' Callable from any thread. CancelAsync only marks the worker's cancellation request; the
    ''' routine that received the worker must observe it to stop early. The flag is set too, so the
    ''' running job reports Operation_aborted when it returns or throws, and later jobs abort at
    ''' their start.
    ''' </summary>
    Public Shared Sub CancelCurrentOperation()
        SyncLock SyncObject

            If CurrentOperationWorker IsNot Nothing Then
                CurrentOperationWorker.CancelAsync()
            End If

            CancelOperationFlag = True
        End SyncLock
    End Sub

    Public Shared Sub InitOperation()
        ' Must be called after a cancel before new requests can run; otherwise every queued job
        ' aborts immediately. This write does not take SyncObject.
        CancelOperationFlag = False
    End Sub

    ''' <summary>
    ''' The queue thread starts at once. A new Thread is a foreground thread by default, so it keeps
    ''' the process alive until Dispose stops it. Timeout is passed unchanged into every library
    ''' call.
    ''' </summary>
    Public Sub New(ByVal ComPort As String, ByVal BaudRate As Long, ByVal Parity As System.IO.Ports.Parity, ByVal Timeout As Long)
        m_Port = ComPort
        m_Baud = BaudRate
        m_Parity = Parity
        m_Timeout = Timeout
        m_ConnectionType = ConnectionTypeEnum.SerialConnection

        Dim MainThread As New System.Threading.Thread(AddressOf task_Main)
        MainThread.Start()
    End Sub

    'bulid a object that communicate through an  Ethernet connection with a CS103 device at a given bay address
    Public Sub New(ByVal IpAddress As String, ByVal BayAddres As Long, ByVal Timeout As Long, ByVal TcpPort As Long)
        ' m_TunnelHandle stays IntPtr.Zero, so jobs take the IP branch with this address,
        ' BayAddres and TcpPort.
        m_IpAddress = IpAddress
        m_BayAddress = BayAddres
        m_TcpPort = TcpPort
        m_Timeout = Timeout
        m_ConnectionType = ConnectionTypeEnum.EthernetConnection

        Dim MainThread As New System.Threading.Thread(AddressOf task_Main)
        MainThread.Start()
    End Sub

    'bulid a object that communicate  with a CS103 device through an existing Ethernet connection
    Public Sub New(ByVal TunnelHandle As IntPtr, ByVal Timeout As Long)
        m_TunnelHandle = TunnelHandle
        m_Timeout = Timeout
        m_ConnectionType = ConnectionTypeEnum.EthernetConnection

        ' As in the other constructors, the thread is started after all fields are set, so
        ' task_Main never sees half-initialised connection settings.
        Dim MainThread As New System.Threading.Thread(AddressOf task_Main)
        MainThread.Start()
    End Sub


    'set the handler that is called when a login is required
    Public Sub SetLoginRequiredHandler(ByVal loginHandler As dLoginRequiredCS_delegate)
        ' Affects only requests queued after this call, because each request captures the handler
        ' when it is queued.
        loginRequiredFct = loginHandler
    End Sub

    'set the handler that is called when a login has been accepted 
    Public Sub SetLoginAcceptedHandler(ByVal loginAcceptedHandler As dLoginAcceptedCS_delegate)
        ' Captured the same way as the login-required handler, so it must be set before the
        ' requests that should use it are queued.
        loginAcceptedFct = loginAcceptedHandler
    End Sub

    'set the handler that is called when a login has been canceled
    Public Sub SetLoginCancelledHandler(ByVal loginCancelledHandler As dLoginCancelledCS_delegate)
        ' Whether or not a handler is set, a cancelled login is still reported as
        ' Operation_aborted through the parameter object's IsLoginCancelled flag.
        loginCancelledFct = loginCancelledHandler
    End Sub

    ''' <summary>
    ''' Queues a log-off and returns True without waiting. Addr is narrowed to the Integer Address
    ''' field here, so a value outside the Integer range throws OverflowException on the caller's
    ''' thread before anything is queued.
    ''' </summary>
    Public Function LogOff(ByVal Addr As Long, ByRef pCallbackFct As dLogOff_delegate) As Boolean
        Dim Params As New cLogOffParams With {.Address = Addr, .CallbackFct = pCallbackFct}
        Dim task As New dTaskFct(AddressOf task_LogOff)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Queues the job and returns True at once; the outcome only arrives through pCallbackFct,
    ''' on the queue thread. Addr is converted to the Integer Address field when the job is
    ''' queued. The login handlers set at this moment are captured into the job.
    ''' </summary>
    Public Function GetActiveBankDetails(ByVal Addr As Long, ByRef pCallbackFct As dBankDetails_delegate) As Boolean
        Dim Params As New cBankParams With {.Address = Addr, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_ActiveBankDetails)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Same contract as GetActiveBankDetails, but it queues task_InActiveBankDetails.
    ''' </summary>
    Public Function GetInactiveBankDetails(ByVal Addr As Long, ByRef pCallbackFct As dBankDetails_delegate) As Boolean
        Dim Params As New cBankParams With {.Address = Addr, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_InActiveBankDetails)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' The result callback receives only an eResult; no bank information comes back.
    ''' </summary>
    Public Function SwitchBanks(ByVal Addr As Long, ByRef pCallbackFct As dSwitch_delegate) As Boolean
        Dim Params As New cSwitchParams With {.Address = Addr, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_SwitchBanks)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Overload without progress. ProgressFct stays Nothing, so Upload_Progress drops every report
    ''' for this job.
    ''' </summary>
    Public Function UploadActiveBank(ByVal Addr As Long, ByVal Filename As String, ByRef pCallbackFct As dTransfer_delegate) As Boolean
        Dim Params As New cTransferParams With {.Address = Addr, .Filename = Filename, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_UploadActiveBank)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Like the overload above, plus pProgressFct. The task keeps it in m_UploadProgFct for the
    ''' length of the job and passes it each percentage the worker reports.
    ''' </summary>
    Public Function UploadActiveBank(ByVal Addr As Long, ByVal Filename As String, ByRef pCallbackFct As dTransfer_delegate, ByRef pProgressFct As dProgress_delegate) As Boolean
        Dim Params As New cTransferParams With {.Address = Addr, .Filename = Filename, .CallbackFct = pCallbackFct, .ProgressFct = pProgressFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_UploadActiveBank)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Inactive-bank counterpart of UploadActiveBank, without progress reporting.
    ''' </summary>
    Public Function UploadInactiveBank(ByVal Addr As Long, ByVal Filename As String, ByRef pCallbackFct As dTransfer_delegate) As Boolean
        Dim Params As New cTransferParams With {.Address = Addr, .Filename = Filename, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_UploadInactiveBank)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Inactive-bank counterpart with progress. Upload_Progress serves both upload directions
    ''' because only one job runs at a time.
    ''' </summary>
    Public Function UploadInactiveBank(ByVal Addr As Long, ByVal Filename As String, ByRef pCallbackFct As dTransfer_delegate, ByRef pProgressFct As dProgress_delegate) As Boolean
        Dim Params As New cTransferParams With {.Address = Addr, .Filename = Filename, .CallbackFct = pCallbackFct, .ProgressFct = pProgressFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_UploadInactiveBank)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' task_Identify calls the serial identify routine whichever constructor built this instance.
    ''' </summary>
    Public Function IdentifyRelay(ByVal Addr As Long, ByRef pCallbackFct As dIdentify_delegate) As Boolean
        Dim Params As New cIdParams With {.Address = Addr, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_Identify)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Uses the same identify routine as IdentifyRelay. The task then passes on only the text after
    ''' the first dash.
    ''' </summary>
    Public Function GetSoftwareVersion(ByVal Addr As Long, ByRef pCallbackFct As dGetSoftwareVersion_delegate) As Boolean
        Dim Params As New cGetSVParams With {.Address = Addr, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_GetSoftwareVersion)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Serial-only read. The Boolean stays False when the library call throws.
    ''' </summary>
    Public Function IsIECGroupEnabled(ByVal Addr As Long, ByRef pCallbackFct As dIsIECGroupEnabled_delegate) As Boolean
        Dim Params As New cIsIECGroupEnabledParams With {.Address = Addr, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_IsIECGroupEnabled)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Same pattern as IsIECGroupEnabled, reading a different device setting through the serial
    ''' routine.
    ''' </summary>
    Public Function IsGeneralEnableUserEnabled(ByVal Addr As Long, ByRef pCallbackFct As dIsGeneralEnableUserEnabled_delegate) As Boolean
        Dim Params As New cIsGeneralEnableUserEnabledParams With {.Address = Addr, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_IsGeneralEnableUserEnabled)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' The callback receives a DeviceModeEnum built in task_GetDeviceMode, not the library's
    ''' integer.
    ''' </summary>
    Public Function GetDeviceMode(ByVal Addr As Long, ByRef pCallbackFct As dGetDeviceMode_delegate) As Boolean
        Dim Params As New cGetDeviceModeParams With {.Address = Addr, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_GetDeviceMode)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Queues task_Download, which holds the result callback back by 2500 ms after the library
    ''' routine returns.
    ''' </summary>
    Public Function DownloadConfiguration(ByVal Addr As Long, ByVal Filename As String, ByRef pCallbackFct As dTransfer_delegate) As Boolean
        Dim Params As New cTransferParams With {.Address = Addr, .Filename = Filename, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_Download)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' Progress overload. The delegate is kept in m_DownloadProgFct, separate from the upload
    ''' progress field, and cleared when the job ends.
    ''' </summary>
    Public Function DownloadConfiguration(ByVal Addr As Long, ByVal Filename As String, ByRef pCallbackFct As dTransfer_delegate, ByRef pProgressFct As dProgress_delegate) As Boolean
        Dim Params As New cTransferParams With {.Address = Addr, .Filename = Filename, .CallbackFct = pCallbackFct, .ProgressFct = pProgressFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_Download)
        Queue_work_item(task, Params)

        Return True
    End Function

    ''' <summary>
    ''' The version routines take no worker, so CancelCurrentOperation cannot hand them a
    ''' cancellation request. Only the flag check after the call applies.
    ''' </summary>
    Public Function GetMCLVersion(ByVal Addr As Long, ByRef pCallbackFct As dVersion_delegate) As Boolean
        Dim Params As New cVerParams With {.Address = Addr, .CallbackFct = pCallbackFct, .LoginRequiredFct = Me.loginRequiredFct, .LoginAcceptedFct = Me.loginAcceptedFct, .LoginCancelledFct = Me.loginCancelledFct}
        Dim task As New dTaskFct(AddressOf task_Version)
        Queue_work_item(task, Params)

        Return True
    End Function

    Public ReadOnly Property IsBusy As Boolean
        Get
            ' Reflects only whether a task is past its wait loop. Jobs that are queued but not yet
            ' started leave it False.
            Return (m_Busy)
        End Get
    End Property

    ''' <summary>
    ''' The ByRef parameters are only read. Appending under the list lock lets callers on any thread
    ''' queue work while task_Main removes finished entries.
    ''' </summary>
    Private Sub Queue_work_item(ByRef WorkFct As dTaskFct, ByRef Params As Object)
        Dim item As New cQitem() With {.TaskFunction = WorkFct, .TaskData = Params}

        SyncLock m_Queue
            m_Queue.Add(item)
        End SyncLock
    End Sub

    'The main object task that handles work in the queue
    Private Sub task_Main()
        ' m_Running is checked only between iterations, so the loop ends after the current job
        ' returns. Entries still in m_Queue are never run and get no callback.
        While (m_Running = True)
            If m_Busy = False Then
                ' Polls every 100 ms while idle, so each job starts at least 100 ms after the
                ' previous one ended.
                System.Threading.Thread.Sleep(100)
                ' Count is read without the lock; only Add and RemoveAt take it.
                If m_Queue.Count > 0 Then
                    Dim item As cQitem = Nothing
                    ' Peeks instead of dequeuing, so the entry stays at index 0 while it runs. The
                    ' Try turns a failed read into Nothing, and the loop then simply polls again.
                    Try
                        item = m_Queue.Item(0)
                    Catch
                        item = Nothing
                    End Try

                    If item IsNot Nothing Then
                        ' Runs synchronously on this thread, so jobs never overlap within one
                        ' instance. The task's result callback is also invoked from here.
                        item.TaskFunction.Invoke(item.TaskData)
                        ' Processes any Windows messages queued for this thread before the entry
                        ' is removed.
                        System.Windows.Forms.Application.DoEvents()
                        SyncLock m_Queue
                            ' Removed only after the task returns, so a request queued from inside
                            ' a callback lands behind this entry and runs next.
                            m_Queue.RemoveAt(0)
                        End SyncLock
                    End If
                End If
            End If
        End While

        ' Signals Dispose that the loop has ended.
        m_Stopped = True
    End Sub

    'worker tasks

    Private Sub task_LogOff(ByVal Obj As Object)
        ' Every task_ method follows these steps. Wait for m_Busy and claim it. Check the cancel
        ' flag and publish a fresh worker under SyncObject. Call the library branch for the
        ' connection. In Finally, report Res, release m_Busy and clear the worker slot. This task
        ' registers no login handlers.
        Dim Params As cLogOffParams = DirectCast(Obj, cLogOffParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        ' task_Main invokes a task only when m_Busy is False, so in that path the wait loop above
        ' falls straight through.
        m_Busy = True

        ' Res starts at Failure_general, so any path that leaves it unchanged reports a general
        ' failure.
        Dim Res As eResult = eResult.Failure_general
        Dim worker As System.ComponentModel.BackgroundWorker = Nothing

        Try

            SyncLock SyncObject
                ' Exit Sub inside SyncLock and Try still releases the lock and runs Finally. The
                ' callback therefore receives Operation_aborted, m_Busy is cleared and worker is
                ' still Nothing.
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                ' A new worker for each job. It is never started with RunWorkerAsync here; it is
                ' passed into the library call and published as CurrentOperationWorker so
                ' CancelCurrentOperation can call CancelAsync on it.
                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            ' Branch order: serial first; otherwise the tunnel handle if non-zero; otherwise the
            ' IP address with bay address and TCP port.
            If Me.m_ConnectionType = ConnectionTypeEnum.SerialConnection Then
                TeldiagKlassen.P30MCLKlass.configureAndLogOff(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)
            Else
                If (Me.m_TunnelHandle <> System.IntPtr.Zero) Then
                    TeldiagKlassen.P30MCLKlass.configureAndLogOffViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_TunnelHandle, Params.Address, Me.m_Timeout)
                Else
                    TeldiagKlassen.P30MCLKlass.configureAndLogOffViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_IpAddress, Params.Address, Me.m_Timeout, Me.m_BayAddress, Me.m_TcpPort)
                End If
            End If

            ' Checked after the call, so a cancel that arrives while a call still returns normally
            ' is reported as Operation_aborted, not Success.
            If CancelOperationFlag Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = eResult.Success
        Catch ex As Exception

            ' In this task the exception is mapped without first looking at the cancel flag, so a
            ' cancel that ends in an exception reports that exception's category.
            Res = ProcessException(ex)
        Finally
            ' The callback runs before m_Busy is cleared, so a callback that reads IsBusy still
            ' sees True.
            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res)
            End If

            m_Busy = False
            SyncLock SyncObject
                ' Compared by reference, so only this job's own worker is removed from the shared
                ' slot.
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    Private Sub task_ActiveBankDetails(ByVal Obj As Object)
        ' Reads the active bank's ID and version. The callback gets empty strings unless Res ends
        ' as Success, because the two locals are assigned only together with Success.
        Dim Params As cBankParams = DirectCast(Obj, cBankParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True

        Dim bankID As String = String.Empty
        Dim bankVer As String = String.Empty
        Dim Res As eResult = eResult.Failure_general

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try
            Dim filesInfo As Array = Nothing

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            ' Points the library's login callbacks at this job's Params before the call, so the
            ' handlers captured at queue time are used and IsLoginCancelled belongs to this job.
            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            If Me.m_ConnectionType = ConnectionTypeEnum.SerialConnection Then
                filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetActiveMCLFileInfo(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)
            Else
                If (Me.m_TunnelHandle <> System.IntPtr.Zero) Then
                    filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetActiveMCLFileInfoViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_TunnelHandle, Params.Address, Me.m_Timeout)
                Else
                    filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetActiveMCLFileInfoViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_IpAddress, Params.Address, Me.m_Timeout, Me.m_BayAddress, Me.m_TcpPort)
                End If
            End If

            ' Or evaluates both operands. Either a shared cancel or a cancelled login prompt turns
            ' the outcome into Operation_aborted, even if data was returned.
            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            ' Expects exactly two elements, ID then version. Two non-Nothing elements give
            ' Success. A one- or three-element reply, or a Nothing element, leaves Failure_general
            ' with empty strings. A Nothing filesInfo throws NullReferenceException, which
            ' ProcessException maps to Failure_general.
            If filesInfo.Length = 2 Then
                If filesInfo(0) IsNot Nothing AndAlso filesInfo(1) IsNot Nothing Then
                    bankID = CType(filesInfo(0), String)
                    bankVer = CType(filesInfo(1), String)

                    Res = eResult.Success
                End If
            End If
        Catch ex As Exception
            ' Checked before mapping, so an exception caused by cancelling is reported as
            ' Operation_aborted rather than by exception type.
            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally
            If Params.CallbackFct IsNot Nothing Then
                ' BankID and BankVer are passed ByRef from locals; any change the callback makes
                ' to them is discarded when the task ends.
                Params.CallbackFct(Res, bankID, bankVer)
            End If

            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    Private Sub task_InActiveBankDetails(ByVal Obj As Object)
        ' Same flow as task_ActiveBankDetails, using the inactive-bank routines.
        Dim Params As cBankParams = DirectCast(Obj, cBankParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True

        Dim bankID As String = String.Empty
        Dim bankVer As String = String.Empty
        Dim Res As eResult = eResult.Failure_general

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try
            Dim filesInfo As Array = Nothing

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            If Me.m_ConnectionType = ConnectionTypeEnum.SerialConnection Then
                filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetInactiveMCLFileInfo(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)
            Else
                If (Me.m_TunnelHandle <> System.IntPtr.Zero) Then
                    filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetInactiveMCLFileInfoViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_TunnelHandle, Params.Address, Me.m_Timeout)
                Else
                    filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetInactiveMCLFileInfoViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_IpAddress, Params.Address, Me.m_Timeout, Me.m_BayAddress, Me.m_TcpPort)
                End If
            End If

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            ' Any two-element reply counts as Success. CType of a Nothing element yields Nothing,
            ' which the callback then receives in place of a string.
            If filesInfo.Length = 2 Then
                bankID = CType(filesInfo(0), String)
                bankVer = CType(filesInfo(1), String)

                Res = eResult.Success
            End If
        Catch ex As Exception
            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally
            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res, bankID, bankVer)
            End If

            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    Private Sub task_SwitchBanks(ByVal Obj As Object)
        ' Asks the device to switch banks through the library. Apart from Res, no data is
        ' returned.
        Dim Params As cSwitchParams = DirectCast(Obj, cSwitchParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True

        Dim Res As eResult = eResult.Failure_general

        Try
            Dim worker As System.ComponentModel.BackgroundWorker = Nothing

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            ' Registered before the call like the other tasks. A login cancelled during the switch
            ' turns the result into Operation_aborted.
            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            If Me.m_ConnectionType = ConnectionTypeEnum.SerialConnection Then
                TeldiagKlassen.P30MCLKlass.configureAndSwitch(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)
            Else
                If (Me.m_TunnelHandle <> System.IntPtr.Zero) Then
                    TeldiagKlassen.P30MCLKlass.configureAndSwitchViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_TunnelHandle, Params.Address, Me.m_Timeout)
                Else
                    TeldiagKlassen.P30MCLKlass.configureAndSwitchViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_IpAddress, Params.Address, Me.m_Timeout, Me.m_BayAddress, Me.m_TcpPort)
                End If
            End If

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            ' Success here means only that the library call returned without exception and without
            ' a cancel.
            Res = eResult.Success
        Catch ex As Exception
            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally
            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res)
            End If

            m_Busy = False
        End Try
    End Sub

    ''' <summary>
    ''' Blocking variant run on the caller's thread. It does not touch m_Busy or register login
    ''' handlers. It polls until an ID arrives or 12 attempts fail; the 11 sleeps of 5 s between
    ''' failures add 55 s plus call time before Failure_general returns. Declared without As, so it
    ''' returns Object holding an eResult.
    ''' </summary>
    Private Function func_ActiveBankDetails(addr As Integer, ByRef FileVer As String, ByRef FileID As String)
        Dim Res As eResult = eResult.Failure_general
        Dim callCounter As Integer = 1
        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try

            SyncLock SyncObject
                If CancelOperationFlag Then
                    ' Return inside SyncLock and Try releases the lock and runs Finally, which
                    ' finds worker still Nothing and leaves the shared slot alone.
                    Return (eResult.Operation_aborted)
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            Do

                Dim filesInfo As Array
                If Me.m_ConnectionType = ConnectionTypeEnum.SerialConnection Then
                    filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetActiveMCLFileInfo(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, addr, m_Timeout, m_Baud, m_Parity)
                Else
                    If (Me.m_TunnelHandle <> System.IntPtr.Zero) Then
                        filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetActiveMCLFileInfoViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_TunnelHandle, addr, Me.m_Timeout)
                    Else
                        filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetActiveMCLFileInfoViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_IpAddress, addr, Me.m_Timeout, Me.m_BayAddress, Me.m_TcpPort)
                    End If
                End If

                ' Checked after each attempt, not during the 5 s sleep. A cancel made while
                ' sleeping is seen only after the next library call.
                If CancelOperationFlag Then
                    Return (eResult.Operation_aborted)
                End If

                If filesInfo.Length = 2 Then
                    If filesInfo(0) IsNot Nothing AndAlso filesInfo(1) IsNot Nothing Then
                        FileID = CType(filesInfo(0), String)
                        FileVer = CType(filesInfo(1), String)
                    End If
                    Res = eResult.Success
                Else
                    ' callCounter starts at 1 and counts failed replies. At 12 the loop gives up;
                    ' otherwise it waits 5000 ms and tries again. Example: replies with one
                    ' element on every attempt give 12 calls, then Exit Do with Res still
                    ' Failure_general.
                    If callCounter >= 12 Then
                        'a minute is up and we still can't get the file info..
                        Exit Do
                    Else
                        System.Threading.Thread.Sleep(5000)
                        callCounter += 1
                    End If
                End If
            Loop Until FileID <> String.Empty
        Catch ex As Exception
            ' Return inside Try still runs Finally, which clears the shared worker slot if it
            ' holds this call's worker.
            Return (ProcessException(ex))
        Finally
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
        Return (Res)
    End Function

    Private Function func_InActiveBankDetails(addr As Integer, ByRef FileVer As String, ByRef FileID As String)
        ' Same polling and retry limit as func_ActiveBankDetails for the inactive bank. Here any
        ' two-element reply sets FileID and FileVer without a Nothing test.
        Dim Res As eResult = eResult.Failure_general
        Dim callCounter As Integer = 1
        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try
            Dim filesInfo As Array = Nothing

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Return (eResult.Operation_aborted)
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            Do
                If Me.m_ConnectionType = ConnectionTypeEnum.SerialConnection Then
                    filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetInactiveMCLFileInfo(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, addr, m_Timeout, m_Baud, m_Parity)
                Else
                    If (Me.m_TunnelHandle <> System.IntPtr.Zero) Then
                        filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetInactiveMCLFileInfoViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_TunnelHandle, addr, Me.m_Timeout)
                    Else
                        filesInfo = TeldiagKlassen.P30MCLKlass.configureAndGetInactiveMCLFileInfoViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Me.m_IpAddress, addr, Me.m_Timeout, Me.m_BayAddress, Me.m_TcpPort)
                    End If
                End If

                If CancelOperationFlag Then
                    Return (eResult.Operation_aborted)
                End If

                If filesInfo.Length = 2 Then
                    FileID = CType(filesInfo(0), String)
                    FileVer = CType(filesInfo(1), String)
                    Res = eResult.Success
                Else
                    ' Same limit of 12 calls with 5000 ms between failed replies as in the
                    ' active-bank variant.
                    If callCounter >= 12 Then
                        'a minute is up and we still can't get the file info..
                        Exit Do
                    Else
                        System.Threading.Thread.Sleep(5000)
                        callCounter += 1
                    End If
                End If
            Loop Until FileID <> String.Empty

        Catch ex As Exception
            Return (ProcessException(ex))

        Finally
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try

        Return (Res)
    End Function

    ''' <summary>
    ''' Signature matches dBankDetails_delegate, so it can be passed to GetActiveBankDetails or
    ''' GetInactiveBankDetails to keep the latest outcome in the three fields. When used that way it
    ''' runs on the queue thread, and each call overwrites all three fields.
    ''' </summary>
    Sub vBankDetails(ByVal pResult As eResult, ByRef pBankID As String, ByRef pBankVer As String)
        m_bankresult = pResult
        m_BankID = pBankID
        m_Bankversion = pBankVer

    End Sub

    Private Sub task_UploadActiveBank(ByVal Obj As Object)
        ' Transfers the active bank through the library using Params.Filename. The result callback
        ' receives only an eResult.
        Dim Params As cTransferParams = DirectCast(Obj, cTransferParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True
        ' Stored before the worker exists. Upload_Progress reads this field, and one field is
        ' enough because only one job of this instance runs at a time.
        m_UploadProgFct = Params.ProgressFct

        Dim Res As eResult = eResult.Failure_general

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            ' Attached to this job's own worker. Each new worker needs the handler again, since a
            ' worker is not reused after its job.
            AddHandler worker.ProgressChanged, AddressOf Upload_Progress

            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            If Me.m_ConnectionType = ConnectionTypeEnum.SerialConnection Then
                TeldiagKlassen.P30MCLKlass.configureAndUploadActiveMCL(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Params.Filename, m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)
            Else
                If (Me.m_TunnelHandle <> System.IntPtr.Zero) Then
                    TeldiagKlassen.P30MCLKlass.configureAndUploadActiveMCLViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Params.Filename, Me.m_TunnelHandle, Params.Address, Me.m_Timeout)
                Else
                    TeldiagKlassen.P30MCLKlass.configureAndUploadActiveMCLViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Params.Filename, Me.m_IpAddress, Params.Address, Me.m_Timeout, Me.m_BayAddress, Me.m_TcpPort)
                End If
            End If

            ' Checked after the library returns, so a login cancelled during the transfer
            ' overrides a completed transfer.
            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = eResult.Success
        Catch ex As Exception

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            ' IOExceptions other than a missing port map to Failure_Cant_save_mcl in
            ' ProcessException.
            Res = ProcessException(ex)
        Finally
            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res)
            End If

            ' Cleared after the callback, so a progress event raised on this worker afterwards
            ' finds Nothing and is dropped.
            m_UploadProgFct = Nothing
            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub


    Private Sub task_UploadInactiveBank(ByVal Obj As Object)
        ' Same flow as task_UploadActiveBank, calling the inactive-bank routines and sharing
        ' m_UploadProgFct and Upload_Progress.
        Dim Params As cTransferParams = DirectCast(Obj, cTransferParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True
        m_UploadProgFct = Params.ProgressFct

        Dim Res As eResult = eResult.Failure_general

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            AddHandler worker.ProgressChanged, AddressOf Upload_Progress

            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            If Me.m_ConnectionType = ConnectionTypeEnum.SerialConnection Then
                TeldiagKlassen.P30MCLKlass.configureAndUploadInactiveMCL(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Params.Filename, m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)
            Else
                If (Me.m_TunnelHandle <> System.IntPtr.Zero) Then
                    TeldiagKlassen.P30MCLKlass.configureAndUploadInactiveMCLViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Params.Filename, Me.m_TunnelHandle, Params.Address, Me.m_Timeout)
                Else
                    TeldiagKlassen.P30MCLKlass.configureAndUploadInactiveMCLViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Params.Filename, Me.m_IpAddress, Params.Address, Me.m_Timeout, Me.m_BayAddress, Me.m_TcpPort)
                End If
            End If

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = eResult.Success
        Catch ex As Exception

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally
            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res)
            End If

            m_UploadProgFct = Nothing
            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Holds the running upload's progress delegate. It is Nothing between jobs and for overloads
    ''' without progress.
    ''' </summary>
    Private m_UploadProgFct As dProgress_delegate = Nothing


    Private Sub Upload_Progress(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        ' Forwards the worker's ProgressPercentage unchanged; a report of 40 reaches the caller as
        ' 40. Nothing is sent when no delegate is set.
        If m_UploadProgFct IsNot Nothing Then
            m_UploadProgFct(e.ProgressPercentage)
        End If
    End Sub


    Private Sub task_Identify(ByVal Obj As Object)
        ' Reads the identification string. The call uses the serial routine with m_Port, m_Baud
        ' and m_Parity for every connection type.
        Dim Params As cIdParams = DirectCast(Obj, cIdParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True

        Dim Res As eResult = eResult.Failure_general
        ' Stays empty if the call throws or the job aborts before the call. It can be non-empty
        ' alongside Operation_aborted when the cancel is seen after the call.
        Dim Ident As String = String.Empty

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            Ident = TeldiagKlassen.P30MCLKlass.configureAndIdentify(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = eResult.Success
        Catch ex As Exception

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally
            If Params.CallbackFct IsNot Nothing Then
                ' The identity is passed as read, with no trimming or splitting.
                Params.CallbackFct(Res, Ident)
            End If

            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    Private Sub task_GetSoftwareVersion(ByVal Obj As Object)
        ' Uses the same serial identify call as task_Identify and reshapes its reply in Finally.
        Dim Params As cGetSVParams = DirectCast(Obj, cGetSVParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True

        Dim Res As eResult = eResult.Failure_general
        Dim Ident As String = String.Empty

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            Ident = TeldiagKlassen.P30MCLKlass.configureAndIdentify(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = eResult.Success
        Catch ex As Exception

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally

            ' Runs in Finally, so aborts and failures pass through it too. IndexOf returns -1 when
            ' there is no dash, and Substring(0) keeps the whole string. With "AB-12-3" the first
            ' dash is at 2 and the callback gets "12-3". An empty Ident yields an empty string.
            Dim posDash = Ident.IndexOf("-")
            Dim secondPart = Ident.Substring(posDash + 1)

            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res, secondPart)
            End If

            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    Private Sub task_IsIECGroupEnabled(ByVal Obj As Object)
        ' Reads whether the IEC function group is enabled through the serial routine.
        Dim Params As cIsIECGroupEnabledParams = DirectCast(Obj, cIsIECGroupEnabledParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True

        Dim Res As eResult = eResult.Failure_general
        Dim isEnabled As Boolean = False

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            ' Assigned before the cancel check, so an aborted job may still pass True along with
            ' Operation_aborted.
            isEnabled = TeldiagKlassen.P30MCLKlass.configureAndReadIfIECFunctionGroupIsEnabled(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = eResult.Success
        Catch ex As Exception

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally
            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res, isEnabled)
            End If

            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    Private Sub task_IsGeneralEnableUserEnabled(ByVal Obj As Object)
        ' Same pattern as task_IsIECGroupEnabled, reading the general-enable-user setting.
        Dim Params As cIsGeneralEnableUserEnabledParams = DirectCast(Obj, cIsGeneralEnableUserEnabledParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True

        Dim Res As eResult = eResult.Failure_general
        Dim isEnabled As Boolean = False

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            ' As above, isEnabled keeps its default False only when the call throws or never runs.
            isEnabled = TeldiagKlassen.P30MCLKlass.configureAndReadIfGeneralEnableUserIsEnabled(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = eResult.Success
        Catch ex As Exception

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally
            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res, isEnabled)
            End If

            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    Private Sub task_GetDeviceMode(ByVal Obj As Object)
        ' Reads the device mode as an integer through the serial routine and converts it for the
        ' callback.
        Dim Params As cGetDeviceModeParams = DirectCast(Obj, cGetDeviceModeParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True

        Dim Res As eResult = eResult.Failure_general
        ' Stays -1 until the call returns, so a job that fails or aborts before the call reports
        ' Unknown.
        Dim deviceMode As Integer = -1

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            deviceMode = TeldiagKlassen.P30MCLKlass.configureAndGetDeviceMode(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = eResult.Success
        Catch ex As Exception

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally
            ' Mapping happens in Finally, so every outcome delivers an enum. A reply of 2 becomes
            ' IEC61850Ed1; a reply of 0 or 4 becomes Unknown.
            Dim mode As DeviceModeEnum = DeviceModeEnum.Unknown

            If deviceMode = 1 Then
                mode = DeviceModeEnum.IEC61850Ed2
            ElseIf deviceMode = 2 Then
                mode = DeviceModeEnum.IEC61850Ed1
            ElseIf deviceMode = 3 Then
                mode = DeviceModeEnum.IEC60870_5_104
            End If
            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res, mode)
            End If

            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    Private Sub task_Download(ByVal Obj As Object)
        ' Runs the library's download routine with Params.Filename, reporting progress through
        ' m_DownloadProgFct.
        Dim Params As cTransferParams = DirectCast(Obj, cTransferParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True
        m_DownloadProgFct = Params.ProgressFct

        Dim Res As eResult = eResult.Failure_general

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            ' The handler must be attached before the library call so that percentages reported
            ' during the call reach Download_Progress.
            AddHandler worker.ProgressChanged, AddressOf Download_Progress

            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            If Me.m_ConnectionType = ConnectionTypeEnum.SerialConnection Then
                TeldiagKlassen.P30MCLKlass.configureAndDownload(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Params.Filename, m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)
            Else
                If (Me.m_TunnelHandle <> System.IntPtr.Zero) Then
                    TeldiagKlassen.P30MCLKlass.configureAndDownloadViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Params.Filename, Me.m_TunnelHandle, Params.Address, Me.m_Timeout)
                Else
                    TeldiagKlassen.P30MCLKlass.configureAndDownloadViaEthernet(worker, New System.ComponentModel.DoWorkEventArgs(Nothing), Params.Filename, Me.m_IpAddress, Params.Address, Me.m_Timeout, Me.m_BayAddress, Me.m_TcpPort)
                End If
            End If

            ' Waits 2500 ms after the library returns and before the cancel check. A cancel made
            ' during this pause still changes the result to Operation_aborted.
            System.Threading.Thread.Sleep(2500)

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = eResult.Success
        Catch ex As Exception

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally
            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res)
            End If

            ' Cleared after the callback, matching the upload tasks' handling of m_UploadProgFct.
            m_DownloadProgFct = Nothing
            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Progress target of the running download; Nothing between jobs and for the overload without
    ''' progress.
    ''' </summary>
    Private m_DownloadProgFct As dProgress_delegate = Nothing

    Private Sub Download_Progress(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        ' Forwards percentages unchanged, as Upload_Progress does for uploads.
        If m_DownloadProgFct IsNot Nothing Then
            m_DownloadProgFct(e.ProgressPercentage)
        End If
    End Sub

    Private Sub task_Version(ByVal Obj As Object)
        ' Reads the version string through the library and passes it to the callback with Res.
        Dim Params As cVerParams = DirectCast(Obj, cVerParams)

        'wait for busy state to clear 
        While m_Busy = True
            System.Threading.Thread.Sleep(WAIT_PERIOD)
        End While

        m_Busy = True

        Dim Res As eResult = eResult.Failure_general
        Dim Ver As String = String.Empty

        Dim worker As System.ComponentModel.BackgroundWorker = Nothing
        Try

            SyncLock SyncObject
                If CancelOperationFlag Then
                    Res = eResult.Operation_aborted
                    Exit Sub
                End If

                worker = New System.ComponentModel.BackgroundWorker() With {.WorkerReportsProgress = True, .WorkerSupportsCancellation = True}
                CurrentOperationWorker = worker
            End SyncLock

            TeldiagKlassen.P30MCLKlass.setLoginRequiredHandler(AddressOf Params.GetLoginAndPassword)
            TeldiagKlassen.P30MCLKlass.setLoginConfirmationHandler(AddressOf Params.LoginAccepted)
            TeldiagKlassen.P30MCLKlass.setLoginCancelledHandler(AddressOf Params.LoginCancelled)

            ' These routines receive no worker. The worker created above only fills the
            ' CurrentOperationWorker slot and is not passed to them.
            If Me.m_ConnectionType = ConnectionTypeEnum.SerialConnection Then
                Ver = TeldiagKlassen.P30MCLKlass.ConfigureAndExtractVersion(m_Port, Params.Address, m_Timeout, m_Baud, m_Parity)
            Else
                If (Me.m_TunnelHandle <> System.IntPtr.Zero) Then
                    Ver = TeldiagKlassen.P30MCLKlass.ConfigureAndExtractVersionViaEthernet(Me.m_TunnelHandle, Params.Address, Me.m_Timeout)
                Else
                    Ver = TeldiagKlassen.P30MCLKlass.ConfigureAndExtractVersionViaEthernet(Me.m_IpAddress, Params.Address, Me.m_Timeout, Me.m_BayAddress, Me.m_TcpPort)
                End If
            End If

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = eResult.Success
        Catch ex As Exception

            If CancelOperationFlag Or Params.IsLoginCancelled Then
                Res = eResult.Operation_aborted
                Exit Sub
            End If

            Res = ProcessException(ex)
        Finally
            If Params.CallbackFct IsNot Nothing Then
                Params.CallbackFct(Res, Ver)
            End If

            m_Busy = False
            SyncLock SyncObject
                If CurrentOperationWorker Is worker Then CurrentOperationWorker = Nothing
            End SyncLock
        End Try
    End Sub

    Private Function ProcessException(ByVal ex As Exception) As eResult
        ' TypeOf also matches subclasses, so the first matching branch wins. For example,
        ' ObjectDisposedException derives from InvalidOperationException and yields
        ' Failure_Device_not_ready.
        If TypeOf ex Is TimeoutException Then
            Return (eResult.Failure_timeout)

        ElseIf TypeOf ex Is UnauthorizedAccessException Then
            Return (eResult.Failure_initialisation)

        ElseIf TypeOf ex Is ArgumentOutOfRangeException Then
            Return (eResult.Failure_initialisation)

        ElseIf TypeOf ex Is InvalidOperationException Then
            Return (eResult.Failure_Device_not_ready)

        ElseIf TypeOf ex Is System.IO.IOException Then
            ' A message such as "The port 'COM7' does not exist." gives Failure_initialisation.
            ' Any other IOException gives Failure_Cant_save_mcl.
            If ex.Message.StartsWith("The port") AndAlso ex.Message.EndsWith("does not exist.") Then
                Return (eResult.Failure_initialisation)
            Else
                Return (eResult.Failure_Cant_save_mcl)
            End If

        ElseIf TypeOf ex Is OperationCancelledException Then
            Return (eResult.Operation_aborted)

        Else
            ' Anything not listed, including NullReferenceException and InvalidCastException,
            ' becomes Failure_general.
            Return (eResult.Failure_general)
        End If
    End Function

    ''' <summary>
    ''' Signature shared by all task_ methods so they can sit in one queue. The Object argument is
    ''' the request's parameter object.
    ''' </summary>
    Private Delegate Sub dTaskFct(ByVal Obj As Object)

    Public Delegate Sub dLogOff_delegate(ByVal Result As eResult)
    ''' <summary>
    ''' username and password are ByRef, so the handler returns the entered credentials through
    ''' them. Its Integer result is returned to the library as is.
    ''' </summary>
    Public Delegate Function dLoginRequiredCS_delegate(type As String, softwareVersion As String, fNumber As String, availableUsernames As String(), ByRef username As String,
                                                     usernameMaxLength As Integer, ByRef password As String, passwordMaxLength As Integer, errorCode As Integer,
                                                     errorArg As Integer, authenticationMode As Integer, failedLoginCnt As Integer, lastSuccessfulLogin As String,
                                                     lastFailedLogin As String, configDisabled As Boolean, defaultPasswordAllowed As Boolean,
                                                     signatureKeysSupport As Integer) As Integer

    Public Delegate Function dLoginAcceptedCS_delegate(type As String, softwareVersion As String) As Integer
    Public Delegate Sub dLoginCancelledCS_delegate()

    ''' <summary>
    ''' BankID and BankVer are ByRef, but the tasks pass locals, so writes by the handler do not
    ''' reach any stored state.
    ''' </summary>
    Public Delegate Sub dBankDetails_delegate(ByVal Result As eResult, ByRef BankID As String, ByRef BankVer As String)
    Public Delegate Sub dSwitch_delegate(ByVal Result As eResult)
    Public Delegate Sub dTransfer_delegate(ByVal Result As eResult)
    ''' <summary>
    ''' Receives the worker's ProgressPercentage value unchanged.
    ''' </summary>
    Public Delegate Sub dProgress_delegate(ByVal PctComplete As Integer)
    Public Delegate Sub dVersion_delegate(ByVal Result As eResult, ByVal Version As String)
    Public Delegate Sub dIdentify_delegate(ByVal Result As eResult, ByVal Identity As String)
    Public Delegate Sub dGetSoftwareVersion_delegate(ByVal Result As eResult, ByVal SoftwareVersion As String)
    Public Delegate Sub dIsIECGroupEnabled_delegate(ByVal Result As eResult, ByVal isIECGroupEnabled As Boolean)
    Public Delegate Sub dIsGeneralEnableUserEnabled_delegate(ByVal Result As eResult, ByVal isGeneralEnableUserEnabled As Boolean)
    Public Delegate Sub dGetDeviceMode_delegate(ByVal Result As eResult, ByVal deviceMode As DeviceModeEnum)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose(True) does the stopping; SuppressFinalize follows the standard IDisposable
        ' pattern.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Private disposedValue As Boolean = False
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            ' Blocks the caller until task_Main ends, which waits for the running job to return.
            ' Queued jobs are dropped without callbacks.
            m_Running = False
            While m_Stopped = False
                ' Pumps the calling thread's messages while spinning, so a UI thread keeps
                ' processing messages until the job finishes. The loop has no timeout.
                Application.DoEvents()
            End While
        End If
        ' Set after the first pass, so a second Dispose skips the wait.
        Me.disposedValue = True
    End Sub

End Class
