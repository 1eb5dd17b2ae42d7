Imports System.Collections.ObjectModel

''' <summary>
''' Opens the files named on the command line, as File > Open does.
''' </summary>
Public Class cCmdArgProcessor

    ''' <summary>
    ''' Each argument naming an existing file of a kind the edition opens is opened in an editor;
    ''' another existing file is reported as not supported, and what names no file is passed over.
    ''' </summary>
    Public Shared Sub ProcessCommandLineArgs(ByVal Args As ReadOnlyCollection(Of String), ByVal Proc As IMainForm)
        For Each Arg As String In Args
            If Not IO.File.Exists(Arg) Then Continue For
            Dim SupportedFiles As New CSupportFileExtension(Arg, CSupportFileExtension.OPERATION.Open, My.Settings.IEC_Edition)
            SupportedFiles.Execute()
            If SupportedFiles.IsSupported Then
                Dim OpenFile As New cOpenFile(Proc, Arg, String.Empty, Proc.TheRecentFileList)
                OpenFile.Execute()
            Else
                cApplicationMessageBox.Show(My.Resources.ERROR_UNSUPPORTED_FILE & " - " & Arg, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Next
    End Sub

End Class
