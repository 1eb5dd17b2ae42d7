namespace Studio.Data.Model
{
    /// <summary>
    /// Object that is working in as a part of international storage container.
    /// </summary>
    /// <remarks>
    /// This interface is base element interface so you never really need it.
    /// </remarks>
    public interface IHostStorage
    {
        /// <summary>
        /// Reference to the storage container.
        /// </summary>
     	IElement Storage {get;}
    }
}
