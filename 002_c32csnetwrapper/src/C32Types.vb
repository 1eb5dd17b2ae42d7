Imports C32CSLib, Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Type codes sit in byte 0 of every Courier value; byte 1 holds the data length and the data
''' starts at byte 2.
''' </summary>
Public Class cdTypes
    Public Const TYPE_ASCII_TEXT As Byte = &H18
    Public Const TYPE_ASCII_PASSWORD As Byte = &H1C
    Public Const TYPE_BINARY_FLAGS As Byte = &H20
    Public Const TYPE_UNSIGNED_INT As Byte = &H24
    Public Const TYPE_SIGNED_INT As Byte = &H28
    Public Const TYPE_COURIER_NUMBER As Byte = &H2C
    Public Const TYPE_DATE_TIME As Byte = &H3C
    Public Const TYPE_MENU_REF As Byte = &H44
    Public Const TYPE_INDEXED_STRING As Byte = &H50
    Public Const TYPE_IFOREIGN_DATA As Byte = &H64
    Public Const TYPE_ENCRYTPED_PASSWORD As Byte = &H6C
End Class

''' <summary>
''' Each decoder adds its tags in a fixed order (Trip, Busy, Plant, Alarm, Control, OOS, Events,
''' Disturbance), which is not bit order, so output for the same byte is always the same.
''' </summary>
<Serializable()>
Public Class cdStatusByte
    Private Const STATUS_NEW_DIST As Byte = &H1
    Private Const STATUS_PLANT As Byte = &H2
    Private Const STATUS_CONTROL As Byte = &H4
    Private Const STATUS_BUSY As Byte = &H8
    Private Const STATUS_OOS As Byte = &H10
    Private Const STATUS_EVENT As Byte = &H20
    Private Const STATUS_ALARM As Byte = &H40
    Private Const STATUS_TRIP As Byte = &H80

    ''' <summary>
    ''' For &amp;H88 this returns "   'Trip'   'Busy'"; a zero byte gives an empty string.
    ''' </summary>
    Public Function Decode_as_text(ByVal pStatus_byte As Byte) As String
        Decode_as_text = String.Empty
        If (pStatus_byte And STATUS_TRIP) Then
            Decode_as_text = "   'Trip'"
        End If
        If (pStatus_byte And STATUS_BUSY) Then
            Decode_as_text = Decode_as_text & "   'Busy'"
        End If
        If (pStatus_byte And STATUS_PLANT) Then
            Decode_as_text = Decode_as_text & "   'Plant'"
        End If
        If (pStatus_byte And STATUS_ALARM) Then
            Decode_as_text = Decode_as_text & "   'Alarm'"
        End If
        If (pStatus_byte And STATUS_CONTROL) Then
            Decode_as_text = Decode_as_text & "   'Control'"
        End If
        If (pStatus_byte And STATUS_OOS) Then
            Decode_as_text = Decode_as_text & "   'OOS'"
        End If
        If (pStatus_byte And STATUS_EVENT) Then
            Decode_as_text = Decode_as_text & "   'Events'"
        End If
        If (pStatus_byte And STATUS_NEW_DIST) Then
            Decode_as_text = Decode_as_text & "   'Disturbance'"
        End If
    End Function

    ''' <summary>
    ''' Same tag order as Decode_as_text, one letter per flag, so &amp;H88 gives "TB".
    ''' </summary>
    Public Function Decode_as_short_text(ByVal pStatus_byte As Byte) As String
        Decode_as_short_text = String.Empty
        If (pStatus_byte And STATUS_TRIP) Then
            Decode_as_short_text = "T"
        End If
        If (pStatus_byte And STATUS_BUSY) Then
            Decode_as_short_text = Decode_as_short_text & "B"
        End If
        If (pStatus_byte And STATUS_PLANT) Then
            Decode_as_short_text = Decode_as_short_text & "P"
        End If
        If (pStatus_byte And STATUS_ALARM) Then
            Decode_as_short_text = Decode_as_short_text & "A"
        End If
        If (pStatus_byte And STATUS_CONTROL) Then
            Decode_as_short_text = Decode_as_short_text & "C"
        End If
        If (pStatus_byte And STATUS_OOS) Then
            Decode_as_short_text = Decode_as_short_text & "O"
        End If
        If (pStatus_byte And STATUS_EVENT) Then
            Decode_as_short_text = Decode_as_short_text & "E"
        End If
        If (pStatus_byte And STATUS_NEW_DIST) Then
            Decode_as_short_text = Decode_as_short_text & "D"
        End If
    End Function

    'Decoding functions for Event and D&R flags
    Public Function Decode_event_flag(ByVal pStatus_byte As Byte) As Boolean
        ' Any nonzero masked result converts to True.
        Return (pStatus_byte And STATUS_EVENT)
    End Function

    Public Function Decode_dr_flag(ByVal pStatus_byte As Byte) As Boolean
        Return (pStatus_byte And STATUS_NEW_DIST)
    End Function


End Class

''' <summary>
''' Column is the high byte and row the low byte of the packed reference; ceCellReference builds
''' the same layout.
''' </summary>
<Serializable()>
Public Class cdCell_reference
    Public Function Decode_column_reference(ByVal Courier_value() As Byte) As Byte
        Return Courier_value(3)
    End Function

    Public Function Decode_row_reference(ByVal Courier_value() As Byte) As Byte
        Return Courier_value(2)
    End Function

    ''' <summary>
    ''' Column 2, row 5 gives (2 &lt;&lt; 8) + 5 = 517 (&amp;H0205).
    ''' </summary>
    Public Function Decode_cell_reference(ByVal Courier_value() As Byte) As Integer
        Return (CInt(Me.Decode_column_reference(Courier_value)) << 8) + Me.Decode_row_reference(Courier_value)
    End Function
End Class

''' <summary>
''' Turns a raw Courier value (type byte, length byte, data bytes) into a .NET value chosen by
''' the type byte.
''' </summary>
<Serializable()>
Public Class cdStdValue
    'Offset of the data type in the Courier message
    Private Const TYPE_OFFSET As Integer = 0
    'Offset of the length in the Courier message
    Private Const LENGTH_OFFSET As Integer = 1
    'Offset of the first byte in the Courier message
    Private Const DATA_OFFSET As Integer = 2

    ''' <summary>
    ''' The index of each unit is the unit byte of a Courier number; the list must stay in the
    ''' same order as in ceStdValue.
    ''' </summary>
    Private mCourier_units(-1) As String

    Public Sub New()
        mCourier_units = {"A", "V", "Deg", "Ohms", "W", "VA", "VAr", _
        "m", "s", ":1", "C", "Hz", "%", "PU", "A2", "", _
        "Wh", "VAh", "VArh", "mins", "S", "V/Hz", "Hz/s", _
        "mi", "ft", "in", "hr", "d", "J", "A2s", "m/s", "rev/s", _
        "K", "F", "F", "V/s", "wks", "mths", "yrs"}

        'The ordering of the above strings must be as per section 6.31 of 20-P11....
        'Note that "" in the above list corresponds to the Courier value null array...
    End Sub

    ''' <summary>
    ''' Returns Nothing for Nothing, the &amp;HFF,&amp;H00 null marker or an empty array, and
    ''' throws for any type code not listed below.
    ''' </summary>
    Public Function Decode_value(ByRef Courier_value() As Byte) As Object
        Dim Decoded_value As Object = Nothing
        Dim Valid_data As New cdNull_values

        'Check for the special null value...
        If Valid_data.Is_null_value(Courier_value) Then
            Return Nothing
        End If

        ' An empty array passes the null check, because that only inspects arrays of two or
        ' more bytes, so it is rejected here.
        If Courier_value.Length < 1 Then
            Return Nothing
        End If

        Dim Data_type As Byte = Courier_value(TYPE_OFFSET)

        Select Case Data_type
            Case cdTypes.TYPE_ASCII_TEXT
                Decoded_value = Decode_ASCII_text(Courier_value)
            Case cdTypes.TYPE_ASCII_PASSWORD
                Decoded_value = Decode_ASCII_text(Courier_value)
            Case cdTypes.TYPE_ENCRYTPED_PASSWORD
                Decoded_value = Decode_ASCII_text(Courier_value)
            Case cdTypes.TYPE_BINARY_FLAGS
                Decoded_value = Decode_binary_flags(Courier_value)
            Case cdTypes.TYPE_UNSIGNED_INT
                Decoded_value = Decode_unsigned_integer(Courier_value)
            Case cdTypes.TYPE_SIGNED_INT
                Decoded_value = Decode_signed_integer(Courier_value)
            Case cdTypes.TYPE_COURIER_NUMBER
                Decoded_value = Decode_Courier_number(Courier_value)
            Case cdTypes.TYPE_DATE_TIME
                Decoded_value = Decode_Date_and_time(Courier_value)
            Case cdTypes.TYPE_MENU_REF
                Decoded_value = Decode_menu_location(Courier_value)
            ' An indexed string comes back as its numeric index, not as text.
            Case cdTypes.TYPE_INDEXED_STRING
                Decoded_value = Decode_unsigned_integer(Courier_value)
            Case cdTypes.TYPE_IFOREIGN_DATA
                Decoded_value = Decode_Foreign_Data(Courier_value)
            Case Else
                Throw New System.Exception("cdStdValue::Decode_value() was passed unsupported Courier type 0x" & Hex(Data_type) & "...")
        End Select

        Return Decoded_value
    End Function

    Public Function Get_Courier_data_type(ByVal Courier_data() As Byte) As Byte
        Return Courier_data(TYPE_OFFSET)
    End Function

    Public Function Get_Courier_data_length(ByVal Courier_data() As Byte) As Byte
        Return Courier_data(LENGTH_OFFSET)
    End Function

    ''' <summary>
    ''' Walks the data from the last byte back to the first and prepends each character, so the
    ''' result keeps the byte order.
    ''' </summary>
    Private Function Decode_ASCII_text(ByRef Courier_value() As Byte) As String
        Dim Char_Set As New cdCharSet
        Dim Num_remaing As Integer
        Dim Decoded_value As String = String.Empty
        Dim [cChar] As Char

        'The length of the value is a the second byte of the Courier string...
        Num_remaing = Courier_value(LENGTH_OFFSET)

        Do While Num_remaing > 0
            Num_remaing -= 1
            'Jump to the end of the byte list, and process the byte which makes up the current character...
            [cChar] = Char_Set.Convert_Courier_character(Courier_value((Num_remaing) + DATA_OFFSET))
            'Cool - .NET seems to handle the reversed string order...
            'As I now understand Courier data is in little-endian format...
            Decoded_value = [cChar].ToString & Decoded_value
        Loop

        Return Decoded_value
    End Function

    ''' <summary>
    ''' Same layout as ASCII text, but every byte maps straight to the Unicode code point of the
    ''' same value.
    ''' </summary>
    Private Function Decode_Foreign_Data(ByRef Courier_value() As Byte) As String
        Dim Char_Set As New cdCharSet
        Dim Num_remaing As Integer
        Dim Decoded_value As String = String.Empty
        Dim [cChar] As Char

        'The length of the value is a the second byte of the Courier string...
        Num_remaing = Courier_value(LENGTH_OFFSET)

        Do While Num_remaing > 0
            Num_remaing -= 1
            'Jump to the end of the byte list, and process the byte which makes up the current character...
            [cChar] = Char_Set.Convert_Courier_Foreign(Courier_value((Num_remaing) + DATA_OFFSET))
            'Cool - .NET seems to handle the reversed string order...
            'As I now understand Courier data is in little-endian format...
            Decoded_value = [cChar].ToString & Decoded_value
        Loop

        Return Decoded_value
    End Function

    ''' <summary>
    ''' Little-endian: the data byte at offset 2 is the least significant. {&amp;H24, 2,
    ''' &amp;H34, &amp;H12} gives &amp;H1234 = 4660.
    ''' </summary>
    Private Function Decode_unsigned_integer(ByRef Courier_value() As Byte) As UInteger
        Dim Value_counter As Integer
        Dim Shift_value As UInteger
        Dim Decoded_value As UInteger = 0

        'The length of the value is a the second byte of the Courier string...
        Value_counter = Courier_value(LENGTH_OFFSET)

        Do While Value_counter > 0
            Value_counter -= 1

            Shift_value = IIf(Value_counter > 0, (1 << (Value_counter * 8)), 1)

            'With courier data, most significant bit correpsonded to the byte with the smallest index in the array,
            'So we process the array from the tail of the array down to array +2
            'No we don't - reversing the order goes against what I believe happens,
            'See the interpretation of leds in the e_led_state_value array in the 3030 MMI in IEC_Led_Handler.vb 

            'Shift the current bit into the appropriate place in the result, and add...
            Decoded_value += Courier_value((Value_counter) + DATA_OFFSET) * Shift_value

        Loop

        'Convert to an unsigned integer... 
        Return Decoded_value
    End Function

    ''' <summary>
    ''' Reads the value as two's complement with the top bit of the last (most significant) data
    ''' byte as sign.
    ''' </summary>
    Private Function Decode_signed_integer(ByRef Courier_value() As Byte) As Long
        'Buffer for the returned value and indexing variable...
        Dim Decoded_value As Long = 0
        Dim decoded_block As New UInteger
        Dim working_size As New Integer
        Dim is_negative As New Boolean

        'Get the most significant bit, just to test if this value is signed or unsigned...
        is_negative = IIf(Courier_value(DATA_OFFSET + (Courier_value(LENGTH_OFFSET) - 1)) And &H80, True, False)

        Dim Decoded() As Byte = Nothing

        'Get a working copy of the input data. If the number is negative,
        'reverse all the bits so we get a positive number...
        ReDim Preserve Decoded(Courier_value.Length - 1)
        Decoded(TYPE_OFFSET) = Courier_value(TYPE_OFFSET)
        Decoded(LENGTH_OFFSET) = Courier_value(LENGTH_OFFSET)
        If is_negative Then
            For working_size = DATA_OFFSET To DATA_OFFSET + (Courier_value(LENGTH_OFFSET) - 1)
                Decoded(working_size) = Not (Courier_value(working_size))
            Next
        Else
            For working_size = DATA_OFFSET To DATA_OFFSET + (Courier_value(LENGTH_OFFSET) - 1)
                Decoded(working_size) = Courier_value(working_size)
            Next
        End If

        'Use the already availabel decode code for positive unsigned values...
        decoded_block = Decode_unsigned_integer(Decoded)

        If is_negative Then
            'Just convert to a long...
            Decoded_value = -CType(decoded_block, Long) - 1
        Else
            Decoded_value = decoded_block
        End If

        Return Decoded_value

    End Function

    Private Function Decode_binary_flags(ByRef Courier_value() As Byte) As UInteger
        'With respect to numerical conversion, DO exectly the same as for UNSIGNED INTEGERS...
        'This should return a set of bytes whose shape can be interpreted as required...
        Return Decode_unsigned_integer(Courier_value)
    End Function

    ''' <summary>
    ''' Returns {value As Double, unit As String}: value = mantissa * 10^(byte 4 - &amp;H7E),
    ''' with a 15-bit mantissa in bytes 2 and 3 and the sign in bit 7 of byte 3.
    ''' </summary>
    Private Function Decode_Courier_number(ByRef Courier_value() As Byte) As ArrayList
        Dim Decoded_value As New ArrayList()

        'First, compute the unit for the multiplier...
        Dim Multiplier As Integer
        Dim Mantissa As Double

        'Multiplier...
        Multiplier = (Courier_value(4) - &H7EI)

        'Mantissa...
        Mantissa = (((Courier_value(3) And &H7FI) << 8) + (Courier_value(2))) * Math.Pow(10, Multiplier)
        'Add the final bit of data...
        Mantissa *= IIf(Courier_value(3) And &H80I, -1, 1)

        'Finally, add the decoded value to the reutrn value...
        Decoded_value.Add(Mantissa)
        ' A unit byte beyond the end of the table throws IndexOutOfRangeException.
        Decoded_value.Add(mCourier_units(Courier_value(5)))

        Return Decoded_value
    End Function

    ''' <summary>
    ''' Returns {day, month, year byte} and {hours, minutes, seconds, milliseconds}, whatever
    ''' the array names say.
    ''' </summary>
    Private Function Decode_Date_and_time(ByRef Courier_value() As Byte) As ArrayList
        Dim Month_day_year(2) As Integer
        Dim ms_min_hr_dy_mnth(3) As Integer
        Dim Decoded_Values As New ArrayList

        'Decode milliseconds and seconds, minutes, hours, day, month
        ms_min_hr_dy_mnth(3) = ((CInt(Courier_value(3)) << 8)) + ((Courier_value(2)))
        ' For values up to 999 plain integer division also gives 0, so the IIf does not change
        ' the result.
        ms_min_hr_dy_mnth(2) = IIf(ms_min_hr_dy_mnth(3) > 999, ms_min_hr_dy_mnth(3) \ 1000, 0)
        ms_min_hr_dy_mnth(3) = ms_min_hr_dy_mnth(3) Mod 1000
        ms_min_hr_dy_mnth(1) = (Courier_value(4) And &H3FI)
        ' The mask drops bit 7 of the hour byte, which ceDateTime uses for the summer-time
        ' flag.
        ms_min_hr_dy_mnth(0) = (Courier_value(5) And &H1F)

        'Decode day of month, day of week, month, year...
        Month_day_year(0) = (Courier_value(6) And &H1F)
        Month_day_year(1) = (Courier_value(7) And &HFI)
        ' The year byte is returned raw; ceDateTime writes it as the year minus 2000.
        Month_day_year(2) = (Courier_value(8))

        Decoded_Values.Add(Month_day_year)
        Decoded_Values.Add(ms_min_hr_dy_mnth)

        Return Decoded_Values
    End Function

    Private Function Decode_menu_location(ByRef Courier_value() As Byte) As UInteger
        'With respect to numerical conversion, DO exectly the same as for UNSIGNED INTEGERS...
        'This should return a set of bytes whose shape can be interpreted as required...
        Return Decode_unsigned_integer(Courier_value)
    End Function
End Class

''' <summary>
''' Maps Courier text bytes to Unicode characters. Bytes up to &amp;H7E are taken as ASCII;
''' higher ones index the table.
''' </summary>
<Serializable()>
Public Class cdCharSet
    'Corresponds to page 162 of 20-P11_06_02 "Text set supported by device with coursier 2 point 1"
    Private mCourier_chars(-1) As Char

    ''' <summary>
    ''' Position in this table is the byte value minus &amp;H7F, so &amp;H7F gives "À". The
    ''' table in ceStdValue must keep the same order, or encoding will not match decoding.
    ''' </summary>
    Public Sub New()
        'Initialise the courier character set conversion array....
        mCourier_chars = {"À", "Á", "Ä", "Ç", "È", "É", "Ê", "Ë", "Î", "Ï", "Ñ", "Ô", "Ö", "Ù", "Û", "Ü", "ß", _
                          "à", "á", "ä", "ç", "è", "é", "ê", "ë", "î", "ï", "ñ", "ô", "ö", "ù", "û", "ü", "Í", "Ó", "í", "ó", "Å", "å", _
                          "Ø", "ø", "ã", "õ", "Č", "č", "Ď", "ď", "Ě", "ě", "Ň", "ň", "Ř", "ř", "Š", "š", "Ť", "ť", "Ú", "ú", "Ŭ", "ů", _
                          "Ý", "ý", "Ž", "ž", "Ą", "Ć", "Ę", "Ł", "Ń", "Ś", "Ź", "Ż", "ą", "ć", "ę", "ł", "ń", "ś", "ź", "ż", "Б", "Г", _
                          "Д", "Ж", "З", "И", "Й", "Л", "П", "Ф", "Ц", "Ч", "Ш", "Щ", "Ъ", "Ы", "Э", "Ю", "Я", "Â", "â", "Ş", "ş", "ι", _
                          "İ", "Ğ", "ğ", "º", "µ", "Ω", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", _
                          " ", " ", " ", " ", " ", " "}
    End Sub

    Public Overridable Function Convert_Courier_character(ByVal cCharacter As Byte) As Char
        If cCharacter > &H7EI Then
            'cCharacter is in courier character set, so use our courier to Unicode array routines...
            Return (mCourier_chars(cCharacter - &H7FI))
        Else
            Return (ChrW(cCharacter))
        End If
    End Function

    Public Overridable Function Convert_Courier_character(ByVal cCharacter As Char) As Char
        Dim Numeric_char As Byte

        ' Convert.ToByte throws OverflowException when Asc returns a value outside 0 to 255.
        Numeric_char = Convert.ToByte(Asc(cCharacter))
        Return (Convert_Courier_character(Numeric_char))
    End Function

    ''' <summary>
    ''' Converts character by character, so the result has the same length as the input.
    ''' </summary>
    Public Overridable Function Convert_Courier_string(ByVal Courier_string As String) As String
        Dim cText_array As Char() = Courier_string.ToCharArray()
        Dim Return_text As String = String.Empty
        Dim iText As Integer

        For iText = 0 To cText_array.Length - 1
            cText_array(iText) = Me.Convert_Courier_character(cText_array(iText))
        Next iText

        Return New String(cText_array)
    End Function

    Public Overridable Function Convert_Courier_Foreign(ByVal cCharacter As Byte) As Char
        Return (ChrW(cCharacter))
    End Function
End Class

<Serializable()>
Public Class cdBinary_flags
    'Offset of the data type in the Courier message
    Private Const TYPE_OFFSET As Integer = 0
    'Offset of the length in the Courier message
    Private Const LENGTH_OFFSET As Integer = 1
    'Offset of the first byte in the Courier message
    Private Const DATA_OFFSET As Integer = 2

    ''' <summary>
    ''' &amp;H20 is the same code as cdTypes.TYPE_BINARY_FLAGS.
    ''' </summary>
    Public Function Is_binary_flag_data(ByVal Courier_data() As Byte) As Boolean
        Return (IIf(Courier_data(TYPE_OFFSET) = &H20I, True, False))
    End Function

    ''' <summary>
    ''' Flag_number counts from 1: flag 1 tests bit 0 (the least significant) and flag 32 tests
    ''' bit 31.
    ''' </summary>
    Public Function Get_flag_state(ByVal Courier_data() As Byte, ByVal Flag_number As Integer) As Boolean
        Dim cStdDataType As New cdStdValue
        Dim storageVal As UInteger
        Dim Flag_mask As UInteger

        'Create bit mask with bit set according to the flag bit to be examined...
        Flag_mask = (1UI << CUInt(Flag_number - 1))
        'Get the (whole) stored UINT value...
        storageVal = cStdDataType.Decode_value(Courier_data)

        'Test if flag named bit is set/If zero, return false otherwise return true...
        Return (IIf((storageVal And Flag_mask) = 0, False, True))
    End Function
End Class

'20080519 ID 001.004 Moved class here from cdStdValue
'20080529 ID 001.007 added test for nullptr passed in
<Serializable()>
Public Class cdNull_values
    ''' <summary>
    ''' Nothing counts as null. Otherwise only the two-byte marker &amp;HFF, &amp;H00 at the
    ''' start counts; shorter arrays are never null.
    ''' </summary>
    Public Function Is_null_value(ByVal Courier_data() As Byte) As Boolean
        Dim Result As Boolean

        If Courier_data Is Nothing Then
            'There is no data to check
            Result = True
        ElseIf (Courier_data.Length >= 2) Then
            Result = ((Courier_data(0) = &HFF) AndAlso (Courier_data(1) = &H0)) 'Check for the null value.
        Else
            Result = False
        End If

        Return Result
    End Function
End Class
