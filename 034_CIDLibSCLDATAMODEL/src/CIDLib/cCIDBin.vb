Imports CIDLib.SCL_DATA_MODEL
Imports System.IO
Imports MCLLib
Imports SCLLib

Namespace Global.CIDLib

    ''' <summary>
    ''' CID Binary structures
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cCIDBin

        ''' <summary>
        ''' Opening bytes of the CID section. The decoder compares them byte for byte.
        ''' </summary>
        Private Shared m_CIDFileHeaderToken() As Byte = {&H43, &H49, &H44}

        ''' <summary>
        ''' Single closing byte of the file. The decoder finds it by scanning back from the end.
        ''' </summary>
        Private Const CID_FILE_FOOTER_TOKEN = &HFF

        Private Const CID_COURIER_DOMAIN As Integer = 7
        Private Const CID_COURIER_SUBDOMAIN_ACTIVE_BANK As Integer = 0
        Private Const CID_COURIER_SUBDOMAIN_INACTIVE_BANK As Integer = 1

#Region " Encoding "
        ''' <summary>
        ''' Convert CID file to Binary format
        ''' </summary>
        ''' <param name="CIDFilePath">CID file path</param>
        ''' <param name="BinaryFilePath">Binary file path</param>
        ''' <returns>True or False for success</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertCIDToBinary(ByVal CIDFilePath As String, ByVal BinaryFilePath As String) As Boolean
            Dim Result As Boolean = False

            If System.String.IsNullOrEmpty(CIDFilePath) = False AndAlso System.String.IsNullOrEmpty(BinaryFilePath) = False Then
                Dim SCLObj As New cSCL(CIDFilePath)
                Dim IedIDObject() As cIEDIdentification = SCLObj.GenerateIEDSummary

                Dim MCLobj As New cMCL(CIDFilePath)
                ' Only the first IED in the summary is converted.
                Dim mclData As cMCLData = MCLobj.GenerateMCLFromSCLEd2(IedIDObject(0))
                Result = ConvertCIDToBinary(CIDFilePath, mclData, IedIDObject(0), BinaryFilePath)

            End If

            Return Result

        End Function
        ''' <summary>
        ''' Convert CID file to Binary format
        ''' </summary>
        ''' <param name="CIDFilePath">CID file path</param>
        ''' <param name="BinaryFilePath">Binary file path</param>
        ''' <param name="mclData">Data to be written to the file...</param>
        ''' <returns>True or False for success</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertCIDToBinary(ByVal CIDFilePath As String, ByVal mclData As cMCLData, ByVal IEDIDObject As cIEDIdentification, ByVal BinaryFilePath As String) As Boolean
            Dim Result As Boolean = False

            Dim bStream As FileStream = Nothing
            Dim bWriter As BinaryWriter = Nothing

            Try
                ' Copy CID to binary structure and write to file
                bStream = New FileStream(BinaryFilePath, FileMode.Create, FileAccess.Write)
                bWriter = New BinaryWriter(bStream)

                ' This order is fixed and is mirrored by ConvertBinaryToCID: optional protocol
                ' header, CID header with version and SCL header, compressed CID file, then the
                ' footer byte.
                EncodeProtocolHeader(bWriter, mclData.Version, IEDIDObject)

                EncodeCIDFileHeader(bWriter, mclData)

                ' Compress MMS data
                Call cZZip.Compress(CIDFilePath, bWriter)

                EncodeCIDFileFooter(bWriter)

                Result = True

            Catch Ex As Exception
                Throw Ex

            Finally
                If bWriter IsNot Nothing Then bWriter.Close()
                If bStream IsNot Nothing Then bStream.Close()
            End Try

            Return Result

        End Function
        ''' <summary>
        ''' Encoding Protocol Header
        ''' </summary>
        ''' <param name="bWriter">Binary writer</param>
        ''' <param name="Version">Version</param>
        ''' <remarks></remarks>
        Protected Shared Sub EncodeProtocolHeader(ByVal bWriter As BinaryWriter, ByVal Version As cMCL_Version_info, ByVal IED As cIEDIdentification)

            ' VB Like pattern: P, any one character, 4, then anything. "PA4B" gets a Courier
            ' header, while "P4" or "PA5" gets none, and that file then starts directly with the
            ' header token.
            If IED.IEDType Like "P?4*" Then
                Call EncodeCourierProtocolHeader(bWriter, Version, IED)
            End If

        End Sub
        ''' <summary>
        ''' Encoding Courier Protocol Header
        ''' </summary>
        ''' <param name="bWriter">Binary writer</param>
        ''' <param name="Version">Courier version</param>
        ''' <remarks></remarks>
        Private Shared Sub EncodeCourierProtocolHeader(ByVal bWriter As BinaryWriter, ByVal Version As cMCL_Version_info, ByVal IED As cIEDIdentification)

            ' Set this to 7 to indicate a com process and 8 to indicate an SCL file
            Dim Domain As Byte = 7
            ' Matches CID_COURIER_SUBDOMAIN_INACTIVE_BANK. The decoder accepts only subdomain 0 or
            ' 1.
            Dim SubDomain As Byte = 1
            ' Convert.ToByte throws for versions above 255. The decoder accepts only VERSION 3.0,
            ' so any other Major_version produces a file that ConvertBinaryToCID rejects.
            Dim MainVer As Byte = Convert.ToByte(Version.Major_version)
            Dim MinorVer As Byte = 0


            ' Each line must end in a single LF. The decoder reads each of the first three lines
            ' as its fixed text plus one character and strips only LF, so a CR would break the
            ' match.
            Dim mystring As String = "APP: Courier" + vbLf
            mystring += "TYPE: Binary" + vbLf
            mystring += "FORMAT: 1.0" + vbLf

            For Each strModel As String In IED.ModelNumbers
                ' Cuts at "(" and trims the spaces before it, so "ABC (x)" becomes "ABC".
                If strModel.IndexOf("(") <> -1 Then
                    strModel = strModel.Substring(0, strModel.IndexOf("(")).TrimEnd()
                End If
                strModel = strModel.Replace("*", "?")
                ' Pads to at least 15 characters with '?', so "ABC" becomes "ABC" plus twelve '?'.
                ' Longer models are not cut.
                strModel = strModel.PadRight(15, "?"c)

                mystring += String.Concat("MODEL: ", strModel, vbLf)
            Next

            mystring += "VERSION: " & MainVer.ToString & "." & MinorVer.ToString & vbLf
            ' DOMAIN must come before SUBDOMAIN. The decoder takes the first match of "DOMAIN:
            ' [0-9]+", which also matches inside a SUBDOMAIN line.
            mystring += "DOMAIN: " & Domain.ToString & vbLf
            mystring += "SUBDOMAIN: " & SubDomain.ToString & vbLf

            mystring += vbCrLf
            ' The header ends with character &H1A, and the decoder reads up to and including it.
            mystring += ChrW(&H1A)

            ' Convert Header to ASCII and write
            Dim asciiEncoding As System.Text.Encoding = System.Text.Encoding.ASCII
            ' Writing a byte array adds no length prefix. Encoding.ASCII turns any non-ASCII model
            ' character into '?'.
            bWriter.Write(asciiEncoding.GetBytes(mystring))

        End Sub
        ''' <summary>
        ''' Encode CID File Header
        ''' </summary>
        ''' <param name="bWriter">Binary Writer</param>
        ''' <param name="MCLObject">MCL data</param>
        ''' <remarks>CID file header corresponds to SCL header and 3.0 version header data.</remarks>
        Private Shared Sub EncodeCIDFileHeader(ByVal bWriter As BinaryWriter, ByVal MCLObject As cMCLData)

            bWriter.Write(m_CIDFileHeaderToken)

            ' This check runs after the token is written. A failure here leaves a partial binary
            ' file behind, and the exception reaches the caller.
            If MCLObject.Version.Major_version = 0 Then
                Throw New Exception("Version has not been set in MCL Data - Can not save data...")
            End If

            bWriter.Write(Convert.ToByte(MCLObject.Version.Major_version))
            ' The decoder reads exactly one byte for the minor version and accepts only 0.
            bWriter.Write(MCLObject.Version.Minor_version)

            Dim TmpMCB As New cMCB
            TmpMCB.EncodeSCLHeader(bWriter, MCLObject)

        End Sub
        ''' <summary>
        ''' Encode CID File Footer
        ''' </summary>
        ''' <param name="bWriter"></param>
        ''' <remarks></remarks>
        Private Shared Sub EncodeCIDFileFooter(ByVal bWriter As BinaryWriter)
            RaiseEvent StatusMessage(String.Concat(My.Resources.STATUS_ENCODING, My.Resources.STATUS_CID_FILE_FOOTER))
            bWriter.Write(CByte(CID_FILE_FOOTER_TOKEN))
        End Sub
#End Region

#Region " Decoding "
        ''' <summary>
        ''' Convert a Binary file to a CID file
        ''' </summary>
        ''' <param name="BinaryFilePath">Binary File path</param>
        ''' <param name="CIDFilePath">CID file path</param>
        ''' <returns>True or False for success</returns>
        ''' <remarks></remarks>
        Public Shared Function ConvertBinaryToCID(ByVal BinaryFilePath As String, ByVal CIDFilePath As String) As Boolean
            Dim Result As Boolean = False

            Dim bStream As FileStream = Nothing
            Dim bReader As BinaryReader = Nothing

            Try

                bStream = New FileStream(BinaryFilePath, FileMode.Open, FileAccess.Read)
                bReader = New BinaryReader(bStream)

                ' Process Protocol Header
                ' Exit if no Header information was found
                If DecodeProtocolHeader(BinaryFilePath, bReader) = False Then Return Result

                ' Process Standard Headers (SCL Header and CID File Header)
                If DecodeCIDFileHeader(bReader) = False Then Return Result

                Dim MCL_DataSize As Long = 0
                ' Must run after the headers, because the compressed size is measured from the
                ' current position, just past the SCL header.
                If DecodeCIDFileFooter(bStream, MCL_DataSize) = False Then Return Result

                ' Process Data section and decompress to CID file
                RaiseEvent StatusMessage(My.Resources.STATUS_DECOMPRESSING)
                Result = cZZip.Decompress(bReader, CIDFilePath, MCL_DataSize)

            Catch ex As Exception
                Throw ex
            Finally

                If bReader IsNot Nothing Then bReader.Close()
                If bStream IsNot Nothing Then bStream.Close()

            End Try

            Return Result

        End Function
        ''' <summary>
        ''' Decoding Protocol Header
        ''' </summary>
        ''' <param name="BinFileName">Binary file name.</param>
        ''' <param name="BinReader">Binary reader</param>
        ''' <returns>True or False for success</returns>
        ''' <remarks></remarks>
        Protected Shared Function DecodeProtocolHeader(ByVal BinFileName As String, ByVal BinReader As BinaryReader) As Boolean
            Dim Result As Boolean = False

            ' Peeks through a separate reader on the same file. When no Courier header is present,
            ' BinReader is therefore still at position 0 for the header check.
            Dim textParser As New Microsoft.VisualBasic.FileIO.TextFieldParser(BinFileName)

            ' Check for Courier Protocol Header 
            If System.String.Equals(textParser.PeekChars("APP: Courier".Length), "APP: Courier") Then
                Result = DecodeCourierProtocolHeader(BinReader)

            ElseIf System.String.Equals(textParser.PeekChars("CID".Length), "CID") Then  ' Check for CID Header 
                ' A file with no protocol header is accepted when it starts with the literal
                ' "CID". Anything else returns False.
                Result = True
            End If

            ' Close the TextParser
            textParser.Close()

            Return Result

        End Function
        ''' <summary>
        ''' Decoding Courier Protocol Header
        ''' </summary>
        ''' <param name="bReader">Binary Reader</param>
        ''' <returns>True or False for Success results</returns>
        ''' <remarks></remarks>
        Private Shared Function DecodeCourierProtocolHeader(ByVal bReader As BinaryReader) As Boolean

            RaiseEvent StatusMessage(String.Concat(My.Resources.STATUS_DECODING, My.Resources.STATUS_COURIER_PROTOCOL_HEADER))

            Dim mystring As String
            Dim temp1() As Char = "APP: Courier"
            Dim app As Integer = temp1.Length + 1
            Dim temp2() As Char = "TYPE: Binary"
            Dim type As Integer = temp2.Length + 1
            Dim temp3() As Char = "FORMAT: 1.0"
            Dim format As Integer = temp3.Length + 1

            ' ReadChars decodes with the reader's default UTF-8. The header is ASCII, so each
            ' count equals the byte count: "APP: Courier" is 12 characters plus 1 for the line
            ' end.
            mystring = New String(bReader.ReadChars(app))
            If String.Equals(mystring.ToString.Trim(vbLf.ToCharArray), temp1) Then

                mystring = New String(bReader.ReadChars(type))
                If String.Equals(mystring.ToString.Trim(vbLf.ToCharArray), temp2) Then

                    mystring = New String(bReader.ReadChars(format))
                    If String.Equals(mystring.ToString.Trim(vbLf.ToCharArray), temp3) Then

                        Dim tempchars() As Char = {}
                        Dim j As Integer = 0
                        ' Reads up to the &H1A terminator. Without one, ReadChar throws at end of
                        ' stream and the exception reaches the caller.
                        Do
                            Array.Resize(tempchars, tempchars.Length + 1)
                            tempchars(j) = bReader.ReadChar
                            j += 1
                        Loop Until tempchars(j - 1) = ChrW(&H1A)
                        mystring = New String(tempchars)

                        'Does not check the model.
                        'Grabs the domain.
                        Dim Domain As Byte = Convert.ToByte(System.Text.RegularExpressions.Regex.Match(mystring, "DOMAIN: [0-9]+").Value.Substring("DOMAIN: ".Length).Trim)
                        ' Must be a 7 for 'COM' or 8 for 'SCL'
                        If Domain = 7 Then
                            'Grabs the sub_domain
                            ' should be a C or P for com... The sub_domain for SCL is a RC10111 version number
                            Dim SubDomString As String = System.Text.RegularExpressions.Regex.Match(mystring, "SUBDOMAIN: [0-9]+").Value
                            ' A missing SUBDOMAIN line leaves the match empty, and Substring then
                            ' throws.
                            Dim sub_domain As Byte = Convert.ToByte(SubDomString.Substring("SUBDOMAIN: ".Length).Trim)
                            If sub_domain = 0 Or sub_domain = 1 Then
                                ' Is it a valid version?

                                Dim VersionString As String = System.Text.RegularExpressions.Regex.Match(mystring, "VERSION: [0-9.]+").Value

                                If System.String.IsNullOrEmpty(VersionString) = False Then
                                    ' Min_Version holds the number before the dot and Maj_Version
                                    ' the one after, so "VERSION: 3.0" gives 3 and 0. Only that
                                    ' pair passes. A version with nothing after the dot makes the
                                    ' second Convert.ToByte throw.
                                    Dim Min_Version As Byte = Convert.ToByte(System.Text.RegularExpressions.Regex.Match(VersionString, "[0-9]+").Value)

                                    Dim Maj_Version As Byte = Convert.ToByte(System.Text.RegularExpressions.Regex.Match(VersionString, "(?<=\.)[0-9]+").Value)

                                    ' return a good result code...
                                    If Min_Version = 3 Then
                                        ' A Byte cannot be negative, so this passes only for 0.
                                        If Maj_Version <= 0 Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
            End If

            ' Every other path ends here, including any Domain other than 7.
            Return False

        End Function
        ''' <summary>
        ''' Decoding CID File Headers
        ''' </summary>
        ''' <param name="bReader">Binary reader</param>
        ''' <remarks>CID file headers correspond to SCL Header and version headers</remarks>
        Private Shared Function DecodeCIDFileHeader(ByVal bReader As BinaryReader) As Boolean
            Dim Result As Boolean

            RaiseEvent StatusMessage(String.Concat(My.Resources.STATUS_DECODING, My.Resources.STATUS_CID_FILE_HEADER))

            ' Each byte read must equal the matching byte of the header token.
            Dim ByteDataArr As Byte() = bReader.ReadBytes(m_CIDFileHeaderToken.Length)

            Dim i As Integer = 0

            ' Check the headertoken
            For Each myByte As Byte In ByteDataArr
                If myByte <> m_CIDFileHeaderToken(i) Then
                    Return False
                End If

                i += 1
            Next

            ' Get next two bytes to check version number
            Dim byte1 As Byte = bReader.ReadByte
            Dim byte2 As Byte = bReader.ReadByte

            ' Verify whether this is a valid version
            ' Only version 3.0 is supported by this application
            If byte1 <> 3 Then
                Result = False
            ElseIf byte2 > 0 Then
                Result = False
            Else
                ' Version matches, Exit...

                ' Process SCL header
                Dim tmpmcb As New cMCB
                ' Once the version is accepted, the result is whatever the SCL header decode
                ' returns.
                Result = tmpmcb.DecodeSCLHeader(bReader)

            End If

            Return Result

        End Function
        ''' <summary>
        ''' Decode CID File Footer
        ''' </summary>
        ''' <param name="FileReader">File reader</param>
        ''' <returns>True or False for success</returns>
        ''' <remarks>CID file footer is 1 byte data</remarks>
        Private Shared Function DecodeCIDFileFooter(ByVal FileReader As FileStream, ByRef CompDataSize As Long) As Boolean
            Dim Result As Boolean

            RaiseEvent StatusMessage(String.Concat(My.Resources.STATUS_DECODING, My.Resources.STATUS_CID_FILE_FOOTER))

            Dim MyData As Integer = 0
            Dim currPosition As Long
            Dim returnPosition As Long

            Result = True   ' True until proven otherwise

            ' Get the last byte
            currPosition = FileReader.Position
            ' Scans back for the last &HFF in the file. For example, data starting at 100 in a
            ' 151-byte file ending in &HFF gives a size of 150 - 100 = 50. Any bytes after the
            ' footer are skipped.
            returnPosition = FileReader.Seek(-1, IO.SeekOrigin.End)

            ' No bytes between the header and the end counts as failure, and so does a search that
            ' reaches the start position.
            If returnPosition > currPosition Then
                ' Check whether the current byte is footer
                MyData = FileReader.ReadByte
                ' ReadByte moves forward one byte, so each Seek of -2 steps back a net one byte.
                While MyData <> CID_FILE_FOOTER_TOKEN
                    ' Step back to the previous byte
                    returnPosition = FileReader.Seek(-2, IO.SeekOrigin.Current)

                    ' If File stream is exhausted, exit with NO DATA
                    If returnPosition <= currPosition Then
                        Result = False
                        Exit While
                    End If

                    MyData = FileReader.ReadByte
                End While
            Else
                Result = False
            End If

            ' The read position is restored afterwards in every case, so decompression starts
            ' where the header decode stopped.
            If Result = True Then
                CompDataSize = returnPosition - currPosition

            End If
            ' Reset the read head
            FileReader.Seek(currPosition, IO.SeekOrigin.Begin)

            Return Result

        End Function
#End Region

        ''' <summary>
        ''' Shared event, so handlers receive status messages from every conversion in the process.
        ''' </summary>
        Public Shared Event StatusMessage(ByVal Msg As String)
    End Class
End Namespace
