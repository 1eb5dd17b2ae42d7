Imports MyControlLib.NumericUpDown
Imports IEC61850_IED_Configurator.IEDBrowser
Imports IEDCommon


Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

#Region "Global variables"

    Private WithEvents m_Save As cSaveConfiguration

#End Region
    Public Property SourceFilename() As String
        Get
            Return m_SourceFilename
        End Get
        Set(ByVal Value As String)
            m_SourceFilename = Value
        End Set
    End Property

    Public ReadOnly Property Associated_ICD_file() As String
        Get
            Return m_Associated_ICD_file
        End Get
    End Property

#Region "MCLEditor generic"
    ''' <summary>
    ''' The toolstrip and menu are merged into the parent's while this form is active and reverted
    ''' on Deactivate. Errors in either step are ignored.
    ''' </summary>
    Private Sub MCLEditor_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        Try
            Suspend_Layout(Me)
            ToolStripManager.Merge(tbrToolBar, MyParentControl.TheToolStrip).ToString()
            ToolStripManager.Merge(mnuMain, MyParentControl.TheMenuStrip).ToString()
            Icon = MyParentControl.TheIcon
            Resume_Layout(Me)
        Catch
        End Try
    End Sub

    Private Sub MCLEditor_Deactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
        Try
            ToolStripManager.RevertMerge(MyParentControl.TheToolStrip)
            ToolStripManager.RevertMerge(MyParentControl.TheMenuStrip)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Layout stays suspended for the whole drag. ResizeEnd resizes the controls once and then
    ''' resumes layout.
    ''' </summary>
    Private Sub frmMCLEditor_ResizeBegin(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeBegin
        Suspend_Layout(Me)
    End Sub

    Private Sub frmMCLEditor_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveDefaultLookAndFeel()
        Resize_Controls()
        Resume_Layout(Me)
    End Sub

    Private Sub MCLEditor_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' An MDI parent of type frmMain can veto the close before any save prompt appears.
        If Me.MdiParent IsNot Nothing _
          AndAlso Me.MdiParent Is frmMain Then
            If Not DirectCast(Me.MdiParent, frmMain).CanClose Then
                e.Cancel = True
                Exit Sub
            End If
        End If

        Try
            If GetDataChangeMarkerState() Then
                Dim Response As DialogResult = cApplicationMessageBox.Show(String.Format("{0} '{1}'?", My.Resources.MSGBOX_SAVE_CHANGES, GetFormText()), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If Response = Windows.Forms.DialogResult.Yes Then
                    ' Save and close
                    If Not PrevalidateCommunication(True) Then
                        e.Cancel = True
                    Else
                        UpdateMCL_Manager()
                        Dim TempSFName As String = m_SavedFilename
                        Dim SaveDirPath As String = String.Empty
                        If m_MCLDataScratchPad.IEC_Ed <> SCLLib.IEC_Edition.Edition_1 Then
                            ' The comparison is case-insensitive, so an IED named "template" in
                            ' any casing cannot be saved. When closing, the close is cancelled so
                            ' the unsaved changes are kept.
                            If m_MCLDataScratchPad.IEDDetails.IEDName.ToUpper() = "TEMPLATE" Then
                                cApplicationMessageBox.Show(My.Resources.MSGBOX_NOSAVE_AS_IEDNAME_TEMPLATE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                e.Cancel = True
                                Exit Sub
                            End If

                            ' When both a saved and a source filename exist, the save goes back to
                            ' the source filename. The previously saved path is kept so that its
                            ' whole folder can be deleted once the save succeeds.
                            If Not String.IsNullOrEmpty(m_SavedFilename) AndAlso Not String.IsNullOrEmpty(m_SourceFilename) Then
                                SaveDirPath = m_SavedFilename
                                m_SavedFilename = m_SourceFilename
                                m_SourceFilename = String.Empty
                                TempSFName = m_SavedFilename
                            End If
                            ' When the device supports VLANs and VLANs are configured, the
                            ' communications data is cleared before saving. This happens only for
                            ' editions other than Ed1.
                            If m_MCLDataScratchPad.IEDDetails.VLANSupport AndAlso m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigured Then
                                ClearCommunicationsData()
                            End If
                        End If
                        Dim SaveCmd As New cSaveConfiguration(MyParentControl, TempSFName, cSaveConfiguration.SAVEACTION.SAVE, m_MCLDataScratchPad, m_IED, MyParentControl.TheRecentFileList, My.Resources.VALUE_SAVE & " " & "'" & Me.Text & "' " & My.Resources.VALUE_AS_DOTS, m_Associated_ICD_file)
                        SaveCmd.Execute()
                        ' An empty SavedFilename means the save did not complete. The change
                        ' marker then stays set and the close is cancelled.
                        If Not String.IsNullOrEmpty(SaveCmd.SavedFilename) Then
                            SetDataChangeMarkerState(False)
                            m_SavedFilename = SaveCmd.SavedFilename
                            Me.Text = SaveCmd.ShortSavedFilename
                            If Not String.IsNullOrEmpty(SaveDirPath) Then
                                ' This deletes the entire folder containing the earlier saved
                                ' file, recursively, and only after the save reported a filename.
                                System.IO.Directory.Delete(IO.Path.GetDirectoryName(SaveDirPath), True)
                            End If
                        Else
                            e.Cancel = True
                        End If
                    End If
                ElseIf Response = Windows.Forms.DialogResult.Cancel Then
                    ' Cancel the close
                    e.Cancel = True
                ElseIf Response = Windows.Forms.DialogResult.No Then
                    ' Close without saving
                    m_bSaveCancelled = True
                End If
            End If
            ' Panel cleanup and saving settings happen only if the close was not cancelled above.
            If Not e.Cancel Then
                Suspend_Layout(Me)
                ' The blank panel is selected and pending messages are processed before the other
                ' panels are removed and disposed.
                _PanelManager.SelectedPanel = gmpBlank
                Windows.Forms.Application.DoEvents()
                SaveDefaultLookAndFeel()
                ' Removing at once the managed panels is currently not feasible. The
                ' reason is that the code refuses to remove a panel unless it is not
                ' the last one
                For Each mngdPanel As gPanelManager.Controls.gManagedPanel In _PanelManager.ManagedPanels
                    If Not mngdPanel.Name.Equals(gmpBlank.Name) Then
                        _PanelManager.ManagedPanels.Remove(mngdPanel)
                        mngdPanel.Dispose()
                    End If
                Next
                My.Settings.Save()
            End If
        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub MCLEditor_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Update_MCL_Summary(tvPages.SelectedNode)
        Register_help_provider_for_cfg_pages()
        Resize_Controls()
        ' After showing, the browser node named after the IED is selected, if one is found.
        Dim Browser_node As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, m_IED.IEDName, True)
        If Browser_node IsNot Nothing Then
            tvPages.SelectedNode = Browser_node
        End If

        'MouseEnter/Leave doesn't work in numericcontrolbase, gives back control that is inside (updown), find it
        AddHandler numMeas_Deadband.Controls(1).MouseEnter, AddressOf Deadband_MouseEnter
        AddHandler numMeas_Deadband.Controls(1).MouseLeave, AddressOf AnyControl_MouseLeave
    End Sub
#End Region

#Region "IEDBrowser treeview"
    ''' <summary>
    ''' This handler serves both BeforeExpand and BeforeCollapse. Invalid communication data on the
    ''' current page blocks either one.
    ''' </summary>
    Private Sub tvPages_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tvPages.BeforeExpand, tvPages.BeforeCollapse
        If Not PrevalidateCommunication(False) Then
            e.Cancel = True
            Exit Sub
        Else
            ' Expanding or collapsing a node also selects it. The selection comes from code, so
            ' BeforeSelect does not prevalidate again.
            tvPages.SelectedNode = e.Node
        End If
    End Sub

    Private Sub tvPages_BeforeSelect(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tvPages.BeforeSelect
        ' Code that sets SelectedNode raises this with Action Unknown. That path skips
        ' prevalidation because the callers have already validated, but it still loads the page.
        If e.Action = TreeViewAction.ByKeyboard _
           Or e.Action = TreeViewAction.ByMouse _
           Or e.Action = TreeViewAction.Unknown Then
            If e.Action <> TreeViewAction.Unknown Then
                If Not PrevalidateCommunication(False) Then
                    e.Cancel = True
                End If
            End If
            If Not e.Cancel Then
                ' The change marker is blocked while page data is written back and reloaded, so
                ' filling the controls for the new node is not counted as a user edit.
                m_BlockChangeMarker = True
                ' At BeforeSelect, SelectedNode is still the page being left. Its edits must be
                ' written back before the new node is read, or they are lost.
                Update_MCL_Component_data(tvPages.SelectedNode)
                Read_MCL_Component_data(e.Node)
                Handle_Browser_treeview_CtxMenu(e.Node)
                _PanelManager.SelectedPanel = e.Node.Tag
                m_BlockChangeMarker = False
            End If
        End If
    End Sub

    Private Sub tvPages_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles tvPages.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Force processing the checkbox actions if any
            If PrevalidateCommunication(False) Then
                ' A right-click selects the node under the cursor only when the current page's
                ' communication data prevalidates.
                Dim node As TreeNode = tvPages.GetNodeAt(e.Location)
                If node IsNot Nothing Then
                    tvPages.SelectedNode = node
                End If
            End If
        End If
    End Sub

    Private Sub tvPages_BeforeCheck(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles tvPages.BeforeCheck
        If e.Action <> TreeViewAction.Unknown Then
            ' Checkbox toggles are never applied directly. A click on a checkbox only selects that
            ' node, and only if the current page is not Communications or its data prevalidates.
            e.Cancel = True
            If tvPages.SelectedNode.Tag IsNot gmpCommunications OrElse PrevalidateCommunication(False) Then
                tvPages.SelectedNode = e.Node
            End If
        End If
    End Sub

    Private Sub tvPages_DrawNode(ByVal sender As Object, ByVal e As DrawTreeNodeEventArgs) Handles tvPages.DrawNode
        If e.Node.Level = 0 Then
            Draw_tvPage_item(e, ProfessionalColors.ButtonSelectedGradientMiddle, ProfessionalColors.SeparatorDark, ProfessionalColors.MenuItemSelectedGradientBegin, ProfessionalColors.MenuItemSelectedGradientEnd, ProfessionalColors.ToolStripBorder)
        ElseIf e.Node.Level = 1 Then
            Draw_tvPage_item(e, ProfessionalColors.SeparatorLight, ProfessionalColors.SeparatorDark, ProfessionalColors.ToolStripContentPanelGradientBegin, ProfessionalColors.ToolStripContentPanelGradientEnd, ProfessionalColors.ToolStripBorder)
        Else
            Draw_tvPage_item(e, ProfessionalColors.SeparatorLight, ProfessionalColors.SeparatorDark, SystemColors.Window, SystemColors.Window, SystemColors.Window)
        End If
    End Sub

    Private Sub Draw_tvPage_item(ByRef e As DrawTreeNodeEventArgs, ByVal Selected_fill As Color, ByVal Selected_border As Color, ByVal Normal_fill1 As Color, ByVal Normal_fill2 As Color, ByVal Normal_border As Color)
        ' Nodes with empty bounds or that are not visible fall back to default drawing.
        If e.Bounds.IsEmpty OrElse Not e.Node.IsVisible Then
            e.DrawDefault = True
            Exit Sub
        End If

        Try
            ' The rectangle is inset one pixel at the top and three in height so the border and
            ' bottom line stay inside the node's bounds.
            Dim ItemRect As Rectangle = New Rectangle(e.Bounds.X, e.Bounds.Y + 1, e.Bounds.Width - 1, e.Bounds.Height - 3)
            ' The indent grows with depth. For example, Indent 19 at level 2 gives 19*2+5 = 43
            ' pixels.
            Dim Xpoint As Integer = e.Node.TreeView.Indent * e.Node.Level + 5
            If Xpoint < 5 Then Xpoint = 10
            ' Nodes at level 2 and deeper shift 32 pixels instead of 16, leaving room for the
            ' check image drawn at Xpoint+12.
            Dim rectOff As Integer = CInt(IIf(e.Node.Level < 2, 16, 32))

            If (e.State And TreeNodeStates.Marked) = TreeNodeStates.Marked _
               OrElse (e.State And TreeNodeStates.Selected) = TreeNodeStates.Selected Then
                Dim br As New SolidBrush(Selected_fill)
                Dim p As New Pen(Selected_border)
                e.Graphics.FillRectangle(br, ItemRect)
                e.Graphics.DrawRectangle(p, ItemRect)
                br.Dispose()
                p.Dispose()
            Else
                ' The gradient spans the full e.Bounds while only ItemRect is filled.
                Dim br As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(e.Bounds, Normal_fill1, Normal_fill2, Drawing2D.LinearGradientMode.Vertical)
                Dim p As New Pen(Normal_border)
                e.Graphics.FillRectangle(br, ItemRect)
                e.Graphics.DrawLine(p, 0, ItemRect.Bottom, ItemRect.Width, ItemRect.Bottom)
                br.Dispose()
                p.Dispose()
            End If

            If e.Node.Nodes.Count > 0 Then
                Dim txtPlusMinus As String = CStr(IIf(e.Node.IsExpanded, "-", "+"))
                Dim fWriteFont As Font = New Font(tvPages.Font, FontStyle.Regular)
                Dim Plus_minus_height As Integer = CInt(e.Graphics.MeasureString(txtPlusMinus, fWriteFont, ItemRect.Width).Height)
                ' This centres the text vertically. For example, a height of 20 with a glyph
                ' height of 13 gives Top+10-6 = Top+4.
                Dim WritePoint As Point = New Point(ItemRect.Left + Xpoint, CInt(ItemRect.Top + ItemRect.Height \ 2 - Plus_minus_height \ 2))
                e.Graphics.DrawString(txtPlusMinus, fWriteFont, SystemBrushes.ControlText, WritePoint)
                fWriteFont.Dispose()
            End If

            ' The check image is drawn only for checked leaf nodes below level 1, and only when
            ' the tree has a StateImageList. The image itself comes from imgBrowser_State index 1.
            If e.Node.Checked AndAlso e.Node.Level > 1 AndAlso e.Node.Nodes.Count = 0 AndAlso e.Node.TreeView.StateImageList IsNot Nothing Then
                Dim Checked_img As Bitmap = New Bitmap(imgBrowser_State.Images(1))
                ' White pixels become transparent so the row's background shows through the check
                ' image.
                Checked_img.MakeTransparent(System.Drawing.Color.White)
                e.Graphics.DrawImage(Checked_img, New Rectangle(ItemRect.Left + Xpoint + 12, CInt(ItemRect.Top + ItemRect.Height \ 2 - Checked_img.Height \ 2), Checked_img.Width, Checked_img.Height))
                Checked_img.Dispose()
            End If

            ItemRect.Offset(rectOff, 2)

            Dim imgWidth As Integer = 0
            If e.Node.TreeView.ImageList IsNot Nothing Then
                Dim img As Image = e.Node.TreeView.ImageList.Images(e.Node.ImageIndex)
                e.Graphics.DrawImage(img, New Rectangle(ItemRect.Left + Xpoint, ItemRect.Top, img.Width, img.Height))
                imgWidth = img.Width
            End If

            If Not String.IsNullOrEmpty(e.Node.Text) Then
                ItemRect.Offset(3, 0)
                Dim textFont As Font = tvPages.Font
                Dim textHeight As Integer = CInt(e.Graphics.MeasureString(e.Node.Text, textFont, ItemRect.Width).Height)
                Dim WritePoint As Point = New Point(ItemRect.Left + Xpoint + imgWidth, CInt(ItemRect.Top + ItemRect.Height \ 2 - textHeight \ 2))
                e.Graphics.DrawString(e.Node.Text, textFont, SystemBrushes.ControlText, WritePoint)
            End If
        Catch ex As Exception
            ' Any drawing failure falls back to the default node drawing.
            e.DrawDefault = True
        End Try
    End Sub
#End Region

#Region "File Menu & Toolbar - Close/Save/SaveAs"
    Private Sub mnuMain_File_Close_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuMain_File_Close.Click, tbrToolBar_Close.Click
        Close()
    End Sub

#End Region

    Private Sub mnuMain_Device_Download_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuMain_Device_Download.Click, tbrToolBar_Download.Click, Download_IEDMenuStrip.Click
        Try
            Dim IEDValErrorCount As Integer = 0
            Dim IEDValWarningCount As Integer = 0
            Dim IEDValInfoCount As Integer = 0
            Dim DwnConf As cDownloadConfiguration = Nothing

            If PrevalidateCommunication(True) Then
                UpdateMCL_Manager()
            Else
                Exit Sub
            End If
            ' Edition 1 downloads from the data in memory. Other editions download from the saved
            ' file, which is also the file that gets schema-validated.
            If My.Settings.IEC_Edition = 1.0 Then
                If Not AutomaticSaveEd1() Then
                    cApplicationMessageBox.Show(My.Resources.ERROR_CONF_NOT_SAVED & " - " _
                                            & My.Resources.ERROR_DWNL_ABORTED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                DwnConf = New cDownloadConfiguration(MyParentControl, m_MCLDataScratchPad, m_IED)
            Else
                If Not AutomaticSaveEd2() Then
                    cApplicationMessageBox.Show(My.Resources.ERROR_CONF_NOT_SAVED & " - " _
                                            & My.Resources.ERROR_DWNL_ABORTED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                DwnConf = New cDownloadConfiguration(MyParentControl, m_SavedFilename, m_MCLDataScratchPad, m_IED)
            End If

            ' If a download is already in progress, neither validation nor a new download runs.
            If Not DwnConf.InProgress Then
                If m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_1 Then
                    Dim QuickValidation As New cMCLValidation()
                    ' Validate using the same code as the Custom Validation Module
                    QuickValidation.PerformQuickValidation(m_IED, m_Source_SCL_filename, m_MCLDataScratchPad, IEDValErrorCount, IEDValWarningCount, IEDValInfoCount)
                    m_CusValidated = True
                    ' Custom validation errors stop the download only when the warn-on-errors
                    ' setting is on. Otherwise the download goes ahead despite the errors.
                    If (IEDValErrorCount > 0) Then
                        If My.Settings.MCLEditor_Warn_on_errors_on_download Then
                            cApplicationMessageBox.Show(My.Resources.ERROR_VALIDATION_ERROR _
                                  .Replace("%NUM%", IEDValErrorCount.ToString()) _
                                  .Replace("%VAL%", My.Resources.VALUE_CUSTOM_VAL) & vbCrLf _
                                  & My.Resources.ERROR_DWNL_ABORTED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    End If
                Else
                    ' The schema check reads the file on disk, not the data in memory, which is
                    ' why the automatic save has to run first.
                    Dim XSDValidate As New cOpenFile.cValidate_schema(m_SavedFilename)
                    XSDValidate.Execute()
                    If XSDValidate.Is_valid_against_schema Then
                        ' Do not provide for the case where the latest schema update has remove an element/attribute on which
                        ' a custom validation error was previous in place
                        If Not m_CusValidated Then
                            ctlValidation.Validate_MCL(m_IED, m_MCLDataScratchPad, m_SavedFilename)
                            m_CusValidated = True
                        End If
                        If CheckConfForCusValErr() Then
                            cApplicationMessageBox.Show(My.Resources.ERROR_VALIDATION_ERROR _
                                                        .Replace("%NUM%", ctlValidation.ValErrCount.ToString) _
                                                        .Replace("%VAL%", My.Resources.VALUE_CUSTOM_VAL) & vbCrLf _
                                                        & My.Resources.ERROR_DWNL_ABORTED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Exit Sub
                        End If
                    Else
                        cApplicationMessageBox.Show(My.Resources.ERROR_VALIDATION_ERROR _
                                                        .Replace("%NUM%", 1) _
                                                        .Replace("%VAL%", My.Resources.VALUE_SCHEMA_VAL) & vbCrLf _
                                                        & XSDValidate.Invalidity_reason & vbCrLf _
                                                        & My.Resources.ERROR_DWNL_ABORTED, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If
                End If
                DwnConf.Execute()
            End If
        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' This returns True when the validation log holds errors. It also selects the IED's browser
    ''' node so the user lands on the log.
    ''' </summary>
    Private Function CheckConfForCusValErr() As Boolean
        Dim valErrExists As Boolean = False

        If ctlValidation.ValErrCount > 0 Then
            Dim BrowserNode As TreeNode = Find_Browser_treeview_Node(tvPages.Nodes, m_MCLDataScratchPad.IEDDetails.IEDName, True)
            If BrowserNode IsNot Nothing Then
                BrowserNode.EnsureVisible()
                tvPages.SelectedNode = BrowserNode
            End If
            valErrExists = True
        End If
        Return valErrExists
    End Function

    Private Sub mnuMain_File_Save_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuMain_File_Save.Click, tbrToolBar_Save.Click
        Try

            If PrevalidateCommunication(True) Then
                UpdateMCL_Manager()
                Dim SaveFileName As String = m_SavedFilename
                Dim SaveDirPath As String = String.Empty

                If m_MCLDataScratchPad.IEC_Ed <> SCLLib.IEC_Edition.Edition_1 Then
                    If m_MCLDataScratchPad.IEDDetails.IEDName.ToUpper() = "TEMPLATE" Then
                        cApplicationMessageBox.Show(My.Resources.MSGBOX_NOSAVE_AS_IEDNAME_TEMPLATE, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                    ' When both a saved and a source filename exist, the save goes back to the
                    ' source filename and the source is cleared. The folder of the previous saved
                    ' path is deleted only if the save returns a filename.
                    If Not String.IsNullOrEmpty(m_SavedFilename) AndAlso Not String.IsNullOrEmpty(m_SourceFilename) Then
                        SaveDirPath = m_SavedFilename
                        m_SavedFilename = m_SourceFilename
                        m_SourceFilename = String.Empty
                        SaveFileName = m_SavedFilename
                    End If

                    If m_MCLDataScratchPad.IEDDetails.VLANSupport AndAlso m_MCLDataScratchPad.CommunicationsConfig.VLANsConfigured Then
                        ClearCommunicationsData()
                    End If

                    If Not CheckDatasetsInProcessBusPublishing() Then
                        Exit Sub
                    End If
                End If
                Dim SaveCmd As New cSaveConfiguration(MyParentControl, SaveFileName, cSaveConfiguration.SAVEACTION.SAVE, m_MCLDataScratchPad, m_IED, MyParentControl.TheRecentFileList, My.Resources.VALUE_SAVE & " " & "'" & Me.Text & "' " & My.Resources.VALUE_AS_DOTS, m_Associated_ICD_file)
                ' Holding the command in the WithEvents field routes its events to this form
                ' during Execute. The field is cleared after the Try block even when an exception
                ' occurs.
                m_Save = SaveCmd
                SaveCmd.Execute()

                If Not String.IsNullOrEmpty(SaveCmd.SavedFilename) Then
                    ' This records whether there were unsaved edits before the marker is reset.
                    m_EditedFlagOnLoad = GetDataChangeMarkerState()
                    SetDataChangeMarkerState(False)
                    m_SavedFilename = SaveCmd.SavedFilename
                    Me.Text = SaveCmd.ShortSavedFilename
                    m_IED.Filename = SaveCmd.SavedFilename
                    ' For Ed2, the file just saved becomes the associated ICD and the source SCL
                    ' used by later validation.
                    If m_MCLDataScratchPad.IEC_Ed = SCLLib.IEC_Edition.Edition_2 Then
                        m_Associated_ICD_file = SaveCmd.SavedFilename
                        m_Source_SCL_filename = SaveCmd.SavedFilename
                    End If
                    If Not String.IsNullOrEmpty(SaveDirPath) Then
                        System.IO.Directory.Delete(IO.Path.GetDirectoryName(SaveDirPath), True)
                    End If
                End If
                ' This runs even when the save returned no filename.
                m_MCLDataScratchPad.IEDDetails.SavedIEDName = m_IED.IEDName
            End If
        Catch ex As Exception
            cApplicationMessageBox.Show(ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        m_Save = Nothing
    End Sub

    ''' <summary>
    ''' An empty path means save to the current saved filename.
    ''' </summary>
    Private Function AutomaticSaveEd1() As Boolean
        Return AutomaticSaveEd1(String.Empty)
    End Function

    Private Function AutomaticSaveEd1(ByVal dstFilePath As String) As Boolean
        Try
            ' A save happens when there are changes or when the configuration has never been
            ' saved. With no changes and an existing file, True is returned without saving.
            If GetDataChangeMarkerState() OrElse String.IsNullOrEmpty(m_SavedFilename) Then
                ' With ShowMsgs off, the save proceeds without asking the user.
                If ShowMsgs AndAlso (cApplicationMessageBox.Show(My.Resources.MSGBOX_AUTO_SAVE & vbNewLine & My.Resources.MSGBOX_WISH_TO_CONTINUE, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No) Then
                    Return False
                Else
                    If PrevalidateCommunication(True) Then
                        UpdateMCL_Manager()
                        ' An empty dstFilePath falls back to the current saved filename.
                        Dim fName As String = If(String.IsNullOrEmpty(dstFilePath), m_SavedFilename, dstFilePath)
                        Dim SaveCmd As New cSaveConfiguration(MyParentControl, fName, cSaveConfiguration.SAVEACTION.SAVE, m_MCLDataScratchPad, m_IED, MyParentControl.TheRecentFileList, My.Resources.VALUE_SAVE & " " & "'" & Me.Text & "' " & My.Resources.VALUE_AS_DOTS, m_Associated_ICD_file)
                        m_Save = SaveCmd
                        SaveCmd.ShowMessages = ShowMsgs
                        SaveCmd.Execute()
                        If Not String.IsNullOrEmpty(SaveCmd.ErrorMessage) Then
                            ErrorMsgs.Add(SaveCmd.ErrorMessage)
                        End If
                        If Not String.IsNullOrEmpty(SaveCmd.SavedFilename) Then
                            m_EditedFlagOnLoad = GetDataChangeMarkerState()
                            SetDataChangeMarkerState(False)
                            m_SavedFilename = SaveCmd.SavedFilename
                            Me.Text = SaveCmd.ShortSavedFilename
                            Return True
                        End If
                    End If
                    Return False
                End If
            Else
                ' No user relevant configuration change done
                Return True
            End If
        Catch ex As Exception
            ' The exception is always recorded in ErrorMsgs and is shown only when ShowMsgs is on.
            Dim sMsg As String = ex.Message & vbNewLine & My.Resources.ERROR_OPERATION_TERMINATED
            ErrorMsgs.Add(sMsg)
            If ShowMsgs Then
                cApplicationMessageBox.Show(sMsg, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
        Return False
    End Function

    Private Function AutomaticSaveEd2() As Boolean
        Return AutomaticSaveEd2(String.Empty)
    End Function

End Class
