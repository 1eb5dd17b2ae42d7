/*
 * Base for background operations that run an ExtPlatform conversion. It keeps the facade and the
 * folder and file proxies for subclasses, and exposes through ResultElement whatever element a
 * subclass stores in mResultElement.
 */
using Studio.Data.Model.Configuration;
using Studio.Data.Library;
using Studio.Data.Model;
using Studio.Data.Driver.Iec103.ExtendedPlatform;
using Melrovex.Globalization;

namespace Studio.Data.Facade.Workers.ExtPlatform
{
	public class AbstractExtPlatformConversionWorker : BackgroundOperationWithErrorList
    {
		protected IDataFacade mFacade;
		protected IFileFolderProxy mFolderProxy;
		protected IFileProxy       mFileProxy;
		protected IElement mResultElement;

		public AbstractExtPlatformConversionWorker(IDataFacade facade, IFileFolderProxy folderProxy, IFileProxy fileProxy)
            : base(facade)
        {
			mFacade = facade;
			mFolderProxy = folderProxy;
			mFileProxy = fileProxy;
		}

		public IElement ResultElement
		{
			get { return mResultElement; }
		}
    }
}
