Imports System.IO
Imports System.Reflection
Imports CommonsLib.SclMngWrapper
Imports IEC61850_IED_Configurator
Imports Xunit

' the test classes' main windows one after another: Mono's Windows Forms isn't safe for windows on several threads
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The IED Configurator's import of a substation file, driven below its file dialog as the menu
''' handler goes on once a file is chosen.
''' </summary>
Public Class ImportTests
    Implements IDisposable

    Private ReadOnly m_Files As New TestFolder()
    Private ReadOnly m_Main As New frmMain()

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Main.Dispose()
        m_Files.Dispose()
    End Sub

    ''' <summary>The configured file of IED1 with a second IED, IED2, on the same sub-network.</summary>
    Private Shared Function Scd() As String
        Dim cid As String = TestFolder.CID
        Dim ap As String = cid.Substring(cid.IndexOf("<ConnectedAP"), cid.IndexOf("</ConnectedAP>") + "</ConnectedAP>".Length - cid.IndexOf("<ConnectedAP"))
        Dim ied As String = cid.Substring(cid.IndexOf("<IED "), cid.IndexOf("</IED>") + "</IED>".Length - cid.IndexOf("<IED "))
        Return cid.Replace(ap, ap & ap.Replace("IED1", "IED2")).Replace(ied, ied & ied.Replace("IED1", "IED2"))
    End Function

    <Fact>
    Public Sub ImportsAnScdAndEditsTheIedPicked()
        Using closer As New DialogCloser(m_Main)
            m_Main.Show()
            m_Main.SetIECEdition(2)
            Dim file As String = m_Files.Write("station.scd", Scd())

            ' File > Import once the file is chosen
            Dim internal As String = String.Empty
            If SclMngTransformer.ToInternal(file, internal) Then
                Call New cOpenFile(m_Main, internal, file, m_Main.TheRecentFileList).Execute()
            Else
                Call New cOpenFile(m_Main, file, String.Empty, m_Main.TheRecentFileList).Execute()
            End If

            Dim explorer As frmExplorer = m_Main.MdiChildren.OfType(Of frmExplorer)().Single()
            Dim list As ListView = DirectCast(explorer.Controls.Find("lstExplorer", True).Single(), ListView)
            Assert.Equal({"IED1", "IED2"}, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
            list.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "IED2").Selected = True
            ' Edit, as the explorer's link and the item's context menu give it
            Dim edit As ToolStripItem = DirectCast(explorer.GetType().GetProperty("mnuItem_EditConfig", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(explorer), ToolStripItem)
            edit.PerformClick()

            Dim editor As frmMCLEditor = m_Main.MdiChildren.OfType(Of frmMCLEditor)().SingleOrDefault()
            Assert.True(editor IsNot Nothing, String.Join(Environment.NewLine, closer.Texts))
            Assert.Equal("IED2", editor.GetMCLScratchpad().IEDDetails.IEDName)
        End Using
    End Sub
End Class
