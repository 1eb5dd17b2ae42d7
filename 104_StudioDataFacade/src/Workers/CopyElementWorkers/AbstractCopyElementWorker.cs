using System;
using System.ComponentModel;

using Melrovex.Globalization;

using Studio.Data.Facade.FilesManagement;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Logger;

namespace Studio.Data.Facade.Workers.CopyElementWorkers
{
    /// <summary>
    /// Background worker that copies or moves an element under the destination element; the new
    /// element is kept in Element.
    /// </summary>
    public abstract class AbstractCopyElementWorker : BackgroundOperation
    {
        protected IDataFacade mDataFacade;
        protected IFilesManager mFilesManager;
        protected IElementProxy mSourceElementProxy;
        protected IElementProxy mDestinationElementProxy;
        protected bool mMove;

        protected AbstractCopyElementWorker(IDataFacade dataFacade, IFilesManager filesManager, IElementProxy sourceElementProxy,
            IElementProxy destinationElementProxy, bool move)
        {
            this.mDataFacade = dataFacade;
            this.mFilesManager = filesManager;
            this.mSourceElementProxy = sourceElementProxy;
            this.mDestinationElementProxy = destinationElementProxy;
            this.mMove = move;
        }

        /// <summary>
        /// The element created by the copy, or the moved element.
        /// </summary>
        public IElement Element { get; protected set; }

        protected abstract IElement CopyElement(IDatabaseElement source, IElement destination);

        protected abstract IElement MoveElement(IDatabaseElement source, IElement destination);

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                IDatabaseElement source = this.mSourceElementProxy.Data as IDatabaseElement;
                if (source == null)
                {
                    this.Succeeded = false;
                    return;
                }
                this.ChangeMessage(string.Format("{0} {1}...", LanguageResources.GetString(this.mMove ? "Move" : "Copy"), source.Name));
                this.Element = this.mMove
                    ? this.MoveElement(source, this.mDestinationElementProxy.Data)
                    : this.CopyElement(source, this.mDestinationElementProxy.Data);
                this.Succeeded = this.Element != null;
            }
            catch (Exception exception)
            {
                EventLogger.Instance.WriteException(exception);
                this.ChangeMessage(exception.Message);
                this.Succeeded = false;
            }
            finally
            {
                base.OnDoWork(e);
            }
        }
    }
}
