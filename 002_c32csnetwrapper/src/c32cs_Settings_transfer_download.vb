Imports C32CSLib

''' <summary>Supervised Courier download settings transfer request.</summary>
Public Class c32cs_Settings_transfer_download
    Inherits c32cs_settings_transfer
    Implements c32cs.Ic32cs_Request

#Region "Member variables"

    Private mName As String
    Private mAddress As Byte
    Private mFile As String
    Private mSet_BF03 As Boolean
    Private mValidate_model As Boolean
    Private mComplete As Boolean
    Private mSuccess As Boolean
    Private mCell_data As Setting_file_data

#End Region

#Region "Public"

    ''' <summary>c32cs_Settings_transfer_download constructor.</summary>
    ''' <param name="Name">Settings transfer request name.</param>
    ''' <param name="Relay_address">Relay Courier address.</param>
    ''' <param name="File">File containing settings.</param>
    ''' <param name="BF03_Transfer">If TRUE, a B0 03 cell transfer will be performed instead of B0 01.</param>
    ''' <param name="Validate_model">If TRUE, the device model number string will be compared with the contents of the settings file.</param>
    ''' <param name="Error_mode">Model number mismatch error handling.</param>
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal File As String, ByVal BF03_Transfer As Boolean, ByVal Validate_model As Boolean, ByVal Error_mode As Settings_transfer_mode)
        MyBase.New()
        mName = Name
        mAddress = Relay_address
        mFile = File
        mSet_BF03 = BF03_Transfer
        MyBase.mTransfer_err_mode = Error_mode
        mValidate_model = Validate_model
        mCell_data.Cell_refs = New ArrayList
        mCell_data.Cell_vals = New ArrayList
        mCell_data.Cell_type = New ArrayList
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
    ''' <summary>Collection of cell references used for transfer in a B0 03 setiings transfer application. The collection is Nothing for a B0 01 setiings transfer application.</summary>
    Public ReadOnly Property Cell_references() As ArrayList
        Get
            Return mCell_data.Cell_refs
        End Get
    End Property
    ''' <summary>Collection of cell values used for transfer in a B0 03 setiings transfer. The collection is Nothing for a B0 01 setiings transfer.</summary>
    Public ReadOnly Property Cell_values() As ArrayList
        Get
            Return mCell_data.Cell_vals
        End Get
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
        Dim lCell_text As New ArrayList
        Dim lResults As c32cs_data
        Dim lIndex As Integer
        Dim lReports As New ArrayList
        Dim lReport As Settings_report
        Dim lFormatter As New Courier_formatter("")
        Dim lReport_data As Long
        Dim lReport_fault As Boolean = False
        ' These start as empty arrays rather than Nothing, so the ReDim Preserve growth below
        ' reads Length as 0 for the first cell it keeps.
        Dim lStatus() As Int16 = {}
        Dim lRefs() As Integer = {}
        Dim lCell_data() As Object = {}
        Dim lCell As Object = Nothing

        lResults = New c32cs_data
        lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
        Set_progress_text("Downloading settings...")
        ' Loads the cells into mCell_data and the model header patterns into lCell_text. Its
        ' result decides whether the model read and the transfer run.
        mSuccess = settings_load_from_file(mFile, lCell_text, mCell_data)

        If mValidate_model Then
            ' A file with no header patterns skips the model check, even when Validate_model is
            ' True.
            If lCell_text.Count > 0 Then
                Dim i As Integer
                Dim lRead_word() As Byte = {}
                Dim lStd_value As cdStdValue
                Dim lHdr_text As String
                Dim lHdr_chars As Char()
                Dim lHdr_file_chars As Char()
                Dim lChar As Integer
                Dim lFile_model_number As String

                If mSuccess = True Then
                    ' Cell 6 holds the model number string that the header patterns are matched
                    ' against. It is read only if the file loaded.
                    mSuccess = Read_cell_value(pEngine, mAddress, 6, lRead_word)
                End If
                If mSuccess Then
                    'BB 06 - read model no
                    i = 0
                    lStd_value = New cdStdValue
                    ' Reset so that only a matching pattern turns success back on. If no pattern
                    ' matches, the model is unsupported.
                    mSuccess = False
                    While i < lCell_text.Count
                        lHdr_text = CStr(lCell_text.Item(i))
                        ' The device string is cut to the pattern length, and each '?' in the
                        ' pattern matches any single character. Example: pattern "P14?" and device
                        ' string "P143XYZ" give "P143", then "P14?", which matches.
                        lFile_model_number = Left(CStr(lStd_value.Decode_value(lRead_word)), lHdr_text.Length)
                        lHdr_chars = lHdr_text.ToCharArray
                        lHdr_file_chars = lFile_model_number.ToCharArray
                        ' The cut device string is never longer than the pattern, so
                        ' lHdr_chars(lChar) stays in range. A shorter device string cannot equal
                        ' the pattern.
                        For lChar = 0 To lHdr_file_chars.GetUpperBound(0)
                            If lHdr_chars(lChar) = "?"c Then lHdr_file_chars(lChar) = "?"c
                        Next lChar
                        If New String(lHdr_file_chars) = lHdr_text Then
                            mSuccess = True
                            Exit While
                        End If
                        i += 1
                    End While
                End If
                ' lStd_value is set only once the model number was read, so a file that failed to
                ' load or a failed read stays a general error below.
                If mSuccess = False AndAlso lStd_value IsNot Nothing Then
                    'unsupported model
                    lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_UNSUPPORTED_MODEL
                    lResults.Error_description = My.Resources.C32CS_ENG_MODEL_NOT_SUPPORTED_IN_BIN_FILE

                    ' Any mode other than the two tested here leaves the request failed.
                    If MyBase.mTransfer_err_mode = Settings_transfer_mode.Ignore_all_errors Then
                        mSuccess = True
                        'the caller should be notified via the response event
                    ElseIf MyBase.mTransfer_err_mode = Settings_transfer_mode.Warn_for_model_number_mismatch Then
                        ' The modal message box blocks this thread until it is answered. Only Yes
                        ' lets the transfer continue.
                        If MsgBox(My.Resources.C32CS_ENG_BAD_MODEL_CONTINUE, vbYesNo + vbQuestion) = vbYes Then
                            mSuccess = True
                        End If
                    End If
                End If
            End If
        End If

        If mSuccess = True Then
            For lIndex = 0 To mCell_data.Cell_vals.Count - 1
                ' Nothing values and Stp_data cells are not sent. Or evaluates both sides, so
                ' Cell_type must have an entry for every entry in Cell_vals.
                If Not (mCell_data.Cell_vals(lIndex) Is Nothing Or mCell_data.Cell_type(lIndex) = CELL_TYPE_DATA) Then
                    ' The three arrays grow together by one element per sent cell. Index i in
                    ' lStatus, lCell_data and lRefs therefore refers to the same cell, and the
                    ' report loop relies on this.
                    ReDim Preserve lStatus(lStatus.Length)
                    ReDim Preserve lCell_data(lCell_data.Length)
                    ReDim Preserve lRefs(lRefs.Length)
                    ' A reference above &H7FFF would overflow CShort, so it is stored as the
                    ' negative Int16 with the same bit pattern. Example: &HBF04 gives &H40FB + 1 =
                    ' &H40FC = 16636, stored as -16636, which is &HBF04 in 16 bits.
                    If (mCell_data.Cell_refs(lIndex) And &H8000) <> 0 Then
                        'set bit 15
                        lStatus(lStatus.Length - 1) = -CShort(((Not mCell_data.Cell_refs(lIndex)) And &H7FFF) + 1)
                    Else
                        lStatus(lStatus.Length - 1) = mCell_data.Cell_refs(lIndex)
                    End If
                    lCell_data(lCell_data.Length - 1) = CType(mCell_data.Cell_vals(lIndex), Byte())
                    lRefs(lRefs.Length - 1) = mCell_data.Cell_refs(lIndex)
                Else
                    'empty cell has been merged with previous cell during STP load op.
                End If
            Next
        End If

        If mSuccess = True Then
            If mSuccess = True Then mSuccess = settings_initialise(pEngine, mAddress)

            ' Supervised B0 03 mode is switched on only after initialisation succeeds.
            If mSuccess AndAlso mSet_BF03 Then mSuccess = settings_Configure_bf03(True)

            If mSuccess Then mSuccess = settings_download_data(lStatus, lCell_data, lCell)

            ' Switching off is always attempted. Its result replaces mSuccess only when the
            ' transfer succeeded, so an earlier failure is not masked.
            If mSet_BF03 Then
                'cancel supervised transfer mode (it should already be cancelled is the transfer was successful)
                If mSuccess = True Then
                    mSuccess = settings_Configure_bf03(False)
                Else
                    settings_Configure_bf03(False)
                End If
            End If

            ' Runs whether or not the steps above succeeded.
            settings_dispose()

        End If

        If mSuccess Then
            ' lCell returns one reply code per sent cell, in send order, so lRefs(lIndex) names
            ' the cell for each code.
            Dim lReport_array As Array = CType(lCell, Array)
            'process report
            For lIndex = 0 To lReport_array.Length - 1
                lReport_data = lReport_array(lIndex)
                lReport = New Settings_report
                lReport.Cell_reference = lFormatter.Format_value(lRefs(lIndex), &H44)
                lReport.Positive_result = False
                ' Replies 0 and 8 count as changed. A per-cell failure only raises a warning and
                ' does not clear mSuccess.
                If lReport_data = 0 Or lReport_data = 8 Then
                    'settings changed ok
                    lReport.Text = " - Setting changed ok."
                    lReport.Positive_result = True
                ElseIf lReport_data = 2 Then
                    lReport.Text = " - Failed (Cell reference not present in device)."
                    lReport_fault = True
                Else
                    'other
                    lReport.Text = " - Failed with Courier reply &H" & Hex(lReport_data)
                    lReport_fault = True
                End If
                lReports.Add(lReport)
            Next
        End If

        If mSuccess Then
            lResults.c32cs_response_code = mSettings_last_c32_code
            lResults.Data = lReports
            If lReport_fault Then
                lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_SETTINGS_TRANSFER_WARNINGS
                lResults.Error_description = My.Resources.C32CS_ENG_SETTINGS_WARNINGS
            Else
                lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
                lResults.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
            End If
        Else
            ' On failure, a response code other than 0 or 1 is kept; otherwise the last engine
            ' code is reported.
            If lResults.c32cs_response_code = 0 OrElse lResults.c32cs_response_code = 1 Then
                lResults.c32cs_response_code = mSettings_last_c32_code
            End If
            ' An error already set, such as unsupported model, is kept. Only an unset error
            ' becomes a general error.
            If lResults.Error_number = 0 Then
                lResults.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                lResults.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            End If
        End If

        ' Set before the event is raised, so handlers already see the request as complete.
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
