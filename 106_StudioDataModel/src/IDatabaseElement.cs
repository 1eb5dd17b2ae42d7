namespace Studio.Data.Model
{
    /// <summary>
    /// Element which is being stored in the database.
    /// </summary>
    /// <remarks>
    /// Usage of this interface is very intemate.
    /// </remarks>
    public interface IDatabaseElement: IElement
    {
        /// <summary>
        /// Database id of the element.
        /// </summary>
        long DatabaseId { get; set; }
    }
}
