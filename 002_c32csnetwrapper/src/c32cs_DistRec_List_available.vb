Imports c32cs
Imports C32CSLib

''' <summary>
''' Lists the records held on a relay, one "number,time,length" string each.
''' </summary>
Public Class c32cs_DistRec_List_available
    Inherits c32cs_records
    Implements Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean
    Private mRecords As ArrayList


    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address
        mRecords = New ArrayList
        mComplete = False
        mSuccess = False

    End Sub
    ''' <summary>
    ''' Gets the request name.
    ''' </summary>
    ''' <value>The request name.</value>
    Public ReadOnly Property Name() As String Implements Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    ''' <summary>
    ''' Gets the relay address.
    ''' </summary>
    ''' <value>The relay address.</value>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property
    ''' <summary>
    ''' Boolean value indicating if the request has completed.
    ''' </summary>
    ''' <returns>Boolean value indicating if the request has completed. Will return TRUE if the request is complete.</returns>
    ''' <exclude></exclude>
    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property
    ''' <summary>
    ''' Boolean value indicating if the request has been successful or not. 
    ''' </summary>
    ''' <returns>Boolean value indicating if the request has been successful or not. If true, the request completed successfully. If false, the request did not complete successfully.</returns>
    ''' <exclude></exclude>
    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property
    ''' <summary>
    ''' If the record list is complete, the property contains an arraylist with all the available records
    ''' </summary>
    ''' <value>An arraylist containing all the available records in the device</value>
    Public ReadOnly Property Available_records() As ArrayList
        Get
            Return mRecords
        End Get
    End Property

    ''' <summary>
    ''' Performs the operation.
    ''' </summary>
    ''' <param name="pEngine">The C32 communication engine.</param>
    ''' <exclude></exclude>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements Ic32cs_Request.Execute

        Dim Req_data As New c32cs_data
        Dim pCell_data() As Byte = New Byte() {}

        ' The extraction column cell gives a reference. Setting its low bit selects the cell whose
        ' limits bound the record numbers. For example, 0x0B00 Or 1 = 0x0B01.
        mSuccess = Read_cell_value(pEngine, mAddress, CELL_REF_DR_EXT_COL, pCell_data)

        If mSuccess Then
            Dim lstrData As String
            Dim larRecordlimits As New ArrayList
            Dim RecordCodec As New cdCell_reference
            Dim loRecordBlock As Integer
            'Get the list of available records 
            loRecordBlock = (RecordCodec.Decode_cell_reference(pCell_data) Or 1)
            mSuccess = Read_cell_limits(pEngine, mAddress, loRecordBlock, larRecordlimits)


            If mSuccess Then
                Dim firstRec As Integer
                Dim lastRec As Integer
                Dim RecCount As Integer


                Dim dummyVal As New cdStdValue
                ' Items 1 and 2 of the limits are the first and last record numbers. If last is
                ' below first, the loop does not run and an empty list succeeds.
                firstRec = dummyVal.Decode_value(larRecordlimits.Item(1))
                lastRec = dummyVal.Decode_value(larRecordlimits.Item(2))


                For RecCount = firstRec To lastRec

                    ' The first record that cannot be read stops the listing and fails the
                    ' request. Records already added stay in mRecords.
                    lstrData = Compile_record_info(pEngine, RecordCodec.Decode_cell_reference(pCell_data), RecCount)
                    If String.IsNullOrEmpty(lstrData) Then
                        mSuccess = False
                        Req_data.c32cs_response_code = MyBase.mLast_Status
                        Exit For
                    End If
                    ' mRecords is not cleared in Execute, so running it again appends to the
                    ' earlier list.
                    mRecords.Add(lstrData)
                Next
            Else

                Req_data.c32cs_response_code = MyBase.mLast_Status

            End If
        Else
            Req_data.c32cs_response_code = MyBase.mLast_Status
        End If


        If mSuccess Then
            Req_data.Data = mRecords
            Req_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            Req_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            Req_data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Req_data.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        ' Set before the event, on failure too, so handlers see the request as complete.
        mComplete = True
        RaiseEvent Response(Me, Req_data, mSuccess)
    End Sub
    ''' <summary>
    ''' Writes the record number to cell Extraction_col Or 1, then reads the Or 2 cell into
    ''' pRecInfoCD and the Or 10 cell into pRecInfoTime. For example, column 0x0B00 uses 0x0B01,
    ''' 0x0B02 and 0x0B0A. Any failed write or read returns an empty string, which the caller treats
    ''' as failure.
    ''' </summary>
    Private Function Compile_record_info(ByRef pEngine As C32CSLib.C32, ByVal Extraction_col As Integer, ByVal Record_number As Integer) As String
        Dim lstrTxt As String = Record_number.ToString & ","
        Dim RecNumValue As New ceStdValue
        Dim pCell_data() As Byte = New Byte() {}
        Dim lintResponse As Int64
        Dim lintRecordInfo As Integer = Extraction_col Or 1
        Dim lintRecordTime As Integer = Extraction_col Or 2
        Dim lintRecordLength As Integer = Extraction_col Or 10
        pCell_data = RecNumValue.Encode_value(40, 2, Record_number)
        ' The write comes before the reads. If it fails, no read is made.
        If Not Write_cell_value(pEngine, mAddress, lintRecordInfo, pCell_data, lintResponse) Then
            Return String.Empty
        End If

        Dim pRecInfoCD() As Byte = New Byte() {}
        Dim pRecInfoTime() As Byte = New Byte() {}
        If Not Read_cell_value(pEngine, mAddress, lintRecordTime, pRecInfoCD) Then
            Return String.Empty
        Else
            If Not Read_cell_value(pEngine, mAddress, lintRecordLength, pRecInfoTime) Then
                Return String.Empty

            End If
        End If

        Dim RecordFormatter As New cdStdValue
        Dim RecordCourierFields As ArrayList
        Dim RecordLength As Integer

        RecordCourierFields = CType(RecordFormatter.Decode_value(pRecInfoCD), ArrayList)
        RecordLength = CType(RecordFormatter.Decode_value(pRecInfoTime), Integer)
        Dim lofrmtCourier As New Courier_formatter(String.Empty)
        ' The length shown is one more than the decoded value, so 599 gives "600".
        lstrTxt = lstrTxt & lofrmtCourier.Format_value(RecordCourierFields, RecordFormatter.Get_Courier_data_type(pRecInfoCD)) & "," & (RecordLength + 1).ToString
        Return lstrTxt
    End Function
    ''' <summary>
    ''' Aborts an existing request.
    ''' </summary>
    ''' <param name="pEngine">The C32 communication engine.</param>
    ''' <exclude></exclude>
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements Ic32cs_Request.Abort

    End Sub
    ''' <summary>
    ''' Event raised whenever a response is received for a request
    ''' </summary>
    ''' <param name="Sender">The object raising the event.</param>
    ''' <param name="Response_data">The object encapsulating all response information.</param>
    ''' <param name="Request_success">Boolean value indicating if the request has been successful or not. If True then the request completed successfully. If False then the request did not complete successfully.</param>
    Public Event Response(ByVal Sender As Object, ByVal Response_data As c32cs_data, ByVal Request_success As Boolean) Implements Ic32cs_Request.Response

End Class
