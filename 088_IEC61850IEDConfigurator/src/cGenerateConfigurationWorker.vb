Imports System.ComponentModel
Imports System.IO
Imports CommonsLib.BackgroundOperation
Imports SCLLib

''' <summary>
''' Writes, in the background, one configured IED file for each chosen IED of the explorer's SCL
''' file into the chosen folder: a CID file in edition 1, an IID file in edition 2, named after the
''' IED. The progress dialog shows its messages.
''' </summary>
Public Class cGenerateConfigurationWorker
    Inherits CommonsLib.BackgroundOperation.BackgroundOperation

    Private ReadOnly m_IEDs As List(Of cIEDIdentification)
    Private ReadOnly m_OutputFolder As String
    Private ReadOnly m_SCLFile As String
    Private ReadOnly m_SchemaError As String

    Public Sub New(ByVal IEDs As List(Of cIEDIdentification), ByVal OutputFolder As String, ByVal OriginalSCDFileFolder As String,
                   ByVal ParentForm As IMainForm, ByVal SCLFile As String, ByVal SchemaVersion As String, ByVal SchemaError As String)
        m_IEDs = IEDs
        m_OutputFolder = OutputFolder
        m_SCLFile = SCLFile
        m_SchemaError = SchemaError
    End Sub

    Protected Overrides Sub OnDoWork(ByVal e As DoWorkEventArgs)
        MyBase.OnDoWork(e)
        If Not String.IsNullOrEmpty(m_SchemaError) Then ChangeMessage(m_SchemaError, MessageBoxIcon.Warning)
        Dim Extension As String = If(My.Settings.IEC_Edition = 1, ".cid", ".iid")
        Dim AllDone As Boolean = True
        For Each IED As cIEDIdentification In m_IEDs
            If CancellationPending Then
                Canceled = True
                Return
            End If
            Dim Target As String = Path.Combine(m_OutputFolder, IED.IEDName & Extension)
            Try
                Dim Creator As New CIDLib.cCIDCreator(m_SCLFile)
                Creator.Save(IED.IEDName, Target)
                ChangeMessage(Target)
            Catch ex As Exception
                AllDone = False
                ChangeMessage(IED.IEDName & ": " & ex.Message, MessageBoxIcon.Error)
            End Try
        Next
        Succeeded = AllDone
    End Sub

End Class
