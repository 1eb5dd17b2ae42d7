Imports System.IO
Imports SCLLib

''' <summary>
''' Loads one XML file into an object of type T when constructed. Any failure is swallowed and
''' leaves SCL_Data as Nothing, so callers must test it.
''' </summary>
Public Class Reader(Of T)

    Sub New(ByVal pSCL_File As String)
        MyBase.New()

        m_Filename = pSCL_File

        ' now read the supplied file into our read/write data...
        Try

            ' load the data into the SCL read/write structures ready for access and modification...
            Dim SCL_Schema As New Xml.Serialization.XmlSerializer(GetType(T))

            Dim tr As New Xml.XmlTextReader(New System.IO.FileStream(m_Filename, IO.FileMode.Open, IO.FileAccess.Read))
            ' DTDs and external references named in the file are not fetched.
            tr.XmlResolver = Nothing

            Try
                m_SCL_data = CType(SCL_Schema.Deserialize(tr), T)
            Finally
                tr.Close()
            End Try


        Catch ex As System.Exception
            m_SCL_data = Nothing
        End Try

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


End Class
