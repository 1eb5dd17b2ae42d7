Imports System.IO 

''' <summary>
''' LZW compression routines.
''' </summary>
Public Class cPacker

    ''' <summary>
    ''' -1 marks both an empty code-table slot and the end of input from Read_byte; real bytes 0 to
    ''' 255 never collide with it.
    ''' </summary>
    Private Const DATA_INVALID_INT As Integer = -1
    ''' <summary>
    ''' Codes 0 to 255 are the single bytes themselves, and the first multi-byte string gets 256 in
    ''' both packer and unpacker.
    ''' </summary>
    Private Const START_CODE As Integer = 256
    Private Const MASK_32BIT As Long = 4294967295

    Private m_Table_size As Integer
    Private m_Packing_bits As Integer
    Private m_Hashing_shift As Integer
    Private m_Max_element_value As Integer
    Private m_Max_code_value As Integer

    Private m_Code_values() As Integer = {}
    Private m_Prefix_codes() As Integer = {}
    Private m_Append_chars() As Byte = {}

    Private m_Input_data() As Byte = {}
    Private m_Output_data() As Byte = {}

    Private m_Input_buffer_idx As Integer
    Private m_Bit_buffer_count As Integer
    Private m_Bit_buffer As Long

    Public Sub New(Packing_bits As Integer)
        m_Packing_bits = Packing_bits
        Select Case m_Packing_bits
            ' Each table size exceeds the code count for its width (4096, 8192, 16384), because
            ' the unpacker indexes the prefix and append tables directly by code number.
            Case 12
                '   12 bit code value 
                m_Table_size = 5021
            Case 13
                '   13 bit code value 
                m_Table_size = 9029 
            Case 14
                '   14 bit code value 
                m_Table_size = 18041 
            Case Else
                Throw New NotSupportedException("Only 12, 13 or 14 packing bit sizes are supported...")
        End Select

        '   Calculate constants necessary for packing and unpacking.
        m_Hashing_shift = m_Packing_bits - 8
        ' E.g. 12 bits: hashing shift 4, m_Max_element_value 4095, m_Max_code_value 4094; 4095 is
        ' never assigned as a code and serves as the end marker.
        m_Max_element_value = (1 << m_Packing_bits) - 1
        m_Max_code_value =  m_Max_element_value - 1
        ' The tables are sized once and reused by every pack or unpack on this instance, so run
        ' only one operation at a time per instance.
        Array.Resize(m_Code_values, m_Table_size)
        Array.Resize(m_Prefix_codes, m_Table_size)
        Array.Resize(m_Append_chars, m_Table_size)
    End Sub

    '''    <summary>
    '''    Pack (compress) the input data array into the output data array.
    '''    Both arrays specified as parameters are resized as necessary.
    '''    </summary>
    '''    <param name="Input_data">
    '''    Byte array of the input data.
    '''    </param>
    '''    <param name="Output_data">
    '''    Byte array of the output data.
    '''    </param>
    Public Sub Pack_data(Input_data() As Byte, ByRef Output_data() As Byte)

        '   Reset the global buffers used for packing and unpacking.
        Reset_buffers()

        '   The input buffer is set to the parameter value.
        m_Input_data = CType(Input_data.Clone(), Byte())

        '   Compress the input buffer into the output buffer.
        Pack_input_data()

        '   The output buffer is then modified using the output parameter array.
        Output_data = CType(m_Output_data.Clone(), Byte())
    End Sub

    '''    <summary>
    '''    Pack (compress) the input data file into the output data file.
    '''    </summary>
    '''    <param name="Input_file">
    '''    Input file to read and pack.
    '''    </param>
    '''    <param name="Output_file">
    '''    Output file to write after packing.
    '''    </param>
    Public Sub Pack_data(Input_file As String, Output_file As String)
        '   Reset the global buffers used for packing and unpacking.
        Reset_buffers()

        '   Open the input buffer.
        m_Input_data = My.Computer.FileSystem.ReadAllBytes(Input_file)

        '   Compress the input buffer into the output buffer.
        Pack_input_data()

        '   Write the output buffer to the file.
        My.Computer.FileSystem.WriteAllBytes(Output_file, m_Output_data, False) 
    End Sub

    '''    <summary>
    '''    UnPack (uncompress) the input data array into the output data array.
    '''    Both arrays specified as parameters are resized as necessary.
    '''    </summary>
    '''    <param name="Input_data">
    '''    Byte array of the input data.
    '''    </param>
    '''    <param name="Output_data">
    '''    Byte array of the output data.
    '''    </param>
    Public Sub Unpack_data(Input_data() As Byte, ByRef Output_data() As Byte)

        '   Reset the global buffers used for packing and unpacking.
        Reset_buffers()

        '   The input buffer is set to the parameter value.
        m_Input_data = CType(Input_data.Clone(), Byte())

        '   Uncompress the input buffer into the output buffer.
        Unpack_input_data()

        '   The output buffer is then modified using the output parameter array.
        Output_data = CType(m_Output_data.Clone(), Byte())
    End Sub

    '''    <summary>
    '''    Unpack (uncompress) the input data file into the output data file.
    '''    </summary>
    '''    <param name="Input_file">
    '''    Input file to read and unpack.
    '''    </param>
    '''    <param name="Output_file">
    '''    Output file to write after unpacking.
    '''    </param>
    Public Sub Unpack_data(Input_file As String, Output_file As String)

        '   Reset the global buffers used for packing and unpacking.
        Reset_buffers()

        '   The input buffer is set to the datafile.
        m_Input_data = My.Computer.FileSystem.ReadAllBytes(Input_file)

        '   Uncompress the input buffer into the output buffer.
        Unpack_input_data()

        '   Write the output buffer to the file.
        My.Computer.FileSystem.WriteAllBytes(Output_file, m_Output_data, False)
    End Sub

    '''    <summary>
    '''    Reset all buffer related values for a new pack/unpack operation.
    ''' </summary>
    Private Sub Reset_buffers()
        '   Resize the data buffers and reset their contents.
        Array.Resize(m_Input_data, 0)
        ' The code tables are not cleared here; packing refills m_Code_values itself, and
        ' unpacking overwrites entries as it assigns codes.
        Array.Resize(m_Output_data, 0)

        '   Reset the index used for decoding.
        m_Input_buffer_idx = 0

        '   Clear the bit buffer used for decoding.
        m_Bit_buffer_count = 0
        m_Bit_buffer = 0
    End Sub

    '''    <summary>
    '''    The packing routine called once all required values have been modified in the global buffer.
    '''    Once called, this function compresses the data stored in m_Input_data.
    '''    </summary>
    Private Sub Pack_input_data()
        Dim Packing_byte As Integer = 0
        Dim Prefix_byte As Integer = 0
        Dim Table_position As Integer = 0
        Dim Free_code_number As Integer = START_CODE

        '   Set up the code value table so that a quick check can be made to see if a value is present. 
        '   If the value is present there, the value of the code is used.
        '   Each time a new value is stored, the corresponding prefix and new appended value are also recorded, 
        '   so the code table can be used for expansion of the encoded data. 
        '   A value of DATA_INVALID_INT in the code value table means nothing is stored in the table at that point yet.
        For i As Integer = 0 To m_Table_size - 1
            m_Code_values(i) = DATA_INVALID_INT
        Next


        '   Read the first byte from the input data stream. 
        '   This will form the basis of the first string. We don't put this 
        '   out as a code on its own.
        Prefix_byte = Read_byte()
        ' The first byte only seeds the prefix; it is emitted later as part of a longer string or
        ' as the final code.
        Packing_byte = Read_byte()

        '   Go until the input stream is exhausted.
        Do While Packing_byte <> DATA_INVALID_INT

            '   Get a possible table match index between the prefix byte and newly packing byte.
            Table_position = Find_code_table_match(Prefix_byte, Packing_byte)

            '   If a value is present in the index on the code table, 
            '   extend the prefix byte value as a new byte has been added.
            If m_Code_values(Table_position) <> DATA_INVALID_INT Then
                ' A match extends the current string: the prefix becomes the code for prefix plus
                ' this byte, and nothing is written yet.
                Prefix_byte = m_Code_values(Table_position)
            Else

                '   There's no code in the table for this. 
                '   One must be created later !!! 
                '   First, update the code table so the value will be there

                '   Update the code table only if there's space to include the data.
                If Free_code_number <= m_Max_code_value Then
                    '   Store the value, along with the corresponding prefix and new appended data.
                    m_Code_values(Table_position) = Free_code_number
                    ' Once m_Max_code_value is used, the table freezes and packing continues with
                    ' existing entries; the unpacker stops adding at the same limit, so both
                    ' tables stay in step.
                    Free_code_number = Free_code_number + 1

                    m_Prefix_codes(Table_position) = Prefix_byte
                    m_Append_chars(Table_position) = Convert.ToByte(Packing_byte)
                End If

                '   The full string doesn't appear in the table.
                '   Not all of it, anyway !!!! 
                '   There must now be some codes in the output for it all to be put in the output stream so the decompression can recreate it 
                '   But not yet as the reading pointer is still resting on this one. It can't go back until next loop


                '   Write the value of the prefix byte to the packed buffer.
                Write_packed_byte_to_bit_buffer(Prefix_byte)

                '   Build up the prefix ready for next loop for the reading pointer has moved on by 1 byte
                Prefix_byte = Packing_byte
            End If

            '   Get the next input byte.
            Packing_byte = Read_byte()
        Loop

        '   Write the last prefix to the packed buffer.
        If Prefix_byte <> DATA_INVALID_INT Then Write_packed_byte_to_bit_buffer(Prefix_byte)

        '   Write more data to the packed buffer so it can get filled with a few previous packed bytes.
        '   Otherwise, the final packed bytes might not be put in the output stream 
        '   If there isn't enough to fill the buffer with few codes above.
        '   Write a code with value = Max_element_value - it takes up 2 bytes on the output stream 
        '   (The gap will be filled with 2 zero's at the end of file. If they are there - we are not going to use them anyway.)
        Write_packed_byte_to_bit_buffer(m_Max_element_value)

        ' A code can leave up to 7 bits pending in the bit buffer; this extra 0 code pushes the
        ' end marker's remaining bits out to the output.
        Write_packed_byte_to_bit_buffer(0)
    End Sub

    '''    <summary>
    '''    The unpacking routine called once all required values have been modified in the global buffer.
    '''    Once called, this function uncompresses the data stored in m_Input_data.
    ''' </summary>
    Private Sub Unpack_input_data()
        Dim Packed_data As Integer
        Dim Old_code As Integer
        Dim Unpacked_char As Byte

        '   Stack to store the decoded bytes.
        Dim Decoded_bytes(m_Table_size) As Byte
        Dim Decoded_idx As Integer
        Dim Local_code As Integer

        Dim Free_code_number As Integer = START_CODE

        '   The first code is used to prime the decoder. 
        '   It is always a single byte decodeable to give the initial prefix code.
        Old_code = Read_packed_byte_from_bit_buffer()
        ' Pack_input_data writes a raw byte (0 to 255) first, since its table is empty at
        ' that point, or only the end marker for empty input, so CByte does not overflow on its output.
        If Old_code = m_Max_element_value Then Exit Sub
        Unpacked_char = CByte(Old_code)

        Write_byte(Unpacked_char)

        '   Go until the end of the input stream is reached.
        Packed_data = Read_packed_byte_from_bit_buffer()
        ' Stops only at the end marker m_Max_element_value written by Pack_input_data.
        Do While Packed_data <> m_Max_element_value

            '   Is the value already in the code table ???
            '   Value is not in code table.
            If Packed_data >= Free_code_number Then

                '   Has it been put in the output stream
                '   if not, what are we going to find ?
                Decoded_bytes(0) = Unpacked_char
                Decoded_idx = 1
                Local_code = Old_code
            Else

                '   The value is in the code table.
                Decoded_idx = 0
                Local_code = Packed_data
            End If

            '   Build the decoded bytes in reverse order.
            Do While Local_code > 255

                '   Retrieve the data for the byte.
                Decoded_bytes(Decoded_idx) = m_Append_chars(Local_code)
                Decoded_idx = Decoded_idx + 1
                ' Stops a corrupt stream whose prefix links run deeper than any real string before
                ' the array overflows.
                If Decoded_idx >= m_Max_code_value Then Throw New ApplicationException("Fatal error during code byte expansion.")
                Local_code = m_Prefix_codes(Local_code)
            Loop

            '   The last byte in the value is not stored in the table as 
            '   it is the appended data value.
            Decoded_bytes(Decoded_idx) = CByte(Local_code)
            ' Unpacked_char now holds this string's first byte, used for the new table entry and
            ' for the unknown-code case on the next step.
            Unpacked_char = Decoded_bytes(Decoded_idx)

            '   Write the data bytes that have been unpacked.
            Do While Decoded_idx >= 0
                Write_byte(Decoded_bytes(Decoded_idx))
                Decoded_idx = Decoded_idx - 1
            Loop

            '   Add the new code to the table as long as there's space available in the code table.
            If Free_code_number <= m_Max_code_value Then
                ' Adds the previous string plus this string's first byte, which is the entry the
                ' encoder made one step earlier, under the same code number.
                m_Prefix_codes(Free_code_number) = Old_code
                m_Append_chars(Free_code_number) = Unpacked_char
                Free_code_number = Free_code_number + 1
            End If

            '   Set the value of the code locked by the decoder.
            Old_code = Packed_data

            '   Get the next code from the input stream.
            Packed_data = Read_packed_byte_from_bit_buffer()
        Loop
    End Sub

    '''    <summary>
    '''    Read a byte from the appropriate input buffer.
    '''    </summary>
    '''    <returns>
    '''    Returns the byte within the package (compressed) data stream. If all bytes have been read, the '-1' value is return to denote an invalid value.
    ''' </returns>
    Private Function Read_byte() As Integer
        If (m_Input_buffer_idx < m_Input_data.Length) Then
            Dim Result As Byte = m_Input_data(m_Input_buffer_idx)
            m_Input_buffer_idx += 1
            Return Result
        Else
            Return DATA_INVALID_INT
        End If
    End Function

    '''    <summary>
    '''    Write a byte to the appropriate output buffer.
    '''    </summary>
    '''    <param name="Data_byte">
    '''    Byte of data to write as output.
    '''    </param>
    Private Sub Write_byte(Data_byte As Byte)
        Dim idx As Integer = m_Output_data.Length
        ' Grows the output by one byte per call, copying the whole array each time.
        Array.Resize(m_Output_data, m_Output_data.Length + 1)
        m_Output_data(idx) = Data_byte
    End Sub

    '''    <summary>
    '''    Find a match between the prefix and packing value and their position within the code value table.
    '''    </summary>
    '''    <param name="Prefix_byte">
    '''    Byte serving as the initial prefix. This will be extended as matches are found within the
    '''    code value table.
    '''    </param>
    '''    <param name="Packing_byte">
    '''    Next byte used to determine whether the code value table has been populated.
    '''    The code values are expanded as necessary.
    '''    </param>
    '''    <returns>
    '''    When a match is found, return the index where the appropriate, otherwise return a free 
    '''    index to populate within the code and prefix tables.
    ''' </returns>
    Private Function Find_code_table_match(Prefix_byte As Integer, Packing_byte As Integer) As Integer
        Dim Hash_idx As Integer = 0
        Dim Disp_idx As Integer = 0

        '   Use a simple hash operation.
        Hash_idx = (Packing_byte << m_Hashing_shift) Xor Prefix_byte

        ' The hash is below 2^bits and so inside the table; e.g. 12 bits, byte 65 and prefix 300
        ' give (65 << 4) Xor 300 = 1340. Zero gets displacement 1, because a displacement of
        ' m_Table_size would step back onto the same slot.
        If Hash_idx = 0 Then
            '   Must avoid a zero hashIdx
            '   A displacement of zero is not acceptable.
            Disp_idx = 1
        Else
            '   Displacement is the table size 
            Disp_idx = m_Table_size - Hash_idx
        End If

        Do
            ' An empty slot ends the probe: the string is absent, and this is where the caller
            ' stores it.
            If m_Code_values(Hash_idx) = DATA_INVALID_INT Then
                '   First try, is it in ???
                '   No it isn't, then stop searching - but hold on to where it should go, 
                '   which will be a place where there is a 0 in the hash index position
                Return Hash_idx
            End If

            If m_Prefix_codes(Hash_idx) = Prefix_byte And m_Append_chars(Hash_idx) = Convert.ToByte(Packing_byte) Then
                '   The string has already been recorded before.
                '   Job already has a table entry so ignore it.
                Return Hash_idx
            End If

            '   Not found, thus displace the hash index into the table and look again.
            Hash_idx = Hash_idx - Disp_idx
            ' Probing wraps by adding the table size; the loop ends only on a hit or an empty
            ' slot, and at 12 bits at most 3839 of 5021 slots ever fill.
            If Hash_idx < 0 Then
                '   Add the table size because it's leapfrogging around the table
                Hash_idx = Hash_idx + m_Table_size
            End If

        Loop Until False
    End Function

    '''    <summary>
    '''    Pack a numeric value into the bit buffer.
    '''    </summary>
    '''    <param name="Packed_data">
    '''    Packed value to be inserted into the bit buffer. Upon output, the value is 
    '''    inserted into the output at bit position m_Packing_bits.
    '''    </param>
    Private Sub Write_packed_byte_to_bit_buffer(Packed_data As Integer)
        ' Codes go in most significant bit first, placed just below the m_Bit_buffer_count bits
        ' already waiting at the top of a 32-bit window.
        m_Bit_buffer = m_Bit_buffer Or (Packed_data << (32 - m_Packing_bits - m_Bit_buffer_count))
        m_Bit_buffer_count = m_Bit_buffer_count + m_Packing_bits
        ' Whole bytes leave from bits 24 to 31; with 12-bit codes the pending count alternates
        ' between 4 and 0.
        Do While m_Bit_buffer_count >= 8

            '   Fill the output buffer 
            '   Must be 8 bits, otherwise the shift will succeed extracting only at the correct
            Write_byte(Convert.ToByte((m_Bit_buffer >> 24) And &HFFL))
            m_Bit_buffer = m_Bit_buffer << 8
            m_Bit_buffer_count = m_Bit_buffer_count - 8
        Loop
    End Sub

    '''    <summary>
    '''    Extract a packed number from the bit buffer.
    '''    </summary>
    '''    <returns>
    '''    Returns an Integer value extracted from the packed data bits.
    ''' </returns>
    Private Function Read_packed_byte_from_bit_buffer() As Integer
        ' Refills until more than 24 bits are waiting, so at least 25 are there for a code of up
        ' to 14 bits. Past the end, Read_byte gives -1, whose shifted ones are ORed in; the end
        ' marker is all ones, so it still reads as m_Max_element_value.
        Do While m_Bit_buffer_count <= 24
            '   Fill the buffer with 8 more bits
            m_Bit_buffer = m_Bit_buffer Or CInt(Read_byte() << (24 - m_Bit_buffer_count))
            m_Bit_buffer = m_Bit_buffer And MASK_32BIT

            '   Increment the counter
            m_Bit_buffer_count = m_Bit_buffer_count + 8
        Loop

        '   Read out the bits 
        Dim Result As Long = (m_Bit_buffer >> 32 - m_Packing_bits) And MASK_32BIT

        '   Shift the buffer left by m_Packing_bits
        m_Bit_buffer = CType((m_Bit_buffer << m_Packing_bits), Long)
        ' The top m_Packing_bits bits are the code; e.g. 12 bits, buffer &HABC12300 yields &HABC
        ' and leaves &H12300000 with 12 fewer bits counted.
        m_Bit_buffer = m_Bit_buffer And MASK_32BIT
        m_Bit_buffer_count = m_Bit_buffer_count - m_Packing_bits

        '   Return the output
        Return CInt(Result)
    End Function

End Class
