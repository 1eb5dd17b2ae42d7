/*
 * Lets the user pick an existing folder for the index, then moves the wizard on to the
 * OperationProgress page. Typing or browsing changes the text box. Its TextChanged handler checks
 * that the folder exists, colours the box, enables or disables Next and raises the page-changed
 * event. IndexPath gives the box's current text to later steps.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

using Melrovex.Globalization;

namespace TORVATRA.Wizard.Pages.Others
{
	/// <summary>
	/// Index models page.
	/// </summary>
	public class IndexModelsPage : TORVATRAPageBase
	{
        #region Private Fields

		private IContainer components = null;
		private Button mBrowseButton;
		private Label mIndexDescriptionLabel;
		private Label mBuildIndexLabel;
		private TextBox mIndexTextBox;
		private Label mIndexPathLabel;
		private FolderBrowserDialog mFolderDialog;
		private TableLayoutPanel tableLayoutPanel1;

		#endregion Private Fields

		#region Constructor

		public IndexModelsPage()
		{
            mName = "IndexModels";
			InitializeComponent();
            SetControlsTextInCurentLanguage();

            // Registers OperationProgress as a follow-on page, the same name that Next returns.
            mNextPages.Add("OperationProgress", false);
		}

        private void SetControlsTextInCurentLanguage()
        {
            this.mIndexPathLabel.Text = LanguageResources.GetString("IndexPath");
            this.mBuildIndexLabel.Text = LanguageResources.GetString("BuildIndex");
            this.mIndexDescriptionLabel.Text = LanguageResources.GetString("IndexModelsPageMainDescription");

            this.mBrowseButton.Text = LanguageResources.GetString("Browse");

            this.mNextText = LanguageResources.GetString("&Index");
        }

		#endregion Constructor

        /// <summary>
        /// Returns the raw text as typed or browsed; folder existence is tested only in the
        /// TextChanged handler, not here.
        /// </summary>
        public string IndexPath
        {
            get
            {
                return mIndexTextBox.Text;
            }
        }

        #region Public Methods

        public override void ChangeLanguage()
        {
            SetControlsTextInCurentLanguage();
            base.ChangeLanguage();
        }

		#endregion Public Methods

		#region UserControl Events

		
		private void mBrowseButton_Click(object sender, EventArgs e)
		{
			// A cancelled dialog leaves the path unchanged; an accepted one sets the text, which
			// fires the TextChanged check.
			if (mFolderDialog.ShowDialog() == DialogResult.OK)
			{
				mIndexTextBox.Text = mFolderDialog.SelectedPath;
			}
		}

        public override string Next
        {
            get 
            { 
                return "OperationProgress";
            }
        }
		#endregion UserControl Events

		private void mIndexTextBox_TextChanged(object sender, EventArgs e)
		{
			// An empty or missing path fails Directory.Exists, so Next is disabled and the box
			// turns light red.
			if (Directory.Exists(mIndexTextBox.Text))
			{
                NextEnabled = true;
				mIndexTextBox.BackColor = Color.White;
			}
			else
			{
				mIndexTextBox.BackColor = Color.FromArgb(255, 110, 110);
				NextEnabled = false;
			}

			// Raised after every edit, valid or not, so each change of NextEnabled is reported.
			SendPageChangedEvent();
		}
		
		#region Protected Methods

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion Protected Methods
		
		/// <summary>
		/// Lays the page out as a four-column grid with 20-pixel side columns; the description row
		/// takes all spare height, and the path label, text box and Browse button sit in the lower
		/// rows.
		/// </summary>
		private void InitializeComponent()
		{
            ComponentResourceManager resources = new ComponentResourceManager(typeof(IndexModelsPage));
            this.mBrowseButton = new Button();
            this.mIndexDescriptionLabel = new Label();
            this.mBuildIndexLabel = new Label();
            this.mIndexTextBox = new TextBox();
            this.mIndexPathLabel = new Label();
            this.mFolderDialog = new FolderBrowserDialog();
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // mBrowseButton
            // 
            this.mBrowseButton.Dock = DockStyle.Fill;
            this.mBrowseButton.Location = new Point(542, 273);
            this.mBrowseButton.Name = "mBrowseButton";
            this.mBrowseButton.Size = new Size(75, 24);
            this.mBrowseButton.TabIndex = 15;
            this.mBrowseButton.Text = "B&rowse...";
            this.mBrowseButton.UseVisualStyleBackColor = true;
            this.mBrowseButton.Click += new System.EventHandler(this.mBrowseButton_Click);
            // 
            // mIndexDescriptionLabel
            // 
            this.tableLayoutPanel1.SetColumnSpan(this.mIndexDescriptionLabel, 2);
            this.mIndexDescriptionLabel.Dock = DockStyle.Fill;
            this.mIndexDescriptionLabel.Font = new Font("Tahoma", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            this.mIndexDescriptionLabel.ForeColor = System.Drawing.SystemColors.ControlText;
            this.mIndexDescriptionLabel.Location = new Point(23, 43);
            this.mIndexDescriptionLabel.Name = "mIndexDescriptionLabel";
            this.mIndexDescriptionLabel.Size = new Size(594, 194);
            this.mIndexDescriptionLabel.TabIndex = 14;
            this.mIndexDescriptionLabel.Text = resources.GetString("mIndexDescriptionLabel.Text");
            // 
            // mBuildIndexLabel
            // 
            this.mBuildIndexLabel.AutoSize = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mBuildIndexLabel, 2);
            this.mBuildIndexLabel.Dock = DockStyle.Fill;
            this.mBuildIndexLabel.Font = new Font("Tahoma", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.mBuildIndexLabel.Location = new Point(23, 0);
            this.mBuildIndexLabel.Name = "mBuildIndexLabel";
            this.mBuildIndexLabel.Size = new Size(594, 23);
            this.mBuildIndexLabel.TabIndex = 13;
            this.mBuildIndexLabel.Text = "Build Index";
            this.mBuildIndexLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // mIndexTextBox
            // 
            this.mIndexTextBox.BackColor = Color.WhiteSmoke;
            this.mIndexTextBox.Dock = DockStyle.Fill;
            this.mIndexTextBox.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            this.mIndexTextBox.Location = new Point(23, 273);
            this.mIndexTextBox.Name = "mIndexTextBox";
            this.mIndexTextBox.Size = new Size(513, 21);
            this.mIndexTextBox.TabIndex = 12;
            this.mIndexTextBox.TextChanged += new System.EventHandler(this.mIndexTextBox_TextChanged);
            // 
            // mIndexPathLabel
            // 
            this.mIndexPathLabel.AutoSize = true;
            this.mIndexPathLabel.Location = new Point(23, 257);
            this.mIndexPathLabel.Name = "mIndexPathLabel";
            this.mIndexPathLabel.Size = new Size(64, 13);
            this.mIndexPathLabel.TabIndex = 11;
            this.mIndexPathLabel.Text = "Index Path:";
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Controls.Add(this.mBuildIndexLabel, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.mBrowseButton, 2, 5);
            this.tableLayoutPanel1.Controls.Add(this.mIndexDescriptionLabel, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.mIndexTextBox, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.mIndexPathLabel, 1, 4);
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Location = new Point(0, 100);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 7;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new Size(640, 320);
            this.tableLayoutPanel1.TabIndex = 16;
            // 
            // IndexModelsPage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.CancelEnabled = true;
            this.CancelVisible = true;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "IndexModelsPage";
            this.NextVisible = true;
            this.PreviousEnabled = true;
            this.PreviousVisible = true;
            this.Size = new Size(640, 420);
            this.Controls.SetChildIndex(this.tableLayoutPanel1, 0);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
	}
} 
