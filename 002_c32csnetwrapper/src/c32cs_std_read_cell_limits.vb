' Reads a cell's setting value together with its minimum, maximum and step, then the cell's list
' of strings, and reports all of them in one c32cs_data. Execute calls Read_cell_limits and then
' Read_cell_strings, each with the C32 engine passed in. It keeps the four byte arrays in fields
' so the Courier_data properties expose them after completion. A status of 1809 makes Execute
' repeat the whole read; otherwise the loop runs once and Response is raised with the final
' outcome.
Imports System.Resources
Public Class c32cs_std_read_cell_limits
    Inherits c32cs_std_read_write
    Implements c32cs.Ic32cs_Request
    Private mName As String
    Private mAddress As Byte
    Private mCell_ref As Integer
    ''' <summary>
    ''' The four limit arrays start empty rather than Nothing, so their properties return
    ''' zero-length arrays until a successful Execute fills them.
    ''' </summary>
    Private mSetting_val() As Byte = {}
    Private mMax_val() As Byte = {}
    Private mMin_val() As Byte = {}
    Private mStep_val() As Byte = {}
    Private mStrings As ArrayList
    Private mComplete As Boolean
    Private mSuccess As Boolean
    Event Response(ByVal Sender As Object, _
                   ByVal Response As c32cs_data, _
                   ByVal Result As Boolean) Implements c32cs.Ic32cs_Request.Response

    Public Sub New(ByVal Name As String, _
                   ByVal Relay_address As Byte, _
                   ByVal Cell_reference As Integer)

        mName = Name
        mAddress = Relay_address
        mCell_ref = Cell_reference
        mStrings = New ArrayList

        mComplete = False
        mSuccess = False
    End Sub

    ' Read only property Name
    Public ReadOnly Property Name() As String Implements c32cs.Ic32cs_Request.Name
        Get
            Return mName
        End Get
    End Property
    ' Read only property Address
    Public ReadOnly Property Relay_address() As Byte
        Get
            Return mAddress
        End Get
    End Property

    ' Read only property Cell_Reference
    Public ReadOnly Property Cell_reference() As Integer
        Get
            Return mCell_ref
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

    Public ReadOnly Property Value_Courier_data() As Byte()
        Get
            Return mSetting_val
        End Get
    End Property

    Public ReadOnly Property Min_Courier_data() As Byte()
        Get
            Return mMin_val
        End Get
    End Property

    Public ReadOnly Property Max_Courier_data() As Byte()
        Get
            Return mMax_val
        End Get
    End Property

    Public ReadOnly Property Step_Courier_data() As Byte()
        Get
            Return mStep_val
        End Get
    End Property

    Public Sub Execute(ByRef pEngine As C32CSLib.C32) _
    Implements c32cs.Ic32cs_Request.Execute
        ''data cleanup
        Dim val_limits As New ArrayList
        Dim result_list As New ArrayList
        Dim response As c32cs_data

        response = New c32cs_data

        ' Starts True so the body runs once. Each pass clears it, and only the 1809 branch below
        ' sets it again.
        Dim loop_flag As Boolean = True

        While loop_flag = True
            loop_flag = False
            ' Both lists are emptied at the top of each pass, so a repeated read does not append
            ' onto the previous pass's items.
            val_limits.Clear()
            result_list.Clear()
            ''Setting
            mSuccess = Read_cell_limits(pEngine, mAddress, mCell_ref, val_limits)
            response.c32cs_response_code = mLast_Status

            If (mSuccess = True) Then
                ' val_limits is indexed as setting, min, max, step. result_list keeps that order,
                ' so response.Data becomes [setting, min, max, step], followed by the strings list
                ' when it was read.
                mSetting_val = CType(val_limits(0), Byte())
                result_list.Add(mSetting_val)

                mMin_val = CType(val_limits(1), Byte())
                result_list.Add(mMin_val)

                mMax_val = CType(val_limits(2), Byte())
                result_list.Add(mMax_val)

                'StepEngineeringRef_val
                mStep_val = CType(val_limits(3), Byte())
                result_list.Add(mStep_val)

                mSuccess = Read_cell_strings(pEngine, mAddress, mCell_ref, mStrings)
                If (mSuccess = False) Then
                    ' A strings read that fails with status 14 still counts as success, and
                    ' result_list then holds only the four limit arrays. Any other strings failure
                    ' makes the whole request fail, even though the limit fields were already
                    ' stored.
                    If (mLast_Status = 14) Then
                        mSuccess = True
                    End If
                Else
                    result_list.Add(mStrings)
                End If
                ' Data is assigned only when the limits read succeeded. After a failed limits read
                ' it keeps whatever a new c32cs_data holds.
                response.Data = result_list
            End If

            ' Status 1553 maps to ERR_PASSWORD_REQUIRED. Status 1809 sets loop_flag so the read is
            ' repeated, with no error fields set for that pass. Any other failure becomes
            ' ERR_GENERAL.
            If mSuccess = True Then
                response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_OK
                response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NO_ERROR
            ElseIf (mLast_Status = 1553) Then
                response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_PASSWORD_REQUIRED
                response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_NEED_PW
            ElseIf (mLast_Status = 1809) Then
                loop_flag = True
            Else
                response.Error_number = c32cs_data.c32cs_data_ERROR.ERR_GENERAL
                response.Error_description = My.Resources.C32CS_DATA_ERR_ENG_GENERAL
            End If
        End While
        ' Set only after the loop ends, so it reflects the last pass alone.
        mComplete = True

        RaiseEvent Response(Me, response, mSuccess)

    End Sub
    Public Sub Abort(ByRef pEngine As C32CSLib.C32) _
    Implements c32cs.Ic32cs_Request.Abort

    End Sub
End Class
