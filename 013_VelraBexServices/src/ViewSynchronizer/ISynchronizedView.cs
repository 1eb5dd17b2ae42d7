/*
 * Declares a view that supplies synchronization data and can be synchronized from such data.
 */
namespace VelraBex.Services.ViewSynchronizer
{
    public interface ISynchronizedView
    {
        void SynchronizeView(ISynchronizationData synchronizationData);
        ISynchronizationData GetSynchronizationData();
    }
}
