' Pairs a target file name with an object of type T, and Save writes that object to the file as
' indented XML with CRLF line breaks through XmlSerializer, returning False instead of throwing on
' any failure.
Imports System.IO
Imports SCLLib

Public Class Writer(Of T)

    Sub New(ByVal pSCL_File As String, ByRef pSCL_Data As T)
        MyBase.New()

        m_Filename = pSCL_File
        m_SCL_data = pSCL_Data

    End Sub


#Region " Properties "

    Private m_Filename As String = String.Empty
    ''' <summary>The SCL file used to create the object data.</summary>
    ReadOnly Property SCL_filename() As String
        Get
            Return m_Filename
        End Get
    End Property

    Private m_SCL_data As T = Nothing
    ''' <summary>The SCL data represented in the file</summary>
    ReadOnly Property SCL_Data() As T
        Get
            Return m_SCL_data
        End Get
    End Property

#End Region

    Function Save() As Boolean
        Dim ReturnVal As Boolean = True
        Try

            Dim SCL_Schema As New Xml.Serialization.XmlSerializer(GetType(T))

            ' An existing file is deleted before writing starts, so its previous contents are
            ' already gone if a later step fails.
            If My.Computer.FileSystem.FileExists(m_Filename) Then
                My.Computer.FileSystem.DeleteFile(m_Filename)
            End If

            Dim settings As New Xml.XmlWriterSettings
            settings.ConformanceLevel = Xml.ConformanceLevel.Document
            settings.Encoding = New SCLLib.UpperCaseUTF8Encoding
            settings.Indent = True
            settings.IndentChars = "  "
            settings.NewLineChars = vbCrLf

            Using tw As Xml.XmlWriter = Xml.XmlWriter.Create(m_Filename, settings)

                SCL_Schema.Serialize(tw, m_SCL_data)

                tw.Close()
            End Using


        Catch ex As System.Exception
            ' Exceptions from the serializer constructor, the delete or the write all end here, so
            ' callers only ever see False.
            ReturnVal = False

        End Try

        Return ReturnVal

    End Function

End Class
