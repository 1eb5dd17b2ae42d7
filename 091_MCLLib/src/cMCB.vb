' Converts an in-memory MCL configuration to the binary MCB file format and back, using the token
' constants and element writers and readers declared in the other part of this class. A file holds
' an optional text protocol header, a three-byte signature with two version bytes, an SCL header
' group stored as-is, then all other groups (written to a temporary file and packed by cPacker
' when the version allows), and a final footer byte. Each group is a header byte, a group token,
' and a run of data tokens each followed by a length-prefixed value, closed by a footer byte, so a
' reader can skip data tokens it does not know. Decoding reverses this: it checks the headers,
' unpacks the body into a temporary file, hands each group to a decoder that appends to cMCLData,
' and then strips the IED name from stored domains. Decode_MCB_Header sets per-instance feature
' flags that the group decoders later copy into the result, so it has to run before them on the
' same cMCB.
Imports System.IO
Imports SCLLib
Imports gMsgBox

Partial Public Class cMCB

    ''' <summary>
    ''' Holds the resource text of the most recent encode or decode failure. The catch blocks set it
    ''' and nothing here clears it on success, so a caller should check the Boolean result before
    ''' reading it.
    ''' </summary>
    Public ErrorMessage As String = String.Empty
    ''' <summary>
    ''' When True, a failure also opens a modal message box. Set it to False for unattended use;
    ''' ErrorMessage and the return value still report the failure.
    ''' </summary>
    Public ShowMessages As Boolean = True

    ''' <summary>
    ''' Raised at the start of the MCB header and of each group encoder or decoder, with a resource
    ''' string naming that section, so a listener can show progress while a file is processed.
    ''' </summary>
    Public Event StatusMessage(ByVal Msg As String)

#Region "MCB header definitions"

    ''' <summary>
    ''' Bit width passed to cPacker for packing on encode and for unpacking on decode. Both sides
    ''' must use the same value, or the unpacked body will not match the bytes that were packed.
    ''' </summary>
    Private Const MCL_PACKING_BITS As Integer = 13 '19/11/2007 Added proper packing/unpacking
    ''' <summary>
    ''' Two-letter functional constraint suffixes. Encode_DatasetDetails uses them to tell a dataset
    ''' that holds a single FC reference apart from one that lists full member paths.
    ''' </summary>
    Private m_FCs() As String = {"BR", "CF", "CO", "DC", "EX", "GO", "GS", "LG", _
                                        "MS", "MX", "RP", "SE", "SG", "SP", "ST", "SV", _
                                        "US", "XX"}
    ''' <summary>
    ''' Highest minor revision accepted for major version 1. Decode_MCB_Header and the courier
    ''' header check reject newer minors, and LatestMinorRevision reports this value.
    ''' </summary>
    Private m_MCL_Version1_Minor As Byte = 1
    ''' <summary>
    ''' Highest minor revision accepted for major version 2. It is used in the same version checks
    ''' as the major 1 limit and is also reported by LatestMinorRevision.
    ''' </summary>
    Private m_MCL_Version2_Minor As Byte = 1
    ''' <summary>
    ''' Three-byte file signature. Encode_MCB_Header writes it first (after any protocol header) and
    ''' Decode_MCB_Header compares it byte by byte.
    ''' </summary>
    Private m_FileHeader() As Byte = {&H4D, &H43, &H4C} 'mcl in ascii bytes...
#End Region

#Region "Class methods"

    ''' <summary>
    ''' Encode MCL Object class to a physical MCB file
    ''' </summary>
    ''' <param name="MCLObject">MCLObject class to be encoded</param>
    ''' <param name="IEDIDObject">IED identification class</param>
    ''' <param name="OutputFile">Physical file path to Output file</param>
    ''' <returns>True if successful</returns>
    ''' <remarks>This function will create the MCB file</remarks>
    Public Function EncodeMCLToMCB(ByVal MCLObject As cMCLData, _
                                   ByVal IEDIDObject As cIEDIdentification, _
                                   ByVal OutputFile As String) As Boolean
        ' Becomes True only after the footer byte is written. Any exception on the way leaves the
        ' method returning False, including the one Encode_MCB_Header throws for a zero major
        ' version.
        Dim bSuccess As Boolean = False

        ' The streams and the temp file name are declared outside the Try, so the Finally block
        ' can close and delete whatever was created before a failure.
        Dim fs As FileStream = Nothing
        Dim packingfs As FileStream = Nothing
        Dim bWriter As BinaryWriter = Nothing
        Dim packingWriter As BinaryWriter = Nothing
        Dim tmpUnpacked As String = Nothing


        ' The validator is built from the data's own version and decides which optional groups and
        ' fields are written, so MCLObject.Version must be set before encoding.
        Dim oValidator As New cMCL_version_validator(MCLObject)
        Try


            'V1.1 Determine if using version 1.1 MCL format
            Dim bV1_1 As Boolean = False
            ' Gates the second Ethernet group below. The test requires a major version of 2 or
            ' more with a nonzero minor, so 2.1 qualifies while 1.1 and 2.0 do not.
            ' Encode_PublishingDetails repeats the same test for its extra fields.
            If (MCLObject.Version.Major_version >= 2 AndAlso MCLObject.Version.Minor_version > 0) Then
                bV1_1 = True
            End If

            ' Get a temp file that packing algorithm will use... 
            tmpUnpacked = Path.GetTempFileName()

            ' BinaryWrite used to build file...
            fs = New FileStream(OutputFile, FileMode.Create, FileAccess.ReadWrite, FileShare.Read)
            ' The temp file receives every group after the SCL header. It is first written
            ' unpacked and later packed in place.
            packingfs = New FileStream(tmpUnpacked, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read)

            ' The output writer gets the protocol header, the MCB header and the SCL header
            ' directly. The packed body and the footer are appended to it later.
            bWriter = New BinaryWriter(fs)
            ' All remaining group encoders write through this writer into the temp file rather
            ' than into the output.
            packingWriter = New BinaryWriter(packingfs)

            ' A text protocol header is written only for some IED types. Otherwise the file starts
            ' directly with the signature, which is what DecodeProtocolHeader expects for a plain
            ' file.
            EncodeProtocolHeader(bWriter, MCLObject, IEDIDObject)

            ' Begin MCL file by defining its version
            Encode_MCB_Header(bWriter, MCLObject.Version)

            ' The SCL header group goes straight to the output and is never packed. The decoder
            ' copies bytes up to the first group footer as they are and only unpacks what follows,
            ' so this group must stay first and unpacked.
            Encode_SCLHeader(bWriter, MCLObject)

            '13-08-07 - Certain sections of the file are now packed. 
            'Therefore we must create a temp packing file.. Logic to define if packing will be
            'used is in packing algorithm...
            Encode_EthernetDetails(packingWriter, MCLObject, oValidator)
            If bV1_1 Then
                ' The second port's addresses go in their own group right after the first Ethernet
                ' group.
                Encode_EthernetDetails_2(packingWriter, MCLObject, oValidator)
            End If
            ' Encode_SNTPDetails picks the flat or the structured SNTP layout from the validator.
            Encode_SNTPDetails(packingWriter, MCLObject, oValidator)
            Encode_PublishingDetails(packingWriter, MCLObject, oValidator)
            Encode_ExternalBinding(packingWriter, MCLObject, oValidator)
            ' Configured data attributes are encoded without the validator, so no
            ' version-dependent choices apply inside that group.
            Encode_ConfDataAttributes(packingWriter, MCLObject)
            ' Dataset and report control block groups are written only for versions the validator
            ' says support them. Encode_DatasetDetails also requires the datasets to be marked
            ' configurable.
            If oValidator.Version_supports_datasets Then
                Encode_DatasetDetails(packingWriter, MCLObject)
            End If
            If oValidator.Version_supports_RCBs Then
                Encode_RCB_Config_Details(packingWriter, MCLObject)
            End If

            ' Pack data...move bytes from unpacked file to packed file...
            If Not packingWriter Is Nothing Then
                ' The temp file is closed before packing so cPacker can open and rewrite it. The
                ' Finally block closes these again, which covers the case where an exception skips
                ' this point.
                packingWriter.Close()
            End If
            If Not packingfs Is Nothing Then
                packingfs.Close()
            End If
            ' Packing reads and writes the same temp file and replaces its unpacked contents. For
            ' versions without packing, the groups are copied exactly as written.
            If (oValidator.Version_supports_packing AndAlso File.Exists(tmpUnpacked)) Then
                Dim oPacker As New cPacker(MCL_PACKING_BITS)
                oPacker.Pack_data(tmpUnpacked, tmpUnpacked)
            End If

            ' The body, packed or not, is appended after the SCL header in a single write.
            If File.Exists(tmpUnpacked) Then
                ' Read in packed file and write bytes to stream...
                bWriter.Write(File.ReadAllBytes(tmpUnpacked))
            End If
            ' On success the temp file is removed here. The Finally block also deletes it for the
            ' failure paths.
            If File.Exists(tmpUnpacked) Then
                File.Delete(tmpUnpacked)
            End If

            ' The footer must be the last byte of the file. The decoder reads everything after the
            ' SCL header except this final byte as packed data.
            WriteFileFooterToken(bWriter)

            bSuccess = True
        Catch ex As Exception
            ' Every exception, from file access, the packer or any encoder, is turned into the
            ' same generic message and a False result.
            ErrorMessage = My.Resources.ERROR_ENCODING_FAIL
            If ShowMessages Then gMsgBox.MessageBox.Show(My.Resources.ERROR_ENCODING_FAIL, My.Resources.VALUE_MCB, Buttons.OK_Only, InfoIcon.Error_Icon, ButtonsLayout.Stacked)
        Finally
            If Not bWriter Is Nothing Then
                bWriter.Close()
            End If
            If Not fs Is Nothing Then
                fs.Close()
            End If
            If Not packingWriter Is Nothing Then
                packingWriter.Close()
            End If
            If Not packingfs Is Nothing Then
                packingfs.Close()
            End If
            ' Deletes the temp file if an exception came before the normal deletion above.
            If File.Exists(tmpUnpacked) Then
                File.Delete(tmpUnpacked)
            End If
        End Try
        Return bSuccess
    End Function

    Public Function EncodeBlankMCB(ByVal OutputFile As String, _
                                         ByVal Version As cMCL_Version_info) As Boolean
        ' Writes a file with no configuration groups. It contains only the signature, the version
        ' and the footer.
        Dim bSuccess As Boolean = False
        Dim fs As FileStream = Nothing
        Dim bWriter As BinaryWriter = Nothing
        Try
            fs = New FileStream(OutputFile, FileMode.Create, FileAccess.ReadWrite, FileShare.Read)
            bWriter = New BinaryWriter(fs)

            ' The signature, two version bytes and the footer make six bytes. That is exactly the
            ' length DecodeMCLFromMCB treats as a header-only file.
            Encode_MCB_Header(bWriter, Version)

            WriteFileFooterToken(bWriter)

            bSuccess = True
        Catch ex As Exception
            ErrorMessage = My.Resources.ERROR_ENCODING_FAIL
            If ShowMessages Then gMsgBox.MessageBox.Show(My.Resources.ERROR_ENCODING_FAIL, My.Resources.VALUE_MCB, Buttons.OK_Only, InfoIcon.Error_Icon, ButtonsLayout.Stacked)
        Finally
            ' Closing the BinaryWriter also closes the FileStream it wraps.
            If Not bWriter Is Nothing Then
                bWriter.Close()
            End If
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' Decode physical MCB file to MCL Object class
    ''' </summary>
    ''' <param name="MCBFilename">Physical MCB Filepath</param>
    ''' <param name="MCLObject">MCLData Object to decode too</param>
    ''' <param name="IEDIDObject">IED ID class to decode too</param>
    ''' <returns>True if successful</returns>
    Public Function DecodeMCLFromMCB(ByVal MCBFilename As String, _
                                     ByRef MCLObject As cMCLData, _
                                     ByRef IEDIDObject As cIEDIdentification) _
                                     As Boolean

        ' Both handles are reassigned when an unpacked temp file replaces the input file, and the
        ' Finally block closes whichever pair is current.
        Dim fs As FileStream = Nothing
        Dim br As BinaryReader = Nothing
        ' A temp file name is reserved before the Try, so the Finally block can delete it on every
        ' path, whether or not unpacking ran.
        Dim temporaryUnpackedFilename As String = Path.GetTempFileName()


        ' Edition 1 is set before anything is read. None of the decoders in this class change it.
        MCLObject.IEC_Ed = IEC_Edition.Edition_1
        Try
            Dim bSuccess As Boolean = False
            fs = New FileStream(MCBFilename, FileMode.Open, FileAccess.Read, FileShare.Read)

            If Not fs Is Nothing Then
                br = New BinaryReader(fs)
                ' For a courier file, the text header is consumed from br here. For a plain file,
                ' br stays at offset 0 so the signature check starts at the beginning. If neither
                ' header is recognised, execution leaves the Try without a Return and the function
                ' returns False.
                If DecodeProtocolHeader(MCBFilename, br, MCLObject, IEDIDObject) Then
                    IEDIDObject.MelrovexIED = True
                    IEDIDObject.Filename = MCBFilename

                    ' Decode_MCB_Header checks the signature and version and sets the feature
                    ' flags. A False result also leads to the implicit False return.
                    If Decode_MCB_Header(br, MCLObject) Then
                        'MCB has only header data.
                        If br.BaseStream.Length <= 6 Then
                            ' emtpy file - no data - contains mcl header...
                            br.Close()
                            fs.Close()
                            ' A file of six bytes or fewer holds only the header and the footer,
                            ' as EncodeBlankMCB writes. Nothing more is parsed, and the object
                            ' keeps only its version.
                            Return True
                        End If

                        ''''''''''''''''''''''from here on data has been packed...'''''''''''''''''''''''''''''
                        Dim oValidator As New cMCL_version_validator(MCLObject)
                        Dim oPacker As cPacker

                        ' Without packing support, the rest of the input file is parsed directly.
                        ' With it, the file is rebuilt unpacked in the temp file and reopened
                        ' before parsing.
                        If oValidator.Version_supports_packing Then
                            ' Get a temp file that unpacker algorithm will use... 
                            Dim unpackingfs As New FileStream(temporaryUnpackedFilename, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.Read)
                            ' The temp file is rebuilt as SCL header group, unpacked groups, then
                            ' footer, which is the same layout an unpacked file has after its
                            ' version bytes.
                            Dim unpackingbw As New BinaryWriter(unpackingfs)
                            ' we read in all bytes from file upto where we encounter the group footer 253
                            ' this will contain details of how many bytes are included per unit...
                            Try
                                ' If the footer comes right after the version bytes, there is no
                                ' body, so the method returns True without unpacking and without
                                ' an SCL header.
                                Dim bCh As Byte = br.ReadByte
                                If bCh = FILE_FOOTER_TOKEN Then
                                    ' this is an empty file with no data that contains SCL details.. so no unpacking needed
                                    unpackingbw.Close()
                                    unpackingfs.Close()
                                    br.Close()
                                    fs.Close()
                                    If File.Exists(temporaryUnpackedFilename) Then File.Delete(temporaryUnpackedFilename)
                                    Return True
                                End If
                                ' Copies bytes unchanged up to and including the first group
                                ' footer. That footer closes the unpacked SCL header group written
                                ' by Encode_SCLHeader.
                                While True
                                    unpackingbw.Write(bCh)
                                    If bCh = GROUP_FOOTER_TOKEN Then Exit While
                                    bCh = br.ReadByte
                                End While

                            ' at this point we are at the end of header...followed by data that needs to be unpacked..
                            Dim bDataToBeUnpacked() As Byte = br.ReadBytes(CInt(fs.Length - fs.Position - 1))
                            Dim bUnpackedBytes() As Byte = New Byte() {}

                            ' V1.1 V: 07-05-2008 Corrected number of bits...
                            oPacker = New cPacker(MCL_PACKING_BITS) 'V1.1 - Changed to using class variable
                            ' Unpacks the bytes read just above, which stop before the final
                            ' footer byte. For a 100-byte file with the stream at offset 40, that
                            ' is 100 - 40 - 1 = 59 bytes.
                            oPacker.Unpack_data(bDataToBeUnpacked, bUnpackedBytes)
                            unpackingbw.Write(bUnpackedBytes)

                            ' The footer left out of the packed read is added back, so the group
                            ' loop below has a terminator.
                            WriteFileFooterToken(unpackingbw)

                            Catch ex As Exception
                                ' The temp writer and stream are closed before rethrowing, so the
                                ' outer Finally can delete the temp file and the outer catch can
                                ' report the failure.
                                unpackingbw.Close()
                                unpackingfs.Close()
                                Throw ex
                            End Try

                            ' The input file is closed and the temp file is reopened, so br now
                            ' reads the SCL header group followed by the unpacked groups.
                            unpackingbw.Close()
                            unpackingfs.Close()
                            br.Close()
                            fs.Close()

                            ' reopen the unpacked file
                            fs = New FileStream(temporaryUnpackedFilename, FileMode.Open, FileAccess.Read, FileShare.Read)
                            br = New BinaryReader(fs)
                        End If
                        'Check if rejuvinated IED 19/10/2007
                        IEDIDObject.bRejuv = oValidator.IsRejuvenated
                        ' Set from the validator, which is built from the decoded version, before
                        ' any group is read.
                        Dim bOkay As Boolean = True
                        Dim nCh As Byte
                        nCh = ReadIdentifierToken(br)
                        ' Reads groups until the file footer. A byte other than a group header
                        ' where a group should start, or an unknown group token, stops decoding
                        ' with False. Unknown data tokens inside a known group are skipped
                        ' instead.
                        While nCh <> FILE_FOOTER_TOKEN And bOkay = True
                            If nCh = GROUP_HEADER_TOKEN Then
                                Select Case ReadGroupHeaderToken(br)
                                    Case GROUPTOKEN_SCLVERSION
                                        bOkay = Decode_SCLHeader(br, MCLObject)
                                        ' The SCL identifier and version are copied into the IED
                                        ' identification after every SCL header group.
                                        IEDIDObject.SCLHeader.HeaderID = MCLObject.IEDDetails.SCLID
                                        IEDIDObject.SCLHeader.HeaderVersion = MCLObject.IEDDetails.SCLVersion

                                    Case GROUPTOKEN_ETHERNETCONFIG
                                        bOkay = Decode_EthernetDetails(br, MCLObject)
                                        ' The IED, access point and subnetwork names are copied
                                        ' into the IED identification once the first Ethernet
                                        ' group is read.
                                        IEDIDObject.IEDName = MCLObject.IEDDetails.IEDName
                                        IEDIDObject.APName = MCLObject.CommunicationsConfig.APName 'V1.1 07-05-2008
                                        IEDIDObject.SubNetworkName = MCLObject.CommunicationsConfig.Subnetwork_name 'V1.1 07-05-2008

                                    Case GROUPTOKEN_ETHERNETCONFIG_2
                                        bOkay = Decode_EthernetDetails_2(br, MCLObject)
                                        IEDIDObject.SubNetName2 = MCLObject.CommunicationsConfig.SubNet2Name

                                    ' Each flat group adds one SNTP server, while a structured
                                    ' group carries all servers at once. Either form is accepted.
                                    Case GROUPTOKEN_FLAT_SNTPCONFIG
                                        bOkay = Decode_SNTPDetails_Flat(br, MCLObject)

                                    Case GROUPTOKEN_STRUCT_SNTPCONFIG
                                        bOkay = Decode_SNTPDetails_Structured(br, MCLObject)

                                    Case GROUPTOKEN_PUBLISHING
                                        bOkay = Decode_PublishingDetails(br, MCLObject)

                                    Case GROUPTOKEN_EXTERNALBINDING
                                        bOkay = Decode_ExternalBinding(br, MCLObject)

                                    Case GROUPTOKEN_CONFATTR
                                        bOkay = Decode_ConfDataAttribute(br, MCLObject)

                                    Case GROUPTOKEN_DATASET_FULL
                                        bOkay = Decode_DatasetDetails_Full(br, MCLObject)

                                    Case GROUPTOKEN_DATASET_FC
                                        bOkay = Decode_DatasetDetails_FC(br, MCLObject)

                                    Case GROUPTOKEN_RCB_CONFIG
                                        bOkay = Decode_RCB_Config_Details(br, MCLObject)

                                    Case Else
                                        bOkay = False
                                End Select
                            Else
                                bOkay = False
                            End If
                            ' The token after each group's footer is read here, so each group
                            ' decoder must stop exactly after consuming its own footer byte.
                            nCh = ReadIdentifierToken(br)
                        End While
                        If bOkay = True Then
                            ' The IED name prefix is stripped only when every group decoded. A
                            ' decode that fails partway returns False and leaves partial data in
                            ' MCLObject.
                            Perform_post_processing(MCLObject)
                        End If
                        Return bOkay
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception, including a read past the end of a truncated file, becomes the
            ' generic decode failure and a False result.
            ErrorMessage = My.Resources.ERROR_DECODING_FAIL
            If ShowMessages Then gMsgBox.MessageBox.Show(My.Resources.ERROR_DECODING_FAIL, My.Resources.VALUE_MCB, Buttons.OK_Only, InfoIcon.Error_Icon, ButtonsLayout.Stacked)
            Return False
        Finally
            If Not br Is Nothing Then
                br.Close()
            End If
            If Not fs Is Nothing Then
                fs.Close()
            End If
            ' Removes the temp file on every path. It exists even when unpacking never ran,
            ' because GetTempFileName creates it.
            If File.Exists(temporaryUnpackedFilename) Then
                File.Delete(temporaryUnpackedFilename)
            End If
        End Try
    End Function
    'V1.1 Return latest minor revision identifer for specific version
    ''' <summary>
    ''' Default property for obtaining latest minor revision identifer for specific version
    ''' </summary>
    ''' <param name="MajorVersion">MCL_Version enumeration</param>
    ''' <returns>Latest minor revision identifer for input version</returns>
    ''' <remarks>Called via 'latest_version' = cMCB(MCL_Version.V1_x)</remarks>
    Public Default ReadOnly Property LatestMinorRevision(ByVal MajorVersion As MCL_Version) As Byte
        Get
            ' Major versions other than the two known ones report 0.
            Select Case MajorVersion
                Case MCL_Version.V1_x
                    Return m_MCL_Version1_Minor
                Case MCL_Version.V2_x
                    Return m_MCL_Version2_Minor
                Case Else
                    Return 0
            End Select
        End Get
    End Property


#End Region

#Region "Encoding and Decoding Methods"

#Region "Protocol header"
    ''' <summary>
    ''' Encode MCB protocol header (courier or other)
    ''' </summary>
    ''' <param name="bWriter">initialized binary writer to MCB file stream</param>
    ''' <param name="MCLObject">MCL data object to encode</param>
    ''' <remarks>Valid IED ID class object required to encode protocol header for Melrovex Midos IEDs</remarks>
    Private Sub EncodeProtocolHeader(ByVal bWriter As BinaryWriter, ByVal MCLObject As cMCLData, ByVal IED As cIEDIdentification)

        ' not sure this will hold true for all IEDS...so we need another class...
        If IED.IEDType Like "P?4*" Then
            ' Like matches "P", any one character, then "4" followed by anything. A type such as
            ' PA4B therefore gets a courier header, while PA3B gets none.
            EncodeCourierProtocolHeader(bWriter, MCLObject.Version, IED)
        End If

    End Sub

    ''' <summary>
    ''' Decode MCB protocol header (courier or other)
    ''' </summary>
    ''' <param name="bReader">Initialized binary reader to MCB file stream</param>
    ''' <param name="MCLObject">MCL data object to decode too</param>
    ''' <param name="IED">IED identification class to decode too</param>
    ''' <returns>True if successful</returns>
    ''' <remarks>Valid IED ID class object required to decode protocol header</remarks>
    Public Function DecodeProtocolHeader(ByVal Filename As String, ByVal bReader As BinaryReader, _
                                  ByRef MCLObject As cMCLData, _
                                  ByRef IED As cIEDIdentification) As Boolean


        ' Stays False when neither header is recognised, so DecodeMCLFromMCB stops early.
        Dim bReturn As Boolean = False
        ' A separate TextFieldParser opens the file by name to peek at its first characters
        ' without moving bReader.
        Dim tpf As New Microsoft.VisualBasic.FileIO.TextFieldParser(Filename)
        Try
            ' The courier text is checked first. Only that branch consumes bytes from bReader; the
            ' plain branch leaves the reader at offset 0.
            If String.Equals(tpf.PeekChars("APP: Courier".Length), "APP: Courier") Then
                ' not sure this will hold true for all IEDS...so we need another class...
                bReturn = DecodeCourierProtocolHeader(bReader, MCLObject, IED)
            ElseIf String.Equals(tpf.PeekChars("MCL".Length), "MCL") Then
                ' file header is 3 characters mcl followed by two byte values for version.
                ' Custom code assumes purely mcb file...(does not include courier info, etc) 
                bReturn = True
            End If
        Finally
            ' Closed in Finally, so this second handle on the file is released even if peeking
            ' throws.
            tpf.Close()
        End Try
        Return bReturn
    End Function

#End Region

#Region "MCB Header"
    Private Sub Encode_MCB_Header(ByVal bWriter As BinaryWriter, ByRef Version As cMCL_Version_info)

        RaiseEvent StatusMessage(My.Resources.STATUS_MCL_HEADER)
        ' The signature is written before the version check, so a rejected version still leaves
        ' bytes in the stream before the exception reaches the caller.
        bWriter.Write(m_FileHeader)

        ' A zero major version throws here. Both encoders catch the exception and return False.
        If Version.Major_version = 0 Then
            Throw New Exception("Version has not been set in MCL Data - Can not save data...")
        End If
        ' Major and minor take one byte each, so signature plus version is five bytes.
        bWriter.Write(CByte(Version.Major_version))
        bWriter.Write(CByte(Version.Minor_version))

    End Sub

    ''' <summary>
    ''' Decode the MCB header and check the version is supported by the current software version
    ''' </summary>
    ''' <param name="bReader"></param>
    ''' <param name="MCLObject"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Decode_MCB_Header(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        RaiseEvent StatusMessage(My.Resources.STATUS_MCL_HEADER)
        Dim len As Integer
        Dim bHeader() As Byte
        ' Reads as many bytes as the signature has and compares them in order. The first mismatch
        ' returns False.
        bHeader = bReader.ReadBytes(m_FileHeader.Length)
        len = 0
        For Each b As Byte In bHeader
            If b <> m_FileHeader(len) Then
                Return False
            End If
            len += 1
        Next

        ' The two version bytes follow the signature directly.
        MCLObject.Version.Major_version = CType(bReader.ReadByte, MCL_Version)
        MCLObject.Version.Minor_version = bReader.ReadByte()
        'V1.1 New version checking of valid version file.
        'V1.1 Sets validity flags for newer features.
        If MCLObject.Version.Major_version = MCL_Version.V1_x Then
            ' Refuses a file whose minor revision is newer than this library allows for its major
            ' version, and refuses any other major version. With a limit of 1, a 1.2 file fails
            ' here.
            If MCLObject.Version.Minor_version > m_MCL_Version1_Minor Then
                Return False
            End If
        ElseIf MCLObject.Version.Major_version = MCL_Version.V2_x Then
            If MCLObject.Version.Minor_version > m_MCL_Version2_Minor Then
                Return False
            End If
        Else
            Return False
        End If

        ' A 1.0 file sets the three flags False. A 1.1 file or any 2.x file sets them
        ' True, and the group decoders copy them into the decoded object.
        If MCLObject.Version.Major_version = MCL_Version.V1_x Then
            If MCLObject.Version.Minor_version >= 1 Then
                Allow_V1_1_features()
            Else
                ' The flags are instance fields, so they are reset explicitly; otherwise values
                ' from an earlier decode on the same cMCB would remain.
                m_Configurable_dataset_allowed = False
                m_Configurable_RCBs_allowed = False
                m_Configurable_GCB_dataset_allowed = False
            End If
        ElseIf MCLObject.Version.Major_version = MCL_Version.V2_x Then
            Allow_V1_1_features()
        End If

        'this version is supported. Allow decoding of all fields...
        Return True

    End Function

    ''' <summary>
    ''' Sets all three feature flags together. It is called for major 1 files with minor 1 or more
    ''' and for every 2.x file.
    ''' </summary>
    Private Sub Allow_V1_1_features()
        m_Configurable_dataset_allowed = True
        m_Configurable_RCBs_allowed = True
        m_Configurable_GCB_dataset_allowed = True

    End Sub
#End Region

#Region "SCL Header"

    Private Sub Encode_SCLHeader(ByVal bWriter As BinaryWriter, ByVal MCLObject As cMCLData)

        RaiseEvent StatusMessage(My.Resources.STATUS_SCL_HEADER)
        ' indicate start of SCL HEADER group
        WriteGroupHeaderToken(bWriter)
        ' Writes the three data tokens in the fixed order 1, 2, 3. DecodeSCLHeader requires that
        ' order, while Decode_SCLHeader accepts any order.
        WriteIdentifierToken(bWriter, GROUPTOKEN_SCLVERSION)
        WriteIdentifierToken(bWriter, DATATOKEN_SCLVERSION_FILEIDENTIFIER)
        WriteDataElementData(bWriter, MCLObject.IEDDetails.SCLID)
        WriteIdentifierToken(bWriter, DATATOKEN_SCLVERSION_FILEVERSION)
        WriteDataElementData(bWriter, MCLObject.IEDDetails.SCLVersion)
        WriteIdentifierToken(bWriter, DATATOKEN_UNIQUE_ID)
        WriteDataElementData(bWriter, MCLObject.IEDDetails.UniqueID)
        ' end of SCL Header
        WriteGroupFooterToken(bWriter)

    End Sub

   ''' <summary>
   ''' Public entry point that writes only the SCL header group to a caller's writer.
   ''' </summary>
   Public Sub EncodeSCLHeader(ByVal bWriter As BinaryWriter, ByVal MCLObject As cMCLData)
        Encode_SCLHeader(bWriter, MCLObject)
    End Sub

    Private Function Decode_SCLHeader(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        RaiseEvent StatusMessage(My.Resources.STATUS_SCL_HEADER)
        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte

        ' Reads data tokens until the group footer. The caller has already consumed the group
        ' header and the group token.
        bIdentifier = ReadIdentifierToken(bReader)
        While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
            Select Case bIdentifier
                Case DATATOKEN_SCLVERSION_FILEIDENTIFIER
                    ReadDataElementData(bReader, MCLObject.IEDDetails.SCLID)
                Case DATATOKEN_SCLVERSION_FILEVERSION
                    ReadDataElementData(bReader, MCLObject.IEDDetails.SCLVersion)
                Case DATATOKEN_UNIQUE_ID
                    ReadDataElementData(bReader, MCLObject.IEDDetails.UniqueID)
                Case Else
                    ' Unknown tokens are skipped using their length prefix, so a header with extra
                    ' fields still decodes.
                    bOkay = Skip_unsupported_token(bReader)
            End Select
            bIdentifier = ReadIdentifierToken(bReader)
        End While
        Return bOkay
    End Function

    Public Function DecodeSCLHeader(ByVal bReader As BinaryReader) As Boolean

        Dim sHeaderID As New Text.StringBuilder

        RaiseEvent StatusMessage(My.Resources.STATUS_SCL_HEADER)
        ' Starts as False, so each Exit Function on a mismatch returns False. Only a fully
        ' matching group reaches True.
        DecodeSCLHeader = False

        ' first three characters read MUST be header byte 254 followed by GROUPTOKEN_SCLVERSION (1) 
        '   and DATATOKEN_SCLVERSION_FILEIDENTIFIER (1)
        If ReadIdentifierToken(bReader) <> GROUP_HEADER_TOKEN _
           OrElse ReadIdentifierToken(bReader) <> GROUPTOKEN_SCLVERSION _
           OrElse ReadIdentifierToken(bReader) <> DATATOKEN_SCLVERSION_FILEIDENTIFIER Then
            Exit Function
        Else
            ' The value is read into a temporary copy produced by ToString and then discarded. The
            ' stream moves past it but nothing is kept, because this function only checks the
            ' structure.
            ReadDataElementData(bReader, sHeaderID.ToString)
            ' next token in header MUST be DATATOKEN_SCLVERSION_FILEVERSION
            If ReadIdentifierToken(bReader) <> DATATOKEN_SCLVERSION_FILEVERSION Then
                Exit Function
            Else
                ReadDataElementData(bReader, sHeaderID.ToString)
                ' next token in header MUST be DATATOKEN_UNIQUE_ID
                If ReadIdentifierToken(bReader) <> DATATOKEN_UNIQUE_ID Then
                    Exit Function
                Else
                    ReadDataElementData(bReader, sHeaderID.ToString)
                    ' next token in header MUST be GROUP_FOOTER_TOKEN
                    If ReadIdentifierToken(bReader) <> GROUP_FOOTER_TOKEN Then
                        Exit Function
                    End If
                End If
            End If
        End If
        ' at least identifier as it should be
        DecodeSCLHeader = True
    End Function
#End Region

#Region "Ethernet Details"
    Private Sub Encode_EthernetDetails(ByVal bWriter As BinaryWriter, _
                                       ByVal MCLObject As cMCLData, _
                                       Optional ByRef pValidator As cMCL_version_validator = Nothing)

        RaiseEvent StatusMessage(My.Resources.STATUS_ETHERNET_CONFIGURATION)
        ' indicate start of ethernet config group
        WriteGroupHeaderToken(bWriter)
        WriteIdentifierToken(bWriter, GROUPTOKEN_ETHERNETCONFIG)

        ' ethernet config ip...
        WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_IPADDDRESS)
        ' Each address is written as four bytes through WriteIPAddress.
        WriteIPAddress(bWriter, MCLObject.CommunicationsConfig.Addresses.IPAddress)
        WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_SUBNETMASK)
        WriteIPAddress(bWriter, MCLObject.CommunicationsConfig.Addresses.SubNetMask)
        ' ethernet config gateway...
        WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_GATEWAY)
        WriteIPAddress(bWriter, MCLObject.CommunicationsConfig.Addresses.Gateway)

        ' Default media is optional and is written only when it is flagged as present.
        If MCLObject.CommunicationsConfig.DefaultMedia_Present = True Then
            ' ethernet config default media
            WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_DEFAULTMEDIA)
            Select Case MCLObject.CommunicationsConfig.DefaultMedia
                Case MediaType.FOC
                    WriteDataElementData(bWriter, ENUM_DEFAULTMEDIA_FOC)
                Case MediaType.BaseT10
                    WriteDataElementData(bWriter, ENUM_DEFAULTMEDIA_10BASET)
            End Select
        End If
        ' ethernet config timeout...
        WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_TIMEOUT)
        WriteDataElementVariableSizedNumber(bWriter, MCLObject.CommunicationsConfig.Timeout)
        ' ethernet config iedname...
        WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_IEDNAME)
        WriteDataElementData(bWriter, MCLObject.IEDDetails.IEDName)
        ' ethernet config tcp keep alive...
        WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_TCPKEEPALIVE)
        WriteDataElementVariableSizedNumber(bWriter, MCLObject.CommunicationsConfig.TCPKeepAlive)
        ' The subnetwork and access point names are added only when a validator is passed and
        ' reports support. They use tokens 8 and 9 in the same group, so a reader that does not
        ' know them can skip them by length.
        If Not pValidator Is Nothing Then
            'V1.1 V: 07-05-2008 New fields
            If pValidator.Version_supports_Comms_APName_and_Subnetwork Then
                WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_SUBNETWORK)
                WriteDataElementData(bWriter, MCLObject.CommunicationsConfig.Subnetwork_name)
                WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_APNAME)
                WriteDataElementData(bWriter, MCLObject.CommunicationsConfig.APName)
            End If
        End If

        ' end of ethernet group
        WriteGroupFooterToken(bWriter)


    End Sub

    Private Sub Encode_EthernetDetails_2(ByVal bWriter As BinaryWriter, _
                                         ByVal MCLObject As cMCLData, _
                                         Optional ByRef pValidator As cMCL_version_validator = Nothing)

        RaiseEvent StatusMessage(My.Resources.STATUS_ETHERNET_CONFIGURATION_2)
        ' indicate start of ethernet config group
        WriteGroupHeaderToken(bWriter)
        ' The second port gets its own group token but reuses the first group's data token
        ' numbers. It adds only a subnetwork name, with no access point name.
        WriteIdentifierToken(bWriter, GROUPTOKEN_ETHERNETCONFIG_2)

        ' ethernet config ip...
        WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_IPADDDRESS)
        WriteIPAddress(bWriter, MCLObject.CommunicationsConfig.AddrEth2.IPAddress)
        WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_SUBNETMASK)
        WriteIPAddress(bWriter, MCLObject.CommunicationsConfig.AddrEth2.SubNetMask)
        ' ethernet config gateway...
        WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_GATEWAY)
        WriteIPAddress(bWriter, MCLObject.CommunicationsConfig.AddrEth2.Gateway)

        If Not pValidator Is Nothing Then
            'V1.1 V: 07-05-2008 New fields
            If pValidator.Version_supports_Comms_APName_and_Subnetwork Then
                WriteIdentifierToken(bWriter, DATATOKEN_ETHERNETCONFIG_SUBNETWORK)
                WriteDataElementData(bWriter, MCLObject.CommunicationsConfig.SubNet2Name)
            End If
        End If

        ' end of ethernet group
        WriteGroupFooterToken(bWriter)

    End Sub
    Private Function Decode_EthernetDetails(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        RaiseEvent StatusMessage(My.Resources.STATUS_ETHERNET_CONFIGURATION)
        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte
        Dim bMediaType As Byte

        bIdentifier = ReadIdentifierToken(bReader)
        ' A new address object is created before reading, so tokens missing from the file leave
        ' that object's defaults and not values from an earlier decode.
        MCLObject.CommunicationsConfig.Addresses = New cAddress
        While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
            Select Case bIdentifier
                Case DATATOKEN_ETHERNETCONFIG_IPADDDRESS
                    ReadIPAddress(bReader, MCLObject.CommunicationsConfig.Addresses.IPAddress)

                Case DATATOKEN_ETHERNETCONFIG_SUBNETMASK
                    ReadIPAddress(bReader, MCLObject.CommunicationsConfig.Addresses.SubNetMask)

                Case DATATOKEN_ETHERNETCONFIG_GATEWAY
                    ReadIPAddress(bReader, MCLObject.CommunicationsConfig.Addresses.Gateway)

                Case DATATOKEN_ETHERNETCONFIG_DEFAULTMEDIA
                    ReadDataElementData(bReader, bMediaType)
                    ' An unrecognised media byte is consumed but leaves DefaultMedia unchanged.
                    Select Case bMediaType
                        Case ENUM_DEFAULTMEDIA_FOC
                            MCLObject.CommunicationsConfig.DefaultMedia = MediaType.FOC
                        Case ENUM_DEFAULTMEDIA_10BASET
                            MCLObject.CommunicationsConfig.DefaultMedia = MediaType.BaseT10
                        Case Else
                            ' new media not yet catered for in code?
                    End Select

                Case DATATOKEN_ETHERNETCONFIG_TIMEOUT
                    ReadDataElementVariableSizedNumber(bReader, MCLObject.CommunicationsConfig.Timeout)

                Case DATATOKEN_ETHERNETCONFIG_IEDNAME
                    ReadDataElementData(bReader, MCLObject.IEDDetails.IEDName)

                Case DATATOKEN_ETHERNETCONFIG_TCPKEEPALIVE
                    ReadDataElementVariableSizedNumber(bReader, MCLObject.CommunicationsConfig.TCPKeepAlive)
                Case DATATOKEN_ETHERNETCONFIG_SUBNETWORK
                    ReadDataElementData(bReader, MCLObject.CommunicationsConfig.Subnetwork_name)
                Case DATATOKEN_ETHERNETCONFIG_APNAME
                    ReadDataElementData(bReader, MCLObject.CommunicationsConfig.APName)

                Case Else
                    bOkay = Skip_unsupported_token(bReader)
            End Select

            bIdentifier = ReadIdentifierToken(bReader)
        End While
        Return bOkay

    End Function
    Private Function Decode_EthernetDetails_2(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        RaiseEvent StatusMessage(My.Resources.STATUS_ETHERNET_CONFIGURATION_2)
        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte

        bIdentifier = ReadIdentifierToken(bReader)
        ' Same approach as the first port: a new address object, then the tokens fill it in any
        ' order.
        MCLObject.CommunicationsConfig.AddrEth2 = New cAddress
        While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
            Select Case bIdentifier
                Case DATATOKEN_ETHERNETCONFIG_IPADDDRESS
                    ReadIPAddress(bReader, MCLObject.CommunicationsConfig.AddrEth2.IPAddress)

                Case DATATOKEN_ETHERNETCONFIG_SUBNETMASK
                    ReadIPAddress(bReader, MCLObject.CommunicationsConfig.AddrEth2.SubNetMask)

                Case DATATOKEN_ETHERNETCONFIG_GATEWAY
                    ReadIPAddress(bReader, MCLObject.CommunicationsConfig.AddrEth2.Gateway)

                Case DATATOKEN_ETHERNETCONFIG_SUBNETWORK
                    ReadDataElementData(bReader, MCLObject.CommunicationsConfig.SubNet2Name)

                Case Else
                    bOkay = Skip_unsupported_token(bReader)
            End Select

            bIdentifier = ReadIdentifierToken(bReader)
        End While
        Return bOkay

    End Function
#End Region
#Region "SNTP Details"

    Private Sub Encode_SNTPDetails(ByVal bWriter As BinaryWriter, _
                                   ByVal MCLObject As cMCLData, _
                                   Optional ByRef pValidator As cMCL_version_validator = Nothing)

        Dim bFlatVersion As Boolean

        RaiseEvent StatusMessage(My.Resources.STATUS_SNTP_CONFIGURATION)

        bFlatVersion = True 'defaults for V1.0 mcl file

        'V1.1 New combined SNTP struct
        If Not pValidator Is Nothing Then
            ' Without a validator the flat form is used. With one, the structured form is chosen
            ' whenever the validator supports it.
            bFlatVersion = Not pValidator.Version_supports_combined_SNTP_Struct
        End If

        If bFlatVersion Then
            Encode_SNTPDetails_Flat(bWriter, MCLObject, pValidator)
        Else
            Encode_SNTPDetails_Structured(bWriter, MCLObject, pValidator)
        End If

    End Sub

    Private Sub Encode_SNTPDetails_Flat(ByVal bWriter As BinaryWriter, _
                                        ByVal MCLObject As cMCLData, _
                                        Optional ByRef pValidator As cMCL_version_validator = Nothing)

        ' Writes one group per server, each repeating the shared poll rate. With no servers,
        ' nothing is written.
        For Each SNTPServer As cSNTPServer In MCLObject.SNTPConfig.SNTPServers
            ' start of SNTP config group
            WriteGroupHeaderToken(bWriter)
            WriteIdentifierToken(bWriter, GROUPTOKEN_FLAT_SNTPCONFIG)

            ' sntp config ip...
            WriteIdentifierToken(bWriter, DATATOKEN_SNTPCONFIG_IPADDRESS)
            WriteIPAddress(bWriter, SNTPServer.IPAddress)
            ' pollrate (SNTPServer class has obsolete Pollrate Attribute - use MCLObject.SNTPConfig value...
            WriteIdentifierToken(bWriter, DATATOKEN_SNTPCONFIG_POLLRATE)
            WriteDataElementVariableSizedNumber(bWriter, MCLObject.SNTPConfig.PollRate)

            ' end of sntp group
            WriteGroupFooterToken(bWriter)
        Next

    End Sub

    Private Sub Encode_SNTPDetails_Structured(ByVal bWriter As BinaryWriter, _
                                              ByVal MCLObject As cMCLData, _
                                              Optional ByRef pValidator As cMCL_version_validator = Nothing)


        ' Always writes exactly one group, even with no servers. Each server address appears as a
        ' repeated IP token.
        WriteGroupHeaderToken(bWriter)
        WriteIdentifierToken(bWriter, GROUPTOKEN_STRUCT_SNTPCONFIG)

        Dim nIsServer As Byte

        For Each SNTPServer As cSNTPServer In MCLObject.SNTPConfig.SNTPServers
            WriteIdentifierToken(bWriter, DATATOKEN_SNTPCONFIG_IPADDRESS)
            WriteIPAddress(bWriter, SNTPServer.IPAddress)
        Next

        ' The poll rate is written only when there is at least one server.
        If MCLObject.SNTPConfig.SNTPServers.Length > 0 Then
            ' sntp key poll rate (overides poll rate attribute from SNTP Server class
            WriteIdentifierToken(bWriter, DATATOKEN_SNTPCONFIG_POLLRATE)
            WriteDataElementVariableSizedNumber(bWriter, MCLObject.SNTPConfig.PollRate)
        End If

        ' sntp server or client which is it...
        nIsServer = IIf(MCLObject.SNTPConfig.Time_server, ENUM_SNTP_STRATUM_ALL_LEVELS, ENUM_SNTP_STRATUM_PRI_SEC_LEVELS)
        ' Time_server True is stored as 1 and False as 2. The structured decoder maps 1 back to
        ' True and any other byte to False.
        WriteIdentifierToken(bWriter, DATATOKEN_SNTPCONFIG_IS_SERVER)
        WriteDataElementData(bWriter, nIsServer)
        ' end of sntp group
        WriteGroupFooterToken(bWriter)

    End Sub

    Private Function Decode_SNTPDetails_Flat(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        RaiseEvent StatusMessage(My.Resources.STATUS_SNTP_CONFIGURATION)
        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte

        ' Each flat group appends one server. ReDim Preserve grows the array by one, and the new
        ' slot is filled before the With block reads into it.
        ReDim Preserve MCLObject.SNTPConfig.SNTPServers(MCLObject.SNTPConfig.SNTPServers.Length)
        MCLObject.SNTPConfig.SNTPServers(MCLObject.SNTPConfig.SNTPServers.Length - 1) = New cSNTPServer
        With MCLObject.SNTPConfig.SNTPServers(MCLObject.SNTPConfig.SNTPServers.Length - 1)
            bIdentifier = ReadIdentifierToken(bReader)
            'Load sntp config until FOOTER TOKEN
            'FOOTER TOKEN indicates End ... of current sntp config
            While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
                Select Case bIdentifier
                    Case DATATOKEN_SNTPCONFIG_IPADDRESS
                        ReadIPAddress(bReader, .IPAddress)
                    Case DATATOKEN_SNTPCONFIG_POLLRATE
                        ''Depracated - Use MCLObject.SNTPconfig.Pollrate instead of SNTPServer.pollrate
                        ReadDataElementVariableSizedNumber(bReader, MCLObject.SNTPConfig.PollRate)
                    Case Else
                        bOkay = Skip_unsupported_token(bReader)
                End Select
                bIdentifier = ReadIdentifierToken(bReader)
            End While
        End With

        Return bOkay

    End Function

    Private Function Decode_SNTPDetails_Structured(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        RaiseEvent StatusMessage(My.Resources.STATUS_SNTP_CONFIGURATION)
        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte
        Dim bServerType As Byte
        'V1.1 Added multiple SNTP servers flag...
        With MCLObject.SNTPConfig
            bIdentifier = ReadIdentifierToken(bReader)
            'Load sntp config until FOOTER TOKEN
            'FOOTER TOKEN indicates End ... of current sntp config
            While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
                Select Case bIdentifier
                    Case DATATOKEN_SNTPCONFIG_IPADDRESS
                        ' Each IP token appends a server, so the server count equals the number of
                        ' IP tokens in the group.
                        ReDim Preserve .SNTPServers(.SNTPServers.Length)
                        .SNTPServers(.SNTPServers.Length - 1) = New cSNTPServer
                        ReadIPAddress(bReader, .SNTPServers(.SNTPServers.Length - 1).IPAddress)
                    Case DATATOKEN_SNTPCONFIG_POLLRATE
                        ' This is the true poll rate that applies to all encoded sntp servers...
                        ReadDataElementVariableSizedNumber(bReader, .PollRate)
                    Case DATATOKEN_SNTPCONFIG_IS_SERVER
                        ReadDataElementData(bReader, bServerType)
                        .Time_server = IIf(bServerType = 1, True, False)
                    Case Else
                        bOkay = Skip_unsupported_token(bReader)
                End Select
                bIdentifier = ReadIdentifierToken(bReader)
            End While
        End With
        Return bOkay

    End Function

#End Region
#Region "Publishing Details"
    Private Sub Encode_PublishingDetails(ByVal bWriter As BinaryWriter, _
                                         ByVal MCLObject As cMCLData, _
                                         Optional ByRef pValidator As cMCL_version_validator = Nothing)

        RaiseEvent StatusMessage(My.Resources.STATUS_PUBLISHING_CONFIGURATION)
        'V1.1 06-05-2008 - Flag to allow encoding of new fields ()
        Dim bV1_1 As Boolean = False
        ' Same test as in EncodeMCLToMCB: the extra address, VLAN and publish flag fields are
        ' written only for a major version of 2 or more with a nonzero minor.
        If (MCLObject.Version.Major_version >= 2 AndAlso MCLObject.Version.Minor_version > 0) Then
            bV1_1 = True
        End If


        ' Each service becomes its own publishing group. The decoder appends one service per
        ' group.
        For Each OutputService As cService In MCLObject.Publishing.Services

            ' start of pub config group
            WriteGroupHeaderToken(bWriter)
            WriteIdentifierToken(bWriter, GROUPTOKEN_PUBLISHING)

            ' pub config type (goose, sampled values, etc...) ...
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_TYPE)
            Select Case OutputService.Type
                Case eCommsService.GOOSE
                    WriteDataElementData(bWriter, ENUM_SERVICE_GOOSE)
                Case eCommsService.GSSE
                    WriteDataElementData(bWriter, ENUM_SERVICE_GSSE)
            End Select
            ' pub config appid...
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_APPID)
            WriteDataElementVariableSizedNumber(bWriter, OutputService.AppID)
            ' pub config goid...
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_GOID)
            WriteDataElementData(bWriter, OutputService.GoID)
            ' pub config macaddr...
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_MACADDR)
            WriteMACAddress(bWriter, OutputService.MACAddress)
            ' pub config datasetname (optional)...
            If OutputService.DataSet.Length > 0 Then
                WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_DATASET)
                WriteDataElementData(bWriter, OutputService.DataSet)
            End If
            ' pub config confrev...
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_CONFREV)
            WriteDataElementVariableSizedNumber(bWriter, OutputService.ConfRev)
            ' pub config vlan id
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_VLANIDENTIFIER)
            WriteDataElementVariableSizedNumber(bWriter, OutputService.VLANIdentifier)
            ' pub config vlam priority
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_VLANPRIORITY)
            WriteDataElementVariableSizedNumber(bWriter, OutputService.VLANPriority)
            ' pub config min/max times
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_MINTIME)
            WriteDataElementVariableSizedNumber(bWriter, OutputService.MinTime.Value)
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_MAXTIME)
            WriteDataElementVariableSizedNumber(bWriter, OutputService.MaxTime.Value)
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_INCREMENT)
            WriteDataElementVariableSizedNumber(bWriter, OutputService.Increment)
            ' pub config gcbname composed, and passed as string only...
            'V1.1 - Different GCB reference
            Dim bUse8_1_GcbRef As Boolean = False
            If Not pValidator Is Nothing Then
                bUse8_1_GcbRef = pValidator.Version_supports_8_1_GoCB_Ref
            End If
            WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_GCBNAME)
            If bUse8_1_GcbRef Then
                ' Builds the 8-1 reference from the IED name, the GCB name up to its last
                ' backslash, a $GO$ or $GS$ marker, and the text after that backslash, then turns
                ' backslashes into slashes. IED name IED1 with GCB name LD0\LLN0\gcb01 gives
                ' IED1LD0/LLN0$GO$gcb01.
                Dim sGcbRef_8_1 As String = MCLObject.IEDDetails.IEDName & _
                OutputService.GCBName.Substring(0, OutputService.GCBName.LastIndexOf("\"c)) & _
                IIf(OutputService.Type = eCommsService.GOOSE, "$GO$", "$GS$") & _
                OutputService.GCBName.Substring(OutputService.GCBName.LastIndexOf("\"c) + 1)

                sGcbRef_8_1 = sGcbRef_8_1.Replace("\", "/")
                WriteDataElementData(bWriter, sGcbRef_8_1)
            Else
                WriteDataElementData(bWriter, OutputService.GCBName)
            End If


            'V1.1 Added new fields without changing group token...
            If bV1_1 Then
                ' pub config macaddr2...
                WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_MACADDR_2)
                ' The second MAC address, AppID and VLAN values use their own token numbers 13 to
                ' 18 inside the same group, so a reader that does not know them skips them by
                ' length.
                WriteMACAddress(bWriter, OutputService.MACAddress2)
                ' pub config appid2...
                WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_APPID_2)
                WriteDataElementVariableSizedNumber(bWriter, OutputService.AppID2)
                ' pub config vlan id2
                WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_VLANIDENTIFIER_2)
                WriteDataElementVariableSizedNumber(bWriter, OutputService.VLANIdentifier2)
                ' pub config vlam priority 2
                WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_VLANPRIORITY_2)
                WriteDataElementVariableSizedNumber(bWriter, OutputService.VLANPriority2)
                ' pub addr1 based configuration
                WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_IX_1)
                ' Each publish flag is stored as 1 for True and 2 for False. The decoder leaves
                ' the flag unchanged for any other byte.
                Dim nData As Byte = IIf(OutputService.bPublishIx1, 1, 2)
                WriteDataElementData(bWriter, nData)
                WriteIdentifierToken(bWriter, DATATOKEN_PUBLISHING_IX_2)
                nData = IIf(OutputService.bPublishIx2, 1, 2)
                WriteDataElementData(bWriter, nData)
            End If
            ' end of publishing group
            WriteGroupFooterToken(bWriter)
        Next

    End Sub

    Private Function Decode_PublishingDetails(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        RaiseEvent StatusMessage(My.Resources.STATUS_PUBLISHING_CONFIGURATION)
        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte
        Dim bServiceType As Byte
        Dim sTmp As String
        'V1.1 06-05-2008 - Addr1
        Dim nIX1 As Byte
        Dim nIX2 As Byte

        ' Each publishing group appends one new service, which the With block fills in whatever
        ' order the tokens arrive.
        ReDim Preserve MCLObject.Publishing.Services(MCLObject.Publishing.Services.Length)
        MCLObject.Publishing.Services(MCLObject.Publishing.Services.Length - 1) = New cService

        With MCLObject.Publishing.Services(MCLObject.Publishing.Services.Length - 1)
            bIdentifier = ReadIdentifierToken(bReader)
            'Load Publishing config until FOOTER TOKEN
            'FOOTER TOKEN indicates End ... of current published config
            While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
                Select Case bIdentifier
                    Case DATATOKEN_PUBLISHING_TYPE
                        ReadDataElementData(bReader, bServiceType)
                        Select Case bServiceType
                            Case ENUM_SERVICE_GOOSE
                                .Type = eCommsService.GOOSE
                            Case ENUM_SERVICE_GSSE
                                .Type = eCommsService.GSSE
                        End Select
                    Case DATATOKEN_PUBLISHING_APPID
                        ReadDataElementVariableSizedNumber(bReader, .AppID)
                    Case DATATOKEN_PUBLISHING_GOID
                        ReadDataElementData(bReader, .GoID)
                    Case DATATOKEN_PUBLISHING_MACADDR
                        ReadMACAddress(bReader, .MACAddress)
                    Case DATATOKEN_PUBLISHING_DATASET
                        ReadDataElementData(bReader, .DataSet)
                    Case DATATOKEN_PUBLISHING_CONFREV
                        ReadDataElementVariableSizedNumber(bReader, .ConfRev)
                    Case DATATOKEN_PUBLISHING_VLANIDENTIFIER
                        ReadDataElementVariableSizedNumber(bReader, .VLANIdentifier)
                    Case DATATOKEN_PUBLISHING_VLANPRIORITY
                        ReadDataElementVariableSizedNumber(bReader, .VLANPriority)
                    Case DATATOKEN_PUBLISHING_MINTIME
                        ReadDataElementVariableSizedNumber(bReader, .MinTime)
                    Case DATATOKEN_PUBLISHING_MAXTIME
                        ReadDataElementVariableSizedNumber(bReader, .MaxTime)
                    Case DATATOKEN_PUBLISHING_INCREMENT
                        ReadDataElementVariableSizedNumber(bReader, .Increment)
                    Case DATATOKEN_PUBLISHING_GCBNAME
                        sTmp = String.Empty
                        ' A reference containing $ is rebuilt from the part before the first $, a
                        ' slash, and the part after the last $, then slashes become backslashes.
                        ' IED1LD0/LLN0$GO$gcb01 becomes IED1LD0\LLN0\gcb01, and post-processing
                        ' later strips IED1.
                        ReadDataElementData(bReader, sTmp)
                        'V1.1 - 13 character GOOSE name
                        If sTmp.Contains("$") Then
                            'convert a/b/c to a\b\c
                            .GCBName = sTmp.Substring(0, sTmp.IndexOf("$")) & _
                            "/" & sTmp.Substring(sTmp.LastIndexOf("$") + 1)
                            .GCBName = .GCBName.Replace("/", "\")
                        Else
                            ' Normal (up to version 2.0) representation of the goose name...
                            .GCBName = sTmp
                        End If
                    Case DATATOKEN_PUBLISHING_MACADDR_2
                        ReadMACAddress(bReader, .MACAddress2)
                    Case DATATOKEN_PUBLISHING_APPID_2
                        ReadDataElementVariableSizedNumber(bReader, .AppID2)
                    Case DATATOKEN_PUBLISHING_VLANIDENTIFIER_2
                        ReadDataElementVariableSizedNumber(bReader, .VLANIdentifier2)
                    Case DATATOKEN_PUBLISHING_VLANPRIORITY_2
                        ReadDataElementVariableSizedNumber(bReader, .VLANPriority2)
                    Case DATATOKEN_PUBLISHING_IX_1
                        ReadDataElementData(bReader, nIX1)
                        Select Case nIX1
                            Case 1
                                .bPublishIx1 = True
                            Case 2
                                .bPublishIx1 = False
                        End Select
                    Case DATATOKEN_PUBLISHING_IX_2
                        ReadDataElementData(bReader, nIX2)
                        Select Case nIX2
                            Case 1
                                .bPublishIx2 = True
                            Case 2
                                .bPublishIx2 = False
                        End Select

                    Case Else
                        bOkay = Skip_unsupported_token(bReader)
                End Select
                bIdentifier = ReadIdentifierToken(bReader)
            End While
        End With
        If bOkay Then
            ' Configurable_datasets takes the flag set by Decode_MCB_Header, so it reflects the
            ' file version and not anything stored in the group.
            MCLObject.Publishing.Configurable_datasets = m_Configurable_GCB_dataset_allowed
        End If
        Return bOkay

    End Function

    Private Sub PostProcess_PublishingDetails(ByRef MCLObject As cMCLData)

        Dim service As cService = Nothing

        ' Removes a leading IED name from each GCB name, undoing the prefix added in the 8-1
        ' reference form. Names without the prefix are left as they are.
        For Each service In MCLObject.Publishing.Services
            'check to see if the GCB name starts with IEDNAME...If it does, then we strip off the IEDNAME...
            If service.GCBName.StartsWith(MCLObject.IEDDetails.IEDName) Then
                service.GCBName = service.GCBName.Remove(0, MCLObject.IEDDetails.IEDName.Length)
            End If
        Next

    End Sub

#End Region
#Region "External Binding"
    Private Sub Encode_ExternalBinding(ByVal bWriter As BinaryWriter, _
                                       ByVal MCLObject As cMCLData, _
                                       Optional ByRef pValidator As cMCL_version_validator = Nothing)

        RaiseEvent StatusMessage(My.Resources.STATUS_EXTERNAL_BINDING)

        ' Each mapped signal becomes its own external binding group. The decoder appends one
        ' signal per group.
        For Each ExternalBinding As cSignal In MCLObject.ExternalBinding.Mapped_signals
            ' start of external binding group
            WriteGroupHeaderToken(bWriter)
            WriteIdentifierToken(bWriter, GROUPTOKEN_EXTERNALBINDING)
            ' ext bind comms service...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_TYPE)
            Select Case ExternalBinding.Type
                Case eCommsService.GOOSE
                    WriteDataElementData(bWriter, ENUM_SERVICE_GOOSE)
                Case eCommsService.GSSE
                    WriteDataElementData(bWriter, ENUM_SERVICE_GSSE)
            End Select
            ' ext bind appid...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_APPID)
            WriteDataElementVariableSizedNumber(bWriter, ExternalBinding.AppID)
            ' ext bind goid...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_GOID)
            WriteDataElementData(bWriter, ExternalBinding.GoID)
            ' ext bind DataSet...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_DATASET)
            WriteDataElementData(bWriter, ExternalBinding.DataSet)
            ' ext bind confrev...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_CONFREV)
            WriteDataElementVariableSizedNumber(bWriter, ExternalBinding.ConfRev)
            ' ext bind destpath...
            Dim sExtRef_DestPath As String = ExternalBinding.DestPath
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_DESTPATH)
            ' With validator support, the MMS form of the destination path is written instead of
            ' DestPath. The decoder recognises that form by the $ it contains.
            If Not pValidator Is Nothing AndAlso pValidator.Version_supports_ExtRef_MMS_DestPath Then
                sExtRef_DestPath = ExternalBinding.MMS_DestPath()
            End If

            WriteDataElementData(bWriter, sExtRef_DestPath)
            ' ext bind attribindex...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_ATTRIBINDEX)
            WriteDataElementVariableSizedNumber(bWriter, ExternalBinding.DataAttributeIndex)
            ' ext bind objindex...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_OBJECTINDEX)
            WriteDataElementVariableSizedNumber(bWriter, ExternalBinding.DataObjectIndex)

            ' ext bind datatype...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_DATATYPE)
            ' Data types without an explicit case are written as code 0, the same code used for
            ' Unknown.
            Select Case ExternalBinding.DataType
                Case enumGSEBaseType.BStr2
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_BSTR2)
                Case enumGSEBaseType.Boolean
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_BOOLEAN)
                Case enumGSEBaseType.DPC
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_DPC)
                Case enumGSEBaseType.DPS
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_DPS)
                Case enumGSEBaseType.Int16
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_INT16)
                Case enumGSEBaseType.Int32
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_INT32)
                Case enumGSEBaseType.Int8
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_INT8)
                Case enumGSEBaseType.SPC
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_SPC)
                Case enumGSEBaseType.SPS
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_SPS)
                Case enumGSEBaseType.UInt16
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_UINT16)
                Case enumGSEBaseType.UInt32
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_UINT32)
                Case enumGSEBaseType.UInt8
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_UINT8)
                Case enumGSEBaseType.Unknown
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_UNKNOWN)
                Case Else
                    WriteDataElementData(bWriter, ENUM_GSEDATATYPE_UNKNOWN)
            End Select

            ' ext bind target value...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_TARGETVALUE)
            WriteDataElementVariableSizedNumber(bWriter, ExternalBinding.TargetValue)
            ' ext bind default value...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_DEFAULTVALUE)
            Select Case ExternalBinding.DefaultValue()
                Case enumDefaultValue.True
                    WriteDataElementData(bWriter, ENUM_DEFAULT_VALUE_TRUE)
                Case enumDefaultValue.False
                    WriteDataElementData(bWriter, ENUM_DEFAULT_VALUE_FALSE)
                Case (enumDefaultValue.LastKnown)
                    WriteDataElementData(bWriter, ENUM_DEFAULT_VALUE_LAST)
                    'V1.1 06-05-2008 - New enumerations
                Case enumDefaultValue.Intermediate
                    WriteDataElementData(bWriter, ENUM_DEFAULT_VALUE_DPC_INTER)
                Case enumDefaultValue.Off
                    WriteDataElementData(bWriter, ENUM_DEFAULT_VALUE_DPC_OFF)
                Case enumDefaultValue.On
                    WriteDataElementData(bWriter, ENUM_DEFAULT_VALUE_DPC_ON)
                Case enumDefaultValue.Bad
                    WriteDataElementData(bWriter, ENUM_DEFAULT_VALUE_DPC_BAD)
            End Select
            ' ext bind expression...
            WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_EXPRESSION)
            Select Case ExternalBinding.Expression
                Case enumExpression.EQUAL
                    WriteDataElementData(bWriter, ENUM_EXPRESSION_EQUAL)
                Case enumExpression.GREATERTHAN
                    WriteDataElementData(bWriter, ENUM_EXPRESSION_GREATERTHAN)
                Case enumExpression.NOTEQUAL
                    WriteDataElementData(bWriter, ENUM_EXPRESSION_NOTEQUAL)
                Case enumExpression.LESSTHAN
                    WriteDataElementData(bWriter, ENUM_EXPRESSION_LESSTHAN)
                Case enumExpression.PASSTHROUGH
                    ' V1.0 used a value of 1 for the default Pass through enumeration
                    ' V1.1 uses a value of 5 to avoid confusion
                    Dim nData As Byte = 1
                    ' The decoder maps 1 to EQUAL, so a pass-through written as 1 reads back as
                    ' EQUAL. Only the value 5 reads back as PASSTHROUGH.
                    If Not pValidator Is Nothing AndAlso pValidator.Version_supports_ExtRef_PassThrough_Expr Then
                        nData = ENUM_EXPRESSION_PASS_THROUGH
                    End If
                    WriteDataElementData(bWriter, nData)
            End Select
            ' All the added fields below need a validator. Without one, the group ends after the
            ' expression, and the decoder keeps its defaults for the missing fields.
            If Not pValidator Is Nothing Then
                'V1.1 Added new fields without changing group token...
                If pValidator.Version_supports_ExtRef_BindingType Then
                    'V1.1 ExtRef Switch type field added...
                    WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_BINDTYPE)
                    Select Case ExternalBinding.Binding_type
                        Case eBindingType.VIRTUAL_INPUTS
                            WriteDataElementData(bWriter, ENUM_BINDTYPE_VI)
                        Case eBindingType.UNIQUENESS_OF_CONTROL
                            WriteDataElementData(bWriter, ENUM_BINDTYPE_ORDRUN)
                    End Select
                End If
                If pValidator.Version_supports_ExtRef_MAC_Address Then
                    'V1.1 macaddr field added...
                    WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_MACADDR)
                    WriteMACAddress(bWriter, ExternalBinding.MACAddress)
                End If
                ' The source path is written only when it is non-empty.
                If pValidator.Version_supports_ExtRef_SrcPath Then
                    'V1.1 srcpath field
                    If Not String.IsNullOrEmpty(ExternalBinding.SrcPath) Then
                        WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_SRCPATH)
                        WriteDataElementData(bWriter, ExternalBinding.SrcPath)
                    End If
                End If
                If pValidator.Version_supports_ExtRef_Quality Then
                    'V1.1 Quality objindex, attribindex and mask added...
                    If ExternalBinding.QualObjectIndex <> 0 Then
                        WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_QUAL_OBJINDEX)
                        WriteDataElementVariableSizedNumber(bWriter, ExternalBinding.QualObjectIndex)
                        WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_QUAL_ATTINDEX)
                        WriteDataElementVariableSizedNumber(bWriter, ExternalBinding.QualAttributeIndex)
                        WriteIdentifierToken(bWriter, DATATOKEN_EXTERNALBINDING_QUAL_MASK)
                        WriteDataElementVariableSizedNumber(bWriter, ExternalBinding.Quality_mask)
                    End If
                End If
            End If

            ' end of External binding group
            WriteGroupFooterToken(bWriter)
        Next

    End Sub

    Private Function Decode_ExternalBinding(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        RaiseEvent StatusMessage(My.Resources.STATUS_EXTERNAL_BINDING)
        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte
        Dim bServiceType As Byte
        Dim bDataType As Byte

        Dim sTmp As String
        Dim aryTmp() As String
        Dim aryTmp1() As String
        Dim x As Integer

        'V1.1 V: 07-05-2008 New enumerations
        Dim nExpression As Byte
        Dim nBindingType As Byte
        Dim nDefaultValue As Byte
        'V1.1 - 15-05-2008 DestPath section changed to array attribute. related code moved.
        ReDim Preserve MCLObject.ExternalBinding.Mapped_signals(MCLObject.ExternalBinding.Mapped_signals.Length)
        ' Each external binding group appends one new signal. Its binding type defaults to virtual
        ' inputs for files that lack the binding type token.
        MCLObject.ExternalBinding.Mapped_signals(MCLObject.ExternalBinding.Mapped_signals.Length - 1) = New cSignal

        With MCLObject.ExternalBinding.Mapped_signals(MCLObject.ExternalBinding.Mapped_signals.Length - 1)
            ' set default binding type so that older mcb files passed without new field will still recognise as virtual input binding type...
            .Binding_type = eBindingType.VIRTUAL_INPUTS
            bIdentifier = ReadIdentifierToken(bReader)
            'Load external binding config until FOOTER TOKEN
            'FOOTER TOKEN indicates End ... of current external binding config
            While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
                Select Case bIdentifier
                    Case DATATOKEN_EXTERNALBINDING_TYPE
                        ReadDataElementData(bReader, bServiceType)
                        Select Case bServiceType
                            Case ENUM_SERVICE_GOOSE
                                .Type = eCommsService.GOOSE
                            Case ENUM_SERVICE_GSSE
                                .Type = eCommsService.GSSE
                        End Select
                    Case DATATOKEN_EXTERNALBINDING_APPID
                        ReadDataElementVariableSizedNumber(bReader, .AppID)
                    Case DATATOKEN_EXTERNALBINDING_GOID
                        ReadDataElementData(bReader, .GoID)
                    Case DATATOKEN_EXTERNALBINDING_DATASET
                        ReadDataElementData(bReader, .DataSet)
                    Case DATATOKEN_EXTERNALBINDING_CONFREV
                        ReadDataElementVariableSizedNumber(bReader, .ConfRev)
                    Case DATATOKEN_EXTERNALBINDING_DESTPATH
                        sTmp = String.Empty
                        ReadDataElementData(bReader, sTmp)
                        'V1.1 - 13 character GOOSE name
                        If sTmp.Contains("$") Then
                            ' MMS form: IED1LD0/GGIO1$ST$Ind1$stVal splits on / and $ into LD
                            ' IED1LD0, LN GGIO1, FC ST and DA Ind1. Later parts are added after
                            ' dots, giving Ind1.stVal.
                            aryTmp = sTmp.Split("/$".ToCharArray)
                            .DestPath_LD = aryTmp(0)
                            .DestPath_LN = aryTmp(1)
                            .DestPath_FC = aryTmp(2)
                            .DestPath_DA = aryTmp(3)
                            For x = 4 To aryTmp.GetUpperBound(0)
                                .DestPath_DA = .DestPath_DA & "." & aryTmp(x)
                            Next
                        Else
                            ' Normal (up to version 2.0) representation of the DA...
                            aryTmp1 = sTmp.Split("\".ToCharArray)
                            ' The backslash form carries no FC. LD0\GGIO1\Ind1 gives LD, LN and DA
                            ' directly. Post-processing does not strip the IED name from these
                            ' fields.
                            .DestPath_LD = aryTmp1(0)
                            .DestPath_LN = aryTmp1(1)
                            .DestPath_DA = aryTmp1(2)
                        End If

                    Case DATATOKEN_EXTERNALBINDING_ATTRIBINDEX
                        ReadDataElementVariableSizedNumber(bReader, .DataAttributeIndex)
                    Case DATATOKEN_EXTERNALBINDING_OBJECTINDEX
                        ReadDataElementVariableSizedNumber(bReader, .DataObjectIndex)
                    Case DATATOKEN_EXTERNALBINDING_DATATYPE
                        ReadDataElementData(bReader, bDataType)
                        ' An unrecognised data type byte, including 0, leaves DataType unchanged.
                        Select Case bDataType
                            Case ENUM_GSEDATATYPE_BSTR2
                                .DataType = enumGSEBaseType.BStr2
                            Case ENUM_GSEDATATYPE_BOOLEAN
                                .DataType = enumGSEBaseType.Boolean
                            Case ENUM_GSEDATATYPE_DPC
                                .DataType = enumGSEBaseType.DPC
                            Case ENUM_GSEDATATYPE_DPS
                                .DataType = enumGSEBaseType.DPS
                            Case ENUM_GSEDATATYPE_INT16
                                .DataType = enumGSEBaseType.Int16
                            Case ENUM_GSEDATATYPE_INT32
                                .DataType = enumGSEBaseType.Int32
                            Case ENUM_GSEDATATYPE_INT8
                                .DataType = enumGSEBaseType.Int8
                            Case ENUM_GSEDATATYPE_SPC
                                .DataType = enumGSEBaseType.SPC
                            Case ENUM_GSEDATATYPE_SPS
                                .DataType = enumGSEBaseType.SPS
                            Case ENUM_GSEDATATYPE_UINT16
                                .DataType = enumGSEBaseType.UInt16
                            Case ENUM_GSEDATATYPE_UINT32
                                .DataType = enumGSEBaseType.UInt32
                            Case ENUM_GSEDATATYPE_UINT8
                                .DataType = enumGSEBaseType.UInt8

                        End Select
                    Case DATATOKEN_EXTERNALBINDING_TARGETVALUE
                        ReadDataElementVariableSizedNumber(bReader, .TargetValue)
                    Case DATATOKEN_EXTERNALBINDING_DEFAULTVALUE
                        ReadDataElementData(bReader, nDefaultValue)
                        Select Case nDefaultValue
                            Case ENUM_DEFAULT_VALUE_TRUE
                                .DefaultValue = enumDefaultValue.True
                            Case ENUM_DEFAULT_VALUE_FALSE
                                .DefaultValue = enumDefaultValue.False
                            Case ENUM_DEFAULT_VALUE_LAST
                                .DefaultValue = enumDefaultValue.LastKnown
                                'V1.1 06-05-2008 - New enumerations
                            Case ENUM_DEFAULT_VALUE_DPC_INTER
                                .DefaultValue = enumDefaultValue.Intermediate
                            Case ENUM_DEFAULT_VALUE_DPC_OFF
                                .DefaultValue = enumDefaultValue.Off
                            Case ENUM_DEFAULT_VALUE_DPC_ON
                                .DefaultValue = enumDefaultValue.On
                            Case ENUM_DEFAULT_VALUE_DPC_BAD
                                .DefaultValue = enumDefaultValue.Bad
                        End Select
                    Case DATATOKEN_EXTERNALBINDING_EXPRESSION
                        ReadDataElementData(bReader, nExpression)
                        Select Case nExpression
                            Case ENUM_EXPRESSION_EQUAL
                                .Expression = enumExpression.EQUAL
                            Case ENUM_EXPRESSION_NOTEQUAL
                                .Expression = enumExpression.NOTEQUAL
                            Case ENUM_EXPRESSION_GREATERTHAN
                                .Expression = enumExpression.GREATERTHAN
                            Case ENUM_EXPRESSION_LESSTHAN
                                .Expression = enumExpression.LESSTHAN
                            Case ENUM_EXPRESSION_PASS_THROUGH
                                .Expression = enumExpression.PASSTHROUGH
                        End Select
                    Case DATATOKEN_EXTERNALBINDING_BINDTYPE
                        ReadDataElementData(bReader, nBindingType)

                        ' A binding type of 0 keeps the virtual inputs default set before the
                        ' loop.
                        Select Case nBindingType
                            Case 0
                                ' shouldnt happen??
                            Case ENUM_BINDTYPE_VI
                                .Binding_type = eBindingType.VIRTUAL_INPUTS
                            Case ENUM_BINDTYPE_ORDRUN
                                .Binding_type = eBindingType.UNIQUENESS_OF_CONTROL
                        End Select
                    Case DATATOKEN_EXTERNALBINDING_MACADDR
                        ReadMACAddress(bReader, .MACAddress)
                    Case DATATOKEN_EXTERNALBINDING_SRCPATH
                        ReadDataElementData(bReader, .SrcPath)
                    Case DATATOKEN_EXTERNALBINDING_QUAL_OBJINDEX
                        ReadDataElementVariableSizedNumber(bReader, .QualObjectIndex)
                    Case DATATOKEN_EXTERNALBINDING_QUAL_ATTINDEX
                        ReadDataElementVariableSizedNumber(bReader, .QualAttributeIndex)
                    Case DATATOKEN_EXTERNALBINDING_QUAL_MASK
                        ReadDataElementVariableSizedNumber(bReader, .Quality_mask)

                    Case Else
                        bOkay = Skip_unsupported_token(bReader)
                End Select
                bIdentifier = ReadIdentifierToken(bReader)
            End While
        End With

        Return bOkay


    End Function

#End Region
#Region "Confirm Data Attributes"

    ''' <summary>
    '''  Return a list of ExtRef supported datatypes
    ''' </summary>
    ''' <returns>A list of strings representing the supported datatypes in extref.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetExtRefSupportedDataTypes() As List(Of String)
        ' Lists the same thirteen base types that Encode_ExternalBinding maps to explicit codes,
        ' with Unknown first.
        Return New List(Of String) From {enumGSEBaseType.Unknown.ToString, enumGSEBaseType.BStr2.ToString, enumGSEBaseType.Boolean.ToString, _
            enumGSEBaseType.Int8.ToString, enumGSEBaseType.Int16.ToString, enumGSEBaseType.Int32.ToString, enumGSEBaseType.UInt8.ToString, _
            enumGSEBaseType.UInt16.ToString, enumGSEBaseType.UInt32.ToString, enumGSEBaseType.SPS.ToString, enumGSEBaseType.DPS.ToString, _
            enumGSEBaseType.SPC.ToString, enumGSEBaseType.DPC.ToString}

    End Function

    Private Sub Encode_ConfDataAttributes(ByVal bWriter As BinaryWriter, _
                                          ByVal MCLObject As cMCLData, _
                                          Optional ByRef pValidator As cMCL_version_validator = Nothing)
        RaiseEvent StatusMessage(My.Resources.STATUS_CONF_DA)

        ' Control objects contribute their ctlModel and sboTimeout attributes, and measurements
        ' their range, multiplier and deadband. Each is written as its own attribute group,
        ' followed by the free-standing configurable attributes.
        For Each objDef As cControl_object In MCLObject.Control_objects.Definitions
            EncodeConfDataAttr(bWriter, objDef.ctlModel, pValidator)
            EncodeConfDataAttr(bWriter, objDef.sboTimeout, pValidator)
        Next
        For Each objDef As cMeas_object In MCLObject.Measurements.Definitions
            EncodeConfDataAttr(bWriter, objDef.Range_min, pValidator)
            EncodeConfDataAttr(bWriter, objDef.Range_max, pValidator)
            EncodeConfDataAttr(bWriter, objDef.Multiplier, pValidator)
            EncodeConfDataAttr(bWriter, objDef.Deadband, pValidator)
        Next

        For Each objDef As cConf_DA In MCLObject.Configurable_DA.Definitions
            EncodeConfDataAttr(bWriter, objDef, pValidator)

        Next


    End Sub

    Private Sub EncodeConfDataAttr(ByVal bWriter As BinaryWriter, _
                                   ByRef Attribute As cConf_DA, _
                                   Optional ByRef pValidator As cMCL_version_validator = Nothing)

        ' only write attribute if it includes a data type
        If Attribute.Used Then
            ' Unused attributes and attributes with a zero data type produce no group at all.
            If Attribute.Datatype <> 0 Then
                ' Configurable attributes are stored as 2 (set) and read-only ones as 1. The
                ' decoder maps the same codes back.
                Dim nkind As Byte = IIf(Attribute.Is_configurable = True, ENUM_VALKIND_SET, ENUM_VALKIND_RO)
                ' The base type is converted to its file code before writing.
                ' Write_ConfDataAttribute then adds the enum name only for the enumeration code
                ' and picks the value encoding from that code.
                Write_ConfDataAttribute(bWriter, _
                                        Attribute.MMS_ObjRef, _
                                        Convert_base_datatype(Attribute.Datatype), _
                                        Attribute.Associated_enum, _
                                        Attribute.Value, _
                                        nkind, _
                                        pValidator)
            End If
        End If

    End Sub

    Private Function Decode_ConfDataAttribute(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        RaiseEvent StatusMessage(My.Resources.STATUS_CONF_DA)
        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte
        Dim bTempDatatype As Byte
        Dim bKind As Byte
        Dim sTmp As String
        Dim aryTmp() As String

        ' Every attribute group is appended to Configurable_DA, including ones encoded from
        ' control objects or measurements, because the group does not record where the attribute
        ' came from.
        ReDim Preserve MCLObject.Configurable_DA.Definitions(MCLObject.Configurable_DA.Definitions.Length)
        MCLObject.Configurable_DA.Definitions(MCLObject.Configurable_DA.Definitions.Length - 1) = New cConf_DA
        With MCLObject.Configurable_DA.Definitions(MCLObject.Configurable_DA.Definitions.Length - 1)
            bIdentifier = ReadIdentifierToken(bReader)
            While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
                Select Case bIdentifier
                    Case DATATOKEN_CONF_DA_PATH
                        sTmp = String.Empty
                        ReadDataElementData(bReader, sTmp)
                        ' IED1LD0/LLN0$CF$Mod$ctlModel splits into LD IED1LD0, LN LLN0, FC CF and
                        ' name Mod.ctlModel. A path with fewer than four parts raises an index
                        ' error, which fails the whole decode.
                        aryTmp = sTmp.Split("/$".ToCharArray)
                        .DA_LD = aryTmp(0)
                        .DA_LN = aryTmp(1)
                        .DA_FC = aryTmp(2)
                        .Name = aryTmp(3)
                        For x As Integer = 4 To aryTmp.GetUpperBound(0)
                            .Name = .Name & "." & aryTmp(x)
                        Next

                    Case DATATOKEN_CONF_DA_TYPE
                        ReadDataElementData(bReader, bTempDatatype)
                        .Datatype = Convert_base_datatype(bTempDatatype)
                    Case DATATOKEN_CONF_DA_ENUM_NAME
                        ReadDataElementData(bReader, .Associated_enum)
                    Case DATATOKEN_CONF_DA_VALUE
                        ' The value encoding depends on Datatype, so the type token must come
                        ' before the value token, as Write_ConfDataAttribute writes them. Types
                        ' without a case here, such as Struct, read no value, which matches the
                        ' writer writing none for them.
                        Select Case .Datatype
                            Case enumBaseDataType.INT8, _
                                 enumBaseDataType.INT16, _
                                 enumBaseDataType.INT24, _
                                 enumBaseDataType.INT32, _
                                 enumBaseDataType.INT128, _
                                 enumBaseDataType.ENUM
                                Dim temp As Integer = 0
                                ' The size prefix selects the read width: -5 is stored in one
                                ' signed byte and 300 in two, and both come back as Integer.
                                ReadDataElementVariableSizedNumber(bReader, temp)
                                .Value = temp
                            Case enumBaseDataType.INT8U, _
                                 enumBaseDataType.INT16U, _
                                 enumBaseDataType.INT24U, _
                                 enumBaseDataType.INT32U
                                Dim temp As UInteger = 0
                                ReadDataElementVariableSizedNumber(bReader, temp)
                                .Value = temp
                            Case enumBaseDataType.BOOLEAN
                                Dim bBoolVal As Byte
                                ReadDataElementData(bReader, bBoolVal)
                                Select Case bBoolVal
                                    Case ENUM_BOOLEAN_TRUE
                                        ' Boolean values are stored as 1 for True and 2 for False.
                                        ' Any other byte leaves Value unset.
                                        .Value = True
                                    Case ENUM_BOOLEAN_FALSE
                                        .Value = False

                                End Select
                            Case enumBaseDataType.VisString32, _
                                 enumBaseDataType.VisString64, _
                                 enumBaseDataType.VisString255, _
                                 enumBaseDataType.Octet64, _
                                 enumBaseDataType.Unicode255
                                Dim sValue As String = String.Empty
                                ReadDataElementData(bReader, sValue)
                                .Value = sValue
                            Case enumBaseDataType.FLOAT32
                                Dim tmp As Single = 0
                                ReadDataElementData(bReader, tmp)
                                .Value = tmp
                            Case enumBaseDataType.FLOAT64
                                Dim tmp As Double = 0
                                ReadDataElementData(bReader, tmp)
                                .Value = tmp

                        End Select
                    Case DATATOKEN_CONF_DA_KIND
                        ReadDataElementData(bReader, bKind)
                        Select Case bKind
                            Case ENUM_VALKIND_RO
                                .Is_configurable = False
                            Case ENUM_VALKIND_SET
                                .Is_configurable = True

                        End Select
                    Case Else
                        bOkay = Skip_unsupported_token(bReader)
                End Select
                bIdentifier = ReadIdentifierToken(bReader)
            End While
        End With
        Return bOkay

    End Function

#End Region
#Region "Dataset"
    Private Sub Encode_DatasetDetails(ByVal bWriter As BinaryWriter, ByVal MCLObject As cMCLData)

        RaiseEvent StatusMessage(My.Resources.STATUS_DATASETS)
        ' No dataset groups are written unless the datasets are marked configurable, even when the
        ' version supports them.
        If MCLObject.Dataset.Are_configurable Then

            For Each Dataset As cDataset In MCLObject.Dataset.Definitions

                Dim bFullDataset As Boolean = True

                'SCL gives dataset using full mms path. Need to detect Full dataset descriptions vs those only containing FC.
                ' This way, UNCONFIGURABLE_DATASET tag is used only when breaks the larger tag usage..
                If Dataset.FCDA_Elements.Length = 1 Then
                    ' A single element counts as FC-only when its last dot sits three characters
                    ' from the end and it ends in a known FC. LLN0.ST (length 7, last dot at index
                    ' 4) qualifies; LLN0.Mod.stVal does not.
                    If Dataset.FCDA_Elements(0).LastIndexOf(".") = Dataset.FCDA_Elements(0).Length - 3 Then
                        For Each sFC As String In m_FCs
                            If Dataset.FCDA_Elements(0).EndsWith(sFC) Then
                                bFullDataset = False
                                Exit For
                            End If
                        Next
                    End If
                End If

                ' The group header is shared, and only the group token differs between the full
                ' and FC forms.
                WriteGroupHeaderToken(bWriter)
                If bFullDataset Then
                    'Full
                    ' start of Dataset config group
                    WriteIdentifierToken(bWriter, GROUPTOKEN_DATASET_FULL)

                    ' rename Dataset ...
                    WriteIdentifierToken(bWriter, DATATOKEN_DATASET_FULL_NAME)
                    WriteDataElementData(bWriter, Dataset.MMS_Dataset_name)
                    ' rename Dataset domain ...
                    WriteIdentifierToken(bWriter, DATATOKEN_DATASET_FULL_DOMAIN)
                    ' The domain is the IED name joined to the LD instance. On decode,
                    ' post-processing strips the IED name again.
                    WriteDataElementData(bWriter, MCLObject.IEDDetails.IEDName & Dataset.LD_inst)
                    ' List Dataset members...
                    For Each sMember As String In Dataset.FCDA_Elements
                        WriteIdentifierToken(bWriter, DATATOKEN_DATASET_FULL_ITEM)
                        ' Member dots become $ in the file and the IED name is prefixed. The
                        ' decoder turns $ back into dots, and post-processing removes the prefix.
                        WriteDataElementData(bWriter, MCLObject.IEDDetails.IEDName & sMember.Replace("."c, "$"c))
                    Next
                Else
                    'FC (' 19/12/2007
                    ' start of Dataset config group
                    WriteIdentifierToken(bWriter, GROUPTOKEN_DATASET_FC)

                    ' rename Dataset ...
                    WriteIdentifierToken(bWriter, DATATOKEN_DATASET_FC_NAME)
                    WriteDataElementData(bWriter, Dataset.MMS_Dataset_name)
                    ' rename Dataset domain ...
                    WriteIdentifierToken(bWriter, DATATOKEN_DATASET_FC_DOMAIN)
                    WriteDataElementData(bWriter, MCLObject.IEDDetails.IEDName & Dataset.LD_inst)

                    ' Dataset functional constraint member...
                    WriteIdentifierToken(bWriter, DATATOKEN_DATASET_FC_FC)
                    ' Only the single FC element is written, with the same prefix and dot
                    ' conversion as full members.
                    WriteDataElementData(bWriter, MCLObject.IEDDetails.IEDName & Dataset.FCDA_Elements(0).Replace("."c, "$"c))
                End If
                WriteGroupFooterToken(bWriter)
            Next

        End If

    End Sub

    Private Function Decode_DatasetDetails_Full(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte

        RaiseEvent StatusMessage(My.Resources.STATUS_DATASETS)
        ' Each group appends one dataset at index nCount, the old array length.
        Dim nCount As Integer = MCLObject.Dataset.Definitions.Length
        ReDim Preserve MCLObject.Dataset.Definitions(nCount)
        MCLObject.Dataset.Definitions(nCount) = New cDataset

        With MCLObject.Dataset.Definitions(nCount)
            bIdentifier = ReadIdentifierToken(bReader)
            While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
                Select Case bIdentifier
                    Case DATATOKEN_DATASET_FULL_NAME
                        ' The Dataset name should be of the format <ln>$<DatasetName> (3a$Trips)
                        Dim sDatasetName As String = String.Empty
                        ReadDataElementData(bReader, sDatasetName)
                        Dim aryData() As String = sDatasetName.Split("$"c)
                        ' The name must split into exactly two parts. LLN0$Trips gives LN LLN0 and
                        ' name Trips; any other shape stops decoding with False.
                        If aryData.Length = 2 Then
                            .LN_inst = aryData(0)
                            .Name = aryData(1)
                        Else
                            bOkay = False
                        End If

                    Case DATATOKEN_DATASET_FULL_DOMAIN
                        ' The Dataset LD should include the IED name
                        ReadDataElementData(bReader, .LD_inst)

                    Case DATATOKEN_DATASET_FULL_ITEM
                        ' Each item token grows the member array by one and fills the new last
                        ' slot.
                        ReDim Preserve .FCDA_Elements(.FCDA_Elements.Length)
                        ReadDataElementData(bReader, .FCDA_Elements(.FCDA_Elements.Length - 1))
                        .FCDA_Elements(.FCDA_Elements.Length - 1) = .FCDA_Elements(.FCDA_Elements.Length - 1).Replace("$"c, "."c)
                    Case Else
                        bOkay = Skip_unsupported_token(bReader)
                End Select
                bIdentifier = ReadIdentifierToken(bReader)
            End While
        End With
        If bOkay Then
            ' The configurable flag comes from the version flags set by Decode_MCB_Header, as for
            ' the other groups.
            MCLObject.Dataset.Are_configurable = m_Configurable_dataset_allowed
        End If
        Return bOkay

    End Function

    Private Function Decode_DatasetDetails_FC(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte

        RaiseEvent StatusMessage(My.Resources.STATUS_DATASETS)
        Dim nCount As Integer = MCLObject.Dataset.Definitions.Length
        ReDim Preserve MCLObject.Dataset.Definitions(nCount)
        MCLObject.Dataset.Definitions(nCount) = New cDataset

        With MCLObject.Dataset.Definitions(nCount)
            bIdentifier = ReadIdentifierToken(bReader)
            While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
                Select Case bIdentifier
                    Case DATATOKEN_DATASET_FC_NAME
                        ' The Dataset name should be of the format <ln>$<DatasetName> (3a$Trips)
                        Dim sDatasetName As String = String.Empty
                        ReadDataElementData(bReader, sDatasetName)
                        Dim aryData() As String = sDatasetName.Split("$"c)
                        If aryData.Length = 2 Then
                            .LN_inst = aryData(0)
                            .Name = aryData(1)
                        Else
                            bOkay = False
                        End If

                    Case DATATOKEN_DATASET_FC_DOMAIN
                        ' The Dataset LD should include the IED name
                        ReadDataElementData(bReader, .LD_inst)

                    Case DATATOKEN_DATASET_FC_FC
                        ' Only one FC element is kept, so a repeated FC token would overwrite it.
                        ReDim Preserve .FCDA_Elements(0)
                        ReadDataElementData(bReader, .FCDA_Elements(0))
                        .FCDA_Elements(0) = .FCDA_Elements(0).Replace("$"c, "."c)
                    Case Else
                        bOkay = Skip_unsupported_token(bReader)
                End Select
                bIdentifier = ReadIdentifierToken(bReader)
            End While
        End With
        If bOkay Then
            MCLObject.Dataset.Are_configurable = m_Configurable_dataset_allowed
        End If
        Return bOkay

    End Function

    Private Sub PostProcess_DatasetDetails(ByRef MCLObject As cMCLData)

        Dim Dataset As cDataset = Nothing
        Dim member As String

        For Each Dataset In MCLObject.Dataset.Definitions
            ' The index i tracks the For Each position, so a stripped member can be written back
            ' into the array slot it came from.
            Dim i As Integer = 0
            'check to see if the dataset name starts with IEDNAME...If it does, then we strip off the IEDNAME...
            If Dataset.LD_inst.StartsWith(MCLObject.IEDDetails.IEDName) Then
                Dataset.LD_inst = Dataset.LD_inst.Remove(0, MCLObject.IEDDetails.IEDName.Length)
            End If
            For Each member In Dataset.FCDA_Elements
                ' Do the same for all members of the Dataset...
                If member.StartsWith(MCLObject.IEDDetails.IEDName) Then
                    Dataset.FCDA_Elements(i) = member.Remove(0, MCLObject.IEDDetails.IEDName.Length)
                End If
                i = i + 1
            Next

        Next

    End Sub
#End Region

#Region "Report Control Block Config "
    Private Sub Encode_RCB_Config_Details(ByVal bWriter As BinaryWriter, ByVal MCLObject As cMCLData)

        RaiseEvent StatusMessage(My.Resources.STATUS_RCB_CONFIG)

        For Each RCB As cReport_Control_Block In MCLObject.ReportControlBlock.Definitions

            ' start of dataset config group
            WriteGroupHeaderToken(bWriter)
            WriteIdentifierToken(bWriter, GROUPTOKEN_RCB_CONFIG)
            ' rcb domain ...
            WriteIdentifierToken(bWriter, DATATOKEN_RCB_DOMAIN)
            ' The domain is stored with the IED name in front. Post-processing removes it after
            ' decoding.
            WriteDataElementData(bWriter, MCLObject.IEDDetails.IEDName & RCB.LD_inst)
            WriteIdentifierToken(bWriter, DATATOKEN_RCB_LN)
            WriteDataElementData(bWriter, RCB.LN_inst)
            WriteIdentifierToken(bWriter, DATATOKEN_RCB_NAME)
            WriteDataElementData(bWriter, RCB.Name)
            ' rcb type...
            WriteIdentifierToken(bWriter, DATATOKEN_RCB_TYPE)
            ' Buffered is stored as 2 and unbuffered as 1. The decoder treats any byte other than
            ' 2 as unbuffered.
            WriteDataElementData(bWriter, CByte(IIf(RCB.Buffered, ENUM_RCB_TYPE_BUFFERED, ENUM_RCB_TYPE_UNBUFFERED)))

            ' rcb dataset...
            'V1.1 Check if empty for MMS RCBs
            If RCB.Dataset.Length > 0 Then
                WriteIdentifierToken(bWriter, DATATOKEN_RCB_DATASET)
                ' Only the text after the first $ is written, so IED1LD0/LLN0$DS1 becomes DS1. A
                ' name without $ is written whole, because IndexOf gives -1 and Remove(0, 0)
                ' removes nothing.
                WriteDataElementData(bWriter, RCB.Dataset.Remove(0, RCB.Dataset.IndexOf("$") + 1))
            End If
            WriteIdentifierToken(bWriter, DATATOKEN_RCB_CONFREV)
            WriteDataElementVariableSizedNumber(bWriter, RCB.ConfRev)
            'V1.1 Report Id
            'Check if empty for MMS RCBs
            If RCB.Report_id.Length > 0 Then
                WriteIdentifierToken(bWriter, DATATOKEN_RCB_RPTID)
                WriteDataElementData(bWriter, RCB.Report_id)
            End If
            'V1.1 BufTime
            If RCB.BufTime.HasValue Then
                ' Buffer time and integrity period are optional and written only when they have a
                ' value.
                WriteIdentifierToken(bWriter, DATATOKEN_RCB_BUFTIME)
                WriteDataElementVariableSizedNumber(bWriter, RCB.BufTime.Value)
            End If
            'V1.1 IntgPd
            If RCB.IntgPd.HasValue Then
                WriteIdentifierToken(bWriter, DATATOKEN_RCB_INTGPD)
                WriteDataElementVariableSizedNumber(bWriter, RCB.IntgPd.Value)

            End If
            'V1.1 Trigger Options
            If RCB.Trigger_options IsNot Nothing Then
                ' Trigger options and option fields are each written as one packed value, and only
                ' when present.
                Encode_RCB_Config_TrgOpt(bWriter, RCB.Trigger_options)
            End If
            'V1.1 Option fields
            If RCB.Option_fields IsNot Nothing Then
                Encode_RCB_Config_OptFields(bWriter, RCB.Option_fields)
            End If
            ' end of RCB group
            WriteGroupFooterToken(bWriter)

        Next

    End Sub

    ''' <summary>
    ''' V1.1 2x4 bit field trigger options to single 9 bit field in file
    ''' </summary>
    ''' <param name="bWriter">MCB file stream</param>
    ''' <param name="trigger_options"></param>
    ''' <remarks></remarks>
    Private Sub Encode_RCB_Config_TrgOpt(ByVal bWriter As BinaryWriter, ByVal trigger_options As cReport_Trig_ops)
        WriteIdentifierToken(bWriter, DATATOKEN_RCB_TRGOPT)
        ' Integrity period ends in bit 4, data update in bit 3, quality change in bit 2 and data
        ' change in bit 1, with bit 0 left clear. All four set gives 30, and data change alone
        ' gives 2. Unset or null options count as 0.
        Dim nData As Byte = 0
        'Packed to nibbles...
        If trigger_options.Integrity_period.HasValue AndAlso trigger_options.Integrity_period.Value Then nData = nData Or 1
        nData = nData << 1
        If trigger_options.Data_update.HasValue AndAlso trigger_options.Data_update.Value Then nData = nData Or 1
        nData = nData << 1
        If trigger_options.Quality_change.HasValue AndAlso trigger_options.Quality_change.Value Then nData = nData Or 1
        nData = nData << 1
        If trigger_options.Data_change.HasValue AndAlso trigger_options.Data_change.Value Then nData = nData Or 1
        nData = nData << 1
        WriteDataElementData(bWriter, nData)
    End Sub
    ''' <summary>
    ''' V1.1 9 bits of option fields 3 native bits.
    ''' </summary>
    ''' <param name="bWriter"></param>
    ''' <param name="option_fields"></param>
    ''' <remarks></remarks>
    Private Sub Encode_RCB_Config_OptFields(ByVal bWriter As BinaryWriter, ByVal option_fields As cReport_Opt_fields)
        WriteIdentifierToken(bWriter, DATATOKEN_RCB_OPTFIELDS)
        ' Bits from high to low: config revision bit 8, entry ID bit 7, bit 6 always clear, data
        ' reference bit 5, dataset bit 4, reason code bit 3, timestamp bit 2, sequence number bit
        ' 1, bit 0 clear. Config revision plus sequence number gives 256 + 2 = 258, stored as a
        ' two-byte value.
        Dim nData As UShort = 0
        If option_fields.Config_revision_included.HasValue AndAlso option_fields.Config_revision_included.Value Then nData = nData Or 1
        nData = nData << 1
        If option_fields.EntryID_included.HasValue AndAlso option_fields.EntryID_included.Value Then nData = nData Or 1
        nData = nData << 2
        If option_fields.DataRef_included.HasValue AndAlso option_fields.DataRef_included.Value Then nData = nData Or 1
        nData = nData << 1
        If option_fields.Dataset_included.HasValue AndAlso option_fields.Dataset_included.Value Then nData = nData Or 1
        nData = nData << 1
        If option_fields.Reason_code_included.HasValue AndAlso option_fields.Reason_code_included.Value Then nData = nData Or 1
        nData = nData << 1
        If option_fields.Timestamp_included.HasValue AndAlso option_fields.Timestamp_included.Value Then nData = nData Or 1
        nData = nData << 1
        If option_fields.Seq_num_included.HasValue AndAlso option_fields.Seq_num_included.Value Then nData = nData Or 1
        nData = nData << 1
        WriteDataElementData(bWriter, nData)
    End Sub

    Private Function Decode_RCB_Config_Details(ByVal bReader As BinaryReader, ByRef MCLObject As cMCLData) As Boolean

        Dim bOkay As Boolean = True
        Dim bIdentifier As Byte
        Dim bData As Byte


        Dim sDatasetName As String

        RaiseEvent StatusMessage(My.Resources.STATUS_RCB_CONFIG)
        Dim nCount As Integer = MCLObject.ReportControlBlock.Definitions.Length
        ReDim Preserve MCLObject.ReportControlBlock.Definitions(nCount)
        MCLObject.ReportControlBlock.Definitions(nCount) = New cReport_Control_Block

        With MCLObject.ReportControlBlock.Definitions(nCount)
            bIdentifier = ReadIdentifierToken(bReader)
            While (bIdentifier <> GROUP_FOOTER_TOKEN) And bOkay = True
                Select Case bIdentifier
                    Case DATATOKEN_RCB_DOMAIN
                        ' The domain keeps the IED name until post-processing, and the dataset
                        ' case below relies on that.
                        ReadDataElementData(bReader, .LD_inst)
                    Case DATATOKEN_RCB_LN
                        ReadDataElementData(bReader, .LN_inst)
                    Case DATATOKEN_RCB_NAME
                        ReadDataElementData(bReader, .Name)
                    Case DATATOKEN_RCB_TYPE
                        ReadDataElementData(bReader, bData)
                        .Buffered = IIf(bData = ENUM_RCB_TYPE_BUFFERED, True, False)
                    Case DATATOKEN_RCB_DATASET
                        'V1.1 Dataset might be empty for MMS RCBs (including Zallanex)
                        sDatasetName = String.Empty
                        ReadDataElementData(bReader, sDatasetName)
                        ' Rebuilds the full dataset reference from domain, LN and stored name,
                        ' adding the IED name only if the domain lacks it. Domain IED1LD0, LN LLN0
                        ' and name DS1 give IED1LD0/LLN0$DS1. The domain and LN tokens must come
                        ' before the dataset token, as the encoder writes them.
                        If .LD_inst.StartsWith(MCLObject.IEDDetails.IEDName) Then
                            .Dataset = .LD_inst & "/" & .LN_inst & "$" & sDatasetName
                        Else
                            .Dataset = MCLObject.IEDDetails.IEDName & .LD_inst & "/" & .LN_inst & "$" & sDatasetName
                        End If

                    Case DATATOKEN_RCB_CONFREV
                        ReadDataElementVariableSizedNumber(bReader, .ConfRev)
                    Case DATATOKEN_RCB_RPTID
                        ReadDataElementData(bReader, .Report_id)
                        'V1.1 BufTime
                    Case DATATOKEN_RCB_BUFTIME
                        Dim TmpBufTime As UInteger = 0
                        ReadDataElementVariableSizedNumber(bReader, TmpBufTime)
                        ' A nullable buffer time is set only when the token is present, so its
                        ' absence leaves the property without a value.
                        .BufTime = TmpBufTime
                        'V1.1 IntgPd
                    Case DATATOKEN_RCB_INTGPD
                        Dim tmpInt As UInteger = 0
                        ReadDataElementVariableSizedNumber(bReader, tmpInt)
                        .IntgPd = tmpInt
                    Case DATATOKEN_RCB_TRGOPT
                        Dim tmpTrigOpt As New cReport_Trig_ops
                        ReadTrgOps(bReader, tmpTrigOpt)
                        .Trigger_options = tmpTrigOpt
                    Case DATATOKEN_RCB_OPTFIELDS
                        Dim tmpOptField As New cReport_Opt_fields
                        ReadOptFields(bReader, tmpOptField)
                        .Option_fields = tmpOptField
                    ' A nested group is skipped. Its group token is read and discarded, then
                    ' Skip_unsupported_group consumes tokens up to and including its footer, so
                    ' the loop resumes with this group's next token.
                    Case GROUP_HEADER_TOKEN
                        ' nested group not supported - skip it
                        bIdentifier = ReadIdentifierToken(bReader)
                        bOkay = Skip_unsupported_group(bReader)

                    Case Else
                        bOkay = Skip_unsupported_token(bReader)
                End Select
                bIdentifier = ReadIdentifierToken(bReader)
            End While
        End With
        If bOkay Then
            ' Set only after a successful group, from the flag Decode_MCB_Header chose for the
            ' file version.
            MCLObject.ReportControlBlock.Are_configurable = m_Configurable_RCBs_allowed
        End If
        Return bOkay

    End Function
    Private Sub ReadTrgOps(ByVal bReader As BinaryReader, ByVal trgOpt As cReport_Trig_ops)
        Dim data As Byte = 0
        ReadDataElementData(bReader, data)
        ' Drops the always-clear bit 0 first, then takes data change, quality change, data update
        ' and integrity period from bits 1 to 4, mirroring Encode_RCB_Config_TrgOpt.
        data = data >> 1
        trgOpt.Data_change = (data And 1) = 1
        data = data >> 1
        trgOpt.Quality_change = (data And 1) = 1
        data = data >> 1
        trgOpt.Data_update = (data And 1) = 1
        data = data >> 1
        trgOpt.Integrity_period = (data And 1) = 1

    End Sub
    Private Sub ReadOptFields(ByVal bReader As BinaryReader, ByVal optFields As cReport_Opt_fields)
        Dim data As UShort = 0
        ReadDataElementData(bReader, data)
        data = data >> 1
        optFields.Seq_num_included = (data And 1) = 1
        data = data >> 1
        optFields.Timestamp_included = (data And 1) = 1
        data = data >> 1
        optFields.Reason_code_included = (data And 1) = 1
        data = data >> 1
        optFields.Dataset_included = (data And 1) = 1
        data = data >> 1
        optFields.DataRef_included = (data And 1) = 1
        ' The double shift skips bit 6, which the encoder leaves clear, so entry ID is read from
        ' bit 7 and config revision from bit 8.
        data = data >> 2
        optFields.EntryID_included = (data And 1) = 1
        data = data >> 1
        optFields.Config_revision_included = (data And 1) = 1

    End Sub
    Private Sub PostProcess_RCB_Config_Details(ByRef MCLObject As cMCLData)

        Dim RCB As cReport_Control_Block = Nothing

        For Each RCB In MCLObject.ReportControlBlock.Definitions

            ' Only LD_inst is stripped. The Dataset reference built during decoding keeps its IED
            ' name prefix.
            If RCB.LD_inst.StartsWith(MCLObject.IEDDetails.IEDName) Then
                RCB.LD_inst = RCB.LD_inst.Remove(0, MCLObject.IEDDetails.IEDName.Length)
            End If
        Next

    End Sub


#End Region

#End Region
#Region "MCB Decode Postprocessing"

    Private Sub Perform_post_processing(ByRef MCLObject As cMCLData)

        ' When an internal MCL is created, it is always prefaced with the IED Name followed by Domain name.  
        '   This makes it easy to see which signal links to which part of the IED.
        ' E.g Name = P*42/LLN0.Idp.stVal
        ' With MCB files the domain name should stop with 4 and not double name the IED - just like ICD & CID files
        ' Post process MCL decoded from MCB file to remove IEDNAME twice

        PostProcess_PublishingDetails(MCLObject)
        ' The three passes are independent; each removes a leading IED name from fields the file
        ' stores with it.
        PostProcess_DatasetDetails(MCLObject)
        PostProcess_RCB_Config_Details(MCLObject)

    End Sub

#End Region


#Region "Private Helper Functions"
    'V1.1 New translation function used internally to make code easier to read
    Private Function Convert_base_datatype(ByVal Datatype As enumBaseDataType) As Byte
        ' Base types without a file code, including UNKNOWN, map to 0, which is not one of the
        ' ENUM_DATATYPE codes.
        Dim nDatatype As Byte = 0
        Select Case Datatype
            Case enumBaseDataType.BOOLEAN
                nDatatype = ENUM_DATATYPE_BOOLEAN
            Case enumBaseDataType.Dbpos
                nDatatype = ENUM_DATATYPE_Dbpos
            Case enumBaseDataType.EntryTime
                nDatatype = ENUM_DATATYPE_EntryTime
            Case enumBaseDataType.ENUM
                nDatatype = ENUM_DATATYPE_ENUM
            Case enumBaseDataType.FLOAT32
                nDatatype = ENUM_DATATYPE_FLOAT32
            Case enumBaseDataType.FLOAT64
                nDatatype = ENUM_DATATYPE_FLOAT64
            Case enumBaseDataType.INT128
                nDatatype = ENUM_DATATYPE_INT128
            Case enumBaseDataType.INT16
                nDatatype = ENUM_DATATYPE_INT16
            Case enumBaseDataType.INT16U
                nDatatype = ENUM_DATATYPE_INT16U
            Case enumBaseDataType.INT24
                nDatatype = ENUM_DATATYPE_INT24
            Case enumBaseDataType.INT24U
                nDatatype = ENUM_DATATYPE_INT24U
            Case enumBaseDataType.INT32
                nDatatype = ENUM_DATATYPE_INT32
            Case enumBaseDataType.INT32U
                nDatatype = ENUM_DATATYPE_INT32U
            Case enumBaseDataType.INT8
                nDatatype = ENUM_DATATYPE_INT8
            Case enumBaseDataType.INT8U
                nDatatype = ENUM_DATATYPE_INT8U
            Case enumBaseDataType.Octet64
                nDatatype = ENUM_DATATYPE_Octet64
            Case enumBaseDataType.Struct
                nDatatype = ENUM_DATATYPE_Struct
            Case enumBaseDataType.Tcmd
                nDatatype = ENUM_DATATYPE_Tcmd
            Case enumBaseDataType.Timestamp
                nDatatype = ENUM_DATATYPE_Timestamp
            Case enumBaseDataType.Unicode255
                nDatatype = ENUM_DATATYPE_Unicode255
            Case enumBaseDataType.VisString255
                nDatatype = ENUM_DATATYPE_VisString255
            Case enumBaseDataType.VisString32
                nDatatype = ENUM_DATATYPE_VisString32
            Case enumBaseDataType.VisString64
                nDatatype = ENUM_DATATYPE_VisString64

        End Select
        Return nDatatype

    End Function
    Private Function Convert_base_datatype(ByVal Datatype As Byte) As enumBaseDataType

        ' Unknown codes, including 0, come back as UNKNOWN, so every listed type converts both
        ' ways to the same value.
        Dim base_datatype As enumBaseDataType = enumBaseDataType.UNKNOWN
        Select Case Datatype
            Case ENUM_DATATYPE_BOOLEAN
                base_datatype = enumBaseDataType.BOOLEAN
            Case ENUM_DATATYPE_Dbpos
                base_datatype = enumBaseDataType.Dbpos
            Case ENUM_DATATYPE_EntryTime
                base_datatype = enumBaseDataType.EntryTime
            Case ENUM_DATATYPE_ENUM
                base_datatype = enumBaseDataType.ENUM
            Case ENUM_DATATYPE_FLOAT32
                base_datatype = enumBaseDataType.FLOAT32
            Case ENUM_DATATYPE_FLOAT64
                base_datatype = enumBaseDataType.FLOAT64
            Case ENUM_DATATYPE_INT128
                base_datatype = enumBaseDataType.INT128
            Case ENUM_DATATYPE_INT16
                base_datatype = enumBaseDataType.INT16
            Case ENUM_DATATYPE_INT16U
                base_datatype = enumBaseDataType.INT16U
            Case ENUM_DATATYPE_INT24
                base_datatype = enumBaseDataType.INT24
            Case ENUM_DATATYPE_INT24U
                base_datatype = enumBaseDataType.INT24U
            Case ENUM_DATATYPE_INT32
                base_datatype = enumBaseDataType.INT32
            Case ENUM_DATATYPE_INT32U
                base_datatype = enumBaseDataType.INT32U
            Case ENUM_DATATYPE_INT8
                base_datatype = enumBaseDataType.INT8
            Case ENUM_DATATYPE_INT8U
                base_datatype = enumBaseDataType.INT8U
            Case ENUM_DATATYPE_Octet64
                base_datatype = enumBaseDataType.Octet64
            Case ENUM_DATATYPE_Struct
                base_datatype = enumBaseDataType.Struct
            Case ENUM_DATATYPE_Tcmd
                base_datatype = enumBaseDataType.Tcmd
            Case ENUM_DATATYPE_Timestamp
                base_datatype = enumBaseDataType.Timestamp
            Case ENUM_DATATYPE_Unicode255
                base_datatype = enumBaseDataType.Unicode255
            Case ENUM_DATATYPE_VisString255
                base_datatype = enumBaseDataType.VisString255
            Case ENUM_DATATYPE_VisString32
                base_datatype = enumBaseDataType.VisString32
            Case ENUM_DATATYPE_VisString64
                base_datatype = enumBaseDataType.VisString64

        End Select


        Return base_datatype
    End Function

#End Region

End Class
