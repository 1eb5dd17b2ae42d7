' Static string helpers that relate CID file names to file IDs. Each catches any exception and
' returns an empty string or False instead of throwing. They assume a four-character extension
' such as ".cid" and drop the last four characters rather than parsing the extension.
Imports CIDLib.SCL_DATA_MODEL
Namespace Global.CIDLib
Public Class cHelper

    ''' <summary>
    ''' A name longer than FILE_ID_SIZE + 4 is cut to its first FILE_ID_SIZE characters; otherwise
    ''' the last four characters are removed, so "Bay1.cid" gives "Bay1". Names shorter than four
    ''' characters make Remove throw and yield an empty string.
    ''' </summary>
    Public Shared Function GenerateFileID(CIDFileName As String) As String
        GenerateFileID = String.Empty

        Try
            Dim length As Integer
            length = CIDFileName.Length
            If length > cConstants.FILE_ID_SIZE + 4 Then
                GenerateFileID = CIDFileName.Remove(cConstants.FILE_ID_SIZE)
            Else
                GenerateFileID = CIDFileName.Remove(length - 4)
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Splits only on the platform separator and takes the last element, so a path ending in a
    ''' separator gives an empty name.
    ''' </summary>
    Public Shared Function GetFileName(FilePath As String) As String
        Dim PathElements() As String = New String() {}
        GetFileName = String.Empty
        Try
            PathElements = FilePath.Split(IO.Path.DirectorySeparatorChar)
            GetFileName = PathElements(PathElements.Length - 1)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Shared Function GetFileNameWithoutExt(FilePath As String) As String
        Dim FileName As String = String.Empty
        Dim FileNameWithoutExt As String = String.Empty
        Try

            FileName = GetFileName(FilePath)
            FileNameWithoutExt = FileName.Substring(0, FileName.Length - 4)
        Catch ex As Exception
            Return String.Empty
        End Try
        Return FileNameWithoutExt
    End Function

    ''' <summary>
    ''' Names up to FILE_ID_SIZE characters (without extension) must equal FileID exactly; longer
    ''' names match when FileID has exactly FILE_ID_SIZE characters and is their prefix, mirroring
    ''' the truncation in GenerateFileID.
    ''' </summary>
    Public Shared Function DoesFileIDMatchFilename(FileID As String, Filename As String) As Boolean
        DoesFileIDMatchFilename = False
        Try
            Dim FileNameWithoutExt As String

            FileNameWithoutExt = Filename.Substring(0, Filename.Length - 4)
            If (FileNameWithoutExt.Length <= cConstants.FILE_ID_SIZE) Then
                If (FileID = FileNameWithoutExt) Then
                    DoesFileIDMatchFilename = True
                End If
            ElseIf (FileID.Length = cConstants.FILE_ID_SIZE) Then
                If FileNameWithoutExt.StartsWith(FileID) Then
                    DoesFileIDMatchFilename = True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
        Return DoesFileIDMatchFilename
    End Function

End Class
End Namespace
