/*
 * Shows a read-only properties dialog for one IEC 103 setting taken from a settings document item.
 * The constructor builds the controls, then setupDailog fills them from the item's Tag, cast to
 * AIec103Setting, and finally ChangeLanguage sets the localized captions. Data reaches the
 * controls only through setter-only private properties. Some of those setters also hide a whole
 * row when their value is null or empty. InitializeComponent must run first, because every setter
 * dereferences controls it creates. ChangeLanguage touches only static captions, never data boxes,
 * so running it last does not erase filled values.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using RowStyle = System.Windows.Forms.RowStyle;

using Melrovex.Globalization;
using IEC103DotNetDriver.File;
using IEC103DotNetDriver.File.Iec103;

using Studio.View.Library.Classes;
using Studio.View.Module.Document;
using Studio.Data.Driver;


namespace Studio.View.Module.IEC103.Dialogs
{
    /// <summary>
    /// Modal-style form with fixed borders. Its Close button doubles as CancelButton, so Escape and
    /// Close both end the dialog with DialogResult.Cancel.
    /// </summary>
    public class DialogProperties : Form
    {
        /// <summary>
        /// Disposed in Dispose only when non-null; InitializeComponent as written does not assign
        /// it.
        /// </summary>
        private IContainer components;

        private TabControl PropertiesTab;
        private TabPage GeneralDataTab;
        private TabPage ValuesTab;
        private Panel panel1;
        private Button CloseButton;
        private Panel panel2;
        private TableLayoutPanel tableLayoutPanel1;
        private Label DesignationLabel;
        private Label GroupLabel;
        private Label XAddressLabel;
        private Label YAddressLabel;
        private TextBox mDesignationTB;
        private TextBox mGroupTB;
        private TextBox mXAddressTB;
        private TextBox mYAddressTB;
        private Label AttributesLabel;
        private TextBox mAttributesTB;
        private TableLayoutPanel tableLayoutPanel2;
        private Label ActiveValueLabel;
        private Label MinimumLabel;
        private Label MaximumLabel;
        private Label IncrementLabel;
        private Label DefaultValueLabel;
        private Label UnitLabel1;
        private Label UnitLabel2;
        private Label UnitLabel3;
        private Label UnitLabel4;
        private Label UnitLabel6;
        private TextBox mActiveValueTB;
        private TextBox mMinimumTB;
        private TextBox mMaximumTB;
        private TextBox mIncrementTB;
        private TextBox mDefaultValueTB;
        private TabPage TabValuesTab;
        private TableLayoutPanel tableLayoutPanel3;
        private Label ActiveValueLabel2;
        private Label PossibleValuesLabel2;
        private Label DefaultValueLabel2;
        private TextBox mTabActiveValueTB;
        private TextBox mTabPossibleValuesTB;
        private TextBox mTabDefaultValuesTB;


        private string Designation { set { this.mDesignationTB.Text = value; } }
        private string Group { set { this.mGroupTB.Text = value; } }
        private string XAddress { set { this.mXAddressTB.Text = value; } }
        private string YAddress { set { this.mYAddressTB.Text = value; } }
        /// <summary>
        /// Each list entry becomes one line of the multiline box; an empty list leaves the box
        /// blank.
        /// </summary>
        private List<string> Attributes { set { this.mAttributesTB.Lines = value.ToArray(); } }
        private string DialogText { set { this.Text = value; } }
        /// <summary>
        /// Writes both the analog and the indexed values tab, because setupDailog keeps at most one
        /// of them and either may be the one showing.
        /// </summary>
        private string ActiveValue { set { this.mActiveValueTB.Text = value; this.mTabActiveValueTB.Text = value; } }
        private List<string> PossibleValues { set { this.mTabPossibleValuesTB.Lines = value.ToArray(); } }
        private string DefaultValue { set { this.mDefaultValueTB.Text = value; this.mTabDefaultValuesTB.Text = value; } }
        /// <summary>
        /// Null or empty hides the label, the box and UnitLabel2 together, so the Minimum row
        /// disappears. Because setupDailog sets Unit before this setter runs, an empty minimum
        /// hides UnitLabel2 even when a unit exists; reversing those calls would let Unit show it
        /// again.
        /// </summary>
        private string MinimumValue
        {
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    this.MinimumLabel.Visible = false;
                    this.mMinimumTB.Visible = false;
                    this.UnitLabel2.Visible = false;
                    return;
                }
                this.MinimumLabel.Visible = true;
                this.mMinimumTB.Visible = true;
                this.UnitLabel2.Visible = true;
                this.mMinimumTB.Text = value;
            }
        }
        private string MaximumValue
        {
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    this.MaximumLabel.Visible = false;
                    this.mMaximumTB.Visible = false;
                    this.UnitLabel3.Visible = false;
                    return;
                }
                this.MaximumLabel.Visible = true;
                this.mMaximumTB.Visible = true;
                this.UnitLabel3.Visible = true;
                this.mMaximumTB.Text = value;
            }
        }
        /// <summary>
        /// Same hide-or-show rule as MinimumValue, applied to the Increment row and UnitLabel4.
        /// </summary>
        private string Increment
        {
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    this.IncrementLabel.Visible = false;
                    this.mIncrementTB.Visible = false;
                    this.UnitLabel4.Visible = false;
                    return;
                }
                this.IncrementLabel.Visible = true;
                this.mIncrementTB.Visible = true;
                this.UnitLabel4.Visible = true;
                this.mIncrementTB.Text = value;
            }
        }
        /// <summary>
        /// One unit label sits beside each of the five analog rows (rows 0 to 4); all five are
        /// shown with the same text or hidden together.
        /// </summary>
        private string Unit
        {
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    this.UnitLabel1.Visible = false;
                    this.UnitLabel2.Visible = false;
                    this.UnitLabel3.Visible = false;
                    this.UnitLabel4.Visible = false;
                    this.UnitLabel6.Visible = false;
                    return;
                }
                this.UnitLabel1.Visible = true;
                this.UnitLabel2.Visible = true;
                this.UnitLabel3.Visible = true;
                this.UnitLabel4.Visible = true;
                this.UnitLabel6.Visible = true;
                this.UnitLabel1.Text = value;
                this.UnitLabel2.Text = value;
                this.UnitLabel3.Text = value;
                this.UnitLabel4.Text = value;
                this.UnitLabel6.Text = value;
            }
        }

        /// <summary>
        /// Order matters: controls first, then data, then captions. A Tag that is not an
        /// AIec103Setting makes setupDailog fail with a null reference.
        /// </summary>
        public DialogProperties(SettingsDocumentBaseItem item)
        {
            this.InitializeComponent();
            this.setupDailog(item);
            ChangeLanguage(LanguageResources.Manager);
        }

        /// <summary>
        /// Keeps exactly one values tab or none: analog types keep ValuesTab, type 1 keeps
        /// TabValuesTab, and every other type leaves only the general data page. The removed tab's
        /// controls are still filled by the ActiveValue and DefaultValue setters but never shown.
        /// </summary>
        private void setupDailog(SettingsDocumentBaseItem item)
        {
            this.setupGeneralDataTab(item);

            var iec103File = item.Tag as ISettingElement as AIec103Setting;
            this.Unit = iec103File.Unit;

            // Switches all unit labels to the symbol font so the unit string renders as symbols
            // rather than raw characters.
            if (iec103File.IsUnitSymbol)
                this.setupFontForUnits();

            switch (iec103File.DPType)
            {
                case (uint)DataPointType.Data_Point_Type__Analog:
                case (uint)DataPointType.System_Data_Point_Type__Analog:
                    this.setupAnalogValuesTab(item);
                    this.PropertiesTab.TabPages.Remove(this.TabValuesTab);
                    break;
                case (uint)DataPointType.Data_Point_Type__1:
                case (uint)DataPointType.System_Data_Point_Type__1:
                    this.setupTabValuesTab(item);
                    this.PropertiesTab.TabPages.Remove(this.ValuesTab);
                    break;
                default:
                    this.PropertiesTab.TabPages.Remove(this.ValuesTab);
                    this.PropertiesTab.TabPages.Remove(this.TabValuesTab);
                    break;
            }
        }

        /// <summary>
        /// The active value comes from the ISetting view's presentation string rather than the raw
        /// value. The index strings are copied into a new list and shown one per line.
        /// </summary>
        private void setupTabValuesTab(SettingsDocumentBaseItem item)
        {
            var setting = item.Tag as ISetting;
            var iec103File = item.Tag as ISettingElement as AIec103Setting;

            this.ActiveValue = setting.ValuePresentation;
            this.PossibleValues = new List<string>(iec103File.IndexStrings);
            this.DefaultValue = iec103File.DefaultValue;
        }

        private void setupAnalogValuesTab(SettingsDocumentBaseItem item)
        {
            var setting = item.Tag as ISetting;
            var iec103File = item.Tag as ISettingElement as AIec103Setting;

            // Strips every occurrence of the ISetting unit from the raw value; for example,
            // "100ms" with unit "ms" becomes "100". The unit then appears only in the adjacent
            // unit label.
            this.ActiveValue = string.IsNullOrEmpty(setting.Unit) ? iec103File.ValueRaw : iec103File.ValueRaw.Replace(setting.Unit, "");
            this.DefaultValue = iec103File.DefaultValue;
            this.MinimumValue = iec103File.MinValue;
            this.MaximumValue = iec103File.MaxValue;
            this.Increment = iec103File.StepSize;
        }

        private void setupGeneralDataTab(SettingsDocumentBaseItem item)
        {
            var iec103File = item.Tag as ISettingElement as AIec103Setting;

            // The converted and trimmed name feeds both the Designation box and the window title,
            // so the two always match.
            var name = Melrovex.Common.Conversion.MapProturaSymbolsToUnicode(iec103File.Name).Trim();

            this.Designation = name;
            this.Group = iec103File.Parent.Name;
            // "000" zero-pads to at least three digits: column 5 gives "005", and 1234 stays
            // "1234". For column 5 and row 12, the title becomes "005.012 <group> <name>".
            this.XAddress = iec103File.Column.ToString("000");
            this.YAddress = iec103File.Row.ToString("000");
            this.DialogText = $"{iec103File.Column.ToString("000")}.{iec103File.Row.ToString("000")} {iec103File.Parent.Name} {name}";

            // Each set flag adds one localized line in this fixed order; with no flags set, the
            // attributes box stays empty.
            var attributes = new List<string>();
            if (iec103File.IsReadOnly) attributes.Add(LanguageResources.GetString("Unalterable"));
            if (iec103File.IsWriteOnly) attributes.Add(LanguageResources.GetString("SendOnly"));
            if (iec103File.IsReadOnlyFPC) attributes.Add(LanguageResources.GetString("AttributeCanBeChangedLocalOnly"));
            if (iec103File.IsSingleSend) attributes.Add(LanguageResources.GetString("CanOnlyBeSentIndividually"));
            if (iec103File.IsOfflineOnlyChanged) attributes.Add(LanguageResources.GetString("CanBeChangedOfflineOnly"));
            if (iec103File.IsPassword) attributes.Add(LanguageResources.GetString("AttributePasswordProtected"));
            // String, packed and enhanced data point types add one more line, with MaxMausN passed
            // as the argument to the localized format string.
            if (iec103File.DPType == (uint)DataPointType.String_Data_Point_Type ||
                iec103File.DPType == (uint)DataPointType.Packed_Data_Point_Type ||
                iec103File.DPType == (uint)DataPointType.Enhanced_Data_Point_Type)
                attributes.Add(string.Format(LanguageResources.GetString("XOutOfNAreConfigurable"), iec103File.MaxMausN));


            this.Attributes = attributes;
        }

        /// <summary>
        /// Applies the same symbol font to every unit label; the caller only does this when
        /// IsUnitSymbol is true.
        /// </summary>
        private void setupFontForUnits()
        {
            this.UnitLabel1.Font = UIHelper.ProturaFont;
            this.UnitLabel2.Font = UIHelper.ProturaFont;
            this.UnitLabel3.Font = UIHelper.ProturaFont;
            this.UnitLabel4.Font = UIHelper.ProturaFont;
            this.UnitLabel6.Font = UIHelper.ProturaFont;
        }

        /// <summary>
        /// Uses the resource manager passed in, while setupGeneralDataTab reads LanguageResources
        /// directly. Every field caption gets " :" appended. Shared captions are set on both values
        /// tabs so whichever tab survives is localized.
        /// </summary>
        private void ChangeLanguage(IResourceManager rm)
        {
            this.GeneralDataTab.Text = rm.GetString("GeneralData");
            this.ValuesTab.Text = rm.GetString("Values");
            this.TabValuesTab.Text = rm.GetString("Values");
            this.CloseButton.Text = rm.GetString("Close");

            this.DesignationLabel.Text = rm.GetString("Designation") + " :";
            this.GroupLabel.Text = rm.GetString("Group") + " :";
            this.XAddressLabel.Text = rm.GetString("XAddress") + " :";
            this.YAddressLabel.Text = rm.GetString("YAddress") + " :";
            this.AttributesLabel.Text = rm.GetString("Attributes") + " :";

            this.ActiveValueLabel.Text = this.ActiveValueLabel2.Text = rm.GetString("ActiveValue") + " :";
            this.PossibleValuesLabel2.Text = rm.GetString("PossibleValue") + " :";
            this.DefaultValueLabel.Text = this.DefaultValueLabel2.Text = rm.GetString("DefaultValue") + " :";
            this.MinimumLabel.Text = rm.GetString("Minimum") + " :";
            this.MaximumLabel.Text = rm.GetString("Maximum") + " :";
            this.IncrementLabel.Text = rm.GetString("Increment") + " :";
        }

        /// <summary>
        /// Releases the optional components container before the base form disposes its child
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and positions all controls, with layout suspended until every property is set.
        /// The Text values here are defaults: ChangeLanguage replaces the captions and
        /// setupGeneralDataTab replaces the title. All data boxes are read-only. The Close button
        /// returns DialogResult.Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            this.PropertiesTab = new System.Windows.Forms.TabControl();
            this.GeneralDataTab = new System.Windows.Forms.TabPage();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.DesignationLabel = new System.Windows.Forms.Label();
            this.GroupLabel = new System.Windows.Forms.Label();
            this.XAddressLabel = new System.Windows.Forms.Label();
            this.YAddressLabel = new System.Windows.Forms.Label();
            this.mGroupTB = new System.Windows.Forms.TextBox();
            this.mXAddressTB = new System.Windows.Forms.TextBox();
            this.mYAddressTB = new System.Windows.Forms.TextBox();
            this.AttributesLabel = new System.Windows.Forms.Label();
            this.mAttributesTB = new System.Windows.Forms.TextBox();
            this.mDesignationTB = new System.Windows.Forms.TextBox();
            this.ValuesTab = new System.Windows.Forms.TabPage();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.ActiveValueLabel = new System.Windows.Forms.Label();
            this.MinimumLabel = new System.Windows.Forms.Label();
            this.MaximumLabel = new System.Windows.Forms.Label();
            this.IncrementLabel = new System.Windows.Forms.Label();
            this.DefaultValueLabel = new System.Windows.Forms.Label();
            this.UnitLabel1 = new System.Windows.Forms.Label();
            this.UnitLabel2 = new System.Windows.Forms.Label();
            this.UnitLabel3 = new System.Windows.Forms.Label();
            this.UnitLabel4 = new System.Windows.Forms.Label();
            this.UnitLabel6 = new System.Windows.Forms.Label();
            this.mActiveValueTB = new System.Windows.Forms.TextBox();
            this.mMinimumTB = new System.Windows.Forms.TextBox();
            this.mMaximumTB = new System.Windows.Forms.TextBox();
            this.mIncrementTB = new System.Windows.Forms.TextBox();
            this.mDefaultValueTB = new System.Windows.Forms.TextBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.CloseButton = new System.Windows.Forms.Button();
            this.panel2 = new System.Windows.Forms.Panel();
            this.TabValuesTab = new System.Windows.Forms.TabPage();
            this.tableLayoutPanel3 = new System.Windows.Forms.TableLayoutPanel();
            this.ActiveValueLabel2 = new System.Windows.Forms.Label();
            this.PossibleValuesLabel2 = new System.Windows.Forms.Label();
            this.DefaultValueLabel2 = new System.Windows.Forms.Label();
            this.mTabActiveValueTB = new System.Windows.Forms.TextBox();
            this.mTabPossibleValuesTB = new System.Windows.Forms.TextBox();
            this.mTabDefaultValuesTB = new System.Windows.Forms.TextBox();
            this.PropertiesTab.SuspendLayout();
            this.GeneralDataTab.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.ValuesTab.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.TabValuesTab.SuspendLayout();
            this.tableLayoutPanel3.SuspendLayout();
            this.SuspendLayout();
            //
            // PropertiesTab
            //
            this.PropertiesTab.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
            this.PropertiesTab.Controls.Add(this.GeneralDataTab);
            this.PropertiesTab.Controls.Add(this.ValuesTab);
            this.PropertiesTab.Controls.Add(this.TabValuesTab);
            this.PropertiesTab.Location = new System.Drawing.Point(10, 10);
            this.PropertiesTab.Name = "PropertiesTab";
            this.PropertiesTab.Padding = new System.Drawing.Point(5, 3);
            this.PropertiesTab.SelectedIndex = 0;
            this.PropertiesTab.Size = new System.Drawing.Size(362, 333);
            this.PropertiesTab.TabIndex = 0;
            //
            // GeneralDataTab
            //
            this.GeneralDataTab.Controls.Add(this.tableLayoutPanel1);
            this.GeneralDataTab.Location = new System.Drawing.Point(4, 22);
            this.GeneralDataTab.Name = "GeneralDataTab";
            this.GeneralDataTab.Padding = new Padding(3);
            this.GeneralDataTab.Size = new System.Drawing.Size(354, 307);
            this.GeneralDataTab.TabIndex = 0;
            this.GeneralDataTab.Text = "General Data";
            this.GeneralDataTab.UseVisualStyleBackColor = true;
            //
            // tableLayoutPanel1
            //
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 32.25806F));
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 67.74194F));
            this.tableLayoutPanel1.Controls.Add(this.DesignationLabel, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.GroupLabel, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.XAddressLabel, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.YAddressLabel, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.mGroupTB, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.mXAddressTB, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.mYAddressTB, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.AttributesLabel, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.mAttributesTB, 0, 6);
            this.tableLayoutPanel1.Controls.Add(this.mDesignationTB, 1, 0);
            this.tableLayoutPanel1.Location = new System.Drawing.Point(13, 13);
            this.tableLayoutPanel1.Margin = new Padding(10);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 8;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 10F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(341, 292);
            this.tableLayoutPanel1.TabIndex = 0;
            //
            // DesignationLabel
            //
            this.DesignationLabel.AutoSize = true;
            this.DesignationLabel.Dock = DockStyle.Fill;
            this.DesignationLabel.Location = new System.Drawing.Point(3, 0);
            this.DesignationLabel.Name = "DesignationLabel";
            this.DesignationLabel.Size = new System.Drawing.Size(103, 27);
            this.DesignationLabel.TabIndex = 0;
            this.DesignationLabel.Text = "Designation";
            this.DesignationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // GroupLabel
            //
            this.GroupLabel.AutoSize = true;
            this.GroupLabel.Dock = DockStyle.Fill;
            this.GroupLabel.Location = new System.Drawing.Point(3, 27);
            this.GroupLabel.Name = "GroupLabel";
            this.GroupLabel.Size = new System.Drawing.Size(103, 27);
            this.GroupLabel.TabIndex = 1;
            this.GroupLabel.Text = "Group";
            this.GroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // XAddressLabel
            //
            this.XAddressLabel.AutoSize = true;
            this.XAddressLabel.Dock = DockStyle.Fill;
            this.XAddressLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.XAddressLabel.Location = new System.Drawing.Point(3, 54);
            this.XAddressLabel.Name = "XAddressLabel";
            this.XAddressLabel.Size = new System.Drawing.Size(103, 27);
            this.XAddressLabel.TabIndex = 2;
            this.XAddressLabel.Text = "x Address";
            this.XAddressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // YAddressLabel
            //
            this.YAddressLabel.AutoSize = true;
            this.YAddressLabel.Dock = DockStyle.Fill;
            this.YAddressLabel.Location = new System.Drawing.Point(3, 81);
            this.YAddressLabel.Name = "YAddressLabel";
            this.YAddressLabel.Size = new System.Drawing.Size(103, 27);
            this.YAddressLabel.TabIndex = 3;
            this.YAddressLabel.Text = "y Address";
            this.YAddressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // mGroupTB
            //
            this.mGroupTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mGroupTB.Location = new System.Drawing.Point(112, 30);
            this.mGroupTB.Name = "mGroupTB";
            this.mGroupTB.ReadOnly = true;
            this.mGroupTB.Size = new System.Drawing.Size(100, 21);
            this.mGroupTB.TabIndex = 5;
            //
            // mXAddressTB
            //
            this.mXAddressTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mXAddressTB.Location = new System.Drawing.Point(112, 57);
            this.mXAddressTB.Name = "mXAddressTB";
            this.mXAddressTB.ReadOnly = true;
            this.mXAddressTB.Size = new System.Drawing.Size(100, 21);
            this.mXAddressTB.TabIndex = 6;
            this.mXAddressTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // mYAddressTB
            //
            this.mYAddressTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mYAddressTB.Location = new System.Drawing.Point(112, 84);
            this.mYAddressTB.Name = "mYAddressTB";
            this.mYAddressTB.ReadOnly = true;
            this.mYAddressTB.Size = new System.Drawing.Size(100, 21);
            this.mYAddressTB.TabIndex = 7;
            this.mYAddressTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // AttributesLabel
            //
            this.AttributesLabel.AutoSize = true;
            this.AttributesLabel.Dock = DockStyle.Fill;
            this.AttributesLabel.Location = new System.Drawing.Point(3, 173);
            this.AttributesLabel.Name = "AttributesLabel";
            this.AttributesLabel.Padding = new Padding(0, 0, 0, 5);
            this.AttributesLabel.Size = new System.Drawing.Size(103, 18);
            this.AttributesLabel.TabIndex = 8;
            this.AttributesLabel.Text = "Attributes";
            this.AttributesLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // mAttributesTB
            //
            this.mAttributesTB.AcceptsReturn = true;
            this.tableLayoutPanel1.SetColumnSpan(this.mAttributesTB, 2);
            this.mAttributesTB.Location = new System.Drawing.Point(3, 194);
            this.mAttributesTB.Multiline = true;
            this.mAttributesTB.Name = "mAttributesTB";
            this.mAttributesTB.ReadOnly = true;
            this.mAttributesTB.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.mAttributesTB.Size = new System.Drawing.Size(313, 85);
            this.mAttributesTB.TabIndex = 9;
            //
            // mDesignationTB
            //
            this.mDesignationTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mDesignationTB.Location = new System.Drawing.Point(112, 3);
            this.mDesignationTB.Name = "mDesignationTB";
            this.mDesignationTB.ReadOnly = true;
            this.mDesignationTB.Size = new System.Drawing.Size(204, 21);
            this.mDesignationTB.TabIndex = 4;
            //
            // ValuesTab
            //
            this.ValuesTab.Controls.Add(this.tableLayoutPanel2);
            this.ValuesTab.Location = new System.Drawing.Point(4, 22);
            this.ValuesTab.Name = "ValuesTab";
            this.ValuesTab.Padding = new Padding(3);
            this.ValuesTab.Size = new System.Drawing.Size(354, 307);
            this.ValuesTab.TabIndex = 1;
            this.ValuesTab.Text = "Values";
            this.ValuesTab.UseVisualStyleBackColor = true;
            //
            // tableLayoutPanel2
            //
            this.tableLayoutPanel2.ColumnCount = 3;
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 32.55814F));
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 38.66279F));
            this.tableLayoutPanel2.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 28.47468F));
            this.tableLayoutPanel2.Controls.Add(this.ActiveValueLabel, 0, 0);
            this.tableLayoutPanel2.Controls.Add(this.MinimumLabel, 0, 1);
            this.tableLayoutPanel2.Controls.Add(this.MaximumLabel, 0, 2);
            this.tableLayoutPanel2.Controls.Add(this.IncrementLabel, 0, 3);
            this.tableLayoutPanel2.Controls.Add(this.DefaultValueLabel, 0, 4);
            this.tableLayoutPanel2.Controls.Add(this.UnitLabel1, 2, 0);
            this.tableLayoutPanel2.Controls.Add(this.UnitLabel2, 2, 1);
            this.tableLayoutPanel2.Controls.Add(this.UnitLabel3, 2, 2);
            this.tableLayoutPanel2.Controls.Add(this.UnitLabel4, 2, 3);
            this.tableLayoutPanel2.Controls.Add(this.UnitLabel6, 2, 4);
            this.tableLayoutPanel2.Controls.Add(this.mActiveValueTB, 1, 0);
            this.tableLayoutPanel2.Controls.Add(this.mMaximumTB, 1, 2);
            this.tableLayoutPanel2.Controls.Add(this.mIncrementTB, 1, 3);
            this.tableLayoutPanel2.Controls.Add(this.mDefaultValueTB, 1, 4);
            this.tableLayoutPanel2.Controls.Add(this.mMinimumTB, 1, 1);
            this.tableLayoutPanel2.Location = new System.Drawing.Point(10, 13);
            this.tableLayoutPanel2.Margin = new Padding(10);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 6;
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel2.Size = new System.Drawing.Size(344, 288);
            this.tableLayoutPanel2.TabIndex = 0;
            //
            // ActiveValueLabel
            //
            this.ActiveValueLabel.AutoSize = true;
            this.ActiveValueLabel.Dock = DockStyle.Fill;
            this.ActiveValueLabel.Location = new System.Drawing.Point(3, 0);
            this.ActiveValueLabel.Name = "ActiveValueLabel";
            this.ActiveValueLabel.Size = new System.Drawing.Size(106, 27);
            this.ActiveValueLabel.TabIndex = 0;
            this.ActiveValueLabel.Text = "Active Value";
            this.ActiveValueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // MinimumLabel
            //
            this.MinimumLabel.AutoSize = true;
            this.MinimumLabel.Dock = DockStyle.Fill;
            this.MinimumLabel.Location = new System.Drawing.Point(3, 27);
            this.MinimumLabel.Name = "MinimumLabel";
            this.MinimumLabel.Size = new System.Drawing.Size(106, 27);
            this.MinimumLabel.TabIndex = 1;
            this.MinimumLabel.Text = "Minimum";
            this.MinimumLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // MaximumLabel
            //
            this.MaximumLabel.AutoSize = true;
            this.MaximumLabel.Dock = DockStyle.Fill;
            this.MaximumLabel.Location = new System.Drawing.Point(3, 54);
            this.MaximumLabel.Name = "MaximumLabel";
            this.MaximumLabel.Size = new System.Drawing.Size(106, 27);
            this.MaximumLabel.TabIndex = 2;
            this.MaximumLabel.Text = "Maximum";
            this.MaximumLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // IncrementLabel
            //
            this.IncrementLabel.AutoSize = true;
            this.IncrementLabel.Dock = DockStyle.Fill;
            this.IncrementLabel.Location = new System.Drawing.Point(3, 81);
            this.IncrementLabel.Name = "IncrementLabel";
            this.IncrementLabel.Size = new System.Drawing.Size(106, 27);
            this.IncrementLabel.TabIndex = 3;
            this.IncrementLabel.Text = "Increment";
            this.IncrementLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // DefaultValueLabel
            //
            this.DefaultValueLabel.AutoSize = true;
            this.DefaultValueLabel.Dock = DockStyle.Fill;
            this.DefaultValueLabel.Location = new System.Drawing.Point(3, 108);
            this.DefaultValueLabel.Name = "DefaultValueLabel";
            this.DefaultValueLabel.Size = new System.Drawing.Size(106, 27);
            this.DefaultValueLabel.TabIndex = 5;
            this.DefaultValueLabel.Text = "Default Value";
            this.DefaultValueLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // UnitLabel1
            //
            this.UnitLabel1.AutoSize = true;
            this.UnitLabel1.Dock = DockStyle.Left;
            this.UnitLabel1.Location = new System.Drawing.Point(248, 0);
            this.UnitLabel1.Name = "UnitLabel1";
            this.UnitLabel1.Size = new System.Drawing.Size(0, 27);
            this.UnitLabel1.TabIndex = 6;
            this.UnitLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // UnitLabel2
            //
            this.UnitLabel2.AutoSize = true;
            this.UnitLabel2.Dock = DockStyle.Left;
            this.UnitLabel2.Location = new System.Drawing.Point(248, 27);
            this.UnitLabel2.Name = "UnitLabel2";
            this.UnitLabel2.Size = new System.Drawing.Size(0, 27);
            this.UnitLabel2.TabIndex = 7;
            this.UnitLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // UnitLabel3
            //
            this.UnitLabel3.AutoSize = true;
            this.UnitLabel3.Dock = DockStyle.Left;
            this.UnitLabel3.Location = new System.Drawing.Point(248, 54);
            this.UnitLabel3.Name = "UnitLabel3";
            this.UnitLabel3.Size = new System.Drawing.Size(0, 27);
            this.UnitLabel3.TabIndex = 8;
            this.UnitLabel3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // UnitLabel4
            //
            this.UnitLabel4.AutoSize = true;
            this.UnitLabel4.Dock = DockStyle.Left;
            this.UnitLabel4.Location = new System.Drawing.Point(248, 81);
            this.UnitLabel4.Name = "UnitLabel4";
            this.UnitLabel4.Size = new System.Drawing.Size(0, 27);
            this.UnitLabel4.TabIndex = 9;
            this.UnitLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // UnitLabel6
            //
            this.UnitLabel6.AutoSize = true;
            this.UnitLabel6.Dock = DockStyle.Left;
            this.UnitLabel6.Location = new System.Drawing.Point(248, 108);
            this.UnitLabel6.Name = "UnitLabel6";
            this.UnitLabel6.Size = new System.Drawing.Size(0, 27);
            this.UnitLabel6.TabIndex = 11;
            this.UnitLabel6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // mActiveValueTB
            //
            this.mActiveValueTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mActiveValueTB.Location = new System.Drawing.Point(115, 3);
            this.mActiveValueTB.Margin = new Padding(3, 3, 5, 3);
            this.mActiveValueTB.Name = "mActiveValueTB";
            this.mActiveValueTB.ReadOnly = true;
            this.mActiveValueTB.Size = new System.Drawing.Size(125, 21);
            this.mActiveValueTB.TabIndex = 12;
            this.mActiveValueTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // mMinimumTB
            //
            this.mMinimumTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mMinimumTB.Location = new System.Drawing.Point(115, 30);
            this.mMinimumTB.Margin = new Padding(3, 3, 5, 3);
            this.mMinimumTB.Name = "mMinimumTB";
            this.mMinimumTB.ReadOnly = true;
            this.mMinimumTB.Size = new System.Drawing.Size(125, 21);
            this.mMinimumTB.TabIndex = 13;
            this.mMinimumTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // mMaximumTB
            //
            this.mMaximumTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mMaximumTB.Location = new System.Drawing.Point(115, 57);
            this.mMaximumTB.Margin = new Padding(3, 3, 5, 3);
            this.mMaximumTB.Name = "mMaximumTB";
            this.mMaximumTB.ReadOnly = true;
            this.mMaximumTB.Size = new System.Drawing.Size(125, 21);
            this.mMaximumTB.TabIndex = 14;
            this.mMaximumTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // mIncrementTB
            //
            this.mIncrementTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mIncrementTB.Location = new System.Drawing.Point(115, 84);
            this.mIncrementTB.Margin = new Padding(3, 3, 5, 3);
            this.mIncrementTB.Name = "mIncrementTB";
            this.mIncrementTB.ReadOnly = true;
            this.mIncrementTB.Size = new System.Drawing.Size(125, 21);
            this.mIncrementTB.TabIndex = 15;
            this.mIncrementTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // mDefaultValueTB
            //
            this.mDefaultValueTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mDefaultValueTB.Location = new System.Drawing.Point(115, 111);
            this.mDefaultValueTB.Margin = new Padding(3, 3, 5, 3);
            this.mDefaultValueTB.Name = "mDefaultValueTB";
            this.mDefaultValueTB.ReadOnly = true;
            this.mDefaultValueTB.Size = new System.Drawing.Size(125, 21);
            this.mDefaultValueTB.TabIndex = 17;
            this.mDefaultValueTB.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            //
            // panel1
            //
            this.panel1.Controls.Add(this.CloseButton);
            this.panel1.Dock = DockStyle.Bottom;
            this.panel1.Location = new System.Drawing.Point(0, 343);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(384, 49);
            this.panel1.TabIndex = 1;
            //
            // CloseButton
            //
            this.CloseButton.DialogResult = DialogResult.Cancel;
            this.CloseButton.Location = new System.Drawing.Point(297, 14);
            this.CloseButton.Name = "CloseButton";
            this.CloseButton.Size = new System.Drawing.Size(75, 23);
            this.CloseButton.TabIndex = 0;
            this.CloseButton.Text = "Close";
            this.CloseButton.UseVisualStyleBackColor = true;
            //
            // panel2
            //
            this.panel2.Controls.Add(this.PropertiesTab);
            this.panel2.Dock = DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Margin = new Padding(0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(384, 343);
            this.panel2.TabIndex = 2;
            //
            // TabValuesTab
            //
            this.TabValuesTab.Controls.Add(this.tableLayoutPanel3);
            this.TabValuesTab.Location = new System.Drawing.Point(4, 22);
            this.TabValuesTab.Name = "TabValuesTab";
            this.TabValuesTab.Padding = new Padding(3);
            this.TabValuesTab.Size = new System.Drawing.Size(354, 307);
            this.TabValuesTab.TabIndex = 2;
            this.TabValuesTab.Text = "Values";
            this.TabValuesTab.UseVisualStyleBackColor = true;
            //
            // tableLayoutPanel3
            //
            this.tableLayoutPanel3.ColumnCount = 2;
            this.tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 32.55814F));
            this.tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 67.44186F));
            this.tableLayoutPanel3.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 20F));
            this.tableLayoutPanel3.Controls.Add(this.ActiveValueLabel2, 0, 0);
            this.tableLayoutPanel3.Controls.Add(this.PossibleValuesLabel2, 0, 1);
            this.tableLayoutPanel3.Controls.Add(this.DefaultValueLabel2, 0, 2);
            this.tableLayoutPanel3.Controls.Add(this.mTabActiveValueTB, 1, 0);
            this.tableLayoutPanel3.Controls.Add(this.mTabPossibleValuesTB, 1, 1);
            this.tableLayoutPanel3.Controls.Add(this.mTabDefaultValuesTB, 1, 2);
            this.tableLayoutPanel3.Location = new System.Drawing.Point(10, 13);
            this.tableLayoutPanel3.Margin = new Padding(10);
            this.tableLayoutPanel3.Name = "tableLayoutPanel3";
            this.tableLayoutPanel3.RowCount = 4;
            this.tableLayoutPanel3.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new RowStyle());
            this.tableLayoutPanel3.Size = new System.Drawing.Size(344, 288);
            this.tableLayoutPanel3.TabIndex = 0;
            //
            // ActiveValueLabel2
            //
            this.ActiveValueLabel2.AutoSize = true;
            this.ActiveValueLabel2.Dock = DockStyle.Fill;
            this.ActiveValueLabel2.Location = new System.Drawing.Point(3, 0);
            this.ActiveValueLabel2.Name = "ActiveValueLabel2";
            this.ActiveValueLabel2.Size = new System.Drawing.Size(106, 27);
            this.ActiveValueLabel2.TabIndex = 0;
            this.ActiveValueLabel2.Text = "Active Value";
            this.ActiveValueLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // PossibleValuesLabel2
            //
            this.PossibleValuesLabel2.AutoSize = true;
            this.PossibleValuesLabel2.Dock = DockStyle.Fill;
            this.PossibleValuesLabel2.Location = new System.Drawing.Point(3, 27);
            this.PossibleValuesLabel2.Name = "PossibleValuesLabel2";
            this.PossibleValuesLabel2.Padding = new Padding(0, 4, 4, 4);
            this.PossibleValuesLabel2.Size = new System.Drawing.Size(106, 90);
            this.PossibleValuesLabel2.TabIndex = 4;
            this.PossibleValuesLabel2.Text = "Possible Values";
            //
            // DefaultValueLabel2
            //
            this.DefaultValueLabel2.AutoSize = true;
            this.DefaultValueLabel2.Dock = DockStyle.Fill;
            this.DefaultValueLabel2.Location = new System.Drawing.Point(3, 117);
            this.DefaultValueLabel2.Name = "DefaultValueLabel2";
            this.DefaultValueLabel2.Size = new System.Drawing.Size(106, 27);
            this.DefaultValueLabel2.TabIndex = 5;
            this.DefaultValueLabel2.Text = "Default Value";
            this.DefaultValueLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            //
            // mTabActiveValueTB
            //
            this.mTabActiveValueTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTabActiveValueTB.Location = new System.Drawing.Point(115, 3);
            this.mTabActiveValueTB.Margin = new Padding(3, 3, 5, 3);
            this.mTabActiveValueTB.Name = "mTabActiveValueTB";
            this.mTabActiveValueTB.ReadOnly = true;
            this.mTabActiveValueTB.Size = new System.Drawing.Size(205, 21);
            this.mTabActiveValueTB.TabIndex = 12;
            //
            // mTabPossibleValuesTB
            //
            this.mTabPossibleValuesTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTabPossibleValuesTB.Location = new System.Drawing.Point(115, 30);
            this.mTabPossibleValuesTB.Margin = new Padding(3, 3, 5, 3);
            this.mTabPossibleValuesTB.Multiline = true;
            this.mTabPossibleValuesTB.Name = "mTabPossibleValuesTB";
            this.mTabPossibleValuesTB.ReadOnly = true;
            this.mTabPossibleValuesTB.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.mTabPossibleValuesTB.Size = new System.Drawing.Size(205, 84);
            this.mTabPossibleValuesTB.TabIndex = 16;
            //
            // mTabDefaultValuesTB
            //
            this.mTabDefaultValuesTB.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            this.mTabDefaultValuesTB.Location = new System.Drawing.Point(115, 120);
            this.mTabDefaultValuesTB.Margin = new Padding(3, 3, 5, 3);
            this.mTabDefaultValuesTB.Name = "mTabDefaultValuesTB";
            this.mTabDefaultValuesTB.ReadOnly = true;
            this.mTabDefaultValuesTB.Size = new System.Drawing.Size(205, 21);
            this.mTabDefaultValuesTB.TabIndex = 17;
            //
            // DialogProperties
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.CloseButton;
            this.ClientSize = new System.Drawing.Size(384, 392);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DialogProperties";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "DialogProperties";
            this.PropertiesTab.ResumeLayout(false);
            this.GeneralDataTab.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ValuesTab.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.TabValuesTab.ResumeLayout(false);
            this.tableLayoutPanel3.ResumeLayout(false);
            this.tableLayoutPanel3.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
