/*
 * An options page that edits the print header and footer settings held in the shared
 * StudioSettings.Default object. The constructor first fills the controls with built-in defaults,
 * then localizes the labels, then overwrites the controls with the stored values. Save writes the
 * control state back and persists it. Default resets only the controls, and RestoreData reloads
 * them from settings. Footer alignment maps combo index 0, 1 and 2 to Center, Far and Near, the
 * same way in every direction. The header preview is loaded from the text in the header path box,
 * not straight from settings.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Melrovex.Globalization;
using Studio.View.Controls;
using Studio.View.Library;
using Studio.View.Panel.Options.Properties;
using StudioSettings = Studio.Settings.Properties.Settings;

namespace Studio.View.Panel.Options.Pages
{
    public class PrintSetupPage : AbstractOptionsPage, IView
    {
        /// <summary>
        /// Category path for this page, returned as the same array instance on every call.
        /// </summary>
        private static readonly string[] OPTIONS_CATEGOTY = { "Application", "Print" };

        public PrintSetupPage(IOptionsPagesManager manager) : base(manager)
        {
            // The designer call has to come first because every later step reads or writes
            // controls it creates.
            InitializeComponent();
            // Defaults are applied before LoadSettings because LoadSettings keeps the built-in
            // footer text when the stored text is empty.
            InitializeDefaultSettings();
            ChangeLanguage();
            mHeaderImageBox.SizeMode = PictureBoxSizeMode.StretchImage;
            LoadSettings();

            // The footer height controls are hidden, so the 50 to 250 spinner is never shown to
            // the user.
            mFooterHeightLabel.Visible = false;
            mFooterHeightUpDown.Visible = false;
            // After this, every language switch re-runs ChangeLanguage, which re-reads alignment
            // and header path from settings.
            LanguageResources.Manager.LanguageChanged += new EventHandler(Manager_LanguageChanged);
        }

        void Manager_LanguageChanged(object sender, EventArgs e)
        {
            ChangeLanguage();
        }

        /// <summary>
        /// The rm argument is ignored, and texts always come from LanguageResources.
        /// </summary>
        public void ChangeLanguage(IResourceManager rm)
        {
            ChangeLanguage();
        }

        private void ChangeLanguage()
        {
            mInfoLabel.Text = LanguageResources.GetString("HereYouCanSetupDocumentPrintBehaviour");
            mBrowseButton.Text = LanguageResources.GetString("Browse");
            mSaveButton.Text = LanguageResources.GetString("Save");
            mDefaultButton.Text = LanguageResources.GetString("Default");
            Text = LanguageResources.GetString("FileSettingPrintConfigurator");
            // Clearing the items resets the selection, so the index is then re-selected from the
            // stored setting. An unsaved alignment choice is therefore replaced by the saved one
            // when the language changes.
            mTextalignComboBox.Items.Clear();
            mTextalignComboBox.Items.Add(LanguageResources.GetString("PrintCenter"));
            mTextalignComboBox.Items.Add(LanguageResources.GetString("PrintRight"));
            mTextalignComboBox.Items.Add(LanguageResources.GetString("PrintLeft"));
            StudioSettings setting = StudioSettings.Default;

            // There is no default branch, so a stored value outside these three leaves the combo
            // with no selection (index -1).
            switch (setting.SettingsPrintFooterTextAlign)
            {
                case StringAlignment.Center:
                    mTextalignComboBox.SelectedIndex = 0;
                    break;
                case StringAlignment.Far:
                    mTextalignComboBox.SelectedIndex = 1;
                    break;
                case StringAlignment.Near:
                    mTextalignComboBox.SelectedIndex = 2;
                    break;
            }

            SetPrintSetupHeaderImageLanguageText(setting);

            mFooterGroupBox.Text = LanguageResources.GetString("Footer");
            mHeaderGroupBox.Text = LanguageResources.GetString("Header");
            mDisplayItemsGroup.Text = LanguageResources.GetString("DisplayItems");
            mModelNumberCheckBox.Text = LanguageResources.GetString("ModelNumber");
            mPageNumberCheckBox.Text = LanguageResources.GetString("PageNumber");
            mPrintDateCheckBox.Text = LanguageResources.GetString("Date");
            mFileNameCheckBox.Text = LanguageResources.GetString("FileName");
            mFooterDisplayTextLabel.Text = LanguageResources.GetString("DisplayText");
            mFooterTextAlign.Text = LanguageResources.GetString("TextAlign");
            mSubstationCheckBox.Text = LanguageResources.GetString("Substation");
            mHeaderImage.Text = LanguageResources.GetString("HeaderImage");
        }

        /// <summary>
        /// A null or empty path shows the localized "Default" word. SaveSettings checks for that
        /// exact word to decide that no custom image was chosen.
        /// </summary>
        private void SetPrintSetupHeaderImageLanguageText(StudioSettings settings)
        {
            if (string.IsNullOrEmpty(settings.SettingsPrintHeaderImagePath))
            {
                mHeaderImageTextBox.Text = LanguageResources.GetString("Default");
            }
            else
            {
                mHeaderImageTextBox.Text = settings.SettingsPrintHeaderImagePath;
            }
        }

        /// <summary>
        /// Resets the controls only and writes nothing to settings until Save is pressed. The
        /// footer height is set to 100, within its 50 to 250 range.
        /// </summary>
        private void InitializeDefaultSettings()
        {
            mFileNameCheckBox.Checked = true;
            mPageNumberCheckBox.Checked = true;
            mPrintDateCheckBox.Checked = true;
            mSubstationCheckBox.Checked = false;
            mModelNumberCheckBox.Checked = true;
            mFooterHeightUpDown.Value = 100;

            mTextalignComboBox.Items.Clear();
            mTextalignComboBox.Items.Add(LanguageResources.GetString("PrintCenter"));
            mTextalignComboBox.Items.Add(LanguageResources.GetString("PrintRight"));
            mTextalignComboBox.Items.Add(LanguageResources.GetString("PrintLeft"));
            mTextalignComboBox.SelectedIndex = 0;

            mHeaderImageTextBox.Text = LanguageResources.GetString("Default");
            mFooterDisplayText.Text = "Tortenor Studio";
        }

        /// <summary>
        /// InitializeDefaultSettings resets only the path text, so the preview is set back to the
        /// embedded image here.
        /// </summary>
        private void mDefaultButton_Click(object sender, EventArgs e)
        {
            InitializeDefaultSettings();
            mHeaderImageBox.Image = Resources.Fennoza;
        }

        /// <summary>
        /// Copies every stored print setting into the controls and picks the header preview image.
        /// </summary>
        private void LoadSettings()
        {
            StudioSettings setting = StudioSettings.Default;
            mFileNameCheckBox.Checked = setting.SettingsPrintIsDocumentFileNameEnable;
            mPageNumberCheckBox.Checked = setting.SettingsPrintIsPageNumbersEnable;
            mPrintDateCheckBox.Checked = setting.SettingsPrintIsPrintDateEnable;
            mSubstationCheckBox.Checked = setting.SettingsPrintIsSubstationEnable;
            mModelNumberCheckBox.Checked = setting.SettingsPrintIsModelNumberEnable;

            switch (setting.SettingsPrintFooterTextAlign)
            {
                case StringAlignment.Center:
                    mTextalignComboBox.SelectedIndex = 0;
                    break;
                case StringAlignment.Far:
                    mTextalignComboBox.SelectedIndex = 1;
                    break;
                case StringAlignment.Near:
                    mTextalignComboBox.SelectedIndex = 2;
                    break;
            }

            // This must run before the Bitmap load below, because the bitmap is built from the
            // text box contents.
            SetPrintSetupHeaderImageLanguageText(setting);

            bool loadDefaultImage = true;
            // File.Exists is false for a null, empty or missing path. In those cases, and when the
            // file cannot be decoded as an image, the embedded image is shown instead.
            if (File.Exists(setting.SettingsPrintHeaderImagePath))
            {
                try
                {
                    mHeaderImageBox.Image = new Bitmap(mHeaderImageTextBox.Text);
                    loadDefaultImage = false;
                }
                catch
                {
                    loadDefaultImage = true;
                }
            }

            if (loadDefaultImage)
            {
                mHeaderImageBox.Image = Resources.Fennoza;
            }

            // An empty stored text keeps whatever footer text the control already holds, which is
            // the built-in default at construction.
            if (!string.IsNullOrEmpty(setting.SettingsPrintFooterDisplayText))
            {
                mFooterDisplayText.Text = setting.SettingsPrintFooterDisplayText;
            }
        }

        /// <summary>
        /// Copies the control state into the settings object and persists it with Save.
        /// </summary>
        private void SaveSettings()
        {
            StudioSettings setting = StudioSettings.Default;
            setting.SettingsPrintIsDocumentFileNameEnable = mFileNameCheckBox.Checked;
            setting.SettingsPrintIsPageNumbersEnable = mPageNumberCheckBox.Checked;
            setting.SettingsPrintIsPrintDateEnable = mPrintDateCheckBox.Checked;
            setting.SettingsPrintIsSubstationEnable = mSubstationCheckBox.Checked;
            setting.SettingsPrintIsModelNumberEnable = mModelNumberCheckBox.Checked;

            // An index of -1 matches no case, which leaves the stored alignment unchanged.
            switch (mTextalignComboBox.SelectedIndex)
            {
                case 0:
                    setting.SettingsPrintFooterTextAlign = StringAlignment.Center;
                    break;
                case 1:
                    setting.SettingsPrintFooterTextAlign = StringAlignment.Far;
                    break;
                case 2:
                    setting.SettingsPrintFooterTextAlign = StringAlignment.Near;
                    break;
            }

            if (string.IsNullOrEmpty(Path.GetExtension(setting.SettingsPrintHeaderImagePath)))
            {
                setting.SettingsPrintHeaderImagePath = string.Empty;
            }

            // If the box still shows the localized "Default" word, an empty path is stored.
            // Otherwise its text, for example a file picked through Browse, is stored as it is.
            if (mHeaderImageTextBox.Text.CompareTo(LanguageResources.GetString("Default")) != 0)
            {
                setting.SettingsPrintHeaderImagePath = mHeaderImageTextBox.Text;
            }
            else
            {
                setting.SettingsPrintHeaderImagePath = string.Empty;
            }
            // Text equal to the localized "SettingsFileReport" string is stored as empty. Any
            // other text, including an empty box, is stored exactly as typed.
            if (mFooterDisplayText.Text.CompareTo(LanguageResources.GetString("SettingsFileReport")) != 0)
            {
                setting.SettingsPrintFooterDisplayText = mFooterDisplayText.Text;
            }
            else
            {
                setting.SettingsPrintFooterDisplayText = string.Empty;
            }

            // Nothing reaches persistent storage until this call.
            setting.Save();
        }

        private void RepairHeaderImagePath()
        {
            StudioSettings setting = StudioSettings.Default;
        }

        /// <summary>
        /// Returns the shared static array itself, not a copy.
        /// </summary>
        public override string[] GetOptionsCategory()
        {
            return OPTIONS_CATEGOTY;
        }

        private void mSaveButton_Click(object sender, EventArgs e)
        {
            SaveSettings();
        }

        /// <summary>
        /// The path is written to the box before the image is decoded. If decoding fails, the box
        /// keeps the new path while the preview keeps the previous image, and the next Save stores
        /// that path.
        /// </summary>
        private void OnBrowseButtonClick(object sender, EventArgs e)
        {
            using (OpenFileDialog openFileDialog = new OpenFileDialog())
            {
                openFileDialog.Filter = "Images (*.BMP;*.JPG;*.GIF)|*.BMP;*.JPG;*.GIF";
                openFileDialog.RestoreDirectory = true;

                // Cancelling or choosing a file that no longer exists leaves both the box and the
                // preview unchanged.
                if (openFileDialog.ShowDialog() == DialogResult.OK && File.Exists(openFileDialog.FileName))
                {
                    mHeaderImageTextBox.Text = openFileDialog.FileName;
                    try
                    {
                        mHeaderImageBox.Image = new Bitmap(mHeaderImageTextBox.Text);
                    }
                    catch
                    {
                        // Nothing to do, image format is not valid.
                    }
                }
            }
        }

        /// <summary>
        /// Discards unsaved edits by reloading the controls from settings. Unlike LoadSettings, it
        /// assigns the footer text even when the stored text is empty. It reuses the existing combo
        /// items, so those items must already have been filled by ChangeLanguage.
        /// </summary>
        public override void RestoreData()
        {
            StudioSettings setting = StudioSettings.Default;
            mFileNameCheckBox.Checked = setting.SettingsPrintIsDocumentFileNameEnable;
            mPageNumberCheckBox.Checked = setting.SettingsPrintIsPageNumbersEnable;
            mPrintDateCheckBox.Checked = setting.SettingsPrintIsPrintDateEnable;
            mSubstationCheckBox.Checked = setting.SettingsPrintIsSubstationEnable;
            mModelNumberCheckBox.Checked = setting.SettingsPrintIsModelNumberEnable;
            mFooterDisplayText.Text = setting.SettingsPrintFooterDisplayText;

            SetPrintSetupHeaderImageLanguageText(setting);

            bool loadDefaultImage = true;
            if (File.Exists(setting.SettingsPrintHeaderImagePath))
            {
                try
                {
                    mHeaderImageBox.Image = new Bitmap(mHeaderImageTextBox.Text);
                    loadDefaultImage = false;
                }
                catch
                {
                    loadDefaultImage = true;
                }
            }

            if (loadDefaultImage)
            {
                mHeaderImageBox.Image = Resources.Fennoza;
            }

            switch (setting.SettingsPrintFooterTextAlign)
            {
                case StringAlignment.Center:
                    mTextalignComboBox.SelectedIndex = 0;
                    break;
                case StringAlignment.Far:
                    mTextalignComboBox.SelectedIndex = 1;
                    break;
                case StringAlignment.Near:
                    mTextalignComboBox.SelectedIndex = 2;
                    break;

            }
        }

        #region Component Designer generated code

        /// <summary>
        /// The only value given to this field is null, so the Dispose check only calls
        /// components.Dispose() when something else assigns it.
        /// </summary>
        private IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the page from one outer eight-row table: the info row, the header separator, the
        /// image path row, the display-items separator, the checkboxes, the footer separator, the
        /// footer fields and the buttons. Each nested table suspends layout during setup and
        /// resumes it at the end.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.mHeaderImage = new Label();
            this.mHeaderImageTextBox = new TextBox();
            this.mBrowseButton = new Button();
            this.mHeaderGroupBox = new CCSeparator();
            this.mPictureBox = new PictureBox();
            this.mDisplayItemsGroup = new CCSeparator();
            this.mFooterGroupBox = new CCSeparator();
            this.mTableLayoutPanel = new TableLayoutPanel();
            this.mInfoLabel = new Label();
            this.tableLayoutPanel4 = new TableLayoutPanel();
            this.mPageNumberCheckBox = new CheckBox();
            this.mModelNumberCheckBox = new CheckBox();
            this.mPrintDateCheckBox = new CheckBox();
            this.mFileNameCheckBox = new CheckBox();
            this.mSubstationCheckBox = new CheckBox();
            this.tableLayoutPanel6 = new TableLayoutPanel();
            this.mSaveButton = new Button();
            this.mDefaultButton = new Button();
            this.mHeaderImageBox = new PictureBox();
            this.tableLayoutPanel5 = new TableLayoutPanel();
            this.mFooterHeightLabel = new Label();
            this.mFooterDisplayTextLabel = new Label();
            this.mFooterTextAlign = new Label();
            this.mFooterHeightUpDown = new NumericUpDown();
            this.mFooterDisplayText = new TextBox();
            this.mTextalignComboBox = new ComboBox();
            this.tableLayoutPanel2 = new TableLayoutPanel();
            this.ccSeparator3 = new CCSeparator();
            this.ccSeparator4 = new CCSeparator();
            this.label4 = new Label();
            this.pictureBox1 = new PictureBox();
            this.ccSeparator5 = new CCSeparator();
            this.tableLayoutPanel3 = new TableLayoutPanel();
            this.label5 = new Label();
            this.label6 = new Label();
            this.label7 = new Label();
            this.tableLayoutPanel1.SuspendLayout();
            ((ISupportInitialize)(this.mPictureBox)).BeginInit();
            this.mTableLayoutPanel.SuspendLayout();
            this.tableLayoutPanel4.SuspendLayout();
            this.tableLayoutPanel6.SuspendLayout();
            ((ISupportInitialize)(this.mHeaderImageBox)).BeginInit();
            this.tableLayoutPanel5.SuspendLayout();
            ((ISupportInitialize)(this.mFooterHeightUpDown)).BeginInit();
            this.tableLayoutPanel2.SuspendLayout();
            ((ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.tableLayoutPanel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.mHeaderImage, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.mHeaderImageTextBox, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.mBrowseButton, 2, 2);
            this.tableLayoutPanel1.Location = new Point(49, 83);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 4;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 6F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 6F));
            this.tableLayoutPanel1.Size = new Size(350, 42);
            this.tableLayoutPanel1.TabIndex = 13;
            // 
            // mHeaderImage
            // 
            this.mHeaderImage.AutoSize = true;
            this.mHeaderImage.Dock = DockStyle.Fill;
            this.mHeaderImage.Location = new Point(3, 6);
            this.mHeaderImage.Name = "mHeaderImage";
            this.mHeaderImage.Size = new Size(77, 29);
            this.mHeaderImage.TabIndex = 2;
            this.mHeaderImage.Text = "Header image:";
            this.mHeaderImage.TextAlign = ContentAlignment.MiddleRight;
            // 
            // mHeaderImageTextBox
            // 
            this.mHeaderImageTextBox.Dock = DockStyle.Fill;
            this.mHeaderImageTextBox.Location = new Point(86, 9);
            this.mHeaderImageTextBox.Name = "mHeaderImageTextBox";
            this.mHeaderImageTextBox.ReadOnly = true;
            this.mHeaderImageTextBox.Size = new Size(203, 21);
            this.mHeaderImageTextBox.TabIndex = 6;
            this.mHeaderImageTextBox.Text = "Default";
            // 
            // mBrowseButton
            // 
            this.mBrowseButton.AutoSize = true;
            this.mBrowseButton.Location = new Point(295, 9);
            this.mBrowseButton.Name = "mBrowseButton";
            this.mBrowseButton.Size = new Size(52, 23);
            this.mBrowseButton.TabIndex = 14;
            this.mBrowseButton.Text = "Browse";
            this.mBrowseButton.UseVisualStyleBackColor = true;
            this.mBrowseButton.Click += new EventHandler(this.OnBrowseButtonClick);
            // 
            // mHeaderGroupBox
            // 
            this.mHeaderGroupBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.mHeaderGroupBox.BackColor = Color.Transparent;
            this.mTableLayoutPanel.SetColumnSpan(this.mHeaderGroupBox, 3);
            this.mHeaderGroupBox.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mHeaderGroupBox.LineColor = Color.LightGray;
            this.mHeaderGroupBox.LineThinness = 1F;
            this.mHeaderGroupBox.Location = new Point(0, 50);
            this.mHeaderGroupBox.Margin = new Padding(0);
            this.mHeaderGroupBox.Name = "mHeaderGroupBox";
            this.mHeaderGroupBox.Padding = new Padding(7, 0, 0, 0);
            this.mHeaderGroupBox.Size = new Size(799, 29);
            this.mHeaderGroupBox.TabIndex = 1;
            this.mHeaderGroupBox.Text = "Header";
            this.mHeaderGroupBox.TextFlags = TextFormatFlags.Default;
            // 
            // mPictureBox
            // 
            this.mPictureBox.Anchor = AnchorStyles.None;
            this.mPictureBox.Image = Resources.IconInfo32;
            this.mPictureBox.Location = new Point(7, 9);
            this.mPictureBox.Name = "mPictureBox";
            this.mPictureBox.Size = new Size(32, 32);
            this.mPictureBox.SizeMode = PictureBoxSizeMode.AutoSize;
            this.mPictureBox.TabIndex = 10;
            this.mPictureBox.TabStop = false;
            // 
            // mDisplayItemsGroup
            // 
            this.mDisplayItemsGroup.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.mDisplayItemsGroup.BackColor = Color.Transparent;
            this.mTableLayoutPanel.SetColumnSpan(this.mDisplayItemsGroup, 3);
            this.mDisplayItemsGroup.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mDisplayItemsGroup.LineColor = Color.LightGray;
            this.mDisplayItemsGroup.LineThinness = 1F;
            this.mDisplayItemsGroup.Location = new Point(0, 128);
            this.mDisplayItemsGroup.Margin = new Padding(0);
            this.mDisplayItemsGroup.Name = "mDisplayItemsGroup";
            this.mDisplayItemsGroup.Padding = new Padding(7, 0, 0, 0);
            this.mDisplayItemsGroup.Size = new Size(799, 20);
            this.mDisplayItemsGroup.TabIndex = 11;
            this.mDisplayItemsGroup.Text = "Display items ";
            this.mDisplayItemsGroup.TextFlags = TextFormatFlags.Default;
            // 
            // mFooterGroupBox
            // 
            this.mFooterGroupBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.mFooterGroupBox.BackColor = Color.Transparent;
            this.mTableLayoutPanel.SetColumnSpan(this.mFooterGroupBox, 3);
            this.mFooterGroupBox.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.mFooterGroupBox.LineColor = Color.LightGray;
            this.mFooterGroupBox.LineThinness = 1F;
            this.mFooterGroupBox.Location = new Point(0, 275);
            this.mFooterGroupBox.Margin = new Padding(0);
            this.mFooterGroupBox.Name = "mFooterGroupBox";
            this.mFooterGroupBox.Padding = new Padding(7, 0, 0, 0);
            this.mFooterGroupBox.Size = new Size(799, 20);
            this.mFooterGroupBox.TabIndex = 12;
            this.mFooterGroupBox.Text = "Footer";
            this.mFooterGroupBox.TextFlags = TextFormatFlags.Default;
            // 
            // mTableLayoutPanel
            // 
            this.mTableLayoutPanel.ColumnCount = 4;
            this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 46F));
            this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle());
            this.mTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 7F));
            this.mTableLayoutPanel.Controls.Add(this.mFooterGroupBox, 0, 5);
            this.mTableLayoutPanel.Controls.Add(this.mDisplayItemsGroup, 0, 3);
            this.mTableLayoutPanel.Controls.Add(this.mInfoLabel, 1, 0);
            this.mTableLayoutPanel.Controls.Add(this.mPictureBox, 0, 0);
            this.mTableLayoutPanel.Controls.Add(this.mHeaderGroupBox, 0, 1);
            this.mTableLayoutPanel.Controls.Add(this.tableLayoutPanel1, 1, 2);
            this.mTableLayoutPanel.Controls.Add(this.tableLayoutPanel4, 1, 4);
            this.mTableLayoutPanel.Controls.Add(this.tableLayoutPanel6, 1, 7);
            this.mTableLayoutPanel.Controls.Add(this.mHeaderImageBox, 0, 2);
            this.mTableLayoutPanel.Controls.Add(this.tableLayoutPanel5, 1, 6);
            this.mTableLayoutPanel.Dock = DockStyle.Fill;
            this.mTableLayoutPanel.Location = new Point(0, 0);
            this.mTableLayoutPanel.Name = "mTableLayoutPanel";
            this.mTableLayoutPanel.RowCount = 8;
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 50F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel.RowStyles.Add(new RowStyle());
            this.mTableLayoutPanel.Size = new Size(806, 478);
            this.mTableLayoutPanel.TabIndex = 0;
            // 
            // mInfoLabel
            // 
            this.mInfoLabel.BackColor = Color.Transparent;
            this.mInfoLabel.Dock = DockStyle.Fill;
            this.mInfoLabel.Font = new Font("Tahoma", 8.25F);
            this.mInfoLabel.ForeColor = Color.Gray;
            this.mInfoLabel.ImageAlign = ContentAlignment.MiddleLeft;
            this.mInfoLabel.Location = new Point(49, 0);
            this.mInfoLabel.Name = "mInfoLabel";
            this.mInfoLabel.Size = new Size(677, 50);
            this.mInfoLabel.TabIndex = 0;
            this.mInfoLabel.Text = "Here, you can setup document print behaviour";
            this.mInfoLabel.TextAlign = ContentAlignment.MiddleLeft;
            this.mInfoLabel.UseMnemonic = false;
            // 
            // tableLayoutPanel4
            // 
            this.tableLayoutPanel4.ColumnCount = 2;
            this.tableLayoutPanel4.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel4.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel4.Controls.Add(this.mPageNumberCheckBox, 0, 0);
            this.tableLayoutPanel4.Controls.Add(this.mModelNumberCheckBox, 0, 1);
            this.tableLayoutPanel4.Controls.Add(this.mPrintDateCheckBox, 0, 2);
            this.tableLayoutPanel4.Controls.Add(this.mFileNameCheckBox, 0, 3);
            this.tableLayoutPanel4.Controls.Add(this.mSubstationCheckBox, 0, 4);
            this.tableLayoutPanel4.Location = new Point(49, 161);
            this.tableLayoutPanel4.Name = "tableLayoutPanel4";
            this.tableLayoutPanel4.RowCount = 5;
            this.tableLayoutPanel4.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel4.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel4.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel4.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel4.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel4.Size = new Size(350, 111);
            this.tableLayoutPanel4.TabIndex = 14;
            // 
            // mPageNumberCheckBox
            // 
            this.mPageNumberCheckBox.AutoSize = true;
            this.mPageNumberCheckBox.Location = new Point(3, 3);
            this.mPageNumberCheckBox.Name = "mPageNumberCheckBox";
            this.mPageNumberCheckBox.Size = new Size(89, 17);
            this.mPageNumberCheckBox.TabIndex = 0;
            this.mPageNumberCheckBox.Text = "Page number";
            this.mPageNumberCheckBox.UseVisualStyleBackColor = true;
            // 
            // mModelNumberCheckBox
            // 
            this.mModelNumberCheckBox.AutoSize = true;
            this.mModelNumberCheckBox.Location = new Point(3, 26);
            this.mModelNumberCheckBox.Name = "mModelNumberCheckBox";
            this.mModelNumberCheckBox.Size = new Size(93, 17);
            this.mModelNumberCheckBox.TabIndex = 1;
            this.mModelNumberCheckBox.Text = "Model number";
            this.mModelNumberCheckBox.UseVisualStyleBackColor = true;
            // 
            // mPrintDateCheckBox
            // 
            this.mPrintDateCheckBox.AutoSize = true;
            this.mPrintDateCheckBox.Location = new Point(3, 49);
            this.mPrintDateCheckBox.Name = "mPrintDateCheckBox";
            this.mPrintDateCheckBox.Size = new Size(73, 17);
            this.mPrintDateCheckBox.TabIndex = 2;
            this.mPrintDateCheckBox.Text = "Print date";
            this.mPrintDateCheckBox.UseVisualStyleBackColor = true;
            // 
            // mFileNameCheckBox
            // 
            this.mFileNameCheckBox.AutoSize = true;
            this.mFileNameCheckBox.Location = new Point(3, 72);
            this.mFileNameCheckBox.Name = "mFileNameCheckBox";
            this.mFileNameCheckBox.Size = new Size(120, 17);
            this.mFileNameCheckBox.TabIndex = 3;
            this.mFileNameCheckBox.Text = "Document file name";
            this.mFileNameCheckBox.UseVisualStyleBackColor = true;
            // 
            // mSubstationCheckBox
            // 
            this.mSubstationCheckBox.AutoSize = true;
            this.mSubstationCheckBox.Location = new Point(3, 95);
            this.mSubstationCheckBox.Name = "mSubstationCheckBox";
            this.mSubstationCheckBox.Size = new Size(77, 17);
            this.mSubstationCheckBox.TabIndex = 4;
            this.mSubstationCheckBox.Text = "Substation";
            this.mSubstationCheckBox.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanel6
            // 
            this.tableLayoutPanel6.ColumnCount = 4;
            this.tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 3F));
            this.tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel6.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel6.Controls.Add(this.mSaveButton, 2, 0);
            this.tableLayoutPanel6.Controls.Add(this.mDefaultButton, 0, 0);
            this.tableLayoutPanel6.Dock = DockStyle.Left;
            this.tableLayoutPanel6.Location = new Point(49, 391);
            this.tableLayoutPanel6.Name = "tableLayoutPanel6";
            this.tableLayoutPanel6.RowCount = 1;
            this.tableLayoutPanel6.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel6.Size = new Size(350, 87);
            this.tableLayoutPanel6.TabIndex = 16;
            // 
            // mSaveButton
            // 
            this.mSaveButton.Location = new Point(91, 3);
            this.mSaveButton.Name = "mSaveButton";
            this.mSaveButton.Size = new Size(80, 26);
            this.mSaveButton.TabIndex = 2;
            this.mSaveButton.Text = "Save";
            this.mSaveButton.UseVisualStyleBackColor = true;
            this.mSaveButton.Click += new EventHandler(this.mSaveButton_Click);
            // 
            // mDefaultButton
            // 
            this.mDefaultButton.Location = new Point(3, 3);
            this.mDefaultButton.Name = "mDefaultButton";
            this.mDefaultButton.Size = new Size(79, 26);
            this.mDefaultButton.TabIndex = 0;
            this.mDefaultButton.Text = "Default";
            this.mDefaultButton.UseVisualStyleBackColor = true;
            this.mDefaultButton.Click += new EventHandler(this.mDefaultButton_Click);
            // 
            // mHeaderImageBox
            // 
            this.mHeaderImageBox.Dock = DockStyle.Fill;
            this.mHeaderImageBox.Location = new Point(3, 83);
            this.mHeaderImageBox.Name = "mHeaderImageBox";
            this.mHeaderImageBox.Size = new Size(40, 42);
            this.mHeaderImageBox.TabIndex = 17;
            this.mHeaderImageBox.TabStop = false;
            // 
            // tableLayoutPanel5
            // 
            this.tableLayoutPanel5.ColumnCount = 2;
            this.tableLayoutPanel5.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel5.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel5.Controls.Add(this.mFooterHeightLabel, 0, 2);
            this.tableLayoutPanel5.Controls.Add(this.mFooterDisplayTextLabel, 0, 0);
            this.tableLayoutPanel5.Controls.Add(this.mFooterTextAlign, 0, 1);
            this.tableLayoutPanel5.Controls.Add(this.mFooterHeightUpDown, 1, 2);
            this.tableLayoutPanel5.Controls.Add(this.mFooterDisplayText, 1, 0);
            this.tableLayoutPanel5.Controls.Add(this.mTextalignComboBox, 1, 1);
            this.tableLayoutPanel5.Location = new Point(49, 308);
            this.tableLayoutPanel5.Name = "tableLayoutPanel5";
            this.tableLayoutPanel5.RowCount = 3;
            this.tableLayoutPanel5.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel5.Size = new Size(350, 77);
            this.tableLayoutPanel5.TabIndex = 15;
            // 
            // mFooterHeightLabel
            // 
            this.mFooterHeightLabel.AutoSize = true;
            this.mFooterHeightLabel.Dock = DockStyle.Right;
            this.mFooterHeightLabel.Location = new Point(3, 54);
            this.mFooterHeightLabel.Name = "mFooterHeightLabel";
            this.mFooterHeightLabel.Size = new Size(76, 27);
            this.mFooterHeightLabel.TabIndex = 0;
            this.mFooterHeightLabel.Text = "Footer height:";
            this.mFooterHeightLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // mFooterDisplayTextLabel
            // 
            this.mFooterDisplayTextLabel.AutoSize = true;
            this.mFooterDisplayTextLabel.Dock = DockStyle.Right;
            this.mFooterDisplayTextLabel.Location = new Point(11, 0);
            this.mFooterDisplayTextLabel.Name = "mFooterDisplayTextLabel";
            this.mFooterDisplayTextLabel.Size = new Size(68, 27);
            this.mFooterDisplayTextLabel.TabIndex = 1;
            this.mFooterDisplayTextLabel.Text = "Display text:";
            this.mFooterDisplayTextLabel.TextAlign = ContentAlignment.MiddleRight;
            // 
            // mFooterTextAlign
            // 
            this.mFooterTextAlign.AutoSize = true;
            this.mFooterTextAlign.Dock = DockStyle.Right;
            this.mFooterTextAlign.Location = new Point(21, 27);
            this.mFooterTextAlign.Name = "mFooterTextAlign";
            this.mFooterTextAlign.Size = new Size(58, 27);
            this.mFooterTextAlign.TabIndex = 2;
            this.mFooterTextAlign.Text = "Text align:";
            this.mFooterTextAlign.TextAlign = ContentAlignment.MiddleRight;
            // 
            // mFooterHeightUpDown
            // 
            this.mFooterHeightUpDown.Location = new Point(85, 57);
            this.mFooterHeightUpDown.Maximum = new decimal(new int[] { 250, 0, 0, 0 });
            this.mFooterHeightUpDown.Minimum = new decimal(new int[] { 50, 0, 0, 0 });
            this.mFooterHeightUpDown.Name = "mFooterHeightUpDown";
            this.mFooterHeightUpDown.Size = new Size(120, 21);
            this.mFooterHeightUpDown.TabIndex = 3;
            this.mFooterHeightUpDown.Value = new decimal(new int[] { 100, 0, 0, 0 });
            // 
            // mFooterDisplayText
            // 
            this.mFooterDisplayText.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.mFooterDisplayText.Location = new Point(85, 3);
            this.mFooterDisplayText.Name = "mFooterDisplayText";
            this.mFooterDisplayText.Size = new Size(262, 21);
            this.mFooterDisplayText.TabIndex = 4;
            // 
            // mTextalignComboBox
            // 
            this.mTextalignComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.mTextalignComboBox.FormattingEnabled = true;
            this.mTextalignComboBox.Location = new Point(85, 30);
            this.mTextalignComboBox.Name = "mTextalignComboBox";
            this.mTextalignComboBox.Size = new Size(121, 21);
            this.mTextalignComboBox.TabIndex = 5;
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 4;
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 46F));
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 7F));
            this.tableLayoutPanel2.Controls.Add(this.ccSeparator3, 0, 4);
            this.tableLayoutPanel2.Controls.Add(this.ccSeparator4, 0, 3);
            this.tableLayoutPanel2.Controls.Add(this.label4, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.pictureBox1, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.ccSeparator5, 0, 1);
            this.tableLayoutPanel2.Location = new Point(0, 0);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 5;
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel2.Size = new Size(200, 100);
            this.tableLayoutPanel2.TabIndex = 0;
            // 
            // ccSeparator3
            // 
            this.ccSeparator3.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.ccSeparator3.BackColor = Color.Transparent;
            this.tableLayoutPanel2.SetColumnSpan(this.ccSeparator3, 3);
            this.ccSeparator3.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.ccSeparator3.LineColor = Color.LightGray;
            this.ccSeparator3.LineThinness = 1F;
            this.ccSeparator3.Location = new Point(0, 80);
            this.ccSeparator3.Margin = new Padding(0);
            this.ccSeparator3.Name = "ccSeparator3";
            this.ccSeparator3.Padding = new Padding(7, 0, 0, 0);
            this.ccSeparator3.Size = new Size(193, 20);
            this.ccSeparator3.TabIndex = 12;
            this.ccSeparator3.Text = "Footer";
            this.ccSeparator3.TextFlags = TextFormatFlags.Default;
            // 
            // ccSeparator4
            // 
            this.ccSeparator4.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.ccSeparator4.BackColor = Color.Transparent;
            this.tableLayoutPanel2.SetColumnSpan(this.ccSeparator4, 3);
            this.ccSeparator4.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.ccSeparator4.LineColor = Color.LightGray;
            this.ccSeparator4.LineThinness = 1F;
            this.ccSeparator4.Location = new Point(0, 60);
            this.ccSeparator4.Margin = new Padding(0);
            this.ccSeparator4.Name = "ccSeparator4";
            this.ccSeparator4.Padding = new Padding(7, 0, 0, 0);
            this.ccSeparator4.Size = new Size(193, 20);
            this.ccSeparator4.TabIndex = 11;
            this.ccSeparator4.Text = "Display items ";
            this.ccSeparator4.TextFlags = TextFormatFlags.Default;
            // 
            // label4
            // 
            this.label4.BackColor = Color.Transparent;
            this.label4.Dock = DockStyle.Fill;
            this.label4.Font = new Font("Tahoma", 8.25F);
            this.label4.ForeColor = Color.Gray;
            this.label4.ImageAlign = ContentAlignment.MiddleLeft;
            this.label4.Location = new Point(49, 0);
            this.label4.Name = "label4";
            this.label4.Size = new Size(71, 20);
            this.label4.TabIndex = 0;
            this.label4.Text = "Here, you can setup document print behaviour";
            this.label4.TextAlign = ContentAlignment.MiddleLeft;
            this.label4.UseMnemonic = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Anchor = AnchorStyles.None;
            this.pictureBox1.Image = Resources.IconInfo32;
            this.pictureBox1.Location = new Point(7, 3);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new Size(32, 14);
            this.pictureBox1.SizeMode = PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 10;
            this.pictureBox1.TabStop = false;
            // 
            // ccSeparator5
            // 
            this.ccSeparator5.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.ccSeparator5.BackColor = Color.Transparent;
            this.tableLayoutPanel2.SetColumnSpan(this.ccSeparator5, 3);
            this.ccSeparator5.Font = new Font("Tahoma", 8.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            this.ccSeparator5.LineColor = Color.LightGray;
            this.ccSeparator5.LineThinness = 1F;
            this.ccSeparator5.Location = new Point(0, 20);
            this.ccSeparator5.Margin = new Padding(0);
            this.ccSeparator5.Name = "ccSeparator5";
            this.ccSeparator5.Padding = new Padding(7, 0, 0, 0);
            this.ccSeparator5.Size = new Size(193, 20);
            this.ccSeparator5.TabIndex = 1;
            this.ccSeparator5.Text = "Header";
            this.ccSeparator5.TextFlags = TextFormatFlags.Default;
            // 
            // tableLayoutPanel3
            // 
            this.tableLayoutPanel3.ColumnCount = 3;
            this.tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle());
            this.tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 81F));
            this.tableLayoutPanel3.Controls.Add(this.label5, 0, 1);
            this.tableLayoutPanel3.Controls.Add(this.label6, 0, 2);
            this.tableLayoutPanel3.Location = new Point(0, 0);
            this.tableLayoutPanel3.Name = "tableLayoutPanel3";
            this.tableLayoutPanel3.RowCount = 3;
            this.tableLayoutPanel3.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel3.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel3.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel3.Size = new Size(200, 100);
            this.tableLayoutPanel3.TabIndex = 0;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new Point(3, 20);
            this.label5.Name = "label5";
            this.label5.Size = new Size(35, 13);
            this.label5.TabIndex = 2;
            this.label5.Text = "label5";
            this.label5.TextAlign = ContentAlignment.MiddleRight;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new Point(3, 40);
            this.label6.Name = "label6";
            this.label6.Size = new Size(35, 13);
            this.label6.TabIndex = 3;
            this.label6.Text = "label6";
            this.label6.TextAlign = ContentAlignment.MiddleRight;
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new Point(3, 0);
            this.label7.Name = "label7";
            this.label7.Size = new Size(35, 13);
            this.label7.TabIndex = 4;
            this.label7.Text = "label7";
            // 
            // PrintSetupPage
            // 
            this.AutoScaleMode = AutoScaleMode.Inherit;
            this.AutoScrollMinSize = new Size(330, 180);
            this.BackColor = Color.White;
            this.Controls.Add(this.mTableLayoutPanel);
            this.Name = "PrintSetupPage";
            this.Size = new Size(806, 478);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            ((ISupportInitialize)(this.mPictureBox)).EndInit();
            this.mTableLayoutPanel.ResumeLayout(false);
            this.mTableLayoutPanel.PerformLayout();
            this.tableLayoutPanel4.ResumeLayout(false);
            this.tableLayoutPanel4.PerformLayout();
            this.tableLayoutPanel6.ResumeLayout(false);
            ((ISupportInitialize)(this.mHeaderImageBox)).EndInit();
            this.tableLayoutPanel5.ResumeLayout(false);
            this.tableLayoutPanel5.PerformLayout();
            ((ISupportInitialize)(this.mFooterHeightUpDown)).EndInit();
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            ((ISupportInitialize)(this.pictureBox1)).EndInit();
            this.tableLayoutPanel3.ResumeLayout(false);
            this.tableLayoutPanel3.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion

        private TableLayoutPanel tableLayoutPanel1;
        private Label mHeaderImage;
        /// <summary>
        /// The box is read-only, so its text changes only in code. It holds either a file path or
        /// the localized "Default" word.
        /// </summary>
        private TextBox mHeaderImageTextBox;
        private Button mBrowseButton;
        private CCSeparator mHeaderGroupBox;
        private TableLayoutPanel mTableLayoutPanel;
        private CCSeparator mFooterGroupBox;
        private CCSeparator mDisplayItemsGroup;
        private PictureBox mPictureBox;
        private TableLayoutPanel tableLayoutPanel2;
        private CCSeparator ccSeparator3;
        private CCSeparator ccSeparator4;
        private Label label4;
        private PictureBox pictureBox1;
        private CCSeparator ccSeparator5;
        private TableLayoutPanel tableLayoutPanel3;
        private Label label5;
        private Label label6;
        private Label label7;
        private Label mInfoLabel;
        private TableLayoutPanel tableLayoutPanel4;
        private CheckBox mPageNumberCheckBox;
        private CheckBox mModelNumberCheckBox;
        private CheckBox mPrintDateCheckBox;
        private CheckBox mFileNameCheckBox;
        private CheckBox mSubstationCheckBox;
        private TableLayoutPanel tableLayoutPanel5;
        private Label mFooterHeightLabel;
        private Label mFooterDisplayTextLabel;
        private Label mFooterTextAlign;
        /// <summary>
        /// Limited by the designer to a range of 50 to 250, with a starting value of 100.
        /// </summary>
        private NumericUpDown mFooterHeightUpDown;
        private TextBox mFooterDisplayText;
        /// <summary>
        /// The list is drop-down only, so SelectedIndex is always -1 or an item position, and the
        /// order of the items fixes the alignment mapping.
        /// </summary>
        private ComboBox mTextalignComboBox;
        private TableLayoutPanel tableLayoutPanel6;
        private Button mDefaultButton;
        private Button mSaveButton;
        private PictureBox mHeaderImageBox;
    }
}
