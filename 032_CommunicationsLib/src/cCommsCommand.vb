' Runs configuration transfers and bank operations against a protection device, using a transport
' chosen by product type: Courier for Px40, IEC 103 for Px30 and FTP for Mx70. A caller builds the
' object with a file type, and optionally a product type, then calls Initialise. Initialise asks
' the user for the device type if it is unknown, looks up the device address, connects, identifies
' the device and checks that its IEC 61850 edition suits the file type. The caller then sets
' Operation, and Filename where needed, and calls Execute. Execute dispatches to one helper, which
' builds a worker object, runs it under a ProgressStatusDialog and copies the worker's Result into
' OperationResult. The Courier and IEC 103 connections are shared by all instances through
' reference-counted statics that are released in Dispose, and restart events from the Mx70 restart
' worker are passed on through this class's own events.
Imports SCLLib
Imports MCLLib
Imports c32cs_net_wrapper
Imports CommonsLib
Imports System.Windows.Forms
Imports System.ComponentModel
Imports CommunicationsLib.SimpleFTP
Imports TeldiagKlassen

''' <summary>
''' Implements cCommand through Execute, and IDisposable so that each instance gives back its share
''' of the static Courier or IEC 103 connection, or logs out of FTP, when it is disposed.
''' </summary>
Public Class cCommsCommand
    Inherits cCommand
    Implements IDisposable

    ''' <summary>
    ''' Courier domain returned by GetCourierDomain for Ed1MCL files.
    ''' </summary>
    Public Const COURIER_DOMAIN As Integer = 5
    ''' <summary>
    ''' Courier domain returned by GetCourierDomain for Ed2CCID files.
    ''' </summary>
    Public Const CID_COURIER_DOMAIN As Integer = 7   'Addsion of CID transfer to the library
    ''' <summary>
    ''' Public subdomain values for the active bank (0) and the inactive bank (1), kept with the
    ''' domain constants.
    ''' </summary>
    Public Const COURIER_SUBDOMAIN_ACTIVE_BANK As Integer = 0
    Public Const COURIER_SUBDOMAIN_INACTIVE_BANK As Integer = 1

    ''' <summary>
    ''' Chooses which helper Execute runs. NONE, or any value without a Case, leaves OperationResult
    ''' False. The value also decides what OperationInfo returns.
    ''' </summary>
    Public Enum eOperation
        NONE
        UPLOAD
        DOWNLOAD
        SWITCH_BANK
        EXTRACT_BANK_DETAILS
        EXTRACT_ICD
        KEEP_ALIVE
        VALIDATE_BANKS
        EXTRACT_MCL_VERSION
        IDENTIFY_DEVICE
    End Enum

    ''' <summary>
    ''' Passed unchanged to cUploadFile and chooses the bank buffer that the upload uses. The field
    ''' that holds it starts at INACTIVE.
    ''' </summary>
    Public Enum eUploadBufferSource
        ACTIVE
        INACTIVE
    End Enum

    ''' <summary>
    ''' Drives the edition check in Check_compatibility and the domain chosen by GetCourierDomain.
    ''' The Description attributes give display text for each value.
    ''' </summary>
    Public Enum FILE_TYPE
        <Description("Unknown file")> Unknown
        <Description("MCL file of Edition 1")> Ed1MCL
        <Description("CCID file of Edition 2")> Ed2CCID
    End Enum

    ''' <summary>
    ''' Chooses the transport in every method that branches on it. Unknown is rejected with
    ''' NotImplementedException in most operations.
    ''' </summary>
    Public Enum PRODUCT_TYPE
        <Description("Unknown product type")> Unknown
        <Description("Px40 Series IED")> Px40
        <Description("Px30 Series IED")> Px30
        <Description("Mx70 Series IED")> Mx70
    End Enum

    ''' <summary>
    ''' Keys of the BankDetails dictionary, as filled by cReadBankDetails.
    ''' </summary>
    Public Enum DATA_TYPE
        ACTIVE_SCLID
        ACTIVE_SCLVERSION
        INACTIVE_SCLID
        INACTIVE_SCLVERSION
    End Enum

    '
    ' -----------------------------------------------------------------------------------------
    ' Class members
    ' -----------------------------------------------------------------------------------------
    '
    Private m_Operation As eOperation = eOperation.NONE
    ''' <summary>
    ''' Local path used as the upload source, the download target and the target when an ICD file is
    ''' extracted.
    ''' </summary>
    Private m_Filename As String = String.Empty
    ''' <summary>
    ''' Remote ICD name found by Extract_ICD_FTP and returned through OperationInfo after
    ''' EXTRACT_ICD.
    ''' </summary>
    Private m_ICDFilename As String = String.Empty
    ''' <summary>
    ''' Bank used by uploads; it stays INACTIVE unless UploadBufferSource is set.
    ''' </summary>
    Private m_UploadSrcBuffer As eUploadBufferSource = eUploadBufferSource.INACTIVE
    ''' <summary>
    ''' Device address as text, taken from cGetDeviceAddress. For Px40 the keep-alive converts it
    ''' with CByte, so it has to parse as a whole number from 0 to 255.
    ''' </summary>
    Private m_IEDAddress As String = String.Empty
    ''' <summary>
    ''' Set only by Initialise. While it is False, Execute does nothing and OperationResult stays
    ''' False.
    ''' </summary>
    Private m_InitOK As Boolean = False
    ''' <summary>
    ''' Decides the transport. It is Unknown until Initialise resolves it, unless the two-argument
    ''' constructor was used.
    ''' </summary>
    Private m_ProductType As PRODUCT_TYPE
    Private m_FileType As FILE_TYPE
    ''' <summary>
    ''' Cleared at the start of every Execute, so an operation that never sets it reports failure.
    ''' </summary>
    Private m_OperationResult As Boolean
    '
    ' Courier class members
    '
    Private Shared m_SharedCourierCount As Integer = 0
    ''' <summary>
    ''' One Courier connection shared by every instance in the process. m_SharedCourierCount counts
    ''' the instances that joined it, and the connection is disposed when the count returns to zero.
    ''' </summary>
    Private Shared m_SharedCourierInstance As cCourierInstance
    ''' <summary>
    ''' True once this instance has added itself to the shared Courier count. Dispose checks it so
    ''' that each instance decrements the count at most once.
    ''' </summary>
    Private m_JoinedSharedCourier As Boolean = False

    ''' <summary>
    ''' Number of instances that have called CreateIEC103Instance. The shared IEC 103 instance is
    ''' created at 0 and disposed when the count drops back to 0.
    ''' </summary>
    Private Shared m_SharedIEC103Count As Integer = 0
    ''' <summary>
    ''' IEC 103 wrapper shared by every instance. Operations pass its inner IEC103Instance object,
    ''' not the wrapper.
    ''' </summary>
    Private Shared m_SharedIEC103Instance As cIEC103Instance

    '
    ' FTP class members
    ' 
    Private m_FTP_Client As cFTP
    ''' <summary>
    ''' Version text built as "major.minor" by Operation_Extract_Version.
    ''' </summary>
    Private m_MCL_Version As String = String.Empty
    ''' <summary>
    ''' Device id filled by Operation_Identify_device and returned through OperationInfo.
    ''' </summary>
    Private m_Relay_id As String = String.Empty
    ''' <summary>
    ''' Bank identifiers and versions from the last EXTRACT_BANK_DETAILS. It is Nothing until that
    ''' operation has run.
    ''' </summary>
    Private m_BankDetails As Dictionary(Of DATA_TYPE, String)


    '
    ' -----------------------------------------------------------------------------------------
    ' Events
    ' -----------------------------------------------------------------------------------------
    '
    Public Event AllowDeviceRestart(ByRef Allow_restart As Boolean)
    ''' <summary>
    ''' Passed on from cRestartDevice through OnDeviceRestarted and reports whether communications
    ''' came back after the restart.
    ''' </summary>
    Public Event DeviceRestarted(ByVal Comms_Established As Boolean)
    ''' <summary>
    ''' Raised with False directly by Restart_device when no restart follows, and with the worker's
    ''' value when the Mx70 restart worker raises it.
    ''' </summary>
    Public Event BankToggled(ByVal Result As Boolean)


#Region "'    Class Constructor"

    '
    ' -----------------------------------------------------------------------------------------
    ' Class Methods
    ' -----------------------------------------------------------------------------------------
    '
    Public Sub New(ByVal ProductType As PRODUCT_TYPE, ByVal FileType As FILE_TYPE)
        '
        ' Constructor used when uploading
        '
        m_ProductType = ProductType
        ' A known product type given here lets Initialise skip the device identification dialog.
        m_FileType = FileType
    End Sub

    ''' <summary>
    ''' Leaves the product type Unknown, so Initialise first asks the user to identify the device
    ''' through Get_IED_type.
    ''' </summary>
    Public Sub New(ByVal FileType As FILE_TYPE)
        '
        ' Constructor used when uploading
        '
        m_FileType = FileType
        ' Unknown makes Initialise call Get_IED_type. If the user cancels there, the type stays
        ' Unknown and Initialise throws.
        m_ProductType = PRODUCT_TYPE.Unknown
    End Sub

#End Region

    ''' <summary>
    ''' Resolves the product type, then runs the transport-specific setup, which finds the address,
    ''' connects and checks compatibility. The result is stored so that Execute can refuse to run
    ''' after a failed setup.
    ''' </summary>
    Public Function Initialise() As Boolean
        '
        ' Initialise the communicaitons - i.e. FTP or Courier
        '
        Dim InitOK As Boolean = False

        'Get IED Type,Port Address, ID and MCL version 
        If m_ProductType = PRODUCT_TYPE.Unknown Then
            ' A cancelled or failed identification returns Unknown, and the Else branch below then
            ' throws NotImplementedException.
            m_ProductType = Get_IED_type()
        End If

        If (m_ProductType = PRODUCT_TYPE.Px40) Then
            InitOK = Initialise_Courier()
        ElseIf (m_ProductType = PRODUCT_TYPE.Px30) Then
            InitOK = Initialise_IEC103()
        ElseIf (m_ProductType = PRODUCT_TYPE.Mx70) Then
            InitOK = Initialise_FTP()
        Else
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
        End If

        ' Execute reads this flag later, so it has to be stored before returning.
        m_InitOK = InitOK
        Return InitOK

    End Function

    ''' <summary>
    ''' Clears the previous result, makes sure an FTP link is up, and runs the helper for the
    ''' operation set through Operation. Each helper writes OperationResult.
    ''' </summary>
    Public Overrides Sub Execute()
        ' Reset first so that a skipped run (failed Initialise) or an operation without a Case
        ' reports False.
        m_OperationResult = False

        If (m_InitOK = True) Then

            '
            ' Check comms are healthy before proceeding
            '
            Check_comms_healthy()
            '
            ' Execute the requested operation
            '
            Select Case m_Operation
                ' Each Case runs its worker synchronously under a progress dialog. For an
                ' unsupported product type the helpers throw NotImplementedException, and it is
                ' not caught here; only the keep-alive catches it.
                Case eOperation.VALIDATE_BANKS
                    Operation_Validate_banks()
                Case eOperation.DOWNLOAD
                    Operation_Download_configuration()
                Case eOperation.UPLOAD
                    Operation_Upload_configuration()
                Case eOperation.SWITCH_BANK
                    Operation_Switch_banks()
                Case eOperation.EXTRACT_BANK_DETAILS
                    Operation_Extract_bank_details()
                Case eOperation.KEEP_ALIVE
                    Operation_Keep_alive()
                Case eOperation.EXTRACT_ICD
                    Operation_Extract_ICD()
                Case eOperation.EXTRACT_MCL_VERSION
                    Operation_Extract_Version()
                Case eOperation.IDENTIFY_DEVICE
                    Operation_Identify_device()
                Case Else
                    ' Reached for NONE; OperationResult stays False.
                    m_OperationResult = False
            End Select

        Else
            '
            ' Initialise not carried out succesfully
            '
        End If


    End Sub

    ''' <summary>
    ''' Sends a logoff through the Courier or IEC 103 connection and records the worker's result.
    ''' Mx70 has no logoff and gives False, and an unknown type throws.
    ''' </summary>
    Public Sub Logoff()

        Dim Logoff_Operation As cLogOff = Nothing

        If m_ProductType = PRODUCT_TYPE.Px40 Then
            ' Courier workers take the shared wrapper, while the IEC 103 branch below passes the
            ' wrapper's inner IEC103Instance.
            Logoff_Operation = New cLogOff(m_SharedCourierInstance, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            Logoff_Operation = New cLogOff(m_SharedIEC103Instance.IEC103Instance, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
            m_OperationResult = False
        Else
            m_OperationResult = False
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)

        End If


        ' Logoff_Operation is still Nothing only for Mx70, so no dialog is shown in that case.
        If Not Logoff_Operation Is Nothing Then
            Dim apw As ProgressStatusDialog
            apw = ProgressStatusDialog.Create(My.Resources.LoggingOff, Logoff_Operation)
            ' The worker's Result is read right after Start returns, so this flow relies on Start
            ' running the operation to completion.
            apw.Start()

            m_OperationResult = Logoff_Operation.Result
        End If
    End Sub

    ''' <summary>
    ''' Declared with no return type, so the Boolean comes back boxed as Object. For Px30 the answer
    ''' is the CS flag that Initialise_IEC103 stored on the shared instance through
    ''' Check_CS_Support.
    ''' </summary>
    Public Function IsLogOffSupported()
        If m_ProductType = PRODUCT_TYPE.Px40 Then
            IsLogOffSupported = True
        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
            IsLogOffSupported = False
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            IsLogOffSupported = m_SharedIEC103Instance.IsCSDevice
        Else
            IsLogOffSupported = False
        End If
    End Function

    ''' <summary>
    ''' Also returns a boxed Boolean. Px40 needs keep-alives only when the shared connection exists
    ''' and is not a CS device. Mx70 needs them whenever an FTP client exists, and Px30 whenever the
    ''' shared IEC 103 instance exists, although Operation_Keep_alive sends nothing for Px30.
    ''' </summary>
    Public Function IsKeepAliveRequired()
        If m_ProductType = PRODUCT_TYPE.Px40 Then
            If m_SharedCourierInstance Is Nothing Then
                IsKeepAliveRequired = False
                Exit Function
            End If

            If m_SharedCourierInstance.IsCSDevice Then
                IsKeepAliveRequired = False
            Else
                IsKeepAliveRequired = True
            End If
        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then

            If m_FTP_Client Is Nothing Then
                IsKeepAliveRequired = False
                Exit Function
            End If
            IsKeepAliveRequired = True
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then

            If m_SharedIEC103Instance Is Nothing Then
                IsKeepAliveRequired = False
                Exit Function
            End If
            IsKeepAliveRequired = True
        Else
            IsKeepAliveRequired = False
        End If
    End Function

#Region "'    Class Properties"

    '
    ' -----------------------------------------------------------------------------------------
    ' Class Properties
    ' -----------------------------------------------------------------------------------------
    '
    Public WriteOnly Property Operation() As eOperation
        Set(ByVal value As eOperation)
            ' Only stored here. Execute and OperationInfo both read it later, so set it before
            ' each Execute.
            m_Operation = value
        End Set
    End Property

    Public WriteOnly Property Filename() As String
        Set(ByVal value As String)
            ' Used by upload, download and ICD extraction. It is not checked here; an empty path
            ' goes straight to the workers.
            m_Filename = value
        End Set
    End Property

    Public WriteOnly Property UploadBufferSource() As eUploadBufferSource
        Set(ByVal value As eUploadBufferSource)
            m_UploadSrcBuffer = value
        End Set
    End Property

    Public ReadOnly Property OperationResult() As Boolean
        Get
            OperationResult = m_OperationResult
        End Get
    End Property

    ''' <summary>
    ''' The text depends on the current Operation, so read it before Operation is changed. For
    ''' example, after IDENTIFY_DEVICE it returns the relay id, and after UPLOAD it returns an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property OperationInfo() As String
        Get
            If m_Operation = eOperation.EXTRACT_ICD Then
                OperationInfo = m_ICDFilename
            ElseIf m_Operation = eOperation.EXTRACT_MCL_VERSION Then
                OperationInfo = m_MCL_Version
            ElseIf m_Operation = eOperation.IDENTIFY_DEVICE Then
                OperationInfo = m_Relay_id
            Else
                OperationInfo = String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property IEDAddressIdentifier() As String
        Get
            Return m_IEDAddress
        End Get
    End Property

    Public ReadOnly Property BankDetails As Dictionary(Of DATA_TYPE, String)
        Get
            ' Returns the dictionary reference made by the last bank read. It is Nothing before
            ' EXTRACT_BANK_DETAILS has run.
            Return m_BankDetails
        End Get
    End Property
#End Region

#Region "'    Execution methods"

    '
    ' -----------------------------------------------------------------------------------------
    ' Operation specific methods
    ' -----------------------------------------------------------------------------------------.
    '

    Private Sub Operation_Extract_bank_details()
        ' Reads the identifiers and versions of both banks over the current transport. The
        ' worker's dictionary and result are copied into this object once the dialog finishes.
        Dim Read_Bank_Details_Operation As cReadBankDetails = Nothing

        If m_ProductType = PRODUCT_TYPE.Px40 Then
            Read_Bank_Details_Operation = New cReadBankDetails(m_SharedCourierInstance, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            Read_Bank_Details_Operation = New cReadBankDetails(m_SharedIEC103Instance.IEC103Instance, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
            Read_Bank_Details_Operation = New cReadBankDetails(m_FTP_Client, m_IEDAddress)
        Else
            m_OperationResult = False
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
        End If

        ' The unsupported-type branch has already thrown, so the worker is always set here.
        If Not Read_Bank_Details_Operation Is Nothing Then
            Dim apw As ProgressStatusDialog
            apw = ProgressStatusDialog.Create(My.Resources.ReadingBankDetails, Read_Bank_Details_Operation)
            apw.Start()

            ' The dictionary is copied even when Result is False, so callers should check
            ' OperationResult before trusting it.
            m_BankDetails = Read_Bank_Details_Operation.BankDetails
            m_OperationResult = Read_Bank_Details_Operation.Result

        End If
    End Sub

    ''' <summary>
    ''' Toggles the active and inactive banks, then hands the toggle result to Restart_device.
    ''' Restart_device raises BankToggled and, for Mx70, waits for the device to restart.
    ''' </summary>
    Private Sub Operation_Switch_banks()
        Dim Switch_Bank_Operation As cSwitchBank = Nothing

        If m_ProductType = PRODUCT_TYPE.Px40 Then
            Switch_Bank_Operation = New cSwitchBank(m_SharedCourierInstance, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            Switch_Bank_Operation = New cSwitchBank(m_SharedIEC103Instance.IEC103Instance, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
            Switch_Bank_Operation = New cSwitchBank(m_FTP_Client, m_IEDAddress)
        Else
            m_OperationResult = False
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
        End If

        If Not Switch_Bank_Operation Is Nothing Then
            Dim apw As ProgressStatusDialog
            apw = ProgressStatusDialog.Create(My.Resources.SwitchingBanks, Switch_Bank_Operation)
            apw.Start()
            '
            ' Check if the toggle went through, if it did then notify that IED needs to be restarted
            '
            m_OperationResult = True
            ' For a failed toggle, Restart_device only raises BankToggled(False) and leaves the
            ' True set above. For a successful Mx70 toggle, the restart worker's result overwrites
            ' it.
            Restart_device(Switch_Bank_Operation.Result)
        End If
    End Sub

    ''' <summary>
    ''' Sends m_Filename to the device through the current transport. The bank it uses comes from
    ''' m_UploadSrcBuffer, and the Courier domain follows from the file type.
    ''' </summary>
    Private Sub Operation_Upload_configuration()

        Dim Upload_Operation As cUploadFile = Nothing

        If m_ProductType = PRODUCT_TYPE.Px40 Then
            ' The Courier and FTP constructors take the same argument list; only the connection
            ' object differs.
            Upload_Operation = New cUploadFile(m_SharedCourierInstance, m_IEDAddress, m_FileType, m_Filename, m_UploadSrcBuffer)
        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
            Upload_Operation = New cUploadFile(m_FTP_Client, m_IEDAddress, m_FileType, m_Filename, m_UploadSrcBuffer)
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            Upload_Operation = New cUploadFile(m_SharedIEC103Instance.IEC103Instance, m_IEDAddress, m_FileType, m_Filename, m_UploadSrcBuffer)
        Else
            m_OperationResult = False
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
        End If

        If Not Upload_Operation Is Nothing Then
            Dim apw As ProgressStatusDialog
            apw = ProgressStatusDialog.Create(My.Resources.STATE_UPLOAD_IN_PROGRESS, Upload_Operation)
            apw.Start()

            ' The result comes only from the worker; the upload never triggers a bank switch or
            ' restart here.
            m_OperationResult = Upload_Operation.Result
        End If
    End Sub

    ''' <summary>
    ''' Reads the configuration from the device into m_Filename, with the same transport choice as
    ''' the upload.
    ''' </summary>
    Private Sub Operation_Download_configuration()
        Dim Download_Operation As cDownloadFile = Nothing

        If m_ProductType = PRODUCT_TYPE.Px40 Then
            Download_Operation = New cDownloadFile(m_SharedCourierInstance, m_IEDAddress, m_FileType, m_Filename)
        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
            Download_Operation = New cDownloadFile(m_FTP_Client, m_IEDAddress, m_FileType, m_Filename)
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            Download_Operation = New cDownloadFile(m_SharedIEC103Instance.IEC103Instance, m_IEDAddress, m_FileType, m_Filename)
        Else
            m_OperationResult = False
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
        End If

        If Not Download_Operation Is Nothing Then
            Dim apw As ProgressStatusDialog
            apw = ProgressStatusDialog.Create(My.Resources.STATE_DOWNLOAD_IN_PROGRESS, Download_Operation)
            apw.Start()
            ' Read straight after the dialog, as in the other operations.
            m_OperationResult = Download_Operation.Result
        End If
    End Sub

    Private Sub Operation_Keep_alive()
        '
        ' This should be called at a predefined interval that is less than the
        ' timeout value on the device
        ' 
        ' FTP => Not required - utilized only for testing TCPIP Socket
        ' Courier => Poll Status
        '

        Try
            ' Queues a Courier poll-status request on the shared connection. CByte throws when the
            ' address does not fit a byte, for example "300", and the Catch below then turns that
            ' into a False result.
            If m_ProductType = PRODUCT_TYPE.Px40 Then
                Dim ps As New c32cs_Poll_status("Poll", CByte(m_IEDAddress))
                m_SharedCourierInstance.Courier.Add_request(ps)
            ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
                ' Sends a PWD command so that the FTP socket carries some traffic. An exception
                ' from a dropped connection lands in the Catch.
                m_FTP_Client.Pwd()
            ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
                'IEC 103 Protocol does not have keep alive request functionality
            Else
                m_OperationResult = False
                Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
            End If
            ' Also reached for Px30, so an IEC 103 keep-alive reports True without sending
            ' anything.
            m_OperationResult = True
        Catch
            ' Every exception is swallowed here, including the NotImplementedException for an
            ' unknown type, so this is the one operation that never throws to the caller.
            m_OperationResult = False
        End Try

    End Sub

    ''' <summary>
    ''' Px40 and Px30 return True at once. Mx70 runs a worker that checks both banks over FTP and
    ''' reports True only when both hold a valid ICD configuration.
    ''' </summary>
    Private Sub Operation_Validate_banks()
        Dim Validate_Banks_Operation As cValidateBanks = Nothing

        If m_ProductType = PRODUCT_TYPE.Px40 Then
            'Courier banks can always be switched, no need to check for
            'any valid ICD file
            m_OperationResult = True
            Exit Sub

        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            'IEC 103 banks can always be switched, no need to check for
            'any valid ICD file
            m_OperationResult = True
            Exit Sub

        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
            'For M-Series products, a check should be made for the banks to determine 
            'if both active and inactive banks have a valid ICD configuration
            Validate_Banks_Operation = New cValidateBanks(m_FTP_Client, m_IEDAddress)
        Else
            m_OperationResult = False
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
        End If

        ' Only the Mx70 branch gets this far with a worker; the other branches exit or throw
        ' before reaching it.
        If Not Validate_Banks_Operation Is Nothing Then

            Dim apw As ProgressStatusDialog
            apw = ProgressStatusDialog.Create(My.Resources.ValidatingBanks, Validate_Banks_Operation)
            apw.Start()

            'The result should be True when both banks have valid ICD files, 
            'False if only one bank has a valid ICD file or none has ICD file
            m_OperationResult = Validate_Banks_Operation.Result
        Else
            m_OperationResult = False
        End If
    End Sub


    ''' <summary>
    ''' Only Mx70 stores ICD files that can be fetched. Every other product type throws.
    ''' </summary>
    Private Sub Operation_Extract_ICD()
        If m_ProductType = PRODUCT_TYPE.Mx70 Then
            Extract_ICD_FTP()
        Else
            m_OperationResult = False
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
        End If
    End Sub

    ''' <summary>
    ''' Reads the configuration version over FTP or IEC 103 and formats it as text. Px40 and unknown
    ''' types throw.
    ''' </summary>
    Private Sub Operation_Extract_Version()
        Dim Read_Version As cReadMCLVersion = Nothing

        If m_ProductType = PRODUCT_TYPE.Mx70 Then
            Read_Version = New cReadMCLVersion(m_FTP_Client, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            Read_Version = New cReadMCLVersion(m_SharedIEC103Instance.IEC103Instance, m_IEDAddress)
        Else
            m_OperationResult = False
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
        End If

        If Not Read_Version Is Nothing Then

            Dim apw As ProgressStatusDialog
            apw = ProgressStatusDialog.Create(My.Resources.ReadingVersions, Read_Version)
            apw.Start()

            ' Major 3 and minor 12 give "3.12". The text is built even when Result is False.
            m_MCL_Version = Read_Version.MajorVersion.ToString + "." + Read_Version.MinorVersion.ToString

            m_OperationResult = Read_Version.Result
        Else
            m_OperationResult = False
        End If
    End Sub

    ''' <summary>
    ''' Asks the device for its id through the current transport and keeps it for OperationInfo.
    ''' </summary>
    Private Sub Operation_Identify_device()
        Dim Identify_Device_Operation As cIdentifyDevice = Nothing

        If m_ProductType = PRODUCT_TYPE.Px40 Then
            ' The Courier branch passes the inner Courier object, as Initialise_Courier does, not
            ' the shared wrapper that other Courier workers take.
            Identify_Device_Operation = New cIdentifyDevice(m_SharedCourierInstance.Courier, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
            Identify_Device_Operation = New cIdentifyDevice(m_FTP_Client, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            Identify_Device_Operation = New cIdentifyDevice(m_SharedIEC103Instance.IEC103Instance, m_IEDAddress)
        Else
            m_OperationResult = False
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
        End If

        If Not Identify_Device_Operation Is Nothing Then
            Dim apw As ProgressStatusDialog
            apw = ProgressStatusDialog.Create(My.Resources.IdentyfingIED, Identify_Device_Operation)
            apw.Start()

            m_OperationResult = Identify_Device_Operation.Result
            ' The id is copied even when Result is False.
            m_Relay_id = Identify_Device_Operation.Id

        Else
            m_OperationResult = False
        End If
    End Sub

#End Region

#Region "'    Courier Communications"

    '
    ' -----------------------------------------------------------------------------------------
    ' Courier
    ' -----------------------------------------------------------------------------------------
    '
    Private Function Initialise_Courier() As Boolean
        ' Looks up the address, joins the shared Courier connection, confirms a device answers,
        ' then checks edition compatibility and CS support. Only the compatibility result decides
        ' the return value.
        Dim Comms_OK As Boolean = False
        Dim IED_Error As Boolean = False

        '
        ' Establish comms ...
        '
        '
        ' Get the device address before connecting ...
        '
        Dim GetDevAddrs As cGetDeviceAddress = New cGetDeviceAddress(m_ProductType)
        ' Prompts for or detects the address. An invalid address leaves Comms_OK False, and no
        ' message is shown here.
        GetDevAddrs.Execute()

        Dim get_addr_ok As Boolean

        get_addr_ok = GetDevAddrs.AddressValid

        If Not get_addr_ok Then
        Else

            m_IEDAddress = GetDevAddrs.IEDAddress
            ' The shared count rises before the Courier object is checked, so an instance joins
            ' even when the connection failed. Dispose balances this through
            ' m_JoinedSharedCourier.
            Me.CreateC32CSInstance()

            If Not m_SharedCourierInstance.Courier Is Nothing Then
                Try
                    Dim antiHacker As cIdentifyDevice
                    ' Identifies the device before the compatibility check, so that a missing or
                    ' wrong device gives a message rather than failing later. A thrown exception
                    ' and a False result produce the same message.
                    antiHacker = New cIdentifyDevice(m_SharedCourierInstance.Courier, m_IEDAddress)
                    Dim apw As ProgressStatusDialog
                    apw = ProgressStatusDialog.Create(My.Resources.IdentyfingIED, antiHacker)
                    apw.Start()

                    If antiHacker.Result = False Then
                        IED_Error = True
                        Show_MessageBox(My.Resources.NoDeviceFound + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                    Else
                        IED_Error = False
                    End If

                Catch t As Exception
                    IED_Error = True
                    Show_MessageBox(My.Resources.NoDeviceFound + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                End Try

                ' Compatibility decides Comms_OK. The CS flag goes onto the shared instance, where
                ' IsKeepAliveRequired and IsLogOffSupported read it for every instance.
                If IED_Error = False Then
                    '
                    ' Check if device is an Edition 1 or 2 capable
                    '
                    Comms_OK = Check_compatibility()

                    'Check if the IED is a CS device 
                    m_SharedCourierInstance.SetCSDeviceSupport(Check_CS_Support())
                End If
            Else
                '
                'Indicate comms were not successfully initialised 
                '
                Show_MessageBox(My.Resources.ERROR_FAILED_COMMS_INITIALISATION, My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
            End If
        End If
        Return Comms_OK
    End Function

    ''' <summary>
    ''' The first instance to join creates and starts the shared Courier connection and registers
    ''' its authentication callbacks in the static c32cs_cyber_security hooks. Later instances reuse
    ''' both, so the callbacks stay bound to the first instance's methods until the count returns to
    ''' zero.
    ''' </summary>
    Private Sub CreateC32CSInstance()
        If m_SharedCourierCount = 0 Then
            m_SharedCourierInstance = New cCourierInstance
            m_SharedCourierInstance.Execute()
            c32cs_cyber_security.AuthorizationCancelledCallback = AddressOf Courier_AuthorizationCancelled
            c32cs_cyber_security.GetPasswordCallback = AddressOf Courier_GetPassword
            c32cs_cyber_security.GetUsernameAndPasswordCallback = AddressOf Courier_GetUsernameAndPassword
            c32cs_cyber_security.GetUsernameAndPasswordCSEd3Callback = AddressOf Courier_GetUsernameAndPasswordCSEd3
            c32cs_cyber_security.PasswordAcceptedCallback = AddressOf Courier_PasswordAccepted
            c32cs_cyber_security.UsernameAndPasswordAcceptedCallback = AddressOf Courier_UsernameAndPasswordAccepted
        End If
        ' Incremented even when this call did not create the connection, so every join must be
        ' matched by ReleaseC32CSInstance.
        m_SharedCourierCount = m_SharedCourierCount + 1
        m_JoinedSharedCourier = True
    End Sub

    Private Function Courier_UsernameAndPasswordAccepted(modelNumber As String) As Int32
        'Not Implemented
    End Function

    Private Function Courier_PasswordAccepted(modelNumber As String) As Int32
        'Not implemented
    End Function

    ''' <summary>
    ''' Called by the Courier library when the device asks for a username and password in the CSEd3
    ''' style. It shows the authentication dialog with the device's details and the status of the
    ''' last attempt, then writes the chosen credentials back through the ByRef buffers. It returns
    ''' 0 when credentials were given and 1 when the dialog was declined.
    ''' </summary>
    Private Function Courier_GetUsernameAndPasswordCSEd3(info As c32cs_net_wrapper.DeviceInfo, ByRef passwordBuffer As String, passwordBufferLength As Integer, availableUsernames() As String, usernamesCount As Integer, ByRef selectedUsernameBuffer As String, selectedUsernameBufferLength As Integer, errorCode As Integer, errorArg As Integer) As Integer

        Dim authStatus As Object = AuthenticationMode.Init
        Dim dict = New Dictionary(Of String, String)
        Dim dialogPresenter As DeviceAuthencticationDialogPresenter
        Dim eData As UsernameAndPasswordCSEd3EventArgs

        ' The dictionary keys name the dialog fields that these device values fill in.
        dict.Add("modelValue", info.modelNumber)
        dict.Add("plantReferenceValue", info.plantReference)
        dict.Add("descriptionValue", info.description)
        dict.Add("serialNumberValue", info.serialNumber)
        dict.Add("softwareReferenceValue", info.softwareReference)
        dict.Add("deviceBannerValue", info.relayBanner)

        ' Turns the library's numeric status into AuthenticationMode. A code outside 0 to 9 keeps
        ' Init.
        Select Case errorCode
            Case 0
                authStatus = AuthenticationMode.Init
            Case 1
                authStatus = AuthenticationMode.OK
            Case 2
                authStatus = AuthenticationMode.Insufficient
            Case 3
                authStatus = AuthenticationMode.Invalid
            Case 4
                authStatus = AuthenticationMode.InvalidCyberSecurity
            Case 5
                authStatus = AuthenticationMode.BlockedTemporarilyCyberSecurity
            Case 6
                authStatus = AuthenticationMode.UnknownError
            Case 7
                authStatus = AuthenticationMode.InvalidUsername
            Case 8
                authStatus = AuthenticationMode.NoSettings
            Case 9
                authStatus = AuthenticationMode.BlockedPermanentlyCyberSecurity
        End Select

        ' errorArg fills two positions. The fixed zeros, empty strings, False and True fill the
        ' positions that IEC103_LoginRequired supplies from the device as AuthMode, failed count,
        ' last logins, configDisabled, defaultPasswordAllowed and signatureKeysSupport.
        eData = New UsernameAndPasswordCSEd3EventArgs(authStatus, dict, passwordBufferLength, availableUsernames, selectedUsernameBuffer, selectedUsernameBufferLength, errorArg, errorArg, 0, 0, String.Empty, String.Empty, False, True, 0)

        dialogPresenter = New DeviceAuthencticationDialogPresenter
        ' The presenter fills eData from the user's input. The buffers are overwritten only when
        ' it returns True.
        If dialogPresenter.UsernameAndPasswordForCSEd3DeviceRequired(eData) Then
            passwordBuffer = eData.Password
            selectedUsernameBuffer = eData.CurrentUsername
            Return 0
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Callback for devices that pick a username by index. currentUserIndex goes in and out ByRef,
    ''' so the library learns which entry the user chose.
    ''' </summary>
    Private Function Courier_GetUsernameAndPassword(info As c32cs_net_wrapper.DeviceInfo, ByRef passwordBuffer As String, passwordBufferLength As Integer, availableUsernames() As String, ByRef currentUserIndex As Integer, availableUsernamesCount As Integer, errorCode As Integer, errorArg As Integer) As Integer

        Dim authStatus As Object = AuthenticationMode.Init
        Dim dict = New Dictionary(Of String, String)
        Dim dialogPresenter As DeviceAuthencticationDialogPresenter
        Dim eData As UsernameAndPasswordEventArgs

        dict.Add("modelValue", info.modelNumber)
        dict.Add("plantReferenceValue", info.plantReference)
        dict.Add("descriptionValue", info.description)
        dict.Add("serialNumberValue", info.serialNumber)
        dict.Add("softwareReferenceValue", info.softwareReference)
        dict.Add("deviceBannerValue", info.relayBanner)

        ' Case 7 has no statement, so code 7 keeps Init here, while the CSEd3 callback maps it to
        ' InvalidUsername.
        Select Case errorCode
            Case 0
                authStatus = AuthenticationMode.Init
            Case 1
                authStatus = AuthenticationMode.OK
            Case 2
                authStatus = AuthenticationMode.Insufficient
            Case 3
                authStatus = AuthenticationMode.Invalid
            Case 4
                authStatus = AuthenticationMode.InvalidCyberSecurity
            Case 5
                authStatus = AuthenticationMode.BlockedTemporarilyCyberSecurity
            Case 6
                authStatus = AuthenticationMode.UnknownError
            Case 7
            Case 8
                authStatus = AuthenticationMode.NoSettings
            Case 9
                authStatus = AuthenticationMode.BlockedPermanentlyCyberSecurity
        End Select

        ' Passes the user index rather than a username buffer; errorArg again fills two positions.
        eData = New UsernameAndPasswordEventArgs(authStatus, dict, passwordBufferLength, availableUsernames, currentUserIndex, errorArg, errorArg)

        dialogPresenter = New DeviceAuthencticationDialogPresenter
        If dialogPresenter.UsernameAndPasswordForCSEd2DeviceRequired(eData) Then
            ' Both ByRef outputs are written only after the dialog is confirmed. A declined dialog
            ' leaves them unchanged and returns 1.
            currentUserIndex = eData.UserIndex
            passwordBuffer = eData.Password
            Return 0
        Else
            Return 1
        End If

    End Function

    ''' <summary>
    ''' Callback for password-only devices. A device with neither a cyber security cell nor a
    ''' password control cell gets a fixed default password once, without a dialog. Otherwise the
    ''' user is asked, and the password is upper-cased for devices without the cyber security cell.
    ''' </summary>
    Private Function Courier_GetPassword(info As c32cs_net_wrapper.DeviceInfo, ByRef buffer As String, bufferLength As Integer, ByRef isDefault As Integer, errorCode As Integer, errorArg As Integer) As Integer

        Dim authStatus As Object = AuthenticationMode.Init

        ' The IsDefaultPasswordSent flag is kept on the shared instance, so only the first request
        ' on that connection gets the default. A later request, for example after a rejection,
        ' goes to the dialog.
        If info.doesCyberSecurityFeatureCellExist = 0 AndAlso Not m_SharedCourierInstance.IsDefaultPasswordSent AndAlso info.doesPasswordControlCellExist = 0 Then 'Device not password protected, send the default password
            ' Not 0 is -1 in VB, which the library reads as a non-zero "default used" flag.
            isDefault = Not 0
            buffer = "AAAA"
            ' Set before returning, so that a repeated request skips this shortcut.
            m_SharedCourierInstance.IsDefaultPasswordSent = True
            Return 0
        End If

        Dim dict = New Dictionary(Of String, String)
        Dim dialogPresenter As DeviceAuthencticationDialogPresenter
        Dim eData As PasswordEventArgs
        Dim displayBannerNode As Boolean

        dict.Add("modelValue", info.modelNumber)
        dict.Add("plantReferenceValue", info.plantReference)
        dict.Add("descriptionValue", info.description)
        dict.Add("serialNumberValue", info.serialNumber)
        dict.Add("softwareReferenceValue", info.softwareReference)

        ' Only a flag value of exactly 1 adds the banner entry and turns on the banner node in the
        ' dialog.
        If info.doesCyberSecurityFeatureCellExist = 1 Then
            displayBannerNode = True
            dict.Add("deviceBannerValue", info.relayBanner)
        Else
            displayBannerNode = False
        End If

        ' Codes 7 and 8 have no statement here, so they keep Init. Only 9 maps to the permanent
        ' block.
        Select Case errorCode
            Case 0
                authStatus = AuthenticationMode.Init
            Case 1
                authStatus = AuthenticationMode.OK
            Case 2
                authStatus = AuthenticationMode.Insufficient
            Case 3
                authStatus = AuthenticationMode.Invalid
            Case 4
                authStatus = AuthenticationMode.InvalidCyberSecurity
            Case 5
                authStatus = AuthenticationMode.BlockedTemporarilyCyberSecurity
            Case 6
                authStatus = AuthenticationMode.UnknownError
            Case 7
            Case 8
            Case 9
                authStatus = AuthenticationMode.BlockedPermanentlyCyberSecurity
        End Select

        eData = New PasswordEventArgs(authStatus, dict, displayBannerNode, bufferLength, errorArg, errorArg)

        dialogPresenter = New DeviceAuthencticationDialogPresenter
        If dialogPresenter.PasswordForCSEd1DeviceRequired(eData) Then
            If info.doesCyberSecurityFeatureCellExist = 0 Then
                ' Password entry is made case-insensitive for these devices; "abcd" is sent as
                ' "ABCD".
                buffer = eData.Password.ToUpperInvariant
            Else
                buffer = eData.Password
            End If
            Return 0
        Else
            Return 1
        End If

    End Function

    Private Sub Courier_AuthorizationCancelled()

    End Sub

    ''' <summary>
    ''' Drops this instance's share of the Courier connection. The last holder disposes it and
    ''' clears every static callback, so the library keeps no delegates that point at a released
    ''' object.
    ''' </summary>
    Private Sub ReleaseC32CSInstance()
        ' Guards against a count below zero if release is called more often than
        ' CreateC32CSInstance.
        If m_SharedCourierCount > 0 Then

            m_SharedCourierCount = m_SharedCourierCount - 1

            If m_SharedCourierCount = 0 Then
                m_SharedCourierInstance.Dispose()
                m_SharedCourierInstance = Nothing
                c32cs_cyber_security.AuthorizationCancelledCallback = Nothing
                c32cs_cyber_security.GetPasswordCallback = Nothing
                c32cs_cyber_security.GetUsernameAndPasswordCallback = Nothing
                c32cs_cyber_security.GetUsernameAndPasswordCSEd3Callback = Nothing
                c32cs_cyber_security.PasswordAcceptedCallback = Nothing
                c32cs_cyber_security.UsernameAndPasswordAcceptedCallback = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps a file type to its Courier domain. Ed1MCL gives 5, Ed2CCID gives 7, and Unknown gives
    ''' -1.
    ''' </summary>
    Public Shared Function GetCourierDomain(ByVal FileType As FILE_TYPE) As Integer
        Dim retVal As Integer = -1
        Select Case FileType
            Case FILE_TYPE.Ed1MCL
                retVal = COURIER_DOMAIN
            Case FILE_TYPE.Ed2CCID
                retVal = CID_COURIER_DOMAIN
        End Select
        Return retVal
    End Function


#End Region

#Region "'    Port 21 FTP Communications"

    ''' <summary>
    ''' Looks up the address, opens and logs into an FTP client, and on success checks compatibility
    ''' and switches to binary transfer. Returns False if any step fails.
    ''' </summary>
    Private Function Initialise_FTP() As Boolean
        Dim Comms_OK As Boolean = False

        '
        ' Get the device address before connecting ...
        '
        Dim GetDevAddrs As cGetDeviceAddress = New cGetDeviceAddress(m_ProductType)
        GetDevAddrs.Execute()

        Dim get_addr_ok As Boolean

        get_addr_ok = GetDevAddrs.AddressValid

        If get_addr_ok = False Then
            'Nothing to do 
        Else
            m_IEDAddress = GetDevAddrs.IEDAddress

            Try
                ' If the constructor throws, m_FTP_Client keeps its earlier value. On the first
                ' Initialise that is Nothing, so the warning is shown before returning False.
                m_FTP_Client = New cFTP(m_IEDAddress)
            Catch ex As Exception
                If m_FTP_Client Is Nothing Then
                    Show_MessageBox(My.Resources.ERROR_NO_DEVICE_CONNECTION + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Warning)
                End If

                Return False

            End Try

            ' Compatibility is checked only after a login succeeds. A failed login returns False
            ' with no message from this method.
            If m_FTP_Client.Login() Then
                Comms_OK = Check_compatibility()
            End If

            If Comms_OK = True Then
                '
                ' Comms OK => set the transfer mode as Binary ... should be done only once and right
                ' after the socket has been successfully opened
                '
                m_FTP_Client.TransferMode = cFTP.Transfer_mode.BINARY
            End If
        End If

        ' Returning through the function name gives the same value as Return Comms_OK.
        Initialise_FTP = Comms_OK

    End Function

    ''' <summary>
    ''' Rebuilds the FTP client until three connect, login and binary-mode cycles have succeeded.
    ''' The success count is never reset after a failure, so the three need not be in a row. Each
    ''' success before the third waits 1.5 s and logs out, and the third connection stays open as
    ''' m_FTP_Client. Each failure logs out, waits 5 s and counts; the loop stops once failures
    ''' exceed Retry_count. With Retry_count 3, a fourth failure ends it and returns False.
    ''' </summary>
    Private Function Restart_Client_connection(ByVal Retry_count As Integer, Optional ByVal Username As String = "", Optional ByVal Password As String = "") As Boolean
        Dim Successive_ok_repeats As Integer = 0
        Dim Unsuccessful_retries As Integer = 0

        ' The host and credentials are read from the current client before it is replaced, so a
        ' client must already exist.
        Dim hostname As String = m_FTP_Client.Hostname
        ' IIf evaluates both branches and returns Object. An empty argument falls back to the
        ' client's stored credentials.
        Dim user As String = IIf(String.IsNullOrEmpty(Username), m_FTP_Client.Username, Username)
        Dim password_string As String = IIf(String.IsNullOrEmpty(Password), m_FTP_Client.Password, Password)

        While Successive_ok_repeats < 3
            Try
                m_FTP_Client = New cFTP(hostname)
                m_FTP_Client.Login(user, password_string)
                m_FTP_Client.TransferMode = cFTP.Transfer_mode.BINARY
                Successive_ok_repeats = Successive_ok_repeats + 1
                If (Successive_ok_repeats < 3) Then
                    Threading.Thread.Sleep(1500)
                    m_FTP_Client.Logout()
                End If

            Catch
                Try
                    ' Logout on a half-open client may throw as well; that is ignored so the retry
                    ' can go ahead.
                    m_FTP_Client.Logout()
                Catch
                End Try
                Threading.Thread.Sleep(5000)

                Unsuccessful_retries = Unsuccessful_retries + 1
                If Unsuccessful_retries > Retry_count Then
                    Exit While
                End If

            End Try
        End While

        ' True only after three successful cycles, for example success, failure, success, success.
        Return (Successive_ok_repeats >= 3)
    End Function

    ''' <summary>
    ''' Asks the device for the name of its ICD file and, if one is found, copies it to m_Filename.
    ''' An empty name gives False and nothing is downloaded.
    ''' </summary>
    Private Sub Extract_ICD_FTP()
        m_ICDFilename = m_FTP_Client.Find_ICD_File

        If Not String.IsNullOrEmpty(m_ICDFilename) Then
            ' The result is set to True once GetFile returns; any exception from the transfer goes
            ' up to Execute's caller.
            m_FTP_Client.GetFile(m_ICDFilename, m_Filename)
            m_OperationResult = True
        Else
            m_OperationResult = False
        End If
    End Sub
#End Region

#Region "'    IEC 103 communications"
    '
    ' -----------------------------------------------------------------------------------------
    ' IEC 103 Communications
    ' -----------------------------------------------------------------------------------------
    '
    Private Function Initialise_IEC103() As Boolean
        ' Joins the shared IEC 103 connection first, then looks up the address, identifies the
        ' device and checks compatibility and CS support. As with Courier, only the compatibility
        ' result is returned.
        Dim Comms_OK As Boolean = False
        CreateIEC103Instance()
        ' The shared count has already gone up at this point. Dispose releases it for any Px30
        ' instance, so the early return does not leave the count raised.
        If (m_SharedIEC103Instance.IEC103Instance Is Nothing) Then
            'The error message will be displayed by the interface
            '
            Return False
        End If

        Dim IED_Error As Boolean = False
        '
        ' Get the device address 
        '
        Dim GetDevAddrs As cGetDeviceAddress = New cGetDeviceAddress(m_ProductType)
        ' An invalid address skips everything below and returns False with no message.
        GetDevAddrs.Execute()

        Dim get_addr_ok As Boolean
        get_addr_ok = GetDevAddrs.AddressValid

        If get_addr_ok = True Then
            m_IEDAddress = GetDevAddrs.IEDAddress

            Try

                Dim antiHacker As cIdentifyDevice
                ' Identification comes before the compatibility check, so that a missing device
                ' gives a clear message.
                antiHacker = New cIdentifyDevice(m_SharedIEC103Instance.IEC103Instance, m_IEDAddress)
                Dim apw As ProgressStatusDialog
                apw = ProgressStatusDialog.Create(My.Resources.IdentyfingIED, antiHacker)
                apw.Start()
                If antiHacker.Result = False Then
                    'Invalid Setup
                    '
                    IED_Error = True
                    '
                    Show_MessageBox(My.Resources.NoDeviceFound + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                End If
            Catch t As Exception
                '
                ' Communication error - most likely there's no device connected
                '
                IED_Error = True
                '
                Show_MessageBox(My.Resources.NoDeviceFound + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
            End Try

            ' The CS flag is stored on the shared instance, where IsLogOffSupported reads it.
            If IED_Error = False Then
                '
                ' Check if device is an Edition 1 or 2 capable
                '
                Comms_OK = Check_compatibility()

                'Check if the IED is a CS device 
                m_SharedIEC103Instance.SetCSDeviceSupport(Check_CS_Support())
            End If
        End If

        Return Comms_OK

    End Function

    ''' <summary>
    ''' The first caller creates and starts the shared IEC 103 connection and registers login
    ''' handlers bound to its own methods. Later callers only increase the count.
    ''' </summary>
    Private Sub CreateIEC103Instance()
        If m_SharedIEC103Count = 0 Then
            m_SharedIEC103Instance = New cIEC103Instance

            m_SharedIEC103Instance.Execute()
            ' If the inner connection did not start, no handlers are registered, and
            ' Initialise_IEC103 then returns False.
            If Not (m_SharedIEC103Instance.IEC103Instance Is Nothing) Then
                m_SharedIEC103Instance.IEC103Instance.SetLoginAcceptedHandler(AddressOf IEC103_LoginAccepted)
                m_SharedIEC103Instance.IEC103Instance.SetLoginRequiredHandler(AddressOf IEC103_LoginRequired)
            End If
        End If
        m_SharedIEC103Count = m_SharedIEC103Count + 1
    End Sub

    ''' <summary>
    ''' Login callback from the IEC 103 library. It shows the CSEd3 dialog with the device type,
    ''' software version and F number, plus the device's authentication state, then writes the
    ''' username and password back ByRef. It returns 0 when credentials were given and 1 when the
    ''' dialog was declined.
    ''' </summary>
    Private Function IEC103_LoginRequired(type As String, softwareVersion As String, fNumber As String, availableUsernames() As String, ByRef username As String, usernameMaxLength As Integer, ByRef password As String, passwordMaxLength As Integer, errorCode As Integer, errorArg As Integer, AuthMode As Integer, ByVal failedLoginCnt As Integer, ByVal lastSuccessfulLogin As String, ByVal lastFailedLogin As String, ByVal configDisabled As Boolean, ByVal defaultPasswordAllowed As Boolean, ByVal signatureKeysSupport As Integer) As Integer

        Dim eData As UsernameAndPasswordCSEd3EventArgs
        Dim dialogPresenter As DeviceAuthencticationDialogPresenter
        Dim authStatus As AuthenticationMode = AuthenticationMode.UnknownError
        Dim dict As New Dictionary(Of String, String)

        dict.Add("typeValue", type)
        dict.Add("softwareVersionValue", softwareVersion)
        dict.Add("fNumberValue", fNumber)

        ' Codes with no Case, such as 7 and 8, keep the UnknownError value that authStatus starts
        ' with here.
        Select Case errorCode
            Case 0
                authStatus = AuthenticationMode.Init
            Case 1
                authStatus = AuthenticationMode.OK
            Case 2
                authStatus = AuthenticationMode.Insufficient
            Case 3
                authStatus = AuthenticationMode.Invalid
            Case 4
                authStatus = AuthenticationMode.InvalidCyberSecurity
            Case 5
                authStatus = AuthenticationMode.BlockedTemporarilyCyberSecurity
            Case 9
                authStatus = AuthenticationMode.BlockedPermanentlyCyberSecurity
            Case 6
                authStatus = AuthenticationMode.UnknownError
        End Select

        ' Unlike the Courier CSEd3 callback, this passes the device's real authentication details
        ' instead of fixed defaults.
        eData = New UsernameAndPasswordCSEd3EventArgs(authStatus, dict, passwordMaxLength, availableUsernames, username, usernameMaxLength, errorArg, errorArg, AuthMode, failedLoginCnt, lastSuccessfulLogin, lastFailedLogin, configDisabled, defaultPasswordAllowed, signatureKeysSupport)

        dialogPresenter = New DeviceAuthencticationDialogPresenter
        If dialogPresenter.UsernameAndPasswordForCSEd3DeviceRequired(eData) Then
            password = eData.Password
            username = eData.CurrentUsername
            IEC103_LoginRequired = 0
        Else
            IEC103_LoginRequired = 1
        End If
    End Function
    Private Function IEC103_LoginAccepted(type As String, softwareVersion As String) As Integer
        'Not implemented
    End Function

    ''' <summary>
    ''' The last release unhooks both login handlers before disposing, so the library cannot call
    ''' into a released instance.
    ''' </summary>
    Private Sub ReleaseIEC103Instance()
        If m_SharedIEC103Count > 0 Then

            m_SharedIEC103Count = m_SharedIEC103Count - 1

            If m_SharedIEC103Count = 0 Then
                ' The inner instance may be Nothing if it never started, so each unhook is guarded
                ' separately.
                If (Not m_SharedIEC103Instance.IEC103Instance Is Nothing) Then m_SharedIEC103Instance.IEC103Instance.SetLoginAcceptedHandler(Nothing)
                If (Not m_SharedIEC103Instance.IEC103Instance Is Nothing) Then m_SharedIEC103Instance.IEC103Instance.SetLoginRequiredHandler(Nothing)
                m_SharedIEC103Instance.Dispose()
                m_SharedIEC103Instance = Nothing
                m_SharedIEC103Count = 0
            End If
        End If
    End Sub


#End Region

#Region "'    Protocol commmon code"

    '
    ' -----------------------------------------------------------------------------------------
    ' Common IED - Relay code
    ' -----------------------------------------------------------------------------------------
    '
    Private Function IEC103_get_error(ByVal Code As cCS103.eResult) As String
        If (Code = cCS103.eResult.Failure_initialisation) Then
            IEC103_get_error = My.Resources.ERROR_FAILED_COMMS_INITIALISATION
        ElseIf (Code = cCS103.eResult.Failure_Cant_save_mcl) Then
            IEC103_get_error = My.Resources.ERROR_UPLOAD_FAILURE
        ElseIf (Code = cCS103.eResult.Failure_Device_not_ready) Then
            IEC103_get_error = My.Resources.ERROR_DEV_NOT_READY
        ElseIf (Code = cCS103.eResult.Failure_general) Then
            IEC103_get_error = My.Resources.VALUE_FAILURE
        ElseIf (Code = cCS103.eResult.Failure_timeout) Then
            IEC103_get_error = My.Resources.ERROR_NO_RESPONSE
        ElseIf (Code = cCS103.eResult.Operation_aborted) Then
            IEC103_get_error = My.Resources.OperationAborted
        Else
            IEC103_get_error = String.Empty
        End If
    End Function

    ''' <summary>
    ''' Checks the FTP link only for Mx70 and rebuilds it with up to three failures when it is down.
    ''' The reconnect result is not checked, so the operation runs afterwards whether or not it
    ''' succeeded.
    ''' </summary>
    Private Sub Check_comms_healthy()
        '
        ' Check if comms interface is in a healthy state ...
        '
        If m_ProductType = PRODUCT_TYPE.Mx70 Then
            '
            ' Only carried out for FTP
            '
            If m_FTP_Client.Connected = False Then
                '
                ' Attempt to restart the connection
                '
                Restart_Client_connection(3)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the device identification form only when its pre-processing succeeds. If
    ''' pre-processing fails or the user cancels, the type stays Unknown.
    ''' </summary>
    Private Function Get_IED_type() As PRODUCT_TYPE
        '
        ' Identify the IED
        '
        Dim antiHacker As New frmIdentifyDevice()
        If (antiHacker.PerformPreProcessing() = True) Then
            antiHacker.ShowDialog()
            If antiHacker.Cancelled = False Then
                'Set description and MCL , Port and ID
                Return (antiHacker.SelectedIED)
            End If
        End If
        Return PRODUCT_TYPE.Unknown
    End Function

    ''' <summary>
    ''' Lets callers see the type chosen during Initialise, which may differ from the constructor
    ''' argument.
    ''' </summary>
    Public Function GetProductType() As PRODUCT_TYPE
        Return m_ProductType
    End Function

    ''' <summary>
    ''' Decides whether the device's IEC 61850 edition matches the file type. Ed1MCL accepts Ed1 or
    ''' Ed1-only mode, and Ed2CCID accepts only Ed2 mode. An Unknown file type therefore always
    ''' yields False. Courier and FTP are given the file type for the check.
    ''' </summary>
    Private Function Check_compatibility() As Boolean
        '
        'Create an instance of cCheckDeviceCompatibility class  which will figure out whether  Uploading  Edition 1 or 2  files are supported
        'by the IED
        '
        Dim check_ok As Boolean = False
        Dim chkDevCapab As cCheckDeviceCompatibility = Nothing
        Dim valid_for_upload As Boolean = False

        ' The Px30 worker takes no file type, but its DeviceMode is still compared against
        ' m_FileType below.
        If m_ProductType = PRODUCT_TYPE.Px40 Then
            chkDevCapab = New cCheckDeviceCompatibility(m_SharedCourierInstance, m_IEDAddress, m_FileType)
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            chkDevCapab = New cCheckDeviceCompatibility(m_SharedIEC103Instance.IEC103Instance, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
            chkDevCapab = New cCheckDeviceCompatibility(m_FTP_Client, m_IEDAddress, m_FileType)
        End If

        Try
            Dim apw As ProgressStatusDialog
            ' The worker is Nothing only for an unknown product type, and the result then stays
            ' False.
            If chkDevCapab IsNot Nothing Then
                apw = ProgressStatusDialog.Create(My.Resources.CheckingIED, chkDevCapab)
                apw.Start()

                ' A non-empty Error means the check could not finish. The message is shown and
                ' False is returned without looking at the mode.
                If Not String.IsNullOrEmpty(chkDevCapab.Error) Then
                    Show_MessageBox(chkDevCapab.Error + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                    Return False
                End If

                'Evaluate check results
                If m_FileType = FILE_TYPE.Ed1MCL Then
                    ' Example: a device in IEC61850Ed1Only mode with an Ed1MCL file gives True,
                    ' while the same device with an Ed2CCID file gives False.
                    valid_for_upload = (chkDevCapab.DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed1 OrElse chkDevCapab.DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed1Only)
                ElseIf m_FileType = FILE_TYPE.Ed2CCID Then
                    valid_for_upload = (chkDevCapab.DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed2)
                End If

                ' After a user abort, the abort message appears only when the mode read so far
                ' does not match. A match still returns True.
                If chkDevCapab.IsAborted Then
                    'Operation was cancelled by the user
                    '
                    If Not valid_for_upload Then
                        Show_MessageBox(My.Resources.OperationAborted, My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Warning)
                    End If
                Else
                    ' The checks run from the most specific cause to the least: a known mode, then
                    ' 104 mode, then a disabled IEC function group, then the general enable user
                    ' setting, and finally a generic message.
                    If Not valid_for_upload Then
                        'In case the IED is operating in Ed1 mode (either Ed1 or 104 modes)
                        If chkDevCapab.DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed1 Then
                            Show_MessageBox(My.Resources.TheDeviceIsOperatingInIEC61850Ed1Mode + "." + Environment.NewLine + My.Resources.PleaseSwitchTheDeviceToIEC61850Ed2ModeOrIEDCToIEC61850Ed1Mode + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                        ElseIf chkDevCapab.DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed1Only Then
                            Show_MessageBox(My.Resources.TheDeviceIsOperatingInIEC61850Ed1Mode + "." + Environment.NewLine + My.Resources.PleaseChangeIEDCToIEC61850Ed1Mode + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                            'In case the IED is operating in Ed2 mode (either Ed2 or 104 modes)
                        ElseIf chkDevCapab.DeviceMode = cCS103.DeviceModeEnum.IEC61850Ed2 Then
                            Show_MessageBox(My.Resources.TheDeviceIsOperatingInIEC61850Ed2Mode + "." + Environment.NewLine + My.Resources.PleaseSwitchTheDeviceToIEC61850Ed1ModeOrIEDCToIEC61850Ed2Mode + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                            'In case the IED is operating in 104 mode (will only get this if the IED is not Ed1 or Ed2 enabled) 
                        ElseIf chkDevCapab.DeviceMode = cCS103.DeviceModeEnum.IEC60870_5_104 Then
                            ' The suggested target mode follows the file type. For an Unknown file
                            ' type the sentence ends with an empty suggestion.
                            Dim err_msg As String = String.Empty
                            If m_FileType = FILE_TYPE.Ed1MCL Then
                                err_msg = My.Resources.PleaseSwitchTheDeviceToIEC61850Ed1Mode
                            ElseIf m_FileType = FILE_TYPE.Ed2CCID Then
                                err_msg = My.Resources.PleaseSwitchTheDeviceToIEC61850Ed2Mode
                            End If
                            Show_MessageBox(My.Resources.TheDeviceIsOperatingInIEC60870_5_104Mode + ". " + err_msg + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                        ElseIf chkDevCapab.IsFunctionGroupIECDisabledMode Then
                            'Disabled function group IEC
                            Show_MessageBox(My.Resources.FunctionGroupIECIsDisabled + "." + Environment.NewLine + My.Resources.PleaseEnableFunctionGroupIEC + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                        ElseIf chkDevCapab.IsGeneralEnableUserSetToNo Then
                            'General User Setting set to No => nDNPUse setting in IEC 61850
                            Show_MessageBox(My.Resources.GeneralEnableUserSetToNo + "." + Environment.NewLine + My.Resources.PleaseSetGeneralEnableUserToYes + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                        Else
                            'If we have reached this part of the code we were unable to convert the device to Ed1 or Ed2 mode and display an error
                            '
                            Show_MessageBox(My.Resources.ERROR_FAILED_DEVICE_NOT_IEC61850 + ".", My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception from the worker or the dialog is shown and counts as incompatible.
            Show_MessageBox(ex.Message, My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
            Return False
        End Try

        'Operation was successful return result back
        Return valid_for_upload

    End Function

    ''' <summary>
    ''' Asks Courier or IEC 103 devices whether they support cyber security. Mx70 returns False at
    ''' once, and every error also gives False.
    ''' </summary>
    Private Function Check_CS_Support() As Boolean
        '
        'Create an instance of cCheckDeviceCompatibility class  which will figure out whether the device is cyber security enabled or not
        '
        Dim cs_enabled As Boolean = False
        Dim chkDevSupportForCS As cCheckDeviceSupportForCS = Nothing

        If m_ProductType = PRODUCT_TYPE.Px40 Then
            chkDevSupportForCS = New cCheckDeviceSupportForCS(m_SharedCourierInstance, m_IEDAddress)
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            chkDevSupportForCS = New cCheckDeviceSupportForCS(m_SharedIEC103Instance.IEC103Instance, m_IEDAddress)
            '
        Else
            '
            ' FTP Ethernet shoud not support CS
            '
            Return cs_enabled
        End If


        Try
            Dim apw As ProgressStatusDialog
            If chkDevSupportForCS IsNot Nothing Then
                apw = ProgressStatusDialog.Create(My.Resources.CheckingIED, chkDevSupportForCS)
                apw.Start()

                ' A worker error gives False straight away, without the abort check.
                If Not String.IsNullOrEmpty(chkDevSupportForCS.Error) Then
                    Show_MessageBox(chkDevSupportForCS.Error, My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
                    Return False
                End If

                'Get the result of the CS check
                '
                cs_enabled = chkDevSupportForCS.IsCSSupported
            End If

            ' An abort shows a warning, but whatever IsCSSupported reported is still returned.
            If chkDevSupportForCS.IsAborted Then
                Show_MessageBox(My.Resources.OperationAborted, My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Warning)
                '
            End If
        Catch ex As Exception
            Show_MessageBox(ex.Message, My.Resources.VALUE_FAILURE, gMsgBox.InfoIcon.Error)
            cs_enabled = False
        End Try

        'Operation was successful return result back
        Return cs_enabled
    End Function

    ''' <summary>
    ''' Finishes a bank switch. A failed toggle only raises BankToggled(False). For Px40 and Px30 a
    ''' successful toggle also raises BankToggled(False) and sets the result to True without a
    ''' restart. For Mx70 a cRestartDevice worker waits for the restart and passes on its events.
    ''' </summary>
    Private Sub Restart_device(ByVal Result As Boolean)
        If Result = False Then
            '
            ' Notify that the switch bank did not result in a change bank and no 
            'restart of the device is required
            '
            RaiseEvent BankToggled(False)
            Exit Sub
        End If

        Dim Restart_IED As cRestartDevice = Nothing

        If m_ProductType = PRODUCT_TYPE.Px40 Then
            ' Courier and IEC 103 devices get no restart worker, so subscribers receive False here
            ' even after a successful toggle.
            RaiseEvent BankToggled(False)
            m_OperationResult = True
        ElseIf m_ProductType = PRODUCT_TYPE.Px30 Then
            RaiseEvent BankToggled(False)
            m_OperationResult = True
        ElseIf m_ProductType = PRODUCT_TYPE.Mx70 Then
            Restart_IED = New cRestartDevice(m_FTP_Client, m_IEDAddress)
            ' Forwarded so that subscribers to this class can allow or block the restart through
            ' the ByRef flag.
            AddHandler Restart_IED.AllowDeviceRestart, AddressOf OnAllowDeviceRestart
            AddHandler Restart_IED.BankToggled, AddressOf OnBankToggled
            AddHandler Restart_IED.DeviceRestarted, AddressOf OnDeviceRestarted

        Else
            m_OperationResult = False
            Throw New NotImplementedException(My.Resources.ERROR_IED_NOT_SUPPORTED)
        End If

        If Not Restart_IED Is Nothing Then
            Dim apw As ProgressStatusDialog
            apw = ProgressStatusDialog.Create(My.Resources.STATUS_WAITING_FOR_RESTART, Restart_IED)
            ' The wait for a restart can be long, so this dialog, unlike the others, lets the user
            ' abort.
            apw.ShowAbort = True
            apw.Start()
            ' The restart worker's result replaces the True set by Operation_Switch_banks.
            m_OperationResult = Restart_IED.Result
        End If
    End Sub

    ''' <summary>
    ''' Allow_restart is ByRef at both levels, so a subscriber's answer goes back to cRestartDevice.
    ''' </summary>
    Sub OnAllowDeviceRestart(ByRef Allow_restart As Boolean)
        RaiseEvent AllowDeviceRestart(Allow_restart)
    End Sub

    Sub OnDeviceRestarted(ByVal Comms_Established As Boolean)
        RaiseEvent DeviceRestarted(Comms_Established)
    End Sub

    Sub OnBankToggled(ByVal Result As Boolean)
        RaiseEvent BankToggled(Result)
    End Sub

    Private Sub Show_MessageBox(ByVal Message As String, ByVal Title As String, ByVal Icon As gMsgBox.InfoIcon)
        ' Every message in this class goes through here, with only an OK button and a horizontal
        ' layout.
        gMsgBox.MessageBox.Show(Message, Title, gMsgBox.Buttons.OK, Icon, gMsgBox.ButtonsLayout.Horizontal)
    End Sub

#End Region

#Region "'    IDisposable Support"
    ' IDisposable
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Releases the resources for this instance's product type once. Any exception during
        ' release is swallowed, so Dispose never throws.
        If Not Me.disposedValue Then
            If disposing Then
                Try
                    ' Releases only if this instance joined the shared Courier connection, so the
                    ' shared count is never decremented twice.
                    If m_ProductType = PRODUCT_TYPE.Px40 AndAlso m_JoinedSharedCourier Then
                        m_JoinedSharedCourier = False
                        ReleaseC32CSInstance()
                    End If

                    If m_ProductType = PRODUCT_TYPE.Mx70 Then
                        ' Logs out of this instance's own FTP client; a failure here lands in the
                        ' empty Catch.
                        m_FTP_Client.Logout()
                    End If

                    If m_ProductType = PRODUCT_TYPE.Px30 Then
                        ' Releases the shared IEC 103 count for every Px30 instance, matching the
                        ' increment that Initialise_IEC103 always makes.
                        ReleaseIEC103Instance()
                    End If
                Catch
                End Try
            End If

        End If
        ' Set even when disposing is False, so later Dispose calls do nothing.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Part of the standard dispose pattern; it tells the garbage collector not to finalise
        ' this object after Dispose has run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
