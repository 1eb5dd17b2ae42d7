Imports System.IO
Imports System.Windows.Forms
Imports SCL_Exporter
Imports Xunit

''' <summary>
''' The exporter's wizard, as its main form shows it when the command line lacks a file: page 1
''' takes the MCL and ICD files, page 2 the SCL file to write and its schema.
''' </summary>
Public Class WizardTests
    Implements IDisposable

    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly m_Shown As New List(Of String)

    Public Sub New()
        Directory.CreateDirectory(m_Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(m_Folder, True)
    End Sub

    ''' <summary>
    ''' Shows the page modally and presses its Next button once it is up; every later tick closes
    ''' the topmost modal window (a message box first, then the page), so the call always returns.
    ''' </summary>
    Private Sub Show_and_press_next(ByVal page As Form)
        Dim ticks As Integer = 0
        Using timer As New Timer() With {.Interval = 300}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    If ticks = 1 Then
                        Dim bar As ToolStrip = DirectCast(page.Controls.Find("Wizard_ToolStrip", True).Single(), ToolStrip)
                        ' pressed once the tick is over: a message box the press shows then gets ticks too
                        page.BeginInvoke(New Action(AddressOf bar.Items("Next_ToolStripButton").PerformClick))
                    Else
                        Dim top As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal)
                        If top Is Nothing Then Return
                        If top IsNot page Then m_Shown.Add(top.Text)
                        top.Close()
                    End If
                End Sub
            timer.Start()
            page.ShowDialog()
        End Using
    End Sub

    Private Shared Function Next_button(ByVal page As Form) As ToolStripItem
        Return DirectCast(page.Controls.Find("Wizard_ToolStrip", True).Single(), ToolStrip).Items("Next_ToolStripButton")
    End Function

    Private Function Write(ByVal name As String, ByVal content As String) As String
        Dim file As String = Path.Combine(m_Folder, name)
        System.IO.File.WriteAllText(file, content)
        Return file
    End Function

    <Fact>
    Public Sub TheWizardHandsOnTheChosenFiles()
        Dim mcl As String = Write("feeder1.mcl", "")
        Dim icd As String = Write("p443.icd", "")
        Dim scl As String = Path.Combine(m_Folder, "feeder1.scd")

        Using page1 As New frmWizard1_Input(mcl, icd, String.Empty, String.Empty)
            Show_and_press_next(page1)
            Assert.False(page1.Cancelled)
            Assert.Equal(mcl, page1.MCLFile)
            Assert.Equal(icd, page1.ICDFile)
        End Using

        Using page2 As New frmWizard2_Output(New ArrayList From {"V1.4", "V1.7"}, scl, "V1.4")
            Show_and_press_next(page2)
            Assert.False(page2.Cancelled)
            Assert.Equal(scl, page2.SCLFile)
            Assert.Equal("V1.4", page2.SchemaVersion)
        End Using
    End Sub

    ''' <summary>An IED name that the client-LN file doesn't hold is told, and the page stays open.</summary>
    <Fact>
    Public Sub AnIedMissingFromTheClientLnFileKeepsThePageOpen()
        Dim clients As String = Write("station.scd",
"<?xml version=""1.0"" encoding=""utf-8""?>
<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"">
  <Header id=""Test"" />
  <IED name=""FEEDER1"" type=""P443"" manufacturer=""Zallanex"" />
</SCL>")

        Using page1 As New frmWizard1_Input(Write("feeder1.mcl", ""), Write("p443.icd", ""), clients, "FEEDER2")
            Show_and_press_next(page1)
            Assert.Equal(1, m_Shown.Count)
            Assert.True(page1.Cancelled)
        End Using
    End Sub

    ''' <summary>
    ''' Next waits for every entry a page asks for: the IED name once the client LNs are to be
    ''' exported, and on page 2 a schema of the list.
    ''' </summary>
    <Fact>
    Public Sub NextWaitsForTheIedNameAndTheSchema()
        Using page1 As New frmWizard1_Input(Write("feeder1.mcl", ""), Write("p443.icd", ""), Write("station.scd", ""), String.Empty)
            Assert.False(Next_button(page1).Enabled)
        End Using

        ' page 2 is given a schema that is not in its list
        Using page2 As New frmWizard2_Output(New ArrayList From {"V1.4", "V1.7"}, Path.Combine(m_Folder, "feeder1.scd"), "V2.0")
            page2.ValidateForm()
            Assert.False(Next_button(page2).Enabled)
            DirectCast(page2.Controls.Find("cmbSchema", True).Single(), ComboBox).SelectedItem = "V1.7"
            Assert.True(Next_button(page2).Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' With the client-LN export unchecked, the file chosen before is neither checked by Next nor
    ''' handed on.
    ''' </summary>
    <Fact>
    Public Sub UncheckingTheClientLnExportDropsItsFile()
        Dim clients As String = Write("station.scd",
"<?xml version=""1.0"" encoding=""utf-8""?>
<SCL xmlns=""http://www.iec.ch/61850/2003/SCL"">
  <Header id=""Test"" />
  <IED name=""FEEDER1"" type=""P443"" manufacturer=""Zallanex"" />
</SCL>")

        Using page1 As New frmWizard1_Input(Write("feeder1.mcl", ""), Write("p443.icd", ""), clients, String.Empty)
            DirectCast(page1.Controls.Find("ExportClientLNsCheckBox", True).Single(), CheckBox).Checked = False
            Show_and_press_next(page1)
            Assert.Empty(m_Shown)
            Assert.False(page1.Cancelled)
            Assert.Equal(String.Empty, page1.SCLFileWithClientLNs)
        End Using
    End Sub
End Class
