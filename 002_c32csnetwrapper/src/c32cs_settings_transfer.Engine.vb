Partial Public MustInherit Class c32cs_settings_transfer

    ''' <summary>
    ''' Takes the engine for one settings transfer; the engine's data collection and progress reach
    ''' this transfer until settings_dispose.
    ''' </summary>
    Protected Function settings_initialise(ByRef pEngine As C32CSLib.C32, ByVal Address As Byte) As Boolean
        mEngine = pEngine
        mAddress = Address
        mData_wait = New System.Threading.EventWaitHandle(False, System.Threading.EventResetMode.AutoReset)

        AddHandler mEngine.DataCollection, AddressOf settings_handler_data_collection
        AddHandler mEngine.Progress, AddressOf settings_handler_Progress
        mInit = True
        Return True
    End Function

    Protected Sub settings_dispose()
        If mInit Then
            RemoveHandler mEngine.DataCollection, AddressOf settings_handler_data_collection
            RemoveHandler mEngine.Progress, AddressOf settings_handler_Progress
            mInit = False
        End If
    End Sub

End Class
