Imports C32CSLib

''' <summary>
''' Class for retrieving column values for a band. 
''' </summary>
''' <remarks>
''' Matches the OCX function GetColumnValues() + GetColumnValuesData()
''' This would normally need prior knowledge of what cells are present in the column band, so usually the c32cs_Get_column_cells class should be used to find what cells are present first.
'''  Once we know what cell references are available, the Get_column_cells() function can be used.
''' The c32cs_Get_column_headings class should be used to find this information.
''' <seealso cref="c32cs" />
''' </remarks>
Public Class c32cs_Get_column_values
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

    Private mName As String         'A name for the request
    Private mAddress As Byte        'The Relay address
    ''' <summary>
    ''' Passed unchanged to GetColumnValues as the column to read.
    ''' </summary>
    Private mCol As Byte            'The column in which the request is directed
    ''' <summary>
    ''' The array is zero-length until GetColumnValuesData writes it.
    ''' </summary>
    Private mCell_refs() As Short
    ''' <summary>
    ''' Stays Nothing until the data call writes it, so Cell_data returns Nothing before a
    ''' successful Execute.
    ''' </summary>
    Private mCell_values As Object
    Private mComplete As Boolean    'Indicator for request complete
    Private mSuccess As Boolean     'Indicator for successful


    '***********************************************************************************************
    '* Constructor
    '***********************************************************************************************
    Public Sub New(Name As String, Relay_address As Byte, Column As Byte)
        '* Start with an empty set of cell references
        ReDim mCell_refs(-1)

        mName = Name
        mAddress = Relay_address
        mCol = Column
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

    '* Return the cell references as an array 
    '*
    Public ReadOnly Property Cell_refs As Short()
        Get
            Return mCell_refs
        End Get
    End Property

    '* Return the cell data in an array 
    '*
    Public ReadOnly Property Cell_data As Array
        Get
            ' Converts Object to Array on return. Nothing passes through as Nothing, and a
            ' non-array value throws InvalidCastException here.
            Return mCell_values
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
    '* Implement Ic32cs_Request.Execute & Abort Methods
    '* The first value returned is the requested value ( 0 ) meaning that there is data for the column.
    '* With the previously held data of column text, and the returned cell references,
    '* you can now call Get_column_cells() following the method described in the previously sent GetColumnText method, and retrieve the values.
    '*****************************************************************************************************************************

    '* Execute method (required as part of Ic32cs_Request)
    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        ' Item order is references at index 0 and values at index 1. These are the same objects
        ' Cell_refs and Cell_data return.
        Dim WithCells As New ArrayList
        Dim Ok_to_read_data_values As Long = 7                  '* Pending until the relay has responded
        Dim Response As c32cs_data                              '* Structure to hold data values read
        ' Holds the send code and then the data code if polling runs. The response carries the
        ' last one.
        Dim Last_status As Long                                 '* Response code returned by the device
        Dim Loop_control As Boolean                             '* Control looping to re-send message after password required error
        Dim Password_required As Boolean                        '* Flag that password has been entered by the user

        Response = New c32cs_data
        '*****************************************************************************************************************************
        '* 1. Firstly, Send the GetColumnValues query to the Relay;
        '*****************************************************************************************************************************

        '* Initialise the response code
        Last_status = 0
        ' One flag covers both loops, so a password accepted while sending stays marked True
        ' during polling.
        Password_required = False
        Loop_control = True

        '* As one message attempt may not be enough, loop trying until we hit "Ok" or a real error comes back from the device
        While Loop_control = True

            '* Send message
            Last_status = pEngine.GetColumnValues(mAddress, mCol)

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

                    ' EnterPassword returning 0 or 1, or any code other than 18, makes
                    ' GetColumnValues go out again. Only 18 stops the loop.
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

        '* Store the response code
        Response.c32cs_response_code = Last_status
        ' A send code of 0 or 1 opens the data phase. Any other code is reported as the final code
        ' with ERR_GENERAL and no Data.
        mSuccess = IIf(Response.c32cs_response_code = 0 Or Response.c32cs_response_code = 1, True, False)

        '*****************************************************************************************************************************
        '* 2. If we successfully sent the GetColumnValues query to the Relay, we now enter a loop to check the result
        '*****************************************************************************************************************************

        '* A successful response result ( 0 or 1 ) indicates that we need to loop to check the result
        If mSuccess Then

            ' This must be reset here, because the send loop always exits with Loop_control False.
            Loop_control = True

            '* As one message attempt may not be enough, loop trying until we hit "Ok" or a real error comes back from the device
            '* The GetColumnValuesData() function must be called to check the results
            '* periodically while it reports pending (7 - the message sent to the server is still waiting for a response).
            While Loop_control = True

                '* Send message & read back values
                Last_status = pEngine.GetColumnValuesData(mCell_refs, mCell_values)

                ' Code 7 means pending: sleep 5 ms and poll again, with no limit on the number of
                ' polls. For example, 40 pending replies add 40 × 5 ms = 200 ms of sleep on the
                ' calling thread.
                If Last_status = 7 Then

                    '* GetColumnValuesData not finished yet
                    '* Since we have no idea how many items are in the column, it is responsible of the programmer
                    '* calling GetColumnValuesData to add Wait and Peekmessage statements in the loop to let the message go
                    '* through the propagate process. From Excel, 5 milliseconds always seems to be OK.
                    System.Threading.Thread.Sleep(5)
                Else
                    '* If the response contained a cyber security error code invoke the HandleCyberSecurity function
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

                            ' After a password it is GetColumnValuesData that is polled again. A 0
                            ' or 1, or any code other than 18, keeps polling, and 18 ends with 18
                            ' as the final code.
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
                        '* Not a pending message and not a cyber security error so end the loop
                        Loop_control = False
                    End If

                End If

            End While

            '*****************************************************************************************************************************
            '* 3. The loop breaks out with either an error value, or a success value.
            '*****************************************************************************************************************************

            Ok_to_read_data_values = Last_status

            '* A successful response result ( 0 or 1 ) indicates that the data can be interrogated
            mSuccess = IIf(Ok_to_read_data_values = 0 Or Ok_to_read_data_values = 1, True, False)

            '*****************************************************************************************************************************
            '* 4. If the response to the GetColumnValuesData() function call was good, then the k data is stored, and an array of the results are returned from
            '*    this request function.
            '*****************************************************************************************************************************
            Response.c32cs_response_code = Ok_to_read_data_values
            ' Data is only attached when polling ends with 0 or 1. On failure Response.Data keeps
            ' whatever a new c32cs_data holds.
            If mSuccess Then
                WithCells.Add(mCell_refs)
                WithCells.Add(mCell_values)

                Response.Data = WithCells
            End If

        End If

        '*****************************************************************************************************************************
        '* 4. Finally.....notify anyone who is interested - the owner of this object should
        '* respond to this event by accessing the read values if it is our  "master" request
        '*****************************************************************************************************************************
        If mSuccess Then
            ' mSuccess reflects the last phase reached: the send code if the send failed,
            ' otherwise the data code.
            Response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            Response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            Response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        mComplete = True
        ' mComplete is set before the event so that handlers see Request_complete as True.
        ' Handlers run synchronously inside Execute.
        RaiseEvent Response(Me, Response, mSuccess)

    End Sub

    '* Abort method (required as part of Ic32cs_Request) - nothing to do
    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

    '* Response event (required as part of Ic32cs_Request)
    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response

End Class
