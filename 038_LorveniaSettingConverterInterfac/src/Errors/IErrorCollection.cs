using System.Collections.Generic;

namespace Lorvenia.SettingConverter.Interface.Errors
{
    /// <summary>
    /// Errors are read through a read-only view; AddErrors merges another collection's errors into
    /// this one.
    /// </summary>
    public interface IErrorCollection
    {
        /// <summary>
        /// Gets the collection of errors.
        /// </summary>
        /// <value>The collection of errors.</value>
        IReadOnlyCollection<IError> Errors { get; }

        /// <summary>
        /// Clears all errors in the collection.
        /// </summary>
        void ClearErrors();

        /// <summary>
        /// Adds all errors in the specified error collection
        /// to this error collection.
        /// </summary>
        /// <param name="other">The error collection.</param>
        void AddErrors(IErrorCollection other);
    }
}
