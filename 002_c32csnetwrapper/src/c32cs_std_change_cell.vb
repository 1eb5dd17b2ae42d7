' Sends a change-cell request to the device at one relay address as an Ic32cs_Request. The
' constructor stores the target cell and the value bytes. Execute passes them to Change_cell_value
' along with the supplied C32 engine. It then packs the status read from mLast_Status and the
' returned value into a c32cs_data and raises Response. Callers can handle that event, or read
' Request_complete and Request_Successful after Execute returns.
Imports System.Resources
Public Class c32cs_std_change_cell
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mCell_ref As Integer
    ''' <summary>
    ''' Starts as an empty array, so Courier_data does not return Nothing before the constructor
    ''' runs. The constructor then stores the caller's array reference as is, without a copy.
    ''' </summary>
    Private mValue() As Byte = {}
    Private mComplete As Boolean
    Private mSuccess As Boolean
    Event Response(ByVal Sender As Object, _
                   ByVal Response As c32cs_data, _
                   ByVal Result As Boolean) Implements c32cs.Ic32cs_Request.Response

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal Name As String, _
                   ByVal Relay_address As Byte, _
                   ByVal Cell_reference As Integer, _
                   ByVal Data() As Byte)

        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference
        mValue = Data
        mComplete = False
        mSuccess = False
    End Sub
    ' Read only property Name
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property
    ' Read only property Address
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property

    ''' <summary>
    ''' This is writable, so one instance can be pointed at another cell and executed again. Execute
    ''' reads the current value on each run.
    ''' </summary>
    Public Property CellReference() As Integer
        Get
            Return mCell_ref
        End Get
        Set(ByVal value As Integer)
            mCell_ref = value
        End Set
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

    Public Property Courier_data() As Byte()
        Get
            Return mValue
        End Get
        Set(ByVal value As Byte())
            mValue = value
        End Set
    End Property


    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        ''data cleanup
        Dim response As c32cs_data
        Dim response_value As Long

        response = New c32cs_data

        ' Both flags are reset first, so a re-executed instance reports incomplete until the new
        ' result is in.
        mSuccess = False
        mComplete = False

        mSuccess = Change_cell_value(pEngine, mAddress, mCell_ref, mValue, response_value)
        ' Any failure maps to ERR_GENERAL. The raw status in c32cs_response_code is then the only
        ' detail a caller has to tell failures apart.
        response.c32cs_response_code = mLast_Status
        response.Data = response_value

        If mSuccess = True Then
            response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        ' Set before the event is raised, so a handler reading Request_complete sees True.
        mComplete = True

        RaiseEvent Response(Me, response, mSuccess)
    End Sub
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort

    End Sub
End Class
