''' <summary>
''' A unit of work run by calling Execute.
''' </summary>
Public MustInherit Class cCommand
  Public MustOverride Sub Execute()
End Class
