/*
 * Holds one importable setting as a type plus a string value and value items, with the type
 * starting as Undefined.
 */
using System;

namespace Studio.Data.Model.Settings
{
    public class ImportableParameters
    {

        /// <summary>
        /// Тип параметра
        /// </summary>
        public SettingType Type
        {
            get;
            set;
        }

        /// <summary>
        /// Значение параметра
        /// </summary>
        public string Value
        {
            get;
            set;
        }

        public string ValueItems
        {
            get;
            set;
        }

        public ImportableParameters ()
        {
            // Set explicitly rather than relying on the enum's zero value.
            this.Type = SettingType.Undefined;
        }

    }
}
