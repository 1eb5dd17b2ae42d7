Imports c32cs_net_wrapper

''' <summary>
''' Logs the user off over IEC103 or Courier. For Courier, the CS version is read first to choose
''' which cell to reset.
''' </summary>
Public Class cLogOff
    Inherits cAsyncCommand

    Private mIEDAddress As String
    Private mCourierInstance As cCourierInstance
    Private mIEC103Instance As cCS103

    ''' <summary>
    ''' Courier constructor
    ''' </summary>
    ''' <param name="CourierInstance">Courier instance to be used</param>
    ''' <param name="m_IEDAddress">IED address</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal CourierInstance As cCourierInstance, ByVal m_IEDAddress As String)

        mCourierInstance = CourierInstance
        mIEDAddress = m_IEDAddress

    End Sub

    ''' <summary>
    ''' IEC103 constructor
    ''' </summary>
    ''' <param name="IEC103Instance">IEC103 instance to be used</param>
    ''' <param name="m_IEDAddress">IED address</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal IEC103Instance As cCS103, ByVal m_IEDAddress As String)

        mIEC103Instance = IEC103Instance
        mIEDAddress = m_IEDAddress

    End Sub

    ''' <summary>
    ''' Send LogOff message to device, based on protocol
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ExecuteAsync()

        ' Each constructor sets only one instance, so the order of these checks does not change
        ' which path runs.
        If Not mIEC103Instance Is Nothing Then
            IEC103LogOff()
            Exit Sub
        End If
        If Not mCourierInstance Is Nothing Then
            CourierLogOff()
            Exit Sub
        End If
        CommandFinished(False)

    End Sub

    ''' <summary>
    ''' Send the LogOff message to the IED through IEC103 protocol
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub IEC103LogOff()

        Dim mfp As cCS103.dLogOff_delegate = New cCS103.dLogOff_delegate(AddressOf Iec103LogOffMessageSent)
        mIEC103Instance.LogOff(mIEDAddress, mfp)

    End Sub

    ''' <summary>
    ''' Return Comms result to the Command's caller
    ''' </summary>
    ''' <param name="Result"></param>
    ''' <remarks></remarks>
    Private Sub Iec103LogOffMessageSent(ByVal Result As cCS103.eResult)

        ' Only Success counts as logged off. An abort is additionally flagged so callers can tell
        ' it apart from other failures.
        Dim LogOffResult As Boolean = IIf(Result = cCS103.eResult.Success, True, False)
        If Result = cCS103.eResult.Operation_aborted Then
            m_IsAborted = True
        End If
        CommandFinished(LogOffResult)

    End Sub

    ''' <summary>
    ''' Send the LogOff message to the IED through Courier protocol
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CourierLogOff()

        ' Cell 223 is the same cell cCheckDeviceSupportForCS reads. mIEDAddress must fit in a
        ' byte.
        Dim getCSVersionCourier As New c32cs_std_read_cell("CSVersion",
                                                           CByte(mIEDAddress), 223)
        AddHandler getCSVersionCourier.Response, AddressOf courierGetCSVersionObtained
        mCourierInstance.Courier.Add_request(getCSVersionCourier)

    End Sub

    ''' <summary>
    ''' Callback from CS version Read was completed.
    ''' </summary>
    ''' <param name="pOwner">The Owner of the command</param>
    ''' <param name="pData"> command results data.</param>
    ''' <param name="pResult">  flag indicating success of command.
    '''                          True if success
    '''                          False if failed.</param>
    ''' <remarks></remarks>
    Private Sub courierGetCSVersionObtained(ByVal pOwner As Object, ByVal pData As c32cs_data, ByVal pResult As Boolean)

        If Not pResult Then
            If pData.c32cs_response_code = C32status.LAYER_CANCEL_OPERATION Then
                m_IsAborted = True
            End If
            ' An invalid password level on the read still goes on to log off, using the non-CS
            ' cell 2. Any other failure finishes False without sending a log-off.
            If pData.c32cs_response_code = C32status.LAYER_P_REPLY_ERR_NOPASSWORD Then
                courierSendLogOffMessage(False)
            Else
                CommandFinished(False)
            End If
            Exit Sub
        End If

        Dim cellValue As cdStdValue = New cdStdValue
        Dim Dtype As Integer = cellValue.Get_Courier_data_type(pData.Data)
        ' Only data type 36 is decoded. For example, a version of 2 or 3 resets cell 225, while 1
        ' resets cell 2.
        If Dtype = 36 Then
            ' The LogOff cell depends on whether cyber security is present (CS version is >= 2)
            courierSendLogOffMessage((CDbl(CStr(cellValue.Decode_value(pData.Data))) >= 2))
        Else
            ' Any other type is traced, and the command finishes False without sending a log-off.
            Trace.WriteLine("Unexpected Cell Type after Read_cell_value() call", "cLogOff getCSVersionObtained()")
            CommandFinished(False)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Send command to Device to decrease password level down to 0
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub courierSendLogOffMessage(ByVal isCyberSecurityBrickIntegrated As Boolean)

        Dim LogOffCell As Integer
        'In case of CS brick integrated in the device the LogOff action is sent to address (DNP port) 225, 
        'otherwise it is directly sent to Real Time BUS (address 2)
        If isCyberSecurityBrickIntegrated Then
            LogOffCell = 225
        Else
            LogOffCell = 2
        End If

        Dim LogOffCourier As New c32cs_std_reset_cell("LogOff", CByte(mIEDAddress), LogOffCell)

        AddHandler LogOffCourier.Response, AddressOf CourierLogOffMessageSent
        mCourierInstance.Courier.Add_request(LogOffCourier)

    End Sub

    ''' <summary>
    ''' Return Comms result to the Command's caller and reset the password level to 0
    ''' </summary>
    ''' <param name="pOwner">The Owner of the command</param>
    ''' <param name="pData"> command results data.</param>
    ''' <param name="pResult">  flag indicating success of command.
    '''                          True if success
    '''                          False if failed.</param>
    ''' <remarks></remarks>
    Private Sub CourierLogOffMessageSent(ByVal pOwner As Object, ByVal pData As c32cs_data, ByVal pResult As Boolean)

        ' pResult is passed on unchanged. Cancellation is additionally marked as aborted.
        If pData.c32cs_response_code = C32status.LAYER_CANCEL_OPERATION Then
            m_IsAborted = True
        End If
        CommandFinished(pResult)

    End Sub

End Class
