Imports C32CSLib

''' <summary>
''' C32CS_net_wrapper
''' </summary>
''' <summary>
''' Class to identify a connected device using a set of co-ordinates.
''' Namely, the cells P-0004-FF (Description), P-0005-FF (Plant reference) and P-0006-FF (Model number) are read and the results inspected
''' </summary>
''' <remarks> 
''' This class reads all 3 items; identification succeeds only if all of them are read
''' <seealso cref="c32cs" />
''' </remarks>
Public Class c32cs_Identify_device
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

    Private mName As String         'A name for the request
    Private mAddress As Byte        'The Relay address
    ''' <summary>
    ''' The three arrays are filled by Read_cell_value in Execute. The constructor makes them
    ''' zero-length, so none of the three properties returns Nothing.
    ''' </summary>
    Private mDescription() As Byte  'Description - we expect upto 16 ASCII values
    Private mPlant_ref() As Byte    'Plant reference - we expect upto 12 ASCII characters
    Private mModel_num() As Byte    'Model number - we expect upto 20 ASCII characters

    Private mComplete As Boolean    'Indicator for request complete
    Private mSuccess As Boolean     'Indicator for identification success


    '***********************************************************************************************
    '* Constructor
    '***********************************************************************************************
    Public Sub New(Name As String, Relay_address As Byte)
        ' ReDim with an upper bound of -1 gives a zero-length array. Before Execute, and for any
        ' read that does not write its array, the property returns an empty array.
        ReDim mDescription(-1)
        ReDim mPlant_ref(-1)
        ReDim mModel_num(-1)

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

    '* Return the relay description
    Public ReadOnly Property Relay_description As Byte()
        Get
            Return mDescription
        End Get
    End Property

    '* Return the relay plant reference
    Public ReadOnly Property Relay_plant_ref As Byte()
        Get
            Return mPlant_ref
        End Get
    End Property

    '* Return the relay model number
    Public ReadOnly Property Model_number As Byte()
        Get
            Return mModel_num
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

    '***********************************************************************************************
    '* Implement Ic32cs_Request.Execute & Abort Methods
    '* Read the plant reference, description and model number; all three must be read
    '* for identification to succeed
    '***********************************************************************************************

    '* Execute method (required as part of Ic32cs_Request)
    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        ' All three reads always run, even when an earlier one fails, so one Execute always makes
        ' three cell reads.
        Dim Read_desc_success As Boolean, Read_model_success As Boolean        '* Read success flags
        ' The items are added in the order description, plant reference, model number (indices 0,
        ' 1, 2). This is not the order they are read in, and receivers of Response.Data index by
        ' it.
        Dim Identification_items As New ArrayList
        Dim Response As c32cs_data                              '* Structure to hold data values read
        Dim Read_pf_success As Boolean

        '* Instantiate request objects
        Response = New c32cs_data

        '*****************************************************************************************************************************
        '* 1. Read the plant reference (P-0005-FF)
        '*****************************************************************************************************************************
        Read_pf_success = Me.Read_cell_value(pEngine, mAddress, 5, mPlant_ref)

        '*****************************************************************************************************************************
        '* 2. Read the description (P-0004-FF)
        '*****************************************************************************************************************************
        Read_desc_success = Me.Read_cell_value(pEngine, mAddress, 4, mDescription)

        '*****************************************************************************************************************************
        '* 3. Read the model number (P-0006-FF)
        '*****************************************************************************************************************************
        Read_model_success = Me.Read_cell_value(pEngine, mAddress, 6, mModel_num)

        '*****************************************************************************************************************************
        '* 4. Check result of all reads - all three must succeed for success
        '*****************************************************************************************************************************
        If Read_pf_success = True AndAlso Read_desc_success <> False AndAlso Read_model_success <> False Then
            '* Mark the engine identifying as successful
            Me.mSuccess = True
        Else
            '* Mark the engine identifying as unsuccessful
            Me.mSuccess = False
        End If

        '*****************************************************************************************************************************
        '* 5. Store request result data in our request object
        '*    The data is returned as an ArrayList of the description, plant reference and model number byte arrays
        '*****************************************************************************************************************************
        Identification_items.Add(mDescription)
        Identification_items.Add(mPlant_ref)
        Identification_items.Add(mModel_num)

        ' One code is reported for three reads, taken from mLast_Status after the model-number
        ' read. It cannot show which read failed, so success is judged by the event's success
        ' flag, not by this code.
        Response.c32cs_response_code = Me.mLast_Status
        ' The list is attached even when identification fails, so arrays from failed reads reach
        ' the receiver as they were left, which may be empty.
        Response.Data = Identification_items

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
