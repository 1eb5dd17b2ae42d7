Imports C32CSLib

''' <summary>
''' c32cs_net_wrapper
''' </summary>
''' <summary>
''' Read a "Cell reference" from the protection engine
''' </summary>
''' <remarks>
''' This class will read the specified cell reference in the specified column
''' <seealso cref="c32cs" />
''' </remarks>
Public Class c32cs_std_read_cell
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

    Private mName As String         'A name for the request
    Private mAddress As Byte        'The Relay address
    ''' <summary>
    ''' Passed unchanged to Read_cell_value as the cell to read.
    ''' </summary>
    Private mCell_ref As Integer    'The Relay cell reference
    Private mValue() As Byte        'The data returned by the request if read was OK
    Private mComplete As Boolean    'Indicator for request complete
    Private mSuccess As Boolean     'Indicator for successful


    '***********************************************************************************************
    '* Constructor
    '***********************************************************************************************
    Public Sub New(Name As String, Relay_address As Byte, Cell_reference As Integer)
        ' A zero-length array, so Courier_data returns an empty array rather than Nothing
        ' before Execute or when the read does not write it.
        ReDim mValue(-1)

        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference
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

    ''' <summary>
    ''' The raw bytes of the cell as last read. This is the same array that is handed to event
    ''' handlers as Response.Data.
    ''' </summary>
    Public ReadOnly Property Courier_data As Byte()
        Get
            Return mValue
        End Get
    End Property

    '***********************************************************************************************
    '* Implement Ic32cs_Request.Execute & Abort Methods
    '***********************************************************************************************

    '* Execute method (required as part of Ic32cs_Request)
    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        ' All of the reading, including any retry, is done by Read_cell_value. This method
        ' only packs its result and raises the event.
        Dim Response As c32cs_data                              '* Structure to hold data values read

        '* Instantiate request objects
        Response = New c32cs_data

        '*****************************************************************************************************************************
        '* 1. Read the requested cell reference
        '*****************************************************************************************************************************
        mSuccess = Me.Read_cell_value(pEngine, mAddress, mCell_ref, mValue)

        '*****************************************************************************************************************************
        '* 2. Store request result data in our request object
        '*****************************************************************************************************************************

        Response.c32cs_response_code = Me.mLast_Status
        ' Assigned even when the read fails, so handlers can get an empty or partly written
        ' array together with ERR_GENERAL.
        Response.Data = mValue

        If mSuccess = True Then
            Response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            Response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            Response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If


        '*****************************************************************************************************************************
        '* 3. Finally.....notify anyone who is interested - the owner of this object should
        '* respond to this event by accessing the read values if it is our  "master" request
        '*****************************************************************************************************************************
        Me.mComplete = True
        ' mComplete is set before the event so that handlers see Request_complete as True.
        ' Handlers run synchronously inside Execute.
        RaiseEvent Response(Me, Response, Me.mSuccess)

    End Sub

    '* Abort method (required as part of Ic32cs_Request) - nothing to do
    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub

    '* Response event (required as part of Ic32cs_Request)
    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
End Class
