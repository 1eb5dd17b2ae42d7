using System.IO;

using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.Workers.CopyElementWorkers
{
    /// <summary>
    /// Copies or moves a file into or out of a user data folder: the file and its related files
    /// are copied on disk, then the new file element is inserted under the destination folder.
    /// </summary>
    public class UDFCopyElementWorker : AbstractCopyElementWorker
    {
        public UDFCopyElementWorker(IDataFacade dataFacade, IFilesManager filesManager, IElementProxy sourceElementProxy,
            IElementProxy destinationElementProxy, bool move)
            : base(dataFacade, filesManager, sourceElementProxy, destinationElementProxy, move)
        {
        }

        protected override IElement CopyElement(IDatabaseElement source, IElement destination)
        {
            DataFile sourceFile = source as DataFile;
            if (sourceFile == null)
            {
                return this.mDataFacade.MainContainer.Copy(source, destination);
            }
            string srcFullPath = this.mDataFacade.MainContainer.GetFullPath(sourceFile);
            string dstFullPath = Path.Combine(this.mDataFacade.MainContainer.GetFullPath(destination), sourceFile.Name);
            int protocolType = sourceFile.ProtocolType;
            System.IO.File.Copy(srcFullPath, dstFullPath, true);
            this.mFilesManager.CopyRelatedFiles(srcFullPath, dstFullPath, protocolType, true, false);
            DataFile file = new DataFile(-1, sourceFile.Name, destination);
            this.mDataFacade.MainContainer.Insert(file, destination);
            return file;
        }

        protected override IElement MoveElement(IDatabaseElement source, IElement destination)
        {
            IElement copy = this.CopyElement(source, destination);
            if (copy != null && copy != source)
            {
                this.mDataFacade.MainContainer.Delete(source, true);
            }
            return copy;
        }
    }
}
