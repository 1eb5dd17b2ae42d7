/*
 * Creates a new, empty file for a folder on a background thread and records it as a result
 * element. OnDoWork picks the driver manager from the folder's protocol type and folder type,
 * finds the owning device, and calls ProcessWork inside a catch that only logs exceptions.
 * ProcessWork rejects paths that are too long, asks the driver to create the file, disposes the
 * returned object, and adds a DataFile to the results. When it cannot do that, it posts messages
 * explaining the failure for the folder type instead.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Library;
using Studio.Data.Library.Device;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.Data.Facade.Workers
{
    public class CreateFileWorker : BackgroundOperation
    {
        /// <summary>
        /// Filled only by ProcessWork after a successful creation, and exposed to callers through
        /// ResultElements.
        /// </summary>
        protected List<IElement> mResultElements;

        private IFileFolderProxy mFolderProxy;
        private IDataFacade mDataFacade;
        private string mFileExtension;
        private string mIcdTemplatePath;

        #region Properties

        public ReadOnlyCollection<IElement> ResultElements
        {
            // AsReadOnly wraps the same list rather than copying it, so items added later still
            // appear through an earlier wrapper.
            get { return mResultElements.AsReadOnly(); }
        }

        public string ResultPath { get; private set; }

        #endregion

        #region Constructors

        public CreateFileWorker(string resultPath, IDataFacade dataFacade, IFileFolderProxy folderProxy, string fileExtension, string icdTemplatePath)
        {
            mResultElements = new List<IElement>();
            ResultPath = resultPath;
            mDataFacade = dataFacade;
            mFolderProxy = folderProxy;
            mFileExtension = fileExtension;
            mIcdTemplatePath = icdTemplatePath;
        }

        #endregion

        private void ProcessWork(DoWorkEventArgs e, DataDevice device, IDriverManager driver)
        {
            // Reset first so that every early return below reports failure.
            Succeeded = false;
            // Create file in physical file system
            string path = ResultPath;
            ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString(RealLanguageTerms.File), path));
            ChangeMessage(string.Format("{0}...", LanguageResources.GetString(RealLanguageTerms.CreatingFile)));

            // The length check comes before any driver call, so an over-long path never reaches
            // the file system.
            if (path.Length > FileUtilities.MAX_FILE_PATH)
            {
                Succeeded = false;
                ChangeMessage(LanguageResources.GetString(AreLanguageTerms.OperationFail));
                ChangeMessage(LanguageResources.GetString(AreLanguageTerms.PathIsTooLong));
                return;
            }

            // The folder's type id is cast to FileFolderEnum to tell the driver which kind of file
            // to build, and the ICD template path is passed along unchanged.
            object IDisposObj = driver.CreateFile(path, device, (FileFolderEnum)mFolderProxy.TypedData.FolderTypeId, mIcdTemplatePath);
            // A null result and a cancellation both take the failure branch below and produce its
            // messages.
            if (IDisposObj != null && !Canceled)
            {
                IDisposable obj = IDisposObj as IDisposable;
                // A non-null result that is not IDisposable leaves Succeeded false and posts no
                // failure message.
                if (obj != null)
                {
                    ChangeMessage(string.Format("{0}...", LanguageResources.GetString(RealLanguageTerms.AddingAFile)));

                    // The driver's object is disposed before the DataFile entry is built, so the
                    // new file is released before it is listed.
                    obj.Dispose();

                    // The entry is built with id -1, only the file name taken from the path, and
                    // the folder proxy's data.
                    DataFile file = new DataFile(-1, Path.GetFileName(path), mFolderProxy.Data);
                    mResultElements.Add(file);
                    Succeeded = true;
                }
            }
            else
            {
                if (mFolderProxy.TypedData.FolderTypeId == (int)FileFolderEnum.DataModel)
                {
                    ChangeMessage(string.Format("{0}.", LanguageResources.GetString(RealLanguageTerms.CannotFindAnyDataModelForSpecifiedModel)));
                }
                if (mFolderProxy.TypedData.FolderTypeId == (int)FileFolderEnum.DataSettings)
                {
                    ChangeMessage(string.Format("{0}.", LanguageResources.GetString(RealLanguageTerms.CannotFindAnyDataModelForSpecifiedModel)));
                }

                // Only the two ICD template folder types get the detailed message with the device
                // model, plus a software reference line when device.Serial is non-empty.
                if (mFolderProxy.TypedData.FolderTypeId == (int)FileFolderEnum.ICDTemplate || mFolderProxy.TypedData.FolderTypeId == (int)FileFolderEnum.ICDSCDTemplate)
                {
                    string msg = string.Format("{0}:", LanguageResources.GetString(RealLanguageTerms.NoMatchingICDTemplateCanBeFoundForGivenParameters)) + Environment.NewLine +
                      string.Format("{0}: {1}", LanguageResources.GetString(RealLanguageTerms.DeviceModel), device.PresentedModel) + Environment.NewLine;
                    if (!string.IsNullOrEmpty(device.Serial))
                    {
                        msg += string.Format("{0}: {1}{2}", LanguageResources.GetString(RealLanguageTerms.SoftwareReference), device.DeviceMinorSoftwareVersion, Environment.NewLine);
                    }

                    msg += string.Format("{0}{1}.", Environment.NewLine, LanguageResources.GetString(RealLanguageTerms.UseTheDataModelManagerToObtainTheLatestDataModelForTheDeviceFromTheInternet));
                    ChangeMessage(msg);
                }

                // Appended after any folder-specific text, whatever the folder type.
                ChangeMessage(string.Format("{0}.", LanguageResources.GetString(RealLanguageTerms.CannotCreateANewFile)));
            }
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // With no matching driver manager the worker returns silently, leaving Succeeded as
            // the base class left it.
            IDriverManager driver = mDataFacade.Drivers.GetManager(mFolderProxy.TypedData.ProtocolType, mFolderProxy.TypedData.FolderTypeId);
            if (driver == null)
                return;

            // The device is the nearest DataDevice ancestor of the folder, and ProcessWork reads
            // its model, serial and version only on the failure path.
            DataDevice device = mFolderProxy.TypedData.GetFirstParentByType<DataDevice>();
            try
            {
                ProcessWork(e, device, driver);
            }
            catch (Exception ex)
            {
                // Exceptions are logged but not rethrown, so Succeeded keeps the false value set
                // at the start of ProcessWork unless success was already reached.
                EventLogger.Instance.WriteException(ex);
            }
        }
    }
}
