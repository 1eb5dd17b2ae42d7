namespace VelraBex.Services.ViewSynchronizer
{
    /// <summary>
    /// Data one view hands to the views synchronized with it.
    /// </summary>
    public interface ISynchronizationData
    {
    }
}
