Imports CommunicationsLib

''' <summary>
''' The configurator's fixed choices for talking to a device.
''' </summary>
Public NotInheritable Class cConsts

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The kind of configuration file a device of the edition takes: the binary MCL in edition 1,
    ''' the compressed CID in edition 2.
    ''' </summary>
    Public Shared Function GetFileType(ByVal Edition As SCLLib.IEC_Edition) As cCommsCommand.FILE_TYPE
        Select Case Edition
            Case SCLLib.IEC_Edition.Edition_1
                Return cCommsCommand.FILE_TYPE.Ed1MCL
            Case SCLLib.IEC_Edition.Edition_2
                Return cCommsCommand.FILE_TYPE.Ed2CCID
            Case Else
                Return cCommsCommand.FILE_TYPE.Unknown
        End Select
    End Function

End Class
