' Shows an SCL file as plain text in a rich text box with a wrap-around find box.
' PerformPreProcessing must run after the constructor: it sizes the form to its MDI parent or
' parent, which must be a Form implementing IMainForm. It then loads a temporary .xml copy of the
' file, which FormClosed deletes.
Imports System.IO

Public Class frmSCLViewer
    Private m_SCLFilename As String = String.Empty
    Private m_TheTempFilename As String = String.Empty

    Private Sub frmSCLViewer_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Icon = CType(MdiParent, IMainForm).TheIcon
    End Sub

    Private Sub frmSCLViewer_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If Not String.IsNullOrEmpty(m_TheTempFilename) Then File.Delete(m_TheTempFilename)
    End Sub

    Private Sub FindToolStripTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles FindToolStripTextBox.KeyDown
        If e.KeyCode = Keys.Enter Then
            FindToolStripButton.PerformClick()
            rtfViewer.Focus()
            e.Handled = True
        End If
    End Sub

    Private Sub FindToolStripButton_Click(sender As Object, e As EventArgs) Handles FindToolStripButton.Click
        Dim StartPosn As Integer

        If Not String.IsNullOrEmpty(FindToolStripTextBox.Text) Then
            StartPosn = rtfViewer.SelectionStart
            ' The search starts one past the current selection, so repeated finds advance; with
            ' the caret at 0 and nothing selected it starts at 0, so a match at the very start is
            ' still found.
            If StartPosn > 0 OrElse rtfViewer.SelectionLength > 0 Then StartPosn = StartPosn + 1
            If StartPosn >= rtfViewer.TextLength Then StartPosn = 0

            Dim FoundPosn As Integer = rtfViewer.Find(FindToolStripTextBox.Text, StartPosn, RichTextBoxFinds.None)
            ' A miss from a later start retries from 0. For example, in abcabc with the second abc
            ' selected, the search from 4 fails and the retry selects position 0.
            If FoundPosn = -1 AndAlso StartPosn <> 0 Then
                FoundPosn = rtfViewer.Find(FindToolStripTextBox.Text, 0, RichTextBoxFinds.None)
            End If

            If FoundPosn >= 0 Then
                rtfViewer.SelectionStart = FoundPosn
                rtfViewer.SelectionLength = FindToolStripTextBox.Text.Length
            Else
                gMsgBox.MessageBox.Show(My.Resources.VALUE_NOTHING_FOUND, My.AppInfo.AppTitle, gMsgBox.Buttons.OK, gMsgBox.InfoIcon.Information, gMsgBox.ButtonsLayout.Center)
            End If
        End If
    End Sub

    Public Sub New(ByVal SCLFilename As String, ByVal TheFormTitle As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_SCLFilename = SCLFilename
        Me.Text = TheFormTitle
        Me.Tag = m_SCLFilename

    End Sub

    Public Function PerformPreProcessing() As Boolean
        If File.Exists(m_SCLFilename) Then
            Me.Size = CType(MyParentControl, Form).ClientSize

            'Make a copy of the SCL file to the temporary directory
            m_TheTempFilename = System.IO.Path.GetTempFileName()
            ' GetTempFileName creates an empty .tmp file; that file is removed and only its unique
            ' name is reused, with an xml extension.
            File.Delete(m_TheTempFilename)
            m_TheTempFilename = System.IO.Path.ChangeExtension(m_TheTempFilename, "xml")
            File.Copy(m_SCLFilename, m_TheTempFilename, True)
            ' Clears attributes copied from the source, such as read-only, so the File.Delete in
            ' FormClosed can remove the copy.
            File.SetAttributes(m_TheTempFilename, IO.FileAttributes.Normal)
            rtfViewer.LoadFile(m_TheTempFilename, RichTextBoxStreamType.PlainText)
        End If
        ' Runs and returns True even when the file is missing, which leaves the viewer empty.
        rtfViewer.BackColor = SystemColors.Window
        Return True
    End Function

    Public Function GetFormText() As String
        Return Me.Text
    End Function

    Private ReadOnly Property MyParentControl() As IMainForm
        Get
            Return (IIf(Me.IsMdiChild, Me.MdiParent, Me.Parent))
        End Get
    End Property

End Class
