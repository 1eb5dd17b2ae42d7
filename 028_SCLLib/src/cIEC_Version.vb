''' <summary>
''' Holds an IEC major/minor version; ToString gives "2.1" for 2 and 1.
''' </summary>
Public Class cIEC_Version
    Public Major_version As Byte
    Public Minor_version As Byte

    Public Overrides Function ToString() As String
        Return Major_version.ToString & "." & Minor_version.ToString
    End Function
End Class
