' Asks the relay at a given address, through the C32 engine, whether a disturbance record is
' available, and reports the answer once through the Response event. Execute repeats the
' availability query after an unlock attempt whenever the relay answers with a password-mode or
' read-access-mode error. Any other answer ends the loop. A final response code of 0 or 1 counts
' as success, and Availability then holds the byte the relay returned. Request_complete is set
' before the event is raised.
Imports c32cs.c32cs_Constants

Public Class c32cs_get_DistRec_availability : Inherits c32cs_records
    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean

    Private mAvailability As Byte

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address
        mAvailability = &H0
        mComplete = False
        mSuccess = False
    End Sub

#Region "****** Ic32cs_Request properties ******"
    Public ReadOnly Property Name As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Relay_address As Byte
        Get
            Return mAddress
        End Get
    End Property

    Public ReadOnly Property Request_complete As Boolean
        Get
            Return mComplete
        End Get
    End Property

    Public ReadOnly Property Request_Successful As Boolean
        Get
            Return mSuccess
        End Get
    End Property
#End Region

#Region "****** c32cs_get_DistRec_availability public properties ******"
    Public ReadOnly Property Availability As Byte
        Get
            Return mAvailability
        End Get
    End Property
#End Region

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        Dim result As New c32cs_data
        Dim status As Boolean
        ' Holds the availability in an Object so the engine call can hand a value back; it is
        ' converted to a Byte again straight after the call.
        Dim tempREf As Object

        status = False

        ' The loop is normally left by Exit Do; the password branch is the only path that goes
        ' round again.
        Do While (status = False)
            tempREf = mAvailability

            result.c32cs_response_code = pEngine.TestAvailableDisturbanceRecord(mAddress, tempREf)

            mAvailability = CByte(tempREf)

            Select Case result.c32cs_response_code
                ' Handle password
                Case c32cs_data.c32cs_data_ERROR.ERR_PASSWORD_MODE, c32cs_data.c32cs_data_ERROR.ERR_READ_ACCESS_MODE
                    ' If HandleCyberSecurity returns False, the loop stops with the password or
                    ' access error still in the response code, so the request is reported as
                    ' failed.
                    If Not HandleCyberSecurity() Then
                        Exit Do
                    End If

                    ' EnterPassword's result replaces the relay's error code, so the checks below
                    ' test the unlock outcome rather than the original query.
                    result.c32cs_response_code = EnterPassword(pEngine, mAddress, status)

                    If result.c32cs_response_code <> c32cs_data.c32cs_data_ERROR.ERR_OK _
                    And result.c32cs_response_code <> c32cs_data.c32cs_data_ERROR.ERR_ALREADY_UNLOCKED Then
                        ' A blocked unlock stops the request; any other failed unlock retries the
                        ' whole query-then-unlock cycle.
                        If result.c32cs_response_code <> c32cs_data.c32cs_data_ERROR.ERR_BLOCKED Then
                            Continue Do
                        Else
                            Exit Do
                        End If
                    End If
                    ' Unlocked or already unlocked goes round again to ask for availability.
                    status = False

                Case Else
                    Exit Do
            End Select
        Loop

        ' Only codes 0 and 1 count as success. For example, a loop that ended on ERR_BLOCKED
        ' leaves that code here, so the request fails and Data is not set.
        mSuccess = IIf(result.c32cs_response_code = 0 Or result.c32cs_response_code = 1, True, False)

        If mSuccess Then
            ' On success, the event data carries the single availability byte taken from the last
            ' query.
            result.Data = mAvailability
            result.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            result.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            result.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            result.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        ' Completion is flagged before the event, so handlers already see Request_complete as
        ' True.
        mComplete = True

        RaiseEvent Response(Me, result, mSuccess)
    End Sub

    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort
    End Sub
End Class
