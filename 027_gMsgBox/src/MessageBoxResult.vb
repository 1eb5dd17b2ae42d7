' Wraps a dialog outcome as a DialogResult plus a Boolean and, from the string constructor, the
' result name, so callers can compare against the shared instances or test a plain yes/no. Results
' follows DialogResult's numeric order from None through No, and User1 and User2 take the next
' values, 8 and 9, which DialogResult does not name. Equality uses only the DialogResult, so
' Custom equals User1.
Imports System.Windows.Forms

#Disable Warning BC42105
#Disable Warning BC42106
#Disable Warning BC42107
#Enable warning BC42105
#Enable warning BC42106
#Enable warning BC42107

Public Structure MessageBoxResult
    Implements IEquatable(Of MessageBoxResult)

    Public Enum Results
        Close_Window
        [OK]
        Cancel
        Abort
        Retry
        Ignore
        Yes
        No
        User1
        User2
    End Enum

    ' The results a dialog gives, one per Results member; Close_Window is None.
    Public Shared ReadOnly None As New MessageBoxResult(DialogResult.None)
    Public Shared ReadOnly [OK] As New MessageBoxResult(DialogResult.OK)
    Public Shared ReadOnly Cancel As New MessageBoxResult(DialogResult.Cancel)
    Public Shared ReadOnly Abort As New MessageBoxResult(DialogResult.Abort)
    Public Shared ReadOnly Retry As New MessageBoxResult(DialogResult.Retry)
    Public Shared ReadOnly Ignore As New MessageBoxResult(DialogResult.Ignore)
    Public Shared ReadOnly Yes As New MessageBoxResult(DialogResult.Yes)
    Public Shared ReadOnly No As New MessageBoxResult(DialogResult.No)
    ''' <summary>
    ''' The cast gives the value 8 (User2 gives 9), so ToString shows the number, not a name.
    ''' </summary>
    Public Shared ReadOnly User1 As New MessageBoxResult(CType(Results.User1, DialogResult))
    Public Shared ReadOnly User2 As New MessageBoxResult(CType(Results.User2, DialogResult))
    ' The first caption of Buttons.Custom (User1).
    Public Shared ReadOnly Custom As New MessageBoxResult(CType(Results.User1, DialogResult))

    ''' <summary>
    ''' True maps to OK and False to Cancel; ValueAsString stays Nothing, as it does with the
    ''' DialogResult constructor.
    ''' </summary>
    Public Sub New(ValueAsBoolean As Boolean)
        Me.ValueAsBoolean = ValueAsBoolean
        Me.ValueAsDialogResult = If(ValueAsBoolean, DialogResult.OK, DialogResult.Cancel)
    End Sub

    Public Sub New(ValueAsDialogResult As DialogResult)
        Me.ValueAsDialogResult = ValueAsDialogResult
        Me.ValueAsBoolean = DialogResult2Boolean(ValueAsDialogResult)
    End Sub

    ''' <summary>
    ''' The text must name a DialogResult member, such as "Retry", or be a number; Enum.Parse throws
    ''' otherwise, for example on "User1" or Nothing. The Boolean comes from the text, so "Retry"
    ''' gives True but "4" gives False even though both parse to Retry.
    ''' </summary>
    Public Sub New(ValueAsString As String)
        Me.ValueAsString = ValueAsString
        Me.ValueAsBoolean = MsgBoxResult2Boolean(Me.ValueAsString)
        Me.ValueAsDialogResult = Result2DialogResult(ValueAsString)
    End Sub

    Public ValueAsDialogResult As System.Windows.Forms.DialogResult
    Public ValueAsBoolean As Boolean
    Public ValueAsString As String

    Private Shared Function Result2DialogResult(Result As String) As DialogResult
        Return CType([Enum].Parse(GetType(DialogResult), Result), DialogResult)
    End Function

    ''' <summary>
    ''' Only OK, Yes and Retry count as True; Cancel, No, Abort, Ignore, None and the user results
    ''' are False.
    ''' </summary>
    Private Shared Function DialogResult2Boolean(DialogResultValue As DialogResult) As Boolean
        Select Case DialogResultValue
            Case DialogResult.OK, DialogResult.Yes, DialogResult.Retry
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Shared Function MsgBoxResult2Boolean(Value As String) As Boolean
        Select Case Value
            Case "OK", "Yes", "Retry"
                Return True
            Case Else
                Return False
        End Select
    End Function

    Public Overrides Function ToString() As String
        Return ValueAsDialogResult.ToString
    End Function

    ''' <summary>
    ''' Compares only ValueAsDialogResult and ignores ValueAsBoolean and ValueAsString, so a result
    ''' built from "OK" equals MessageBoxResult.OK.
    ''' </summary>
    Public Overloads Function Equals(other As MessageBoxResult) As Boolean Implements IEquatable(Of MessageBoxResult).Equals
        Return (Me.ValueAsDialogResult = other.ValueAsDialogResult)
    End Function

    Public Shared Operator =(A As MessageBoxResult, B As MessageBoxResult) As Boolean
        Return A.Equals(B)
    End Operator

    Public Shared Operator <>(A As MessageBoxResult, B As MessageBoxResult) As Boolean
        Return Not A.Equals(B)
    End Operator
End Structure
