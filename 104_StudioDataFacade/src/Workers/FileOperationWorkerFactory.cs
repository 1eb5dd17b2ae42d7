/*
 * Chooses the worker class for copy, move and add-existing-file operations depending on whether a
 * user data folder is involved.
 */
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Facade.Workers.AddExistingFileWorkers;
using Studio.Data.Facade.Workers.CopyElementWorkers;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Melrovex.Globalization;

namespace Studio.Data.Facade.Workers
{
    public class FileOperationWorkerFactory
    {
        /// <summary>
        /// A user data folder on either side selects the UDF worker, which is not given
        /// copyAsTemplate; otherwise the default worker receives it.
        /// </summary>
        public static AbstractCopyElementWorker GetCopyElementWorker(IDataFacade dataFacade, IFilesManager filesManager, IElementProxy sourceElementProxy,
            IElementProxy destinationElementProxy, bool move, bool copyAsTemplate = false)
        {
            if ((sourceElementProxy is UserDataFolderProxy) || (destinationElementProxy is UserDataFolderProxy))
            {
                return new UDFCopyElementWorker(dataFacade, filesManager, sourceElementProxy, destinationElementProxy, move);
            }
            return new DefaultCopyElementWorker(dataFacade, filesManager, sourceElementProxy, destinationElementProxy, move, copyAsTemplate);
        }

        /// <summary>
        /// Only the target folder's type decides the worker; openFileName is passed on unchanged.
        /// </summary>
        public static AbstractAddExistingFileWorker GetAddExistingFileWorker(IDataFacade dataFacade, IFilesManager filesManager, IFileFolderProxy folderProxy,
            string openFileName)
        {
            if (folderProxy is UserDataFolderProxy)
            {
                return new UDFAddExistingFileWorker(dataFacade, filesManager, folderProxy, openFileName);
            }
            return new DefaultAddExistingFileWorker(dataFacade, filesManager, folderProxy, openFileName);
        }
    }
}
