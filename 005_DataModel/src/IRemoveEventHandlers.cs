namespace DataModel
{
    /// <summary>
    /// Remove/Unbind event handlers in preparation for 'destructor'.
    /// This will eventually no longer be needed because event handler relationships will be documented in an architectural model, it will become irrelevant.
    /// Anyway, interfaces will still have the excess weight so if a class doesn't require it, we  shouldn't bother to add it.
    /// </summary>
    public interface IRemoveEventHandlers
    {
        /// <summary>
        /// Call before the object is dropped, so that event sources do not keep it alive.
        /// </summary>
        void RemoveEventHandlers();
    }
}
