/*
 * Declares a read-only boolean ValidationResult property for implementers to expose.
 */
namespace Studio.Tools.CCT.Data.Interface
{
    public interface IValidator
    {
        bool ValidationResult
        {
            get;
        }
    }
}
