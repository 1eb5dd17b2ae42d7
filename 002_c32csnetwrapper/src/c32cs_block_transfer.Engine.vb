Imports System.Threading

Partial Public MustInherit Class c32cs_block_transfer

  ''' <summary>
  ''' Takes the engine for one transfer: cell BF06 gives the menu location of the block transfer
  ''' command interface, whose column is the base for every transfer cell. The engine's data
  ''' collection and progress reach this transfer until xfer_dispose.
  ''' </summary>
  Protected Function xfer_initialise(ByRef pEngine As C32CSLib.C32, ByVal Address As Byte) As Boolean
    Dim value() As Byte = New Byte() {}

    mEngine = pEngine
    mAddress = Address
    mData_wait = New EventWaitHandle(False, EventResetMode.AutoReset)

    If Not Read_cell_value(mEngine, mAddress, CELL_REF_BLOCK_XFER, value) Then Return False
    mCol = CInt(New cdStdValue().Decode_value(value)) And &HFF00

    AddHandler mEngine.DataCollection, AddressOf xfer_handler_data_collection
    AddHandler mEngine.Progress, AddressOf xfer_handler_Progress
    mInit = True
    Return True
  End Function

  Protected Sub xfer_dispose()
    If mInit Then
      RemoveHandler mEngine.DataCollection, AddressOf xfer_handler_data_collection
      RemoveHandler mEngine.Progress, AddressOf xfer_handler_Progress
      mInit = False
    End If
  End Sub

End Class
