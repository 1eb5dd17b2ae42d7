''' <summary>
''' Dialog telling the user that a modified file had GCB interface assignments overridden, listing
''' those GCBs. The constructor sets every label text, and the Close button dismisses the dialog.
''' </summary>
Public Class frmInterfaceOverrideMsg

    Public Sub New(filename As String, interfaceOverridenList As String())
        Me.InitializeComponent()

        MainLabel.Text = $"{String.Format(My.Resources.TheFileIsModified, filename)}:"
        ' A null or empty list leaves the GCB text box at its designer default.
        If interfaceOverridenList IsNot Nothing AndAlso interfaceOverridenList.Length <> 0 Then
            InterfaceOverriddenGCBs.Text = String.Join(Environment.NewLine, interfaceOverridenList)
        End If

        Me.InformationPictureBox.Image = System.Drawing.SystemIcons.Information.ToBitmap()
        ' Added after the file sentence, so the main label shows two lines.
        MainLabel.Text &= Environment.NewLine & $"{My.Resources.GCBCanBePublishedOnOneInterfaceOnly}:"
        AdditionalLabel.Text = $"{My.Resources.ChangesInTheFileStructure}."
    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

End Class
