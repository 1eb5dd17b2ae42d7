using Lorvenia.SettingConverter.Interface.Errors;

namespace Lorvenia.SettingConverter.Errors
{
    /// <inheritdoc/>
    public class Error : IError
    {
        /// <inheritdoc/>
        public ErrorLevel Level { get; }

        /// <inheritdoc/>
        public string Message { get; }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="level">The error level.</param>
        /// <param name="message">The error message.</param>
        public Error(ErrorLevel level, string message)
        {
            // Level and Message are set only here and exposed get-only, so an error cannot change
            // after it has been recorded in a collection.
            this.Level = level;
            this.Message = message;
        }
    }
}
