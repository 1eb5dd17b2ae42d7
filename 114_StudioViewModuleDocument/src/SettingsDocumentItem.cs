#region namespaces
using Studio.Data.Driver;
#endregion

namespace Studio.View.Module.Document
{
    /// <summary>
    /// Tree node of one setting: its cell address, name and value as the document's formatters
    /// present them, and an icon telling whether it can be edited, is modified or is a template.
    /// </summary>
    public class SettingsDocumentItem : SettingsDocumentBaseItem
    {
        // Indexes into the document's small image list (see SettingsDocumentTreeListView).
        private const int IconNone = 0;
        private const int IconReadOnly = 1;
        private const int IconModified = 5;
        private const int IconTemplate = 6;
        private const int IconHidden = 7;
        private const int IconHiddenModified = 8;

        private readonly ICellAddressFormatter mCellAddressFormatter;
        private readonly ICellValueFormatter mCellValueFormatter;

        public ISetting Setting { get; private set; }

        // Whether the setting is enabled, as read by ReadItemValues.
        protected bool mIsEnabled;

        #region internal members
        protected internal SettingsDocumentItem(SettingsDocumentBaseItem parent, ISetting setting, ICellAddressFormatter cellAddressFormatter)
            : this(parent, setting, cellAddressFormatter, null)
        {
        }

        protected internal SettingsDocumentItem(SettingsDocumentBaseItem parent, ISetting setting, ICellAddressFormatter cellAddressFormatter, ICellValueFormatter cellValueFormatter)
            : base(parent, setting)
        {
            Setting = setting;
            mCellAddressFormatter = cellAddressFormatter;
            mCellValueFormatter = cellValueFormatter;
            ReadItemValues();
        }
        #endregion

        /// <summary>
        /// Reads the name, address and value of the setting; called from the constructor.
        /// </summary>
        protected virtual void ReadItemValues()
        {
            Name = Setting.Name;
            mIsEnabled = Setting.Enabled;
            Address = mCellAddressFormatter != null ? mCellAddressFormatter.FormatCellAddress(Setting.Column, Setting.Row) : string.Empty;
            UpdateValues();
        }

        #region public overided methods
        public override bool IsEditable
        {
            get { return Setting.Enabled; }
            protected set { base.IsEditable = value; }
        }

        public override int IconIdx
        {
            get
            {
                if (!Setting.Visible)
                    return IsModified ? IconHiddenModified : IconHidden;
                if (IsModified)
                    return IconModified;
                if (IsTemplate)
                    return IconTemplate;
                if (!Setting.Enabled)
                    return IconReadOnly;
                return IconNone;
            }
            protected set
            {
                base.IconIdx = value;
            }
        }

        /// <summary>
        /// Reads the value again from the setting, through the document's value formatter.
        /// </summary>
        public override void UpdateValues()
        {
            Value = mCellValueFormatter != null ? mCellValueFormatter.FormatCellValue(Setting) : Setting.ValuePresentation;
        }
        #endregion
    }
}
