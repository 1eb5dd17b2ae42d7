Public Class c32cs_Block_transfer_download

    Inherits c32cs_block_transfer

    Implements c32cs.Ic32cs_Request

    Private Const DNP_VERSION As UInt32 = &H100

#Region "Local attributes:"
    Private mName As String                             ' Step name
    Private mAddress As Byte                            ' Relay address
    Private mFile As String                             ' Full path and filename of file to be transferred
    Private mComplete, mSuccess As Boolean

    Private mDomain, mSub_domain As UInt32              ' Domain and sub-domain to use if none specified in the DAT/S19 file
    Private mForce_domains As Boolean                   ' Forces the use of the passed domain and sub-domain over anything in the DAT/S19 file
    Private mMode As Transfer_mode                      ' Type of block transfer expected
    Private mValidate_model As Boolean                  ' Whether or not to valid the model number before downloading
#End Region

#Region "Transfer results:"
    Private mFile_data() As Byte = {}                   ' Binary file data used during download
#End Region

#Region "Public properties:"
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

    Public ReadOnly Property File_name As String
        Get
            Return mFile
        End Get
    End Property

    Public Property Validate_model As Boolean
        Get
            Return mValidate_model
        End Get
        Set(value As Boolean)
            mValidate_model = value
        End Set
    End Property

    Public Property Force_domain_selection As Boolean
        Get
            Return mForce_domains
        End Get
        Set(value As Boolean)
            mForce_domains = value
        End Set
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

    Public ReadOnly Property Data As Byte()
        Get
            If mSuccess AndAlso mComplete Then
                Return mFile_data
            Else
                Return Nothing
            End If
        End Get
    End Property
#End Region

#Region "Events:"
    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response
#End Region

#Region "Construction and destruction:"
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal File As String, ByVal Domain As UInt32, ByVal Sub_domain As UInt32, ByVal Mode As Transfer_mode)
        mName = Name
        mAddress = Relay_address
        mFile = File
        mDomain = Domain
        mSub_domain = Sub_domain
        mMode = Mode
        mForce_domains = True
        mComplete = False
        mSuccess = False
    End Sub
#End Region

#Region "Public methods:"
    ' Executes the request in the same thread as called from.
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        Dim Models As New ArrayList
        Dim Version As UInt32 = 0UI
        Dim Reference As String = String.Empty
        Dim Error_reference As String = String.Empty
        Dim Response_details As New c32cs_data

        Select Case mMode
            Case Transfer_mode.Generic
                mSuccess = Extract_Generic_file_data(Models, Version, Reference)
                ' no error... populated by the function

            Case Transfer_mode.DNP3
                mSuccess = Extract_DNP_file_data(Models, Version)
                ' no error... populated by the function

            Case Else   ' Unsupported block transfer mode...
                Throw New Exception("c32cs_Block_transfer_std::Execute() - " & My.Resources.C32CS_ENG_BLK_XFER_UNKNOWN_TRANFSER_MODE)
        End Select

        If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
            Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_BAD_FILE_FORMAT
            Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_FAILED_PARSING_FILE
            Error_reference = My.Resources.C32CS_DATA_ERR_ENG_FAILED_PARSING_FILE
        End If

        If mValidate_model AndAlso Models.Count > 0 Then
            Dim Model_string() As Byte = {}
            Dim Loop_models, i As Integer
            Dim c32cs_model_bin, c32cs_model_file As String
            Dim bin_valid() As Char
            Dim data_valid() As Char
            Dim Decoder As cdStdValue

            ' Get the model number from the relay (command 06)
            If mSuccess Then
                mSuccess = Read_cell_value(pEngine, mAddress, 6, Model_string)
            End If
            If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
                Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                Error_reference = My.Resources.C32CS_ENG_BLK_XFER_FAILED_READING_MODEL_NUM
            End If

            If mSuccess Then
                ' Check the relay model number against those in the model number array...
                Loop_models = 0
                Decoder = New cdStdValue
                mSuccess = False    ' begin with a pessimistic view...
                Do While Loop_models < Models.Count
                    c32cs_model_file = CType(Models.Item(Loop_models), String)

                    ' As relay labelled models can be anything, we'll have to chop the relay supplied
                    ' model number string to be the same length as that specified in the DAT/S19
                    ' file.  Don't ask me why PSL is like this, it just is!
                    c32cs_model_bin = Microsoft.VisualBasic.Left(CType(Decoder.Decode_value(Model_string), String), c32cs_model_file.Length)

                    ' Check each character in the file version, if we have a '?' then ignore
                    ' that character in the relay model
                    bin_valid = c32cs_model_file.ToCharArray
                    data_valid = c32cs_model_bin.ToCharArray
                    For i = 0 To data_valid.GetUpperBound(0)
                        If bin_valid(i) = "?"c Then data_valid(i) = "?"c
                    Next

                    ' Now finally check to see if the masked relay model matches that in the file
                    If (New String(data_valid)) = c32cs_model_file Then
                        ' Found a match!
                        mSuccess = True
                        Exit Do
                    End If

                    Loop_models += 1
                Loop
            End If
            If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
                Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_UNSUPPORTED_MODEL
                Response_details.Error_description = My.Resources.C32CS_ENG_MODEL_NOT_SUPPORTED_IN_BIN_FILE
                Error_reference = My.Resources.C32CS_ENG_MODEL_NOT_SUPPORTED_IN_BIN_FILE
            End If
        End If

        If mSuccess Then
            mSuccess = xfer_initialise(pEngine, mAddress)
        End If
        If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
            Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            Error_reference = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_INITIALISE
        End If
        If mSuccess Then
            mSuccess = xfer_Set_domain(mDomain)
        End If
        If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
            Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            Error_reference = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_SET_DOMAIN
        End If
        If mSuccess Then
            mSuccess = xfer_Set_sub_domain(mSub_domain)
        End If
        If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
            Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            Error_reference = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_SET_SUBDOMAIN
        End If
        If mSuccess Then
            mSuccess = xfer_Set_version(Version)
        End If
        If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
            Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_VERSION_NOT_SUPPORTED
            Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_VER_NOT_SUPPORTED
            Error_reference = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_SET_VER
        End If
        If String.IsNullOrEmpty(Reference) = False Then
            If mSuccess Then
                mSuccess = xfer_Set_reference(Reference)
            End If
            If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
                Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_REFERENCE_NOT_SUPPORTED
                Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_REF_NOT_SUPPORTED
                Error_reference = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_SET_REF
            End If
        End If
        If mSuccess Then
            mSuccess = xfer_Prepare_for_download()
        End If
        If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
            Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            Error_reference = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_PREPARE_FOR_DOWNLOAD
        End If

        If mSuccess Then
            mSuccess = xfer_Download_data(mFile_data)
        End If
        If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
            If mLast_Status = &H12 Then
                ' Seems odd that we have to do this, but yeah, you might
                ' get quite a few Abort commands doing a comms test, for example.
                Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_ABORTED
                Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_ABORTED
                Error_reference = My.Resources.C32CS_ENG_BLK_XFER_ABORTED
            ElseIf mLast_Status = &H311 Then
                Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_NO_ACCESS
                Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ACCESS
                Error_reference = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_DOWNLOAD
            Else
                Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
                Error_reference = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_DOWNLOAD
            End If
        End If
        If mSuccess Then
            mSuccess = xfer_Finalise_download()
        End If
        If mSuccess = False AndAlso String.IsNullOrEmpty(Error_reference) Then
            Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            Error_reference = My.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_FINALISE_TRANSFER
        End If
        xfer_dispose()

        If mSuccess Then
            Response_details.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            Response_details.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
            Error_reference = My.Resources.C32CS_ENG_BLK_XFER_NO_PROBS
        End If
        Response_details.c32cs_response_code = mLast_Status
        Response_details.Data = Error_reference

        mComplete = True
        RaiseEvent Response(Me, Response_details, mSuccess)
    End Sub

    ' Forces a transfer abort
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort
        pEngine.AbortCommand()
    End Sub
#End Region

#Region "Private methods: "
    ''' <summary>
    ''' Extracts the model number, complete DNP3 file image and relevant data values
    ''' from the header data.
    ''' </summary>
    ''' <returns>True for success; otherwise false.</returns>
    ''' <remarks></remarks>
    Private Function Extract_DNP_file_data(ByRef Models As ArrayList, ByRef Version As UInt32) As Boolean
        Dim carriage_return As Integer
        Dim file_contents() As Byte = {}
        Dim Ascii_encoding As New System.Text.ASCIIEncoding
        Dim bin_domain, bin_sub_domain As UInt32

        Version = DNP_VERSION

        Try
            ' Try to open the file & header length
            file_contents = IO.File.ReadAllBytes(mFile)
        Catch ex As Exception
            Return False
        End Try

        ' Check preamble is correct
        If file_contents.Length < 37 Then
            Return False
        End If
        If Ascii_encoding.GetString(file_contents, 0, 12) <> "APP: Courier" Then
            Return False
        End If
        If Ascii_encoding.GetString(file_contents, 13, 12) <> "TYPE: Binary" Then
            Return False
        End If
        If Ascii_encoding.GetString(file_contents, 26, 11) <> "FORMAT: 1.0" Then
            Return False
        End If
        For carriage_return = 0 To file_contents.GetUpperBound(0)
            If file_contents(carriage_return) = 26 Then Exit For ' find the end of the header
        Next

        ' Extract the model numbers from the header
        Extract_models_from_header(Ascii_encoding.GetString(file_contents, 0, carriage_return), Models)

        If Extract_domains_from_header(Ascii_encoding.GetString(file_contents, 0, carriage_return), bin_domain, bin_sub_domain) Then
            If mForce_domains = False Then
                ' We are going to use the domain information from the DAT/S19 file...
                mDomain = bin_domain
                mSub_domain = bin_sub_domain
            End If
        End If

        ' The image header fields must lie within the file
        If CLng(carriage_return) + 12 > file_contents.GetUpperBound(0) Then
            Return False
        End If

        ' File data is all the data after the header until the end of the
        ' file (it SHOULD always be a multiple of 128 bytes, but we have
        ' no way to verify this.  If it isn't then the transfer should
        ' fail.
        carriage_return += 1    ' point to the EOF instead of the header carriage return
        Dim Image_size As Integer = (CInt(file_contents(carriage_return + 3)) << 24) + (CInt(file_contents(carriage_return + 2)) << 16) + (CInt(file_contents(carriage_return + 1)) << 8) + file_contents(carriage_return + 0)
        Dim Endpoints_number As Integer = (CInt(file_contents(carriage_return + 7)) << 24) + (CInt(file_contents(carriage_return + 6)) << 16) + (CInt(file_contents(carriage_return + 5)) << 8) + file_contents(carriage_return + 4)
        Dim Small_data As Integer = (CInt(file_contents(carriage_return + 11)) << 24) + (CInt(file_contents(carriage_return + 10)) << 16) + (CInt(file_contents(carriage_return + 9)) << 8) + file_contents(carriage_return + 8)
        If Image_size < 0 OrElse Endpoints_number < 0 OrElse Small_data < 0 Then
            Return False
        End If
        Dim footer_size As Double = 12 + (4 * Int((CLng(Image_size) + (8 - 1)) / 8)) + (4 * Int((CLng(Endpoints_number) + (16 - 1)) / 16)) + (4 * Int((CLng(Small_data) + (8 - 1)) / 8)) + (4 * CLng(Small_data)) - 1
        If footer_size > CDbl(file_contents.GetUpperBound(0) - carriage_return) Then
            Return False
        End If
        Dim footer_length As Integer = CInt(footer_size)

        ReDim mFile_data(footer_length)
        For loop_data = 0 To footer_length
            ' Here we don't copy the header & footer data
            mFile_data(loop_data) = file_contents(carriage_return + loop_data)
        Next loop_data

        Return True
    End Function

    ''' <summary>
    ''' Attempts to extract data from the header and binary data from the
    ''' file specified in mFile.
    ''' </summary>
    ''' <param name="Models">Returns with an array of strings if successful; undefined otherwise.</param>
    ''' <param name="Version">Returns with the version number if successful; undefined otherwise.</param>
    ''' <returns>True for success; otherwise false.</returns>
    ''' <remarks></remarks>
    Private Function Extract_Generic_file_data(ByRef Models As ArrayList, ByRef Version As UInt32, ByRef Reference As String) As Boolean
        Dim carriage_return As Integer
        Dim file_contents() As Byte = {}
        Dim Ascii_encoding As New System.Text.ASCIIEncoding
        Dim bin_domain, bin_sub_domain As UInt32

        Try
            ' Try to open the file
            file_contents = IO.File.ReadAllBytes(mFile)
        Catch ex As Exception
            Return False
        End Try

        ' Check preamble is correct
        If file_contents.Length < 37 Then
            Return False
        End If
        If Ascii_encoding.GetString(file_contents, 0, 12) <> "APP: Courier" Then
            Return False
        End If
        If Ascii_encoding.GetString(file_contents, 13, 12) <> "TYPE: Binary" Then
            Return False
        End If
        If Ascii_encoding.GetString(file_contents, 26, 11) <> "FORMAT: 1.0" Then
            Return False
        End If
        For carriage_return = 0 To file_contents.GetUpperBound(0)
            If file_contents(carriage_return) = 26 Then Exit For ' find the end of the header
        Next

        ' Extract the model numbers from the header
        Extract_models_from_header(Ascii_encoding.GetString(file_contents, 0, carriage_return), Models)

        If Extract_domains_from_header(Ascii_encoding.GetString(file_contents, 0, carriage_return), bin_domain, bin_sub_domain) Then
            If mForce_domains = False Then
                ' We are going to use the domain information from the DAT/S19 file...
                mDomain = bin_domain
                mSub_domain = bin_sub_domain
            End If
        End If

        If Extract_version_from_header(Ascii_encoding.GetString(file_contents, 0, carriage_return), Version) = False Then
            Return False
        End If

        Extract_reference_from_header(Ascii_encoding.GetString(file_contents, 0, carriage_return), Reference)

        ' File data is all the data after the header
        Dim files_data As Integer
        carriage_return += 1    ' point to the EOF instead of the header carriage return
        files_data = file_contents.GetUpperBound(0) - carriage_return
        If files_data < -1 Then
            Return False
        End If
        ReDim mFile_data(files_data)
        For loop_data = 0 To files_data
            ' Here we don't copy the header & footer data
            mFile_data(loop_data) = file_contents(carriage_return + loop_data)
        Next loop_data

        Return True
    End Function

    ' Extracts all the model numbers in the supplied header and puts them in the Models arraylist
    Private Sub Extract_models_from_header(ByVal Header As String, ByRef Models As ArrayList)
        Dim Search_strig As Text.RegularExpressions.Match
        Search_strig = Text.RegularExpressions.Regex.Match(Header, "MODEL:[?0-9A-Z ]+")
        Do While Search_strig.Success
            ' Add this model number to our collection.  Go past the "MODEL: " text 7 characters and remove
            ' leading spaces.
            Models.Add(Microsoft.VisualBasic.LTrim(Search_strig.Value.Substring(7)))
            Search_strig = Search_strig.NextMatch
        Loop
    End Sub

    ' Extracts the binary domain and sub-domain from the header and returns with them
    ' in the referenced parameters.  Returns with true for success; otherwise false.
    Private Function Extract_domains_from_header(ByVal Header As String, ByRef Domain As UInt32, ByRef Sub_domain As UInt32) As Boolean
        Dim Domain_string As String = Text.RegularExpressions.Regex.Match(Header, "\bDOMAIN: [0-9]+").Value
        Dim Sub_domain_string As String = Text.RegularExpressions.Regex.Match(Header, "SUBDOMAIN: [0-9]+").Value
        If String.IsNullOrEmpty(Domain_string) Or String.IsNullOrEmpty(Sub_domain_string) Then
            Return False
        End If
        Domain = Text.RegularExpressions.Regex.Match(Domain_string, "[0-9]+").Value
        Sub_domain = Text.RegularExpressions.Regex.Match(Sub_domain_string, "[0-9]+").Value
        Return True
    End Function

    ' Extracts the binary version number from the header and returns with it
    ' in the referenced parameter.  Returns with true for success; otherwise false.
    Private Function Extract_version_from_header(ByVal Header As String, ByRef Version As UInt32) As Boolean
        Dim Version_string As String

        ' Extract the string of the form: "VERSION: v.r"
        Version_string = Text.RegularExpressions.Regex.Match(Header, "VERSION: [0-9.]+").Value

        If String.IsNullOrEmpty(Version_string) OrElse Not Text.RegularExpressions.Regex.IsMatch(Version_string, "(?<=\.)[0-9]+") Then
            Return False
        Else
            ' Convert to binary values matching to 256 * version + revision
            Version = (CUInt(Text.RegularExpressions.Regex.Match(Version_string, "[0-9]+").Value) << 8) + CUInt(Text.RegularExpressions.Regex.Match(Version_string, "(?<=\.)[0-9]+").Value)
            Return True
        End If
    End Function

    ' Extracts the string ensuring the length is 32 characters
    Private Function Extract_reference_from_header(ByVal Header As String, ByRef Reference As String) As Boolean
        ' Extract the string of the form: "Reference: 123456789" and trim the header & trailing spaces
        ' and ensure the length is 32 chars
        Dim header_start, header_end As Integer
        Dim header_found As Boolean = False

        header_start = Header.IndexOf("REFERENCE:", System.StringComparison.CurrentCultureIgnoreCase)
        If header_start = -1 Then
            Return False
        End If

        header_end = header_start
        Do While header_end < Header.Length And header_found = False
            If Header.Chars(header_end) = ControlChars.Lf Then header_found = True
            If header_found = False Then header_end += 1
        Loop
        Reference = Header.Substring(header_start + 10, header_end - (header_start + 10)).Trim
        If Reference.Length < 32 Then Reference = Reference.PadRight(32)
    End Function
#End Region

End Class
