' Lets the user browse and maintain a schema bank held in one bank file under the Schemas folder
' beside the application, choosing the edition 1 or edition 2 bank by m_SelectedEdition. Load
' opens the bank, creating a blank one if it is missing, and FormClosing closes it, so every other
' member works on the open m_BankManager. Display_SCL_Bank_details rebuilds a three-level tree of
' root, version directories and files, and node selection drives the detail labels and which
' remove commands are enabled. Adding merges versions from another bank file or, in engineer mode,
' a folder of XSD files, removing deletes the selected tree path, and both then call ApplyChanges
' on the bank.
Imports SCLLib

Public Class frmManageSchema
    ''' <summary>
    ''' Node kinds are stored in each TreeNode's Tag and compared with Equals; NODE_ROOT is also the
    ''' key of the root node.
    ''' </summary>
    Private Const NODE_DIRECTORY As String = "DIR"
    Private Const NODE_FILE As String = "File"
    Private Const NODE_ROOT As String = "ROOT"
    ''' <summary>
    ''' Replaced on every rebuild; Remove_schema uses its text length to strip the root prefix from
    ''' a node's FullPath.
    ''' </summary>
    Private m_RootNode As TreeNode = Nothing
    ''' <summary>
    ''' Holds the designer text of lblTitle, captured at load, so Show_details_Nothing can restore
    ''' it.
    ''' </summary>
    Private m_No_details As String = String.Empty
    Private m_BankManager As cSchema = Nothing
    ''' <summary>
    ''' Read from the registry at the end of Load; it gates importing from a folder, removing single
    ''' files and the context menu on file nodes.
    ''' </summary>
    Private m_EngineerMode As Boolean = False
    ''' <summary>
    ''' A value of 1 selects SCL_Bank.bin and any other value selects SCL_Bank_Ed2.bin; it is read
    ''' at Load and when merging, so it has to be set before the form is shown.
    ''' </summary>
    Private m_SelectedEdition As UInteger = 2
    ''' <summary>
    ''' When True, the version named in My.Settings.SCL_SchemaVersion may be removed; when False,
    ''' removing it is refused.
    ''' </summary>
    Public m_VersionDropdown As Boolean = False

#Region "Form level events"
    ''' <summary>
    ''' The tree is filled before lblTitle is read, which works because Display_SCL_Bank_details
    ''' never changes the title.
    ''' </summary>
    Private Sub frmManageSchema_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim schema_path As String = System.IO.Path.Combine(Application.StartupPath, "Schemas")
        Dim schema_File As String = Nothing
        If (m_SelectedEdition = 1) Then
            schema_File = IO.Path.Combine(schema_path, "SCL_Bank.bin")
        Else
            schema_File = IO.Path.Combine(schema_path, "SCL_Bank_Ed2.bin") 'This is by default set to Ed2
        End If

        m_BankManager = New cSchema(schema_File)

        ' Creating a blank bank first means OpenBank always has a file to open on a first run.
        If Not m_BankManager.BankExists Then
            m_BankManager.CreateBlankBank()
        End If
        m_BankManager.OpenBank()
        Display_SCL_Bank_details(True)

        m_No_details = lblTitle.Text

        '' Apply the render handler for the Wizard look
        Wizard_ToolStrip.Renderer = New WizardRenderer

        'Set the application Title based on form type
        Dim FrmTitles As New cFormTitles("")
        Me.Text = FrmTitles.CompileFormTitle(cFormTitles.MyFormType.MANAGE_SCL_SCHEMA)
        ' Runs last so engineer mode can show the remove file link after the controls are set up.
        Configure_Engineer_mode()
    End Sub

    Private Sub frmManageSchema_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Pairs with OpenBank in Load and also runs when the form closes itself after an error.
        m_BankManager.CloseBank()
    End Sub

#End Region

#Region "Right hand task commands"
    Private Sub lnkLblAddSchema_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkLblAddSchema.LinkClicked
        Add_new_schema()
    End Sub

    Private Sub Remove_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkLblRemoveSchema.LinkClicked, lnkLblRemoveFile.LinkClicked
        RemoveSchemaCommend(sender)
    End Sub

    ''' <summary>
    ''' Link labels and context menu items share this routine, and the control name decides the
    ''' kind. A directory node supplies its own text as the version, while a file node supplies its
    ''' parent's text. For example, a file under the version equal to the current setting is refused
    ''' while m_VersionDropdown is False.
    ''' </summary>
    Private Sub RemoveSchemaCommend(sender As Object)
        Dim Str1 As String = ""
        Dim Schema As String = ""
        ' A selected node is assumed here, because SelectedNode and its Parent are dereferenced
        ' without a check.
        If TypeOf (sender) Is LinkLabel Then
            If (CType(sender, LinkLabel).Name = "lnkLblRemoveSchema") Then
                Str1 = " Schema Directory "
                Schema = tvSchemas.SelectedNode.Text
            Else 'Remove file link selected
                Str1 = " Schema File "
                Schema = tvSchemas.SelectedNode.Parent.Text
            End If
        ElseIf TypeOf (sender) Is ToolStripMenuItem Then
            If (CType(sender, ToolStripMenuItem).Name = "ctxRemoveSchema") Then
                Str1 = " Schema Directory "
                Schema = tvSchemas.SelectedNode.Text
            Else 'Remove file context item selected 
                Str1 = " Schema File "
                Schema = tvSchemas.SelectedNode.Parent.Text
            End If
        End If

        If Schema = My.Settings.SCL_SchemaVersion Then
            If Not m_VersionDropdown Then
                cApplicationMessageBox.Show("The action can't be completed because " & tvSchemas.SelectedNode.Text & Str1 & "is in use." & ControlChars.NewLine & _
                                          "Please close all files in IED Configurator.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        End If

        If cApplicationMessageBox.Show("Are you sure you want to Remove " & tvSchemas.SelectedNode.Text & Str1 & ".", _
                                       MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then

            Remove_schema()
            ' The tree is rebuilt with nothing selected after removal, so both links stay disabled
            ' until the next selection.
            If lnkLblRemoveSchema.Enabled Then
                lnkLblRemoveSchema.Enabled = False
            End If
            If lnkLblRemoveFile.Enabled Then
                lnkLblRemoveFile.Enabled = False
            End If
        End If
    End Sub

#End Region

#Region "Context menu commands"
    Private Sub ctxMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxMenu.Opening
        ' The menu is cancelled with no selection, or on a file node outside engineer mode;
        ' otherwise exactly one item matching the node kind is shown.
        If (tvSchemas.SelectedNode Is Nothing) OrElse (Not m_EngineerMode AndAlso tvSchemas.SelectedNode.Tag.Equals(NODE_FILE)) Then
            e.Cancel = True
            Exit Sub
        End If

        'Display the correct context menu based on the selected node
        ctxAddNewSchema.Visible = tvSchemas.SelectedNode.Tag.Equals(NODE_ROOT)
        ctxRemoveSchema.Visible = tvSchemas.SelectedNode.Tag.Equals(NODE_DIRECTORY)
        ctxRemoveFile.Visible = tvSchemas.SelectedNode.Tag.Equals(NODE_FILE)
    End Sub

    Private Sub ctxAddNewSchema_Click(sender As Object, e As EventArgs) Handles ctxAddNewSchema.Click
        Add_new_schema()
    End Sub

    Private Sub ctxRemove_XXXX_Click(sender As Object, e As EventArgs) Handles ctxRemoveSchema.Click, ctxRemoveFile.Click
        RemoveSchemaCommend(sender)
    End Sub

#End Region

#Region "Wizard tool item commands"
    Private Sub Select_ToolStripButton_Click(sender As Object, e As EventArgs) Handles Select_ToolStripButton.Click
        ' Closing the form raises FormClosing, which closes the bank.
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
#End Region

#Region "Display data and details"
    Private Sub Show_details_Nothing()
        lblTitle.Text = m_No_details
        ' Italic marks the placeholder state, while the other detail views use bold.
        lblTitle.Font = New Font(lblTitle.Font, FontStyle.Italic)
        lblDetails1.Visible = False
        lblDetails2.Visible = False
        lblDetails3.Visible = False
    End Sub

    Private Sub Show_details_summary()
        lblTitle.Text = "Schemas"
        lblTitle.Font = New Font(lblTitle.Font, FontStyle.Bold)

        lblDetails1.Text = "Installed: " & m_BankManager.SchemaVersions.Length
        lblDetails1.Visible = True
        lblDetails2.Text = "Latest Version: " & m_BankManager.LatestSchemaVersion
        lblDetails2.Visible = True
        lblDetails3.Visible = False
    End Sub

    Private Sub Show_details_Folder(ByVal Folder As String)
        lblTitle.Text = Folder & " Schema"
        lblTitle.Font = New Font(lblTitle.Font, FontStyle.Bold)

        lblDetails1.Text = Folder
        lblDetails1.Visible = True
        lblDetails2.Text = "Schema Files: " & m_BankManager.SchemaFiles(Folder).Length.ToString
        lblDetails2.Visible = True
        ' The size and file count come from the bank for the version name shown on the directory
        ' node.
        lblDetails3.Text = "Total Size: " & m_BankManager.SchemaSize(Folder).ToString & " bytes"
        lblDetails3.Visible = True
    End Sub

    Private Sub Show_details_File(ByVal Containing_folder As String, ByVal File As String)
        ' Builds the key of the file inside the bank as the version, then the separator, then the
        ' file name, for example version V and file F give V\F.
        Dim File_path As String = IO.Path.Combine(Containing_folder, File)

        lblTitle.Text = Containing_folder & " Schema"
        lblTitle.Font = New Font(lblTitle.Font, FontStyle.Bold)

        lblDetails1.Text = File
        lblDetails1.Visible = True
        If m_BankManager.FileEntryDetails(File_path) IsNot Nothing Then

            ' The date is always shown day/month/year, whatever the user's culture.
            lblDetails2.Text = "Last modification: " & m_BankManager.FileEntryDetails(File_path).DateTime.ToString("dd/MM/yyyy")
            lblDetails2.Visible = True
            lblDetails3.Text = "Size: " & m_BankManager.FileEntryDetails(File_path).Size.ToString & " bytes"
            lblDetails3.Visible = True
        End If
    End Sub
#End Region

#Region "Schema maintenance and details"
    ''' <summary>
    ''' In engineer mode, Yes imports a folder and No merges a bank file. ApplyChanges runs
    ''' afterwards even if the user cancelled the dialog, and any failure there reports the error
    ''' and closes the form.
    ''' </summary>
    Private Sub Add_new_schema()

        If m_EngineerMode Then
            'engineer mode
            If cApplicationMessageBox.Show("Add schema from directory containing *.XSD files? (Answering NO will add schema from another SCL Bank file)", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Add_new_schema_Engineer()
            Else
                Add_new_schema_Normal()
            End If
        Else
            'Normal mode
            Add_new_schema_Normal()
        End If

        Try
            m_BankManager.ApplyChanges()
        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Each version in the chosen bank that is not yet installed goes through four steps. It is
    ''' extracted into a temporary folder named after it inside Schemas, added to the open bank and
    ''' shown in the tree, and then the folder is deleted. Versions that are already installed are
    ''' collected and reported at the end rather than overwritten.
    ''' </summary>
    Private Sub Add_new_schema_Normal()

        Dim User_file_select As New OpenFileDialog

        With User_file_select
            .Filter = My.Resources.FILETYPE_BIN & " (*.BIN)|*.bin" & "|" & My.Resources.FILETYPE_ALL_FILES & " (*.*)|*.*"
            .DefaultExt = "bin"
            .CheckFileExists = True
        End With
        If User_file_select.ShowDialog() <> DialogResult.OK Then Exit Sub

        Dim selected_file As String = User_file_select.FileName
        If String.IsNullOrEmpty(selected_file) Then Exit Sub

        Dim Scl_bank_path As String = System.IO.Path.Combine(Application.StartupPath, "Schemas")

        ' Rebuilds the same bank path as Load so that merging the open bank into itself can be
        ' refused.
        Dim scl_bank As String = IO.Path.Combine(Scl_bank_path, If(m_SelectedEdition = 1, "SCL_Bank.bin", "SCL_Bank_Ed2.bin"))
        ' The chosen file is compared with the open bank file in the Schemas folder as a path string,
        ' ignoring case.
        If scl_bank.ToUpper.Equals(selected_file.ToUpper) Then
            cApplicationMessageBox.Show(My.Resources.ERROR_FATAL_CANT_MERGE_SCL_BANK, MessageBoxButtons.OK, MessageBoxIcon.Warning) 'Cant merge with SCL_BANK
            Exit Sub
        End If

        'Pass faulty schemas to user
        Dim MergeFailed As New ArrayList

        Dim Temp_dest As String = Nothing
        ' Any exception ends the merge with an error message and removes its temp folder; versions
        ' added before it stay in the bank, and the failures collected so far are still listed below.
        Try
            'Open chosen file and inspect for new schemas
            Dim Temp_Bank As New cSchema(selected_file)
            Temp_Bank.OpenBank()
            Try
                For Each Schema In Temp_Bank.SchemaVersions
                    'Check the selected file against the SCL Bank to see if the same schema version is installed, if not install otherwise pass error
                    If Not m_BankManager.SchemaExists(Schema) Then
                        Temp_dest = IO.Path.Combine(Scl_bank_path, Schema)
                        ' MkDir throws if a folder of that name already exists; the Catch below
                        ' handles it.
                        MkDir(Temp_dest)
                        Temp_Bank.Extract(Schema, Temp_dest)
                        m_BankManager.AddToBank(Temp_dest)
                        ' The tree is refreshed after each version, so the ones added before a
                        ' failure are already shown.
                        Display_SCL_Bank_details(True)
                        My.Computer.FileSystem.DeleteDirectory(Temp_dest, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    Else
                        'Add to bad SCL Bank merge list
                        MergeFailed.Add(Schema)
                    End If
                Next
            Finally
                ' The chosen bank is closed whether the loop finishes or throws.
                Temp_Bank.CloseBank()
            End Try

        Catch ex As Exception
            ' Only the folder of the version being processed can remain, because earlier folders
            ' were deleted inside the loop.
            If Not String.IsNullOrEmpty(Temp_dest) AndAlso IO.Directory.Exists(Temp_dest) Then
                My.Computer.FileSystem.DeleteDirectory(Temp_dest, FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            cApplicationMessageBox.Show(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        'Display any bad merges to the user
        If MergeFailed.Count > 0 Then
            ' The message is the resource header followed by each skipped version on its own
            ' tab-indented line.
            Dim TempStr As String = My.Resources.MSGBOX_DIDNT_MERGE_SCL_BANK
            For Each Item As String In MergeFailed
                TempStr = TempStr & ControlChars.NewLine & vbTab & Item
            Next
            cApplicationMessageBox.Show(TempStr, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' The folder's last path segment is the version name. It must pass IsSchemaVersionValid,
    ''' contain at least one .xsd file and not be installed yet. The folder is then added in place,
    ''' and ApplyChanges is left to the caller, Add_new_schema.
    ''' </summary>
    Private Sub Add_new_schema_Engineer()
        ' Browse for schema directory and add to SCL Bank
        Dim User_dir_select As New FolderBrowserDialog

        With User_dir_select
            .Description = My.Resources.DIALOG_BROWSE_SCHEMA
            .RootFolder = Environment.SpecialFolder.Desktop
            .ShowNewFolderButton = False
        End With
        If User_dir_select.ShowDialog() <> DialogResult.OK Then Exit Sub

        Dim selected_path As String = User_dir_select.SelectedPath

        ' Check that the directory name is a valid schema version
        If (Not m_BankManager.IsSchemaVersionValid(System.IO.Path.GetFileName(selected_path))) Then
            cApplicationMessageBox.Show(My.Resources.ERROR_BAD_SCHEMA_DIR_NAME, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Check that the folder selected contains SCL Schema files (assume .xsd)
        If String.IsNullOrEmpty(Dir(IO.Path.Combine(selected_path, "*.xsd"))) Then
            cApplicationMessageBox.Show(My.Resources.ERROR_NO_SCHEMA_FILES_FOUND, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Check that schema is not already installed in the SCL Bank
        If m_BankManager.SchemaExists(System.IO.Path.GetFileName(selected_path)) Then
            cApplicationMessageBox.Show(My.Resources.ERROR_SCHEMA_ALREADY_INSTALLED, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        m_BankManager.AddToBank(selected_path)
        Display_SCL_Bank_details(True)
        Show_details_Nothing()
    End Sub

    Private Sub Remove_schema()

        ' Remove schema Directory
        Try
            ' The root text and separator are stripped from FullPath. For example, with separator
            ' \, SCL Schemas\V\F becomes V\F for a file and SCL Schemas\V becomes V for a
            ' directory. The separator is passed so the bank can split the path.
            m_BankManager.DeleteFromBank(tvSchemas.SelectedNode.FullPath.Remove(0, m_RootNode.Text.Length + tvSchemas.PathSeparator.Length), tvSchemas.PathSeparator)
            m_BankManager.ApplyChanges()
            Display_SCL_Bank_details(True)
            Show_details_Nothing()
        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Texts of expanded nodes are recorded before clearing and expanded again after the rebuild,
    ''' so matching is by text and not by position. Every call here passes True; False would add the
    ''' versions again under the existing root.
    ''' </summary>
    Private Sub Display_SCL_Bank_details(ByVal Clear_existing As Boolean)
        Dim Expanded_nodes As New ArrayList
        Find_Expanded_TreeNodes(Expanded_nodes, tvSchemas.Nodes)

        Dim Root_Image As Integer = Get_Image_index(NODE_ROOT)
        Dim Dir_Image As Integer = Get_Image_index(NODE_DIRECTORY)
        Dim File_Image As Integer = Get_Image_index(NODE_FILE)

        If Clear_existing Then
            tvSchemas.Nodes.Clear()
            m_RootNode = tvSchemas.Nodes.Add(NODE_ROOT, "SCL Schemas", Root_Image, Root_Image)
            m_RootNode.Tag = NODE_ROOT
        End If

        For Each Schema_dir As String In m_BankManager.SchemaVersions
            ' Version nodes get an empty key and are found by their text only.
            Dim New_node As TreeNode = m_RootNode.Nodes.Add("", Schema_dir, Dir_Image, Dir_Image)
            New_node.Tag = NODE_DIRECTORY
            For Each File As String In m_BankManager.SchemaFiles(Schema_dir)
                ' Only the file name part is shown, so the file node's text and its parent's text
                ' together form the key used elsewhere.
                Dim New_file_node As TreeNode = New_node.Nodes.Add("", System.IO.Path.GetFileName(File), File_Image, File_Image)
                New_file_node.Tag = NODE_FILE
            Next
        Next

        For Each Name As String In Expanded_nodes
            Find_and_expand_TreeNode(Name, tvSchemas.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Checks only the direct children of the given collection and returns the first case-sensitive
    ''' match, or Nothing.
    ''' </summary>
    Private Function Find_dir_TreeNode(ByVal Directory As String, ByVal Nodes As TreeNodeCollection) As TreeNode
        For Each Item As TreeNode In Nodes
            If Item.Text.Equals(Directory) Then
                Return Item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The walk is depth first and visits the children of collapsed nodes too, so expanded nodes
    ''' under a collapsed parent are also remembered.
    ''' </summary>
    Private Sub Find_Expanded_TreeNodes(ByRef List As ArrayList, ByRef Parent As TreeNodeCollection)
        For Each Item As TreeNode In Parent
            If Item.IsExpanded Then List.Add(Item.Text)
            If Item.Nodes.Count > 0 Then Find_Expanded_TreeNodes(List, Item.Nodes)
        Next

    End Sub

    Private Sub Find_and_expand_TreeNode(ByVal Name As String, ByVal Parent As TreeNodeCollection)
        For Each Item As TreeNode In Parent
            If Item.Text.Equals(Name) Then
                Item.Expand()
                Exit Sub
            End If
            If Item.Nodes.Count > 0 Then Find_and_expand_TreeNode(Name, Item.Nodes)
        Next
    End Sub

    ''' <summary>
    ''' Returns -1 for an unknown node type, and IndexOfKey also gives -1 when the key is missing
    ''' from imgIcons.
    ''' </summary>
    Private Function Get_Image_index(ByVal NodeType As String) As Integer
        If NodeType.Equals(NODE_ROOT) Then
            Return imgIcons.Images.IndexOfKey("Schema_Bank")
        ElseIf NodeType.Equals(NODE_DIRECTORY) Then
            Return imgIcons.Images.IndexOfKey("Schema_Set")
        ElseIf NodeType.Equals(NODE_FILE) Then
            Return imgIcons.Images.IndexOfKey("Schema_File")
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' This only ever shows the link; hiding it outside engineer mode is done by the group box
    ''' handler.
    ''' </summary>
    Private Sub Configure_Engineer_mode()
        'Check for engineer mode
        Dim cfreg As New cRegistryData
        m_EngineerMode = cfreg.Engineer_mode

        If m_EngineerMode Then
            lnkLblRemoveFile.Visible = True
        End If
    End Sub
#End Region

#Region "Interfaces"

    ' Provide an interface to set the edition of the selected IED 
    Public Sub SetSelectedIECEdition(ByVal Ed As Integer)
        ' Takes effect only if called before Load, since the bank file is chosen and opened there.
        m_SelectedEdition = Ed
    End Sub

#End Region


    ' Renders the wizard tool strip background and button borders
    Friend Class WizardRenderer
        Inherits ToolStripProfessionalRenderer

        Public Sub New()
            'No implementation as yet
        End Sub

        Protected Overrides Sub Initialize(ByVal ts As ToolStrip)
            MyBase.Initialize(ts)
        End Sub

        '''  Provides the base look for the tool strip
        Protected Overrides Sub OnRenderToolStripBackground(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
            MyBase.OnRenderToolStripBackground(e)
            ' A 90-degree angle gives a top-to-bottom gradient sized to the whole strip and
            ' painted only into the affected bounds.
            Using brush As New Drawing2D.LinearGradientBrush(e.ToolStrip.ClientRectangle, _
                                        ProfessionalColors.ToolStripGradientBegin, _
                                        ProfessionalColors.ToolStripGradientEnd, 90, True)
                e.Graphics.FillRectangle(brush, e.AffectedBounds)
            End Using
        End Sub

        ''''' This Override so that the buttons don't have rounded borders
        Protected Overrides Sub OnRenderButtonBackground(ByVal e As ToolStripItemRenderEventArgs)
            MyBase.OnRenderButtonBackground(e)
            Dim g As Graphics = e.Graphics
            Dim button As ToolStripButton = CType(e.Item, ToolStripButton)

            Dim r As Integer = 1
            'Modify the rectangle itself
            Dim r2 As New Rectangle(0, 0, (e.Item.Width - 1) * r, (e.Item.Height - 1) * r)

            Using p As Pen = New Pen(ProfessionalColors.ToolStripBorder)
                If Not p Is Nothing Then
                    g.DrawRectangle(p, r2)
                End If
            End Using

        End Sub
    End Class

    ' Show the remove file link only in engineer mode
    Private Sub GCollapsableGroupBox1_GroupBoxExpanded(ByVal sender As gCollapsableGroupBox.gCollapsableGroupBox, ByVal Resize_reqd As Boolean) Handles GCollapsableGroupBox1.GroupBoxExpanded
        ' Visibility is reapplied each time the group box expands, following engineer mode.
        If m_EngineerMode Then
            lnkLblRemoveFile.Visible = True
        Else
            lnkLblRemoveFile.Visible = False
        End If
    End Sub

#Region "Tree node selection"
    Private Sub tvSchemas_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvSchemas.AfterSelect
        tvSchema_NodeSelection(e.Node)
    End Sub

    Private Sub tvSchemas_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles tvSchemas.NodeMouseClick
        tvSchema_NodeSelection(e.Node)
    End Sub

    ''' <summary>
    ''' Both AfterSelect and NodeMouseClick route here, and assigning SelectedNode makes a
    ''' right-clicked node the selection. Without that, the context menu would act on the previously
    ''' selected node. The remove links are enabled by node kind, the file link only in engineer
    ''' mode.
    ''' </summary>
    Private Sub tvSchema_NodeSelection(ByRef Node As TreeNode)

        lnkLblRemoveSchema.Enabled = (Node.Tag.Equals(NODE_DIRECTORY))
        tvSchemas.SelectedNode = Node
        If m_EngineerMode Then
            lnkLblRemoveFile.Enabled = (Node.Tag.Equals(NODE_FILE))
        End If

        If Node.Tag.Equals(NODE_ROOT) Then
            Show_details_summary()
        ElseIf Node.Tag.Equals(NODE_DIRECTORY) Then
            Show_details_Folder(Node.Text)
        ElseIf Node.Tag.Equals(NODE_FILE) Then
            ' A file node's parent text is its version name, which is used as the containing
            ' folder for the details.
            Show_details_File(Node.Parent.Text, Node.Text)
        Else
            Show_details_Nothing()
        End If
    End Sub
#End Region

End Class
