namespace Lorvenia.SettingConverter.SettingFiles
{
    using Lorvenia.SettingConverter.Errors;

    #region S20File Class

    /// <summary>
    ///     Represent a SEPAM S20 RPG file.
    /// </summary>
    public class S20File : SepamFile
    {
        #region Fields

        /// <summary>
        ///     The device models.
        /// </summary>
        private static readonly string[] Models = { "Reserved", "S20", "T20", "M20", "B20", "B21", "B22", "S23", "T23", "F20", "S24", "T24" };

        #endregion

        #region Ctors

        /// <summary>
        ///     Initializes a new instance of the <see cref="S20File"/> class.
        /// </summary>
        /// <param name="filePath">The file path.</param>
        public S20File(string filePath)
            : base(filePath)
        {
        }

        #endregion

        #region Methods

        #region Public methods

        /// <summary>
        ///     Determines whether the specified file is valid to be loaded as S20 RPG file.
        /// </summary>
        /// <param name="filePath">The file path.</param>
        /// <param name="errors">The errors.</param>
        /// <returns><c>true</c> if the specified file path is valid; otherwise, <c>false</c>.</returns>
        public static bool IsValid(string filePath, ErrorCollection errors)
        {
            // Only the extension is checked first; the content check below runs just for ".rpg"
            // files, case-insensitively.
            bool isValid = string.Compare(System.IO.Path.GetExtension(filePath), ".rpg", System.StringComparison.OrdinalIgnoreCase) == 0;
            if (isValid)
            {
                try
                {
                    using (System.IO.StreamReader reader = new System.IO.StreamReader(filePath, System.Text.Encoding.UTF8))
                    {
                        // An empty file, or a first line of only whitespace, keeps isValid true
                        // from the extension check alone.
                        if (reader.Peek() != -1)
                        {
                            string firstLine = reader.ReadLine();
                            if (!string.IsNullOrEmpty(firstLine.Trim()))
                            {
                                // The pattern needs the whole first line to be a bracketed section
                                // header such as "[NAME]"; with no match Groups.Count is 1, so the
                                // result is false.
                                isValid = System.Text.RegularExpressions.Regex.Match(firstLine, "^\\[(.*)\\]$", System.Text.RegularExpressions.RegexOptions.CultureInvariant).Groups.Count > 1;
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    // Any read failure is recorded in the caller's collection and makes the file
                    // invalid instead of throwing.
                    errors.AddException(Properties.Resources.AnExceptionOccurredWhileReadingTheFile, filePath, ex.Message);
                    isValid = false;
                }
            }

            if (isValid)
            {
                Loggers.Info(Properties.Resources.FileIsAValidFile, filePath, Properties.Resources.S20FileType);
            }

            return isValid;
        }

        #endregion

        #region Protected methods

        /// <summary>
        ///     Loads the settings from the file.
        /// </summary>
        /// <returns><c>true</c> if succeeded; otherwise, <c>false</c>.</returns>
        protected override bool LoadSettingsInternally()
        {
            bool success = base.LoadSettingsInternally();
            if (success)
            {
                // Append device model
                Interface.SettingFiles.IItemId model = CreateSettingIdentifier("IDENTIFICATIONAPPLICATION", "TYPEAPPLI", "Value");
                Interface.Rules.Operands.IScalarOperand modelScalar = GetScalarItem(model);
                if (modelScalar != null)
                {
                    int index = modelScalar.GetIntValue();
                    // Out-of-range indexes, negative ones included, leave Device unchanged instead
                    // of throwing.
                    if (index >= 0 && index < Models.Length)
                    {
                        Device = new Device(Models[index]);
                    }
                }
            }

            return success;
        }

        #endregion
        #endregion
    }

    #endregion
}
