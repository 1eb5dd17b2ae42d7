' Produces a deep copy of an object by serializing it to XML in a memory stream and deserializing
' it back with the same serializer, so only state the XmlSerializer handles carries over.
Imports System.IO
Imports System.Xml

Public Class Cloner

    Public Function Create_copy(ByRef pObject As Object) As Object
        Dim PO_stream As New IO.MemoryStream
        Dim PO_Schema As New Xml.Serialization.XmlSerializer(pObject.GetType)

        Dim tw As New XmlTextWriter(PO_stream, System.Text.Encoding.UTF8)
        PO_Schema.Serialize(tw, pObject)


        PO_stream.Seek(0, SeekOrigin.Begin)

        Dim ReadSettings As New XmlReaderSettings
        ReadSettings.ConformanceLevel = ConformanceLevel.Fragment

        Dim r As XmlReader = XmlReader.Create(PO_stream, ReadSettings)

        Dim temp As Object = PO_Schema.Deserialize(r)


        tw.Close()
        r.Close()

        Return temp

    End Function

End Class
