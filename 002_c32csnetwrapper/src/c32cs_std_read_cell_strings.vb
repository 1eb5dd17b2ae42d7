' Reads the list of strings attached to one cell of the device at a relay address and returns it
' through the Response event. Execute passes the mStrings list to Read_cell_strings with the
' supplied C32 engine. It puts that same list and the status from mLast_Status into a c32cs_data,
' and sets mComplete before raising the event.
Imports System.Resources
Public Class c32cs_std_read_cell_strings
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mCell_ref As Integer
    ''' <summary>
    ''' Created once in the constructor and handed to Read_cell_strings on every Execute. The
    ''' Strings property and response.Data therefore refer to the same list object.
    ''' </summary>
    Private mStrings As ArrayList
    Private mComplete As Boolean
    Private mSuccess As Boolean
    Event Response(ByVal Sender As Object, _
                   ByVal Response As c32cs_data, _
                   ByVal Result As Boolean) Implements c32cs.Ic32cs_Request.Response


    Public Sub New(ByVal Name As String, _
                   ByVal Relay_address As Byte, _
                   ByVal Cell_reference As Integer)

        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference
        mStrings = New ArrayList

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

    Public ReadOnly Property Strings() As ArrayList
        Get
            Return mStrings
        End Get
    End Property

    Public Sub Execute(ByRef pEngine As C32CSLib.C32) _
    Implements c32cs.Ic32cs_Request.Execute
        ''data cleanup
        Dim setting_value_string_list As New ArrayList '' each one an arraylist of values, strings
        Dim result_list As New ArrayList
        Dim response As c32cs_data
        response = New c32cs_data

        mSuccess = Read_cell_strings(pEngine, mAddress, mCell_ref, mStrings)

        response.c32cs_response_code = mLast_Status
        ' Data is set whether or not the read succeeded, so on failure it holds whatever the list
        ' contains after the call.
        response.Data = mStrings

        ' No status is special-cased here: every failure becomes ERR_GENERAL, including status 14,
        ' which the limits request treats as success.
        If mSuccess = True Then
            response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If
        ' Set before the event, so a handler polling Request_complete sees True.
        mComplete = True

        RaiseEvent Response(Me, response, mSuccess)
    End Sub
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) _
    Implements c32cs.Ic32cs_Request.Abort

    End Sub
End Class
