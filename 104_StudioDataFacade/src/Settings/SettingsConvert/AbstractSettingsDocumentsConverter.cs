/*
 * Base for converters that turn one source settings file into a file in a destination folder. A
 * caller sets the message, cancellation and progress callbacks through the three setters before
 * calling Convert. Subclasses report through the protected wrappers, which do nothing while a
 * callback is unset. Work is staged in a temporary folder made by InitializeTemporaryPath and
 * handed to CopyFileToDst, which renames on a name clash, flags a warning and copies related
 * files. Clone makes a converter with the same settings for another source file.
 */
using System;
using System.IO;
using Melrovex.Globalization;
using Studio.Data.Facade.FilesManagement;
using Studio.Data.Model.Configuration;
using Studio.Logger;

namespace Studio.Data.Facade.Settings.SettingsConvert
{
    public abstract class AbstractSettingsDocumentsConverter : ISettingsDocumentsConverter
    {
        ChangeMessageDelegate mChangeMessageDelegate = null;
        CancellationDelegate mCancellationDelegate = null;
        IncrementProgressDelegate mIncrementProgressDelegate = null;

        public abstract string TextRepresentation { get; }
        /// <summary>
        /// Set by CopyFileToDst on a name clash and by subclasses on conversion warnings; the
        /// worker counts converters with this flag when choosing the final status.
        /// </summary>
        public bool ConversionGeneratedWarnings { get; protected set; }
        public EventHandler CancellationEventHandler { get; set; }

        protected IDataFacade DataFacade;
        protected IFilesManager FilesManager;

        /// <summary>
        /// Null until InitializeTemporaryPath runs; Directory.Exists returns false for null, so
        /// cleanup before that does nothing.
        /// </summary>
        protected string mTemporaryFolderPath;

        protected DataFile OriginalFile;

        public AbstractSettingsDocumentsConverter(DataFile srcFile, IDataFacade dataFacade, IFilesManager filesManager)
        {
            OriginalFile = srcFile;
            DataFacade = dataFacade;
            FilesManager = filesManager;
        }

        public void SetMessageDelegate(ChangeMessageDelegate del)
        {
            mChangeMessageDelegate = del;
        }

        public void SetCancellationDelegate(CancellationDelegate del)
        {
            mCancellationDelegate = del;
        }

        public void SetIncrementProgressDelegate(IncrementProgressDelegate del)
        {
            mIncrementProgressDelegate = del;
        }

        protected void ChangeMessage(string msg)
        {
            if (mChangeMessageDelegate != null)
                mChangeMessageDelegate(msg);
        }

        protected void Cancel()
        {
            if (mCancellationDelegate != null)
                mCancellationDelegate();
        }

        /// <summary>
        /// The worker adds its per-file step divided by divider, so n calls with divider n advance
        /// exactly one file.
        /// </summary>
        protected void IncrementProgress(int divider = 1)
        {
            if (mIncrementProgressDelegate != null)
                mIncrementProgressDelegate(divider);
        }
        public abstract bool Convert(string dstFolderPath);
        
        protected void InitializeTemporaryPath()
        {
            // The last segment is the current DateTime ticks, so each call normally gets a fresh
            // folder under the user's temp directory.
            mTemporaryFolderPath = Path.Combine(Path.GetTempPath(), "Zallanex Electric", 
                "FennoZa S1 Studio", DateTime.Now.Ticks.ToString());
            if (!Directory.Exists(mTemporaryFolderPath)) Directory.CreateDirectory(mTemporaryFolderPath);
        }

        /// <summary>
        /// Failures are logged and turned into false, never thrown. On a name clash a numbered name
        /// is chosen and the warning flag is set. protocolType is passed on to the files manager
        /// for related files.
        /// </summary>
        protected bool CopyFileToDst(string srcFilePath, string dstFilePath, int protocolType)
        {
            try
            {
                var dstDirectory = Path.GetDirectoryName(dstFilePath);
                if (!Directory.Exists(dstDirectory))
                {
                    Directory.CreateDirectory(dstDirectory);
                }

                if (System.IO.File.Exists(dstFilePath))
                {
                    ConversionGeneratedWarnings = true;

                    // Change the name of the file
                    dstFilePath = GetUniqueFilePath(dstFilePath);
                    ChangeMessage(String.Format("{0}: {1}", LanguageResources.GetString("FileAlreadyExistsInDestinationOutputFileRenamedTo"), Path.GetFileName(dstFilePath)));
                    
                    // Check if the file still exists
                    if (System.IO.File.Exists(dstFilePath))
                    {
                        // Reached only when every numbered name up to _100 is taken; File.Copy
                        // below then overwrites that last candidate.
                        ChangeMessage(String.Format("{0}...", LanguageResources.GetString("OverwritingFile")));
                    }
                }

                System.IO.File.Copy(srcFilePath, dstFilePath, true);

                // Related files are copied only after the main copy; an exception here still
                // returns false although the main file is already written.
                FilesManager.CopyRelatedFiles(srcFilePath, dstFilePath, protocolType);

                return true;
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
            }

            return false;
        }

        /// <summary>
        /// Tries name_1 up to name_100 in the same folder and returns the first free one, or
        /// name_100 when all are taken. Example: with report.txt and report_1.txt present, the loop
        /// moves on to _2 and returns report_2.txt.
        /// </summary>
        private string GetUniqueFilePath(string filePath)
        {
            var directory = Path.GetDirectoryName(filePath);
            var fileNameWoExt = Path.GetFileNameWithoutExtension(filePath);
            var fileExt = Path.GetExtension(filePath);
            int index = 1;
            
            var newFilePath = Path.Combine(directory, $"{fileNameWoExt}_{index}{fileExt}");

            while (System.IO.File.Exists(newFilePath) && index <= 100)
            {
                newFilePath = Path.Combine(directory, $"{fileNameWoExt}_{index++}{fileExt}");
            }

            return newFilePath;
        }

        /// <summary>
        /// Deletes the folder recursively; failures such as locked files are logged, not thrown.
        /// </summary>
        protected void CleanupTemporaryPath()
        {
            try
            {
                if (Directory.Exists(mTemporaryFolderPath))
                {
                    Directory.Delete(mTemporaryFolderPath, true);
                }
            }
            catch (Exception e)
            {
                EventLogger.Instance.WriteException(e);
            }
        }

        public abstract ISettingsDocumentsConverter Clone(DataFile newSrcFile);
    }
}
