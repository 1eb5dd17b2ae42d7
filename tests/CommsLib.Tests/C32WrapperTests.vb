Imports c32cs_net_wrapper
Imports Xunit

''' <summary>
''' The Courier engine wrapper's value coding: a date and time as the relay sends it in event and
''' record times, and as time synchronisation writes it.
''' </summary>
Public Class C32WrapperTests

    <Fact>
    Public Sub DateAndTimeKeepTheirSecondsAndMilliseconds()
        Dim sent As Byte() = New ceDateTime().Encode_DateTime(New Date(2024, 5, 17, 12, 34, 56, 789), False)

        Dim text As String = New Courier_formatter("").Format_value(New cdStdValue().Decode_value(sent), cdTypes.TYPE_DATE_TIME)

        Assert.Equal("17/05/2024 12:34:56.789", text)
    End Sub
End Class
