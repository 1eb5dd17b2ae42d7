/*
 * Names for the translator's exceptions file: its file name, the keys that choose an exclusion
 * list per product family, and the element and attribute names of its items. Enabled is the
 * literal text "Yes", and DefaultLanguage is the language code "en".
 */
#region ========================================================================= USING =====================================
#endregion

namespace Lorvenia.SettingConverter.Consts
{
    public static class TranslatorConsts
    {
        #region TRANSLATOR SETTINGS
        public const string ExceptionsFileName = "Exceptions.xml";

        public const string P3Exclusions = "P3";
        /// <summary>
        /// The two P5 keys are separate values, so each one selects its own exclusion list.
        /// </summary>
        public const string P5NewExclusions = "P5-new-dts";
        public const string P5OldExclusions = "P5-old-dts";

        public const string ExceptionsElement = "Exceptions";
        public const string ItemElement = "Item";
        public const string NameAttribute = "Name";
        public const string LabelAttribute = "Label";
        public const string DescriptionAttribute = "Description";
        public const string EnumerationAttribute = "Enumeration";
        public const string Enabled = "Yes";
        public const string DefaultLanguage = "en";
        #endregion
    }
}
