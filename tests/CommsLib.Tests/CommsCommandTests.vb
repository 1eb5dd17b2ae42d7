Imports System.IO
Imports System.Linq
Imports CommunicationsLib
Imports Xunit

''' <summary>
''' CommunicationsLib's device session with an Mx70 relay over FTP, run as Manage IED runs it: the
''' user picks the IED type and types the address, and each operation runs under its progress
''' dialog. The relay is FtpDevice.
''' </summary>
Public Class CommsCommandTests
    Implements IDisposable

    Private ReadOnly m_Device As New FtpDevice("AAAA")
    Private ReadOnly m_Local As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly m_Messages As New List(Of String)
    Private ReadOnly m_Shown As New List(Of String)
    Private m_Timer As Timer
    Private m_Password As String = String.Empty

    Public Sub New()
        Directory.CreateDirectory(m_Local)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Timer IsNot Nothing Then m_Timer.Dispose()
        m_Device.Dispose()
        Directory.Delete(m_Local, True)
    End Sub

    ''' <summary>
    ''' Answers the dialogs as the user does, on the test's thread (their modal loops run the
    ''' timer): the IED type, the address, the password, and OK on any message box. It records the
    ''' forms it saw and the messages. After 40 s it closes whatever is open, so no test waits for
    ''' ever.
    ''' </summary>
    Private Sub AnswerDialogs(address As String)
        Dim deadline As DateTime = DateTime.Now.AddSeconds(40)
        m_Timer = New Timer With {.Interval = 100}
        AddHandler m_Timer.Tick,
            Sub()
                For Each form As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
                    m_Shown.Add(form.Name)
                    If DateTime.Now > deadline Then
                        form.Close()
                    ElseIf form.Name = "frmIdentifyDevice" Then
                        Dim types As ListView = CType(form.Controls.Find("lvIEDTypes", True)(0), ListView)
                        types.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "Mx70 Series IED").Selected = True
                        SelectButton(form).PerformClick()
                    ElseIf form.Name = "frmAddress" Then
                        form.Controls.Find("AddressCtl", True)(0).Text = address
                        SelectButton(form).PerformClick()
                    ElseIf form.Name = "FTPPasswordDialog" Then
                        form.Controls.Find("txtPassword", True)(0).Text = m_Password
                        SelectButton(form).PerformClick()
                    ElseIf TypeOf form IsNot CommonsLib.ProgressStatusDialog Then
                        m_Messages.Add(String.Join(" ", form.Controls.Find("lblMessage", True).Select(Function(c) c.Text)) & form.Text)
                        form.Close()
                    End If
                Next
            End Sub
        m_Timer.Start()
    End Sub

    Private Shared Function SelectButton(form As Form) As ToolStripItem
        Return CType(form.Controls.Find("Wizard_ToolStrip", True)(0), ToolStrip).Items("Select_ToolStripButton")
    End Function

    Private Function Connect() As cCommsCommand
        AnswerDialogs("127.0.0.1")
        Dim comms As New cCommsCommand(cCommsCommand.FILE_TYPE.Ed2CCID)
        Assert.True(comms.Initialise(), String.Join("; ", m_Messages))
        Return comms
    End Function

    Private Function Mcb(sclId As String, sclVersion As String) As String
        Dim model As New MCLLib.cMCLData()
        model.Version.Major_version = 1
        model.Version.Minor_version = 1
        model.IEDDetails.SCLID = sclId
        model.IEDDetails.SCLVersion = sclVersion
        Dim file As String = Path.Combine(m_Local, sclId & ".mcl")
        Dim codec As New MCLLib.cMCB() With {.ShowMessages = False}
        Assert.True(codec.EncodeMCLToMCB(model, New SCLLib.cIEDIdentification(), file), codec.ErrorMessage)
        Return file
    End Function

    <Fact>
    Public Sub ReadsTheBankDetailsOfTheDeviceChosenInTheDialogs()
        File.WriteAllText(m_Device.Bank("relay.icd"), "<SCL />")
        File.Copy(Mcb("Feeder", "2.A"), m_Device.Bank("ACTIVE.CID"))

        Using comms As cCommsCommand = Connect()
            comms.Operation = cCommsCommand.eOperation.EXTRACT_BANK_DETAILS
            comms.Execute()

            Assert.True(comms.OperationResult)
            Assert.Equal("Feeder", comms.BankDetails(cCommsCommand.DATA_TYPE.ACTIVE_SCLID))
            Assert.Equal("2.A", comms.BankDetails(cCommsCommand.DATA_TYPE.ACTIVE_SCLVERSION))
            Assert.Equal("N/A", comms.BankDetails(cCommsCommand.DATA_TYPE.INACTIVE_SCLID))
        End Using
    End Sub
    <Fact>
    Public Sub UploadFetchesTheActiveBankAndDownloadSendsTheFileToTheInactiveOne()
        File.WriteAllText(m_Device.Bank("relay.icd"), "<SCL />")
        File.Copy(Mcb("Feeder", "2.A"), m_Device.Bank("ACTIVE.CID"))
        Dim uploaded As String = Path.Combine(m_Local, "uploaded.cid")
        Dim sent As String = Mcb("Bay", "3.B")

        Using comms As cCommsCommand = Connect()
            comms.Operation = cCommsCommand.eOperation.UPLOAD
            comms.UploadBufferSource = cCommsCommand.eUploadBufferSource.ACTIVE
            comms.Filename = uploaded
            comms.Execute()
            Assert.True(comms.OperationResult)

            comms.Operation = cCommsCommand.eOperation.DOWNLOAD
            comms.Filename = sent
            comms.Execute()
            Assert.True(comms.OperationResult)
        End Using

        Assert.Equal(File.ReadAllBytes(m_Device.Bank("ACTIVE.CID")), File.ReadAllBytes(uploaded))
        Assert.Equal(File.ReadAllBytes(sent), File.ReadAllBytes(m_Device.Bank("INACTIVE.CID")))
    End Sub

    <Fact>
    Public Sub UploadFailsWhenTheDeviceHasNoSuchBank()
        File.WriteAllText(m_Device.Bank("relay.icd"), "<SCL />")

        Using comms As cCommsCommand = Connect()
            comms.Operation = cCommsCommand.eOperation.UPLOAD
            comms.UploadBufferSource = cCommsCommand.eUploadBufferSource.ACTIVE
            comms.Filename = Path.Combine(m_Local, "uploaded.cid")
            comms.Execute()
            Assert.False(comms.OperationResult)
        End Using
    End Sub

    <Fact>
    Public Sub SwitchingBanksSwapsTheBankFilesWithoutARestartWhenTheUserDeclinesIt()
        File.WriteAllText(m_Device.Bank("relay.icd"), "<SCL />")
        File.Copy(Mcb("Feeder", "2.A"), m_Device.Bank("ACTIVE.CID"))
        File.Copy(Mcb("Bay", "3.B"), m_Device.Bank("INACTIVE.CID"))
        Dim toggled As New List(Of Boolean)

        Using comms As cCommsCommand = Connect()
            AddHandler comms.AllowDeviceRestart, Sub(ByRef allow As Boolean) allow = False
            AddHandler comms.BankToggled, Sub(result) toggled.Add(result)
            comms.Operation = cCommsCommand.eOperation.SWITCH_BANK
            comms.Execute()

            comms.Operation = cCommsCommand.eOperation.EXTRACT_BANK_DETAILS
            comms.Execute()
            Assert.Equal("Bay", comms.BankDetails(cCommsCommand.DATA_TYPE.ACTIVE_SCLID))
            Assert.Equal("Feeder", comms.BankDetails(cCommsCommand.DATA_TYPE.INACTIVE_SCLID))
        End Using
        Assert.Equal({True}, toggled)
    End Sub

    <Fact>
    Public Sub SwitchingBanksFailsWhenTheDeviceRefusesTheRestart()
        File.WriteAllText(m_Device.Bank("relay.icd"), "<SCL />")
        File.Copy(Mcb("Feeder", "2.A"), m_Device.Bank("ACTIVE.CID"))
        File.Copy(Mcb("Bay", "3.B"), m_Device.Bank("INACTIVE.CID"))
        Dim toggled As New List(Of Boolean)

        Using comms As cCommsCommand = Connect()
            AddHandler comms.AllowDeviceRestart, Sub(ByRef allow As Boolean) allow = True
            AddHandler comms.BankToggled, Sub(result) toggled.Add(result)
            comms.Operation = cCommsCommand.eOperation.SWITCH_BANK
            comms.Execute()
            Assert.False(comms.OperationResult)
        End Using
        Assert.Single(toggled)
    End Sub

    <Fact>
    Public Sub ValidatingBanksGivesADeviceWithoutBanksBlankOnesOfTheIcdsMclVersion()
        File.WriteAllText(m_Device.Bank("relay_v1p1.icd"), "<SCL />")

        Using comms As cCommsCommand = Connect()
            comms.Operation = cCommsCommand.eOperation.VALIDATE_BANKS
            comms.Execute()
            Assert.True(comms.OperationResult)

            comms.Operation = cCommsCommand.eOperation.EXTRACT_MCL_VERSION
            comms.Execute()
            Assert.True(comms.OperationResult)
            Assert.Equal("1.1", comms.OperationInfo)
        End Using

        For Each bank As String In {"ACTIVE.CID", "INACTIVE.CID"}
            Dim model As New MCLLib.cMCLData()
            Assert.True(New MCLLib.cMCB() With {.ShowMessages = False}.DecodeMCLFromMCB(m_Device.Bank(bank), model, New SCLLib.cIEDIdentification()))
            Assert.Equal(1, model.Version.Major_version)
            Assert.Equal(6L, New FileInfo(m_Device.Bank(bank)).Length)
        Next
    End Sub

    <Fact>
    Public Sub ValidatingBanksFailsWhenTheIcdNameGivesNoMclVersionForTheBlankBank()
        File.WriteAllText(m_Device.Bank("relay.icd"), "<SCL />")

        Using comms As cCommsCommand = Connect()
            comms.Operation = cCommsCommand.eOperation.VALIDATE_BANKS
            comms.Execute()
            Assert.False(comms.OperationResult)
        End Using
        Assert.False(File.Exists(m_Device.Bank("ACTIVE.CID")))
    End Sub

    <Fact>
    Public Sub ValidatingBanksFailsWhenTheDeviceCannotListThem()
        File.WriteAllText(m_Device.Bank("relay_v1p1.icd"), "<SCL />")

        Using comms As cCommsCommand = Connect()
            Directory.Delete(Path.Combine(m_Device.Root, "BANKS"), True)
            comms.Operation = cCommsCommand.eOperation.VALIDATE_BANKS
            comms.Execute()
            Assert.False(comms.OperationResult)
        End Using
    End Sub

    <Fact>
    Public Sub ExtractingTheIcdFetchesTheDevicesIcdFile()
        File.WriteAllText(m_Device.Bank("relay.icd"), "<SCL>relay</SCL>")
        Dim icd As String = Path.Combine(m_Local, "device.icd")

        Using comms As cCommsCommand = Connect()
            comms.Operation = cCommsCommand.eOperation.EXTRACT_ICD
            comms.Filename = icd
            comms.Execute()
            Assert.True(comms.OperationResult)
            Assert.Equal("relay.icd", comms.OperationInfo)
        End Using
        Assert.Equal("<SCL>relay</SCL>", File.ReadAllText(icd))
    End Sub

    <Fact>
    Public Sub ADeviceWithoutAnIcdIsRefusedAsNotIec61850()
        AnswerDialogs("127.0.0.1")
        Using comms As New cCommsCommand(cCommsCommand.FILE_TYPE.Ed2CCID)
            Assert.False(comms.Initialise())
        End Using
        Assert.Single(m_Messages)
    End Sub
    <Fact>
    Public Sub TheFtpAddressSetInTheOptionsTabSparesTheAddressDialog()
        File.WriteAllText(m_Device.Bank("relay.icd"), "<SCL />")
        AnswerDialogs("")
        Using options As New frmOptionsTab()
            options.PopulateTabPages()
            Dim useDefault As CheckBox = CType(options.Controls.Find("chkUseDefaultFTPAddr", True)(0), CheckBox)
            useDefault.Checked = True
            options.Controls.Find("ipcFTPAddr", True)(0).Text = "127.0.0.1"
            options.UpdateApplicationSettings()
            Try
                Using comms As New cCommsCommand(cCommsCommand.PRODUCT_TYPE.Mx70, cCommsCommand.FILE_TYPE.Ed2CCID)
                    Assert.True(comms.Initialise(), String.Join("; ", m_Messages))
                End Using
            Finally
                useDefault.Checked = False
                options.UpdateApplicationSettings()
            End Try
        End Using
        Assert.DoesNotContain("frmAddress", m_Shown)
    End Sub
    <Fact>
    Public Sub ADeviceRefusingTheDefaultPasswordTakesTheOneTheUserTypes()
        File.WriteAllText(m_Device.Bank("relay.icd"), "<SCL />")
        m_Device.Password = "4711"
        m_Password = "4711"

        Using comms As cCommsCommand = Connect()
        End Using
        Assert.Contains("FTPPasswordDialog", m_Shown)
    End Sub
End Class
