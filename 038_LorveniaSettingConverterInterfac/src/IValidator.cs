/*
 * Runs a validation and returns the errors found as a collection.
 */
using Lorvenia.SettingConverter.Interface.Errors;

namespace Lorvenia.SettingConverter.Interface
{
    public interface IValidator
    {
        IErrorCollection Validate();
    }
}
