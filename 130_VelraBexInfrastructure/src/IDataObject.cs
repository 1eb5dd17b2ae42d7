namespace VelraBex.Infrastructure
{
    /// <summary>
    /// A data object read from a device database item.
    /// </summary>
    public interface IDataObject
    {
        /// <summary>
        /// Called once the object's data has been read.
        /// </summary>
        void DataLoaded();
    }
}
