' Encodes an MCL data object into an SCL output file, choosing an exporter from the data's IEC
' edition and a schema version string. Status messages from the chosen exporter are relayed
' through this wrapper's own StatusMessage event while the encode runs. Build it with the data and
' both paths, then call EncodeMCLIntoSCL.
Imports SCLLib

Public Class cSCLMCLWrapper


    Public Event StatusMessage(Msg As String)

    Private m_MCLData As MCLLib.cMCLData
    Private m_InputSCLFile As String
    Private m_OutputFile As String

    ''' <summary>
    ''' Exporter events are routed here, so callers subscribe only to this wrapper.
    ''' </summary>
    Public Sub UpdateStatus(Msg As String)
        RaiseEvent StatusMessage(Msg)
    End Sub

    Public Sub New(MCLData As MCLLib.cMCLData, InputSCLFile As String, OutputFile As String)
        m_MCLData = MCLData
        m_InputSCLFile = InputSCLFile
        m_OutputFile = OutputFile

    End Sub

    ''' <summary>
    ''' Returns False without exporting when the edition isn't Edition_2 or the version matches
    ''' neither branch.
    ''' </summary>
    Public Function EncodeMCLIntoSCL(Optional schemaVer As String = "V03.1") As Boolean
        Dim success = False
        If (IEC_Edition.Edition_2 = m_MCLData.IEC_Ed) Then
            If (schemaVer = "V03.1") Then
                Dim sclExporter = New CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.cSCLExport3_1
                ' The handler stays attached only for the duration of the encode call.
                AddHandler sclExporter.StatusMessage, AddressOf UpdateStatus
                success = sclExporter.EncodeMCLDataIntoSCL(Of CIDLib.SCL_DATA_MODEL.SCL_Processor3_1.SCL)(m_MCLData, m_InputSCLFile, m_OutputFile)
                RemoveHandler sclExporter.StatusMessage, AddressOf UpdateStatus
            ElseIf (schemaVer.Contains("V03.1-2011.02.22")) Then
                Dim sclExporter = New CIDLib.SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.cSCLExport3_1
                AddHandler sclExporter.StatusMessage, AddressOf UpdateStatus
                success = sclExporter.EncodeMCLDataIntoSCL(Of CIDLib.SCL_DATA_MODEL.SCL_Processor3_1_DraftVersion.SCL)(m_MCLData, m_InputSCLFile, m_OutputFile)
                RemoveHandler sclExporter.StatusMessage, AddressOf UpdateStatus
            End If
        End If

        Return success
    End Function

End Class
