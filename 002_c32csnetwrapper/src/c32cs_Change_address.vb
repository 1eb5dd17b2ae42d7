Imports C32CSLib

''' <summary>Change Courier address data.</summary>
Public Class c32cs_Change_address
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

#Region "Member variables"

    Private mName As String
    Private mSerial_number As String
    Private mOld_address As Byte
    Private mNew_address As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean

#End Region

#Region "Public"

    ''' <summary>c32cs_Change_address constructor.</summary>
    ''' <param name="Name">Change address request name.</param>
    ''' <param name="Relay_serial">Relay serial number string.</param>
    ''' <param name="Old_address">Current relay Courier address.</param>
    ''' <param name="New_address">New Courier address that will be assigned to the relay.</param>
    Public Sub New(ByVal Name As String, ByVal Relay_serial As String, ByVal Old_address As Byte, ByVal New_address As Byte)
        MyBase.New()
        mName = Name
        mSerial_number = Relay_serial
        mOld_address = Old_address
        mNew_address = New_address
        mComplete = False
        mSuccess = False
    End Sub

    ''' <summary>Request name.</summary>
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property
    ''' <summary>Device Courier address before the change.</summary>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mOld_address
        End Get
    End Property
    ''' <summary>Device Courier address after the change.</summary>
    Public ReadOnly Property New_relay_address() As Byte
        Get
            Return mNew_address
        End Get
    End Property
    ''' <summary>Device serial number string.</summary>
    Public ReadOnly Property Serial_number() As String
        Get
            Return mSerial_number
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
    ''' <summary>Execute the request.</summary>
    ''' <param name="pEngine">C32 engine object instance.</param>
    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim lResults As c32cs_data

        lResults = New c32cs_data

        Dim lRecvdPW As Boolean = False
        Dim lEnterPW As Boolean = True
        Dim lCode As Long = 0

        ' The change is retried until one of three things happens: it returns a code other than
        ' the two password codes, HandleCyberSecurity returns False, or password entry returns 18.
        ' Any other password entry result leads to another attempt.
        While lEnterPW
            ' The serial number is passed with both addresses on every attempt.
            lCode = pEngine.ChangeDeviceAddress(mOld_address, mNew_address, mSerial_number)
            Select Case lCode
                Case 1553, 3345 'OPEN_CYBER_PASSWORD_INCORRECT, CLOSED_PASSWORD_INCORRECT
                    If HandleCyberSecurity() Then
                        ' Password entry uses the old address, the same one the change request is
                        ' sent to.
                        lCode = EnterPassword(pEngine, mOld_address, lRecvdPW)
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

        lResults.c32cs_response_code = lCode
        ' Only codes 0 and 1 count as success. The code checked may come from password entry
        ' rather than from the address change.
        mSuccess = IIf((lResults.c32cs_response_code = 0 OrElse lResults.c32cs_response_code = 1), True, False)

        If mSuccess = True Then
            lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            lResults.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        ElseIf (lResults.c32cs_response_code = 22) Or _
               (lResults.c32cs_response_code = 23) Or _
               (lResults.c32cs_response_code = 24) Or _
               (lResults.c32cs_response_code = 25) Or _
               (lResults.c32cs_response_code = 26) Or _
               (lResults.c32cs_response_code = 27) _
               Then
            ' Codes 22 to 27 are reported as an address-change failure; any other failing code is
            ' reported as a general error.
            lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_ADDR_CHANGE_FAILED
            lResults.Error_description = My.Resources.C32CS_DATA_ERR_FAILED_ADDR_CHANGE
        Else
            lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            lResults.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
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
