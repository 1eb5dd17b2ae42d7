using System;
using System.Globalization;

namespace Lorvenia.SettingConverter.Interface.Progress
{
    /// <summary>
    /// Event data for the start of a main operation or of a stage; the message is fixed at
    /// construction.
    /// </summary>
    public class OperationStartedEventArgs : EventArgs
    {
        #region Properties

        /// <summary>
        /// Gets the status text.
        /// </summary>
        /// <value>The status text.</value>
        public string Message { get; }

        /// <summary>
        /// Gets the format provider for always formatting
        /// numbers with the same character separators, conversion
        /// results should not depend on the localization.
        /// </summary>
        /// <value>The format provider.</value>
        private static CultureInfo FixedFormatProvider => CultureInfo.InvariantCulture;

        #endregion Properties

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="OperationStartedEventArgs"/> class
        /// with the specified message.
        /// </summary>
        /// <param name="message">Message associated with this operation.</param>
        public OperationStartedEventArgs(string message)
        {
            // Stored verbatim, so braces in the text are kept and never parsed as format items.
            Message = message;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OperationStartedEventArgs"/> class
        /// with the specified message format and arguments.
        /// </summary>
        /// <param name="format">Message format that will be associated with this operation.</param>
        /// <param name="args">Arguments that will be used to parse the format into the message.</param>
        public OperationStartedEventArgs(string format, params object[] args)
        {
            // The invariant culture keeps decimal separators the same on every locale;
            // placeholders beyond the length of args throw FormatException.
            Message = string.Format(FixedFormatProvider, format, args);
        }

        #endregion Constructors
    }
}
