/*
 * Presents one IEC 103 setting as a row of the settings document, formatted by
 * IEC103SettingsDocumentFormatter. UpdateValues lets the driver setting rebuild its value before
 * the base refresh, and flags the parent as silently modified when a hidden setting's value text
 * changes. Clipboard text and the full value presentation come from the setting's
 * MultiValuePresentation, with a single-value fallback.
 */
namespace Studio.View.Module.IEC103.Documents.Settings.Model
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using Studio.Data.Driver;
    using Studio.View.Module.Document;
    using Studio.View.Module.Documents.SettingsDocumentFormatters;

    public class IEC103SettingsDocumentItem : SettingsDocumentItem
    {
        public IEC103SettingsDocumentItem(SettingsDocumentBaseItem parent, ISetting setting, ICellAddressFormatter addressFormatter)
            : base(parent, setting, addressFormatter, new IEC103SettingsDocumentFormatter())
        { }

        /// <summary>
        /// The old value is read before RefreshValueStructure so a change made by the refresh can
        /// be detected; only an invisible setting whose text changed sets the parent's
        /// IsModifiedSilent, and the base update runs in every case.
        /// </summary>
        public override void UpdateValues()
        {
            IEC103DotNetDriver.File.Iec103.AIec103Setting iec103 = this.Data as IEC103DotNetDriver.File.Iec103.AIec103Setting;
            if (iec103 != null)
            {
                string oldValue = iec103.Value;
                iec103.RefreshValueStructure();
                if (!iec103.Visible && oldValue != iec103.Value)
                {
                    this.Parent.IsModifiedSilent = true;
                }
            }

            base.UpdateValues();
        }

        public override string GetClipboardValue(int indentation)
        {
            StringBuilder sb = new StringBuilder();

            // Prefix is indentation, address, parent name and item name, each followed by a space.
            // Example: indentation 2, address "A1", parent "Grp", name "Mode" gives "  A1 Grp Mode
            // " (14 characters).
            string indentText = string.Format(
                                "{0}{1} {2} {3} ",
                                new string(' ', indentation),
                                this.Address,
                                (this.Parent != null) ? this.Parent.Name : string.Empty,
                                this.Name);

            IEC103DotNetDriver.File.Iec103.AIec103Setting iec103 = this.Data as IEC103DotNetDriver.File.Iec103.AIec103Setting;

            // Non-IEC 103 data or an empty presentation falls back to one line holding this.Value.
            if (iec103 == null || iec103.MultiValuePresentation.Count() < 1)
            {
                sb.AppendFormat("{0}{1}{2}", indentText, this.Value, Environment.NewLine);

                return sb.ToString();
            }

            sb.AppendFormat(
                    "{0}{1}{2}",
                    indentText,
                    iec103.MultiValuePresentation.ElementAt(0),
                    Environment.NewLine);
            // Later lines are padded with as many spaces as the prefix is long, so every value
            // lines up under the first one.
            for (int i = 1; i < iec103.MultiValuePresentation.Count(); i++)
            {
                sb.AppendFormat(
                    "{0}{1}{2}",
                    new string(' ', indentText.Length),
                    iec103.MultiValuePresentation.ElementAt(i),
                    Environment.NewLine);
            }

            return sb.ToString();
        }

        public override IEnumerable<string> FullValuePresentation
        {
            get
            {
                // Non-IEC 103 data yields an empty list rather than null.
                IEC103DotNetDriver.File.Iec103.AIec103Setting iec103 = this.Data as IEC103DotNetDriver.File.Iec103.AIec103Setting;

                if (iec103 == null)
                {
                    return new List<string>();
                }

                return iec103.MultiValuePresentation;
            }
        }
    }
}
