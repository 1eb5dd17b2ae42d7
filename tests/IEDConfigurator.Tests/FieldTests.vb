Imports IEC61850_IED_Configurator
Imports Xunit

''' <summary>
''' The editor's pages and fields: the values of the file they show and save, and the checks of
''' its validation.
''' </summary>
Public Class FieldTests
    Implements IDisposable

    Private ReadOnly m_Files As New TestFolder()
    Private ReadOnly m_Main As New frmMain()

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Main.Dispose()
        m_Files.Dispose()
    End Sub

    ''' <summary>The control's first free row, then the rows of the second set of port checkboxes given to it.</summary>
    Private Shared Function RowsOfReassignedPorts(ByVal control As Control, ByVal assign As Action(Of CheckBox())) As Integer()
        Dim layout As TableLayoutPanel = DirectCast(control.Controls.Find("tableLayoutPanelContainer", True).Single(), TableLayoutPanel)
        Dim firstRow As Integer = layout.RowCount
        Dim ports As CheckBox() = {New CheckBox(), New CheckBox()}
        assign({New CheckBox(), New CheckBox()})
        assign(ports)
        Return {firstRow}.Concat(ports.Select(Function(p) layout.GetRow(p))).ToArray()
    End Function

    <Fact>
    Public Sub PutsReassignedPortCheckboxesBelowTheAddressFields()
        Using ethernet As New EthernetInterfaceControl(), vlan As New VLANControl()
            Dim rows As Integer() = RowsOfReassignedPorts(ethernet, Sub(p) ethernet.PortAssignmentCheckboxes = p)
            Assert.Equal({rows(0), rows(0) + 1}, rows.Skip(1))
            rows = RowsOfReassignedPorts(vlan, Sub(p) vlan.PortAssignmentCheckboxes = p)
            Assert.Equal({rows(0), rows(0) + 1}, rows.Skip(1))
        End Using
    End Sub

    <Fact>
    Public Sub KeepsTheIntegrityPeriodOfAReportWithoutAPeriodTrigger()
        Using closer As New DialogCloser(m_Main)
            m_Main.Show()
            m_Main.SetIECEdition(2)
            Dim cid As String = m_Files.Write("ied1.cid", TestFolder.CID.Replace("<GOOSE max=""8"" />", "<GOOSE max=""8"" /><ReportSettings />").Replace("buffered=""true""", "buffered=""true"" intgPd=""5000"""))
            Call New cOpenFile(m_Main, cid, String.Empty, m_Main.TheRecentFileList).Execute()
            Dim editor As frmMCLEditor = m_Main.MdiChildren.OfType(Of frmMCLEditor)().Single()
            editor.ErrorMsgs = New List(Of String)
            Dim tree As TreeView = DirectCast(editor.Controls.Find("tvPages", True).Single(), TreeView)
            Dim report As TreeNode = AllNodes(tree.Nodes).First(Function(n) n.Text = "LD0\LLN0\RCB1")
            report.EnsureVisible()
            tree.SelectedNode = report

            Assert.Equal("5000", editor.Controls.Find("IntegrityPeriodNumericUpDown", True).Single().Text)
            Assert.True(editor.SaveConfiguration(cid), String.Join(Environment.NewLine, editor.ErrorMsgs))
            Assert.Contains("intgPd=""5000""", IO.File.ReadAllText(cid))
        End Using
    End Sub

    <Fact>
    Public Sub ValidatesAConfigurationWithoutAnIEDName()
        Dim cid As String = m_Files.Write("ied1.cid", TestFolder.CID)
        Dim ied As SCLLib.cIEDIdentification = New SCLLib.cSCL(cid).GenerateIEDSummary()(0)
        Dim mcl As MCLLib.cMCLData = New MCLLib.cMCL(cid).GenerateMCLFromSCLEd2(ied)
        mcl.IEDDetails.IEDName = String.Empty
        Dim validation As New cMCLValidation()

        IO.File.Delete(validation.PerformValidation(ied, cid, mcl, "IED1"))

        Assert.True(validation.GetErrorCount > 0)
    End Sub

    Private Shared Iterator Function AllNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        For Each node As TreeNode In nodes
            Yield node
            For Each child As TreeNode In AllNodes(node.Nodes)
                Yield child
            Next
        Next
    End Function
End Class
