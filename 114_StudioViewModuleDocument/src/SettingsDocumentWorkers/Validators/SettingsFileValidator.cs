/*
 * Runs pre-load checks on a settings file and records failures as flags in a WorkerReadError
 * passed by reference. Check first requires the file to exist on disk. Only then does it ask
 * IsSupported whether the owning device's model and type are supported. An unsupported device is
 * tolerated when the file wrapper allows operation without a model.
 */
using System.IO;

using Studio.Data.Driver.File;
using Studio.Data.Facade;
using Studio.Data.Library;
using Studio.View.Module.Document.SettingsDocumentWorkers.Enums;

namespace Studio.View.Module.Document.SettingsDocumentWorkers.Validators
{
    /// <summary>
    /// Performs basic checking on the settings file.
    /// </summary>
    public class SettingsFileValidator
    {
        #region Attributes
        private AFileSetting            mFileWrapper = null;
        private IFileProxy              mFileProxy   = null;
        private IDataFacade             mDataFacade  = null;
        #endregion
        #region Properties
        protected IFileProxy FileProxy
        {
            get
            {
                return this.mFileProxy;
            }
        }
        #endregion
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="SettingsFileValidator" /> class.
        /// </summary>
        /// <param name="fileWrapper">The file wrapper.</param>
        /// <param name="fileProxy">The file proxy.</param>
        /// <param name="dataFacade">The data facade.</param>
        public SettingsFileValidator( AFileSetting fileWrapper, IFileProxy fileProxy,  IDataFacade dataFacade )
        {
            this.mFileWrapper = fileWrapper;
            this.mFileProxy   = fileProxy;
            this.mDataFacade  = dataFacade;
        }
        #endregion
        #region Public Methods
        /// <summary>
        /// Checks the settings file document.
        /// </summary>
        /// <param name="workerReadError">Represents the error state of the loaded settings file.</param>
        /// <returns>True if check is ok.</returns>
        public virtual bool Check( ref WorkerReadError workerReadError)
        {
            bool lCheck = true;

            // A missing file stops further checks, because the model test below runs only while
            // lCheck is still true.
            if ( !File.Exists( this.mFileProxy.Path ))
            {
                workerReadError |= WorkerReadError.FileNotExists;
                lCheck = false;
            }
            if (lCheck && !this.IsSupported())
            {
                // A null wrapper counts as not allowing operation without a model, so the flag is
                // set.
                if (this.mFileWrapper == null || !this.mFileWrapper.AllowOperationWithoutModel)
                {
                    workerReadError |= WorkerReadError.UnableToFindMatchingDataModel;
                }
            }

            // The result compares the whole flag value with None. Flags already set on entry
            // therefore also make Check return false, even when both tests here pass.
            return workerReadError == WorkerReadError.None;
        }
        #endregion
        #region Protected methods

        /// <summary>
        /// Returns false only when the file lies under a DataDevice whose facade proxy is an
        /// IDeviceProxy reporting an unsupported model or type. No file proxy, no parent device, or
        /// a proxy of another type counts as supported.
        /// </summary>
        protected bool IsSupported()
        {
            if (this.mFileProxy != null)
            {
                var device = this.mFileProxy.TypedData.GetFirstParentByType<Data.Model.Configuration.DataDevice>();
                if (device != null)
                {
                    var proxy = this.mDataFacade.Proxies[device] as Data.Library.Device.IDeviceProxy;
                    if (proxy != null)
                    {
                        return proxy.IsModelSupported && proxy.IsTypeSupported;
                    }
                }
            }
            return true;
        }
        #endregion
    }
}
