' Uploads one fault record from a relay. It writes the requested record number into row 1 of the
' given fault column to select the record. It then runs c32cs_Get_column_cells over that column to
' collect cell references, texts and values. Next it reads the string list of every cell whose row
' is neither 0 nor 1. The four results are exposed as properties and also packed, in that order,
' into the Response event's data. Success means a final response code of 0 or 1.
Imports c32cs.c32cs_Constants
Imports c32cs.Ic32cs_Request
Public Class c32cs_upload_fault_record : Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mRecord_no As Byte() = {}
    Private mFault_col As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean
    Private mCell_refs() As Short = {}
    Private mCell_text As Object
    Private mCell_vals As Object
    Private mCell_strs() As Object = {}

    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Fault_rec_col As Byte, ByVal Record_number As Byte())
        mName = Name
        mAddress = Relay_address
        mFault_col = Fault_rec_col
        ' Clone gives the request its own copy of the record number, so later changes to the
        ' caller's array do not alter what is written.
        mRecord_no = Record_number.Clone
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

#Region "****** Ic32cs_Request Get_Fault_Record event properties ******"
    Public ReadOnly Property Cell_refs As Short()
        Get
            Return mCell_refs
        End Get
    End Property

    Public ReadOnly Property Cell_texts As Object
        Get
            Return mCell_text
        End Get
    End Property

    Public ReadOnly Property Cell_values As Object
        Get
            Return mCell_vals
        End Get
    End Property

    Public ReadOnly Property Cell_strings As Object()
        Get
            Return mCell_strs
        End Get
    End Property

#End Region

    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        Dim result As New c32cs_data
        Dim write_status As Long
        Dim algorithm As c32cs_Get_column_cells
        Dim cnt As Integer

        ' The cell reference places the column in the high byte and row 1 in the low byte; for
        ' example, column &H0B gives &H0B01.
        If Write_cell_value(pEngine, mAddress, (CInt(mFault_col) << 8) + 1, mRecord_no, write_status) Then
            Dim cell_strings As ArrayList

            ' The write status becomes the response code; a later string-read failure can replace
            ' it.
            result.c32cs_response_code = write_status

            algorithm = New c32cs_Get_column_cells("Get_Fault_Record", mAddress, mFault_col)
            algorithm.Execute(pEngine)
            ' The column results are read as soon as Execute returns and are stored as they are.
            mCell_refs = algorithm.Cell_refs
            mCell_text = algorithm.Cell_text
            mCell_vals = algorithm.Cell_data

            ' Sized to match mCell_refs, so index n in both arrays describes the same cell.
            ' Skipped cells stay Nothing. An empty reference array gives an upper bound of -1,
            ' which yields an empty array and skips the loop.
            ReDim mCell_strs(mCell_refs.GetUpperBound(0))
            For cnt = 0 To mCell_refs.GetUpperBound(0)
                cell_strings = New ArrayList
                ' The low byte is the row. Rows 0 and 1, including the selector cell written
                ' above, get no string read; &H0B01 is skipped, while &H0B05 is read.
                If ((mCell_refs(cnt) And &HFF) = 0 Or (mCell_refs(cnt) And &HFF) = 1) Then
                    Continue For
                End If
                If Read_cell_strings(pEngine, mAddress, mCell_refs(cnt), cell_strings) Then
                    mCell_strs(cnt) = cell_strings
                ElseIf mLast_Status <> 14 Then
                    result.c32cs_response_code = mLast_Status
                    Exit For
                End If
            Next
        Else
            result.c32cs_response_code = write_status
        End If

        mSuccess = IIf(result.c32cs_response_code = 0 OrElse result.c32cs_response_code = 1, True, False)

        If mSuccess Then
            ' Handlers unpack the record by position: references, texts, values, then string
            ' lists.
            Dim record As New ArrayList
            record.Add(mCell_refs)
            record.Add(mCell_text)
            record.Add(mCell_vals)
            record.Add(mCell_strs)

            result.Data = record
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
