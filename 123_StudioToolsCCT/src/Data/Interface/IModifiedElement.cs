/*
 * Declares a Modified flag that implementers must let callers both read and write.
 */
namespace Studio.Tools.CCT.Data.Interface
{
    public interface IModifiedElement
    {
        bool Modified { set; get; }
    }
}
