Imports System.IO
Imports IEC61850_IED_Configurator
Imports MCLLib
Imports Xunit

''' <summary>
''' The IED Configurator's jobs that run without a device, through its main window, its commands
''' and the editor's own controls.
''' </summary>
Public Class EditorTests
    Implements IDisposable

    Private ReadOnly m_Files As New TestFolder()
    Private ReadOnly m_Main As New frmMain()

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Main.Dispose()
        m_Files.Dispose()
    End Sub

    ''' <summary>Opens the file as File > Open does and returns the editor it shows.</summary>
    Private Function OpenEditor(ByVal file As String) As frmMCLEditor
        Call New cOpenFile(m_Main, file, String.Empty, m_Main.TheRecentFileList).Execute()
        Dim editor As frmMCLEditor = m_Main.MdiChildren.OfType(Of frmMCLEditor)().Single()
        editor.ErrorMsgs = New List(Of String)
        Return editor
    End Function

    ''' <summary>Shows the editor's page of the tree node with the text, as a click on it does.</summary>
    Private Shared Sub SelectPage(ByVal editor As frmMCLEditor, ByVal text As String)
        Dim tree As TreeView = DirectCast(editor.Controls.Find("tvPages", True).Single(), TreeView)
        tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = text)
    End Sub

    Private Shared Function Field(ByVal editor As frmMCLEditor, ByVal name As String) As Control
        Return editor.Controls.Find(name, True).Single()
    End Function

    <Fact>
    Public Sub OpensACidEditsAndSavesIt()
        Using closer As New DialogCloser(m_Main)
            m_Main.Show()
            m_Main.SetIECEdition(2)
            Dim cid As String = m_Files.Write("ied1.cid", TestFolder.CID)

            Dim editor As frmMCLEditor = OpenEditor(cid)
            Assert.Equal("IED1", editor.GetMCLScratchpad().IEDDetails.IEDName)
            SelectPage(editor, "IED details")
            Field(editor, "txtIEDDescription").Text = "Edited bay"
            Assert.EndsWith("  *", editor.Text)

            Assert.True(editor.SaveConfiguration(cid), String.Join(Environment.NewLine, editor.ErrorMsgs))

            Assert.False(editor.Text.EndsWith("  *"))
            Assert.Equal("Edited bay", New SCLLib.cSCL(cid).GenerateIEDSummary()(0).IEDDescription)
        End Using
    End Sub

    <Fact>
    Public Sub OpensAnMclOfATemplateAndSavesIt()
        Using closer As New DialogCloser(m_Main)
            m_Main.Show()
            m_Main.SetIECEdition(1)
            Dim icd As String = Path.Combine(m_Files.Templates, "P443.icd")
            Dim ied As SCLLib.cIEDIdentification = New SCLLib.cSCL(icd).GenerateIEDSummary()(0)
            Dim mcl As String = m_Files.Write("p443.mcl", "")
            Dim codec As New cMCB() With {.ShowMessages = False}
            Assert.True(codec.EncodeMCLToMCB(New cMCL(icd).GenerateMCLFromSCL(ied), ied, mcl), codec.ErrorMessage)

            Dim editor As frmMCLEditor = OpenEditor(mcl)
            SelectPage(editor, "IED details")
            Field(editor, "txtIEDDescription").Text = "Edited bay"
            Assert.True(editor.SaveConfiguration(mcl), String.Join(Environment.NewLine, editor.ErrorMsgs))

            Dim decodedIed As New SCLLib.cIEDIdentification()
            Assert.True(codec.DecodeMCLFromMCB(mcl, New cMCLData(), decodedIed), codec.ErrorMessage)
            Assert.Equal("Edited bay", decodedIed.IEDDescription)
        End Using
    End Sub

    <Fact>
    Public Sub ValidatesTheConfigurationAndLogsItsErrors()
        Using closer As New DialogCloser(m_Main)
            m_Main.Show()
            m_Main.SetIECEdition(2)
            Dim editor As frmMCLEditor = OpenEditor(m_Files.Write("ied1.cid", TestFolder.CID))
            Dim log As ctlValidationLog = DirectCast(Field(editor, "ctlValidation"), ctlValidationLog)
            Dim validate As ToolStripButton = DirectCast(Field(editor, "tbrToolBar"), ToolStrip).Items.OfType(Of ToolStripButton)().Single(Function(b) b.Name = "tbrToolBar_Validate")

            validate.PerformClick()
            Dim errorsOfTheTemplate As Integer = log.ValErrCount

            SelectPage(editor, "IED details")
            Field(editor, "txtIEDName").Text = "9IED"
            validate.PerformClick()

            Assert.Equal(errorsOfTheTemplate + 1, log.ValErrCount)
        End Using
    End Sub
End Class
