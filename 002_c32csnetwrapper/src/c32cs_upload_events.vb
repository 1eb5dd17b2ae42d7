' Uploads every event record stored in a relay. It first reads the limits of the event-selection
' cell. Then, for each record number in that inclusive range, it writes a selector value to pick
' the record and reads that record's type, time, text, value, value text and string list. Each
' record becomes an Event_data entry in Events. A Progress event is raised before each record.
' Response is raised once at the end, carrying the list on success. The first failed write or read
' stops the upload, and the inherited mLast_Status supplies the failure code for reads.
Imports c32cs.c32cs_Constants
Imports c32cs.Ic32cs_Progress

Public Class c32cs_upload_events : Inherits c32cs_records
    Implements c32cs.Ic32cs_Request, c32cs.Ic32cs_Progress

    Private mName As String
    Private mAddress As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean

    ''' <summary>
    ''' Created only in the constructor and never cleared, so a second call to Execute appends to
    ''' the records already uploaded.
    ''' </summary>
    Private mEvents As ArrayList

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address

        mEvents = New ArrayList

        mComplete = False
        mSuccess = False
    End Sub

#Region "****** Ic32cs_Request properties ******"
    Public ReadOnly Property Name As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Relay_address As Byte
        Get
            Return mAddress
        End Get
    End Property

    Public ReadOnly Property Request_complete As Boolean
        Get
            Return mComplete
        End Get
    End Property

    Public ReadOnly Property Request_Successful As Boolean
        Get
            Return mSuccess
        End Get
    End Property

#End Region

#Region "****** c32cs_upload_event_data public properties ******"
    Public ReadOnly Property Events As ArrayList
        Get
            Return mEvents
        End Get
    End Property

#End Region

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
    Public Event Progress As c32cs.Ic32cs_Progress.ProgressEventHandler Implements c32cs.Ic32cs_Progress.Progress
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        Dim result As New c32cs_data
        Dim evt_data As New ArrayList
        Dim cell_type As Byte()
        Dim cell_time As Byte()
        Dim cell_text As Byte()
        Dim cell_value As Byte()
        Dim cell_text_val As Byte()
        Dim cell_str_vals As ArrayList

        ' Fills evt_data from the selection cell's limits. Element 0 is later encoded with each
        ' record number, and elements 1 and 2 are decoded as the lowest and highest record
        ' numbers.
        mSuccess = Read_cell_limits(pEngine, mAddress, CELL_REF_SELECT_EVT, evt_data)
        If mSuccess Then
            Dim dStandard As New cdStdValue
            Dim eStandard As New ceStdValue
            Dim min_rec_no As Integer = 0
            Dim max_rec_no As Integer = 0
            Dim rec_idx As Integer = 0
            Dim record As Byte()
            min_rec_no = dStandard.Decode_value(evt_data(1))
            max_rec_no = dStandard.Decode_value(evt_data(2))
            ' With limits 5 and 7, the loop visits 5, 6 and 7 and reports progress as 0, 1 and 2
            ' of 3. If the minimum exceeds the maximum, no record is read and mSuccess stays True,
            ' so an empty list is returned.
            For rec_idx = min_rec_no To max_rec_no
                ' Reports the offset from min_rec_no against the number of records in the
                ' inclusive range.
                Dim e As New c32cs_progress_data("Uploading event records...", rec_idx - min_rec_no, max_rec_no - min_rec_no + 1)
                RaiseEvent Progress(Me, e)
                ' Builds the selector value from the first limit entry and the current record
                ' number. Writing it to the selection cell makes the following reads refer to this
                ' record.
                record = eStandard.Encode_value(evt_data(0), rec_idx)
                ' The write reports its status through result's response code, whereas the reads
                ' below copy mLast_Status on failure.
                mSuccess = Write_cell_value(pEngine, mAddress, CELL_REF_SELECT_EVT, record, result.c32cs_response_code)
                If Not mSuccess Then
                    Exit For
                End If

                ' New arrays and a new list are created for every record, so each Event_data
                ' refers to its own buffers rather than to those of the previous record.
                cell_type = New Byte(-1) {}
                cell_time = New Byte(-1) {}
                cell_text = New Byte(-1) {}
                cell_value = New Byte(-1) {}
                cell_text_val = New Byte(-1) {}
                cell_str_vals = New ArrayList

                mSuccess = Read_cell_value(pEngine, mAddress, CELL_REF_EVT_TYPE, cell_type)
                If Not mSuccess Then
                    result.c32cs_response_code = mLast_Status
                    Exit For
                End If

                mSuccess = Read_cell_value(pEngine, mAddress, CELL_REF_EVT_TIME, cell_time)
                If Not mSuccess Then
                    result.c32cs_response_code = mLast_Status
                    Exit For
                End If

                mSuccess = Read_cell_value(pEngine, mAddress, CELL_REF_EVT_TEXT, cell_text)
                If Not mSuccess Then
                    result.c32cs_response_code = mLast_Status
                    Exit For
                End If

                mSuccess = Read_cell_value(pEngine, mAddress, CELL_REF_EVT_VALUE, cell_value)
                If Not mSuccess Then
                    result.c32cs_response_code = mLast_Status
                    Exit For
                End If

                ' Reads the text form of the same value cell that was just read as raw bytes.
                mSuccess = Read_cell_text(pEngine, mAddress, CELL_REF_EVT_VALUE, cell_text_val)
                If Not mSuccess Then
                    result.c32cs_response_code = mLast_Status
                    Exit For
                End If

                ' The return value is ignored, so a failed string read leaves the list empty
                ' without stopping the upload.
                Read_cell_strings(pEngine, mAddress, CELL_REF_EVT_VALUE, cell_str_vals)

                ' Consumers index the contents by position: type, time, text, value text, raw
                ' value, then strings. The value text comes before the raw value, which is not the
                ' order in which they are read.
                Dim evt_contents As New ArrayList
                evt_contents.Add(cell_type)
                evt_contents.Add(cell_time)
                evt_contents.Add(cell_text)
                evt_contents.Add(cell_text_val)
                evt_contents.Add(cell_value)
                evt_contents.Add(cell_str_vals)

                Dim evt_data_record As New c32cs_records.Event_data
                ' Tags the entry as coming from an upload.
                evt_data_record.eSource = c32cs_records.Event_data.EVENT_SOURCE.SOURCE_UPLOAD
                evt_data_record.eData = evt_contents
                mEvents.Add(evt_data_record)
            Next
        Else
            ' Failing to read the limits means no record is selected, and the limit read's status
            ' becomes the response code.
            result.c32cs_response_code = mLast_Status
        End If

        ' Success reflects only the last step attempted. After a mid-range failure, the records
        ' already collected stay in Events but are not sent as Data.
        If mSuccess Then
            result.Data = mEvents
            result.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            result.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            result.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            result.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
        End If

        mComplete = True

        RaiseEvent Response(Me, result, mSuccess)
    End Sub

    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort
    End Sub
End Class
