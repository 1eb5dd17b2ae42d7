' Builds Courier data messages from .NET values, each as a byte array with the data type in byte
' 0, the data length in byte 1 and the data from byte 2 on. ceStdValue.Encode_value chooses an
' encoder from the type code, and the private encoders fill the array. Text goes through a
' character table and Courier numbers through a unit table, and both tables match the ones
' cdCharSet and cdStdValue use to decode. cePassword builds plain and encrypted password messages,
' ceDateTime builds the date/time value and ceCellReference packs a column and row into one
' integer. The only state is the pair of lookup tables each ceStdValue fills in its constructor.
Imports C32CSLib, Microsoft.VisualBasic.ApplicationServices

''' <summary>
''' Holds the header layout and the type codes shared by the encoders that inherit from it;
''' ceCellReference does not inherit it.
''' </summary>
Public MustInherit Class ceStandard
    'Offset of the data type in the Courier message
    Protected Const TYPE_OFFSET As Integer = 0
    'Offset of the length in the Courier message
    Protected Const LENGTH_OFFSET As Integer = 1
    'Offset of the first byte in the Courier message
    Protected Const DATA_OFFSET As Integer = 2

    ''' <summary>
    ''' These codes have the same values as cdTypes.TYPE_ASCII_PASSWORD, TYPE_DATE_TIME,
    ''' TYPE_IFOREIGN_DATA and TYPE_ENCRYTPED_PASSWORD, so either name can be used in a Select Case.
    ''' </summary>
    Protected Const DT_ASCII_PW As Byte = &H1C
    Protected Const DT_DATE_TIME As Byte = &H3C
    Protected Const DT_IFOREIGN_DATA As Byte = &H64
    Protected Const DT_ASCII_ENCRYPT_PW As Byte = &H6C
End Class

Public Class ceStdValue
    Inherits ceStandard

    ''' <summary>
    ''' The position of a unit string here is the byte stored in a Courier number. "F" appears
    ''' twice, and Array.IndexOf returns the first match, so encoding "F" always gives the lower
    ''' index.
    ''' </summary>
    Private mCourier_units(-1) As String
    ''' <summary>
    ''' Entry j encodes as byte j + &amp;H7F, the reverse of cdCharSet.Convert_Courier_character,
    ''' which subtracts &amp;H7F when decoding.
    ''' </summary>
    Private mCourier_chars(-1) As Char

    Public Sub New()
        'Initialise the courier character set conversion array....
        mCourier_chars = {"À", "Á", "Ä", "Ç", "È", "É", "Ê", "Ë", "Î", "Ï", "Ñ", "Ô", "Ö", "Ù", "Û", "Ü", "ß", _
                          "à", "á", "ä", "ç", "è", "é", "ê", "ë", "î", "ï", "ñ", "ô", "ö", "ù", "û", "ü", "Í", "Ó", "í", "ó", "Å", "å", _
                          "Ø", "ø", "ã", "õ", "Č", "č", "Ď", "ď", "Ě", "ě", "Ň", "ň", "Ř", "ř", "Š", "š", "Ť", "ť", "Ú", "ú", "Ŭ", "ů", _
                          "Ý", "ý", "Ž", "ž", "Ą", "Ć", "Ę", "Ł", "Ń", "Ś", "Ź", "Ż", "ą", "ć", "ę", "ł", "ń", "ś", "ź", "ż", "Б", "Г", _
                          "Д", "Ж", "З", "И", "Й", "Л", "П", "Ф", "Ц", "Ч", "Ш", "Щ", "Ъ", "Ы", "Э", "Ю", "Я", "Â", "â", "Ş", "ş", "ι", _
                          "İ", "Ğ", "ğ", "º", "µ", "Ω", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", " ", _
                          " ", " ", " ", " ", " ", " "}

        mCourier_units = {"A", "V", "Deg", "Ohms", "W", "VA", "VAr", _
                      "m", "s", ":1", "C", "Hz", "%", "PU", "A2", "", _
                      "Wh", "VAh", "VArh", "mins", "S", "V/Hz", "Hz/s", _
                      "mi", "ft", "in", "hr", "d", "J", "A2s", "m/s", "rev/s", _
                      "K", "F", "F", "V/s", "wks", "mths", "yrs"}

        'The ordering of the above strings must be as per section 6.31 of 20-P11....
        'Note that "" in the above list corresponds to the Courier value null array...
    End Sub

    ''' <summary>
    ''' Courier_value is passed as Object and converted when the chosen encoder is called: a String
    ''' for text, password and flags, an unsigned value for unsigned and indexed types, an Integer
    ''' for signed values and an ArrayList for Courier numbers. A Nothing value returns Nothing
    ''' before any type check.
    ''' </summary>
    Public Overridable Function Encode_value(ByVal Courier_Type As Byte, ByVal Courier_Length As Byte, ByVal Courier_value As Object) As Byte()
        Dim Encoded_value() As Byte = Nothing

        If Courier_value Is Nothing Then
            Return Nothing
        End If

        'Encode the value according to the supplied type
        Select Case Courier_Type
            ' DT_ASCII_PW and cdTypes.TYPE_ASCII_PASSWORD are both &H1C, so plain passwords take
            ' this branch.
            Case DT_ASCII_PW
                Encoded_value = Me.Encode_ASCII_Password(Courier_Type, Courier_Length, Courier_value)
            Case cdTypes.TYPE_ASCII_TEXT
                Encoded_value = Me.Encode_ASCII_text(Courier_Type, Courier_Length, Courier_value)
            Case cdTypes.TYPE_BINARY_FLAGS
                Encoded_value = Me.Encode_binary_flags(Courier_Type, Courier_Length, Courier_value)
            Case cdTypes.TYPE_UNSIGNED_INT
                Encoded_value = Me.Encode_unsigned_integer(Courier_Type, Courier_Length, Courier_value)
            Case cdTypes.TYPE_SIGNED_INT
                Encoded_value = Me.Encode_signed_integer(Courier_Type, Courier_Length, Courier_value)
            Case cdTypes.TYPE_COURIER_NUMBER
                Encoded_value = Me.Encode_Courier_number(Courier_Type, Courier_Length, Courier_value)
            Case cdTypes.TYPE_INDEXED_STRING
                Encoded_value = Me.Encode_indexed_string(Courier_Type, Courier_Length, Courier_value)
            ' Date/time, menu reference and foreign data are not handled here, so those types end
            ' up in this exception.
            Case Else
                Throw New System.Exception("ceStdValue::Encode_value() was passed unsupported Courier type 0x" & Hex(Courier_Type) & "...")
        End Select

        Return Encoded_value
    End Function

    ''' <summary>
    ''' Reuses the type and length from an existing encoded value (bytes 0 and 1), so the array must
    ''' hold at least two bytes.
    ''' </summary>
    Public Overridable Function Encode_value(ByVal Old_Courier_data() As Byte, ByVal Courier_value As Object) As Byte()
        Return Me.Encode_value(Old_Courier_data(0), Old_Courier_data(1), Courier_value)
    End Function

    Private Function Encode_ASCII_text(ByVal Courier_Type As Byte, ByVal Courier_Length As Byte, ByVal Courier_value As String) As Byte()
        Dim Encoded_value() As Byte = Nothing
        Dim cCharString() As Char = Courier_value.ToCharArray()
        Dim iChar As Byte
        Dim boConverted_OK As Boolean

        ' Gives an array of Courier_Length + 2 bytes. Positions the loop never writes stay zero.
        ReDim Encoded_value(Courier_Length + DATA_OFFSET - 1)
        Encoded_value(TYPE_OFFSET) = Courier_Type
        Encoded_value(LENGTH_OFFSET) = Courier_Length

        Try
            For iChar = 0 To Courier_Length - 1
                boConverted_OK = False
                'If the character if out of the low-order ASCII range, test if it is a special
                'Courier character...
                If (cCharString(iChar) > "~"c) Then
                    'See if its a special character...
                    For j_index As Integer = 0 To mCourier_chars.Length - 1
                        If (mCourier_chars(j_index) = cCharString(iChar)) Then
                            ' Example: "Ä" is entry 2, so it is stored as &H81.
                            Encoded_value(DATA_OFFSET + iChar) = j_index + &H7F
                            boConverted_OK = True
                            Exit For
                        End If
                    Next
                End If

                If Not boConverted_OK Then
                    ' Asc converts through the current code page. A character whose code does not
                    ' fit in a byte causes an OverflowException when it is stored.
                    Encoded_value(DATA_OFFSET + iChar) = Asc(cCharString(iChar))
                End If
            Next iChar
        Catch ex As OverflowException
            Throw
        Catch ex As Exception

        End Try

        Return Encoded_value
    End Function

    Private Function Encode_ASCII_Password(ByVal Courier_Type As Byte, ByVal Courier_Length As Byte, ByVal Courier_value As String) As Byte()
        Return Me.Encode_ASCII_text(Courier_Type, Courier_Length, Courier_value)
    End Function

    Private Function Encode_unsigned_integer(ByVal Courier_Type As Byte, ByVal Courier_Length As Byte, ByVal Courier_value As UInteger) As Byte()
        Dim iLength_index As Integer = 0
        Dim Encoded_value() As Byte = Nothing

        ReDim Encoded_value(Courier_Length + DATA_OFFSET - 1)
        Encoded_value(TYPE_OFFSET) = Courier_Type
        Encoded_value(LENGTH_OFFSET) = Courier_Length

        ' Writes the bytes least significant first. Example: &H1234 with length 2 gives data bytes
        ' &H34, &H12.
        Do While iLength_index < Courier_Length
            Encoded_value(DATA_OFFSET + iLength_index) = (Courier_value >> (iLength_index * 8)) And &HFFUI
            iLength_index += 1
        Loop

        Return Encoded_value
    End Function

    Private Function Encode_signed_integer(ByVal Courier_Type As Byte, ByVal Courier_Length As Byte, ByVal Courier_value As Integer) As Byte()
        Dim iLength_index As Integer = 0
        Dim Encoded_value() As Byte = Nothing

        ReDim Encoded_value(Courier_Length + DATA_OFFSET - 1)
        Encoded_value(TYPE_OFFSET) = Courier_Type
        Encoded_value(LENGTH_OFFSET) = Courier_Length

        ' The >> on an Integer is arithmetic, so negative values fill with &HFF. Example: -2 with
        ' length 2 gives &HFE, &HFF.
        Do While iLength_index < Courier_Length
            Encoded_value(DATA_OFFSET + iLength_index) = (Courier_value >> (iLength_index * 8)) And &HFFI
            iLength_index += 1
        Loop

        Return Encoded_value
    End Function

    Private Function Encode_indexed_string(ByVal Courier_Type As Byte, ByVal Courier_Length As Byte, ByVal Courier_value As UInteger) As Byte()
        Return Me.Encode_unsigned_integer(Courier_Type, Courier_Length, Courier_value)
    End Function

    Private Function Encode_binary_flags(ByVal Courier_Type As Byte, ByVal Courier_Length As Byte, ByVal Courier_value As String) As Byte()
        Dim cFlag_string() As Char = Courier_value.ToCharArray
        Dim Flags As UInteger = 0
        Dim iChar As Integer

        ' The last character becomes bit 0, and each character further left is one bit higher.
        ' Example: "101" gives 4 + 1 = 5.
        For iChar = 0 To cFlag_string.GetUpperBound(0)
            'For courier bit 1 is the leftmost character in the string
            'So if the character is a '1' then set the bit SHIFT bits from the LSB...
            If cFlag_string(iChar) = "1"c Then
                Flags += 1UI << (cFlag_string.GetUpperBound(0) - iChar)
            End If
        Next

        Return Me.Encode_unsigned_integer(Courier_Type, Courier_Length, Flags)
    End Function

    Private Function Encode_Courier_number(ByVal Courier_Type As Byte, ByVal Courier_Length As Byte, ByVal Courier_value As ArrayList) As Byte()
        Dim Mantisa_positive As Int64
        Dim Mantisa_negative As Int64
        Dim Encoded_value(-1) As Byte
        Dim Multiplier As Byte


        ' Courier_value(0) is the numeric value and Courier_value(1) the unit string. Zero
        ' bypasses Log10, which would give negative infinity, and encodes as exponent byte &H7E
        ' with zero digits.
        If CDbl(Courier_value(0)) = 0 Then
            Mantisa_negative = 0
            Mantisa_positive = 0
        Else
            Dim Courier_type_results As Double = Math.Abs(CDbl(Courier_value(0)))
            Multiplier = IIf(CDbl(Courier_value(0)) < 0.0, &H80, &H0)
            ' Chooses a power of ten that scales the magnitude into four digits (1000 to 9999, or
            ' 10000 after rounding). Mantisa_positive ends up holding that power and
            ' Mantisa_negative the scaled digits. Example: 123.4 gives power -1 and digits 1234.
            Dim Temp_multiplier As Double = Math.Floor(Math.Log10(Courier_type_results)) - 3
            Mantisa_positive = Math.Floor(Temp_multiplier + 0.50)
            Mantisa_negative = Math.Floor(0.5 + Courier_type_results * Math.Pow(10, -Temp_multiplier))
        End If

        ' The fixed indices 2 to 5 below need Courier_Length to be at least 4.
        ReDim Encoded_value(Courier_Length + 1)

        Encoded_value(0) = Courier_Type
        Encoded_value(1) = Courier_Length

        Encoded_value(2) = Mantisa_negative And &HFFI
        ' Keeps 15 bits of digits and puts the sign in bit 7 of byte 3. Example: 1234 gives byte 2
        ' = &HD2 and byte 3 = &H04, or &H84 if the value is negative.
        Encoded_value(3) = ((Mantisa_negative >> 8) And &H7F) Or Multiplier
        ' The power is stored offset by &H7E, so -1 is stored as &H7D. The decoder subtracts &H7E
        ' to recover it.
        Encoded_value(4) = Mantisa_positive + &H7E
        ' A unit not found in the table makes IndexOf return -1, which overflows when stored in a
        ' byte.
        Encoded_value(5) = Array.IndexOf(mCourier_units, Courier_value(1))

        Return Encoded_value
    End Function
End Class

Public Class cePassword
    Inherits ceStandard

    Public Overridable Function Encode_password(ByVal Password As String) As Byte()
        Return Me.Encode_courier_password(Password.ToCharArray())
    End Function

    Public Overridable Function Encode_password(ByVal Password() As Char) As Byte()
        Return Me.Encode_courier_password(Password)
    End Function

    Private Function Encode_courier_password(ByVal Password() As Char) As Byte()
        Dim Courier_password() As Byte = New Byte() {}
        Dim iChar As Integer

        ' Password.Length + 2 bytes: the header plus one byte per character. More than 255
        ' characters, or a character code above 255, overflows the CByte conversions.
        ReDim Courier_password(Password.Length + 1)

        Courier_password(TYPE_OFFSET) = DT_ASCII_PW
        Courier_password(LENGTH_OFFSET) = Password.Length

        For iChar = 0 To Password.Length - 1
            Courier_password(DATA_OFFSET + iChar) = CByte(AscW(Password(iChar)))
        Next

        Return Courier_password
    End Function

    ''' <summary>
    ''' Runs 32 rounds that mix the two 32-bit halves of value with the four key words, and writes
    ''' the result back into value. The work is done in UInt64 and each half is masked to 32 bits.
    ''' Only the low 32 bits of each sum affect the masked result, so sum itself can grow without a
    ''' mask.
    ''' </summary>
    Private Sub EncryptPassword(ByRef value() As UInt32, ByRef key() As UInt32)
        Dim v0, v1, sum, i As UInt64
        Dim delta As UInt64 = &H9E3779B9UL
        Dim k0, k1, k2, k3 As UInt64

        v0 = CType(value(0), UInt64)
        v1 = CType(value(1), UInt64)
        sum = &H0
        k0 = key(0)
        k1 = key(1)
        k2 = key(2)
        k3 = key(3)
        For i = &H0 To &H1F
            sum = (sum + delta)
            v0 = (v0 + ((((v1 << 4) + k0) Xor (v1 + sum)) Xor ((v1 >> 5) + k1))) And 4294967295UL
            v1 = (v1 + ((((v0 << 4) + k2) Xor (v0 + sum)) Xor ((v0 >> 5) + k3))) And 4294967295UL
        Next
        value(0) = CType(v0, UInt32)
        value(1) = CType(v1, UInt32)
    End Sub

    Public Function Encode_encrypted_password(ByVal Password() As Char, ByVal RelayEncryptionKey() As Char) As Byte()


        Dim Courier_password(9) As Byte


        Dim StringAsByteArray(16) As Byte
        Dim CourierStringAsUint32(1) As UInt32
        Dim CourierKeyAsUint32(3) As UInt32
        Dim PasswordAsString As String
        Dim KeyAsString As String

        PasswordAsString = New String(Password)
        ' The password is padded with spaces to at least 8 characters. Only the first 8 UTF-8
        ' bytes are used, so longer passwords and multi-byte characters are cut at that point.
        PasswordAsString = PasswordAsString.PadRight(8)

        StringAsByteArray = System.Text.Encoding.UTF8.GetBytes(PasswordAsString)
        ' Packs the bytes least significant first. Example: bytes 1, 2, 3, 4 give &H04030201.
        CourierStringAsUint32(0) = CType(StringAsByteArray(0) + StringAsByteArray(1) * 256UI + StringAsByteArray(2) * 65536UI + StringAsByteArray(3) * 16777216UI, UInt32)
        CourierStringAsUint32(1) = CType(StringAsByteArray(4) + StringAsByteArray(5) * 256UI + StringAsByteArray(6) * 65536UI + StringAsByteArray(7) * 16777216UI, UInt32)

        KeyAsString = New String(RelayEncryptionKey)
        ' The key is padded the same way to 16 characters, and its first 16 UTF-8 bytes become the
        ' four key words.
        KeyAsString = KeyAsString.PadRight(16)

        StringAsByteArray = System.Text.Encoding.UTF8.GetBytes(KeyAsString)
        CourierKeyAsUint32(0) = CType(StringAsByteArray(0) + StringAsByteArray(1) * 256UI + StringAsByteArray(2) * 65536UI + StringAsByteArray(3) * 16777216UI, UInt32)
        CourierKeyAsUint32(1) = CType(StringAsByteArray(4) + StringAsByteArray(5) * 256UI + StringAsByteArray(6) * 65536UI + StringAsByteArray(7) * 16777216UI, UInt32)
        CourierKeyAsUint32(2) = CType(StringAsByteArray(8) + StringAsByteArray(9) * 256UI + StringAsByteArray(10) * 65536UI + StringAsByteArray(11) * 16777216UI, UInt32)
        CourierKeyAsUint32(3) = CType(StringAsByteArray(12) + StringAsByteArray(13) * 256UI + StringAsByteArray(14) * 65536UI + StringAsByteArray(15) * 16777216UI, UInt32)


        EncryptPassword(CourierStringAsUint32, CourierKeyAsUint32)


        Courier_password(0) = cdTypes.TYPE_ENCRYTPED_PASSWORD
        ' The result is always 10 bytes: the type code, a length of 8, then both encrypted words
        ' least significant byte first.
        Courier_password(1) = 8
        Courier_password(2) = CType(CourierStringAsUint32(0) And 255, Byte)
        Courier_password(3) = CType((CourierStringAsUint32(0) >> 8) And 255, Byte)
        Courier_password(4) = CType((CourierStringAsUint32(0) >> 16) And 255, Byte)
        Courier_password(5) = CType((CourierStringAsUint32(0) >> 24) And 255, Byte)
        Courier_password(6) = CType(CourierStringAsUint32(1) And 255, Byte)
        Courier_password(7) = CType((CourierStringAsUint32(1) >> 8) And 255, Byte)
        Courier_password(8) = CType((CourierStringAsUint32(1) >> 16) And 255, Byte)
        Courier_password(9) = CType((CourierStringAsUint32(1) >> 24) And 255, Byte)

        Return Courier_password
    End Function
End Class

Public Class ceDateTime
    Inherits ceStandard

    Public Overridable Function Encode_DateTime(ByVal The_date As Date, ByVal Summer_time As Boolean) As Byte()
        Dim Courier_data_and_time(8) As Byte
        Dim Local_time As Integer
        ' Bit 7 of the hour byte carries the summer-time flag.
        Dim Result_hour_DST As Byte = IIf(Summer_time, &H80, &H0)

        Courier_data_and_time(TYPE_OFFSET) = DT_DATE_TIME
        Courier_data_and_time(LENGTH_OFFSET) = 7

        ' Milliseconds within the minute, at most 59999, so they fit in the two little-endian
        ' bytes that follow. Example: 56.789 s gives 56789 = &HDDD5, so byte 2 = &HD5 and byte 3 =
        ' &HDD.
        Local_time = (The_date.Second * 1000) + The_date.Millisecond

        'Here we should be taking account of summer time.
        Courier_data_and_time(2) = (Local_time >> 0) And &HFF
        Courier_data_and_time(3) = (Local_time >> 8) And &HFF
        Courier_data_and_time(4) = (The_date.Minute And &H3F)
        Courier_data_and_time(5) = (The_date.Hour And &H1F) Or Result_hour_DST
        ' The day of the month takes the low 5 bits, and .NET DayOfWeek (Sunday = 0) takes the top
        ' 3 bits.
        Courier_data_and_time(6) = (The_date.Day And &H1F) Or ((CInt(The_date.DayOfWeek) << 5) And &HE0)
        Courier_data_and_time(7) = (The_date.Month And &HF)
        ' The year is stored as an offset from 2000 masked to 8 bits.
        Courier_data_and_time(8) = ((The_date.Year - 2000) And &HFF)

        Return Courier_data_and_time
    End Function

    Public Overridable Function Encode_DateTime(ByVal The_date As Date) As Byte()
        ' 60 and 7 are DT_DATE_TIME (&H3C) and the length. This overload never sets the
        ' summer-time bit.
        Dim Courier_data_and_time() As Byte = New Byte() {60, 7, 0, 0, 0, 0, 0, 0, 0}
        Dim Local_time As Integer

        Local_time = (The_date.Second * 1000) + The_date.Millisecond

        Courier_data_and_time(2) = (Local_time >> 0) And &HFF
        Courier_data_and_time(3) = (Local_time >> 8) And &HFF
        Courier_data_and_time(4) = (The_date.Minute And &H3F)
        Courier_data_and_time(5) = (The_date.Hour And &H1F)
        Courier_data_and_time(6) = (The_date.Day And &H1F) Or ((CInt(The_date.DayOfWeek) << 5) And &HE0)
        Courier_data_and_time(7) = (The_date.Month And &HF)
        Courier_data_and_time(8) = ((The_date.Year - 2000) And &HFF)

        Return Courier_data_and_time
    End Function 'Encode_DateTime
End Class

Public Class ceCellReference

    Public Function Encoded_cell_reference(ByVal Col As Byte, ByVal Row As Byte) As Integer
        ' The column goes in the high byte and the row in the low byte, matching
        ' cdCell_reference.Decode_cell_reference. Example: column 2 and row 5 give 517.
        Return (CInt(Col) << 8) + Row
    End Function
End Class
