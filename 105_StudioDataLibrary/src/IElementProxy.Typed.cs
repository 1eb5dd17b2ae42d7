/*
 * Extends IElementProxy with TypedData, which exposes the element's data as type T.
 */
namespace Studio.Data.Library
{
    public interface IElementProxy<T> : IElementProxy
    {
        T TypedData { get; }
    }
}
