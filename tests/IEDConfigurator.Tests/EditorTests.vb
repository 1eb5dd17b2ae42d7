Imports System.IO
Imports CommonsLib.SclMngWrapper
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
    Private Function OpenEditor(ByVal file As String, Optional ByVal publicFile As String = "") As frmMCLEditor
        Call New cOpenFile(m_Main, file, publicFile, m_Main.TheRecentFileList).Execute()
        Dim editor As frmMCLEditor = m_Main.MdiChildren.OfType(Of frmMCLEditor)().Single()
        editor.ErrorMsgs = New List(Of String)
        Return editor
    End Function

    ''' <summary>Shows the editor's page of the tree node with the text, as a click on it does.</summary>
    Private Shared Sub SelectPage(ByVal editor As frmMCLEditor, ByVal text As String)
        Dim tree As TreeView = DirectCast(editor.Controls.Find("tvPages", True).Single(), TreeView)
        ' the IED's node is opened first, as a click on its sign does
        tree.Nodes(0).Expand()
        tree.SelectedNode = tree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = text)
    End Sub

    Private Shared Function Field(ByVal editor As Form, ByVal name As String) As Control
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
            ' the page shows the IED's fields
            Assert.True(Field(editor, "txtIEDName").Visible)
            Assert.Equal("IED1", Field(editor, "txtIEDName").Text)
            Field(editor, "txtSubstationID").Text = "BAY7"
            Assert.EndsWith("  *", editor.Text)

            Assert.True(editor.SaveConfiguration(cid), String.Join(Environment.NewLine, editor.ErrorMsgs))
            Assert.False(editor.Text.EndsWith("  *"))
            Assert.Equal("BAY7", New SCLLib.cSCL(cid).GetSCLHeaderData().HeaderID)
        End Using
    End Sub

    <Fact>
    Public Sub SavesACidOpenedFromACopyToItsOwnFile()
        Using closer As New DialogCloser(m_Main)
            m_Main.Show()
            m_Main.SetIECEdition(2)
            Dim cid As String = Path.Combine(m_Files.Folder, "ied1.cid")
            Directory.CreateDirectory(Path.Combine(m_Files.Folder, "copy"))
            Dim copy As String = m_Files.Write(Path.Combine("copy", "ied1.cid"), TestFolder.CID)

            Dim editor As frmMCLEditor = OpenEditor(copy, cid)
            SelectPage(editor, "IED details")
            Field(editor, "txtSubstationID").Text = "BAY7"

            Assert.True(editor.SaveConfiguration(cid), String.Join(Environment.NewLine, editor.ErrorMsgs))
            Assert.Equal("BAY7", New SCLLib.cSCL(cid).GetSCLHeaderData().HeaderID)
        End Using
    End Sub

    ''' <summary>Shows the page of the tree's node with the text, its parents opened, as a click on it does.</summary>
    Private Shared Sub SelectNode(ByVal editor As frmMCLEditor, ByVal text As String)
        Dim tree As TreeView = DirectCast(Field(editor, "tvPages"), TreeView)
        Dim node As TreeNode = AllNodes(tree.Nodes).First(Function(n) n.Text = text)
        node.EnsureVisible()
        tree.SelectedNode = node
    End Sub

    Private Shared Iterator Function AllNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        For Each node As TreeNode In nodes
            Yield node
            For Each child As TreeNode In AllNodes(node.Nodes)
                Yield child
            Next
        Next
    End Function

    ''' <summary>The field is on the page shown and shows the text.</summary>
    Private Shared Sub AssertShows(ByVal editor As frmMCLEditor, ByVal name As String, ByVal text As String)
        Assert.True(Field(editor, name).Visible, name & " is not on the page shown")
        Assert.Equal(text, Field(editor, name).Text)
    End Sub

    <Fact>
    Public Sub ShowsEachPageOfACidWithItsFields()
        Using closer As New DialogCloser(m_Main)
            m_Main.Show()
            m_Main.SetIECEdition(2)
            Dim editor As frmMCLEditor = OpenEditor(m_Files.Write("ied1.cid", TestFolder.CIDWithInputs))

            SelectNode(editor, "LD0\LLN0\GCB1")
            AssertShows(editor, "txtPublishGName", "GCB1")
            AssertShows(editor, "txtPublishGoID", "G1")
            AssertShows(editor, "numPublishConfigRev", "3")
            AssertShows(editor, "numPublishMinTime", "10")
            AssertShows(editor, "macPubInterfaceMACAddress", "01-0C-CD-01-00-01")
            SelectNode(editor, "LD0\GGIO2\Ind1")
            AssertShows(editor, "txtExtRefSrcPath", "IED2\LD0\GGIO1\Ind1.stVal")
            AssertShows(editor, "numExtRefAppID", "34")
            SelectNode(editor, "LD0\GGIO4\AnIn1")
            AssertShows(editor, "txtAnIpSrcPath", "IED4\LD0\MMXU1\PhV.mag.f")
            AssertShows(editor, "numAnIpConfRev", "9")
            SelectNode(editor, "LD0\GGIO1\SPCSO1")
            AssertShows(editor, "cmbControl_ctlModel", "direct-with-normal-security")
            SelectNode(editor, "LD0\GGIO3\Ind1")
            AssertShows(editor, "txtControls_SrcPath", "IED3\LD0\GGIO1\Ind1.stVal")
            AssertShows(editor, "numControls_ConfigRev", "7")
            SelectNode(editor, "LD0\LLN0\RCB1")
            AssertShows(editor, "ReportIdTextBox", "R1")
            SelectNode(editor, "MU1")
            AssertShows(editor, "tbSampleValue", "MU01SV")
            SelectNode(editor, "External Server 1")
            AssertShows(editor, "ipcSNTPIPAddress", "127.0.0.1")
            SelectNode(editor, "LD0\LLN0\DS1")
            AssertShows(editor, "txtDatSet_Name", "DS1")
        End Using
    End Sub

    ''' <summary>Picks the first model of the template dialog's list and presses Select.</summary>
    Private Shared Sub PickTheFirstTemplate(ByVal dialog As Form)
        Dim tree As TreeView = dialog.Controls.Find("_tvlTemplates", True).Single().Controls.OfType(Of TreeView)().Single()
        tree.Nodes(0).Expand()
        tree.SelectedNode = tree.Nodes(0).Nodes(0)
        AllControls(dialog).OfType(Of ToolStrip)().SelectMany(Function(t) t.Items.Find("_Select_ToolStripButton", True)).Single().PerformClick()
    End Sub

    Private Shared Iterator Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandChild As Control In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function

    <Fact>
    Public Sub MakesANewConfigurationFromATemplate()
        Using closer As New DialogCloser(m_Main)
            closer.Answers(GetType(frmNewMCL).FullName) = AddressOf PickTheFirstTemplate
            m_Main.Show()
            m_Main.SetIECEdition(1)

            Call New cNewConfiguration(m_Main, cNewConfiguration.NEWCONFIG_MODE.NEWCONFIG).Execute()

            Assert.True(m_Main.MdiChildren.OfType(Of frmMCLEditor)().Any(), String.Join(Environment.NewLine, closer.Texts))
            Dim editor As frmMCLEditor = m_Main.MdiChildren.OfType(Of frmMCLEditor)().Single()
            Assert.Equal("TEMPLATE", editor.GetMCLScratchpad().IEDDetails.IEDName)
            Assert.Equal("192.168.1.10", editor.GetMCLScratchpad().CommunicationsConfig.Addresses.IPAddress)
        End Using
    End Sub

    ''' <summary>An MCL made from the template, as the configurator writes it.</summary>
    Private Function MclOfTheTemplate() As String
        Dim icd As String = Path.Combine(m_Files.Templates, "P443.icd")
        Dim ied As SCLLib.cIEDIdentification = New SCLLib.cSCL(icd).GenerateIEDSummary()(0)
        Dim mcl As String = m_Files.Write("p443.mcl", "")
        Dim codec As New cMCB() With {.ShowMessages = False}
        Assert.True(codec.EncodeMCLToMCB(New cMCL(icd).GenerateMCLFromSCL(ied), ied, mcl), codec.ErrorMessage)
        Return mcl
    End Function

    <Fact>
    Public Sub OpensAnMclOfATemplateAndSavesIt()
        Using closer As New DialogCloser(m_Main)
            m_Main.Show()
            m_Main.SetIECEdition(1)
            Dim mcl As String = MclOfTheTemplate()
            Dim codec As New cMCB() With {.ShowMessages = False}

            Dim editor As frmMCLEditor = OpenEditor(mcl)
            SelectPage(editor, "IED details")
            Field(editor, "txtSubstationID").Text = "BAY7"
            Assert.True(editor.SaveConfiguration(mcl), String.Join(Environment.NewLine, editor.ErrorMsgs))

            Dim decoded As New cMCLData()
            Assert.True(codec.DecodeMCLFromMCB(mcl, decoded, New SCLLib.cIEDIdentification()), codec.ErrorMessage)
            Assert.Equal("BAY7", decoded.IEDDetails.SCLID)
        End Using
    End Sub

    <Fact>
    Public Sub ExportsAnIcdOfATemplate()
        Using closer As New DialogCloser(m_Main)
            Dim exported As String = Path.Combine(m_Files.Folder, "relay.icd")
            closer.Answers(GetType(frmNewMCL).FullName) = AddressOf PickTheFirstTemplate
            closer.Answers(DialogCloser.FileDialogForm) = DialogCloser.SaveAs(exported)
            m_Main.Show()
            m_Main.SetIECEdition(1)

            Call New cNewConfiguration(m_Main, cNewConfiguration.NEWCONFIG_MODE.EXPORTICD).Execute()

            Assert.True(File.Exists(exported), String.Join(Environment.NewLine, closer.Texts))
            Assert.Equal("P443", New SCLLib.cSCL(exported).GenerateIEDSummary()(0).IEDType)
            Assert.True(File.Exists(Path.Combine(m_Files.Templates, "P443.icd")))
        End Using
    End Sub

    <Fact>
    Public Sub ExportsAnEdition1ConfigurationThroughTheSclExporter()
        Using closer As New DialogCloser(m_Main), programs As New ProgramFolder(m_Files.Folder)
            m_Main.Show()
            m_Main.SetIECEdition(1)
            Dim editor As frmMCLEditor = OpenEditor(MclOfTheTemplate())
            editor.ShowMsgs = False
            SelectPage(editor, "IED details")
            Field(editor, "txtIEDName").Text = "FEEDER1"
            Dim scl As String = Path.Combine(m_Files.Folder, "feeder1.cid")

            editor.ExportConfiguration(scl)

            Assert.True(File.Exists(scl), String.Join(Environment.NewLine, editor.ErrorMsgs.Concat(closer.Texts)))
            Assert.Equal("FEEDER1", New SCLLib.cSCL(scl).GenerateIEDSummary()(0).IEDName)
        End Using
    End Sub

    <Fact>
    Public Sub ExportsAnEdition2ConfigurationOfTheSchemaInTheBank()
        Using closer As New DialogCloser(m_Main)
            m_Main.Show()
            m_Main.SetIECEdition(2)
            Dim editor As frmMCLEditor = OpenEditor(m_Files.Write("ied1.cid", TestFolder.CID))
            editor.ShowMsgs = False
            Dim iid As String = Path.Combine(m_Files.Folder, "ied1.iid")

            editor.ExportConfiguration(iid)

            Assert.True(File.Exists(iid), String.Join(Environment.NewLine, editor.ErrorMsgs.Concat(closer.Texts)))
            Assert.Equal("IED1", New SCLLib.cSCL(iid).GenerateIEDSummary()(0).IEDName)
        End Using
    End Sub

    <Fact>
    Public Sub ValidatesTheConfigurationAndLogsItsErrors()
        Using closer As New DialogCloser(m_Main)
            m_Main.Show()
            m_Main.SetIECEdition(2)
            Dim editor As frmMCLEditor = OpenEditor(m_Files.Write("ied1.cid", TestFolder.CID))
            Dim log As ctlValidationLog = DirectCast(Field(editor, "ctlValidation"), ctlValidationLog)
            ' the editor's tool bar, or the main window's where it is merged into it
            Dim validate As ToolStripItem = m_Main.TheToolStrip.Items.Find("tbrToolBar_Validate", True).
                Concat(DirectCast(Field(editor, "tbrToolBar"), ToolStrip).Items.Find("tbrToolBar_Validate", True)).First()

            validate.PerformClick()
            Dim errorsOfTheTemplate As Integer = log.ValErrCount

            SelectPage(editor, "IED details")
            Field(editor, "txtIEDName").Text = "9IED"
            validate.PerformClick()

            Assert.Equal(errorsOfTheTemplate + 1, log.ValErrCount)
        End Using
    End Sub

    <Fact>
    Public Sub ListsEachEntryOfALogWhoseSectionsShareATitleOnce()
        Dim logFile As String = m_Files.Write("log.xml",
            "<Exceptions Name=""Validation""><Summary><Errors>2</Errors></Summary>" &
            "<Section Title=""Datasets""><Exception Category=""ERROR""><Description>DS1</Description></Exception></Section>" &
            "<Section Title=""Datasets""><Exception Category=""ERROR""><Description>DS2</Description></Exception></Section></Exceptions>")
        m_Main.Show()
        Using log As New frmValidationLog("Validation") With {.MdiParent = m_Main}
            log.PerformPreProcessing(logFile)
            log.Show()

            Assert.Equal(2, DirectCast(Field(log, "lvEntries"), ListView).Items.Count)
        End Using
    End Sub

    <Theory>
    <InlineData("34.100:1.0,34.101:1.0,34.1:1.0:SbusAp=NoRed#PbusAp=None")>
    <InlineData("34.100:1.0,34.101:1.0,34.1:1.0:SbusAp=NoRed")>
    Public Sub ShowsAnUnusedProcessBusAccessPointInTheOptions(ByVal chain As String)
        Dim userChain As String = SclMngTransformationsConfig.GetUserTransformations()
        SclMngTransformationsConfig.SetUserTransformations(chain)
        Dim processBus As String = Nothing
        Try
            Using closer As New DialogCloser(m_Main), programs As New ProgramFolder(m_Files.Folder),
                  options As New frmOptions(False, m_Main.TheRecentFileList)
                closer.Answers(GetType(frmOptions).FullName) = Sub(f As Form)
                                                                   processBus = Field(f, "ProcessBusComboBox").Text
                                                                   f.Close()
                                                               End Sub
                options.ShowDialog(m_Main)
            End Using
            Assert.Equal("Not used", processBus)
        Finally
            SclMngTransformationsConfig.SetUserTransformations(userChain)
        End Try
    End Sub

    ''' <summary>A device link whose every command fails, as when the connection drops.</summary>
    Private NotInheritable Class DroppedLink
        Inherits CommunicationsLib.cCommsCommand

        Public Sub New()
            MyBase.New(CommunicationsLib.cCommsCommand.FILE_TYPE.Ed2CCID)
        End Sub

        Public Overrides Sub Execute()
            Throw New IOException("The connection was dropped")
        End Sub
    End Class

    <Fact>
    Public Sub FreesTheBankWindowWhenTheSwitchFails()
        Using closer As New DialogCloser(m_Main), manage As New frmManageIED() With {.MdiParent = m_Main}
            m_Main.Show()
            manage.GetType().GetField("Comms", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(manage, New DroppedLink())
            manage.Show()

            DirectCast(Field(manage, "Wizard_ToolStrip"), ToolStrip).Items("Switch_banksToolStripButton").PerformClick()
            manage.Close()

            Assert.True(manage.IsDisposed, String.Join(Environment.NewLine, closer.Texts))
        End Using
    End Sub

    <Fact>
    Public Sub ReportsAnExtractedIcdThatCannotBeSavedWhereChosen()
        m_Main.SetIECEdition(2)
        Using closer As New DialogCloser(m_Main), manage As New frmManageIED() With {.MdiParent = m_Main}
            m_Main.Show()
            manage.GetType().GetField("m_Local_ICD_filename", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(manage, m_Files.Write("relay.icd", TestFolder.ICD))
            manage.Show()
            ' a folder no file can be written to
            closer.Answers(DialogCloser.FileDialogForm) = DialogCloser.SaveAs("/proc/relay.icd")

            DirectCast(Field(manage, "Wizard_ToolStrip"), ToolStrip).Items("ExtractICD_ToolStripButton").PerformClick()

            Assert.Single(closer.Texts)
        End Using
    End Sub
End Class
