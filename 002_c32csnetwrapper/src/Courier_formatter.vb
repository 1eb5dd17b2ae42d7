''' <summary>
''' Turns a decoded Courier value into the text the reports and record lists show: a menu
''' reference as "CC RR" in hex, a date and time as dd/MM/yyyy HH:mm:ss.fff, anything else as its
''' plain text. A value of Nothing gives the text given at construction.
''' </summary>
Public Class Courier_formatter

    Private mNull_text As String

    Public Sub New(ByVal Null_text As String)
        mNull_text = Null_text
    End Sub

    Public Function Format_value(ByVal Value As Object, ByVal Courier_type As Byte) As String
        If Value Is Nothing Then Return mNull_text

        Select Case Courier_type
            Case cdTypes.TYPE_MENU_REF
                Dim Cell_ref As Integer = CInt(Value)
                Return Hex(Cell_ref >> 8).PadLeft(2, "0"c) & " " & Hex(Cell_ref And &HFF).PadLeft(2, "0"c)

            Case cdTypes.TYPE_DATE_TIME
                ' cdStdValue gives {day, month, year - 2000} and {hours, minutes, seconds, milliseconds}.
                Dim Day_month_year() As Integer = CType(CType(Value, ArrayList)(0), Integer())
                Dim Time_of_day() As Integer = CType(CType(Value, ArrayList)(1), Integer())
                Return String.Format("{0:00}/{1:00}/{2:0000} {3:00}:{4:00}:{5:00}.{6:000}",
                                     Day_month_year(0), Day_month_year(1), Day_month_year(2) + 2000,
                                     Time_of_day(0), Time_of_day(1), Time_of_day(2), Time_of_day(3))

            Case Else
                Return Value.ToString()
        End Select
    End Function

End Class
