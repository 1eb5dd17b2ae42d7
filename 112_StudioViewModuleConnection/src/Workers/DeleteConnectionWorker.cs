using Studio.Data.Facade;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers;
using Studio.Data.Library.Device.Connection;

namespace Studio.View.Module.Connection.Workers
{
    /// <summary>
    /// Deletes a connection element: the element deletion (open-file checks, confirmation, ending
    /// the active link that depends on it) is the facade's DeleteElementWorker.
    /// </summary>
    public class DeleteConnectionWorker : DeleteElementWorker
    {
        public DeleteConnectionWorker(IDataFacade dataFacade, IFilesManager filesManager, IConnectionProxy connection)
            : base(dataFacade, filesManager, connection)
        {
        }
    }
}
