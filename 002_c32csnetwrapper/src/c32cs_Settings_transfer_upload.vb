' Reads every column and cell of a Courier device and saves them to a settings file, headed by the
' device model number. Execute works in a fixed order: it reads the model number cell, initialises
' the transfer through the base class, and optionally switches to B0 03 supervised mode. It then
' fetches the column headings, and for each column fetches the cells along with their limits and
' strings. The results build up in parallel lists in mCell_data, which settings_save_to_file then
' writes. Execute runs synchronously on the caller's engine, sets Request_complete and always ends
' with one Response event, whether or not it succeeded.
Imports C32CSLib

''' <summary>Supervised Courier upload settings transfer request.</summary>
Public Class c32cs_Settings_transfer_upload
    Inherits c32cs_settings_transfer
    Implements c32cs.Ic32cs_Request

#Region "Member variables"

    Private mName As String
    Private mAddress As Byte
    Private mFile As String
    Private mSet_BF03 As Boolean
    Private mComplete As Boolean
    Private mSuccess As Boolean
    ''' <summary>
    ''' Parallel lists filled by Execute: entry n of each list belongs to the same cell, so every
    ''' append branch adds exactly one item to each of the ten lists.
    ''' </summary>
    Private mCell_data As Setting_file_data

#End Region

#Region "Public"

    ''' <summary>c32cs_Settings_transfer_upload constructor.</summary>
    ''' <param name="Name">Settings transfer request name.</param>
    ''' <param name="Relay_address">Relay Courier address.</param>
    ''' <param name="File">File containing settings.</param>
    ''' <param name="BF03_Transfer">If TRUE, a B0 03 cell transfer will be performed instead of B0 01.</param>
    ''' <param name="Error_mode">Model number mismatch error handling.</param>
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal File As String, ByVal BF03_Transfer As Boolean, ByVal Error_mode As Settings_transfer_mode)
        MyBase.New()
        mName = Name
        mAddress = Relay_address
        mFile = File
        mSet_BF03 = BF03_Transfer
        mTransfer_err_mode = Error_mode
        ' Each list must exist before Execute runs, because Execute appends to all of them without
        ' null checks.
        mCell_data.Cell_refs = New ArrayList
        mCell_data.Cell_text = New ArrayList
        mCell_data.Cell_vals = New ArrayList
        mCell_data.Cell_def_val = New ArrayList
        mCell_data.Cell_type = New ArrayList
        mCell_data.Cell_min = New ArrayList
        mCell_data.Cell_max = New ArrayList
        mCell_data.Cell_step = New ArrayList
        mCell_data.Cell_mult = New ArrayList
        mCell_data.Cell_strings = New ArrayList
        mComplete = False
        mSuccess = False
    End Sub

    ''' <summary>Request name.</summary>
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property
    ''' <summary>Device Courier address.</summary>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property
    ''' <summary>Setting file path.</summary>
    Public Property Setting_file() As String
        Get
            Setting_file = mFile
        End Get
        Set(ByVal Value As String)
            mFile = Value
        End Set
    End Property
    ''' <summary>The value of the BF03_transfer property is used to determine the protocol for setting file download. If FALSE, a B0 01 packet will be used. If TRUE, a B0 03 set of multiple B0 01 packets will be sent as a single transaction.</summary>
    Public Property BF03_transfer() As Boolean
        Get
            Return mSet_BF03
        End Get
        Set(ByVal value As Boolean)
            mSet_BF03 = value
        End Set
    End Property
    ''' <summary>Set to TRUE once the request is completed.</summary>
    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property
    ''' <summary>TRUE if the request is successful.</summary>
    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property
    ''' <summary>Execute the request.</summary>
    ''' <param name="pEngine">C32 engine object instance.</param>
    Public Sub Execute(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Execute
        Dim lResults As c32cs_data
        Dim lHeading As String = String.Empty

        lResults = New c32cs_data
        lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK

        'read model number
        Dim lHdr_data() As Byte = {}
        ' &H6S is the Short literal 6, the cell read as the model number; its decoded text becomes
        ' the file heading, and a failed read stops the whole upload.
        mSuccess = Read_cell_value(pEngine, mAddress, &H6S, lHdr_data)
        If mSuccess = True Then
            Dim lStd_value As New cdStdValue
            lHeading = CType(lStd_value.Decode_value(lHdr_data), String)
        End If

        ' Every later device step is guarded by mSuccess, so the first failure skips all remaining
        ' steps.
        If mSuccess Then mSuccess = settings_initialise(pEngine, mAddress)

        ' In B0 03 mode the relay stays in supervised transfer until
        ' settings_Configure_bf03(False) below, which runs on both success and failure.
        If mSuccess AndAlso mSet_BF03 Then mSuccess = settings_Configure_bf03(True)

        ' The headings request runs synchronously inside this one; its Response event is not
        ' handled here, and only Request_Successful and Column_cell_refs are read from it.
        Dim lRead_headings As New c32cs_Get_column_headings("Get headings", mAddress)
        If mSuccess = True Then
            lRead_headings.Execute(pEngine)
            mSuccess = lRead_headings.Request_Successful
        End If

        If mSuccess Then
            Dim lCell_data_read As c32cs_Get_column_cells
            Dim lColumn As Integer
            Dim lCell As Integer
            Dim lStd_value As cdStdValue
            Dim lCell_liMits As ArrayList
            Dim lCell_strings As ArrayList
            Dim lCell_ref As Integer
            Dim lCell_text As String
            Dim lMessage As String

            ' Any failure ends both the cell loop and the column loop, so the file is never
            ' written from a partial set of columns.
            For lColumn = 0 To lRead_headings.Column_cell_refs.Length - 1
                lCell_data_read = New c32cs_Get_column_cells("Get Cells", mAddress, lRead_headings.Column_cell_refs(lColumn))
                lCell_data_read.Execute(pEngine)
                mSuccess = lCell_data_read.Request_Successful
                If mSuccess Then
                    lStd_value = New cdStdValue
                    For lCell = 0 To lCell_data_read.Cell_refs.Length - 1
                        lCell_liMits = New ArrayList
                        lCell_strings = New ArrayList
                        ' Rebuilds the reference from its two low bytes, so bits above 16 are
                        ' dropped: 0x10A0B becomes 0x0A0B, while 0x0A0B stays 0x0A0B.
                        lCell_ref = (((lCell_data_read.Cell_refs(lCell) >> 8) And &HFF) << 8) + (lCell_data_read.Cell_refs(lCell) And &HFF)
                        lCell_text = lStd_value.Decode_value(lCell_data_read.Cell_text(lCell))
                        ' For reference 0x0A0B the bracket reads "[0A 0B]", because PadLeft
                        ' restores the leading zero that Hex leaves out.
                        lMessage = "Uploading [" & Hex(lCell_ref >> 8).PadLeft(2, "0"c) & " " & Hex(lCell_ref And &HFF).PadLeft(2, "0"c) & "] -" & lCell_text.Substring(0, 16) & "..."
                        Set_progress_text(lMessage)
                        ' Progress advances per column, not per cell: with five columns it moves
                        ' from 0 to 4 out of 4 while each column's cells are read.
                        settings_handler_Progress(lColumn, lRead_headings.Column_cell_refs.Length - 1)

                        mSuccess = Read_cell_limits(pEngine, mAddress, lCell_ref, lCell_liMits)
                        ' Limit reads that fail with status &H511, &H211 or &H711 are accepted,
                        ' and the cell is then stored according to however many limit values came
                        ' back.
                        If mSuccess = False AndAlso (mLast_Status = &H511 Or mLast_Status = &H211 Or mLast_Status = &H711) Then
                            mSuccess = True
                        End If
                        If mSuccess = True Then
                            mSuccess = Read_cell_strings(pEngine, mAddress, lCell_ref, lCell_strings)
                        End If
                        ' This check also covers a limit read that failed with some other status,
                        ' since the string read was then skipped; status &HE, or &H10 on cell BF
                        ' 04, still lets the cell be stored.
                        If mSuccess = False Then
                            'use default response code - some other failure occured
                            If mLast_Status = &HE Or (mLast_Status = &H10 AndAlso lCell_ref = &HBF04) Then
                                'Could be
                                'A3 F0 12 - buffer overflow
                                'A0 E0 10 - general failure
                                mSuccess = True
                            End If
                        End If
                        If mSuccess Then

                            'populate upload cell data object
                            mCell_data.Cell_refs.Add(lCell_ref)
                            mCell_data.Cell_text.Add(lCell_data_read.Cell_text(lCell))
                            mCell_data.Cell_vals.Add(lCell_data_read.Cell_data(lCell))
                            ' Five or more limit values mark a setting cell, stored as default,
                            ' minimum, maximum, step and multiplier in that order; fewer mark a
                            ' data cell, which the download request skips when sending cells back.
                            If lCell_liMits.Count > 4 Then 'Cell has limits
                                mCell_data.Cell_def_val.Add(lCell_liMits.Item(0))
                                mCell_data.Cell_min.Add(lCell_liMits.Item(1))
                                mCell_data.Cell_max.Add(lCell_liMits.Item(2))
                                mCell_data.Cell_step.Add(lCell_liMits.Item(3))
                                mCell_data.Cell_mult.Add(lCell_liMits.Item(4))

                                mCell_data.Cell_type.Add(CELL_TYPE_SETTING)
                            Else 'Cell has no limits
                                ' The Nothing placeholders keep these lists aligned by index with
                                ' Cell_refs.
                                mCell_data.Cell_def_val.Add(Nothing)
                                mCell_data.Cell_min.Add(Nothing)
                                mCell_data.Cell_max.Add(Nothing)
                                mCell_data.Cell_step.Add(Nothing)
                                mCell_data.Cell_mult.Add(Nothing)

                                mCell_data.Cell_type.Add(CELL_TYPE_DATA)
                            End If
                            ' Cells without string definitions get Nothing rather than an empty
                            ' list.
                            If lCell_strings.Count > 0 Then 'Cell has string definitions
                                mCell_data.Cell_strings.Add(lCell_strings)
                            Else
                                mCell_data.Cell_strings.Add(Nothing)
                            End If
                        Else
                            Exit For
                        End If
                    Next
                End If
                If mSuccess = False Then
                    Exit For
                End If
            Next
        End If

        ' The response code is the last Courier status from the failing step; it is replaced below
        ' if that status is 0 or 1.
        If mSuccess = False Then
            'use default response code - some courier operation failed
            lResults.c32cs_response_code = mLast_Status
        End If

        ' On failure the mode is still cancelled, but the result of cancelling is ignored, so the
        ' earlier failure is what gets reported.
        If mSet_BF03 Then
            'return relay to normal courier command mode
            If mSuccess Then
                mSuccess = settings_Configure_bf03(False)
            Else
                settings_Configure_bf03(False)
            End If
        End If
        ' The file is written only after every column has been read and the relay has left B0 03
        ' mode, so a failed upload never calls the save.
        If mSuccess Then mSuccess = settings_save_to_file(mFile, lHeading, mCell_data)

        If mSuccess Then
            lResults.c32cs_response_code = mSettings_last_c32_code
            lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            lResults.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
            lResults.Data = My.Resources.C32CS_ENG_SETTINGS_UPLOAD_OK
        Else
            ' Codes 0 and 1 count as success elsewhere in these requests, so on failure they are
            ' replaced with the settings layer's last code rather than reporting a failure with a
            ' success code.
            If lResults.c32cs_response_code = 0 OrElse lResults.c32cs_response_code = 1 Then
                lResults.c32cs_response_code = mSettings_last_c32_code
            End If
            ' Any failure, including a failed device read, is reported as settings-transfer
            ' warnings, with the upload-failed text in Data.
            lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_SETTINGS_TRANSFER_WARNINGS
            lResults.Error_description = My.Resources.C32CS_ENG_SETTINGS_WARNINGS
            lResults.Data = My.Resources.C32CS_ENG_SETTINGS_UPLOAD_FAILED
        End If

        ' Clears the per-cell progress text so that no stale message remains after the request
        ' ends.
        Set_progress_text(String.Empty)

        ' mComplete is set before the event is raised, so a handler already sees Request_complete
        ' as TRUE.
        mComplete = True

        RaiseEvent Response(Me, lResults, mSuccess)
    End Sub

    ''' <summary>Abort the request.</summary>
    ''' <param name="pEngine">C32 engine object instance.</param>
    Public Sub Abort(ByRef pEngine As C32) Implements c32cs.Ic32cs_Request.Abort
    End Sub

    ''' <summary>Response event. Args: caller_data - c32cs_data request execution result;, success - BOOL value indicating request success.</summary>
    Public Event Response(ByVal sender As Object, ByVal caller_data As c32cs_data, ByVal success As Boolean) Implements c32cs.Ic32cs_Request.Response

#End Region

End Class
