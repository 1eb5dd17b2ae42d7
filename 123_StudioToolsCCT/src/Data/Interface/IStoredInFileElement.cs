/*
 * Extends the Modified flag contract with read-only FileName and Name properties.
 */
namespace Studio.Tools.CCT.Data.Interface
{
    public interface IStoredInFileElement : IModifiedElement
    {
        string FileName { get; }
        string Name { get; }
    }
}
