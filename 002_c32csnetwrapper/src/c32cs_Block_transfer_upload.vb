Imports c32cs_net_wrapper.c32cs_block_transfer
Imports C32CSLib

''' <summary>
''' Request that reads the model number, runs the block transfer steps for one domain and
''' sub-domain, and can write the uploaded image to a file. Results are exposed only after
''' Execute has finished successfully.
''' </summary>
Public Class c32cs_Block_transfer_upload
    Inherits c32cs_block_transfer
    Implements c32cs.Ic32cs_Request

#Region "Private Local variables"

    Private mName As String                     'Device Name
    Private mAddress As Byte                    'Relay Address
    Private mFile As String                     'Location of the .p34 file (User defined)
    Private mComplete As Boolean                'Request Complete
    Private mSuccess As Boolean                 'Request Successful
    Private mDomain As UInt32                   'Business Logic Domain
    Private mSub_domain As UInt32               'Business Logic Sub Domain
    Private mMode As Transfer_mode              'File output Mode
    Private mFile_data() As Byte = {}           'Program image in 'p34' format
    Private mModel_number As String             'Model type of relay associated with image
    Private mVersion As UInt32                  'Domain Version
    Private mReference As String                'Domain Reference

#End Region

#Region "Public Interface"

    Public Sub New(ByVal Name As String, _
                   ByVal Relay_address As Byte, _
                   ByVal File As String, _
                   ByVal Domain As UInt32, _
                   ByVal Sub_domain As UInt32, _
                   ByVal Mode As Transfer_mode)

        MyBase.new()

        mName = Name
        mAddress = Relay_address
        mFile = File
        mDomain = Domain
        mSub_domain = Sub_domain
        mMode = Mode
        mModel_number = String.Empty
        ' Nothing on a UInt32 is zero, so the version stays 0 until Execute reads it.
        mVersion = Nothing
        mReference = String.Empty
        mComplete = False
        mSuccess = False

    End Sub

    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name

        Get
            Return mName
        End Get

    End Property

    Public ReadOnly Property Relay_address() As Byte

        Get
            Return mAddress
        End Get

    End Property

    Public Property File_name As String
        Get
            Return mFile
        End Get
        Set(ByVal value As String)
            mFile = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing, not an empty array, until the request is both complete and successful,
    ''' so callers must test for Nothing.
    ''' </summary>
    Public ReadOnly Property Data As Byte()

        Get
            'Only return data on request completion
            If mSuccess And _
               mComplete Then

                Return mFile_data

            Else

                Return Nothing

            End If


        End Get

    End Property

    ''' <summary>
    ''' Returns an empty string while the request is pending or has failed, even if the model
    ''' number was already read.
    ''' </summary>
    Public ReadOnly Property Model_number As String

        Get

            'Only return data on request completion
            If mSuccess And _
               mComplete Then

                Return mModel_number

            Else

                Return String.Empty

            End If

        End Get

    End Property

    ''' <summary>
    ''' Saving here writes to File_name again and replaces mSuccess with the save result. It has
    ''' no effect unless the request completed successfully.
    ''' </summary>
    Public WriteOnly Property Save_data() As Boolean

        Set(ByVal Value As Boolean)

            'Only return data on request completion
            If mSuccess And mComplete Then

                Select Case mMode

                    Case Transfer_mode.Generic

                        mSuccess = Save_Generic_binary_file()

                    Case Transfer_mode.DNP3

                        mSuccess = False

                    Case Else
                        '
                        'Cannot output the file; throw an exception
                        Throw New Exception("c32cs_Block_transfer_upload::Save_data() - " & My.Resources.Resources.C32CS_ENG_BLK_XFER_UNKNOWN_TRANFSER_MODE)

                End Select

            End If

        End Set

    End Property

#End Region

#Region "Ic32cs_Request public interface"

    ''' <summary>
    ''' True once Execute has run to the end, whatever the outcome. An exception thrown inside
    ''' Execute leaves it False.
    ''' </summary>
    Public ReadOnly Property Request_complete() As Boolean
        '
        'Check for completion
        Get
            Return mComplete
        End Get

    End Property

    Public ReadOnly Property Request_Successful() As Boolean
        '
        'Check for Transfer success
        Get
            Return mSuccess
        End Get
    End Property

    ''' <summary>
    ''' Each step runs only while mSuccess is still True, so the first failure skips every later
    ''' step. Error text is recorded only while error_string is empty, so the reported reason is
    ''' always that of the first step that failed.
    ''' </summary>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute
        '
        'Process data request

        Dim progress As Int32 = 0   'Progress value
        Dim cell_value() As Byte = {}   'Raw data from the cell read
        Dim stdvalue As New cdStdValue  'Value to write.. use the standard default
        Dim error_string As String = String.Empty   'Error string for data response
        Dim data As c32cs_data = New c32cs_data  'String data response
        Dim xfer_initialised As Boolean = False 'Block transfer engine memory allocated

        '
        'Increment progress
        progress = IIf(progress < 9, progress + 1, 9)
        ' There are nine progress reports in all, so the caller sees 1/9 up to 9/9. The IIf
        ' clamp holds the value at 9 if another report is added.
        xfer_handler_Progress(progress, 9)

        '
        'Read the relay model type
        mSuccess = Read_cell_value(pEngine, _
                                   mAddress, _
                                6, _
                                cell_value)
        '
        'Decode the relay mode type
        If mSuccess Then

            ' The decoded model number is kept for the file header and for Model_number.
            mModel_number = stdvalue.Decode_value(cell_value)

        End If
        '
        'Write the reply as the last known error i.e. General Error
        If mSuccess = False And _
           String.IsNullOrEmpty(error_string) Then
            '
            'Log the details of the operation
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_GENERAL
            error_string = My.Resources.Resources.C32CS_ENG_BLK_XFER_FAILED_READING_MODEL_NUM

        End If

        '
        'Initialise Block transfer
        progress = IIf(progress < 9, progress + 1, 9)
        xfer_handler_Progress(progress, 9)
        If mSuccess Then

            mSuccess = xfer_initialise(pEngine, _
                                       mAddress)
            xfer_initialised = mSuccess

        End If
        '
        'Write the reply as the last known error i.e. General Error
        If mSuccess = False And _
           String.IsNullOrEmpty(error_string) Then
            '
            'Log the details of the operation
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_GENERAL
            error_string = My.Resources.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_INITIALISE

        End If

        '
        'Set the domain
        progress = IIf(progress < 9, progress + 1, 9)
        xfer_handler_Progress(progress, 9)
        If mSuccess Then

            mSuccess = xfer_Set_domain(mDomain)

        End If
        '
        'Write the reply as the last known error i.e. General Error
        If mSuccess = False And _
           String.IsNullOrEmpty(error_string) Then
            '
            'Log the details of the operation
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_GENERAL
            error_string = My.Resources.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_SET_DOMAIN

        End If
        '
        'Set the subdomain
        If mSuccess Then

            ' This step has no progress report of its own and shares the one sent before the
            ' domain step.
            mSuccess = xfer_Set_sub_domain(mSub_domain)

        End If
        '
        'Write the reply as the last known error i.e. General Error
        If mSuccess = False And _
           String.IsNullOrEmpty(error_string) Then
            '
            'Log the details of the operation
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_GENERAL
            error_string = My.Resources.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_SET_SUBDOMAIN

        End If

        '
        'Read the version of the domain to upload
        progress = IIf(progress < 9, progress + 1, 9)
        xfer_handler_Progress(progress, 9)
        If mSuccess Then

            ' The version and reference read here are used only to build the file header.
            mSuccess = xfer_Read_version(mVersion)

        End If
        '
        'Write the reply as the last known error i.e. General Error
        If mSuccess = False And _
           String.IsNullOrEmpty(error_string) Then
            '
            'Log the details of the operation
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_GENERAL
            error_string = My.Resources.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_READ_VER

        End If

        '
        'Read the reference of the domain to upload
        progress = IIf(progress < 9, progress + 1, 9)
        xfer_handler_Progress(progress, 9)
        If mSuccess Then

            mSuccess = xfer_Read_reference(mReference)

        End If
        '
        'Write the reply as the last known error i.e. General Error
        If mSuccess = False And _
           String.IsNullOrEmpty(error_string) Then
            '
            'Log the details of the operation
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_GENERAL
            error_string = My.Resources.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_READ_REF

        End If

        '
        'Set the engine into 'prepare for upload (engine mode)
        progress = IIf(progress < 9, progress + 1, 9)
        xfer_handler_Progress(progress, 9)
        If mSuccess Then

            mSuccess = xfer_Prepare_for_upload()

        End If
        '
        'Write the reply as the last known error i.e. General Error
        If mSuccess = False And _
           String.IsNullOrEmpty(error_string) Then
            '
            'Log the details of the operation
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_GENERAL
            error_string = My.Resources.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_PREPARE_FOR_UPLOAD

        End If

        '
        'OK proccess the upload of the binary image
        progress = IIf(progress < 9, progress + 1, 9)
        xfer_handler_Progress(progress, 9)
        If mSuccess Then

            mSuccess = xfer_Upload_data(mFile_data)

        End If
        '
        'Write the reply as the last known error i.e. General Error
        If mSuccess = False And _
           String.IsNullOrEmpty(error_string) Then
            '
            'Log the details of the operation
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_GENERAL
            error_string = My.Resources.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_UPLOAD

        End If

        '
        'Finalise upload
        progress = IIf(progress < 9, progress + 1, 9)
        xfer_handler_Progress(progress, 9)
        If mSuccess Then

            mSuccess = xfer_Finalise_upload()

        End If
        '
        'Write the reply as the last known error i.e. General Error
        If mSuccess = False And _
           String.IsNullOrEmpty(error_string) Then
            '
            'Log the details of the operation
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_GENERAL
            error_string = My.Resources.Resources.C32CS_ENG_BLK_XFER_FAILED_TO_FINALISE_TRANSFER

        End If

        '
        'Free DL up the 'engine memory allocated for block transfer ! no Return code
        If xfer_initialised Then

            xfer_dispose()

        End If

        '
        'Output the file if requested
        If mSuccess And _
           Not String.IsNullOrEmpty(mFile) Then

            ' A file is saved only when a file name was given. With an empty name the request
            ' still succeeds, and the image is available only through Data.
            Select Case mMode

                Case Transfer_mode.Generic

                    mSuccess = Save_Generic_binary_file()

                Case Transfer_mode.DNP3

                    mSuccess = False

                ' This throw leaves Execute before mComplete is set and before Response is
                ' raised, so the request stays incomplete.
                Case Else
                    '
                    'Cannot output the file; throw an exception....should be handled by caller
                    Throw New Exception("c32cs_Block_transfer_upload::Execute() - " & My.Resources.Resources.C32CS_ENG_BLK_XFER_UNKNOWN_TRANFSER_MODE)

            End Select
        End If

        '
        'Write the reply as the last known error i.e. Write error
        If mSuccess = False And _
           String.IsNullOrEmpty(error_string) Then
            '
            'Log the details of the operation
            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_COULD_NOT_SAVE
            ' The save error is reported only when every transfer step succeeded and the save
            ' then failed, because any earlier failure has already filled error_string.
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_FAILED_SAVING_FILE
            error_string = My.Resources.Resources.C32CS_DATA_ERR_ENG_FAILED_SAVING_FILE

        End If

        '
        'Complete with no problems.
        If mSuccess Then

            data.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            data.Error_description = My.Resources.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
            error_string = My.Resources.Resources.C32CS_ENG_BLK_XFER_NO_PROBS

        End If
        '
        'Log the details of the operation
        data.c32cs_response_code = mLast_Status
        ' The response code and text are sent whether or not the request succeeded.
        data.Data = error_string
        '
        'Send the response/error info
        progress = IIf(progress < 9, progress + 1, 9)
        ' mComplete is set only after the optional save, so Data and Model_number stay hidden
        ' until the file has been written.
        xfer_handler_Progress(progress, 9)

        'Complete - with success
        mComplete = True

        '
        'Raise the response event
        RaiseEvent Response(Me, data, mSuccess)

    End Sub

    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort

        ' Passes the abort to the engine and leaves this request's own flags unchanged.
        pEngine.AbortCommand()
        Return

    End Sub

    '
    'Private helper function
    Private Function Save_Generic_binary_file() As Boolean

        '
        'Determine the DL output file type
        Dim version_major As UInt32
        Dim version_minor As UInt32
        '
        'Save the Generic Courier binary file
        Dim p34_headers As String = String.Empty
        ' ASCII gives one byte per header character, so GetByteCount equals the header length
        ' and marks where the image starts. Characters outside ASCII in the model or reference
        ' are written as '?'.
        Dim String_encoder As System.Text.Encoding = System.Text.Encoding.ASCII
        Dim file_out() As Byte = {}

        '
        'Convert version to user display
        version_major = mVersion >> 8 And &HFF
        ' Major is bits 8 to 15 and minor is bits 0 to 7, because >> binds tighter than And.
        ' For example, &H0203 is written as "2.3". Bits above 15 are dropped.
        version_minor = mVersion And &HFF
        '
        'Output the mandatory headers
        p34_headers = "APP: Courier" & vbLf & _
                        "TYPE: Binary" & vbLf & _
                        "FORMAT: 1.0" & vbLf & _
                        "MODEL: " & mModel_number & vbLf & _
                        "VERSION: " & version_major.ToString() & "." & version_minor.ToString() & vbLf & _
                        "DOMAIN: " & mDomain.ToString() & vbLf & _
                        "SUBDOMAIN: " & mSub_domain.ToString() & vbLf

        '
        'Insert the optional reference header & add the line termination
        If Not String.IsNullOrEmpty(mReference) Then

            ' Each header line ends in LF. The whole header block then ends with CR LF and the
            ' 0x1A byte, which must come after the last header line, including the optional
            ' reference.
            p34_headers &= "REFERENCE: " & mReference & vbLf & _
                           vbCrLf & _
                           Chr(&H1A)

        Else
            '
            'Terminate the header with no reference
            p34_headers &= vbCrLf & _
                           Chr(&H1A)

        End If

        '
        'Add the header(s) to the data after creating a new append array
        file_out = String_encoder.GetBytes(p34_headers)
        ' The new upper bound is the header upper bound plus the data upper bound plus 1, so
        ' the length is the header length plus the data length. For example, a 100-byte header
        ' and a 4000-byte image give 4100 bytes. An empty image has an upper bound of -1, so
        ' the array stays at header size and the loop below does not run.
        ReDim Preserve file_out(file_out.GetUpperBound(0) + mFile_data.GetUpperBound(0) + 1)
        ' The image is copied to start right after the 0x1A byte. This function either returns
        ' True or throws: write errors from File.WriteAllBytes come out as exceptions, and an
        ' existing file is overwritten.
        For iIndex = 0 To mFile_data.GetUpperBound(0)
            '
            'Index by the end of the header block
            file_out(String_encoder.GetByteCount(p34_headers) + iIndex) = mFile_data(iIndex)
        Next
        '
        'Write the file
        System.IO.File.WriteAllBytes(mFile, _
                                     file_out)
        '
        'All done.....return success on completion
        Return True


    End Function


    '
    'Request event declarations
    Public Event Response(ByVal sender As Object, ByVal data As c32cs_data, ByVal success As Boolean) Implements c32cs.Ic32cs_Request.Response

#End Region

End Class
