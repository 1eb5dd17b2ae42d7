namespace Lorvenia.SettingConverter.Consts
{
    /// <summary>
    /// Sepam specific constants.
    /// </summary>
    public static class SepamConsts
    {
        /// <summary>
        /// General id prefix: "<c>S</c>".
        /// </summary>
        public const string SettingIdPrefix = @"S";

        /// <summary>
        /// Product: "<c>Sepam</c>".
        /// </summary>
        public const string Product = @"Sepam";

        #region TSS settings files

        /// <summary>
        /// Group RegEx pattern: "<c>^\[(.*)\]$</c>".
        /// </summary>
        public const string GroupPattern = @"^\[(.*)\]$";

        /// <summary>
        /// Group name match index: "<c>1</c>".
        /// </summary>
        public const int GroupNameIndex = 1;

        /// <summary>
        /// Parameter RegEx pattern: "<c>^(.*)=(.*)$</c>".
        /// </summary>
        public const string ParameterPattern = @"^(.*)=(.*)$";

        /// <summary>
        /// Parameter name match index: "<c>1</c>".
        /// </summary>
        public const int ParameterNameIndex = 1;

        /// <summary>
        /// Parameter value match index: "<c>2</c>".
        /// </summary>
        public const int ParameterValueIndex = 2;

        #endregion TSS settings files

        #region Logic

        /// <summary>
        /// Control matrix name: "Control matrix".
        /// </summary>
        public const string ControlMatrixName = @"Control matrix";

        /// <summary>
        /// Indeterminate: "-1".
        /// </summary>
        public const string IndeterminateKey = @"-1";

        /// <summary>
        /// Indeterminate: "Indeterminate".
        /// </summary>
        public const string Indeterminate = @"Indeterminate";

        /// <summary>
        /// Unchecked: "0".
        /// </summary>
        public const string UncheckedKey = @"0";

        /// <summary>
        /// Unchecked: "Unchecked".
        /// </summary>
        public const string Unchecked = @"Unchecked";

        /// <summary>
        /// Checked: "1".
        /// </summary>
        public const string CheckedKey = @"1";

        /// <summary>
        /// Checked: "Checked".
        /// </summary>
        public const string Checked = @"Checked";

        #endregion Logic
    }
}
