using System;
using System.Globalization;

namespace Lorvenia.SettingConverter.Interface.Progress
{
    /// <summary>
    /// Event data for the end of a main operation or of a stage; the message is fixed at
    /// construction and cannot change afterwards.
    /// </summary>
    public class OperationCompletedEventArgs : EventArgs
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
        /// Initializes a new instance of the <see cref="OperationCompletedEventArgs"/> class
        /// with the specified message.
        /// </summary>
        /// <param name="message">Message associated with this operation.</param>
        public OperationCompletedEventArgs(string message)
        {
            // Stored verbatim, with no formatting, so braces in the text are kept as they are and
            // never raise a format error.
            Message = message;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="OperationCompletedEventArgs"/> class
        /// with the specified message format and arguments.
        /// </summary>
        /// <param name="format">Message format that will be associated with this operation.</param>
        /// <param name="args">Arguments that will be used to parse the format into the message.</param>
        public OperationCompletedEventArgs(string format, params object[] args)
        {
            // Formats with the invariant culture so that a value such as 1.5 always reads "1.5"
            // whatever the machine locale; a format whose placeholders outnumber args throws
            // FormatException.
            Message = string.Format(FixedFormatProvider, format, args);
        }

        #endregion Constructors
    }
}
