''' <summary>
''' Dialog for choosing a schema version from a list that depends on the configured IEC edition. OK
''' stores the chosen entry in SchemaVersion and returns OK. Cancel returns Cancel and leaves
''' SchemaVersion untouched.
''' </summary>
Public Class frmSchemaVersion
    Private m_ApplicationPath As String = System.Windows.Forms.Application.StartupPath
    ''' <summary>
    ''' Stays empty unless the dialog is closed with OK.
    ''' </summary>
    Public SchemaVersion As String = String.Empty

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' If no item is bound, SelectedValue is Nothing and Convert.ToString gives an empty
        ' string.
        SchemaVersion = Convert.ToString(CBVersionList.SelectedValue)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub diaSchemaVersion_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim arrayListData As New ArrayList
        ' Any edition other than 1 or 2 leaves the list empty.
        If CInt(My.Settings.IEC_Edition) = 1 Then
            arrayListData.Add("V1.4")
            arrayListData.Add("V1.7")
        ElseIf CInt(My.Settings.IEC_Edition) = 2 Then
            arrayListData.Add("V03.1")
            arrayListData.Add("V03.1-2011.02.22")
        End If
        CBVersionList.DataSource = arrayListData
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub SetErrorMessage(ErrorMsg As String)
        lblErrorMessage.Text = ErrorMsg
    End Sub
End Class
