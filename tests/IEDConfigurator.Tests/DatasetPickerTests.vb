Imports IEC61850_IED_Configurator
Imports Xunit

''' <summary>The dataset picker of Dataset > Add, its tree filled from the device template.</summary>
Public Class DatasetPickerTests
    Implements IDisposable

    Private ReadOnly m_Files As New TestFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Files.Dispose()
    End Sub

    <Fact>
    Public Sub KeepsTheLogicalNodeUntickedAndListsTheAttributeTicked()
        Using picker As New frmDatasetPicker(m_Files.Write("p443.icd", TestFolder.ICD), 0UI)
            Assert.True(picker.PerformPreProcessing("TEMPLATE"))
            Dim ln As TreeNode = DirectCast(picker.Controls.Find("tvModel", True).Single(), TreeView).Nodes(0).Nodes(0).Nodes(0)
            ln.Checked = True
            Assert.False(ln.Checked)
            Assert.Null(picker.SelectedItems)
            ln.Expand()
            Dim da As TreeNode = ln.Nodes("ST").Nodes("Mod").Nodes("stVal")
            da.Checked = True
            Assert.Equal({"LD0/" & ln.Text & ".ST.Mod.stVal"}, picker.SelectedItems)
        End Using
    End Sub
End Class
