Imports c32cs
Imports C32CSLib

''' <summary>
''' Class containing the comtrade files configuration and data. 
''' </summary>
Partial Public Class c32cs_extract_DistRec
    Inherits c32cs_records
    Implements Ic32cs_Request
    Implements Ic32cs_Progress
    ''' <summary>
    ''' Request that downloads one disturbance record through the engine, answering password
    ''' prompts, and saves it as a COMTRADE cfg and dat pair in the upload directory.
    ''' </summary>
    Private mName As String
    Private mAddress As Byte
    Private mComplete As Boolean
    Private mSuccess As Boolean
    ''' <summary>
    ''' Written by _handler_data_collection just before it sets mData_wait, so the loop woken by
    ''' WaitOne reads the status of the fetch it waited on.
    ''' </summary>
    Private mData_status As Long
    Private mRecord As Integer
    ''' <summary>
    ''' Auto-reset: each Set releases one WaitOne. A status that arrives before the wait is kept,
    ''' but two Sets before one wait count as one.
    ''' </summary>
    Private mData_wait As Threading.EventWaitHandle
    Private mRecord_data As DR_data
    Private mUpload_dir As String
    Private mRecordFilename As String
    ''' <summary>
    ''' Text attached to every progress event. It holds the cfg stage message and is switched to the
    ''' dat stage message once configuration is done.
    ''' </summary>
    Private recordStatus As String
    Private mExtract_record As Boolean
    Private mType As Byte

    ''' <summary>
    ''' Initializes a new instance of the <see cref="c32cs_extract_DistRec"/> class.
    ''' </summary>
    ''' <param name="Name">The request name.</param>
    ''' <param name="Relay_address">The relay address.</param>
    ''' <param name="Record_number">The desired record number.</param>
    ''' <param name="Upload_dir">The upload directory.</param>
    ''' <param name="Mark_as_extracted">if set to <c>true</c> the record is marked as extracted.</param>
    ''' <param name="Record_type">The record type.</param>
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte, ByVal Record_number As Integer, ByVal Upload_dir As String, ByVal Mark_as_extracted As Boolean, ByVal Record_type As Byte)
        mName = Name
        mAddress = Relay_address
        mRecord = Record_number
        mUpload_dir = Upload_dir
        mExtract_record = Mark_as_extracted
        mType = Record_type

        'Ensure the upload directory end with the backslash
        If Not mUpload_dir.EndsWith("\") Then
            mUpload_dir = mUpload_dir & "\"
        End If

        mRecordFilename = String.Empty

        ' Created unsignalled, so the first WaitOne blocks until the data-collection handler runs.
        mData_wait = New Threading.EventWaitHandle(False, Threading.EventResetMode.AutoReset)
        mComplete = False
        mSuccess = False

    End Sub
    Public ReadOnly Property Name() As String Implements Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property

    Public ReadOnly Property Request_complete() As Boolean
        Get
            Return mComplete
        End Get
    End Property

    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Return mSuccess
        End Get
    End Property


    Public ReadOnly Property Record_number() As Integer
        Get
            Return mRecord
        End Get
    End Property

    ''' <summary>
    ''' Empty until an extraction succeeds. The name loop in Extract_comressed_record reads this
    ''' property while mSuccess is True, so it reflects each candidate name as it is tried.
    ''' </summary>
    Public ReadOnly Property Cfg_filename() As String
        Get
            If mSuccess Then
                Return mUpload_dir & mRecordFilename & ".cfg"
            Else
                Return String.Empty
            End If
        End Get
    End Property

    Public ReadOnly Property Dat_filename() As String
        Get

            If mSuccess Then
                Return mUpload_dir & mRecordFilename & ".dat"
            Else
                Return String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' The engine passes step counts as Object. They are converted to Int64 and tagged with the
    ''' current stage text.
    ''' </summary>
    Private Sub _handler_Progress(ByVal CurrentStep As Object, ByVal TotalStep As Object)


        Dim moData As New c32cs_progress_data(recordStatus, Convert.ToInt64(CurrentStep), Convert.ToInt64(TotalStep))
        RaiseEvent Progress(Me, moData)

    End Sub
    Private Sub _handler_data_collection(ByVal Status As Object)
        mData_status = CType(Status, Long)
        mData_wait.Set()


    End Sub


    ''' <summary>
    ''' Runs four stages in order: configuration request, configuration data, values request, values
    ''' data. Each stage runs only if the previous one left a response of 0 or 1. It then picks a
    ''' free file name, writes cfg then dat, and can reset the record on the relay.
    ''' </summary>
    Private Sub Extract_comressed_record(ByRef pEngine As C32CSLib.C32, ByRef Req_data As c32cs_data, ByVal Record_number() As Byte)
        Dim li As Int64 = 0
        ' Boolean despite its name. It becomes True once EnterPassword returns 1 or less. It is
        ' passed to every later EnterPassword call, so it is shared by all four stages.
        Dim lintCyberSecurityAttempts As Boolean = False
        Dim blnCont As Boolean = True

        Me.recordStatus = My.Resources.C32CS_DR_EXTRACTING_CFG


        ' Set before the fetch because the cfg header writes Device_address.
        Me.mRecord_data.Device_address = mAddress

        While blnCont
            ' Codes 1553 and 3345 start password entry. If HandleCyberSecurity is False, the loop
            ' ends with that code, which fails the request. A password result of 18 ends the loop.
            ' Any other result retries the request.
            li = pEngine.GetDisturbanceRecordConfiguration(mAddress, Record_number)
            If li = 1553 OrElse li = 3345 Then

                If HandleCyberSecurity() Then
                    li = EnterPassword(pEngine, Relay_address, lintCyberSecurityAttempts)
                    'If the first password attempt 
                    If li > 1 Then
                        If li <> 18 Then
                            Continue While
                            'This was a thrid attempt (Minimum no of logins exceeded)
                        Else
                            blnCont = False
                        End If
                    Else
                        lintCyberSecurityAttempts = True

                        Continue While
                    End If


                Else
                    blnCont = False
                End If

            Else
                blnCont = False
            End If
        End While
        ' Only 0 and 1 count as success. Each stage overwrites mSuccess, so a failure at any stage
        ' skips every later stage and both file writes.
        Req_data.c32cs_response_code = li
        'The success flag must be reset after a disconnection
        mSuccess = IIf(Req_data.c32cs_response_code = 0 Or Req_data.c32cs_response_code = 1, True, False)

        If mSuccess Then
            blnCont = True

            While blnCont
                'This will block until the data is available
                li = pEngine.GetDisturbanceRecordConfigurationData(mRecord_data.Generic_refs, mRecord_data.Generic_data, mRecord_data.Analogue_channels, mRecord_data.Binary_channels)
                ' Code 7 is retried every 5 ms until another code arrives. There is no count
                ' limit.
                If li = 7 Then
                    Threading.Thread.Sleep(5)
                    Continue While

                End If

                If li = 1553 OrElse li = 3345 Then

                    If HandleCyberSecurity() Then
                        li = EnterPassword(pEngine, Relay_address, lintCyberSecurityAttempts)
                        'If the first password attempt 
                        If li > 1 Then
                            If li <> 18 Then
                                Continue While
                                'This was a thrid attempt (Minimum no of logins exceeded)
                            Else
                                blnCont = False
                                Continue While
                            End If
                        Else
                            lintCyberSecurityAttempts = True
                            Continue While
                        End If

                    Else
                        blnCont = False
                    End If


                Else
                    blnCont = False
                End If


                ' A 0 or 1 here means the data arrive later through _handler_data_collection.
                ' WaitOne has no timeout, and the handler's status replaces li. A password code
                ' from the handler leads to password entry and a repeat of the data call.
                If Not blnCont And (li = 0 Or li = 1) Then
                    mData_wait.WaitOne()

                    If mData_status = 1553 OrElse mData_status = 3345 Then

                        If HandleCyberSecurity() Then
                            li = EnterPassword(pEngine, mAddress, lintCyberSecurityAttempts)


                            If li > 1 Then
                                If li <> 18 Then
                                    blnCont = True
                                    Continue While
                                    'This was a thrid attempt (Minimum no of logins exceeded)
                                Else
                                    blnCont = False
                                    Continue While
                                End If
                            Else
                                lintCyberSecurityAttempts = True
                                ' blnCont is False on entry to this block, so it must be set True
                                ' or Continue While would leave the loop.
                                blnCont = True
                                Continue While
                            End If

                        End If

                    End If


                    blnCont = False
                    li = mData_status
                End If
            End While

            Req_data.c32cs_response_code = li
            'The success flag must be reset after a disconnection
            mSuccess = IIf(Req_data.c32cs_response_code = 0 Or Req_data.c32cs_response_code = 1, True, False)
        End If

        'Keep on waiting for IED's fail data
        If mSuccess Then
            ' Progress events during the value transfer now carry the dat message.
            Me.recordStatus = My.Resources.C32CS_DR_EXTRACTING_DAT
            blnCont = True

            While blnCont
                ' This call takes only the address. The record was named in the configuration
                ' request above.
                li = pEngine.GetDisturbanceRecordValues(mAddress)
                If li = 1553 OrElse li = 3345 Then

                    If HandleCyberSecurity() Then
                        li = EnterPassword(pEngine, Relay_address, lintCyberSecurityAttempts)
                        'If the first password attempt 
                        If li > 1 Then
                            If li <> 18 Then
                                Continue While
                                'This was a thrid attempt (Minimum no of logins exceeded)
                            Else
                                blnCont = False
                                Continue While
                            End If
                        Else
                            lintCyberSecurityAttempts = True
                            Continue While
                        End If

                    Else
                        blnCont = False
                    End If


                Else
                    blnCont = False
                End If

            End While
            Req_data.c32cs_response_code = li
            'The success flag must be reset after a disconnection
            mSuccess = IIf(Req_data.c32cs_response_code = 0 Or Req_data.c32cs_response_code = 1, True, False)
        End If

        If mSuccess Then

            blnCont = True

            While blnCont
                'This will block until the data is available
                li = pEngine.GetDisturbanceRecordValuesData(mRecord_data.Channel_refs, mRecord_data.Channel_data)
                If li = 7 Then
                    Threading.Thread.Sleep(5)

                    Continue While
                End If

                If li = 1553 OrElse li = 3345 Then

                    If HandleCyberSecurity() Then
                        li = EnterPassword(pEngine, Relay_address, lintCyberSecurityAttempts)
                        'If the first password attempt 
                        If li > 1 Then
                            If li <> 18 Then
                                Continue While
                                'This was a thrid attempt (Minimum no of logins exceeded)
                            Else
                                blnCont = False
                                Continue While
                            End If
                        Else
                            lintCyberSecurityAttempts = True
                            Continue While
                        End If

                    Else
                        blnCont = False
                    End If


                Else
                    blnCont = False
                End If

                If Not blnCont And (li = 0 Or li = 1) Then
                    mData_wait.WaitOne()

                    If mData_status = 1553 OrElse mData_status = 3345 Then

                        If HandleCyberSecurity() Then
                            li = EnterPassword(pEngine, mAddress, lintCyberSecurityAttempts)
                            'If the first password attempt 
                            If li > 1 Then
                                If li <> 18 Then
                                    blnCont = True
                                    Continue While
                                    'This was a thrid attempt (Minimum no of logins exceeded)
                                Else
                                    blnCont = False
                                    Continue While
                                End If
                            Else
                                lintCyberSecurityAttempts = True
                                ' As in the configuration wait, blnCont must be set True here to
                                ' keep looping.
                                blnCont = True
                                Continue While
                            End If

                        End If

                    End If

                    blnCont = False
                    li = mData_status
                End If

            End While
            Req_data.c32cs_response_code = li
            'The success flag must be reset after a disconnection
            mSuccess = IIf(Req_data.c32cs_response_code = 0 Or Req_data.c32cs_response_code = 1, True, False)

        End If


        If mSuccess Then
            Dim liCount As Integer = 1
            Dim wkstrBaseName As String

            ' Slashes, backslashes and colons are removed and commas become underscores. For
            ' example, address 5, plant "F1" and start "12:30:45,5" give "5_F1_123045_5".
            mRecordFilename = mAddress.ToString & "_" & mRecord_data.Device_plant_reference.Trim & "_" & mRecord_data.Start_time

            mRecordFilename = mRecordFilename.Replace("/", "")
            mRecordFilename = mRecordFilename.Replace("\", "")
            mRecordFilename = mRecordFilename.Replace(":", "")
            mRecordFilename = mRecordFilename.Replace(",", "_")

            ' Appends _1, _2 and so on until no cfg of that name exists. Only the cfg is checked,
            ' so an older dat with the chosen name is overwritten.
            wkstrBaseName = mRecordFilename
            While IO.File.Exists(Cfg_filename)
                mRecordFilename = wkstrBaseName & "_" & liCount.ToString
                liCount += 1
            End While
            ' Data receives the base name only, with no directory or extension.
            Req_data.Data = mRecordFilename
        End If


        If mSuccess Then

            ' If the cfg fails, the dat is not written. If the dat fails, the cfg stays on disk.
            mSuccess = Save_Comtrade_cfg_file(mRecord_data)
        End If
        If mSuccess Then
            mSuccess = Save_Comtrade_dat_file(mRecord_data)
        End If


        If mSuccess Then
            ' The relay is reset only after both files are saved. The reset's result then becomes
            ' the overall result, even though the files exist.
            If mExtract_record Then
                Dim loreset As New c32cs_std_reset_cell("Reset_DR", mAddress, mRecord_data.Record_selection_cell)
                loreset.Execute(pEngine)
                mSuccess = loreset.Request_Successful
            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes the cfg. Any exception returns False rather than throwing.
    ''' </summary>
    Private Function Save_Comtrade_cfg_file(ByRef Record_data As DR_data) As Boolean

        Dim liChannelCount As Integer = 0

        Try
            Using Sw As New IO.StreamWriter(Cfg_filename)
                ' Station name, device id (the address) and revision year.
                Sw.WriteLine(Record_data.Device_plant_reference & "," & Record_data.Device_address.ToString & "," & "1997")
                ' Total, analogue and digital counts. For example, 4 analogue and 16 digital give
                ' "20,4A,16D".
                Sw.WriteLine((Record_data.Analogue_channels.Length + Record_data.Binary_channels.Length).ToString & "," & Record_data.Analogue_channels.Length & "A" & "," & Record_data.Binary_channels.Length.ToString & "D")
                For liChannelCount = 0 To Record_data.Analogue_channels.GetUpperBound(0)
                    ' Analogue line: index, id, empty phase and circuit, units, multiplier a,
                    ' offset b = 0, skew, min, max, primary and secondary 1, scaling S.
                    Sw.WriteLine((liChannelCount + 1).ToString & "," & Record_data(liChannelCount) & ",," & "," & Record_data.Ana_channel_units(liChannelCount) & "," & Record_data.Ana_channel_multiplier(liChannelCount) & "," & "0," & Record_data.Ana_channel_skew(liChannelCount) & "," & Record_data.Ana_channel_min(liChannelCount) & "," & Record_data.Ana_channel_max(liChannelCount) & "," & "1,1,S")
                Next

                For liChannelCount = 0 To Record_data.Binary_channels.GetUpperBound(0)
                    ' Digital line: index, id, empty phase and circuit, normal state 0.
                    Sw.WriteLine((liChannelCount + 1).ToString & "," & Record_data.Binary_channels(liChannelCount).ToString & "," & "," & ",0")
                Next
                Sw.WriteLine(Record_data.System_frequency)
                ' Zero sampling rates with last sample Record_length means readers take timing
                ' from the dat timestamps.
                Sw.WriteLine("0")
                Sw.WriteLine("0," & Record_data.Record_length)
                Sw.WriteLine(Record_data.Start_time)
                Sw.WriteLine(Record_data.Trigger_time)
                Sw.WriteLine("ASCII")
                Sw.WriteLine("1")

                Sw.Close()

            End Using

            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function
    ''' <summary>
    ''' Writes one line per sample: the 1-based number padded to 6, the timestamp padded to 9, the
    ''' analogue values padded to 6, then the packed binary words. Any exception returns False.
    ''' </summary>
    Private Function Save_Comtrade_dat_file(ByRef Record_data As DR_data) As Boolean
        Dim liSampleGroupCount As Integer = 0
        Dim liChannelCount As Integer = 0
        Dim lii As Integer = 0
        Dim lstrSampleData As String
        Dim lilastTimeVal As Integer = 0
        Try
            Using Sw As New IO.StreamWriter(Dat_filename)

                ' A Record_length of 0 writes no sample lines.
                For liSampleGroupCount = 0 To Record_data.Record_length - 1
                    lstrSampleData = Convert.ToString(liSampleGroupCount + 1).PadLeft(6) & "," & _
                                    Convert.ToString(lilastTimeVal).PadLeft(9) & ","

                    For liChannelCount = 0 To Record_data.Analogue_channels.GetUpperBound(0)
                        lstrSampleData = lstrSampleData & Record_data.Channel_Ana_sample(liChannelCount, liSampleGroupCount).ToString.PadLeft(6) & ","
                    Next

                    ' Each packed word always gives 16 columns, lowest bit first. For example, 5
                    ' gives 1,0,1,0 and then twelve zeros.
                    For liChannelCount = 0 To Record_data.Bin_channel_packed_count - 1

                        For lii = 0 To 15
                            If (Record_data.Channel_Bin_packed_samples(liChannelCount, liSampleGroupCount) And CType(Math.Pow(2, lii), Int64)) Then
                                lstrSampleData = lstrSampleData & "1"
                            Else
                                lstrSampleData = lstrSampleData & "0"

                            End If
                            If lii < 15 Then
                                lstrSampleData = lstrSampleData & ","
                            End If
                        Next

                        ' Commas go between words but not after the last one. With no packed
                        ' words, the line keeps the comma after the last analogue value.
                        If liChannelCount < Record_data.Bin_channel_packed_count - 1 Then
                            lstrSampleData = lstrSampleData & ","
                        End If

                    Next
                    Sw.WriteLine(lstrSampleData)
                    ' Timestamps add up the sample times of earlier samples. Sample times of 250
                    ' and 250 give 0, 250, 500.
                    lilastTimeVal += Record_data.Channel_sample_time(liSampleGroupCount)

                Next

                Sw.WriteLine(Chr(26))
                Sw.Close()
            End Using



            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements Ic32cs_Request.Abort


    End Sub

    Public Event Response(ByVal Sender As Object, ByVal Response_data As c32cs_data, ByVal Request_success As Boolean) Implements Ic32cs_Request.Response

    Public Event Progress(ByVal Sender As Object, ByVal Progress_data As c32cs_progress_data) Implements Ic32cs_Progress.Progress

End Class
