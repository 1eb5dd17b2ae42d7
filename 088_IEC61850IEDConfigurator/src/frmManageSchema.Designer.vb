<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManageSchema
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManageSchema))
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.Wizard_ToolStrip = New System.Windows.Forms.ToolStrip()
        Me.Select_ToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.GCollapsableGroupBoxList1 = New gCollapsableGroupBox.gCollapsableGroupBoxList()
        Me.GCollapsableGroupBox2 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.lblDetails3 = New System.Windows.Forms.Label()
        Me.lblDetails2 = New System.Windows.Forms.Label()
        Me.lblDetails1 = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.GCollapsableGroupBox1 = New gCollapsableGroupBox.gCollapsableGroupBox()
        Me.lnkLblRemoveFile = New System.Windows.Forms.LinkLabel()
        Me.imgIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.lnkLblRemoveSchema = New System.Windows.Forms.LinkLabel()
        Me.lnkLblAddSchema = New System.Windows.Forms.LinkLabel()
        Me.tvSchemas = New System.Windows.Forms.TreeView()
        Me.ctxMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ctxAddNewSchema = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxRemoveSchema = New System.Windows.Forms.ToolStripMenuItem()
        Me.ctxRemoveFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.Wizard_ToolStrip.SuspendLayout()
        Me.GCollapsableGroupBoxList1.SuspendLayout()
        Me.GCollapsableGroupBox2.SuspendLayout()
        Me.GCollapsableGroupBox1.SuspendLayout()
        Me.ctxMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 43.24853!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 56.75147!))
        Me.TableLayoutPanel2.Controls.Add(Me.Wizard_ToolStrip, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.GCollapsableGroupBoxList1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.tvSchemas, 1, 0)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 2
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(522, 475)
        Me.TableLayoutPanel2.TabIndex = 1
        '
        'Wizard_ToolStrip
        '
        Me.Wizard_ToolStrip.AllowMerge = False
        Me.Wizard_ToolStrip.AutoSize = False
        Me.TableLayoutPanel2.SetColumnSpan(Me.Wizard_ToolStrip, 2)
        Me.Wizard_ToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Wizard_ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.Wizard_ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Select_ToolStripButton, Me.ToolStripSeparator2})
        Me.Wizard_ToolStrip.Location = New System.Drawing.Point(0, 435)
        Me.Wizard_ToolStrip.Name = "Wizard_ToolStrip"
        Me.Wizard_ToolStrip.Size = New System.Drawing.Size(522, 40)
        Me.Wizard_ToolStrip.Stretch = True
        Me.Wizard_ToolStrip.TabIndex = 4
        Me.Wizard_ToolStrip.TabStop = True
        '
        'Select_ToolStripButton
        '
        Me.Select_ToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.Select_ToolStripButton.AutoSize = False
        Me.Select_ToolStripButton.BackColor = System.Drawing.Color.Transparent
        Me.Select_ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Select_ToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Select_ToolStripButton.Margin = New System.Windows.Forms.Padding(0, 1, 3, 2)
        Me.Select_ToolStripButton.Name = "Select_ToolStripButton"
        Me.Select_ToolStripButton.Size = New System.Drawing.Size(82, 28)
        Me.Select_ToolStripButton.Text = "Done"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.Margin = New System.Windows.Forms.Padding(0, 0, 10, 0)
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 31)
        '
        'GCollapsableGroupBoxList1
        '
        Me.GCollapsableGroupBoxList1.AutoScroll = True
        Me.GCollapsableGroupBoxList1.BackColor = System.Drawing.Color.FromArgb(CType(CType(99, Byte), Integer), CType(CType(117, Byte), Integer), CType(CType(222, Byte), Integer))
        Me.GCollapsableGroupBoxList1.BackgroundRenderMode = gCollapsableGroupBox.gCollapsableGroupBoxList.RenderMode.User
        Me.GCollapsableGroupBoxList1.Controls.Add(Me.GCollapsableGroupBox2)
        Me.GCollapsableGroupBoxList1.Controls.Add(Me.GCollapsableGroupBox1)
        Me.GCollapsableGroupBoxList1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GCollapsableGroupBoxList1.Location = New System.Drawing.Point(0, 0)
        Me.GCollapsableGroupBoxList1.Margin = New System.Windows.Forms.Padding(0)
        Me.GCollapsableGroupBoxList1.Name = "GCollapsableGroupBoxList1"
        Me.GCollapsableGroupBoxList1.Size = New System.Drawing.Size(225, 435)
        Me.GCollapsableGroupBoxList1.TabIndex = 0
        Me.GCollapsableGroupBoxList1.TitleColorBegin = System.Drawing.Color.FromArgb(CType(CType(123, Byte), Integer), CType(CType(162, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.GCollapsableGroupBoxList1.TitleColorEnd = System.Drawing.Color.White
        Me.GCollapsableGroupBoxList1.TitleFont = Nothing
        '
        'GCollapsableGroupBox2
        '
        Me.GCollapsableGroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox2.BackgroundImage = CType(resources.GetObject("GCollapsableGroupBox2.BackgroundImage"), System.Drawing.Image)
        Me.GCollapsableGroupBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.GCollapsableGroupBox2.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox2.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.GCollapsableGroupBox2.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.GCollapsableGroupBox2.CaptionHeight = 20
        Me.GCollapsableGroupBox2.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox2.CaptionText = "Details"
        Me.GCollapsableGroupBox2.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox2.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox2.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox2.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.Triangle
        Me.GCollapsableGroupBox2.Controls.Add(Me.lblDetails3)
        Me.GCollapsableGroupBox2.Controls.Add(Me.lblDetails2)
        Me.GCollapsableGroupBox2.Controls.Add(Me.lblDetails1)
        Me.GCollapsableGroupBox2.Controls.Add(Me.lblTitle)
        Me.GCollapsableGroupBox2.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox2.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox2.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox2.Location = New System.Drawing.Point(20, 148)
        Me.GCollapsableGroupBox2.Name = "GCollapsableGroupBox2"
        Me.GCollapsableGroupBox2.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.GCollapsableGroupBox2.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.User
        Me.GCollapsableGroupBox2.PaneUsesGradient = True
        Me.GCollapsableGroupBox2.Size = New System.Drawing.Size(185, 126)
        Me.GCollapsableGroupBox2.TabIndex = 1
        Me.GCollapsableGroupBox2.Tag = 0
        Me.GCollapsableGroupBox2.TooltipText = ""
        '
        'lblDetails3
        '
        Me.lblDetails3.AutoEllipsis = True
        Me.lblDetails3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDetails3.Location = New System.Drawing.Point(23, 94)
        Me.lblDetails3.Name = "lblDetails3"
        Me.lblDetails3.Size = New System.Drawing.Size(149, 15)
        Me.lblDetails3.TabIndex = 3
        Me.lblDetails3.Text = "Details3"
        Me.lblDetails3.Visible = False
        '
        'lblDetails2
        '
        Me.lblDetails2.AutoEllipsis = True
        Me.lblDetails2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDetails2.Location = New System.Drawing.Point(23, 78)
        Me.lblDetails2.Name = "lblDetails2"
        Me.lblDetails2.Size = New System.Drawing.Size(149, 16)
        Me.lblDetails2.TabIndex = 2
        Me.lblDetails2.Text = "Details2"
        Me.lblDetails2.Visible = False
        '
        'lblDetails1
        '
        Me.lblDetails1.AutoEllipsis = True
        Me.lblDetails1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDetails1.Location = New System.Drawing.Point(23, 62)
        Me.lblDetails1.Name = "lblDetails1"
        Me.lblDetails1.Size = New System.Drawing.Size(149, 16)
        Me.lblDetails1.TabIndex = 1
        Me.lblDetails1.Text = "Details1"
        Me.lblDetails1.Visible = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoEllipsis = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(23, 31)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(149, 16)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "No SCL Schema selected..."
        '
        'GCollapsableGroupBox1
        '
        Me.GCollapsableGroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GCollapsableGroupBox1.BackgroundImage = CType(resources.GetObject("GCollapsableGroupBox1.BackgroundImage"), System.Drawing.Image)
        Me.GCollapsableGroupBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.GCollapsableGroupBox1.BorderStyle = System.Windows.Forms.Border3DStyle.Flat
        Me.GCollapsableGroupBox1.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.0!)
        Me.GCollapsableGroupBox1.CaptionFormatFlag = gCollapsableGroupBox.gCollapsableGroupBox.FormatFlag.NoWrap
        Me.GCollapsableGroupBox1.CaptionHeight = 20
        Me.GCollapsableGroupBox1.CaptionStyle = gCollapsableGroupBox.gCollapsableGroupBox.CaptionStyleEnum.Normal
        Me.GCollapsableGroupBox1.CaptionText = "Tasks"
        Me.GCollapsableGroupBox1.CaptionTextAlign = gCollapsableGroupBox.gCollapsableGroupBox.CaptionTextAlignment.Left
        Me.GCollapsableGroupBox1.CollapsedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox1.CollapsedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.CollapsedImage = CType(resources.GetObject("GCollapsableGroupBox1.CollapsedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.ControlBoxStyle = gCollapsableGroupBox.gCollapsableGroupBox.ControlBoxStyleEnum.Triangle
        Me.GCollapsableGroupBox1.Controls.Add(Me.lnkLblRemoveFile)
        Me.GCollapsableGroupBox1.Controls.Add(Me.lnkLblRemoveSchema)
        Me.GCollapsableGroupBox1.Controls.Add(Me.lnkLblAddSchema)
        Me.GCollapsableGroupBox1.ExpandedHighlightImage = CType(resources.GetObject("GCollapsableGroupBox1.ExpandedHighlightImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.ExpandedImage = CType(resources.GetObject("GCollapsableGroupBox1.ExpandedImage"), System.Drawing.Bitmap)
        Me.GCollapsableGroupBox1.Location = New System.Drawing.Point(20, 9)
        Me.GCollapsableGroupBox1.Name = "GCollapsableGroupBox1"
        Me.GCollapsableGroupBox1.Padding = New System.Windows.Forms.Padding(0, 20, 0, 0)
        Me.GCollapsableGroupBox1.PaneRenderMode = gCollapsableGroupBox.gCollapsableGroupBox.RenderMode.User
        Me.GCollapsableGroupBox1.PaneUsesGradient = True
        Me.GCollapsableGroupBox1.Size = New System.Drawing.Size(185, 119)
        Me.GCollapsableGroupBox1.TabIndex = 0
        Me.GCollapsableGroupBox1.Tag = 1
        Me.GCollapsableGroupBox1.TooltipText = ""
        '
        'lnkLblRemoveFile
        '
        Me.lnkLblRemoveFile.AutoSize = True
        Me.lnkLblRemoveFile.Enabled = False
        Me.lnkLblRemoveFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lnkLblRemoveFile.ImageKey = "(none)"
        Me.lnkLblRemoveFile.ImageList = Me.imgIcons
        Me.lnkLblRemoveFile.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkLblRemoveFile.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lnkLblRemoveFile.Location = New System.Drawing.Point(23, 79)
        Me.lnkLblRemoveFile.Name = "lnkLblRemoveFile"
        Me.lnkLblRemoveFile.Size = New System.Drawing.Size(132, 13)
        Me.lnkLblRemoveFile.TabIndex = 2
        Me.lnkLblRemoveFile.TabStop = True
        Me.lnkLblRemoveFile.Text = "        Remove Schema File"
        Me.lnkLblRemoveFile.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lnkLblRemoveFile.Visible = False
        '
        'imgIcons
        '
        ' the list's pictures, in the order of its keys below
        Me.imgIcons.Images.AddRange(New System.Drawing.Image() {My.Resources.Add_Schema, My.Resources.Delete_Schema, My.Resources.SCLFile, My.Resources.SCLFile, My.Resources.SCLFile})
        Me.imgIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.imgIcons.Images.SetKeyName(0, "Schema_Add")
        Me.imgIcons.Images.SetKeyName(1, "Schema_Remove")
        Me.imgIcons.Images.SetKeyName(2, "Schema_Bank")
        Me.imgIcons.Images.SetKeyName(3, "Schema_Set")
        Me.imgIcons.Images.SetKeyName(4, "Schema_file")
        '
        'lnkLblRemoveSchema
        '
        Me.lnkLblRemoveSchema.AutoSize = True
        Me.lnkLblRemoveSchema.Enabled = False
        Me.lnkLblRemoveSchema.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lnkLblRemoveSchema.ImageKey = "Schema_Remove"
        Me.lnkLblRemoveSchema.ImageList = Me.imgIcons
        Me.lnkLblRemoveSchema.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkLblRemoveSchema.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lnkLblRemoveSchema.Location = New System.Drawing.Point(23, 56)
        Me.lnkLblRemoveSchema.Name = "lnkLblRemoveSchema"
        Me.lnkLblRemoveSchema.Size = New System.Drawing.Size(136, 13)
        Me.lnkLblRemoveSchema.TabIndex = 1
        Me.lnkLblRemoveSchema.TabStop = True
        Me.lnkLblRemoveSchema.Text = "        Remove SCL Schema"
        Me.lnkLblRemoveSchema.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lnkLblAddSchema
        '
        Me.lnkLblAddSchema.AutoSize = True
        Me.lnkLblAddSchema.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lnkLblAddSchema.ImageKey = "Schema_Add"
        Me.lnkLblAddSchema.ImageList = Me.imgIcons
        Me.lnkLblAddSchema.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lnkLblAddSchema.LinkColor = System.Drawing.SystemColors.WindowText
        Me.lnkLblAddSchema.Location = New System.Drawing.Point(23, 34)
        Me.lnkLblAddSchema.Name = "lnkLblAddSchema"
        Me.lnkLblAddSchema.Size = New System.Drawing.Size(138, 13)
        Me.lnkLblAddSchema.TabIndex = 0
        Me.lnkLblAddSchema.TabStop = True
        Me.lnkLblAddSchema.Text = "        Add new SCL Schema"
        Me.lnkLblAddSchema.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tvSchemas
        '
        Me.tvSchemas.ContextMenuStrip = Me.ctxMenu
        Me.tvSchemas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvSchemas.HideSelection = False
        Me.tvSchemas.ImageIndex = 0
        Me.tvSchemas.ImageList = Me.imgIcons
        Me.tvSchemas.Location = New System.Drawing.Point(225, 0)
        Me.tvSchemas.Margin = New System.Windows.Forms.Padding(0)
        Me.tvSchemas.Name = "tvSchemas"
        Me.tvSchemas.SelectedImageIndex = 0
        Me.tvSchemas.Size = New System.Drawing.Size(297, 435)
        Me.tvSchemas.TabIndex = 1
        '
        'ctxMenu
        '
        Me.ctxMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ctxAddNewSchema, Me.ctxRemoveSchema, Me.ctxRemoveFile})
        Me.ctxMenu.Name = "ctxMenu"
        Me.ctxMenu.Size = New System.Drawing.Size(189, 70)
        '
        'ctxAddNewSchema
        '
        Me.ctxAddNewSchema.Image = Global.IEC61850_IED_Configurator.My.Resources.Resources.Add_Schema
        Me.ctxAddNewSchema.Name = "ctxAddNewSchema"
        Me.ctxAddNewSchema.Size = New System.Drawing.Size(188, 22)
        Me.ctxAddNewSchema.Text = "Add new SCL Schema"
        '
        'ctxRemoveSchema
        '
        Me.ctxRemoveSchema.Image = Global.IEC61850_IED_Configurator.My.Resources.Resources.Delete_Schema
        Me.ctxRemoveSchema.Name = "ctxRemoveSchema"
        Me.ctxRemoveSchema.Size = New System.Drawing.Size(188, 22)
        Me.ctxRemoveSchema.Text = "Remove SCL Schema"
        '
        'ctxRemoveFile
        '
        Me.ctxRemoveFile.Name = "ctxRemoveFile"
        Me.ctxRemoveFile.Size = New System.Drawing.Size(188, 22)
        Me.ctxRemoveFile.Text = "Remove Schema File"
        '
        'frmManageSchema
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(522, 475)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmManageSchema"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmManageSchema"
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.Wizard_ToolStrip.ResumeLayout(False)
        Me.Wizard_ToolStrip.PerformLayout()
        Me.GCollapsableGroupBoxList1.ResumeLayout(False)
        Me.GCollapsableGroupBox2.ResumeLayout(False)
        Me.GCollapsableGroupBox1.ResumeLayout(False)
        Me.GCollapsableGroupBox1.PerformLayout()
        Me.ctxMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents GCollapsableGroupBoxList1 As gCollapsableGroupBox.gCollapsableGroupBoxList
    Friend WithEvents GCollapsableGroupBox1 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents tvSchemas As System.Windows.Forms.TreeView
    Friend WithEvents lnkLblAddSchema As System.Windows.Forms.LinkLabel
    Friend WithEvents imgIcons As System.Windows.Forms.ImageList
    Friend WithEvents lnkLblRemoveSchema As System.Windows.Forms.LinkLabel
    Friend WithEvents GCollapsableGroupBox2 As gCollapsableGroupBox.gCollapsableGroupBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblDetails1 As System.Windows.Forms.Label
    Friend WithEvents lblDetails2 As System.Windows.Forms.Label
    Friend WithEvents lblDetails3 As System.Windows.Forms.Label
    Friend WithEvents lnkLblRemoveFile As System.Windows.Forms.LinkLabel
    Friend WithEvents ctxMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ctxAddNewSchema As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxRemoveSchema As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ctxRemoveFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Wizard_ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents Select_ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
End Class
