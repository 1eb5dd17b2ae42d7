#Region "Base data classes"
''' <summary>
''' Class to access events et al.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class c32cs_records
    Inherits c32cs_std_read_write
    ' event cell values on relay that will indicate an event is present in a record.
    Public Const CELL_REF_SELECT_EVT = 257
    ' event cell values on relay that will indicate an event is present in a record.
    ' GI = Protection GI event
    ' DC = Control input event
    ' OP = Output relay event (New for K file version 1)
    ' SC = IED Self monitoring event
    ' PI = Power quality event
    ' FR = Fault record
    ' AL = LGS Alarm
    Public Const CELL_REF_EVT_TYPE = 258
    ' event cell values on relay that will indicate an event is present in a record.
    Public Const CELL_REF_EVT_TIME = 259
    ' event cell values on relay that will indicate an event is present in a record.
    Public Const CELL_REF_EVT_TEXT = 260
    ' event cell values on relay that will indicate an event is present in a record.
    Public Const CELL_REF_EVT_VALUE = 261

    ' Disturbance record extraction event.
    Public Const CELL_REF_DR_EXT_COL = 48898
    ' Unique COMTRADE event identifier. Use when reading a record.
    Public Const c32cs_event_type_standard = 0
    ' Simple fault record event, use when reading a record.
    Public Const c32cs_event_type_short_fault = 1
    ' V4 style with burdens and simple impedances at the start (x2) followed by a long
    ' sequence of EXACTLY 24 recordings separated by time from trip.  Typically pre-trip parameters
    ' are listed first and follow by post trip parameters, measured at a period equal
    '      to the total time from trip to next recording divided by the number of displays less one.
    ' There the user may elect to insert samples more frequently closer to the trip time if the
    ' number of displays is limited.  Note that although this is indicated by an IEC type event code,
    ' distance is expected to establish this type of record.
    Public Const c32cs_event_type_long_fault = 2
    ' V5 style with an arbitrary number of fault records, burdens and simple impedances readings
    ' at the start with the same number of relevant events times being recorded at the time of each
    ' event type.
    ' Note that although this is indicated by an IEC type event code, distance is expected to establish this type of record.
    Public Const c32cs_event_type_complex_fault = 3
    ' Standard event number.
    Public Const c32cs_std_event_data_count = 4
    ' Complex fault and signalling event.
    Public Const c32cs_complex_event_data_count = 6
    ' No disturbance record.
    Public Const c32c2_dr_none As Byte = 0
    ' Uncompressed disturbance record.
    Public Const c32c2_dr_uncompressed As Byte = 1
    ' Compressed disturbance record.
    Public Const c32c2_dr_compressed As Byte = 2

    ' Event data configured by user.
    Public Structure Event_data
        Implements ICloneable
        ''' <summary>
        ''' Details the event data configured source.
        ''' </summary>
        ''' <remarks></remarks>
        Public Enum EVENT_SOURCE
            ' Data read from device
            SOURCE_EXTRACTION
            ' Data read from XML configuration file.
            SOURCE_UPLOAD
        End Enum

        ' Event data configured source.
        Public eSource As EVENT_SOURCE
        ' Event data type.
        Public eType As Object
        ' Event data.
        Public eData As Object
        ' Event data fault record data.
        Public eFault_data As Object

#Region " Clone "

        ''' <summary>
        ''' Create a copy of the event data object which includes all properties.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements ICloneable.Clone
            ' As a structure, Me is boxed as a copy of the fields. The objects the fields
            ' point to are shared with the original.
            Return Me
        End Function

#End Region

    End Structure

    ' Disturbance record data object.
    Public Structure DR_data
        Implements ICloneable

#Region " DR Generic Data Start "
        ' DR generic data cell reference for relay plant reference.
        Private Const CELL_PLANT_REF_IDX = 0
        ' DR generic data cell reference for system fequency.
        Private Const CELL_SYS_FRQ_IDX = 1
        ' DR generic data cell reference for record number.
        Private Const CELL_RECORD_NUM_IDX = 3
        ' DR generic data cell reference for DR trigger event time.
        Private Const CELL_TRIG_TIME_IDX = 4
        ' DR generic data cell reference for channel masking data.
        Private Const CELL_CHANNEL_MASK_IDX = 5
        ' DR generic data cell reference for channel type data.
        Private Const CELL_CHANNEL_TYPE_IDX = 6
        ' DR generic data cell reference for record length.
        Private Const CELL_DR_RECORD_LEN_IDX = 7
        ' DR generic data cell reference for trigger offset into record.
        Private Const CELL_DR_TRIG_POS_IDX = 8
        ' DR generic data cell reference for timer resolution.
        Private Const CELL_DR_TIME_BASE_IDX = 9
        ' DR generic data cell reference for sample timer data.
        Private Const CELL_DR_SAMPLE_DT_IDX = 10
        ' Array containing the generic data cell references.
        Public Generic_refs As Array
        ' Array containing the generic data.
        Public Generic_data As Array
        ' Device plant reference.
        Public ReadOnly Property Device_plant_reference() As String
            Get
                Return Decode_generic_data(CELL_PLANT_REF_IDX).ToString
            End Get
        End Property
        ' System frequency.
        Public ReadOnly Property System_frequency() As String
            Get
                Return Decode_generic_data(CELL_SYS_FRQ_IDX).ToString
            End Get
        End Property
        ' Record length.
        Public ReadOnly Property Record_length() As String
            Get
                Return Decode_generic_data(CELL_DR_RECORD_LEN_IDX).ToString
            End Get
        End Property
        ' Trigger time.
        Public ReadOnly Property Trigger_time() As String
            Get
                ' The trigger cell decodes to a list of two integer arrays. Element 0 supplies
                ' three date parts joined by "/", and element 1 supplies hours, minutes,
                ' seconds and milliseconds.
                Dim oArrayTime As ArrayList = Decode_generic_data(CELL_TRIG_TIME_IDX)
                Dim Date_time_array As Integer() = oArrayTime(0)
                Dim Time_array As Integer() = oArrayTime(1)
                ' The parsed date is turned back into text in the current culture before the
                ' time is appended. Milliseconds are padded as in Start_time, e.g. 45 gives
                ' "045000".
                Return Convert.ToDateTime(Date_time_array(0) & "/" & Date_time_array(1) & "/" & Date_time_array(2)) & "," & Time_array(0).ToString("D2") & ":" & Time_array(1).ToString("D2") & ":" & Time_array(2).ToString("D2") & "." & Time_array(3).ToString("D3").PadRight(6, "0"c)
            End Get
        End Property
        ' Start time.
        Public ReadOnly Property Start_time() As String
            Get
                Dim dTime_adj As Double = 0
                Dim iTrigger_offset As Integer = Decode_generic_data(CELL_DR_TRIG_POS_IDX)
                Dim sTimer_res As Double = DirectCast(Decode_generic_data(CELL_DR_TIME_BASE_IDX), ArrayList)(0)
                ' Loop through record to trigger time adding time of each sample.
                Dim lLoop As Integer
                ' Sums the timer value of every sample before the trigger offset, scaled by
                ' the timer resolution. The product is treated as seconds. Example: offset 3,
                ' each timer value 1000, resolution 0.000001, gives 0.003.
                For lLoop = 0 To iTrigger_offset - 1
                    dTime_adj += Get_sample_timer_value(lLoop) * sTimer_res
                Next
                ' Fix truncates toward zero, so 0.0034 becomes 3 ms and any part below a
                ' millisecond is dropped.
                dTime_adj = Fix(dTime_adj * 1000)

                Dim arrDateTime As ArrayList = Decode_generic_data(CELL_TRIG_TIME_IDX)
                Dim Date_time_array As Integer() = arrDateTime(0)
                Dim Time_array As Integer() = arrDateTime(1)
                ' This is the same text Trigger_time builds. Assigning it to a DateTime parses
                ' it again under the current culture, so the date part order must read back
                ' correctly in that culture.
                Dim dtmTrigger As DateTime = Convert.ToDateTime(Date_time_array(0) & "/" & Date_time_array(1) & "/" & Date_time_array(2)) & "," & Time_array(0).ToString("D2") & ":" & Time_array(1).ToString("D2") & ":" & Time_array(2).ToString("D2") & "." & Time_array(3).ToString("D3").PadRight(6, "0"c)
                ' The start time is the trigger time moved back by that whole-millisecond
                ' span.
                Dim dtmStart As DateTime = dtmTrigger.AddMilliseconds(-dTime_adj)
                ' Milliseconds are written as three digits padded to six, e.g. 7 ms gives
                ' "007000".
                Return dtmStart.ToString("dd/MM/yyyy,HH:mm:ss") & "." & dtmStart.Millisecond.ToString("D3").PadRight(6, "0"c)
            End Get
        End Property
#End Region

#Region " DR Analogue Channel Data Start "
        ' Analogue channel data cell reference for channel name.
        Private Const ANA_CHANNEL_NAME_OFFSET = 0
        ' Analogue channel data cell reference for channel scaling.
        Private Const ANA_CHANNEL_SCALING_OFFSET = 2
        ' Analogue channel data cell reference for channel skew.
        Private Const ANA_CHANNEL_SKEW_OFFSET = 3
        ' Analogue channel data cell reference for channel minimum.
        Private Const ANA_CHANNEL_MIN_OFFSET = 4
        ' Analogue channel data cell reference for channel maximum.
        Private Const ANA_CHANNEL_MAX_OFFSET = 5
        ' Analogue channel data cell reference for channel units.
        Private Const ANA_CHANNEL_UNITS_OFFSET = 6
        ' Array containing the analogue channel data.
        Public Analogue_channels As Array
        ' Analogue channel name.
        Default Public ReadOnly Property Ana_channel_name(ByVal Channel_number As Integer) As String
            Get
                ' An out-of-range channel returns Nothing here but String.Empty from the other
                ' channel properties.
                If Channel_number < Analogue_channels.Length Then
                    Dim oStdValue As New cdStdValue
                    Dim sValue As String = oStdValue.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_NAME_OFFSET))
                    Return sValue
                End If
                Return Nothing
            End Get
        End Property
        ' Analogue channel units.
        Public ReadOnly Property Ana_channel_units(ByVal Channel_number As Integer) As String
            Get
                If Channel_number < Analogue_channels.Length Then
                    Dim oNullCheck As New cdNull_values
                    Dim oCDStdValue As New cdStdValue
                    If oNullCheck.Is_null_value(Analogue_channels(Channel_number)(ANA_CHANNEL_UNITS_OFFSET)) Then
                        ' When the units cell holds a null value and the scaling cell is
                        ' Courier data type 44, the scaling decodes to a list whose element 1
                        ' is used as the units text. Otherwise the units are empty.
                        If oCDStdValue.Get_Courier_data_type(Analogue_channels(Channel_number)(ANA_CHANNEL_SCALING_OFFSET)) = 44 Then
                            Return DirectCast(oCDStdValue.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_SCALING_OFFSET)), ArrayList)(1)
                        End If
                        Return String.Empty
                    End If
                    Return oCDStdValue.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_UNITS_OFFSET))
                End If
                Return String.Empty
            End Get
        End Property
        ' Analogue channel multiplier.
        Public ReadOnly Property Ana_channel_multiplier(ByVal Channel_number As Integer) As String
            Get
                If Channel_number < Analogue_channels.Length Then
                    Dim oStdValueType As New cdStdValue
                    ' For data type 44 only element 0 of the decoded list is the number. Other
                    ' types decode straight to the value. Skew, minimum and maximum follow the
                    ' same rule.
                    If oStdValueType.Get_Courier_data_type(Analogue_channels(Channel_number)(ANA_CHANNEL_SCALING_OFFSET)) = 44 Then
                        Dim oOne_prop_enum As ArrayList = oStdValueType.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_SCALING_OFFSET))
                        Return Convert_number_to_string(oOne_prop_enum(0))
                    Else
                        Return Convert_number_to_string(oStdValueType.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_SCALING_OFFSET)))
                    End If
                End If
                Return String.Empty
            End Get
        End Property
        ' Analogue channel skew.
        Public ReadOnly Property Ana_channel_skew(ByVal Channel_number As Integer) As String
            Get
                If Channel_number < Analogue_channels.Length Then
                    Dim oStdValueType As New cdStdValue
                    If oStdValueType.Get_Courier_data_type(Analogue_channels(Channel_number)(ANA_CHANNEL_SKEW_OFFSET)) = 44 Then
                        Dim oOne_prop_enum As ArrayList = oStdValueType.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_SKEW_OFFSET))
                        Return Convert_number_to_string(oOne_prop_enum(0))
                    Else
                        Return Convert_number_to_string(oStdValueType.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_SKEW_OFFSET)))
                    End If
                End If
                Return String.Empty
            End Get
        End Property
        ' Analogue channel minimum.
        Public ReadOnly Property Ana_channel_min(ByVal Channel_number As Integer) As String
            Get
                If Channel_number < Analogue_channels.Length Then
                    Dim oStdValueType As New cdStdValue
                    If oStdValueType.Get_Courier_data_type(Analogue_channels(Channel_number)(ANA_CHANNEL_MIN_OFFSET)) = 44 Then
                        Dim oOne_prop_enum As ArrayList = oStdValueType.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_MIN_OFFSET))
                        Return Convert_number_to_string(oOne_prop_enum(0))
                    Else
                        Return Convert_number_to_string(oStdValueType.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_MIN_OFFSET)))
                    End If
                End If
                Return String.Empty
            End Get
        End Property
        ' Analogue channel maximum.
        Public ReadOnly Property Ana_channel_max(ByVal Channel_number As Integer) As String
            Get
                If Channel_number < Analogue_channels.Length Then
                    Dim oStdValueType As New cdStdValue
                    If oStdValueType.Get_Courier_data_type(Analogue_channels(Channel_number)(ANA_CHANNEL_MAX_OFFSET)) = 44 Then
                        Dim oOne_prop_enum As ArrayList = oStdValueType.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_MAX_OFFSET))
                        Return Convert_number_to_string(oOne_prop_enum(0))
                    Else
                        Return Convert_number_to_string(oStdValueType.Decode_value(Analogue_channels(Channel_number)(ANA_CHANNEL_MAX_OFFSET)))
                    End If
                End If
                Return String.Empty
            End Get
        End Property
#End Region

#Region " DR Binary Channel Data Start "
        ' Array containing the binary channel data.
        Public Binary_channels As Array
        ' Binary packed channel count.
        ' Binary channel count divided by word size.
        Public ReadOnly Property Bin_channel_packed_count() As Integer
            Get
                ' Channel_data holds the timer array at index 0, one array per analogue
                ' channel, then the packed binary arrays. Example: 7 arrays with 4 analogue
                ' channels give 7 - (1 + 4) = 2 packed channels.
                Dim generic_and_analogue_channel_count As Integer = 1 + Analogue_channels.Length
                Return Channel_data.Length - generic_and_analogue_channel_count
            End Get
        End Property
#End Region

#Region " Channel Data Start "
        ' Device address.
        Public Device_address As Byte
        ' Array containing the disturbance record channel references.
        Public Channel_refs As Array
        ' Array containing the disturbance record channel data.
        Public Channel_data As Array
        ' DR Channel data cell reference for sample timer data.
        Private Const CHN_DATA_SAMPLE_TMR_IDX = 0
        ' Start index for analogue channel sample data. The index can be used to retrieve
        ' data from the channel data.
        Private Const CHN_DATA_ANA_SAMPLES_START = 1
        ' Channel sample data.
        Public ReadOnly Property Channel_sample_time(ByVal Sample_number As Integer) As Integer
            Get
                Return Convert.ToInt32(Get_sample_timer_value(Sample_number))
            End Get
        End Property

        ' Device channel sample data.
        Public ReadOnly Property Channel_Ana_sample(ByVal Channel As Integer, ByVal Sample_number As Integer) As Integer
            Get
                ' Only the upper bound is checked, so callers must pass a non-negative channel
                ' number.
                If Channel < Analogue_channels.Length Then
                    ' Shifted by one because Channel_data(0) holds the sample timers.
                    Dim channel_index As Integer = 1 + Channel
                    Return Get_sample_value(channel_index, Sample_number)
                End If
                Return 0
            End Get
        End Property

        ' Device channel sample data.
        Public ReadOnly Property Channel_Bin_packed_samples(ByVal Packed_channel As Integer, ByVal Sample_number As Integer) As Integer
            Get
                ' This is the same test as Packed_channel < Bin_channel_packed_count. Packed
                ' channel k is read from index 1 + analogue count + k, e.g. index 5 for k = 0
                ' with 4 analogue channels.
                If Packed_channel < (Channel_data.Length - (Analogue_channels.Length) - 1) Then
                    Dim channel_index As Integer = 1 + Analogue_channels.Length + Packed_channel
                    Return Get_sample_value(channel_index, Sample_number)
                End If
                Return 0
            End Get
        End Property
        ' Record selection cell.
        Public ReadOnly Property Record_selection_cell() As Integer
            Get
                ' Reads reference position 3, the same position CELL_RECORD_NUM_IDX uses in
                ' the generic data.
                Return Convert.ToInt32(Generic_refs(3))
            End Get
        End Property
        ''' <summary>
        ''' Decode generic data.
        ''' </summary>
        ''' <param name="Data_idx">Index of requested data</param>
        ''' <returns>Decoded specific analogue value.</returns>
        ''' <remarks></remarks>
        Private Function Decode_generic_data(ByVal Data_idx As Integer) As Object
            ' Decoder to convert bytes to readable string.
            Dim oStdValueType As New cdStdValue
            ' An index at or past the end returns Nothing instead of throwing.
            ' Get_sample_timer_value relies on this to fall back to per-sample timers.
            If Data_idx < Generic_data.Length Then
                ' Decode specific analogue value and creating an object.
                Dim Value = oStdValueType.Decode_value(Generic_data(Data_idx))
                Return Value
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Convert an mactic array of objects to readable string.
        ''' example if value is double then potentially it needs trimming for unwanted zero's.
        ''' </summary>
        ''' <param name="Value">Double value to be converted to string.</param>
        ''' <returns>Formatted string of the value passed in.</returns>
        ''' <remarks></remarks>
        Private Function Convert_number_to_string(ByVal Value As Object) As String
            ' Check if value is a double.
            If TypeOf (Value) Is Double Then
                ' Convert double to a character string.
                Dim cChar_value() As [Char] = ("A" & DirectCast(Value, Double).ToString("0.00000000000000")).Trim("0"c).Trim("A"c).ToCharArray()
                ' Scan through character string until the first non-digit other than a
                ' minus sign is found and replace it with the decimal point.
                Dim lLoop As Integer
                ' The "A" prefix stops Trim("0"c) from removing the leading zero, and is then
                ' trimmed itself. The first non-digit, the culture's decimal separator, is
                ' replaced by ".". Example: 0.25 gives "0.25000000000000", trimmed to "0.25",
                ' while 5.0 gives "5.".
                For lLoop = 0 To cChar_value.Length - 1
                    If Char.IsDigit(cChar_value(lLoop)) = False AndAlso cChar_value(lLoop) <> "-"c Then
                        cChar_value(lLoop) = ("."c)
                        Exit For
                    End If
                Next
                Return New String(cChar_value)
            End If
            ' Convert object to string.
            Return Value.ToString
        End Function
        ''' <summary>
        ''' Get sample time value.
        ''' </summary>
        ''' <param name="Sample_number">Requested sample time number.</param>
        ''' <returns>Sample time value.</returns>
        ''' <remarks></remarks>
        Private Function Get_sample_timer_value(ByVal Sample_number As Integer) As Double
            ' Obtain sample timer data.
            Dim Sample_timer_data = Decode_generic_data(CELL_DR_SAMPLE_DT_IDX)
            ' When the generic sample-timer cell is absent, each sample has its own timer
            ' value in Channel_data(0). Otherwise that one value is returned for every sample
            ' number.
            If Sample_timer_data Is Nothing Then
                Dim Timer_data As Array = Channel_data(CHN_DATA_SAMPLE_TMR_IDX)
                ' A sample number past the end gives 0, which adds nothing to the Start_time
                ' sum.
                If Sample_number < Timer_data.Length Then
                    Dim oStdValueType As New cdStdValue
                    Return Convert.ToDouble(oStdValueType.Decode_value(Timer_data(Sample_number)))
                End If
                Return 0
            End If
            Return Convert.ToDouble(Sample_timer_data)
        End Function
        ''' <summary>
        ''' Get sample value.
        ''' </summary>
        ''' <param name="Channel_number">Requested channel number.</param>
        ''' <param name="Sample_number">Requested sample number.</param>
        ''' <returns>Sample value.</returns>
        ''' <remarks></remarks>
        Private Function Get_sample_value(ByVal Channel_number As Integer, ByVal Sample_number As Integer) As Integer
            ' Obtain sample data.
            If Channel_number < Channel_data.Length Then
                Dim Sample_data As Array = Channel_data(Channel_number)
                If Sample_number < Sample_data.Length Then
                    Dim oStdValueType As New cdStdValue
                    Return Convert.ToInt32(oStdValueType.Decode_value(Sample_data(Sample_number)))
                End If
                Return 0
            End If
            Return 0
        End Function
#End Region

#Region "  Clone "
        ''' <summary>
        ''' Create a copy of the disturbance record object which includes all properties.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements ICloneable.Clone
            ' As a structure, Me is boxed as a copy of the fields. The arrays the fields point
            ' to are shared with the original, not copied.
            Return Me
        End Function
#End Region

    End Structure

End Class
#End Region

''' <summary>
''' Extract events from device and store in c32cs_data object.
''' </summary>
''' <remarks></remarks>
Partial Public Class c32cs_extract_events
    Inherits c32cs_records
    Implements c32cs.Ic32cs_Request

    Private mName As String
    Private mAddress As Byte
    Private mComplete, mSuccess As Boolean
    Private mEvents As ArrayList

    ' Event raised when the command has completed.
    Public Event Response As c32cs.Ic32cs_Request.ResponseEventHandler Implements c32cs.Ic32cs_Request.Response

#Region " Constructor "

    ''' <summary>
    ''' Initialises the events extraction command.
    ''' </summary>
    ''' <param name="Name">Identifies this object in the request pool</param>
    ''' <param name="Relay_address">Courier device address of relay.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal Name As String, ByVal Relay_address As Byte)
        mName = Name
        mAddress = Relay_address
        mEvents = New ArrayList
        mComplete = False
        mSuccess = False
    End Sub

#End Region

#Region " Interface Properties "

    ''' <summary>
    ''' Returns the name of the request
    ''' </summary>
    ''' <value>A String identifying the request
    ''' </value>
    ''' <remarks>
    ''' </remarks>
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Name = mName
        End Get
    End Property

    ''' <summary>
    ''' Returns the originating device address of a request
    ''' </summary>
    ''' <value>A byte representing the Courier address of the 'owner' of the request
    ''' </value>
    ''' <remarks>
    '''Constant data representing the originator/target of request
    ''' Used by engine for lookup and send responses
    ''' </remarks>
    Public ReadOnly Property Relay_address() As Byte
        Get
            Relay_address = mAddress
        End Get
    End Property

    ''' <summary>
    ''' Indicates that the extraction has completed
    ''' </summary>
    ''' <value>A Boolean indicating whether the request is complete
    ''' </value>
    ''' <remarks>
    ''' Provides a known state for the request
    ''' </remarks>
    Public ReadOnly Property Request_complete() As Boolean
        Get
            Request_complete = mComplete
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the extraction was successful
    ''' </summary>
    ''' <value>A Boolean indicating whether the request was successful
    ''' </value>
    ''' <remarks>
    ''' Provides the completion state of the request
    ''' </remarks>
    Public ReadOnly Property Request_Successful() As Boolean
        Get
            Request_Successful = mSuccess
        End Get
    End Property

    ''' <summary>
    ''' Returns the collection of events that have been extracted
    ''' </summary>
    ''' <value>An ArrayList of Event_data structures
    ''' </value>
    ''' <remarks>
    ''' empty if failed or if no events found or no response from the cb
    ''' </remarks>
    Public ReadOnly Property Events() As ArrayList
        Get
            Events = mEvents
        End Get
    End Property

#End Region

#Region " Interface Functions "

    ''' <summary>
    ''' Submits the events extraction command to the protection device
    ''' </summary>
    ''' <param name="pEngine"></param>
    ''' <remarks>
    ''' </remarks>
    Public Sub Execute(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Execute

        ' first time in, create the first extraction flag
        Dim more As Byte = 1
        Dim Event_cnt As Integer = 0
        Dim allOK As New c32cs_data
        Dim response_code As Long

        ' The loop ends only when GetEvent leaves more other than 1 or returns a nonzero code.
        ' The first pass always runs because more starts at 1.
        Do While more = 1
            ' A new Event_data on every pass, so each list entry keeps its own type and data.
            Dim Event_data As New Event_data
            Event_data.eSource = Event_data.EVENT_SOURCE.SOURCE_EXTRACTION

            response_code = 0
            Dim First_time_thru As Boolean = False
            Dim Keep_entering_password As Boolean = True
            Do While Keep_entering_password
                response_code = pEngine.GetEvent(mAddress, Event_data.eType, Event_data.eData, more)
                ' GetEvent codes 1553 and 3345 send this pass into the password path. Any
                ' other code leaves the password loop at once and is judged after it.
                If (response_code = 1553) OrElse (response_code = 3345) Then
                    If (HandleCyberSecurity() = True) Then
                        response_code = EnterPassword(pEngine, Relay_address, First_time_thru)
                        ' EnterPassword results 0 and 1 count as accepted, and GetEvent is
                        ' retried. Any other result except 18 keeps the loop running, so the
                        ' device is asked again until 18 comes back or GetEvent returns a
                        ' different code.
                        If (response_code < 0) OrElse (response_code > 1) Then
                            ' On 18 the loop ends with response_code holding the password
                            ' result rather than a GetEvent code, so the extraction stops and
                            ' is reported under the general error.
                            If (response_code = 18) Then
                                ' Allow one more try 
                                Keep_entering_password = False
                            End If
                        Else
                            ' First_time_thru is reset at the start of every event pass. It is
                            ' False for the first prompt and True once a password has been
                            ' accepted in this pass.
                            First_time_thru = True
                        End If
                    Else
                        ' Cyber security not handled so leave 
                        Keep_entering_password = False
                    End If
                Else
                    ' leave the password loop
                    Keep_entering_password = False
                End If
            Loop

            allOK.c32cs_response_code = response_code

            ' Any nonzero code, including 1, ends extraction before this pass's event is
            ' added, so the entry read with code 1 is not kept. With code 0 and more no longer
            ' 1, the last event is added and the loop then ends.
            If allOK.c32cs_response_code <> 0 Then
                Exit Do
            End If

            ' mEvents is created only in the constructor and never cleared, so calling Execute
            ' again appends to the earlier results.
            mEvents.Add(Event_data)
            Event_cnt += 1
        Loop
        ' Codes 0 and 1 both count as success. Example: three events read with code 0, then
        ' GetEvent returns 1, gives three events and ERR_OK.
        mSuccess = IIf(((allOK.c32cs_response_code = 0) OrElse (allOK.c32cs_response_code = 1)), True, False)
        If mSuccess Then
            allOK.Data = mEvents
            allOK.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
            allOK.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
        Else
            ' On failure allOK.Data is left unset, yet events gathered before the failing code
            ' stay in mEvents and remain visible through Events.
            If allOK.c32cs_response_code = 2321 Then
                allOK.Error_number = c32cs_data.c32cs_data_ERROR.ERR_NOT_SUPPORTED
                allOK.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NOT_SUPPORTED
            ElseIf allOK.c32cs_response_code = 529 Then
                allOK.Error_number = c32cs_data.c32cs_data_ERROR.ERR_NO_EVENTS
                allOK.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_EVENTS
            Else
                allOK.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                allOK.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            End If
        End If
        ' Set before raising Response so a handler reading Request_complete sees True.
        mComplete = True
        RaiseEvent Response(Me, allOK, mSuccess)
    End Sub

    ''' <summary>
    ''' Aborts the command
    ''' </summary>
    ''' <param name="pEngine"></param>
    ''' <remarks>
    ''' Not currently possible to abort events extraction
    '''	so this does nothing
    ''' </remarks>
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) Implements c32cs.Ic32cs_Request.Abort
    End Sub

#End Region

End Class
