/*
 * Extraction worker for an IEC 61850 log; it passes the folder proxy's path to the base extract
 * worker and keeps the device and folder for subclasses. The constructor is protected, so only
 * derived classes create it.
 */
using System.IO;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
namespace Studio.Data.Facade.Workers
{
    public class ExtractIEC61850LogWorker : AbstractExtractWorker
    {
        protected DataDevice Device { get; set; }
        protected IFileFolderProxy FolderProxy { get; set; }

        protected ExtractIEC61850LogWorker(IDataFacade facade, DataDevice device, IFileFolderProxy folderProxy) : base(folderProxy.Path, facade)
        {
            Device = device;
            FolderProxy = folderProxy;
        }
    }
}
