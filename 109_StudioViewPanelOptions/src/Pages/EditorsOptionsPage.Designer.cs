using System;
using System.Drawing;

namespace Studio.View.Panel.Options.Pages
{
    public partial class EditorsOptionsPage
    {
        /// <summary>
        /// Releases the resources used by the page.
        /// </summary>
        /// <param name="disposing">True to release managed resources as well.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Instantiates the various user controls that comprise the Editors page in the Studio Options framework.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EditorsOptionsPage));
            this.mEditorsListView = new Studio.View.Controls.CCListView();
            this.mNameELVCH = new System.Windows.Forms.ColumnHeader();
            this.mPathELVCH = new System.Windows.Forms.ColumnHeader();
            this.mArgsELVCH = new System.Windows.Forms.ColumnHeader();
            this.mEditorsImageList = new System.Windows.Forms.ImageList(this.components);
            this.mEditorsFlowLayoutPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.mEditorsAddBtn = new System.Windows.Forms.Button();
            this.mEditorsRemoveBtn = new System.Windows.Forms.Button();
            this.mResetBtn = new System.Windows.Forms.Button();
            this.mMoveUpBtn = new System.Windows.Forms.Button();
            this.mMoveDownBtn = new System.Windows.Forms.Button();
            this.mEditorsEditBtn = new System.Windows.Forms.Button();
            this.mEditorsStart = new System.Windows.Forms.Button();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.label1 = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.mInfoLabel = new System.Windows.Forms.Label();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.mLockStudioELVCH = new System.Windows.Forms.ColumnHeader();
            this.mEditorsFlowLayoutPanel.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.tableLayoutPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            this.SuspendLayout();
            // 
            // mEditorsListView
            // 
            this.mEditorsListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.mNameELVCH,
            this.mPathELVCH,
            this.mArgsELVCH,
            this.mLockStudioELVCH});
            this.mEditorsListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mEditorsListView.FullRowSelect = true;
            this.mEditorsListView.GridLines = true;
            this.mEditorsListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.mEditorsListView.HideSelection = false;
            this.mEditorsListView.Location = new System.Drawing.Point(0, 48);
            this.mEditorsListView.MultiSelect = false;
            this.mEditorsListView.Name = "mEditorsListView";
            this.mEditorsListView.Size = new System.Drawing.Size(681, 165);
            this.mEditorsListView.SmallImageList = this.mEditorsImageList;
            this.mEditorsListView.TabIndex = 0;
            this.mEditorsListView.UseCompatibleStateImageBehavior = false;
            this.mEditorsListView.View = System.Windows.Forms.View.Details;
            this.mEditorsListView.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.OnMouseDoubleClick);
            this.mEditorsListView.SelectedIndexChanged += new System.EventHandler(this.OnSelectedIndexChanged);
            // 
            // mNameELVCH
            // 
            this.mNameELVCH.Text = "Name";
            this.mNameELVCH.Width = 105;
            // 
            // mPathELVCH
            // 
            this.mPathELVCH.Text = "Path";
            this.mPathELVCH.Width = 123;
            // 
            // mArgsELVCH
            // 
            this.mArgsELVCH.Text = "Arguments";
            this.mArgsELVCH.Width = 132;
            // 
            // mEditorsImageList
            // 
            this.mEditorsImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("mEditorsImageList.ImageStream")));
            this.mEditorsImageList.TransparentColor = System.Drawing.Color.Transparent;
            this.mEditorsImageList.Images.SetKeyName(0, "window.png");
            this.mEditorsImageList.Images.SetKeyName(1, "");
            // 
            // mEditorsFlowLayoutPanel
            // 
            this.mEditorsFlowLayoutPanel.AutoSize = true;
            this.mEditorsFlowLayoutPanel.BackColor = System.Drawing.SystemColors.Control;
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mEditorsAddBtn);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mEditorsRemoveBtn);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mResetBtn);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mMoveUpBtn);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mMoveDownBtn);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mEditorsEditBtn);
            this.mEditorsFlowLayoutPanel.Controls.Add(this.mEditorsStart);
            this.mEditorsFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mEditorsFlowLayoutPanel.Location = new System.Drawing.Point(0, 213);
            this.mEditorsFlowLayoutPanel.Name = "mEditorsFlowLayoutPanel";
            this.mEditorsFlowLayoutPanel.Size = new System.Drawing.Size(681, 37);
            this.mEditorsFlowLayoutPanel.TabIndex = 1;
            // 
            // mEditorsAddBtn
            // 
            this.mEditorsAddBtn.AutoSize = true;
            this.mEditorsAddBtn.Location = new System.Drawing.Point(3, 5);
            this.mEditorsAddBtn.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mEditorsAddBtn.Name = "mEditorsAddBtn";
            this.mEditorsAddBtn.Size = new System.Drawing.Size(75, 27);
            this.mEditorsAddBtn.TabIndex = 0;
            this.mEditorsAddBtn.Text = "Add";
            this.mEditorsAddBtn.UseVisualStyleBackColor = true;
            this.mEditorsAddBtn.Click += new System.EventHandler(this.OnEditorAddClick);
            // 
            // mEditorsRemoveBtn
            // 
            this.mEditorsRemoveBtn.AutoSize = true;
            this.mEditorsRemoveBtn.Location = new System.Drawing.Point(81, 5);
            this.mEditorsRemoveBtn.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
            this.mEditorsRemoveBtn.Name = "mEditorsRemoveBtn";
            this.mEditorsRemoveBtn.Size = new System.Drawing.Size(75, 27);
            this.mEditorsRemoveBtn.TabIndex = 2;
            this.mEditorsRemoveBtn.Text = "Delete";
            this.mEditorsRemoveBtn.UseVisualStyleBackColor = true;
            this.mEditorsRemoveBtn.Click += new System.EventHandler(this.OnEditorRemoveClick);
            // 
            // mResetBtn
            // 
            this.mResetBtn.AutoSize = true;
            this.mResetBtn.Location = new System.Drawing.Point(162, 5);
            this.mResetBtn.Margin = new System.Windows.Forms.Padding(3, 5, 25, 5);
            this.mResetBtn.Name = "mResetBtn";
            this.mResetBtn.Size = new System.Drawing.Size(116, 27);
            this.mResetBtn.TabIndex = 4;
            this.mResetBtn.Text = "Restore defaults";
            this.mResetBtn.UseVisualStyleBackColor = true;
            this.mResetBtn.Click += new System.EventHandler(this.OnResetClick);
            // 
            // mMoveUpBtn
            // 
            this.mMoveUpBtn.AutoSize = true;
            this.mMoveUpBtn.Location = new System.Drawing.Point(306, 5);
            this.mMoveUpBtn.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mMoveUpBtn.Name = "mMoveUpBtn";
            this.mMoveUpBtn.Size = new System.Drawing.Size(75, 27);
            this.mMoveUpBtn.TabIndex = 5;
            this.mMoveUpBtn.Text = "Move Up";
            this.mMoveUpBtn.UseVisualStyleBackColor = true;
            this.mMoveUpBtn.Click += new System.EventHandler(this.OnMoveUpBtnClick);
            // 
            // mMoveDownBtn
            // 
            this.mMoveDownBtn.AutoSize = true;
            this.mMoveDownBtn.Location = new System.Drawing.Point(387, 5);
            this.mMoveDownBtn.Margin = new System.Windows.Forms.Padding(3, 5, 25, 5);
            this.mMoveDownBtn.Name = "mMoveDownBtn";
            this.mMoveDownBtn.Size = new System.Drawing.Size(91, 27);
            this.mMoveDownBtn.TabIndex = 6;
            this.mMoveDownBtn.Text = "Move Down";
            this.mMoveDownBtn.UseVisualStyleBackColor = true;
            this.mMoveDownBtn.Click += new System.EventHandler(this.OnMoveDownBtnClick);
            // 
            // mEditorsEditBtn
            // 
            this.mEditorsEditBtn.AutoSize = true;
            this.mEditorsEditBtn.Location = new System.Drawing.Point(506, 5);
            this.mEditorsEditBtn.Margin = new System.Windows.Forms.Padding(3, 5, 3, 5);
            this.mEditorsEditBtn.Name = "mEditorsEditBtn";
            this.mEditorsEditBtn.Size = new System.Drawing.Size(75, 27);
            this.mEditorsEditBtn.TabIndex = 1;
            this.mEditorsEditBtn.Text = "Edit...";
            this.mEditorsEditBtn.UseVisualStyleBackColor = true;
            this.mEditorsEditBtn.Click += new System.EventHandler(this.OnEditorEditClick);
            // 
            // mEditorsStart
            // 
            this.mEditorsStart.AutoSize = true;
            this.mEditorsStart.Location = new System.Drawing.Point(584, 5);
            this.mEditorsStart.Margin = new System.Windows.Forms.Padding(0, 5, 3, 5);
            this.mEditorsStart.Name = "mEditorsStart";
            this.mEditorsStart.Size = new System.Drawing.Size(75, 27);
            this.mEditorsStart.TabIndex = 3;
            this.mEditorsStart.Text = "Launch";
            this.mEditorsStart.UseVisualStyleBackColor = true;
            this.mEditorsStart.Click += new System.EventHandler(this.OnEditorStartClick);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.label1, 1, 0);
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(200, 100);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.Color.Transparent;
            this.label1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.label1.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.label1.ForeColor = System.Drawing.Color.Gray;
            this.label1.Location = new System.Drawing.Point(49, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(148, 100);
            this.label1.TabIndex = 9;
            this.label1.Text = "Disturbance record files are named using the IEEE PC37 232 (draft) specification." +
    " Set the text you want inserted into the filename.";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::Studio.View.Panel.Options.Properties.Resources.IconInfo32;
            this.pictureBox1.Location = new System.Drawing.Point(8, 8);
            this.pictureBox1.Margin = new System.Windows.Forms.Padding(8);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(32, 32);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 10;
            this.pictureBox1.TabStop = false;
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 2;
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 46F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.Controls.Add(this.mInfoLabel, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.pictureBox2, 0, 0);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 1;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.Size = new System.Drawing.Size(681, 48);
            this.tableLayoutPanel2.TabIndex = 48;
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.BackColor = System.Drawing.Color.Transparent;
            this.mInfoLabel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mInfoLabel.ForeColor = System.Drawing.Color.Gray;
            this.mInfoLabel.Location = new System.Drawing.Point(49, 0);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Size = new System.Drawing.Size(629, 48);
            this.mInfoLabel.TabIndex = 11;
            this.mInfoLabel.Text = "Here, you can enter and maintain external editors that can be used in Studio.";
            this.mInfoLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.pictureBox2.Image = global::Studio.View.Panel.Options.Properties.Resources.IconInfo32;
            this.pictureBox2.Location = new System.Drawing.Point(7, 8);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(32, 32);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox2.TabIndex = 10;
            this.pictureBox2.TabStop = false;
            // 
            // mLockStudioELVCH
            // 
            this.mLockStudioELVCH.Text = "Lock Studio";
            this.mLockStudioELVCH.Width = 96;
            // 
            // EditorsOptionsPage
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.mEditorsListView);
            this.Controls.Add(this.tableLayoutPanel2);
            this.Controls.Add(this.mEditorsFlowLayoutPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.Name = "EditorsOptionsPage";
            this.Size = new System.Drawing.Size(681, 250);
            this.mEditorsFlowLayoutPanel.ResumeLayout(false);
            this.mEditorsFlowLayoutPanel.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        /// <summary>
        /// The FlowLayoutPanel that contains the Add/Remove/Reset/Edit/Launch buttons.
        /// </summary>
        private System.Windows.Forms.FlowLayoutPanel mEditorsFlowLayoutPanel;

        /// <summary>
        /// The Add button.
        /// </summary>
        private System.Windows.Forms.Button mEditorsAddBtn;

        /// <summary>
        /// The Edit button.
        /// </summary>
        private System.Windows.Forms.Button mEditorsEditBtn;

        /// <summary>
        /// The Remove button.
        /// </summary>
        private System.Windows.Forms.Button mEditorsRemoveBtn;

        /// <summary>
        /// The Start button.
        /// </summary>
        private System.Windows.Forms.Button mEditorsStart;

        /// <summary>
        /// The Editors List.
        /// </summary>
        private Controls.CCListView mEditorsListView;

        /// <summary>
        /// A header in the Editors List that contains the Name of each editor.
        /// </summary>
        private System.Windows.Forms.ColumnHeader mNameELVCH;

        /// <summary>
        /// A header in the Editors List that contains the path name of each editor.
        /// </summary>
        private System.Windows.Forms.ColumnHeader mPathELVCH;

        /// <summary>
        /// A header in the Editors List that contains the arguments used when launching each editor.
        /// </summary>
        private System.Windows.Forms.ColumnHeader mArgsELVCH;

        private System.Windows.Forms.ImageList mEditorsImageList;

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// A button to restore the external editors list to its original default values.
        /// </summary>
        private System.Windows.Forms.Button mResetBtn;

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.Label mInfoLabel;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.Button mMoveUpBtn;
        private System.Windows.Forms.Button mMoveDownBtn;
        private System.Windows.Forms.ColumnHeader mLockStudioELVCH;
    }
}
