' Runs block transfers through a C32 engine at one device address by reading and writing cells in
' a column group based at mCol. Each step addresses its cell by OR-ing an offset onto mCol: 4 for
' domains, 8 for the sub-domain, 12 for the version, 24 for the reference, 28 for command and
' acknowledgement, and 32 for the data block. Prepare and finalise write a command to offset 28,
' then poll that cell until it shows the matching acknowledgement. A download blocks on mData_wait
' until xfer_handler_data_collection stores the device's completion code in mData_status and
' signals. Each domain, set, transfer and read method returns False or Nothing while mInit is
' False.
Option Explicit On
Option Infer Off
Imports System.Threading
Imports C32CSLib
Imports c32cs

Public MustInherit Class c32cs_block_transfer
  Inherits c32cs_std_read_write
  Implements Ic32cs_Progress
  ''' <summary>
  ''' The cell number to access the command interface for block transfers
  ''' </summary>
  Private Const CELL_REF_BLOCK_XFER As Integer = &HBF06
#Region "Properties"
  Private WithEvents mEngine As C32
  Private mAddress As Byte
  ''' <summary>
  ''' Base cell number of the transfer group. OR-ing an offset equals adding it only when those low
  ''' bits of mCol are clear, e.g. &amp;H100 Or 12 gives &amp;H10C.
  ''' </summary>
  Private mCol As Integer
  Private mInit As Boolean = False
  ''' <summary>
  ''' Completion code written by xfer_handler_data_collection and read by xfer_Download_data once
  ''' mData_wait is signalled.
  ''' </summary>
  Private mData_status As Long
  ''' <summary>
  ''' Set by xfer_handler_data_collection. xfer_Download_data blocks on it with no timeout after a
  ''' write returns 0 or 1.
  ''' </summary>
  Private mData_wait As EventWaitHandle
#End Region

#Region "Interface Variables"
  Public Event Progress As Ic32cs_Progress.ProgressEventHandler Implements Ic32cs_Progress.Progress
#End Region
#Region "Class enumurators"
  Public Enum Transfer_mode
    Generic = 0
    DNP3 = 1
  End Enum
#End Region

#Region "Functions"
  Protected Function xfer_Is_domain_supported(Domain As UInt32) As Boolean

    If Not mInit Then Return False
    Dim r As Boolean
    Dim col As Integer = mCol Or 4
    Dim values As New ArrayList
    r = Read_cell_strings(mEngine, mAddress, col, values)
    If r Then
      ' Domain indexes the strings read from offset 4; for example, Domain 2 with three entries
      ' checks the third. An index past the end returns False, and an entry starting with "Not
      ' Available" counts as unsupported.
      If Domain < values.Count Then
        Return If(Not values(CInt(Domain)).ToString.StartsWith("Not Available"), True, False)
      Else
        'domain out of range
        Return False
      End If
    Else
      'could not get the available domains
      Return False
    End If

  End Function
  ''' <summary>
  ''' Copies the domain strings at offset 4 into a typed list. It returns Nothing on a failed read
  ''' or before initialisation, and an empty list if the cell holds no entries.
  ''' </summary>
  Protected Function xfer_Is_get_supported_domains() As List(Of String)
    If Not mInit Then Return Nothing
    Dim col As Integer = mCol Or 4
    Dim values As New ArrayList
    Dim r As Boolean = Read_cell_strings(mEngine, mAddress, col, values)
    If r Then
      Dim rtn As New List(Of String)
      For Each s As String In values
        rtn.Add(s)
      Next
      Return If(rtn IsNot Nothing, rtn, Nothing)
    Else : Return Nothing
    End If
  End Function

  'Common Progress bar
#Region "Progress"
  ''' <summary>
  ''' This is an exposed common progress event handler for all block transfer functions
  ''' </summary>
  Protected Sub xfer_handler_Progress(ByVal CurrentStep As Object, ByVal TotalStep As Object)
    ' Both step counts pass through Convert.ToInt64, so any numeric argument is accepted. The
    ' message text is always empty.
    Dim data As New c32cs_progress_data(String.Empty, Convert.ToInt64(CurrentStep), Convert.ToInt64(TotalStep))
    RaiseEvent Progress(Me, data)
  End Sub

#End Region

#Region "Set commands"
  ''' <summary>
  ''' Stores the code before setting the wait handle, so the waiting xfer_Download_data reads the
  ''' new code when it wakes.
  ''' </summary>
  Private Sub xfer_handler_data_collection(Status As Object)
    mData_status = CLng(Status)
    mData_wait.Set()
  End Sub
  Protected Function xfer_Set_domain(Domain As UInt32) As Boolean      '16bit
    If Not mInit Then Return False
    Dim ArrayList_holder As New ArrayList
    Dim limits_value(-1) As Byte
    Dim status_value(-1) As Byte
    Dim ValueIn As New ceStdValue
    Dim out As Long
    Dim col As Integer = mCol Or 4

    ' Read_cell_limits fills the list, and its first element is a byte array whose first two bytes
    ' go to Encode_value with the new value. The sub-domain, version and reference setters repeat
    ' this read, encode and write sequence on offsets 8, 12 and 24.
    If Not Read_cell_limits(mEngine, mAddress, col, ArrayList_holder) Then Return False
    limits_value = ArrayList_holder(0)
    status_value = ValueIn.Encode_value(limits_value(0), limits_value(1), Domain)
    Return Write_cell_value(mEngine, mAddress, col, status_value, out)

  End Function

  Protected Function xfer_Set_sub_domain(Sub_domain As UInt32) As Boolean       '32bit
    If Not mInit Then Return False
    Dim ArrayList_holder As New ArrayList
    Dim limits_value(-1) As Byte
    Dim status_value(-1) As Byte
    Dim ValueIn As New ceStdValue
    Dim out As Long
    Dim col As Integer = mCol Or 8

    If Not Read_cell_limits(mEngine, mAddress, col, ArrayList_holder) Then Return False
    limits_value = ArrayList_holder(0)
    status_value = ValueIn.Encode_value(limits_value(0), limits_value(1), Sub_domain)
    Return Write_cell_value(mEngine, mAddress, col, status_value, out)

  End Function

  Protected Function xfer_Set_version(Version As UInt32) As Boolean       '16bit
    If Not mInit Then Return False
    Dim ArrayList_holder As New ArrayList
    Dim limits_value(-1) As Byte
    Dim status_value(-1) As Byte
    Dim ValueIn As New ceStdValue
    Dim out As Long
    Dim col As Integer = mCol Or 12

    If Not Read_cell_limits(mEngine, mAddress, col, ArrayList_holder) Then Return False
    limits_value = ArrayList_holder(0)
    status_value = ValueIn.Encode_value(limits_value(0), limits_value(1), Version)
    Return Write_cell_value(mEngine, mAddress, col, status_value, out)
  End Function

  Protected Function xfer_Set_reference(Reference As String) As Boolean         'string
    If Not mInit Then Return False
    Dim ArrayList_holder As New ArrayList
    Dim limits_value(-1) As Byte
    Dim status_value(-1) As Byte
    Dim ValueIn As New ceStdValue
    Dim out As Long
    Dim col As Integer = mCol Or 24

    If Not Read_cell_limits(mEngine, mAddress, col, ArrayList_holder) Then Return False
    limits_value = ArrayList_holder(0)
    status_value = ValueIn.Encode_value(limits_value(0), limits_value(1), Reference)
    Return Write_cell_value(mEngine, mAddress, col, status_value, out)
  End Function

  Protected Function xfer_Prepare_for_download() As Boolean
    ' A download is prepared with command 0 and needs acknowledgement 4.
    Return xfer_Prepare_for_transfer(0, 4)
  End Function
  Protected Function xfer_Prepare_for_upload() As Boolean
    ' An upload is prepared with command 2 and needs acknowledgement 5.
    Return xfer_Prepare_for_transfer(2, 5)
  End Function
  Private Function xfer_Prepare_for_transfer(Command As Object, Acknowledgement As Object) As Boolean
    If Not mInit Then Return False
    Dim ArrayList_holder As New ArrayList
    Dim limits_value(-1) As Byte
    Dim status_value(-1) As Byte
    Dim ValueIn As New ceStdValue
    Dim out As Long
    Dim col As Integer = mCol Or 28

    If Not Read_cell_limits(mEngine, mAddress, col, ArrayList_holder) Then Return False
    limits_value = ArrayList_holder(0)
    status_value = ValueIn.Encode_value(limits_value(0), limits_value(1), Command)
    If Not Write_cell_value(mEngine, mAddress, col, status_value, out) Then Return False
    ' Starting at 1 makes the loop read at least once. Polling continues while the decoded status
    ' is neither the acknowledgement nor 7 or above, so for a download a reading of 4 returns
    ' True, 7 returns False and 2 keeps polling.
    Dim value As Object = 1
    Dim ack As New cdStdValue
    Do While value <> Acknowledgement And value < 7
      ' limits_value is reused as the read buffer, and a failed read ends the wait with False.
      If Not Read_cell_value(mEngine, mAddress, col, limits_value) Then Return False
      value = ack.Decode_value(limits_value)
    Loop
    Return IIf(value = Acknowledgement, True, False)
  End Function

  Protected Function xfer_Download_data(Data() As Byte) As Boolean   'Get common Progress Handler
    If Not mInit Then Return False
    'step 1 write data
    Dim col As Integer = mCol Or 32
    Dim result As Long = 0
    Dim password As Boolean = False
    Dim loop_ As Boolean = True
    While loop_
      'write first time with/out shift data
      result = DirectCast(mEngine, IC32).SetBlockedValue(mAddress, col, Data)
      ' Codes 1553 and 3345 take the password path when HandleCyberSecurity allows it. Any other
      ' code, or a refusal, leaves the loop with that code.
      If result = 1553 OrElse result = 3345 Then
        If HandleCyberSecurity() Then
          'Try to connect with password
          result = EnterPassword(mEngine, mAddress, password)
          ' From EnterPassword, 18 ends the attempt with 18 as the result, and other codes above 1
          ' retry the write. A result of 0 or 1 marks password True and rewrites the data on the
          ' next pass.
          If result > 1 Then
            If result = 18 Then
              loop_ = False
            End If
          Else
            password = True
          End If
        Else
          loop_ = False
        End If

      Else
        loop_ = False
      End If
      ' Only a write that returned 0 or 1 waits for the completion code. That code can trigger the
      ' password path again and a full rewrite; otherwise it becomes the final result.
      If Not loop_ And (result = 0 Or result = 1) Then
        mData_wait.WaitOne()
        If mData_status = 1553 OrElse mData_status = 3345 Then
          If HandleCyberSecurity() Then
            ' retry with password
            result = EnterPassword(mEngine, mAddress, password)
            If result > 1 Then
              If result <> 18 Then
                loop_ = True
                Continue While
              Else
                loop_ = False
                Continue While
              End If
            End If
            password = True
            loop_ = True
            Continue While
          End If
        End If
        loop_ = False
        result = mData_status
      End If
    End While
    ' The final code is kept in mLast_Status, and only 0 or 1 counts as success.
    mLast_Status = result
    Return IIf(mLast_Status = 0 OrElse mLast_Status = 1, True, False)
  End Function
  Protected Function xfer_Upload_data(ByRef Data() As Byte) As Boolean
    If Not mInit Then Return False
    Dim col As Integer = mCol Or 32
    Dim arry As Object = Nothing
    Dim req_size As Object = Nothing
    Dim result As Long = 0
    Dim password As Boolean = False
    Dim loop_ As Boolean = True
    While loop_
      ' GetValue fills Data through its ByRef argument. Password retries follow the same rules as
      ' the download, but no completion code is awaited.
      result = DirectCast(mEngine, IC32).GetValue(mAddress, col, arry, req_size, Data)
      If result = 1553 OrElse result = 3345 Then
        If HandleCyberSecurity() Then
          result = EnterPassword(mEngine, mAddress, password)
          If result > 1 Then
            If result <> 18 Then
              Continue While
            Else
              loop_ = False
              Continue While
            End If
          End If
          password = True
        Else
          loop_ = False
        End If
      Else
        loop_ = False
      End If
    End While
    ' If HandleCyberSecurity declines, the 1553 or 3345 code remains and the upload returns False.
    Return IIf(result = 0 OrElse result = 1, True, False)
  End Function

  'These functions are not generic
  Protected Function xfer_Read_version(ByRef Version As Object) As Boolean   'value
    If Not mInit Then Return False
    Dim res() As Byte = {}
    Dim col As Integer = mCol Or 12
    If Not Read_cell_value(mEngine, mAddress, col, res) Then Return False
    Dim val As New cdStdValue
    ' Version receives whatever object Decode_value produces from the bytes at offset 12.
    Version = val.Decode_value(res)
    Return True
  End Function
  Protected Function xfer_Read_reference(ByRef Reference As Object) As Boolean   'string
    If Not mInit Then Return False
    Dim res() As Byte = {}
    Dim col As Integer = mCol Or 24
    ' When the read at offset 24 fails with mLast_Status 529, Reference becomes an empty string
    ' and the method returns True; any other failure returns False.
    If Not Read_cell_value(mEngine, mAddress, col, res) Then
      'check if value is a standard or if reference has never been set
      If mLast_Status = 529 Then
        Reference = String.Empty
        Return True
      Else
        Return False
      End If
    End If
    Dim val As New cdStdValue
    Reference = val.Decode_value(res)
    Return True
  End Function
  Protected Function xfer_Finalise_download() As Boolean
    ' Finalising writes 1 for a download or 3 for an upload. Both wait for acknowledgement 6,
    ' polling exactly as in xfer_Prepare_for_transfer.
    Return xfer_Finalise_transfer(1, 6)
  End Function
  Protected Function xfer_Finalise_upload() As Boolean
    Return xfer_Finalise_transfer(3, 6)
  End Function
  Private Function xfer_Finalise_transfer(Command As Object, Acknowledgement As Object) As Boolean
    If Not mInit Then Return False
    Dim ArrayList_holder As New ArrayList
    Dim limits_value(-1) As Byte
    Dim status_value(-1) As Byte
    Dim ValueIn As New ceStdValue
    Dim out As Long
    Dim col As Integer = mCol Or 28

    If Not Read_cell_limits(mEngine, mAddress, col, ArrayList_holder) Then Return False
    limits_value = ArrayList_holder(0)
    status_value = ValueIn.Encode_value(limits_value(0), limits_value(1), Command)
    If Not Write_cell_value(mEngine, mAddress, col, status_value, out) Then Return False
    Dim value As Object = 1
    Dim ack As New cdStdValue
    ' The same rule applies here: a reading of 6 returns True, 7 or above returns False, and any
    ' other value keeps polling.
    Do While value <> Acknowledgement And value < 7
      If Not Read_cell_value(mEngine, mAddress, col, limits_value) Then Return False
      value = ack.Decode_value(limits_value)
    Loop
    Return IIf(value = Acknowledgement, True, False)
  End Function
#End Region


#End Region
End Class
