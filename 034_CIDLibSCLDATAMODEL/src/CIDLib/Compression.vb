Option Explicit On

Imports CIDLib.SCL_DATA_MODEL
Imports System.IO

Namespace Global.CIDLib
''' <summary>
''' Writes and reads files framed as one start byte, the zlib data, and a 2-byte checksum over
''' everything before it.
''' </summary>
Public Class cZZip
    ''' <summary>
    ''' Every framed file must begin with this byte; DecodeStartByte rejects anything else.
    ''' </summary>
    Private Const ZSTARTBYTE As Byte = 8


#Region "  Error Types returned from the zlib.DLL "

    ''' <summary>
    ''' zlib return values are cast to this; a code with no member shows as its number in the error
    ''' text.
    ''' </summary>
    Public Enum ZErrorCode
        Z_OK = 0
        Z_MEM_ERROR = -1
        Z_BUF_ERROR = -2
        Z_DATA_ERROR = -3
    End Enum

#End Region


#Region "ZipLibWrapper (internal and create/delete instance "

    ' Class to hold the zlib.DLL declarations
    Public Class ZipLibWrapper

        ' Wrapper function to proved the correct entry point into zlib.DLL
        ' for compression
        Public Function CompressByteArray(DestBuf As Byte(), ByRef DestBufLen As Int32, SrcBuf As Byte(), SrcBufLen As Int32) As Int32

            If System.Environment.Is64BitProcess Then
                ' A 64-bit process cannot load a 32-bit DLL, so each call goes to the DLL matching
                ' the process bitness; both export the same names.
                Return _CompressByteArray64(DestBuf, DestBufLen, SrcBuf, SrcBufLen)
            Else
                Return _CompressByteArray(DestBuf, DestBufLen, SrcBuf, SrcBufLen)
            End If

        End Function

        ' Wrapper function to proved the correct entry point into zlib.DLL
        ' to get the max compressed size of the uncompress data
        Public Function CompressBound(SrcBufLen As Int32) As Int32
            If System.Environment.Is64BitProcess Then
                Return _CompressBound64(SrcBufLen)
            Else
                Return _CompressBound(SrcBufLen)
            End If
        End Function

        ' Wrapper function to proved the correct entry point into zlib.DLL
        ' for decompression
        Public Function UncompressByteArray(DestBuf As Byte(), ByRef DestBufLen As Int32, SrcBuf As Byte(), SrcBufLen As Int32) As Int32

            If System.Environment.Is64BitProcess Then
                Return _UncompressByteArray64(DestBuf, DestBufLen, SrcBuf, SrcBufLen)
            Else
                Return _UncompressByteArray(DestBuf, DestBufLen, SrcBuf, SrcBufLen)
            End If
        End Function

        ' Entry point to 32bit zlib.dll
#Region "  Entry points for 32 bit version of zlib.DLL"
        ' Compress method
        Friend Declare Function _CompressByteArray Lib "zlib.DLL" _
        Alias "compress" (DestBuf As Byte(), ByRef DestBufLen As Int32, SrcBuf As Byte(), SrcBufLen As Int32) _
        As Int32
        ' CompressBound method
        Friend Declare Function _CompressBound Lib "zlib.DLL" _
        Alias "compressBound" (SrcBufLen As Int32) As Int32

        ' UnCompress method
        Friend Declare Function _UncompressByteArray Lib "zlib.DLL" _
        Alias "uncompress" (DestBuf As Byte(), ByRef DestBufLen As Int32, SrcBuf As Byte(), SrcBufLen As Int32) _
        As Int32

#End Region

        ' Entry point to 64bit zlib.dll
#Region "  Entry points for 64 bit version of zlib.DLL"
        ' Compress method
        Friend Declare Function _CompressByteArray64 Lib "zlib_x64.DLL" _
        Alias "compress" (DestBuf() As Byte, ByRef DestBufLen As Int32, SrcBuf() As Byte, SrcBufLen As Int32) _
        As Int32
        ' CompressBound method
        Friend Declare Function _CompressBound64 Lib "zlib_x64.DLL" _
        Alias "compressBound" (SrcBufLen As Int32) As Int32

        ' UnCompress method
        Friend Declare Function _UncompressByteArray64 Lib "zlib_x64.DLL" _
        Alias "uncompress" (DestBuf As Byte(), ByRef DestBufLen As Int32, SrcBuf As Byte(), SrcBufLen As Int32) _
        As Int32

#End Region


    End Class

#End Region


#Region "Compress File"


    ' Compresses the file into zlib format and writes it to the destination file
    Public Shared Sub Compress(SourceFile As String, DestFile As String)
        Dim UncompressedBuf As Byte()
        Dim Uci As FileStream = Nothing
        Dim Cci As FileStream = Nothing
        Dim CompressionWriter As BinaryWriter = Nothing
        Try
            ' A missing source file throws FileNotFoundException here, which is rethrown to the
            ' caller.
            UncompressedBuf = New Byte((FileLen(SourceFile) - 1)) {}
            Uci = New FileStream(SourceFile, FileMode.Open, FileAccess.Read)
            UncompressedBuf = My.Computer.FileSystem.ReadAllBytes(SourceFile)

            ' Data is passed ByRef and replaced with the framed output, so the write below stores
            ' start byte, compressed bytes and checksum.
            CompressBytes(UncompressedBuf)

            Cci = New FileStream(DestFile, FileMode.Create, FileAccess.Write)
            CompressionWriter = New BinaryWriter(Cci)
            CompressionWriter.Write(UncompressedBuf, 0, UncompressedBuf.Length)

        Catch nfex As FileNotFoundException
            ' Each catch rethrows the original exception with its stack, so callers see the same
            ' exception types as if there were no handler.
            Throw
        Catch zex As ZLibException
            Throw
        Catch ex As Exception
            Throw
        Finally
            UncompressedBuf = Nothing
            If Uci IsNot Nothing Then
                Uci.Close()
                Uci.Dispose()
            End If
            ' Closing the writer also closes Cci, and closing a FileStream again does nothing.
            If CompressionWriter IsNot Nothing Then CompressionWriter.Close()
            If Cci IsNot Nothing Then Cci.Close()
        End Try

    End Sub

    ' Compresses the file into zlib format and writes it to the destination writer
    Public Shared Sub Compress(SourceFile As String, DestBinWriter As BinaryWriter)
        Dim UncompressedBuf As Byte()
        Dim Uci As FileStream = Nothing
        Try
            UncompressedBuf = New Byte((FileLen(SourceFile) - 1)) {}
            Uci = New FileStream(SourceFile, FileMode.Open, FileAccess.Read)
            UncompressedBuf = My.Computer.FileSystem.ReadAllBytes(SourceFile)

            CompressBytes(UncompressedBuf)

            DestBinWriter.Write(UncompressedBuf, 0, UncompressedBuf.Length)

        Catch nfex As FileNotFoundException
            Throw
        Catch zex As ZLibException
            Throw
        Catch ex As Exception
            Throw
        Finally
            UncompressedBuf = Nothing
            If Uci IsNot Nothing Then
                Uci.Close()
                Uci.Dispose()
            End If
        End Try

    End Sub
#End Region

#Region "  Private (Used by Compress Only)"
    ' Compresses the passed array and replaces it with the start byte,
    ' the compressed bytes and the checksum
    Private Shared Sub CompressBytes(ByRef Data As Byte())
        Dim ErrCode As ZErrorCode
        Dim ZipLib As ZipLibWrapper
        Dim CompLen As Int32
        Dim UncompLen As Int32
        Dim CompressBuffer As Byte()
        Dim DeCheckSum As Byte()
        Dim CheckSumIndexLocal As New Object

        ' Get the uncompressed buffer length
        UncompLen = UBound(Data) + 1
        ' Calculate the compressed buffer size negative and 0 are reserved see zlib.dll doc
        ' This is the max new buffer size the zlib.dll can write into
        CompLen = CInt(UncompLen + (UncompLen * 0.01) + 12)
        ' Buffer size is the input plus 1% plus 12 bytes, for example 1000 bytes gives 1022; empty
        ' input gives 12.
        CompressBuffer = New Byte((CompLen - 1)) {}
        ' Instance our zlib wrapper
        ZipLib = New ZipLibWrapper
        ' CompLen goes in as the buffer capacity and comes back as the real compressed length,
        ' which every step below uses.
        ErrCode = ZipLib.CompressByteArray(CompressBuffer, CompLen, Data, UBound(Data) + 1)
        If ErrCode = 0 Then ' The compress method returned succesfully
            ' Add the start byte and the checksum
            DeCheckSum = Nothing
            ' CompLen + 1 is both the number of bytes the checksum covers (start byte plus data)
            ' and the index where it is stored.
            CheckSumIndexLocal = CompLen + 1
            ' ReDim without Preserve drops the input; the new array holds CompLen + 3 bytes.
            ReDim Data(CompLen + 2)
            Data(0) = ZSTARTBYTE
            Array.Copy(CompressBuffer, 0, Data, 1, CompLen)
            ' GetBytes uses the machine's byte order, and DecodeCheckSum reads it back with
            ' BlockCopy in the same order.
            DeCheckSum = BitConverter.GetBytes(CalcCheckSum(Data, CheckSumIndexLocal))
            Array.Copy(DeCheckSum, 0, Data, CheckSumIndexLocal, 2)
            ' No errors so bye bye
            CompressBuffer = Nothing
            DeCheckSum = Nothing
            Exit Sub
        Else ' The zlib.dll returned an error
            CompressBuffer = Nothing

            ' %METHOD% and %RES% in the resource text are replaced with the operation and the zlib
            ' code.
            Throw New ZLibException(My.Resources.ERROR_COMP_DECOMP_FAILED.Replace("%METHOD%", My.Resources.VALUE_COMPRESSION).Replace("%RES%", ErrCode.ToString))
        End If

    End Sub

#End Region

#Region "Decompress File"

    ' Called by calling program must supply destination file location to save
    ' decompressed file to
    Public Shared Sub Decompress(SourceFile As String, DestFile As String)
        Dim ZipFileLen As Int32
        Dim OriginalSize As Long
        Dim Ucb As Byte()
        Dim b As Byte()
        Dim Cci As FileStream = Nothing
        Dim Uci As FileStream = Nothing
        Try
            ZipFileLen = CInt(FileLen(SourceFile))
            Ucb = New Byte((ZipFileLen - 1)) {}
            Cci = New FileStream(SourceFile, FileMode.Open, FileAccess.Read)
            Ucb = My.Computer.FileSystem.ReadAllBytes(SourceFile)

            ' Assumed largest uncompressed size, 10 MiB; output larger than the buffer derived
            ' from it makes uncompress fail and a ZLibException is thrown.
            OriginalSize = 10485760

            ' A wrong start byte or checksum writes nothing and raises no error.
            If DecodeStartByte(Ucb) AndAlso DecodeCheckSum(Ucb) Then
                Dim bNewLen As Integer
                ' Leaves out the start byte and the two checksum bytes.
                bNewLen = ZipFileLen - 3
                ReDim b(bNewLen - 1)
                Array.Copy(Ucb, 1, b, 0, bNewLen)

                DeCompressBytes(b, OriginalSize)

                ' The destination is created, and any existing file overwritten, only after
                ' decompression succeeded.
                Uci = New FileStream(DestFile, FileMode.Create, FileAccess.Write)
                Uci.Write(b, 0, b.Length)
            End If

        Catch fnfex As FileNotFoundException
            Throw
        Catch ZL As ZLibException
            Throw
        Catch ex As Exception
            Throw
        Finally
            Ucb = Nothing
            b = Nothing
            If Cci IsNot Nothing Then Cci.Close()
            If Uci IsNot Nothing Then Uci.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads ByteToRead bytes from the reader's current position as one framed block; returns True
    ''' only when the output file was written.
    ''' </summary>
    Public Shared Function Decompress(SrcBinReader As BinaryReader, DestFile As String, ByteToRead As Long) As Boolean

        Dim OriginalSize As Integer
        Dim dataBuffer As Byte()

        Dim Uci As FileStream = Nothing
        Dim CompressedBuf As Byte() = New Byte((ByteToRead - 1)) {}
        Decompress = False
        Try
            OriginalSize = 10485760
            Dim newLen As Long
            ' Leaves out the start byte and the two checksum bytes.
            newLen = ByteToRead - 3
            ReDim dataBuffer(newLen - 1)
            SrcBinReader.Read(CompressedBuf, 0, ByteToRead)

            If DecodeStartByte(CompressedBuf) AndAlso DecodeCheckSum(CompressedBuf) Then
                Array.Copy(CompressedBuf, 1, dataBuffer, 0, newLen)
                DeCompressBytes(dataBuffer, OriginalSize)
                Uci = New FileStream(DestFile, FileMode.Create, FileAccess.Write)
                Uci.Write(dataBuffer, 0, dataBuffer.Length)
                Decompress = True
            End If
        Catch fnfex As FileNotFoundException
            Throw
        Catch ZL As ZLibException
            Throw
        Catch ex As Exception
            Throw
        Finally
            dataBuffer = Nothing
            CompressedBuf = Nothing
            If Uci IsNot Nothing Then Uci.Close()
        End Try

    End Function

#End Region


#Region "  Private (Used by DeCompress Only)"
    ' Does the actual zlib.dll call to uncompress the array
    Private Shared Sub DeCompressBytes(ByRef Data As Byte(), OriginalSize As Long)
        Dim ErrCode As ZErrorCode
        Dim ZipLib As ZipLibWrapper
        Dim UnCompLen As Long
        Dim UncompressBuffer As Byte()
        Dim retVal As Int32

        ' Calculate the buffer size from the guessed orginal length that was passed by the calling program
        UnCompLen = CInt(OriginalSize + (OriginalSize * 0.01) + 12)
        ' Create a uncompressed buffer of this size
        UncompressBuffer = New Byte((UnCompLen - 1)) {}
        ZipLib = New ZipLibWrapper ' Create a instance of the zlib.dll wrapper class
        ' Call the zlib wrapper, UnCompLen returns how many bytes were writen
        retVal = ZipLib.UncompressByteArray(UncompressBuffer, UnCompLen, Data, UBound(Data) + 1)
        ' Get the error code into a strong type
        ErrCode = CType(retVal, ZErrorCode)

        If ErrCode = 0 Then ' Zlib dll succesfully uncompressed the array
            ' Redim the passed array to the returned size of uncompressed bytes 
            ReDim Data(UnCompLen - 1)
            ' Copy the uncompressed bytes to the passed array
            Array.Copy(UncompressBuffer, Data, UnCompLen)
            ' Say bye bye
            UncompressBuffer = Nothing
            Exit Sub
        Else
            UncompressBuffer = Nothing ' Release the buffer
            ' The zlib apperently returned a error
            Throw New ZLibException(My.Resources.ERROR_COMP_DECOMP_FAILED.Replace("%METHOD%", My.Resources.VALUE_DECOMPPRESSION).Replace("%RES%", ErrCode.ToString))

        End If
    End Sub

#End Region

#Region "  Private (Used by Compress/DeCompress)"
    ' Used to decode the header of the compressed file
    Private Shared Function DecodeStartByte(ByVal Data As Byte()) As Object
        Dim bByte As Byte

        DecodeStartByte = False
        ' Only the first byte is checked; an empty array throws here.
        bByte = Data(0)
        If (CType(bByte, Byte) = ZSTARTBYTE) Then
            DecodeStartByte = True
        End If

    End Function
    ' Use to decode the checksum from the compressed array
    ' this function works by calculating the checksum without the
    ' the checksum bytes but ajusting the buffer length to remove
    ' the checksum tail and than calculating the checksum on this
    ' truncated buffer. The results are then compared and if equal
    ' the compressesed buffer has not be tampered with.

    Private Shared Function DecodeCheckSum(ByVal Data As Byte()) As Object
        Dim newBuffer() As UInt16
        Dim LocalCheckSum As UInt16
        Dim DeCoderCheckSum As UInt16
        Dim BufferLen As Integer

        DecodeCheckSum = False
        ReDim newBuffer(0)
        ' For a 103-byte block the checksum is recalculated over the first 101 bytes and compared
        ' with bytes 101-102.
        BufferLen = Data.Length - 2
        LocalCheckSum = CalcCheckSum(Data, BufferLen)
        Buffer.BlockCopy(Data, BufferLen, newBuffer, 0, 2)
        DeCoderCheckSum = newBuffer(0)
        If (LocalCheckSum = DeCoderCheckSum) Then
            DecodeCheckSum = True
        Else
            Return False
        End If
    End Function

#End Region

#Region "Checksum  calculations and embedding"

    ''' <summary>
    ''' Index is a byte count from the start of Data, not a position of the last byte.
    ''' </summary>
    Private Shared Function CalcCheckSum(ByVal Data() As Byte, Index As Integer) As UInt16
        Dim newBuf() As UInt16
        Dim CheckSum As UInt16
        Try
            ' Rounds up to whole 16-bit words, so 101 bytes need 51 words; the unused byte of the
            ' last word stays zero.
            ReDim newBuf((Math.Ceiling(Index / 2) - 1))
            Buffer.BlockCopy(Data, 0, newBuf, 0, Index)
            CheckSum = CalcCheckSum(newBuf, Index)
        Catch ex As Exception
            Throw ex
        Finally
            newBuf = Nothing
        End Try
        Return CheckSum
    End Function

    ''' <summary>
    ''' Len is in bytes, not words; the result is the inverted ones'-complement sum of 16-bit words.
    ''' </summary>
    Private Shared Function CalcCheckSum(ByVal Buffer() As UInt16, Len As Integer) As UInt16

        Dim nextWord As Integer
        Dim sum As UInt32
        Dim size As Integer


        sum = 0


        nextWord = 0


        size = System.Runtime.InteropServices.Marshal.SizeOf(GetType(UInt16))

        ' Each pass consumes one word, which is size (2) bytes.
        While (Len > 1)
            sum = CType((sum + CType(Buffer(nextWord), UInt32)), UInt32)
            nextWord = CType((nextWord + 1), Integer)
            Len = CType((Len - size), Integer)
        End While

        ' An odd byte count leaves Len at 1; the last word then holds that byte with its other
        ' byte zero.
        If (Len <> 0) Then
            sum = CType((sum + CType(Buffer(nextWord), UInt32)), UInt32)
        End If

        ' Folds the carries back into the low 16 bits, for example &H2A005 becomes &H2 + &HA005 =
        ' &HA007.
        sum = CType(((sum >> 16) + (sum And 65535UI)), UInt32)

        ' A second fold takes in any carry the first fold produced.
        sum = CType((sum + (sum >> 16)), UInt32)

        ' Return inverse of sum

        Return Not CType((sum And 65535UI), UInt16)
    End Function

#End Region

End Class

''' <summary>
''' Thrown when a zlib call returns a nonzero code.
''' </summary>
<System.Serializable()>
Public Class ZLibException : Inherits System.Exception

    ''    // Constructors
    ''    //
    ''    // Conventional exceptions supply these three forms of constructor

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal inner As System.Exception)
        MyBase.New(message, inner)
    End Sub

    ''    // This constructor is needed for serialization.
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
End Namespace
