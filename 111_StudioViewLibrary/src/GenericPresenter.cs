using System;

using Studio.Infrastructure;
using Studio.Data.Facade;
using Studio.Data.Facade.Connection;
using Studio.Data.Facade.FilesManagement;

namespace Studio.View.Library
{
    /// <summary>
    /// Base of the presenters: holds the view the presenter drives, gets the shell services
    /// injected by ServicesManager and registers its [CommandHandler] methods with the
    /// CommandManager until it is disposed.
    /// </summary>
    /// <typeparam name="T">The view interface.</typeparam>
    public class GenericPresenter<T> : IDisposable
    {
        private bool mDisposed;

        public GenericPresenter(T view)
        {
            ViewInstance = view;
            ServicesManager.InjectService(this);
            CommandManager.RegisterHandlers(this);
        }

        /// <summary>
        /// Gets the view driven by this presenter.
        /// </summary>
        public T ViewInstance { get; private set; }

        [ServiceInjection(typeof(IApplicationController))]
        public IApplicationController ApplicationController { get; set; }
        [ServiceInjection(typeof(IDataFacade))]
        public IDataFacade DataFacade { get; set; }
        [ServiceInjection(typeof(IFilesManager))]
        public IFilesManager FilesManager { get; set; }
        [ServiceInjection(typeof(IConnectionsManager))]
        public IConnectionsManager ConnectionsManager { get; set; }
        [ServiceInjection(typeof(IExtensionSiteManager))]
        public IExtensionSiteManager ExtenstionSites { get; set; }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Unregisters the command handlers once; subclasses override it to release their own
        /// resources and call the base.
        /// </summary>
        protected virtual void Dispose(bool dispose)
        {
            if (dispose && !mDisposed)
            {
                mDisposed = true;
                CommandManager.UnregisterHandlers(this);
            }
        }
    }
}
