/*
 * Gives access to the G5 Parameter behind a database item.
 */
namespace DataModel
{
    public interface IDBItem
    {
        G5.Parameter Parameter { get; }
    }
}
