/*
 * A wizard page that shows languages as a checkable list and reports which ones are checked, along
 * with an "only selected" checkbox exposed through ShowOnlySelected. The Languages setter fills
 * the list from a code-to-checked dictionary, with a name column and a "[ code ]" column, and the
 * getter reads the codes back from that second column. A null dictionary disables the list and the
 * checkbox and shows one placeholder row. Control texts come from LanguageResources at
 * construction and again on ChangeLanguage.
 */
using TORVATRA.Driver.Common;
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using Melrovex.Globalization;

namespace TORVATRA.Wizard.Pages.AddRemove
{
    public class AddSelectLanguagePage : TORVATRAPageBase
    {
        private System.ComponentModel.IContainer components;
        private Label mWelcomeDescriptionLabel;
        private Label mAddSelectLanguageLabel;
        private ListView mLangageListView;
        private CheckBox mOnlySelectedLanguages;
        private Label mOnlySelectedDescriptionLabel;
        private ColumnHeader mLanguageCodeColumn;
        private ColumnHeader mLanguageNameColumn;
        private TableLayoutPanel tableLayoutPanel1;

        public bool ShowOnlySelected
        {
            get
            {
                return mOnlySelectedLanguages.Checked;
            }
        }

        /// <summary>
        /// Set and get language information from control, key is language code, value is "checked" or not.
        /// </summary>
        public Dictionary<string, bool> Languages
        {
            get
            {
                Dictionary<string, bool> languages = new Dictionary<string, bool>();

                //if something is in it
                if(!(mLangageListView.Items.Count == 1 && mLangageListView.Items[0].SubItems.Count < 2))
                {
                    foreach (ListViewItem item in mLangageListView.Items)
                    {
                       string key = item.SubItems[1].Text;
                        // The setter writes codes as "[ xx ]", so for "[ en ]" Substring(2, 2)
                        // returns "en"; this only round-trips two-character codes.
                        key = key.Substring(2, 2);
                        languages.Add(key, item.Checked);
                    }
                }
                return languages;
            }
            set
            {
                mLangageListView.Items.Clear();
                // Sorting applies to the item text, which is the language name column, not the
                // code.
                mLangageListView.Sorting = SortOrder.Ascending;
                if (value != null)
                {
                    mLangageListView.CheckBoxes = true;
                    mLangageListView.Enabled = true;
                    mOnlySelectedLanguages.Enabled = true;

                    foreach (string key in value.Keys)
                    {
                        // The display name is the code's translation with its first letter
                        // uppercased; UppercaseFirstChar throws if that translation is null or
                        // empty.
                        ListViewItem item = new ListViewItem(new string[] { UppercaseFirstChar(ISO6391LanguageCodes.GetLanguageTranslationFromCode(key)),String.Format("[ {0} ]", key) });
                        item.Checked = value[key];
                        mLangageListView.Items.Add(item);
                    }
                }
                else
                {
                    mLangageListView.CheckBoxes = false;
                    mLangageListView.Enabled = false;
                    mOnlySelectedLanguages.Enabled = false;
                    mLangageListView.Items.Add(LanguageResources.GetString("NoLanguagesAvailable"));
                }

                // Setting -1 sizes the name column to its longest item before the -2 autosize is
                // applied.
                mLangageListView.Columns[0].Width = -1; //les columns automatically the width
                mLangageListView.Columns[0].Width = -2; //les columns automatically the width
            }
        }

        private string UppercaseFirstChar(string str)
        {
            if (string.IsNullOrEmpty(str))
            {
                throw new ArgumentNullException("str");
            }
            // For example, "english" becomes "English".
            return char.ToUpper(str[0]) + str.Substring(1, str.Length - 1);
        }

        public AddSelectLanguagePage()
        {
            mName = "AddSelectLanguage";
            InitializeComponent();
            SetControlsTextInCurentLanguage();
            // Registers the only follow-on page, which matches what Next returns.
            mNextPages.Add("AddSelectModels", false);
        }

        private void SetControlsTextInCurentLanguage()
        {
            mOnlySelectedDescriptionLabel.Text = LanguageResources.GetString("SelectLanguagePageOnlySelectedLangDescription");
            mOnlySelectedLanguages.Text = LanguageResources.GetString("Only_SelectedLanguages");
            mLanguageCodeColumn.Text = LanguageResources.GetString("Code");
            mLanguageNameColumn.Text = LanguageResources.GetString("LanguageColumn");
            mAddSelectLanguageLabel.Text = LanguageResources.GetString("SelectLanguagePageMainText");
            mWelcomeDescriptionLabel.Text = LanguageResources.GetString("SelectLanguagePageMainDescription");
        }

        public override void ChangeLanguage()
        {
            SetControlsTextInCurentLanguage();
            // This page's labels are refreshed before the base class handles its own.
            base.ChangeLanguage();
        }

        public override string Next
        {
            get
            {
                return "AddSelectModels";
            }
        }

        #region Events

        private void mLangageListView_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // ItemCheck fires before the state changes, so if the item being toggled is the only
            // checked one, keeping its current value stops the user from unchecking the last
            // language; checking further items is still allowed.
            if (mLangageListView.CheckedIndices.Count == 1 //it contains
                && mLangageListView.CheckedIndices.Contains(e.Index))
            {
                e.NewValue = e.CurrentValue;
            }
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The list spans two columns and two rows, with the checkbox and its description to its
        /// right; the texts set here are replaced by SetControlsTextInCurentLanguage right after
        /// this call.
        /// </summary>
        private void InitializeComponent()
        {
            mWelcomeDescriptionLabel = new Label();
            mAddSelectLanguageLabel = new Label();
            mLangageListView = new ListView();
            mLanguageNameColumn = new ColumnHeader();
            mLanguageCodeColumn = new ColumnHeader();
            mOnlySelectedLanguages = new CheckBox();
            mOnlySelectedDescriptionLabel = new Label();
            tableLayoutPanel1 = new TableLayoutPanel();
            tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // mWelcomeDescriptionLabel
            // 
            mWelcomeDescriptionLabel.AutoSize = true;
            tableLayoutPanel1.SetColumnSpan(mWelcomeDescriptionLabel, 4);
            mWelcomeDescriptionLabel.Dock = DockStyle.Fill;
            mWelcomeDescriptionLabel.Font = new Font("Tahoma", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            mWelcomeDescriptionLabel.Location = new Point(23, 25);
            mWelcomeDescriptionLabel.Name = "mWelcomeDescriptionLabel";
            mWelcomeDescriptionLabel.Size = new Size(586, 34);
            mWelcomeDescriptionLabel.TabIndex = 14;
            mWelcomeDescriptionLabel.Text = "Please select one or more languages from the list and click 'Next'. Only the languages avaialbe for the selected source are listed.";
            // 
            // mAddSelectLanguageLabel
            // 
            mAddSelectLanguageLabel.AutoEllipsis = true;
            mAddSelectLanguageLabel.AutoSize = true;
            tableLayoutPanel1.SetColumnSpan(mAddSelectLanguageLabel, 4);
            mAddSelectLanguageLabel.Dock = DockStyle.Fill;
            mAddSelectLanguageLabel.Font = new Font("Tahoma", 14.25F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            mAddSelectLanguageLabel.Location = new Point(23, 0);
            mAddSelectLanguageLabel.Name = "mAddSelectLanguageLabel";
            mAddSelectLanguageLabel.Size = new Size(586, 25);
            mAddSelectLanguageLabel.TabIndex = 13;
            mAddSelectLanguageLabel.Text = "Add Data Models - Select Languages";
            mAddSelectLanguageLabel.TextAlign = ContentAlignment.MiddleCenter;
            // 
            // mLangageListView
            // 
            mLangageListView.CheckBoxes = true;
            mLangageListView.Columns.AddRange(new ColumnHeader[] { mLanguageNameColumn, mLanguageCodeColumn });
            tableLayoutPanel1.SetColumnSpan(mLangageListView, 2);
            mLangageListView.Dock = DockStyle.Fill;
            mLangageListView.HeaderStyle = ColumnHeaderStyle.None;
            mLangageListView.Location = new Point(23, 69);
            mLangageListView.Name = "mLangageListView";
            tableLayoutPanel1.SetRowSpan(mLangageListView, 2);
            mLangageListView.Size = new Size(396, 228);
            mLangageListView.TabIndex = 15;
            mLangageListView.UseCompatibleStateImageBehavior = false;
            mLangageListView.View = View.Details;
            mLangageListView.ItemCheck += new ItemCheckEventHandler(mLangageListView_ItemCheck);
            // 
            // mLanguageNameColumn
            // 
            mLanguageNameColumn.Text = "Language";
            mLanguageNameColumn.Width = 75;
            // 
            // mLanguageCodeColumn
            // 
            mLanguageCodeColumn.Text = "Code";
            mLanguageCodeColumn.Width = 94;
            // 
            // mOnlySelectedLanguages
            // 
            mOnlySelectedLanguages.AutoSize = true;
            mOnlySelectedLanguages.Dock = DockStyle.Fill;
            mOnlySelectedLanguages.Font = new Font("Tahoma", 9F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(238)));
            mOnlySelectedLanguages.Location = new Point(432, 69);
            mOnlySelectedLanguages.Name = "mOnlySelectedLanguages";
            mOnlySelectedLanguages.Size = new Size(177, 19);
            mOnlySelectedLanguages.TabIndex = 16;
            mOnlySelectedLanguages.Text = "Only &selected languages";
            mOnlySelectedLanguages.UseVisualStyleBackColor = true;
            // 
            // mOnlySelectedDescriptionLabel
            // 
            mOnlySelectedDescriptionLabel.AutoEllipsis = true;
            mOnlySelectedDescriptionLabel.Dock = DockStyle.Fill;
            mOnlySelectedDescriptionLabel.Font = new Font("Tahoma", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(238)));
            mOnlySelectedDescriptionLabel.ForeColor = SystemColors.ControlText;
            mOnlySelectedDescriptionLabel.Location = new Point(432, 91);
            mOnlySelectedDescriptionLabel.Name = "mOnlySelectedDescriptionLabel";
            mOnlySelectedDescriptionLabel.Size = new Size(177, 209);
            mOnlySelectedDescriptionLabel.TabIndex = 17;
            mOnlySelectedDescriptionLabel.Text = "When this option is checked, only the data models with support for at least one of the selected languages, will appear in model selection page.";
            // 
            // tableLayoutPanel1
            // 
            tableLayoutPanel1.ColumnCount = 6;
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 7F));
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
            tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            tableLayoutPanel1.Controls.Add(mAddSelectLanguageLabel, 1, 0);
            tableLayoutPanel1.Controls.Add(mOnlySelectedDescriptionLabel, 4, 4);
            tableLayoutPanel1.Controls.Add(mWelcomeDescriptionLabel, 1, 1);
            tableLayoutPanel1.Controls.Add(mOnlySelectedLanguages, 4, 3);
            tableLayoutPanel1.Controls.Add(mLangageListView, 1, 3);
            tableLayoutPanel1.Dock = DockStyle.Fill;
            tableLayoutPanel1.Location = new Point(0, 100);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.RowCount = 6;
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 7F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle());
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            tableLayoutPanel1.Size = new Size(632, 320);
            tableLayoutPanel1.TabIndex = 18;
            // 
            // AddSelectLanguagePage
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            CancelEnabled = true;
            CancelVisible = true;
            this.Controls.Add(tableLayoutPanel1);
            this.Name = "AddSelectLanguagePage";
            NextEnabled = true;
            NextVisible = true;
            this.Size = new Size(632, 420);
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
