Imports C32CSLib

''' <summary>c32cs_Time_synch_data class. Request data for time synch operation</summary>
Public Class c32cs_Time_synch
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

#Region "Attributes"

    Private mName As String
    Private mAddress As Byte
    Private mSystem_time As Date
    Private mCourier_time() As Byte = {}
    Private mUse_sys_time As Boolean
    Private mSummer_time As Boolean
    Private mComplete As Boolean
    Private mSuccess As Boolean

#End Region

#Region "Constructor"

    ''' <summary>c32cs_Time_synch constructor.</summary>
    ''' <param name="Name">Time synch request name.</param>
    ''' <param name="Relay_address">Courier address.</param>
    ''' <param name="Use_system_time">Set to TRUE if the host PC system time and date are to be used, FALSE if Forced_date_and_time is to be used.</param>
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Use_system_time As Boolean)
        MyBase.New()
        mName = Name
        mAddress = Relay_address
        mUse_sys_time = Use_system_time
        ' Captured at construction. With Use_system_time True it is taken again in Execute, so
        ' time spent waiting before execution is not sent to the device.
        mSystem_time = Date.Now
        mSummer_time = False
        mComplete = False
        mSuccess = False
    End Sub

    ''' <summary>Get byte array with Courier encoded system time.</summary>
    ''' <param name="The_date">Date and time to encode.</param>
    ''' <returns>Courier formatted device time.</returns>
    Private Function Get_date_time_Courier_frame(ByVal The_date As Date) As Byte()
        Dim lCourier_date_time As ceDateTime
        lCourier_date_time = New ceDateTime()
        ' The summer time flag is encoded into the frame, so it must be set before Execute.
        Return lCourier_date_time.Encode_DateTime(The_date, mSummer_time)
    End Function

#End Region

#Region "Interface"

    ''' <summary>Request name.</summary>
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property
    ''' <summary>Device Courier address.</summary>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property
    ''' <summary>Set to TRUE once the request is completed.</summary>
    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property
    ''' <summary>TRUE if the request is successful.</summary>
    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property
    ''' <summary>Synchronisation Date and time selection.<br/>
    ''' TRUE - Synchronise the device time to the host PC time (fast sync).<br/>
    ''' FALSE - Synchronise the device time to 'Forced_date_and_time'.<br/>
    ''' </summary>
    Public Property Use_system_time() As Boolean
        Get
            Use_system_time = mUse_sys_time
        End Get
        Set(ByVal Value As Boolean)
            mUse_sys_time = Value
        End Set
    End Property
    ''' <summary>Get or set the Date and time that will be used in order to syncronise the device.<br/>
    ''' Valid only when Use_sys_time = FALSE.</summary>
    Public Property Forced_date_and_time() As System.DateTime
        Get
            Forced_date_and_time = mSystem_time
        End Get
        Set(ByVal Value As System.DateTime)
            mSystem_time = Value
        End Set
    End Property
    ''' <summary>Summer time flag.</summary>
    Public Property Summer_time() As Boolean
        Get
            Return mSummer_time
        End Get
        Set(ByVal Value As Boolean)
            mSummer_time = Value
        End Set
    End Property
    ''' <summary>Execute the request.</summary>
    ''' <param name="pEngine">C32 engine object instance.</param>
    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim lResults As c32cs_data

        lResults = New c32cs_data
        If mUse_sys_time = True Then mSystem_time = Date.Now

        ' Encoded once. Retries after a password send this same timestamp, not a fresh one.
        mCourier_time = Get_date_time_Courier_frame(mSystem_time)

        Dim lRecvdPW As Boolean = False
        Dim lEnterPW As Boolean = True
        Dim lCode As Long = 0

        ' SetRealTime is retried until one of three things happens: it returns a code other than
        ' the two password codes, HandleCyberSecurity returns False, or password entry returns 18.
        ' Any other password entry result leads to another attempt.
        While lEnterPW
            lCode = pEngine.SetRealTime(mAddress, mCourier_time)
            Select Case lCode
                Case 1553, 3345 'OPEN_CYBER_PASSWORD_INCORRECT, CLOSED_PASSWORD_INCORRECT
                    If HandleCyberSecurity() Then
                        ' lRecvdPW is passed in here and becomes True once password entry returns
                        ' 0 or 1.
                        lCode = EnterPassword(pEngine, Relay_address, lRecvdPW)
                        Select Case lCode
                            Case 0, 1
                                lRecvdPW = True
                            Case 18
                                lEnterPW = False
                            Case Else
                                Continue While
                        End Select
                    Else
                        lEnterPW = False
                    End If
                Case Else
                    lEnterPW = False
            End Select
        End While

        ' The last code seen is reported. After a password flow this can be the password entry
        ' code rather than the SetRealTime code.
        lResults.c32cs_response_code = lCode
        ' Only codes 0 and 1 count as success.
        mSuccess = IIf((lResults.c32cs_response_code = 0 OrElse lResults.c32cs_response_code = 1), True, False)

        If mSuccess = True Then
            lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            lResults.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
            ' Data holds the time that was encoded and sent.
            lResults.Data = mSystem_time.ToString
        Else
            lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_TIME_SYNCH_FAILED
            lResults.Error_description = My.Resources.C32CS_DATA_ERR_ENG_TIME_SYNCH_FAILED
        End If

        ' Set before the event is raised, so handlers already see the request as complete.
        mComplete = True

        RaiseEvent Response(Me, lResults, mSuccess)
    End Sub

    ''' <summary>Abort the request.</summary>
    ''' <param name="pEngine">C32 engine object instance.</param>
    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort
    End Sub

    ''' <summary>Response event. Args: caller_data - c32cs_data request execution result;, success - BOOL value indicating request success.</summary>
    Public Event Response(ByVal sender As Object, ByVal caller_data As c32cs_data, ByVal success As Boolean) Implements c32cs.Ic32cs_Request.Response

#End Region

End Class
