/*
 * Contract for objects whose bindings are released by an explicit ClearBindings call.
 */
namespace DataModel
{
    public interface IManualBindings
    {
        void ClearBindings();
    }
}
