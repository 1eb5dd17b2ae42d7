/*
 * Offers a modal choice between creating a new System and opening an existing one, then passes the
 * choice to the application's command system. Each link handler ends the dialog with OK, hides it
 * and processes pending messages before running its named command, so the command's windows open
 * with this dialog already gone. Texts come from language resources once the controls exist, and
 * again whenever the ChangeLanguage command handler runs. The constructor flag only picks which
 * instruction text is shown.
 */
using System;
using System.Windows.Forms;
using Studio.Infrastructure;
using Melrovex.Globalization;
using Studio.View.Controls;

namespace Studio.View.Module.Systems
{
    #region 'CreateOpenSystemDialog'

    public class CreateOpenSystemDialog : Form
    {
        #region Instance
        #region Private Fields

        /// <summary>
        /// Set only by the second constructor; the parameterless one leaves it false, so the quick
        /// connect instruction is shown. Read only in ChangeLanguage.
        /// </summary>
        private bool isScanNetwork;
        private System.ComponentModel.IContainer components;
        private Button mCancelButton;
        private CCLinkControl mCreateSystemLC;
        private CCLinkControl mOpenSystemLC;
        private TableLayoutPanel mLayoutTLB;
        private Label mLabelInstruction;
        private PictureBox mPictureBox;
        private TableLayoutPanel mCommandsFL;
        private System.Windows.Forms.Panel mSeparatorPanel;
        #endregion

        #region Constructors

        public CreateOpenSystemDialog()
        {
            InitializeForm();
        }

        public CreateOpenSystemDialog(bool isScanNetwork)
        {
            this.isScanNetwork = isScanNetwork;
            InitializeForm();
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// InitializeComponent must run first because ChangeLanguage writes to the controls it
        /// creates; registering with CommandManager lets OnChangeLanguage receive later language
        /// changes.
        /// </summary>
        private void InitializeForm()
        {
            this.InitializeComponent();

            CommandManager.RegisterHandlers(this);
            if (!this.DesignMode)
            {
                ChangeLanguage();
            }
        }

        #region Event Handlers

        private void mCreateSystemLC_SelectLink(object sender, EventArgs e)
        {
            // The dialog ends (its result set: under Mono hiding alone leaves its modal loop running
            // and the program's windows disabled) and is hidden, and pending messages are processed so
            // it is off screen before the command runs. The finally block runs the command even if
            // hiding throws.
            try
            {
                this.DialogResult = DialogResult.OK;
                this.Hide();
                Application.DoEvents();
            }
            finally
            {
                CommandManager.GetCommand("NodeNewStorage").Execute();
            }
        }

        /// <summary>
        /// Same sequence as the create link, but the command run afterwards is NodeAttachStorage.
        /// </summary>
        private void mOpenSystemLC_SelectLink(object sender, EventArgs e)
        {
            try
            {
                this.DialogResult = DialogResult.OK;
                this.Hide();
                Application.DoEvents();
            }
            finally
            {
                CommandManager.GetCommand("NodeAttachStorage").Execute();
            }
        }

        /// <summary>
        /// The button also carries DialogResult.Cancel and is the form's CancelButton, so Escape
        /// and a click both end the dialog as cancelled without running any command.
        /// </summary>
        private void mCancelButton_Click(object sender, EventArgs e)
        {
            this.Close();
        }
        #endregion

        #endregion

        #region CommandHandlers



        #region View Management (IView)

        [CommandHandler("ChangeLanguage")]
        public void OnChangeLanguage(object sender, EventArgs args)
        {
            ChangeLanguage();
        }

        #endregion

        #endregion
        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Replaces the designer's English defaults with resource strings plus fixed punctuation:
        /// the CreateNewSystem string gets "..." appended for the link title, and the instruction
        /// gets a trailing colon.
        /// </summary>
        private void ChangeLanguage()
        {
            this.Text = LanguageResources.GetString("SelectSystem");

            if (isScanNetwork)
            {
                mLabelInstruction.Text = string.Format("{0}:", LanguageResources.GetString("SelectSystemForScanNetwork"));
            }
            else
            {
                mLabelInstruction.Text = string.Format("{0}:", LanguageResources.GetString("PleaseSelectSystemForQuickConnect"));
            }

            this.mCreateSystemLC.Title = string.Format("{0}...", LanguageResources.GetString("CreateNewSystem"));
            this.mCreateSystemLC.Description = string.Format("{0}.", LanguageResources.GetString("CreatesNewSystemInCustomLocation"));
            this.mOpenSystemLC.Title = string.Format("{0}...", LanguageResources.GetString("OpenExitingSystem"));
            this.mOpenSystemLC.Description = string.Format("{0}.", LanguageResources.GetString("OpensExitingSystem"));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The main grid has 20-pixel side columns and three equal percentage rows around the
        /// content, keeping the icon, instruction and links vertically centred with a 7-pixel gap
        /// between the links; the button strip docks below it behind a 1-pixel separator spanning
        /// both columns.
        /// </summary>
        private void InitializeComponent()
        {
            this.mCancelButton = new System.Windows.Forms.Button();
            this.mLayoutTLB = new System.Windows.Forms.TableLayoutPanel();
            this.mLabelInstruction = new System.Windows.Forms.Label();
            this.mPictureBox = new System.Windows.Forms.PictureBox();
            this.mCreateSystemLC = new Studio.View.Controls.CCLinkControl();
            this.mOpenSystemLC = new Studio.View.Controls.CCLinkControl();
            this.mCommandsFL = new System.Windows.Forms.TableLayoutPanel();
            this.mSeparatorPanel = new System.Windows.Forms.Panel();
            this.mLayoutTLB.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).BeginInit();
            this.mCommandsFL.SuspendLayout();
            this.SuspendLayout();
            // 
            // mCancelButton
            // 
            this.mCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.mCancelButton.Location = new System.Drawing.Point(404, 4);
            this.mCancelButton.Name = "mCancelButton";
            this.mCancelButton.Size = new System.Drawing.Size(75, 23);
            this.mCancelButton.TabIndex = 0;
            this.mCancelButton.Text = "Cancel";
            this.mCancelButton.UseVisualStyleBackColor = true;
            this.mCancelButton.Click += new System.EventHandler(this.mCancelButton_Click);
            // 
            // mLayoutTLB
            // 
            this.mLayoutTLB.ColumnCount = 4;
            this.mLayoutTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mLayoutTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mLayoutTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.mLayoutTLB.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.mLayoutTLB.Controls.Add(this.mLabelInstruction, 2, 1);
            this.mLayoutTLB.Controls.Add(this.mPictureBox, 1, 1);
            this.mLayoutTLB.Controls.Add(this.mCreateSystemLC, 2, 3);
            this.mLayoutTLB.Controls.Add(this.mOpenSystemLC, 2, 5);
            this.mLayoutTLB.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLayoutTLB.Location = new System.Drawing.Point(0, 0);
            this.mLayoutTLB.Name = "mLayoutTLB";
            this.mLayoutTLB.RowCount = 7;
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mLayoutTLB.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.mLayoutTLB.Size = new System.Drawing.Size(482, 194);
            this.mLayoutTLB.TabIndex = 1;
            // 
            // mLabelInstruction
            // 
            this.mLabelInstruction.AutoSize = true;
            this.mLabelInstruction.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLabelInstruction.Font = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mLabelInstruction.Location = new System.Drawing.Point(52, 17);
            this.mLabelInstruction.Name = "mLabelInstruction";
            this.mLabelInstruction.Size = new System.Drawing.Size(407, 24);
            this.mLabelInstruction.TabIndex = 0;
            this.mLabelInstruction.Text = "Please select a System for Quick Connect";
            this.mLabelInstruction.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mPictureBox
            // 
            this.mPictureBox.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.mPictureBox.Image = global::Studio.View.Module.Systems.Properties.Resources.AllAnnotations_Info24;
            this.mPictureBox.Location = new System.Drawing.Point(20, 17);
            this.mPictureBox.Margin = new System.Windows.Forms.Padding(0, 0, 5, 0);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new System.Drawing.Size(24, 24);
            this.mPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 24;
            this.mPictureBox.TabStop = false;
            // 
            // mCreateSystemLC
            // 
            this.mCreateSystemLC.BackColor = System.Drawing.Color.Transparent;
            this.mCreateSystemLC.Description = "Creates a new System in custom location.";
            this.mCreateSystemLC.DescriptionFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mCreateSystemLC.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCreateSystemLC.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mCreateSystemLC.Icon = global::Studio.View.Module.Systems.Properties.Resources.MoveToFolderHS;
            this.mCreateSystemLC.Location = new System.Drawing.Point(52, 61);
            this.mCreateSystemLC.Name = "mCreateSystemLC";
            this.mCreateSystemLC.Padding = new System.Windows.Forms.Padding(7, 3, 3, 3);
            this.mCreateSystemLC.Size = new System.Drawing.Size(407, 50);
            this.mCreateSystemLC.TabIndex = 1;
            this.mCreateSystemLC.Text = "Create a New System...";
            this.mCreateSystemLC.Title = "Create a New System...";
            this.mCreateSystemLC.TitleFont = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mCreateSystemLC.SelectLink += new System.EventHandler(this.mCreateSystemLC_SelectLink);
            // 
            // mOpenSystemLC
            // 
            this.mOpenSystemLC.BackColor = System.Drawing.Color.Transparent;
            this.mOpenSystemLC.Description = "Opens existing System.";
            this.mOpenSystemLC.DescriptionFont = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mOpenSystemLC.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mOpenSystemLC.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mOpenSystemLC.Icon = global::Studio.View.Module.Systems.Properties.Resources.FolderOpen;
            this.mOpenSystemLC.Location = new System.Drawing.Point(52, 124);
            this.mOpenSystemLC.Name = "mOpenSystemLC";
            this.mOpenSystemLC.Padding = new System.Windows.Forms.Padding(7, 3, 3, 3);
            this.mOpenSystemLC.Size = new System.Drawing.Size(407, 50);
            this.mOpenSystemLC.TabIndex = 2;
            this.mOpenSystemLC.Text = "Open an Existing System...";
            this.mOpenSystemLC.Title = "Open an Existing System...";
            this.mOpenSystemLC.TitleFont = new System.Drawing.Font("Tahoma", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mOpenSystemLC.SelectLink += new System.EventHandler(this.mOpenSystemLC_SelectLink);
            // 
            // mCommandsFL
            // 
            this.mCommandsFL.AutoSize = true;
            this.mCommandsFL.BackColor = System.Drawing.SystemColors.Control;
            this.mCommandsFL.ColumnCount = 2;
            this.mCommandsFL.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.mCommandsFL.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.mCommandsFL.Controls.Add(this.mCancelButton, 1, 1);
            this.mCommandsFL.Controls.Add(this.mSeparatorPanel, 0, 0);
            this.mCommandsFL.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.mCommandsFL.Location = new System.Drawing.Point(0, 194);
            this.mCommandsFL.Name = "mCommandsFL";
            this.mCommandsFL.RowCount = 2;
            this.mCommandsFL.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mCommandsFL.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.mCommandsFL.Size = new System.Drawing.Size(482, 30);
            this.mCommandsFL.TabIndex = 1;
            // 
            // mSeparatorPanel
            // 
            this.mSeparatorPanel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.mSeparatorPanel.BackColor = System.Drawing.SystemColors.ControlDark;
            this.mCommandsFL.SetColumnSpan(this.mSeparatorPanel, 2);
            this.mSeparatorPanel.Location = new System.Drawing.Point(0, 0);
            this.mSeparatorPanel.Margin = new System.Windows.Forms.Padding(0);
            this.mSeparatorPanel.MaximumSize = new System.Drawing.Size(0, 1);
            this.mSeparatorPanel.Name = "mSeparatorPanel";
            this.mSeparatorPanel.Size = new System.Drawing.Size(482, 1);
            this.mSeparatorPanel.TabIndex = 1;
            // 
            // CreateOpenSystemDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.CancelButton = this.mCancelButton;
            this.ClientSize = new System.Drawing.Size(482, 224);
            this.Controls.Add(this.mLayoutTLB);
            this.Controls.Add(this.mCommandsFL);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "CreateOpenSystemDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Select System";
            this.mLayoutTLB.ResumeLayout(false);
            this.mLayoutTLB.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.mPictureBox)).EndInit();
            this.mCommandsFL.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }


    #endregion //'CreateOpenSystemDialog'
}
