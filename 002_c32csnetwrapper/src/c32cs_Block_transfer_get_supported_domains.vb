Imports c32cs_net_wrapper.c32cs_block_transfer
Imports C32CSLib
''' <summary>
''' Request that lists the supported domains. Data carries the list, and it is Nothing when
''' initialisation fails.
''' </summary>
Public Class c32cs_Block_transfer_get_supported_domains
    Inherits c32cs_block_transfer
    Implements c32cs.Ic32cs_Request


#Region "Private Local variables"

    Private mName As String                     'Device Name
    Private mAddress As Byte                    'Relay Address
    Private mComplete As Boolean                'Request Complete
    Private mSuccess As Boolean                 'Request Successful

#End Region

#Region "Public Interface"

    Public Sub New(ByVal Name As String, _
                   ByVal Relay_address As Byte)

        MyBase.new()

        mName = Name
        mAddress = Relay_address
        mComplete = False
        mSuccess = False

    End Sub

    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name

        Get
            Return mName
        End Get

    End Property

    Public ReadOnly Property Relay_address() As Byte

        Get
            Return mAddress
        End Get

    End Property

#End Region

#Region "Ic32cs_Request public interface"

    ''' <summary>
    ''' Set True at the end of Execute even when initialisation failed. Use Request_Successful
    ''' to tell the two cases apart.
    ''' </summary>
    Public ReadOnly Property Request_complete() As Boolean
        '
        'Check for completion
        Get
            Return mComplete
        End Get

    End Property

    Public ReadOnly Property Request_Successful() As Boolean
        '
        'Check for Transfer success
        Get
            Return mSuccess
        End Get

    End Property

    ''' <summary>
    ''' mSuccess reflects only the initialisation. The list from the query is passed on as
    ''' returned, and it stays Nothing if the query was skipped.
    ''' </summary>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        '
        'Process data request

        Dim data As New c32cs_data     'String data response
        '
        'Store the response whether it exists or not
        Dim response As List(Of String) = Nothing

        '
        'Start the block transfer engine
        mSuccess = xfer_initialise(pEngine, _
                                   mAddress)
        If mSuccess Then

            '
            'Execute the function....
            response = xfer_Is_get_supported_domains()

        End If
        '
        'Log the details of the operation in reverse order
        data.Data = response
        data.c32cs_response_code = mLast_Status
        '
        'Add the error...
        If Not mSuccess Then
            '
            'OK log the error
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            ' Initialisation is the only failure this request can report, so the message is
            ' fixed.
            data.Error_description = My.Resources.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_INITIALISE
        Else
            '
            'Complete with no problems.
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        End If

        'Complete - with success
        mComplete = True


        '
        'Raise the response event
        RaiseEvent Response(Me, data, mSuccess)

        Return

    End Sub

    ''' <summary>
    ''' Does nothing. An abort is not passed to the engine for this request.
    ''' </summary>
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort

        Return

    End Sub

    '
    'Request event declarations
    Public Event Response(ByVal sender As Object, ByVal data As c32cs_data, ByVal success As Boolean) Implements c32cs.Ic32cs_Request.Response

#End Region

End Class
