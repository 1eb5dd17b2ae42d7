/*
 * Opens an existing settings file on a background thread. It gets a file wrapper from the driver
 * manager for the file's protocol, calls Read on it, and reports read progress as a percentage.
 * After a successful run the opened wrapper is left in SettingFile for the caller; on failure or
 * cancel it is disposed.
 */
using System;
using System.ComponentModel;
using Melrovex.Globalization;
using Studio.Data.Driver;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.Workers
{
    /// <summary>
    /// Object intended to open settings file.
    /// Internaly is used thread.
    /// </summary>
    public class OpeningSettingsFileWorker : BackgroundOperation
    {
        #region Private Fields

        private IDataFacade mDataFacade;
        private IFileProxy mFileProxy;

        #endregion

        #region Properties

        /// <summary>
        /// Still holds the reference after a failed read, even though that object has already been
        /// disposed.
        /// </summary>
        public AFileSetting SettingFile { get; private set; }
        #endregion

        #region Constructors

        public OpeningSettingsFileWorker(IDataFacade facade, IFileProxy fileProxy)
        {
            mFileProxy = fileProxy;
            mDataFacade = facade;
        }

        #endregion

        #region BackgroundWorker virtual members Overrides

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // Cleared first so that each early return reports failure.
            Succeeded = false;

            // Without a file proxy or facade the worker returns without posting any message.
            if (mFileProxy == null || mDataFacade == null)
            {
                return;
            }

            ChangeMessage(string.Format("{0}...", LanguageResources.GetString(RealLanguageTerms.FileInitialization)));

            if (!SetSettingFile())
            {
                ChangeMessage(string.Format("{0}", LanguageResources.GetString(AreLanguageTerms.OperationFail)));
                return;
            }

            SettingFile.ProgressChanged += OnFileSettingsProgressChanged;

            ChangeMessage(string.Format("{0}: {1}",
                                        LanguageResources.GetString(RealLanguageTerms.OpeningSettingsFile),
                                        mFileProxy.Name));

            int ret = SettingFile.Read();
            // A read that returns OK still counts as failed if a cancel arrived meanwhile.
            Succeeded = (ret == (int)ReturnValue.OK) && !Canceled;

            if (!Succeeded)
            {
                // Disposed only on failure; after success the caller owns the open file.
                IDisposable disposableSettingFile = SettingFile as IDisposable;
                if (disposableSettingFile != null)
                {
                    disposableSettingFile.Dispose();
                }
            }
        }
        #endregion

        #region Common open file operations

        private bool SetSettingFile()
        {
            // The device and folder are the nearest ancestors of the file, and the folder's type
            // id selects which kind of wrapper the driver builds.
            DataDevice device = mFileProxy.TypedData.GetFirstParentByType<DataDevice>();
            DataFileFolder folder = mFileProxy.TypedData.GetFirstParentByType<DataFileFolder>();

            object objFile = mDataFacade.Drivers.GetManager(mFileProxy.TypedData.ProtocolType).GetFileWrapper(mFileProxy.Path,
                                                                                                                 device,
                                                                                                                 (FileFolderEnum)folder.FolderTypeId,
                                                                                                                 true);
            if (objFile == null)
            {
                return false;
            }
            SettingFile = objFile as AFileSetting;
            // Fails both when the driver returns null and when it returns something other than an
            // AFileSetting.
            return SettingFile != null;
        }

        private void OnFileSettingsProgressChanged(object sender, AProgressMonitorEventArgs e)
        {
            if (IsBusy)
            {
                // Integer percentage; for example, 3 of 4 gives 300 / 4 = 75.
                ReportProgress(e.ProgressCurrent * 100 / e.ProgressMax);
            }
        }
        #endregion
    }
}
