Imports System.IO
Imports CIDLib
Imports Xunit

''' <summary>
''' CIDLib's jobs: a CID made for a named IED from an ICD, and that CID turned into the binary the
''' device takes and back.
''' </summary>
Public Class CidTests
    Implements IDisposable

    Private ReadOnly m_Files As New TestFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Files.Dispose()
    End Sub

    <Fact>
    Public Sub CidForANamedIedSurvivesTheBinaryRoundTrip()
        Dim icd As String = m_Files.Write("p443.icd", TestFolder.ICD.Replace("<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"">", "<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"" version=""2007"" revision=""B"">"))
        Dim cid As String = Path.Combine(m_Files.Folder, "feeder1.cid")

        Call New cCIDCreator(icd).Save("FEEDER1", cid)

        Dim ied As SCLLib.cIEDIdentification = Assert.Single(New SCLLib.cSCL(cid).GenerateIEDSummary())
        Assert.Equal("FEEDER1", ied.IEDName)

        Dim binary As String = Path.Combine(m_Files.Folder, "feeder1.ccid")
        Assert.True(cCIDBin.ConvertCIDToBinary(cid, binary))
        Dim back As String = Path.Combine(m_Files.Folder, "back.cid")
        Assert.True(cCIDBin.ConvertBinaryToCID(binary, back))
        Assert.Equal(File.ReadAllText(cid), File.ReadAllText(back))
    End Sub

    <Fact>
    Public Sub AnEdition1IcdMakesNoCid()
        Dim icd As String = m_Files.Write("p443.icd", TestFolder.ICD)
        Dim cid As String = Path.Combine(m_Files.Folder, "feeder1.cid")

        Assert.ThrowsAny(Of Exception)(Sub() Call New cCIDCreator(icd).Save("FEEDER1", cid))
        Assert.False(File.Exists(cid))
    End Sub
End Class
