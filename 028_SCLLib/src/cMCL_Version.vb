''' <summary>
''' Holds an MCL major/minor version; ToString gives major.minor, for example "1.0".
''' </summary>
Public Class cMCL_Version
    Public Major_version As Byte
    Public Minor_version As Byte

    Public Overrides Function ToString() As String
        Return Major_version.ToString & "." & Minor_version.ToString
    End Function
End Class
