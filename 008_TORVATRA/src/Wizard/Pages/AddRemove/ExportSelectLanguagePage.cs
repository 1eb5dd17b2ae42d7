/*
 * Shows a wizard page where the user ticks which languages to export. The Languages setter fills a
 * two-column list from a code-to-checked map, with the translated name in the first column and the
 * code as "[ xx ]" in the second. The getter rebuilds the map by cutting the code back out of that
 * text. A null map disables the list and the check box and shows one placeholder row. The
 * ItemCheck handler keeps at least one row checked.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TORVATRA.Driver.Common;
using Melrovex.Globalization;

namespace TORVATRA.Wizard.Pages.AddRemove
{
  public class ExportSelectLanguagePage : TORVATRAPageBase
  {
    private System.ComponentModel.IContainer components = null;
    private Label mWelcomeDescriptionLabel;
    private Label mAddSelectLanguageLabel;
    private ListView mLangageListView;
    private CheckBox mOnlySelectedLanguages;
    private Label mOnlySelectedDescriptionLabel;
    private ColumnHeader mLanguageCodeColumn;
    private ColumnHeader mLanguageNameColumn;
    private TableLayoutPanel tableLayoutPanel1;

    /// <summary>
    /// Reads the check box live, so its value is whatever the user last set, even while the check
    /// box is disabled.
    /// </summary>
    public bool ShowOnlySelected
    {
      get { return mOnlySelectedLanguages.Checked; }
    }

    /// <summary>
    /// The selected languages
    /// A boolean flag is associated with each key corresponding to the "language check state": checked or not
    /// </summary>
    public Dictionary<string, bool> Languages
    {
      get
      {
        Dictionary<string, bool> languages = new Dictionary<string, bool>();
        // A single row without a code column is the placeholder added when the setter got null;
        // it is skipped so the result is then an empty dictionary.
        if ((mLangageListView.Items.Count != 1) ||
            (mLangageListView.Items[0].SubItems.Count >= 2))
        {
          foreach (ListViewItem item in mLangageListView.Items)
          {
            // The setter wrote this as "[ en ]"; taking two characters from index 2 gives "en", so
            // the keys match two-letter codes passed in.
            var languageCode = item.SubItems[1].Text;
            //LanguageCode recived in language List doesn't has "[]" brackets                
            languageCode = languageCode.Substring(2, 2); 
            languages.Add(languageCode, item.Checked);
          }
        }
        return languages;
      }
      set
      {
        
        mLangageListView.Items.Clear();
        // Sorting follows the first column, so rows are ordered by translated name rather than by
        // code.
        mLangageListView.Sorting = SortOrder.Ascending;
      

        if (value != null)
        {
          mLangageListView.CheckBoxes = true;
          mLangageListView.Enabled = true;
          mOnlySelectedLanguages.Enabled = true;

          foreach (string languageCode in value.Keys)
          {            
            // UppercaseFirstChar throws if the translation comes back null or empty, which aborts
            // the fill partway.
            ListViewItem item = new ListViewItem(new[] { 
              UppercaseFirstChar(ISO6391LanguageCodes.GetLanguageTranslationFromCode(languageCode)),
              string.Format("[ {0} ]", languageCode) });
            item.Checked = value[languageCode];
            mLangageListView.Items.Add(item);
          }
        }
        else
        {
          mLangageListView.CheckBoxes = false;
          mLangageListView.Enabled = false;
          mOnlySelectedLanguages.Enabled = false;
          // This row has only one column, which is the case the getter detects and skips.
          mLangageListView.Items.Add(LanguageResources.GetString("NoLanguagesAvailable"));
        }
        // -1 fits the name column to its longest entry, then -2 fits it to the header text; this
        // runs after every refill.
        mLangageListView.Columns[0].Width = -1;                //resize to longest entry
        mLangageListView.Columns[0].Width = -2;
      }
    }

    /// <summary>
    /// Will upper string first character
    /// </summary>
    /// <exception cref="ArgumentNullException">if str argument is null or empty</exception>
    private string UppercaseFirstChar(string str)
    {
      if (string.IsNullOrEmpty(str))
      {
        throw new ArgumentNullException("str");
      }
      // For example, "english" becomes "English"; the rest of the string is kept unchanged.
      return Char.ToUpper(str[0]) + str.Substring(1, str.Length - 1);
    }

    public ExportSelectLanguagePage()
    {
      mName = "ExportSelectLanguagePage";

      InitializeComponent();
      // Must run after InitializeComponent, replacing the designer's fixed English texts with
      // resource strings.
      SetControlsTextInCurentLanguage();

      mNextPages.Add("ExportStartCreate", false);
    }

    private void SetControlsTextInCurentLanguage()
    {
      mOnlySelectedDescriptionLabel.Text = LanguageResources.GetString("SelectLanguagePageOnlySelectedLangDescription");
      mOnlySelectedLanguages.Text = LanguageResources.GetString("Only_SelectedLanguages");
      mLanguageCodeColumn.Text = LanguageResources.GetString("Code");
      mLanguageNameColumn.Text = LanguageResources.GetString("LanguageColumn");
      mAddSelectLanguageLabel.Text = LanguageResources.GetString("ExportSelectLanguagePageMainText");
      mWelcomeDescriptionLabel.Text = LanguageResources.GetString("SelectLanguagePageMainDescription");
    }
    
    /// <summary>
    /// Re-reads every resource string so the page follows a language switch before the base class
    /// handles its own part.
    /// </summary>
    public override void ChangeLanguage()
    {
      SetControlsTextInCurentLanguage();
      base.ChangeLanguage();
    }

    /// <summary>
    /// This is the "next page" that's gets selected by the base (TORVATRAPageBase) class
    /// </summary>
    public override string Next
    {
      get
      {
        return "ExportStartCreate";
      }
    }

    
    /// <summary>
    /// ItemCheck fires before the state changes; if the toggled row is the only checked one,
    /// restoring CurrentValue cancels the uncheck. For example, with only index 3 checked, clicking
    /// 3 keeps it checked, while clicking index 5 is allowed.
    /// </summary>
    private void mLangageListView_ItemCheck(object sender, ItemCheckEventArgs e)
    {
      // make sure at least one item is checked
      if ((mLangageListView.CheckedIndices.Count == 1) &&
          (mLangageListView.CheckedIndices.Contains(e.Index)))
      {
        e.NewValue = e.CurrentValue;
      }
    }

    #region Component Designer generated code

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

    /// <summary>
    /// Lays the page out on a 6×6 grid with 20-pixel margin columns and rows; the list spans two
    /// rows, and the description fills the 100% row.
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
      SuspendLayout();
      // mWelcomeDescriptionLabel
      mWelcomeDescriptionLabel.AutoSize = true;
      tableLayoutPanel1.SetColumnSpan(mWelcomeDescriptionLabel, 4);
      mWelcomeDescriptionLabel.Dock = DockStyle.Fill;
      mWelcomeDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
      mWelcomeDescriptionLabel.Location = new System.Drawing.Point(23, 25);
      mWelcomeDescriptionLabel.Name = "mWelcomeDescriptionLabel";
      mWelcomeDescriptionLabel.Size = new System.Drawing.Size(586, 34);
      mWelcomeDescriptionLabel.TabIndex = 14;
      mWelcomeDescriptionLabel.Text = "Please select one or more languages from the list and click \'Next\'. Only the lang" +
    "uages avaialbe for the selected source are listed.";
      // mAddSelectLanguageLabel
      mAddSelectLanguageLabel.AutoEllipsis = true;
      mAddSelectLanguageLabel.AutoSize = true;
      tableLayoutPanel1.SetColumnSpan(mAddSelectLanguageLabel, 4);
      mAddSelectLanguageLabel.Dock = DockStyle.Fill;
      mAddSelectLanguageLabel.Font = new System.Drawing.Font("Tahoma", 14.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
      mAddSelectLanguageLabel.Location = new System.Drawing.Point(23, 0);
      mAddSelectLanguageLabel.Name = "mAddSelectLanguageLabel";
      mAddSelectLanguageLabel.Size = new System.Drawing.Size(586, 25);
      mAddSelectLanguageLabel.TabIndex = 13;
      mAddSelectLanguageLabel.Text = "Add Data Models - Select Languages";
      mAddSelectLanguageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      // mLangageListView
      mLangageListView.CheckBoxes = true;
      mLangageListView.Columns.AddRange(new ColumnHeader[] {
            mLanguageNameColumn,
            mLanguageCodeColumn});
      tableLayoutPanel1.SetColumnSpan(mLangageListView, 2);
      mLangageListView.Dock = DockStyle.Fill;
      mLangageListView.HeaderStyle = ColumnHeaderStyle.None;
      mLangageListView.Location = new System.Drawing.Point(23, 69);
      mLangageListView.Name = "mLangageListView";
      tableLayoutPanel1.SetRowSpan(mLangageListView, 2);
      mLangageListView.Size = new System.Drawing.Size(396, 228);
      mLangageListView.TabIndex = 15;
      mLangageListView.UseCompatibleStateImageBehavior = false;
      mLangageListView.View = View.Details;
      mLangageListView.ItemCheck += new ItemCheckEventHandler(mLangageListView_ItemCheck);
      // mLanguageNameColumn
      mLanguageNameColumn.Text = "Language";
      mLanguageNameColumn.Width = 75;
      // mLanguageCodeColumn
      mLanguageCodeColumn.Text = "Code";
      mLanguageCodeColumn.Width = 94;
      // mOnlySelectedLanguages
      mOnlySelectedLanguages.AutoSize = true;
      mOnlySelectedLanguages.Dock = DockStyle.Fill;
      mOnlySelectedLanguages.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
      mOnlySelectedLanguages.Location = new System.Drawing.Point(432, 69);
      mOnlySelectedLanguages.Name = "mOnlySelectedLanguages";
      mOnlySelectedLanguages.Size = new System.Drawing.Size(177, 19);
      mOnlySelectedLanguages.TabIndex = 16;
      mOnlySelectedLanguages.Text = "Only &selected languages";
      mOnlySelectedLanguages.UseVisualStyleBackColor = true;
      // mOnlySelectedDescriptionLabel
      mOnlySelectedDescriptionLabel.AutoEllipsis = true;
      mOnlySelectedDescriptionLabel.Dock = DockStyle.Fill;
      mOnlySelectedDescriptionLabel.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
      mOnlySelectedDescriptionLabel.ForeColor = System.Drawing.SystemColors.ControlText;
      mOnlySelectedDescriptionLabel.Location = new System.Drawing.Point(432, 91);
      mOnlySelectedDescriptionLabel.Name = "mOnlySelectedDescriptionLabel";
      mOnlySelectedDescriptionLabel.Size = new System.Drawing.Size(177, 209);
      mOnlySelectedDescriptionLabel.TabIndex = 17;
      mOnlySelectedDescriptionLabel.Text = "When this option is checked, only the data models with support for at least one o" +
    "f the selected languages, will appear in model selection page.";
      // tableLayoutPanel1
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
      tableLayoutPanel1.Location = new System.Drawing.Point(0, 100);
      tableLayoutPanel1.Name = "tableLayoutPanel1";
      tableLayoutPanel1.RowCount = 6;
      tableLayoutPanel1.RowStyles.Add(new RowStyle());
      tableLayoutPanel1.RowStyles.Add(new RowStyle());
      tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 7F));
      tableLayoutPanel1.RowStyles.Add(new RowStyle());
      tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
      tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
      tableLayoutPanel1.Size = new System.Drawing.Size(632, 320);
      tableLayoutPanel1.TabIndex = 18;
      // ExportSelectLanguagePage
      AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      AutoScaleMode = AutoScaleMode.Font;
      CancelEnabled = true;
      CancelVisible = true;
      Controls.Add(tableLayoutPanel1);
      Name = "AddSelectLanguagePage";
      NextEnabled = true;
      NextVisible = true;
      Size = new System.Drawing.Size(632, 420);
      tableLayoutPanel1.ResumeLayout(false);
      tableLayoutPanel1.PerformLayout();
      ResumeLayout(false);
    }

    #endregion
  }
}
