using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.Workers.CopyElementWorkers
{
    /// <summary>
    /// Copies or moves an element through the main container, which carries the files on disk
    /// with the element. A device copied as a template becomes a template.
    /// </summary>
    public class DefaultCopyElementWorker : AbstractCopyElementWorker
    {
        private bool mCopyAsTemplate;

        public DefaultCopyElementWorker(IDataFacade dataFacade, IFilesManager filesManager, IElementProxy sourceElementProxy,
            IElementProxy destinationElementProxy, bool move, bool copyAsTemplate)
            : base(dataFacade, filesManager, sourceElementProxy, destinationElementProxy, move)
        {
            this.mCopyAsTemplate = copyAsTemplate;
        }

        protected override IElement CopyElement(IDatabaseElement source, IElement destination)
        {
            IElement copy = this.mDataFacade.MainContainer.Copy(source, destination);
            DataDevice device = copy as DataDevice;
            if (this.mCopyAsTemplate && device != null && !device.IsTemplate)
            {
                device.IsTemplate = true;
                this.mDataFacade.MainContainer.RaiseUpdateEvent(device);
            }
            return copy;
        }

        protected override IElement MoveElement(IDatabaseElement source, IElement destination)
        {
            return this.mDataFacade.MainContainer.Move(source, destination);
        }
    }
}
