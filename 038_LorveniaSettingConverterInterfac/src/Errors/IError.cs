namespace Lorvenia.SettingConverter.Interface.Errors
{
    public interface IError
    {
        /// <summary>
        /// Gets the level of the error.
        /// </summary>
        /// <value>The error level.</value>
        ErrorLevel Level { get; }

        /// <summary>
        /// Gets the message that describes the error.
        /// </summary>
        /// <value>The error message.</value>
        string Message { get; }
    }
}
