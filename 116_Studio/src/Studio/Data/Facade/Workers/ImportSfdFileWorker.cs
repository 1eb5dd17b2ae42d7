namespace Studio.Data.Facade.Workers
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.Windows.Forms;

    using Studio.Data.Model.Configuration;
    using Studio.Settings.Properties;

    using Melrovex.Globalization;
    using Studio.Data.Library;
    using Studio.Data.Model;
    using Studio.Data.Driver.File.Iec103;
    using Studio.Data.Facade.FilesManagement;
    using Studio.MsgBox;

    /// <summary>
    /// This worker is used to import a sfd file in iec103 project tree.
    /// </summary>
    public class ImportSfdFileWorker : Studio.Data.Facade.BackgroundOperation
    {
        /// <summary>
        /// The file folder proxy.
        /// </summary>
        private IFileFolderProxy mFolderProxy;

        /// <summary>
        /// The data facade instance.
        /// </summary>
        private IDataFacade mDataFacade;

        /// <summary>
        /// The files manager.
        /// </summary>
        private IFilesManager mFilesManager;

        /// <summary>
        /// The file(s) to be imported.
        /// </summary>
        private string mOpenFileName;

        /// <summary>
        /// 20 for COMTRADE_BINARY, 21 for COMTRADE_ASCII.
        /// </summary>
        private const int COMTRADEBINARY = 20;

        /// <summary>
        /// Comtrade 2001 version parameter
        /// </summary>
        private const int COMTRADE_2001 = 40;

        /// <summary>
        /// mDmodReferenceLng = 1, To use node reference name
        /// </summary>
        private const int DMODREFERENCELNG = 1;

        /// <summary>
        /// mDmodReferenceLng = 2, To use node regional name
        /// </summary>
        private const int DMODREGIONALLNG = 2;

        /// <summary>
        /// The SFD extension.
        /// </summary>
        private const string SFD_EXTENSION = "SFD";

        /// <summary>
        /// The CFG file extension.
        /// </summary>
        private const string CFG_DOT_EXTENSION = ".cfg";

        /// <summary>
        /// The DAT file extension.
        /// </summary>
        private const string DAT_DOT_EXTENSION = ".dat";

        /// <summary>
        /// The HDR file extension.
        /// </summary>
        private const string HDR_DOT_EXTENSION = ".hdr";

        /// <summary>
        /// The SFD file extension
        /// </summary>
        private const string SFD_DOT_EXTENSION = ".sfd";

        /// <summary>
        /// The 1st position of three combination letters of the extension
        /// </summary>
        private readonly char[] xxt1stPos = new char[] { 'D', 'F', 'K', 'M', 'P', 'Q', 'R', 'S', 'T', 'U', 'W' };

        /// <summary>
        /// The 2nd position of three combination letters of the extension
        /// </summary>
        private readonly char[] xxt2ndPos = new char[] { '1', '2', '3', '4', '5', '6', '7', '8', '9' };

        /// <summary>
        /// The 3rd position of three combination letters of the extension
        /// </summary>
        private readonly char[] xxt3rdPos = new char[] { 'T' };

        /// <summary>
        /// Initializes a new instance of the <see cref="ImportSfdFileWorker"/> class.
        /// </summary>
        /// <param name="dataFacade">
        /// The data facade instance
        /// </param>
        /// <param name="filesManager">
        /// The files manager.
        /// </param>
        /// <param name="folderProxy">
        /// The folder proxy.
        /// </param>
        /// <param name="openFileName">
        /// The file path to be imported to IEC103 project tree.
        /// </param>
        public ImportSfdFileWorker(IDataFacade dataFacade, IFilesManager filesManager, IFileFolderProxy folderProxy, string openFileName)
        {
            this.mDataFacade = dataFacade;
            this.mFilesManager = filesManager;
            this.mFolderProxy = folderProxy;
            this.mOpenFileName = openFileName;
        }

        /// <summary>
        /// Checks and imports the file.
        /// </summary>
        /// <param name="e">
        /// The <see cref="System.ComponentModel.DoWorkEventArgs"/> that contains the event data.
        /// </param>
        protected override void OnDoWork(System.ComponentModel.DoWorkEventArgs e)
        {
            try
            {
                ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("Importing"), this.mOpenFileName));

                // The steps run in order: existence and size first, then the extension check,
                // which can ask the user, and only then the conversion.
                this.Succeeded = this.CheckInputFile(this.mOpenFileName);
                if (!this.Succeeded)
                {
                    return;
                }

                this.Succeeded = this.CheckInputFileExtension(this.mOpenFileName);
                if (!this.Succeeded)
                {
                    ChangeMessage(string.Format("{0}: {1}", LanguageResources.GetString("FileHasWrongExtension"), this.mOpenFileName));
                    return;
                }
                
                this.Succeeded = this.ImportSfdFile(this.mOpenFileName);
            }
            catch (Exception exception)
            {
                ChangeMessage(exception.Message);
                System.Diagnostics.Trace.WriteLine(exception.ToString(), "ImportSfdFileWorker OnDoWork exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
                this.Succeeded = false;
            }
        }


        /// <summary>
        /// Check whether a file exist or not.
        /// </summary>
        /// <param name="inputFilePath">The file to check.</param>
        /// <returns>True if exist; otherwise, false.</returns>
        private bool CheckInputFile(string inputFilePath)
        {
            var file = new FileInfo(inputFilePath);
            if (!file.Exists)
            {
                var error = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("FileNotExistOnDisk"));
                ChangeMessage(error);
                return false;
            }

            // A zero-length file is rejected before any conversion is tried.
            if (file.Length <= 0)
            {
                var error = string.Format("{0}: {1}", LanguageResources.GetString("Error"), LanguageResources.GetString("EmptyFile"));
                ChangeMessage(error);
                return false;
            }

            return true;
        }


        /// <summary>
        /// Check the extension of the file to be imported.
        /// </summary>
        /// <param name="inputFilePath">file path.</param>
        /// <returns>True if extension is valid, otherwise false.</returns>
        private bool CheckInputFileExtension(string inputFilePath)
        {
            // Only the last extension counts; for "a.b.sfd" it is ".sfd", and the leading dot is
            // removed before the check.
            var extension = Path.GetExtension(inputFilePath);
            if (!string.IsNullOrEmpty(extension))
            {
                var text = extension.Substring(1);
                if (text.Length == 3 && this.CheckInputFileExtensionPattern(text))
                {
                    return true;
                }
            }

            var msg = string.Format(LanguageResources.GetString("FileHasUnknownExtensionMessage"), inputFilePath, extension);
            // An unknown extension is not fatal; the import goes on only if the user answers Yes.
            return this.WaitForUserChoice(msg, BackgroundChoiceButtons.YesNo) == DialogResult.Yes;
        }


        /// <summary>
        /// Check the extension pattern.
        /// </summary>
        /// <param name="extension">The extension.</param>
        /// <returns>true when match; otherwise, false.</returns>
        private bool CheckInputFileExtensionPattern(string extension)
        {
            if (this.isSFDExtension(extension))
            {
                return true;
            }
            
            // Make sure all the letters are lower and upper case
            string ext = extension.ToUpperInvariant();

            // A three-letter extension matches when its letters come from the three sets in order,
            // ignoring case; for example "d5t" is upper-cased to "D5T" and is accepted.
            return (Array.Exists<char>(this.xxt1stPos, item => item == ext[0]) &&
                    Array.Exists<char>(this.xxt2ndPos, item => item == ext[1]) &&
                    Array.Exists<char>(this.xxt3rdPos, item => item == ext[2]));
        }

        /// <summary>
        /// Check the extension is .sfd
        /// </summary>
        /// <param name="extension">the input extension</param>
        /// <returns>true when match; otherwise, false.</returns>
        private bool isSFDExtension(string extension)
        {
            if (ImportSfdFileWorker.SFD_EXTENSION.Equals(extension, StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Import the file to the IEC103 project tree.
        /// </summary>
        /// <param name="inputPath">The file to be imported.</param>
        /// <returns>true when success; otherwise, false.</returns>
        private bool ImportSfdFile(string inputPath)
        {
            bool result = true;

            // prepare a temp folder for the process
            string tempFolderPath = Path.Combine(Path.Combine(Path.Combine(Path.GetTempPath(), "Zallanex Electric"), "FennoZa S1 Studio"), Path.GetRandomFileName());
            if (!Directory.Exists(tempFolderPath))
            {
                Directory.CreateDirectory(tempFolderPath);
            }

            // Import!
            string inputFileName = Path.GetFileName(inputPath);
            string inputFileNameNoExt = Path.GetFileNameWithoutExtension(inputPath);
            try
            {
                // copy input file into temp folder
                string tempInputPath = Path.Combine(tempFolderPath, inputFileName);
                // The converter works on a copy, so its output files land beside the copy rather
                // than beside the source file.
                System.IO.File.Copy(inputPath, tempInputPath);
                // The output path has no extension; the converter is expected to write the .cfg
                // and its related files under this base name.
                string tempOutputPath = Path.Combine(tempFolderPath, inputFileNameNoExt);


                string dataModelPath = AIec103File.GetDataModelDir();

                int dmodReferenceLng;
                // True selects the reference-name language, false the regional one.
                if (Settings.Default.IEC103DataModelLanguage)
                {
                    // English
                    dmodReferenceLng = DMODREFERENCELNG;
                }
                else
                {
                    // regional
                    dmodReferenceLng = DMODREGIONALLNG;
                }

                base.ChangeMessage(string.Format("{0} {1}...", LanguageResources.GetString("ConvertingFile"), inputPath));
                // A return value of 0 means success; any other value counts as a failed
                // conversion.
                if (AIec103ComtradeProvider.Convert(tempInputPath, tempOutputPath, dataModelPath, COMTRADEBINARY, COMTRADE_2001, dmodReferenceLng) == 0)
                {
                    base.ChangeMessage(LanguageResources.GetString("FileConversionSuccessed"));
                    string cfgFileName = inputFileNameNoExt + CFG_DOT_EXTENSION;

                    // find the .cfg file - this is the main file to be added
                    string cfgFilePath = Path.Combine(tempFolderPath, cfgFileName);

                    // Only the .cfg path is passed on; the related files with the same base name
                    // are found from it.
                    result = this.AddFileToSystem(cfgFilePath);
                }
                else
                {
                    result = false;
                    base.ChangeMessage(LanguageResources.GetString("FileConversionFailed"));
                }
            }
            catch (Exception exception)
            {
                result = false;
                ChangeMessage(exception.Message);
                System.Diagnostics.Trace.WriteLine(exception.ToString(), "ImportSfdFileWorker ImportSfdFile exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            }
            finally
            {
                // cleanup temp folder
                try
                {
                    // Recursive delete; a failure here is only logged and does not change the
                    // result.
                    Directory.Delete(tempFolderPath, true);
                }
                catch (Exception exception)
                {
                    Trace.WriteLine(exception.ToString(), "ImportSfdFileWorker ImportSfdFile() cleanup Exception");
                    Studio.Logger.EventLogger.Instance.WriteException(exception);
                }
            }

            return result;
        }


        /// <summary>
        /// This method is used to add a file to system.
        /// </summary>
        /// <param name="sourceFilePath">The path of the file to be added.</param>
        /// <returns>false if the user cancelled the rename; otherwise, true.</returns>
        private bool AddFileToSystem(string sourceFilePath)
        {
            bool result = true;

            // The file name of the .cfg, which is also the name the element gets in the folder
            // unless the user renames it.
            string sourceFilePathCFG = Path.GetFileName(sourceFilePath);

            string fileName = sourceFilePathCFG;

            var destinationFilePath = Path.Combine(FileUtilities.GetFullPath(this.mFolderProxy.Data), fileName);

            ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("AddingAFile"), fileName));

            // check if the name does not already exist in DataFileFolder, then propose a different name
            if (StorageManager.StorageUtils.ContainsName(sourceFilePathCFG, this.mFolderProxy.TypedData.Elements))
            {
                ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("ElementAlreadyExist"), fileName));

                // try one more
                ChangeMessage(string.Format("{0}: {1}...", LanguageResources.GetString("Renaming"), fileName));
                // An empty result means the dialog was cancelled or the same name was kept; both
                // end the import as cancelled.
                fileName = this.ChangeFileName(destinationFilePath, sourceFilePathCFG);

                // Check!
                if (string.IsNullOrEmpty(fileName))
                {
                    // user cancelled
                    Canceled = true;
                    return false;
                }

                ChangeMessage(string.Format("{0}: {1}.", LanguageResources.GetString("FileRenamed"), fileName));

                // recompute destination file path
                destinationFilePath = Path.Combine(FileUtilities.GetFullPath(this.mFolderProxy.Data), fileName);
            }

            try
            {
                // copy the .cfg file
                System.IO.File.Copy(sourceFilePath, destinationFilePath, true);

                // get other (related) files (every file with the same name as .cfg)
                var relatedFilesList = this.mFilesManager.GetExistRelatedFiles(sourceFilePath, this.mFolderProxy.TypedData.ProtocolType);

                // check if there are some files to copy...
                if (relatedFilesList.Count > 0)
                {
                    // build some text...
                    var relatedFilesText = new System.Text.StringBuilder();
                    foreach (var relatedFileFullPath in relatedFilesList)
                    {
                        relatedFilesText.Append(string.Format(" {0}", Path.GetFileName(relatedFileFullPath)));
                    }

                    // log
                    ChangeMessage(string.Format("{0}:{1}...", LanguageResources.GetString("CopyingRelatedElements"), relatedFilesText.ToString()));

                    // copy
                    this.mFilesManager.CopyRelatedFiles(sourceFilePath, destinationFilePath, this.mFolderProxy.TypedData.ProtocolType, true, false);
                }

                // The element is registered only after all copies succeed. An exception is logged
                // but result stays true, so a failed copy is still reported as success.
                this.mDataFacade.MainContainer.Insert(new Studio.Data.Model.Configuration.DataFile(-1, fileName, this.mFolderProxy.Data), this.mFolderProxy.Data);
            }
            catch (Exception exception)
            {
                // log
                ChangeMessage(string.Format("{0} {1}...", LanguageResources.GetString("CannotImportThisItem"), sourceFilePathCFG));
                
                System.Diagnostics.Trace.WriteLine(exception.ToString(), "ImportSfdFileWorker AddFileToSystem exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            }
            return result;
        }

        /// <summary>
        /// Change the filename via dialog
        /// </summary>
        /// <param name="filePath">file path</param>
        /// <param name="oldFileName">old filename</param>
        /// <returns>String empty if the user cancelled the rename process
        ///          Otherwise, retuns the new file name.</returns>
        private string ChangeFileName(string filePath, string oldFileName)
        {
            // a different name
            string newName = string.Empty;

            // the extension of the current selected element
            var oldExtension = string.Empty;
            // GetExtension can throw on invalid path characters; in that case the extension stays
            // empty.
            try
            {
                oldExtension = System.IO.Path.GetExtension(oldFileName);
            }
            catch (Exception exception)
            {
                Trace.WriteLine(exception.ToString(), "ImportSfdFileWorker ChangeFileName Path.GetExtension exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            }

            // extract all the elements names
            List<string> existingFileNames = new List<string>();
            foreach (var item in this.mFolderProxy.TypedData.Elements)
            {
                existingFileNames.Add(item.Name);
            }

            using (Studio.View.Controls.Dialog.ElementRenameDialog dlg = new Studio.View.Controls.Dialog.ElementRenameDialog(oldFileName, filePath))
            {
                dlg.MaxNameLength = this.mFolderProxy.MaxNameLength;
                dlg.AlreadyUsedNames = existingFileNames;
                // Names are compared without case, in line with the case-insensitive duplicate
                // check below.
                dlg.IgnoreCase = true;
                DialogResult result = dlg.ShowDialog(Studio.Infrastructure.ServicesManager.Get<Studio.Infrastructure.IApplicationController>().GetActiveForm());
                if (result == DialogResult.OK)
                {
                    // Returning the old name unchanged is treated like a cancel: newName stays
                    // empty.
                    if (!dlg.ElementName.Equals(oldFileName))
                    {
                        newName = dlg.ElementName;
                    }
                }
            }

            // check extension to avoid boubling it (e.g. file.cfg.cfg)
            var newExtension = string.Empty;
            try
            {
                // For an empty name (after a cancel) the extension is empty and the append below
                // is skipped.
                newExtension = System.IO.Path.GetExtension(newName);
            }
            catch (Exception exception)
            {
                Trace.WriteLine(exception.ToString(), "ImportSfdFileWorker ChangeFileName newExtension exception");
                Studio.Logger.EventLogger.Instance.WriteException(exception);
            }
            finally
            {
                // never null
                if (!string.IsNullOrEmpty(newExtension))
                {
                    newExtension = newExtension.Trim();
                }
                else
                {
                    newExtension = string.Empty;
                }
            }

            // if the name is not empty and the extension differs, append the old extension...
            if (!String.IsNullOrEmpty(newName.Trim()) && !newExtension.Equals(oldExtension, StringComparison.CurrentCultureIgnoreCase))
            {
                // adding withe extension
                newName = string.Format("{0}{1}", newName, oldExtension);

                // just in case (rename with .cfg what is already present in sfd list)
                if (existingFileNames.FindIndex(x => x.Equals(newName, StringComparison.OrdinalIgnoreCase)) != -1)
                {
                    newName = this.ChangeFileName(filePath, newName);
                }
            }

            return newName;
        }  
    }
}
