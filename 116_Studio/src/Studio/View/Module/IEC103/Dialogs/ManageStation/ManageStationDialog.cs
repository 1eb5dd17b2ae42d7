/*
 * Lets the user choose which stations are included in a scan and returns the chosen states. The
 * constructor sizes a working copy and a result array to match the input. On load, the working
 * copy is filled with fresh StationFolder objects and bound to a grid whose checkbox column edits
 * each State. Pressing OK rebuilds the result from the input, then takes the edited entries,
 * asking once whether stations switched from active to disabled should become notPresent instead.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Module.IEC103.Workers.S30;

namespace Studio.View.Module.IEC103.Dialogs.ManageStation
{
    public class ManageStationDialog : Form
    {
        /// <summary>
        /// Caller's array; the dialog reads it but replaces none of its elements.
        /// </summary>
        private StationFolder[] inputList;
        /// <summary>
        /// Per-station copies bound to the grid, so checkbox edits land here rather than in
        /// inputList.
        /// </summary>
        private StationFolder[] dataSourceList;
        /// <summary>
        /// Stored answer to the deselection question: true for Yes (use notPresent), false for No
        /// (keep disabled).
        /// </summary>
        private bool IsChangeStateToNotPresent;
        /// <summary>
        /// Set once Yes or No has been chosen, so later deselected stations and later OK clicks
        /// reuse the stored answer without asking again.
        /// </summary>
        private bool IsUserChoose;

        #region Constructors

        public ManageStationDialog()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// All three arrays share the input's length, which the index loops in LoadInputList and
        /// OKBtn_Click rely on.
        /// </summary>
        public ManageStationDialog(StationFolder[] inputStationList)
            : this()
        {
            this.inputList = inputStationList;
            this.dataSourceList = new StationFolder[inputList.Length];
            this.ResultStationList = new StationFolder[inputList.Length];
        }
        #endregion

        #region Methods

        public void ChangeLanguage(IResourceManager rm)
        {
            this.Text = rm.GetString("TitleManageStations");
            this.mTitleLabel.Text = rm.GetString("ManageStations") + "...";
            this.mLabelInformation.Text = rm.GetString("PleaseSelectStationsFromTheListBelow");
            this.selectStationLabel.Text = rm.GetString("SelectStations");
            this.SectionColumn.HeaderText = rm.GetString("StationAddress");
            this.IncludeColumn.HeaderText = rm.GetString("IncludeInScan");
            this.okBtn.Text = rm.GetString("OK");
            this.mCloseButton.Text = rm.GetString("Close");
        }

        /// <summary>
        /// Localizes and binds the grid before base.OnLoad raises the Load event, so Load handlers
        /// see a filled list; design mode skips the resource lookup.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            if (!this.DesignMode)
            {
                this.ChangeLanguage(global::Melrovex.Globalization.LanguageResources.Manager);
            }

            this.LoadInputList();
            base.OnLoad(e);
        }

        private void LoadInputList()
        {
            CopyArrays(inputList, dataSourceList);
            this.mListStationsFolder.DataSource = this.dataSourceList;
        }

        /// <summary>
        /// Example: a station that was active is now disabled and the user answers Yes, so the
        /// result keeps a copy of the input with State notPresent; answering No puts the edited
        /// disabled entry in instead. A station disabled both before and after keeps its input
        /// copy, and every other entry takes the edited object itself. Cancel returns without
        /// setting DialogResult, so the dialog stays open.
        /// </summary>
        private void OKBtn_Click(object sender, EventArgs e)
        {
            for (int i = 0; i < inputList.Length; i++)
            {
                StationFolder resultStationlist = new StationFolder(inputList[i].Name, inputList[i].State);
                this.ResultStationList[i] = resultStationlist;
            }

            for (int i = 0; i < this.dataSourceList.Length; i++)
            {
                // Skips rows that were disabled and still are.
                if ((this.ResultStationList[i].State != StationFolder.StationState.disabled) || (this.dataSourceList[i].State != StationFolder.StationState.disabled))
                {
                    if ((this.ResultStationList[i].State == StationFolder.StationState.active) && (this.dataSourceList[i].State == StationFolder.StationState.disabled))
                    {
                        if (!ShowDecisionDialog())
                        {
                            return;
                        }

                        if (IsChangeStateToNotPresent)
                        {
                            this.ResultStationList[i].State = StationFolder.StationState.notPresent;
                            continue;
                        }
                    }

                    this.ResultStationList[i] = this.dataSourceList[i];
                }
            }

            // Setting DialogResult closes a modally shown form and reports OK to the caller.
            this.DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Returns false for any answer other than Yes or No; that leaves IsUserChoose unset, so
        /// the next OK click asks again.
        /// </summary>
        private bool ShowDecisionDialog()
        {
            if (this.IsUserChoose)
            {
                return true;
            }

            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.AppendLine(global::Melrovex.Globalization.LanguageResources.Manager.GetString("SomeStationsHaveBeenDeselected"));
            stringBuilder.AppendLine(global::Melrovex.Globalization.LanguageResources.Manager.GetString("DoYouWishToRemoveElementsAttached"));
            stringBuilder.AppendLine(global::Melrovex.Globalization.LanguageResources.Manager.GetString("IfYouSelectNoStationWillBeGrayedOutNoFilesDeleted"));

            var dialogResult = MessageBox.Show(stringBuilder.ToString(), global::Melrovex.Globalization.LanguageResources.Manager.GetString("Delete"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation);

            switch (dialogResult)
            {
                case DialogResult.Yes:
                    this.IsChangeStateToNotPresent = true;
                    break;
                case DialogResult.No:
                    this.IsChangeStateToNotPresent = false;
                    break;
                default:
                    return false;
            }

            this.IsUserChoose = true;
            return true;
        }

        /// <summary>
        /// Copy source to destination
        /// </summary>
        private void CopyArrays(StationFolder[] source, StationFolder[] destination)
        {
            for (int i = 0; i < source.Length; i++)
            {
                // New objects keep grid edits away from the source entries; destination must be at
                // least as long as source.
                destination[i] = new StationFolder(source[i].Name, source[i].State);
            }
        }
        #endregion

        #region Properties

        /// <summary>
        /// Allocated with null elements by the constructor; OKBtn_Click fills it.
        /// </summary>
        public StationFolder[] ResultStationList { get; private set; }
        #endregion

        #region Dispose

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Designer

        /// <summary>
        /// The checkbox column maps active to checked, disabled to unchecked and notPresent to
        /// indeterminate. Close carries DialogResult.Cancel and closes without running OKBtn_Click;
        /// OK has no DialogResult of its own and relies on its click handler.
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new Panel();
            this.mLabelInformation = new Label();
            this.mLabelLine = new Label();
            this.pictureBox1 = new PictureBox();
            this.mTitleLabel = new Label();
            this.selectStationLabel = new Label();
            this.mListStationsFolder = new DataGridView();
            this.SectionColumn = new DataGridViewTextBoxColumn();
            this.IncludeColumn = new DataGridViewCheckBoxColumn();
            this.mCloseButton = new Button();
            this.okBtn = new Button();
            this.flowLayoutPanel1 = new FlowLayoutPanel();
            this.panel1.SuspendLayout();
            ((ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((ISupportInitialize)(this.mListStationsFolder)).BeginInit();
            this.flowLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.BackColor = Color.White;
            this.panel1.Controls.Add(this.mLabelInformation);
            this.panel1.Controls.Add(this.mLabelLine);
            this.panel1.Controls.Add(this.pictureBox1);
            this.panel1.Controls.Add(this.mTitleLabel);
            this.panel1.Controls.Add(this.selectStationLabel);
            this.panel1.Controls.Add(this.mListStationsFolder);
            this.panel1.Dock = DockStyle.Fill;
            this.panel1.Location = new Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new Size(492, 500);
            this.panel1.TabIndex = 1;
            // 
            // mLabelInformation
            // 
            this.mLabelInformation.AutoSize = true;
            this.mLabelInformation.BackColor = Color.Transparent;
            this.mLabelInformation.ForeColor = Color.Gray;
            this.mLabelInformation.Location = new Point(63, 30);
            this.mLabelInformation.Name = "mLabelInformation";
            this.mLabelInformation.Size = new Size(199, 13);
            this.mLabelInformation.TabIndex = 7;
            this.mLabelInformation.Text = "Please select stations from the list below ";
            // 
            // mLabelLine
            // 
            this.mLabelLine.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) | AnchorStyles.Right)));
            this.mLabelLine.BackColor = SystemColors.Control;
            this.mLabelLine.Location = new Point(-22, 76);
            this.mLabelLine.Margin = new Padding(0);
            this.mLabelLine.Name = "mLabelLine";
            this.mLabelLine.Size = new Size(514, 1);
            this.mLabelLine.TabIndex = 4;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = Properties.Resources.AllAnnotations_Info32;
            this.pictureBox1.Location = new Point(12, 12);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new Size(39, 39);
            this.pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 6;
            this.pictureBox1.TabStop = false;
            // 
            // mTitleLabel
            // 
            this.mTitleLabel.AutoSize = true;
            this.mTitleLabel.BackColor = Color.Transparent;
            this.mTitleLabel.Font = new Font("Tahoma", 10F, FontStyle.Bold, GraphicsUnit.Point, 238);
            this.mTitleLabel.Location = new Point(63, 12);
            this.mTitleLabel.Name = "mTitleLabel";
            this.mTitleLabel.Size = new Size(123, 17);
            this.mTitleLabel.TabIndex = 2;
            this.mTitleLabel.Text = "Manage stations";
            this.mTitleLabel.TextAlign = ContentAlignment.MiddleLeft;
            // 
            // selectStationLabel
            // 
            this.selectStationLabel.AutoSize = true;
            this.selectStationLabel.Location = new Point(63, 93);
            this.selectStationLabel.Name = "selectStationLabel";
            this.selectStationLabel.Size = new Size(82, 13);
            this.selectStationLabel.TabIndex = 5;
            this.selectStationLabel.Text = "_Select stations";
            // 
            // mListStationsFolder
            // 
            this.mListStationsFolder.AllowUserToAddRows = false;
            this.mListStationsFolder.AllowUserToDeleteRows = false;
            this.mListStationsFolder.AllowUserToResizeColumns = false;
            this.mListStationsFolder.AllowUserToResizeRows = false;
            this.mListStationsFolder.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
            this.mListStationsFolder.BackgroundColor = Color.White;
            this.mListStationsFolder.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.mListStationsFolder.Columns.AddRange(new DataGridViewColumn[] {
            this.SectionColumn,
            this.IncludeColumn});
            this.mListStationsFolder.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 238);
            this.mListStationsFolder.GridColor = SystemColors.ControlLight;
            this.mListStationsFolder.Location = new Point(66, 111);
            this.mListStationsFolder.MultiSelect = false;
            this.mListStationsFolder.Name = "mListStationsFolder";
            this.mListStationsFolder.RowHeadersVisible = false;
            this.mListStationsFolder.ScrollBars = ScrollBars.Vertical;
            this.mListStationsFolder.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.mListStationsFolder.Size = new Size(372, 334);
            this.mListStationsFolder.TabIndex = 4;
            // 
            // SectionColumn
            // 
            this.SectionColumn.DataPropertyName = "Name";
            this.SectionColumn.HeaderText = "Section Address";
            this.SectionColumn.Name = "SectionColumn";
            this.SectionColumn.ReadOnly = true;
            // 
            // IncludeColumn
            // 
            this.IncludeColumn.DataPropertyName = "State";
            this.IncludeColumn.FalseValue = global::Studio.View.Module.IEC103.Workers.S30.StationFolder.StationState.disabled;
            this.IncludeColumn.HeaderText = "Include in scan";
            this.IncludeColumn.IndeterminateValue = global::Studio.View.Module.IEC103.Workers.S30.StationFolder.StationState.notPresent;
            this.IncludeColumn.Name = "IncludeColumn";
            this.IncludeColumn.Resizable = DataGridViewTriState.True;
            this.IncludeColumn.TrueValue = global::Studio.View.Module.IEC103.Workers.S30.StationFolder.StationState.active;
            // 
            // mCloseButton
            // 
            this.mCloseButton.AutoSize = true;
            this.mCloseButton.DialogResult = DialogResult.Cancel;
            this.mCloseButton.Location = new Point(414, 3);
            this.mCloseButton.Name = "mCloseButton";
            this.mCloseButton.Size = new Size(75, 25);
            this.mCloseButton.TabIndex = 3;
            this.mCloseButton.Text = "&Close";
            this.mCloseButton.UseVisualStyleBackColor = true;
            // 
            // okBtn
            // 
            this.okBtn.AutoSize = true;
            this.okBtn.Location = new Point(333, 3);
            this.okBtn.Name = "okBtn";
            this.okBtn.Size = new Size(75, 25);
            this.okBtn.TabIndex = 2;
            this.okBtn.Text = "OK";
            this.okBtn.UseVisualStyleBackColor = true;
            this.okBtn.Click += new EventHandler(this.OKBtn_Click);
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.Controls.Add(this.mCloseButton);
            this.flowLayoutPanel1.Controls.Add(this.okBtn);
            this.flowLayoutPanel1.Dock = DockStyle.Bottom;
            this.flowLayoutPanel1.FlowDirection = FlowDirection.RightToLeft;
            this.flowLayoutPanel1.Location = new Point(0, 469);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new Size(492, 31);
            this.flowLayoutPanel1.TabIndex = 3;
            // 
            // ManageStationDialog
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(492, 500);
            this.ControlBox = false;
            this.Controls.Add(this.flowLayoutPanel1);
            this.Controls.Add(this.panel1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Name = "ManageStationDialog";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Manage Stations";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((ISupportInitialize)(this.pictureBox1)).EndInit();
            ((ISupportInitialize)(this.mListStationsFolder)).EndInit();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion

        #region Controls

        private IContainer components;

        private DataGridView mListStationsFolder;

        private Panel panel1;
        private Label selectStationLabel;
        private Button mCloseButton;
        protected Button okBtn;
        private FlowLayoutPanel flowLayoutPanel1;

        private PictureBox pictureBox1;
        private Label mTitleLabel;
        private Label mLabelLine;
        private Label mLabelInformation;
        private DataGridViewTextBoxColumn SectionColumn;
        private DataGridViewCheckBoxColumn IncludeColumn;
        #endregion
    }
}
