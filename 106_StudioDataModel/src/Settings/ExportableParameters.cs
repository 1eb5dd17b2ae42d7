/*
 * Mutable record of one setting's exportable data: its position by column and row, its value and
 * limits as strings, its flags, and lists of items and value items.
 */
using System;
using System.Collections.Generic;

namespace Studio.Data.Model.Settings
{
    /// <summary>
    /// Class holding exportable settings parameters.
    /// </summary>
    public class ExportableParameters
    {
        // ----------------------------------------------------------------------
        public ExportableParameters()
        {
            // Defaults are an Undefined type and no attributes. Both lists start empty and have
            // private setters, so they are not null after construction and callers fill them in
            // place. The string properties stay null until set, and Column and Row start at 0.
            Type = SettingType.Undefined;
            Attributes = SettingAttributes.None;
            Items = new List<Item>();
            ValueItems = new List<ValueItem>();
        }
        // ----------------------------------------------------------------------
        public SettingType Type { get; set; }
        public string Name { get; set; }
        public Int32 Column { get; set; }
        public Int32 Row { get; set; }
        public string Value { get; set; }
        public string Min { get; set; }
        public string Max { get; set; }
        public string Step { get; set; }
        public string Unit { get; set; }
        public string Description { get; set; }
        public Boolean IsHidden { get; set; }
        public Boolean IsReadonly { get; set; }
        public SettingAttributes Attributes { get; set; }
        public string ItemsTableId { get; set; }
        public List<Item> Items { get; private set; }
        public List<ValueItem> ValueItems { get; private set; }
        public string DefaultValue { get; set; }
        // ----------------------------------------------------------------------
    }
}
