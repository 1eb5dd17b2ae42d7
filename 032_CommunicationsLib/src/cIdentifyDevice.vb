''' <summary>
''' Reads a device's identity through whichever client its constructor was given (a cFTP, cCS103 or
''' c32cs instance) and exposes the result as Id. ExecuteAsync checks the FTP instance first, then
''' the cCS103 one, then the c32cs one, and uses the first that is set; with none set, it finishes
''' at once with failure and an empty Id. The c32cs and cCS103 paths finish from their response
''' callbacks, while the FTP path runs to completion on the calling thread. Each completing path
''' sets m_Id before calling CommandFinished, so Id is ready when completion is reported.
''' </summary>
Public Class cIdentifyDevice
    Inherits cAsyncCommand

    Private m_IEDAddress As String
    Private m_FTPInstance As SimpleFTP.cFTP = Nothing
    Private m_IEC103Instance As cCS103 = Nothing
    Private m_CourierInstance As c32cs_net_wrapper.c32cs = Nothing
    Private m_Id As String = String.Empty

    Public Sub New(ByVal CourierInstance As c32cs_net_wrapper.c32cs, ByVal IEDAddress As String)
        Me.m_IEDAddress = IEDAddress
        Me.m_CourierInstance = CourierInstance
    End Sub

    Public Sub New(ByVal FTPInstance As CommunicationsLib.SimpleFTP.cFTP, ByVal IEDAddress As String)
        Me.m_IEDAddress = IEDAddress
        Me.m_FTPInstance = FTPInstance
    End Sub

    Public Sub New(ByVal IEC103Instance As cCS103, ByVal IEDAddress As String)
        Me.m_IEDAddress = IEDAddress
        Me.m_IEC103Instance = IEC103Instance
    End Sub

    Public Overrides Sub ExecuteAsync()
        If Me.m_FTPInstance IsNot Nothing Then
            Me.Read_identity_FTP()
        ElseIf Me.m_IEC103Instance IsNot Nothing Then
            Me.Read_identity_IEC103()
        ElseIf Me.m_CourierInstance IsNot Nothing Then
            Me.Read_identity_Courier()
        Else
            Me.m_Id = String.Empty

            Me.CommandFinished(False)
        End If
    End Sub

    ReadOnly Property Id() As String
        Get
            Return Me.m_Id
        End Get
    End Property

    Private Sub Read_identity_Courier()
        ' CByte needs an address that converts to a number from 0 to 255; any other value throws
        ' before the request is queued.
        Dim Device_id As New c32cs_net_wrapper.c32cs_Identify_device("DevId", CByte(Me.m_IEDAddress))

        AddHandler Device_id.Response, AddressOf Me.Read_identity_Courier_handler
        Me.m_CourierInstance.Add_request(Device_id)
    End Sub

    Private Sub Read_identity_Courier_handler(ByVal Owner As Object, ByVal Data As c32cs_net_wrapper.c32cs_data, ByVal Result As Boolean)
        Dim me_request As c32cs_net_wrapper.c32cs_Identify_device = DirectCast(Owner, c32cs_net_wrapper.c32cs_Identify_device)
        Dim std_value As New c32cs_net_wrapper.cdStdValue

        ' The model number is decoded only when the request succeeded; a cancelled operation also
        ' marks the command aborted, and Result is passed on unchanged.
        Dim model_num As String = IIf(Result, std_value.Decode_value(me_request.Model_number), _
            String.Empty)

        If Data.c32cs_response_code = c32cs_net_wrapper.C32status.LAYER_CANCEL_OPERATION Then
            Me.m_IsAborted = True
        End If

        Me.m_Id = model_num

        Me.CommandFinished(Result)
    End Sub

    Private Sub Read_identity_FTP()
        System.Threading.Thread.Sleep(1000)
        Me.ChDir_to_MCL_Banks()
        Dim Files() As String = Me.m_FTPInstance.DirShort()

        Dim model_num As String = String.Empty
        Dim valid_iid As Boolean = False

        ' A Nothing listing from a 550 counts as empty; the first name whose extension contains
        ' ICD in any case gives the model, e.g. ABC.icd gives ABC, and finding none leaves Id
        ' empty and reports failure.
        For Each File As String In If(Files, New String() {})
            If System.IO.Path.GetExtension(File).ToUpperInvariant.Contains("ICD") Then
                model_num = System.IO.Path.GetFileNameWithoutExtension(File)
                valid_iid = True
                Exit For
            End If
        Next

        Me.m_Id = model_num

        Me.CommandFinished(valid_iid)
    End Sub

    Private Sub ChDir_to_MCL_Banks()
        If Not Me.m_FTPInstance.Pwd().ToUpperInvariant.EndsWith(My.Resources.Mx70_BANK_DIR) Then
            Me.m_FTPInstance.ChDir("../" & My.Resources.Mx70_BANK_DIR)
        End If
    End Sub

    Private Sub Read_identity_IEC103()
        Me.m_IEC103Instance.IdentifyRelay( _
            CLng(Me.m_IEDAddress), AddressOf Me.Read_identity_IEC103_handler)
    End Sub

    Private Sub Read_identity_IEC103_handler( _
        ByVal Result As cCS103.eResult, _
        ByVal Id As String)

        ' Only Success is valid; every other result leaves Id empty and maps to one of the error
        ' messages below.
        Dim valid_iid As Boolean = _
            IIf(Result = cCS103.eResult.Success, True, False)

        Dim Returnedval As String = IIf(valid_iid, Id, String.Empty)

        ' An abort sets m_IsAborted and sets m_Err to the aborted message.
        If Not valid_iid Then
            If Result = cCS103.eResult.Failure_Device_not_ready Then
                Me.m_Err = My.Resources.ERROR_DEV_NOT_READY
            ElseIf Result = cCS103.eResult.Failure_timeout Then
                Me.m_Err = My.Resources.ERROR_NO_RESPONSE
            ElseIf Result = cCS103.eResult.Failure_initialisation Then
                Me.m_Err = My.Resources.ERROR_FAILED_COMMS_INITIALISATION
            ElseIf Result = cCS103.eResult.Operation_aborted Then
                Me.m_Err = My.Resources.OperationAborted
                Me.m_IsAborted = True
            Else : Me.m_Err = My.Resources.ERROR_NO_DEVICE_CONNECTION
            End If
        End If

        Me.m_Id = Returnedval

        Me.CommandFinished(valid_iid)
    End Sub

End Class
