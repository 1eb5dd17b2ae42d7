Imports System.IO
Imports c32cs_net_wrapper
Imports Xunit

''' <summary>
''' The Courier engine wrapper's value coding: a date and time as the relay sends it in event and
''' record times, and as time synchronisation writes it; and a settings download's model check.
''' </summary>
Public Class C32WrapperTests

    <Fact>
    Public Sub DateAndTimeKeepTheirSecondsAndMilliseconds()
        Dim sent As Byte() = New ceDateTime().Encode_DateTime(New Date(2024, 5, 17, 12, 34, 56, 789), False)

        Dim text As String = New Courier_formatter("").Format_value(New cdStdValue().Decode_value(sent), cdTypes.TYPE_DATE_TIME)

        Assert.Equal("17/05/2024 12:34:56.789", text)
    End Sub

    ''' <summary>
    ''' A settings file that can't be read whole, or a relay that doesn't answer the model number
    ''' read, fails as such: "ignore all errors" lets through only a model that was read and didn't
    ''' match.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub ASettingsDownloadWhoseFileOrModelCanNotBeReadIsNotTakenForAnUnsupportedModel(truncated As Boolean)
        Dim file As String = Path.GetTempFileName()
        Dim header As String = "APP: Courier" & vbCrLf & "TYPE: Setting" & vbCrLf & "FORMAT: 1.0" & vbCrLf & "MODEL: P141" & vbCrLf
        IO.File.WriteAllBytes(file, Text.Encoding.ASCII.GetBytes(header).Concat(If(truncated, New Byte() {26, 4, 2}, New Byte() {26})).ToArray())
        Dim result As c32cs_data = Nothing
        Dim request As New c32cs_Settings_transfer_download("download", 1, file, False, True, c32cs_settings_transfer.Settings_transfer_mode.Ignore_all_errors)
        AddHandler request.Response, Sub(sender, data, success) result = data

        request.Execute(New C32CSLib.C32Class())
        IO.File.Delete(file)

        Assert.False(request.Request_Successful)
        Assert.Equal(c32cs_data.c32cs_data_ERROR.ERR_GENERAL, result.Error_number)
    End Sub
End Class
