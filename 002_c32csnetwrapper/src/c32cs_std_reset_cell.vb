' Resets one cell of the device at a relay address by calling ResetCell on the C32 engine
' directly, and turns the numeric result into a c32cs_data raised through Response. When the
' result is 1553 or 3345 and HandleCyberSecurity returns True, Execute calls EnterPassword and
' retries the reset. The final code decides mSuccess and which error number is reported.
Imports System.Resources
Public Class c32cs_std_reset_cell
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mCell_ref As Integer

    Private mComplete As Boolean
    Private mSuccess As Boolean
    Public Event Response(ByVal Sender As Object, _
                   ByVal Response As c32cs_data, _
                   ByVal Result As Boolean) Implements c32cs.Ic32cs_Request.Response

    ''' <summary>
    ''' Creates an instance of this request.
    ''' </summary>
    Public Sub New(ByVal Name As String, _
                   ByVal Relay_address As Byte, _
                   ByVal Cell_reference As Integer)

        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference
        mComplete = False
        mSuccess = False
    End Sub

    ''' <summary>
    ''' Read only property Name
    ''' </summary>
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    ''' <summary>
    ''' Read only property Address
    ''' </summary>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property


    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property

    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property

    Public Sub Execute(ByRef pEngine As C32CSLib.C32) _
    Implements c32cs.Ic32cs_Request.Execute
        Dim response As c32cs_data
        response = New c32cs_data
        Dim success As Boolean

        ' Holds the last code from either ResetCell or EnterPassword. When the loop ends on
        ' EnterPassword returning 18, the 18 reaches the response rather than a reset code.
        Dim result As Long = 0
        Dim password_entered As Boolean = False
        Dim loop_flag As Boolean = True

        While loop_flag = True
            result = CLng(pEngine.ResetCell(mAddress, mCell_ref))

            ' If HandleCyberSecurity returns False, or the result is any other code, control falls
            ' through to loop_flag = False. The loop then ends after one reset call.
            If ((result = 1553) OrElse _
            (result = 3345)) Then
                If (HandleCyberSecurity()) Then
                    'to handle the cyber requests
                    result = EnterPassword(pEngine, Relay_address, password_entered)
                    ' EnterPassword results 0 and 1 count as accepted, and the reset is retried. A
                    ' result of 18 clears loop_flag and ends the loop. Any other value retries the
                    ' reset with loop_flag still True.
                    If result < 0 OrElse result > 1 Then
                        If (result = 18) Then
                            loop_flag = False
                        End If
                        Continue While
                    Else
                        password_entered = True
                        Continue While
                    End If
                End If
            End If
            loop_flag = False
        End While

        response.c32cs_response_code = result
        ' Codes 0 and 1 are success; for example, ResetCell returning 1 gives mSuccess True and
        ' ERR_OK.
        success = IIf((response.c32cs_response_code = 0) Or _
                        (response.c32cs_response_code = 1), _
                        True, False)

        mSuccess = success
        ' Code 7 is tested first and maps to ERR_ANOTHER_IN_PROGRESS, but reuses the general
        ' description text. Code 1297 maps to ERR_NOT_RESETABLE, and every other non-success code
        ' becomes ERR_GENERAL.
        If (7 = response.c32cs_response_code) Then
            response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_ANOTHER_IN_PROGRESS
            response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        ElseIf success = True Then
            response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            If (1297 = response.c32cs_response_code) Then
                response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_NOT_RESETABLE
                response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NOT_RESETABLE
            Else
                response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            End If
        End If

        ' Set before the event, so handlers see the request as complete.
        mComplete = True

        RaiseEvent Response(Me, response, mSuccess)
    End Sub
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) _
    Implements c32cs.Ic32cs_Request.Abort

    End Sub
End Class
