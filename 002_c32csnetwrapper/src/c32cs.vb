' Runs request objects against a C32CSLib C32 engine, reached either through an RPC tunnel to an
' IP address or through a serial port. Each constructor calls New_common_initialise for defaults
' and the engine, then Configure_Ethernet or Configure_Serial to send transaction values and build
' the port strings, then New_commom_finalise to reset counters and optionally start a worker
' thread. Task-based instances queue work with Add_request, and the worker drains the shared
' mRequests list. Other instances run one request at a time through ExecuteRequest. mConfiguring,
' mSuspend and mBusy pass state between callers and the worker.
Imports C32CSLib
Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' This class provides a wrap of the C32 flavored C32CS Engine.
''' The format of the Courier information to be used within Visual Basic
''' programs will differ from what would be expected for a C++/C#/VC++
''' analog. Even though the C32 interface supports both incoming and outgoing
''' traffic of both Strings and sWord arrays, it is slightly more convenient to
''' deal with just sWord arrays in a Courier environment. The problem is that
''' "Visual Basic" does not have a native type for a "short int", only "Integer."
''' Fortunately, C32CS has gone to great lengths to provide prepackaged classes
''' which provide VB users with compiled functions and utilities to enable
''' fast development of Courier aware VB programs.
''' </summary>
Public Class c32cs
    Implements IDisposable
    ''' <summary>
    ''' Codes for engine results; inside this class engine results are only tested for zero versus
    ''' non-zero, never against these names.
    ''' </summary>
    Public Const C32CS_OK As Long = 0
    Public Const C32CS_OK_CHANGE As Long = 1
    Public Const C32CS_BUSY_COUNTER As Long = 2
    Public Const C32CS_ANOTHER_IN_PROGRESS As Long = 7
    Public Const C32CS_COMM_ERROR As Long = 8
    Public Const C32CS_WRONG_PARAMETERS As Long = 10
    Public Const C32CS_DATA_NOT_READY As Long = 14
    Public Const C32CS_DATA_ERROR As Long = 16
    Public Const C32CS_CANCEL_OPERATION As Long = 18
    Public Const C32CS_WRONG_SERIAL_NO As Long = 22
    Public Const C32CS_SAME_ADDR As Long = 23
    Public Const C32CS_ADDR_EXISTS As Long = 24
    Public Const C32CS_OLD_ADDR_NOT_FND As Long = 25
    Public Const C32CS_ADDR_NOT_CHANGED As Long = 26
    Public Const C32CS_ADDR_SET_FAILED As Long = 27
    ''' <summary>
    ''' Each value from 273 to 2321 equals 256 times the matching COURIER_ code below plus 17, e.g.
    ''' C32CS_NO_ACCESS 785 = 3*256+17 with COURIER_NO_ACCESS 3.
    ''' </summary>
    Public Const C32CS_NO_CODE As Long = 273
    Public Const C32CS_NO_DATA As Long = 529
    Public Const C32CS_NO_ACCESS As Long = 785
    Public Const C32CS_NO_VERIFY As Long = 1041
    Public Const C32CS_NO_SETTING As Long = 1297
    Public Const C32CS_LOCAL_OPERATOR As Long = 1809

    Public Const C32CS_INVALID_CMD As Long = 2321
    Public Const C32CS_INVALID_USERNAME As Long = 3601
    'these can be returned in the additional data structure
    Public Const COURIER_OK As Long = 0
    Public Const COURIER_NO_CODE As Long = 1
    Public Const COURIER_NO_DATA As Long = 2
    Public Const COURIER_NO_ACCESS As Long = 3
    Public Const COURIER_NO_VERIFY As Long = 4
    Public Const COURIER_NO_SETTINGS As Long = 5
    Public Const COURIER_NO_PASSWORD As Long = 6
    Public Const COURIER_LOCAL As Long = 7
    Public Const COURIER_OK_CHANGE As Long = 8
    Public Const COURIER_INVALID_CMD As Long = 9
    Public Const COURIER_INVALID_CTX As Long = 10
    Public Const COURIER_PASSWORD_BLOCKED As Long = 11
    Public Const COURIER_OK_NOCOMPLIANCE As Long = 12
    Public Const COURIER_READONLY As Long = 13
    Public Const COURIER_GENERAL As Long = 255

    ''' <summary>
    ''' Contract for queued work. The worker and ExecuteRequest pass the engine to Execute and wait
    ''' for it to return, Abort_request finds a request by Name and calls Abort, and ExecuteRequest
    ''' captures the result from Response.
    ''' </summary>
    Public Interface Ic32cs_Request

        ''' <summary>
        ''' A request will typically perform 1 or more
        ''' C32CS API calls. As each call is made, the
        ''' return results will be packed into a Courier
        ''' data class and passed back to the calling
        ''' owner via this event.
        ''' </summary>
        ''' <param name="pOwner">The original requestor of the command.</param>
        Event Response(ByVal pOwner As Object, ByVal pData As c32cs_data, ByVal pResult As Boolean)

        ''' <summary>
        ''' The requests name.
        ''' </summary>
        ReadOnly Property Name() As String

        ''' <summary>
        ''' Initiate a (long running) Courier transaction.
        ''' </summary>
        ''' <param name="pEngine">A C32CS Courier processing engine.</param>
        Sub Execute(ByRef pEngine As C32)

        ''' <summary>
        ''' Abort any currently active Courier transaction.
        ''' 
        ''' Note: this is purely experimental and must not "FAIL."
        ''' </summary>
        ''' <param name="pEngine">A C32CS Courier processing engine.</param>
        Sub Abort(ByRef pEngine As C32)
    End Interface

    Public Interface Ic32cs_Progress

        ''' <summary>
        ''' Report on the progress of a long running transaction.
        ''' </summary>
        ''' <param name="pOwner">The original requestor of the command.</param>
        ''' <param name="pProgressData">Progress data associated with the task.</param>
        Event Progress(ByVal pOwner As Object, ByVal pProgressData As c32cs_progress_data)

    End Interface

    ''' <summary>
    ''' Running counters, changed only inside Process_statistics under the mRequests lock.
    ''' </summary>
    Public Structure c32cs_stats
        Implements ICloneable

        Public Messages_queued As Long
        Public Messages_aborted As Long
        Public Messages_processed As Long
        Public Messages_failed As Long

#Region "Statistical Media"

        ''' <summary>
        ''' Clones an instance of the statistics object and returns it to the user.
        ''' </summary>
        ''' <returns>A base class clone of the original stats object.</returns>
        Public Function Clone() As Object Implements System.ICloneable.Clone

            ' Returning a structure as Object boxes a copy, so the caller gets a snapshot of the
            ' four counters that later updates do not change.
            Return Me

        End Function

#End Region

    End Structure

    ''' <summary>
    ''' Raised after every counter change, on whichever thread made it; Outstanding_reqs is the live
    ''' queue itself, so handlers see later additions and removals.
    ''' </summary>
    Public Event statistics(ByVal Instance_name As String, ByVal Message_stats As c32cs_stats, ByVal Outstanding_reqs As ArrayList)
    ''' <summary>
    ''' Raised by the worker when a queued request throws, with Is_error True.
    ''' </summary>
    Public Event Log_message(ByVal Instance_name As String, ByVal Message As String, ByVal Is_error As Boolean)

    Private mName As String

    Private WithEvents mEngine As C32

    ''' <summary>
    ''' Saved port and settings strings, reused by Resume_comms to reopen the same connection.
    ''' </summary>
    Private mPort As String
    Private mPort_settings As String
    ''' <summary>
    ''' Transaction-management values; each Configure_* call sends the current set to the engine,
    ''' and New_common_initialise gives the defaults.
    ''' </summary>
    Private mBusy_hold_off As Integer
    Private mBusy_count As Integer
    Private mReset_resp_tm As Integer
    Private mResponse_tm As Integer
    Private mTry_count As Integer
    Private mTx_delay_tm As Integer
    Private mGlobal_tx_tm As Integer

    Private mTask As Thread
    ''' <summary>
    ''' Auto-reset wake signal for the worker: each Set releases one WaitOne and clears itself, so
    ''' several Sets before the worker wakes count as one.
    ''' </summary>
    Private mNew_msg_evt As EventWaitHandle
    Private mRunning As Boolean

    ''' <summary>
    ''' FIFO queue shared by callers and the worker; index 0 is the next or running request.
    ''' </summary>
    Private mRequests As New ArrayList
    ''' <summary>
    ''' While True, a waking worker discards the queue instead of running it, and the inner loop
    ''' stops before the next request.
    ''' </summary>
    Private mConfiguring As Boolean
    Private mBusy As Boolean
    ''' <summary>
    ''' The request the worker is executing, or Nothing between requests; Abort_request uses it to
    ''' choose between aborting live work and removing queued work.
    ''' </summary>
    Private mCurrent_req As Object
    Private mSuspend As Boolean
    Private mStats As c32cs_stats
    ''' <summary>
    ''' Selects the mode: task-based instances accept Add_request and Abort_request, the others only
    ''' ExecuteRequest, and each throws on the other mode's methods.
    ''' </summary>
    Private mTaskBased As Boolean

#Region "Constructors - Ethernet"

    ''' <summary>
    ''' Opens comms at once and starts the worker thread.
    ''' </summary>
    Public Sub New(ByVal pInstance_ID As String, _
                    ByVal pRPC_Tunnelling_dll As String, _
                    ByVal pIP_Address As String, _
                    ByVal pBay_address As Byte, _
                    ByVal pDevice_address As Byte)

        New_common_initialise(pInstance_ID)

        Configure_Ethernet(pRPC_Tunnelling_dll, pIP_Address, pBay_address, pDevice_address, True)

        New_commom_finalise(False, True)

    End Sub

    Public Sub New(ByVal pInstance_ID As String, _
                    ByVal pRPC_Tunnelling_dll As String, _
                    ByVal pIP_Address As String, _
                    ByVal pBay_address As Byte, _
                    ByVal pDevice_address As Byte, _
                    ByVal pAuto_open_comms As Boolean)

        New_common_initialise(pInstance_ID)

        Configure_Ethernet(pRPC_Tunnelling_dll, pIP_Address, pBay_address, pDevice_address, pAuto_open_comms)

        ' Not pAuto_open_comms: an instance whose port was not opened starts suspended, so its
        ' worker runs nothing until Resume_comms opens the port.
        New_commom_finalise(Not pAuto_open_comms, True)

    End Sub

    Public Sub New(ByVal pInstance_ID As String, _
                    ByVal pRPC_Tunnelling_dll As String, _
                    ByVal pIP_Address As String, _
                    ByVal pBay_address As Byte, _
                    ByVal pDevice_address As Byte, _
                    ByVal pAuto_open_comms As Boolean, _
                    ByVal pAsTask As Boolean)

        New_common_initialise(pInstance_ID)

        Configure_Ethernet(pRPC_Tunnelling_dll, pIP_Address, pBay_address, pDevice_address, pAuto_open_comms)

        New_commom_finalise(Not pAuto_open_comms, pAsTask)

    End Sub

#End Region

#Region "Constructors - Serial"

    ''' <summary>
    ''' Serial counterparts of the Ethernet constructors, with the same defaults for opening comms
    ''' and starting the worker.
    ''' </summary>
    Public Sub New(ByVal pInstance_ID As String, _
                    ByVal pComm_port As String, _
                    ByVal pBaud_rate As Integer, _
                    ByVal pParity As Parity, _
                    ByVal pData_bits As Integer, _
                    ByVal pStop_bits As StopBits)

        New_common_initialise(pInstance_ID)

        Configure_Serial(pComm_port, pBaud_rate, pParity, pData_bits, pStop_bits, True)

        New_commom_finalise(False, True)


    End Sub

    Public Sub New(ByVal pInstance_ID As String, _
                    ByVal pComm_port As String, _
                    ByVal pBaud_rate As Integer, _
                    ByVal pParity As Parity, _
                    ByVal pData_bits As Integer, _
                    ByVal pStop_bits As StopBits, _
                    ByVal pAuto_open_comms As Boolean)

        New_common_initialise(pInstance_ID)

        Configure_Serial(pComm_port, pBaud_rate, pParity, pData_bits, pStop_bits, pAuto_open_comms)

        New_commom_finalise(Not pAuto_open_comms, True)

    End Sub

    Public Sub New(ByVal pInstance_ID As String, _
                    ByVal pComm_port As String, _
                    ByVal pBaud_rate As Integer, _
                    ByVal pParity As Parity, _
                    ByVal pData_bits As Integer, _
                    ByVal pStop_bits As StopBits, _
                    ByVal pAuto_open_comms As Boolean, _
                    ByVal pAsTask As Boolean)


        New_common_initialise(pInstance_ID)

        Configure_Serial(pComm_port, pBaud_rate, pParity, pData_bits, pStop_bits, pAuto_open_comms)

        New_commom_finalise(Not pAuto_open_comms, pAsTask)

    End Sub

#End Region

    ''' <summary>
    ''' Must run before Configure_Ethernet or Configure_Serial, because those send these fields to
    ''' the newly created engine; e.g. the engine first gets a 20000 response time, 3 tries and a 15
    ''' global transmit time.
    ''' </summary>
    Private Sub New_common_initialise(ByVal pInstance_ID As String)

        mName = pInstance_ID
        mConfiguring = False
        mEngine = New C32Class
        mBusy_hold_off = 0
        mBusy_count = 0
        mReset_resp_tm = 100
        mResponse_tm = 20000
        mTry_count = 3
        mTx_delay_tm = 0
        mGlobal_tx_tm = 15
        mCurrent_req = Nothing

    End Sub

    ''' <summary>
    ''' Comms_suspended becomes the starting mSuspend value; LaunchAsTask decides whether a worker
    ''' thread exists and which public methods are allowed.
    ''' </summary>
    Private Sub New_commom_finalise(ByVal Comms_suspended As Boolean, _
                                    ByVal LaunchAsTask As Boolean)

        mNew_msg_evt = New EventWaitHandle(False, EventResetMode.AutoReset)
        mRunning = True
        mBusy = False
        mSuspend = Comms_suspended
        mStats.Messages_aborted = 0
        mStats.Messages_failed = 0
        mStats.Messages_processed = 0
        mStats.Messages_queued = 0

        If LaunchAsTask Then

            mTask = New Thread(AddressOf taskMain)
            mTask.Start()

        End If

        mTaskBased = LaunchAsTask

    End Sub

    ''' <summary>
    ''' Worker loop: sleeps on the wake event, then either discards the queue (during configuration)
    ''' or runs requests from the front, and closes the port if a suspension was requested.
    ''' </summary>
    Private Sub taskMain()

        Dim request As Ic32cs_Request

        Do While mRunning

            mNew_msg_evt.WaitOne()

            ' Is_busy and the wait loops in Reconfigure read this flag to know the worker is
            ' between wakes.
            mBusy = True

            ' Every pending request is counted as aborted and the queue emptied, e.g. three
            ' waiting requests add 3 to Messages_aborted.
            If mConfiguring Then

                Process_statistics(0, mRequests.Count, 0, 0)
                mRequests.Clear()

            Else

                ' The loop also stops on suspension or a thread abort; requests left in the queue
                ' then wait for the next Set, such as the one Resume_comms makes.
                Do While (mRequests.Count > 0) AndAlso Not mConfiguring AndAlso Not mSuspend AndAlso Not (mTask.ThreadState = ThreadState.Aborted Or mTask.ThreadState = ThreadState.AbortRequested)

                    Try
                        mCurrent_req = mRequests.Item(0)
                        request = CType(mCurrent_req, Ic32cs_Request)
                        ' Execute runs on this thread until the request finishes; meanwhile
                        ' Abort_request may call Abort on the same object from another thread.
                        request.Execute(mEngine)

                        ' A reconfiguration during Execute has already cleared the list, and new
                        ' entries may follow it. The request is then neither removed nor counted.
                        Dim removed As Boolean = False
                        SyncLock mRequests
                            ' The identity check removes the request only if it is still at the
                            ' front, so entries queued after a reconfiguration are kept.
                            If mRequests.Count > 0 AndAlso mRequests.Item(0) Is mCurrent_req Then
                                mRequests.RemoveAt(0)
                                removed = True
                            End If
                        End SyncLock
                        If removed Then

                            mCurrent_req = Nothing
                            Process_statistics(0, 0, 1, 0)

                        End If

                    Catch ex As Exception

                        ' A failed request is removed and logged under the same front-of-queue
                        ' check, and counted as failed instead of processed.
                        Dim dropped As Boolean = False
                        SyncLock mRequests
                            If mRequests.Count > 0 AndAlso mRequests.Item(0) Is mCurrent_req Then
                                mRequests.RemoveAt(0)
                                dropped = True
                            End If
                        End SyncLock
                        If dropped Then

                            RaiseEvent Log_message(mName, "Req. Name: " & CType(mCurrent_req, Ic32cs_Request).Name & vbNewLine & "Raised Exception: " & ex.Message, True)
                            mCurrent_req = Nothing
                            Process_statistics(0, 0, 0, 1)

                        End If

                    End Try

                Loop

            End If

            ' Suspend_comms in task mode only sets the flag and wakes this thread, so the port is
            ' closed here between requests rather than during an Execute.
            If mSuspend Then

                mEngine.CloseComms()

            End If

            mBusy = False

        Loop

    End Sub

    ''' <summary>
    ''' Last data and result delivered by a request's Response event, read by ExecuteRequest after
    ''' Execute returns.
    ''' </summary>
    Private m_RespData As c32cs_data = Nothing
    Private m_RespResult As Boolean = False

    ''' <summary>
    ''' Synchronous mode only. Runs Execute on the caller's thread with Request_Handler_Response
    ''' attached, detaches it in Finally so a throwing Execute leaves no handler behind, then
    ''' returns what the last Response reported.
    ''' </summary>
    Public Function ExecuteRequest(ByRef Request As Ic32cs_Request, ByRef AdditionalReturnData As c32cs_data) As Boolean
        If mTaskBased Then
            Throw New Exception("Method is not supported for task based instances...")
        End If
        mBusy = True
        ' The handler is attached before Execute so a Response raised during Execute is captured.
        AddHandler Request.Response, AddressOf Request_Handler_Response
        Try
            Request.Execute(mEngine)
        Finally
            RemoveHandler Request.Response, AddressOf Request_Handler_Response
            mBusy = False
        End Try
        AdditionalReturnData = m_RespData.Clone
        Return m_RespResult
    End Function

    ''' <summary>
    ''' Stores the last response; if a request raises Response several times, the last one wins.
    ''' </summary>
    Private Sub Request_Handler_Response(ByVal pOwner As Object, _
                                                    ByVal pData As c32cs_data, _
                                                    ByVal pResult As Boolean)
        m_RespData = pData
        m_RespResult = pResult
    End Sub

    ''' <summary>
    ''' Task mode only. After Dispose has cleared mRunning the request is silently ignored;
    ''' otherwise it is queued under the lock, counted as queued and the worker is woken.
    ''' </summary>
    Public Sub Add_request(ByRef pOwner As Object)
        If Not mTaskBased Then
            Throw New Exception("Method is only supported for task based instances...")
        End If


        If mRunning Then

            SyncLock mRequests
                mRequests.Add(pOwner)
            End SyncLock
            Process_statistics(1, 0, 0, 0)
            mNew_msg_evt.Set()

        End If

    End Sub

    ''' <summary>
    ''' When a request is running, only it is compared by name and it is told to Abort; otherwise
    ''' the first queued request with that name is removed.
    ''' </summary>
    Public Overridable Sub Abort_request(ByVal Request_name As String)

        Dim request As Ic32cs_Request
        Dim loc As Integer

        If Not mTaskBased Then
            Throw New Exception("Method is only supported for task based instances...")
        End If


        If mCurrent_req IsNot Nothing Then

            request = CType(mCurrent_req, Ic32cs_Request)

            ' A live request counted aborted here stays in the queue; the worker removes it when
            ' Execute returns and then counts it as processed or failed too.
            If request.Name = Request_name Then

                request.Abort(mEngine)
                Process_statistics(0, 1, 0, 0)

            End If

        Else

            ' Exit For stops after the first match, so other queued requests with the same name
            ' stay.
            For loc = 0 To mRequests.Count - 1

                request = CType(mRequests.Item(loc), Ic32cs_Request)

                If request.Name = Request_name Then

                    mRequests.RemoveAt(loc)
                    Process_statistics(0, 1, 0, 0)
                    Exit For

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' In task mode the worker closes the port after its current request; in synchronous mode it is
    ''' closed here at once.
    ''' </summary>
    Public Sub Suspend_comms()

        mSuspend = True
        If mTaskBased Then
            mNew_msg_evt.Set()
        Else
            mEngine.CloseComms()
        End If

    End Sub

    ''' <summary>
    ''' Does nothing unless suspended. Reopens with the saved port strings, throws with mSuspend
    ''' still True if the engine returns non-zero, and wakes the worker only when requests are
    ''' waiting.
    ''' </summary>
    Public Sub Resume_comms()

        Dim msg As String

        If mSuspend Then

            ' The resource text's %NAME% placeholder is replaced by the instance name for the
            ' error message.
            msg = Replace(My.Resources.C32CS_ENG_FAILED_TO_OPEN_PORT, "%NAME%", mName)

            If CLng(mEngine.OpenComms(mPort, mPort_settings)) <> 0 Then

                Throw New Exception(msg)

            End If

            mSuspend = False

            If mRequests.Count > 0 Then

                mNew_msg_evt.Set()

            End If

        End If

    End Sub

    Public ReadOnly Property Is_busy() As Boolean

        Get

            Return mBusy

        End Get

    End Property

    Public ReadOnly Property Is_suspended() As Boolean

        Get

            Return mSuspend

        End Get

    End Property

    Public ReadOnly Property Name() As String

        Get

            Return mName

        End Get

    End Property

    ''' <summary>
    ''' Adds the given amounts to the counters, e.g. Add_request passes (1, 0, 0, 0) so only
    ''' Messages_queued grows by 1.
    ''' </summary>
    Private Sub Process_statistics(Optional ByVal Increment_queued As Long = 0, Optional ByVal Increment_aborted As Long = 0, Optional ByVal Increment_processed As Long = 0, Optional ByVal Increment_failed As Long = 0)

        SyncLock mRequests
            mStats.Messages_queued += Increment_queued
            mStats.Messages_aborted += Increment_aborted
            mStats.Messages_processed += Increment_processed
            mStats.Messages_failed += Increment_failed
        End SyncLock

        ' Raised outside the lock, so handlers run on the calling thread without holding
        ' mRequests.
        RaiseEvent statistics(mName, mStats, mRequests)

    End Sub

    ''' <summary>
    ''' Empties the queue without counting it, stores the new values, then sends them to the engine;
    ''' the stored fields keep the new values even if the engine rejects them, and Finally clears
    ''' mConfiguring on every path.
    ''' </summary>
    Public Sub Set_transaction_values(ByVal Busy_hold_off As Integer, ByVal Busy_count As Integer, ByVal Reset_resp_tm As Integer, ByVal Response_tm As Integer, ByVal Try_count As Integer, ByVal Tx_delay_tm As Integer, ByVal Global_tx_tm As Integer)

        mConfiguring = True

        Try
            mRequests.Clear()

            mBusy_hold_off = Busy_hold_off
            mBusy_count = Busy_count
            mReset_resp_tm = Reset_resp_tm
            mResponse_tm = Response_tm
            mTry_count = Try_count
            mTx_delay_tm = Tx_delay_tm
            mGlobal_tx_tm = Global_tx_tm

            If mEngine.SetTransactionManagementValues(mBusy_hold_off, mBusy_count, mReset_resp_tm, mResponse_tm, mTry_count, mTx_delay_tm, mGlobal_tx_tm) <> 0 Then

                Throw New Exception("C32CS Instance '" & mName & "' Failed to set transaction values...")

            End If
        Finally
            mConfiguring = False
        End Try

    End Sub

    ''' <summary>
    ''' Empties the queue, waits for the worker to finish its current request, closes the port, then
    ''' rebuilds the tunnel settings and always reopens it; mSuspend is left as it was.
    ''' </summary>
    Public Overridable Sub Reconfigure(ByVal pRPC_Tunnelling_dll As String, _
                        ByVal pIP_Address As String, _
                        ByVal pBay_address As Byte, _
                        ByVal pDevice_address As Byte)

        mConfiguring = True

        Try
            mRequests.Clear()
            ' The worker finishes its current request before the port closes.
            Do While mTaskBased AndAlso mBusy AndAlso Thread.CurrentThread IsNot mTask
                Thread.Sleep(1)
            Loop
            mEngine.CloseComms()

            Configure_Ethernet(pRPC_Tunnelling_dll, pIP_Address, pBay_address, pDevice_address, True)
        Finally
            mConfiguring = False
        End Try

    End Sub

    Public Overridable Sub Reconfigure(ByVal pComm_port As String, _
                        ByVal pBaud_rate As Integer, _
                        ByVal pParity As Parity, _
                        ByVal pData_bits As Integer, _
                        ByVal pStop_bits As StopBits)

        mConfiguring = True

        Try
            mRequests.Clear()
            ' The worker finishes its current request before the port closes.
            Do While mTaskBased AndAlso mBusy AndAlso Thread.CurrentThread IsNot mTask
                Thread.Sleep(1)
            Loop
            mEngine.CloseComms()

            Configure_Serial(pComm_port, pBaud_rate, pParity, pData_bits, pStop_bits, True)
        Finally
            mConfiguring = False
        End Try

    End Sub

    Private Sub Configure_Ethernet(ByVal pRPC_Tunnelling_dll As String, _
                        ByVal pIP_Address As String, _
                        ByVal pBay_address As Byte, _
                        ByVal pDevice_address As Byte, _
                        ByVal pAuto_open_comms As Boolean)

        Dim result As Object

        result = mEngine.SetTransactionManagementValues(mBusy_hold_off, mBusy_count, mReset_resp_tm, mResponse_tm, mTry_count, mTx_delay_tm, mGlobal_tx_tm)

        mPort = "TNLC=""" & pRPC_Tunnelling_dll & """,""" & pIP_Address & """,""" & pBay_address & """,""" & pDevice_address & """"
        mPort_settings = String.Empty

        ' The port strings are saved before this check, so they are replaced even when
        ' initialisation fails.
        If CLng(result) <> 0 Then

            Throw New Exception("C32CS Instance '" & mName & "' Failed to initialise...")

        End If

        If pAuto_open_comms AndAlso CLng(mEngine.OpenComms(mPort, mPort_settings)) <> 0 Then

            Throw New Exception("C32CS Instance '" & mName & "' Failed to open port...")

        End If

    End Sub

    ''' <summary>
    ''' Builds "baud,parity,bits,stops" settings; e.g. 19200, Parity.None, 8, StopBits.One gives
    ''' 19200,n,8,1, and every parity other than Even or None is written as o.
    ''' </summary>
    Private Sub Configure_Serial(ByVal pComm_port As String, _
                                    ByVal pBaud_rate As Integer, _
                                    ByVal pParity As Parity, _
                                    ByVal pData_bits As Integer, _
                                    ByVal pStop_bits As StopBits, _
                                    ByVal pAuto_open_comms As Boolean)

        Dim result As Object
        Dim msg As String

        result = mEngine.SetTransactionManagementValues(mBusy_hold_off, mBusy_count, mReset_resp_tm, mResponse_tm, mTry_count, mTx_delay_tm, mGlobal_tx_tm)

        mPort = pComm_port
        mPort_settings = pBaud_rate & "," & _
                         IIf(pParity = Parity.Even, "e,", IIf(pParity = Parity.None, "n,", "o,")) & _
                         pData_bits & "," & _
                         pStop_bits

        If CLng(result) <> 0 Then

            Throw New Exception(Replace(My.Resources.C32CS_ENG_FAILED_TO_INITIALISE, "%NAME%", mName))

        End If

        ' The message is built before the open attempt so the throw only needs the text.
        msg = Replace(My.Resources.C32CS_ENG_FAILED_TO_OPEN_PORT, "%NAME%", mName)

        If pAuto_open_comms AndAlso CLng(mEngine.OpenComms(mPort, mPort_settings)) <> 0 Then

            Throw New Exception(msg)

        End If

    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Set after the first call, so later Dispose calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Stops the worker loop, aborts the thread, signals the wake event in case it is blocked
        ' in WaitOne, and waits until it has ended before closing the port and releasing the
        ' engine.
        If Not Me.disposedValue Then
            If disposing Then
                mRunning = False
                If mTaskBased Then
                    mTask.Abort()
                    mNew_msg_evt.Set()
                    ' Wait for the thread to expire before progressing through this function...
                    Do While mTask.IsAlive
                        Threading.Thread.Sleep(1)
                    Loop
                End If
                mEngine.CloseComms()
                mEngine = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
