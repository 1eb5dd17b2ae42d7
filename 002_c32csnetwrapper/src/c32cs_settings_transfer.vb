' Reads and writes a binary settings file of cell records, switches one device cell on or off, and
' downloads cell values to the device through the C32 engine. settings_load_from_file checks a
' fixed ASCII header, collects the MODEL entries that come before the first byte 26, and then
' walks the cell records into the parallel lists of Setting_file_data. settings_save_to_file
' writes the same layout back out. settings_download_data calls SetValues and then blocks on
' mData_wait until settings_handler_data_collection stores a status and signals it; after that it
' fetches the reply codes with SetValuesData. Both stages retry after a password entry when the
' engine returns a security code, and mSettings_last_c32_code keeps the last engine code. Every
' device call returns False unless mInit is True.
Imports System.Text.RegularExpressions
Imports C32CSLib.CourierHeaderCodes
Imports C32CSLib.C32CSCodes
Public MustInherit Class c32cs_settings_transfer
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Progress

#Region "Classes/enums/structures"

    ''' <summary>
    ''' Ignore_all_errors is 0, so an mTransfer_err_mode that has never been assigned holds that
    ''' mode.
    ''' </summary>
    Public Enum Settings_transfer_mode
        Ignore_all_errors = 0
        Warn_for_model_number_mismatch
        Abort_for_model_number_mismatch
    End Enum

    ''' <summary>
    ''' Clone returns Me. Because this is a structure, the fields are copied into a boxed value, but
    ''' Additional_data still points to the same object.
    ''' </summary>
    Public Structure Settings_report
        Implements ICloneable

        Public Positive_result As Boolean
        Public Cell_reference As String
        Public Text As String
        Public Additional_data As Object

        Public Function Clone() As Object Implements ICloneable.Clone
            Return Me
        End Function
    End Structure

    ''' <summary>
    ''' The lists are parallel and indexed by cell number. The loader adds only to lists that are
    ''' not Nothing, so a caller picks which columns to collect by creating those lists. Clone
    ''' copies only the list references, so the clone shares the lists.
    ''' </summary>
    Protected Structure Setting_file_data
        Implements ICloneable
        Public Cell_refs As ArrayList
        Public Cell_text As ArrayList
        Public Cell_type As ArrayList
        Public Cell_vals As ArrayList
        Public Cell_def_val As ArrayList
        Public Cell_min As ArrayList
        Public Cell_max As ArrayList
        Public Cell_step As ArrayList
        Public Cell_mult As ArrayList
        Public Cell_strings As ArrayList
        Public Function Clone() As Object _
                            Implements ICloneable.Clone
            Return Me
        End Function
    End Structure

#End Region

#Region "Variables"
    ''' <summary>
    ''' Every engine call in this class passes mAddress along with mEngine. mInit must be True
    ''' before any device operation runs.
    ''' </summary>
    Private WithEvents mEngine As C32CSLib.C32
    Private mAddress As Byte
    Private mInit As Boolean = False
    ''' <summary>
    ''' Holds the last engine or status code, including the result of a password entry, so a caller
    ''' can see why an operation returned False.
    ''' </summary>
    Protected mSettings_last_c32_code As Long

    'cell types
    Protected Const CELL_TYPE_SETTING As Integer = 1
    ''' <summary>
    ''' The loader marks a cell as a setting when its min block is present and as data when it is
    ''' absent. The saver writes the two types in different layouts.
    ''' </summary>
    Protected Const CELL_TYPE_DATA As Integer = 2

    'data request
    Private mData_status As Long
    ''' <summary>
    ''' settings_download_data waits on this handle with no timeout after a successful SetValues.
    ''' Nothing in the shown download path continues until it is signalled.
    ''' </summary>
    Private mData_wait As System.Threading.EventWaitHandle

    'flag determining how to react on settings transfer errors
    Protected mTransfer_err_mode As Settings_transfer_mode

    'progress report
    Protected m_Progress_text As String = String.Empty
    Public Event Progress As c32cs.Ic32cs_Progress.ProgressEventHandler Implements c32cs.Ic32cs_Progress.Progress

#End Region

    ''' <summary>
    ''' Stores the status before signalling, so the thread released from WaitOne reads this status
    ''' and not an older one.
    ''' </summary>
    Private Sub settings_handler_data_collection(Status As Object)
        mData_status = CType(Status, Long)
        mData_wait.Set()
    End Sub

    Protected Sub settings_handler_Progress(CurrentStep As Object, TotalStep As Object)
        ' Convert.ToInt64 accepts any boxed numeric type for the step counts. The text is whatever
        ' Set_progress_text last stored.
        Dim eData As New c32cs_progress_data(m_Progress_text, Convert.ToInt64(CurrentStep), Convert.ToInt64(TotalStep))
        RaiseEvent Progress(Me, eData)
    End Sub

#Region "Settings file"
    Private Sub Extract_models_from_header(Header As String, ByRef Models As ArrayList)
        ' The pattern is case-sensitive and each match ends at the first character outside
        ' uppercase letters, digits, '?' and space, so it stops at the CR. For example, "MODEL:
        ' P123" gives Substring(7) = "P123", and LTrim removes any further leading spaces.
        Dim model_pattern As String : model_pattern = "MODEL:[?0-9A-Z ]+"
        Dim model_match As Match
        model_match = Regex.Match(Header, model_pattern)
        While model_match.Success
            Models.Add(LTrim(model_match.Value.Substring(7)))
            model_match = model_match.NextMatch()
        End While
    End Sub

    ''' <summary>
    ''' Returns False on a header mismatch or on any exception, such as a truncated record that
    ''' indexes past the end. By then, Models and the Cell_data lists may already hold some entries.
    ''' </summary>
    Protected Function settings_load_from_file(Setting_file As String, ByRef Models As ArrayList, ByRef Cell_data As Setting_file_data) As Boolean
        Dim Begin_of_page_header As Integer
        Dim ii As Integer
        Dim setting_file_data() As Byte
        setting_file_data = New Byte() {}
        Dim New_cell_ref As UInteger
        Dim regex_encoding As New System.Text.ASCIIEncoding()
        Dim tmp_ver, tmp_options_len, tmp_skip_len As Short
        Dim tmp_byte As Byte
        Dim tmp_col, tmp_row As Short
        Dim tmp_byte_array As Byte()

        Try
            setting_file_data = System.IO.File.ReadAllBytes(Setting_file)
            ' The offsets 0, 14 and 29 match the saved header, where each line ends in CRLF: 12+2
            ' = 14 and 14+13+2 = 29.
            If regex_encoding.GetString(setting_file_data, 0, 12) <> "APP: Courier" Then Return False
            If regex_encoding.GetString(setting_file_data, 14, 13) <> "TYPE: Setting" Then Return False
            If regex_encoding.GetString(setting_file_data, 29, 11) <> "FORMAT: 1.0" Then Return False

            ' Finds the byte 26 that the saver writes as Chr(26) at the end of the header. If none
            ' exists, ii ends at the array length, the whole file is taken as header, and no
            ' records are read.
            Begin_of_page_header = 0
            For ii = 0 To setting_file_data.GetUpperBound(0)
                If setting_file_data(ii) = 26 Then Exit For
            Next
            Extract_models_from_header(regex_encoding.GetString(setting_file_data, Begin_of_page_header, ii), Models)
            ' Begin_of_page_header is still 0 here, so this becomes ii+1, the first byte after the
            ' marker.
            Begin_of_page_header += ii + 1

            While Begin_of_page_header <= setting_file_data.GetUpperBound(0)
                If Begin_of_page_header > setting_file_data.GetUpperBound(0) Then Exit While

                ' The cell reference is little-endian: the bytes 03 BF give &HBF03.
                New_cell_ref = (CUInt(setting_file_data(Begin_of_page_header + 1)) << 8) + setting_file_data(Begin_of_page_header)
                If Cell_data.Cell_refs IsNot Nothing Then Cell_data.Cell_refs.Add(New_cell_ref)
                Begin_of_page_header += 2

                ' Three Int16 fields follow the reference. The saver writes a cell length, the
                ' options byte count and 0 into them, in that order.
                tmp_ver = BitConverter.ToInt16(setting_file_data, Begin_of_page_header)
                tmp_options_len = BitConverter.ToInt16(setting_file_data, Begin_of_page_header + 2)
                tmp_skip_len = BitConverter.ToInt16(setting_file_data, Begin_of_page_header + 4)
                Begin_of_page_header += 6

                ' Each text or value block is a first byte kept as-is, then a length byte n, then
                ' n bytes. The whole n+2 bytes are stored. For example, the bytes 10 03 a b c give
                ' a 5-byte array, and the position moves on by 5.
                tmp_byte = setting_file_data(Begin_of_page_header + 1)
                tmp_byte_array = New Byte(tmp_byte + 1) {}
                Array.Copy(setting_file_data, Begin_of_page_header, tmp_byte_array, 0, tmp_byte + 2)
                Begin_of_page_header += tmp_byte + 2
                If Cell_data.Cell_text IsNot Nothing Then Cell_data.Cell_text.Add(tmp_byte_array)

                ' A block counts as absent when its first byte is 255 or its length byte is 0. In
                ' that case Nothing is stored, which keeps the lists aligned, and only the 2
                ' marker bytes are passed over. The saver writes absent blocks as FF 00.
                If setting_file_data(Begin_of_page_header) <> 255 AndAlso setting_file_data(Begin_of_page_header + 1) <> 0 Then
                    tmp_byte = setting_file_data(Begin_of_page_header + 1)
                    tmp_byte_array = New Byte(tmp_byte + 1) {}
                    Array.Copy(setting_file_data, Begin_of_page_header, tmp_byte_array, 0, tmp_byte + 2)
                    ' This block sits where the saver puts Cell_def_val for setting cells and
                    ' Cell_vals for data cells.
                    If Cell_data.Cell_vals IsNot Nothing Then Cell_data.Cell_vals.Add(tmp_byte_array)
                Else
                    tmp_byte = 0
                    If Cell_data.Cell_vals IsNot Nothing Then Cell_data.Cell_vals.Add(Nothing)
                End If
                Begin_of_page_header += tmp_byte + 2

                ' The cell type is derived here: a min block that is present makes a setting cell,
                ' and one that is absent makes a data cell.
                If setting_file_data(Begin_of_page_header) <> 255 AndAlso setting_file_data(Begin_of_page_header + 1) <> 0 Then
                    tmp_byte = setting_file_data(Begin_of_page_header + 1)
                    tmp_byte_array = New Byte(tmp_byte + 1) {}
                    Array.Copy(setting_file_data, Begin_of_page_header, tmp_byte_array, 0, tmp_byte + 2)
                    If Cell_data.Cell_min IsNot Nothing Then Cell_data.Cell_min.Add(tmp_byte_array)
                    If Cell_data.Cell_type IsNot Nothing Then Cell_data.Cell_type.Add(CELL_TYPE_SETTING)
                Else
                    tmp_byte = 0
                    If Cell_data.Cell_min IsNot Nothing Then Cell_data.Cell_min.Add(Nothing)
                    If Cell_data.Cell_type IsNot Nothing Then Cell_data.Cell_type.Add(CELL_TYPE_DATA)
                End If
                Begin_of_page_header += tmp_byte + 2

                If setting_file_data(Begin_of_page_header) <> 255 AndAlso setting_file_data(Begin_of_page_header + 1) <> 0 Then
                    tmp_byte = setting_file_data(Begin_of_page_header + 1)
                    tmp_byte_array = New Byte(tmp_byte + 1) {}
                    Array.Copy(setting_file_data, Begin_of_page_header, tmp_byte_array, 0, tmp_byte + 2)
                    If Cell_data.Cell_max IsNot Nothing Then Cell_data.Cell_max.Add(tmp_byte_array)
                Else
                    tmp_byte = 0
                    If Cell_data.Cell_max IsNot Nothing Then Cell_data.Cell_max.Add(Nothing)
                End If
                Begin_of_page_header += tmp_byte + 2

                If setting_file_data(Begin_of_page_header) <> 255 AndAlso setting_file_data(Begin_of_page_header + 1) <> 0 Then
                    tmp_byte = setting_file_data(Begin_of_page_header + 1)
                    tmp_byte_array = New Byte(tmp_byte + 1) {}
                    Array.Copy(setting_file_data, Begin_of_page_header, tmp_byte_array, 0, tmp_byte + 2)
                    If Cell_data.Cell_step IsNot Nothing Then Cell_data.Cell_step.Add(tmp_byte_array)
                Else
                    tmp_byte = 0
                    If Cell_data.Cell_step IsNot Nothing Then Cell_data.Cell_step.Add(Nothing)
                End If
                Begin_of_page_header += tmp_byte + 2

                If setting_file_data(Begin_of_page_header) <> 255 AndAlso setting_file_data(Begin_of_page_header + 1) <> 0 Then
                    tmp_byte = setting_file_data(Begin_of_page_header + 1)
                    tmp_byte_array = New Byte(tmp_byte + 1) {}
                    Array.Copy(setting_file_data, Begin_of_page_header, tmp_byte_array, 0, tmp_byte + 2)
                    If Cell_data.Cell_mult IsNot Nothing Then Cell_data.Cell_mult.Add(tmp_byte_array)
                Else
                    tmp_byte = 0
                    If Cell_data.Cell_mult IsNot Nothing Then Cell_data.Cell_mult.Add(Nothing)
                End If
                Begin_of_page_header += tmp_byte + 2

                ' Column and row are read and then passed over. The saver writes FF 00 FF 00 here,
                ' so a saved file gives 255 for both.
                tmp_col = BitConverter.ToInt16(setting_file_data, Begin_of_page_header)
                tmp_row = BitConverter.ToInt16(setting_file_data, Begin_of_page_header + 2)
                Begin_of_page_header += 4

                ' The options are tmp_options_len bytes of zero-terminated strings. For example,
                ' "A",0,"BC",0 with a length of 5 gives {"A","BC"}. Characters after the last zero
                ' are dropped. When the length is 0, Nothing is added so that the lists stay
                ' aligned.
                If tmp_options_len <> 0 Then
                    Dim Options As New ArrayList()
                    Dim ik As Integer
                    Dim option_str As String = String.Empty
                    For ik = 0 To tmp_options_len - 1
                        If setting_file_data(Begin_of_page_header + ik) <> 0 Then
                            option_str &= Chr(setting_file_data(Begin_of_page_header + ik))
                        Else
                            Options.Add(option_str)
                            option_str = String.Empty
                        End If
                    Next

                    If Cell_data.Cell_strings IsNot Nothing Then Cell_data.Cell_strings.Add(Options)
                Else
                    If Cell_data.Cell_strings IsNot Nothing Then Cell_data.Cell_strings.Add(Nothing)
                End If
                Begin_of_page_header += tmp_options_len

                ' Skips the extra bytes counted in the third record field. The saver always writes
                ' 0 there.
                Begin_of_page_header += tmp_skip_len
            End While

            ' The loop only ends normally once the position passes the last byte.
            Return True

        Catch ex As Exception

        End Try

        Return False
    End Function

    ''' <summary>
    ''' Needs Cell_refs, Cell_text, Cell_type and Cell_strings. Setting cells also need
    ''' Cell_def_val, Cell_min, Cell_max, Cell_step and Cell_mult, and data cells need Cell_vals.
    ''' All of these must have an entry for each cell, or an exception makes the method return
    ''' False. FileMode.Create truncates an existing file, so a failure can leave a partly written
    ''' file.
    ''' </summary>
    Protected Function settings_save_to_file(Setting_file As String, ByRef Model_number As String, Cell_data As Setting_file_data) As Boolean
        Dim iCell_no As Integer, iii As Integer
        Dim wr_file As System.IO.BinaryWriter = Nothing
        Dim header_data As String
        Dim high_byte As Byte, low_byte As Byte
        Dim cell_data_length As UShort
        Dim low_byte_array As UShort = &HFF
        Dim options_length As UShort
        Dim type_paragraph_exists As Boolean
        Dim options_list As ArrayList
        Dim single_opt As Byte = 0
        Dim tmp_ushort As UInt16
        Dim tmp_byte_array As Byte()

        Try
            wr_file = New System.IO.BinaryWriter(System.IO.File.Open(Setting_file, IO.FileMode.Create))
            header_data = "APP: Courier" & vbCrLf &
                "TYPE: Setting" & vbCrLf &
                "FORMAT: 1.0" & vbCrLf &
                "MODEL: " & Model_number & vbCrLf &
                vbCrLf & vbCrLf & Chr(26)

            ' The BinaryWriter's default UTF-8 encoding writes these ASCII characters and Chr(26)
            ' as one byte each, which gives the offsets the loader checks.
            wr_file.Write(header_data.ToCharArray())

            For iCell_no = 0 To Cell_data.Cell_refs.Count - 1
                ' Writes the low byte first, which is the reverse of how the loader combines the
                ' two bytes.
                high_byte = CByte((Cell_data.Cell_refs(iCell_no) >> 8) And &HFF)
                low_byte = CByte(Cell_data.Cell_refs(iCell_no) And &HFF)
                wr_file.Write(low_byte)
                wr_file.Write(high_byte)

                cell_data_length = 0

                ' The length is the sum of the block sizes plus 4 for column and row. For example,
                ' a setting cell with a 7-byte text block and five 4-byte blocks gives 7+20+4 =
                ' 31. A data cell adds 8 for its four absent blocks, or 10 when its value block is
                ' absent too.
                cell_data_length += CType(Cell_data.Cell_text(iCell_no), Byte()).Length


                If Cell_data.Cell_type(iCell_no) = CELL_TYPE_SETTING Then
                    cell_data_length += CType(Cell_data.Cell_def_val(iCell_no), Byte()).Length
                    cell_data_length += CType(Cell_data.Cell_min(iCell_no), Byte()).Length
                    cell_data_length += CType(Cell_data.Cell_max(iCell_no), Byte()).Length
                    cell_data_length += CType(Cell_data.Cell_step(iCell_no), Byte()).Length
                    cell_data_length += CType(Cell_data.Cell_mult(iCell_no), Byte()).Length

                Else
                    If Cell_data.Cell_vals(iCell_no) IsNot Nothing Then
                        cell_data_length += CType(Cell_data.Cell_vals(iCell_no), Byte()).Length
                        cell_data_length += 8
                    Else
                        cell_data_length += 10
                    End If
                End If

                cell_data_length += 4
                wr_file.Write(cell_data_length)

                'options lenght and cell location
                options_list = Nothing
                options_length = 0
                type_paragraph_exists = False
                ' A missing options list becomes an empty one. Options are written only for
                ' setting cells, or for data cells whose value block starts with something other
                ' than &H18. Each string counts its length plus 1 for its zero terminator, so
                ' {"A","BC"} gives 5.
                If Cell_data.Cell_strings(iCell_no) IsNot Nothing Then
                    options_list = CType(Cell_data.Cell_strings(iCell_no), ArrayList)
                Else
                    options_list = New ArrayList()
                End If
                If Cell_data.Cell_type(iCell_no) = CELL_TYPE_SETTING Then
                    type_paragraph_exists = True
                Else
                    If Cell_data.Cell_vals(iCell_no) IsNot Nothing AndAlso CType(Cell_data.Cell_vals(iCell_no), Byte())(0) <> &H18 Then
                        type_paragraph_exists = True
                    End If
                End If
                If type_paragraph_exists Then
                    For iii = 0 To options_list.Count - 1
                        options_length += options_list(iii).ToString().Length + 1
                    Next
                End If
                wr_file.Write(options_length)

                ' Writes 0 into the third header field, so the loader skips no extra bytes after
                ' the options.
                tmp_ushort = 0
                wr_file.Write(tmp_ushort)

                wr_file.Write(CType(Cell_data.Cell_text(iCell_no), Byte()))

                If Cell_data.Cell_type(iCell_no) = CELL_TYPE_SETTING Then
                    wr_file.Write(CType(Cell_data.Cell_def_val(iCell_no), Byte()))
                Else
                    If Cell_data.Cell_vals(iCell_no) IsNot Nothing Then
                        wr_file.Write(CType(Cell_data.Cell_vals(iCell_no), Byte()))
                    Else
                        ' low_byte_array is the UShort &HFF, which goes out as the bytes FF 00.
                        ' The loader reads these as an absent block.
                        wr_file.Write(low_byte_array)
                    End If
                End If

                If Cell_data.Cell_type(iCell_no) = CELL_TYPE_SETTING Then
                    wr_file.Write(CType(Cell_data.Cell_min(iCell_no), Byte()))
                    wr_file.Write(CType(Cell_data.Cell_max(iCell_no), Byte()))
                    wr_file.Write(CType(Cell_data.Cell_step(iCell_no), Byte()))
                    wr_file.Write(CType(Cell_data.Cell_mult(iCell_no), Byte()))
                Else
                    wr_file.Write(low_byte_array)
                    wr_file.Write(low_byte_array)
                    wr_file.Write(low_byte_array)
                    wr_file.Write(low_byte_array)
                End If

                ' These four bytes fill the column and row positions the loader reads after the
                ' mult block.
                wr_file.Write(low_byte_array)
                wr_file.Write(low_byte_array)

                If type_paragraph_exists Then
                    For iii = 0 To options_list.Count - 1
                        ' Writes each option one byte per character followed by a zero byte, which
                        ' is the format the loader splits on.
                        tmp_byte_array = get_string_as_byte_array(options_list(iii).ToString())
                        wr_file.Write(tmp_byte_array)
                        wr_file.Write(single_opt)
                    Next
                End If

            Next

            Return True
        Catch ex As Exception

        Finally
            ' Closes the writer on both success and failure, so the file is not left open.
            If wr_file IsNot Nothing Then wr_file.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' An empty string gives GetUpperBound of -1 and so an empty array. A character whose Asc code
    ''' is above 255 makes the Byte conversion throw, and the caller's Catch turns that into False.
    ''' </summary>
    Private Function get_string_as_byte_array(The_string As String) As Byte()
        Dim l_str As Char()
        Dim i As Integer
        Dim tmp_byte As Byte()

        l_str = The_string.ToCharArray()
        tmp_byte = New Byte(l_str.GetUpperBound(0)) {}
        For i = 0 To l_str.Length - 1
            tmp_byte(i) = CType(Asc(l_str(i)), Byte)
        Next
        Return tmp_byte
    End Function

#End Region

#Region "BF03"

    ''' <summary>
    ''' Declared with no return type, so the Boolean comes back as Object. Treats the first entry
    ''' that Read_cell_limits puts into result_array as the current value block of cell &amp;HBF03.
    ''' It encodes 1 or 0 into that block with ceStdValue and writes the block back. If mInit is
    ''' False or the read fails, it returns False without writing.
    ''' </summary>
    Protected Function settings_Configure_bf03(State As Boolean)
        Dim status As Boolean

        Dim bf03_ref As Integer
        Dim result_array As ArrayList
        Dim cell_val As Byte()
        Dim cell_new_val As Byte()

        Dim cell_val_std As ceStdValue

        bf03_ref = &HBF03

        result_array = New ArrayList()
        cell_val = New Byte() {}
        cell_new_val = New Byte() {}
        cell_val_std = New ceStdValue()

        If mInit Then
            status = Read_cell_limits(mEngine, mAddress, bf03_ref, result_array)
            If status Then
                cell_val = CType(result_array(0), Byte())
                cell_new_val = cell_val_std.Encode_value(cell_val, IIf(State, 1, 0))
                status = Write_cell_value(mEngine, mAddress, bf03_ref, cell_new_val, mSettings_last_c32_code)

                Return status
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

#End Region

#Region "Settings download"
    ''' <summary>
    ''' Works in two stages. SetValues is confirmed through the mData_wait signal, and then
    ''' SetValuesData collects the per-cell reply codes. Written_once becomes True once a password
    ''' entry returns OK_CODE and is passed to each later EnterPassword call.
    ''' </summary>
    Protected Function settings_download_data(Cell_refs() As Int16, Cell_values As Object, ByRef Reply_codes As Object) As Boolean

        Dim Written_once As Boolean = False
        Dim Try_again_write As Boolean = True

        If mInit = False Then Return False

        While Try_again_write
            mSettings_last_c32_code = mEngine.SetValues(mAddress, Cell_refs, Cell_values)
            ' On a security code, EnterPassword is tried if HandleCyberSecurity allows it. OK_CODE
            ' leaves Try_again_write True, so SetValues runs again. ERR_BAD_PASSWORD stops the
            ' loop with that code, so the method returns False. Any other code retries straight
            ' away.
            If mSettings_last_c32_code = BAD_SECURITY_CODE OrElse mSettings_last_c32_code = SECURITY_NOT_ENABLED_BY_FW Then
                If HandleCyberSecurity() Then
                    mSettings_last_c32_code = EnterPassword(mEngine, mAddress, Written_once)
                    Select Case mSettings_last_c32_code
                        Case OK_CODE
                            Written_once = True
                        Case ERR_BAD_PASSWORD
                            Try_again_write = False
                        Case Else
                            Continue While
                    End Select
                Else
                    Try_again_write = False
                End If
            Else
                Try_again_write = False
            End If

            ' Try_again_write is only False here when no further retry is due. If SetValues was
            ' accepted, the thread blocks until settings_handler_data_collection reports the final
            ' status.
            If Not Try_again_write And (mSettings_last_c32_code = OK_CODE Or mSettings_last_c32_code = OK_BUF_REFRESHED) Then
                mData_wait.WaitOne()
                ' A security status goes through the same password step. On OK_CODE the whole
                ' SetValues call is repeated. A status that is not a security code becomes the
                ' method's result.
                If mData_status = BAD_SECURITY_CODE OrElse mData_status = SECURITY_NOT_ENABLED_BY_FW Then
                    If HandleCyberSecurity() Then
                        mSettings_last_c32_code = EnterPassword(mEngine, mAddress, Written_once)
                        Select Case mSettings_last_c32_code
                            Case OK_CODE
                                Written_once = True
                                Try_again_write = True
                            Case ERR_BAD_PASSWORD
                                Try_again_write = False
                            Case Else
                                Try_again_write = True
                                Continue While
                        End Select
                    Else
                        Try_again_write = False
                        mSettings_last_c32_code = mData_status
                    End If
                Else
                    Try_again_write = False
                    mSettings_last_c32_code = mData_status
                End If
            End If
        End While

        ' Reply_codes is assigned only when SetValuesData succeeds. On any failure the caller's
        ' Reply_codes keeps its value.
        If mSettings_last_c32_code = OK_CODE Or mSettings_last_c32_code = OK_BUF_REFRESHED Then
            Dim tmp_reply_codes As Object = Nothing
            Try_again_write = True
            While Try_again_write
                mSettings_last_c32_code = mEngine.SetValuesData(tmp_reply_codes)
                If mSettings_last_c32_code = BAD_SECURITY_CODE OrElse mSettings_last_c32_code = SECURITY_NOT_ENABLED_BY_FW Then
                    If HandleCyberSecurity() Then
                        mSettings_last_c32_code = EnterPassword(mEngine, mAddress, Written_once)
                        Select Case mSettings_last_c32_code
                            Case OK_CODE
                                Written_once = True
                            Case ERR_BAD_PASSWORD
                                Try_again_write = False
                            Case Else
                                Continue While
                        End Select
                    Else
                        Try_again_write = False
                    End If
                Else
                    Try_again_write = False
                End If
            End While
            If mSettings_last_c32_code = OK_CODE Or mSettings_last_c32_code = OK_BUF_REFRESHED Then
                Reply_codes = tmp_reply_codes
            End If
        End If

        ' Succeeds for either OK_CODE or OK_BUF_REFRESHED. Any other last code gives False.
        Return IIf(mSettings_last_c32_code = OK_CODE Or mSettings_last_c32_code = OK_BUF_REFRESHED, True, False)
    End Function

#End Region

    ''' <summary>
    ''' The stored text is sent with every later Progress event until it is replaced.
    ''' </summary>
    Protected Sub Set_progress_text(Status_text As String)
        m_Progress_text = Status_text
    End Sub
End Class
