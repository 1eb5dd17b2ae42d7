Imports C32CSLib

''' <summary>
''' C32CS_net_wrapper
''' </summary>
''' <summary>
''' Class for retrieving the devices current status
''' </summary>
''' <remarks>
''' This is used for devices which have defined a custom status in 60870-5-103.
''' Devices such as the InterFennoZa and V2MC utilise this status in generic class msgs, when significant status changes occur
''' <seealso cref="c32cs" />
''' </remarks>
Public Class c32cs_Poll_status
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

    ''' <summary>
    ''' One instance is one request; each Execute resets the read byte and the password flag but not
    ''' Name or Relay_address, so an instance can be executed again for the same relay.
    ''' </summary>
    Private mName As String         'A name for the request
    Private mAddress As Byte        'The Relay address
    ''' <summary>
    ''' Set to 255 (&amp;HFF) at the start of every Execute, so Device_status reports 255 if
    ''' GetDeviceStatus does not write the byte.
    ''' </summary>
    Private mDeviceStatus As Byte   'Status unsigned integer (actually a byte)
    Private mComplete As Boolean    'Indicator for request complete
    Private mSuccess As Boolean     'Indicator for successful

    '***********************************************************************************************
    '* Constructor
    '***********************************************************************************************
    Public Sub New(Name As String, Relay_address As Byte)
        mName = Name
        mAddress = Relay_address
        mComplete = False
        mSuccess = False
    End Sub

    '***********************************************************************************************
    '* Interface implementation
    '***********************************************************************************************
    '* Get the name of the request
    Public ReadOnly Property Name As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    '* Get the relay address
    Public ReadOnly Property Relay_address As Byte
        Get
            Return mAddress
        End Get
    End Property

    '* Get Request_complete property
    Public ReadOnly Property Request_complete As Boolean
        Get
            Return mComplete
        End Get
    End Property

    '* Get Request_Successful property
    Public ReadOnly Property Request_Successful As Boolean
        Get
            Return mSuccess
        End Get
    End Property


    '*****************************************************************************************************************************
    '* Return the devices status
    '*****************************************************************************************************************************
    Public ReadOnly Property Device_status As Byte
        Get
            Return mDeviceStatus
        End Get
    End Property

    '***********************************************************************************************
    '* Implement Ic32cs_Request.Execute & Abort Methods
    '* Step 1 Send "Get device status" & Read back the status byte
    '* Response value is a single byte - we store the returned data in member mDeviceStatus
    '* Step 2 Response value is a structure which we pass back to our client
    '***********************************************************************************************

    '* Execute method (required as part of Ic32cs_Request)
    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim Response As c32cs_data                              '* Structure to hold data values read
        ' Ends holding the code of the last call made, which may be the EnterPassword result (for
        ' example 18) rather than the device's own reply.
        Dim Last_status As Long                                 '* Response code returned by the device
        Dim Loop_control As Boolean                             '* Control looping to re-send message after password required error
        ' Starts False on every Execute and becomes True only after EnterPassword returns 0 or 1;
        ' it is then passed into every later password round of the same run.
        Dim Password_required As Boolean                        '* Flag that password has been entered by the user

        '* Instantiate request objects
        Response = New c32cs_data

        '* Clear previous data
        mDeviceStatus = &HFF

        '* Initialise the response code
        Last_status = 0
        Password_required = False
        Loop_control = True

        '*****************************************************************************************************************************
        '* 1. Send the message to the relay and read back the status byte
        '*****************************************************************************************************************************
        '* As one message attempt may not be enough, loop trying until we hit "Ok" or a real error comes back from the device
        While Loop_control = True

            '* Send message & read back values - note that we pass a reference to mDeviceStatus
            '* to the GetDeviceStatus method which acts as a TByteParam on the OCX and receives the data read
            Last_status = pEngine.GetDeviceStatus(mAddress, mDeviceStatus)

            '* If the response contained a cyber security error code (1553 or 3345) invoke the HandleCyberSecurity function
            '* to decide if we should handle it ourselves.
            '*
            '* If HandleCyberSecurity returns true then you should create a password by
            '* overriding the HandleCyberSecurity function & providing an implementation to
            '* create the appropriate type of c32cs_Create_password request needed for the relay currently connected
            '*
            If Last_status = 1553 Or Last_status = 3345 Then

                '* It is a cyber security error
                If HandleCyberSecurity() = True Then

                    '* The HandleCyberSecurity returned true so handle the cyber security reponse within this request object itself
                    Last_status = EnterPassword(pEngine, Me.Relay_address, Password_required)

                    ' A 0 or 1 from EnterPassword leaves Loop_control True, so GetDeviceStatus is
                    ' sent again with the password in place. A code of 18 stops the loop and
                    ' becomes the final code. Any other code also resends. The loop therefore ends
                    ' only on a non-security code, on HandleCyberSecurity returning False, or on
                    ' 18.
                    If Last_status = 0 Or Last_status = 1 Then
                        '* Success!
                        '* Set a flag to notify that we had a password error & asked for user input
                        '* If we subsequently get a timeout (for example) then we know not to ask the user again
                        '* for a password but simply let the framework take care of a resend
                        Password_required = True
                    ElseIf Last_status = 18 Then
                        '* Time to give up
                        Loop_control = False
                    Else
                        '* Try sending the message again
                    End If
                Else
                    '* Let the user handle the cyber security response if they chose to by overriding HandleCyberSecurity() - so end the loop
                    Loop_control = False
                End If

            Else
                '* Not a cyber security error so end the loop
                Loop_control = False
            End If
        End While

        '* Store request result data in our request object
        Response.c32cs_response_code = Last_status
        ' Data receives a boxed copy of the byte as it stands here, so it matches Device_status
        ' until the next Execute.
        Response.Data = mDeviceStatus

        '* Check to see if everything returned OK (this checks for a response code of 0 or 1)
        mSuccess = IIf(Response.c32cs_response_code = 0 Or Response.c32cs_response_code = 1, True, False)

        ' Only a final code of 0 or 1 counts as success. A 1553 or 3345 kept because
        ' HandleCyberSecurity returned False, or an 18 from EnterPassword, is reported as
        ' ERR_GENERAL.
        If mSuccess = True Then
            Response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            Response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            Response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        '*****************************************************************************************************************************
        '* Finally.....notify anyone who is interested - the owner of this object should
        '* respond to this event by accessing the read values if it is our  "master" request
        '*****************************************************************************************************************************
        mComplete = True
        ' mComplete is set before the event so that handlers reading Request_complete already see
        ' True. Handlers run synchronously, inside Execute, before it returns.
        RaiseEvent Response(Me, Response, mSuccess)

    End Sub

    '* Abort method (required as part of Ic32cs_Request) - nothing to do
    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

    '* Response event (required as part of Ic32cs_Request)
    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response

End Class
