using System;
using System.IO;
using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.Data.Facade;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.File;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Logger;
using Studio.View.Controls.Dialog;
using Studio.View.Library;
using Studio.View.Module.Document.Analyzers;
using Studio.Infrastructure;
using Studio.MsgBox;

namespace Studio.View.Module.Document.SettingsDocumentTasks
{
    /// <summary>
    /// This class is the base class of the classes that save the settings document (SettingsDocument)
    /// to file depending on the type of the settings file (internal, AFileNamed or external, ExternalFile). 
    /// </summary>
    public class SettingsDocumentSaveAsInternal : SettingsDocumentFileWriter
    {
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="SettingsDocumentSaveAsInternal"/> class.
        /// </summary>
        public SettingsDocumentSaveAsInternal()
            : base()
        {
        }
        #endregion
        #region Public methods
        /// <summary>
        /// Saves the specified view instance.
        /// </summary>
        /// <param name="dataFacade">The data facade.</param>
        /// <param name="viewInstance">The view instance.</param>
        /// <param name="fileProxy">The file proxy.</param>
        /// <param name="headerAnalyser">The header analyser.</param>
        /// <param name="markAsSaved">The mark as saved.</param>
        /// <param name="newFileData">The new file data.</param>
        /// <param name="fileWrapper">The settings file.</param>
        public bool SaveAs
        (
            ISettingsDocumentView viewInstance,
            IFileProxy fileProxy,
            SettingsDocumentHeaderAnalyser headerAnalyser,
            AFileSetting fileWrapper,
            MarkAsNonModified markAsSaved,
            ref DataFile newFileData, IDataFacade dataFacade)
        {
            bool result = false;

            // Get the device data asso. ciated with the file proxy
            DataFileFolder lParentDataFileFolder = fileProxy.Data.GetFirstParentByType<DataFileFolder>();
            // Without a parent folder that the facade holds a proxy for, there is nowhere to place
            // the copy, so the user is told and nothing is saved.
            if ( lParentDataFileFolder == null || !dataFacade.Proxies.Contains( lParentDataFileFolder ) )
            {
                StudioMessageBox.Show( ServicesManager.Get<IApplicationController>().GetActiveForm(),
                    LanguageResources.GetString("CannotSaveDocumentAtThisTime"),
                    LanguageResources.GetString("Error"),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Hand);
                return false;
            }

            // Get the device folder proxy
            IFileFolderProxy parentFolderProxy = dataFacade.Proxies[lParentDataFileFolder] as IFileFolderProxy;

            // Compute proposed temporary name
            string proposedFileNameTemp = parentFolderProxy.GetNextFileName();
            // The extension of the proposed name becomes the required extension for whatever name
            // the user types.
            string extension = Path.GetExtension(proposedFileNameTemp).ToLower();

            string caption = LanguageResources.GetString("SaveAs");
            string title = LanguageResources.GetString("SaveFileWithANewName");
            bool deviceStatus = true;
            FileMaintainDialog lDialog = new FileMaintainDialog( caption, title, parentFolderProxy.Path, deviceStatus );
            lDialog.ElementName = Path.GetFileName( proposedFileNameTemp );
            lDialog.ElementDescription = string.Format(LanguageResources.GetString("OriginalDocument"), fileProxy.Name);
            
            // The dialog reopens while the chosen name is already taken; Cancel leaves the loop
            // and returns false.
            while (lDialog.ShowDialog() == DialogResult.OK)
            {
                // Set Proper extension
                if (!Path.GetExtension(lDialog.ElementName).Equals(extension, StringComparison.InvariantCultureIgnoreCase))
                {
                    // A name without the expected extension gets it appended, so "Copy" with
                    // extension ".xml" becomes "Copy.xml".
                    lDialog.ElementName += extension;
                }

                if (!this.CheckFileExists(parentFolderProxy, fileProxy, lDialog.ElementName))
                {
                    Cursor lCursor = Cursor.Current;
                    try
                    {
                        Cursor.Current = Cursors.WaitCursor;

                        // get the directory from the original file
                        string newFilePath = Path.GetDirectoryName( fileProxy.Path );
                        
                        string newFileName = lDialog.ElementName;
                        string newFileDescription= lDialog.ElementDescription;

                        fileWrapper.FileName = newFileName;
                        fileWrapper.FilePath = newFilePath;

                        // Update the Comment that is user defined
                        headerAnalyser.UpdateSettingsHeader(fileWrapper);

                        // Proceed to the saving of the data to the temporary file
                        this.SaveData( viewInstance, fileWrapper, markAsSaved);

                        // Clone the element
                        newFileData = (DataFile)fileProxy.Data.Clone();
                        // The clone is handed back through newFileData so the caller can add it to
                        // the project; it is set only after the save returns.
                        newFileData.Name = newFileName;
                        newFileData.Description = newFileDescription;

                        result = true;
                    }
                    finally
                    {
                        Cursor.Current = lCursor;
                    }

                    // Leaving the loop after one successful save stops the dialog from reopening.
                    break;
                }
            }
            return result;
        }
        /// <summary>
        /// Checks if a file in the parentElement exists with the proposed name.
        /// </summary>
        /// <param name="folderProxy">The parent file folder proxy.</param>
        /// <param name="fileProxy">The file proxy.</param>
        /// <param name="proposedFileName">The name of the file file to check.</param>
        /// <returns>True a file with the proposed name exist.</returns>
        private bool CheckFileExists(IFileFolderProxy folderProxy, IFileProxy fileProxy, string proposedFileName)
        {
            bool result = false;
            IElement newParentElement = fileProxy.Data.Parent;
            if (newParentElement != null)
            {
                foreach ( IElement lElement in newParentElement.Elements )
                {
                    if ( lElement.Name.Equals( proposedFileName, StringComparison.OrdinalIgnoreCase))
                    {
                        result = true;
                        break;
                    }
                }
            }

            if ( File.Exists( Path.Combine( folderProxy.Path, proposedFileName )))
            {
                result = true;
            }
            return result;
        }
        #endregion
    }
}
