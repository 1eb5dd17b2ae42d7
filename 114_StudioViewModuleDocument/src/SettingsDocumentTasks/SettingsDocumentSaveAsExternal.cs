using System;
using System.IO;
using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.File;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.View.Library;
using Studio.View.Module.Document.Analyzers;
using Studio.MsgBox;

namespace Studio.View.Module.Document.SettingsDocumentTasks
{
    /// <summary>
    /// This class is the base class of the classes that save the settings document (SettingsDocument)
    /// to file depending on the type of the settings file (internal, AFileNamed or external, ExternalFile). 
    /// </summary>
    public class SettingsDocumentSaveAsExternal : SettingsDocumentFileWriter
    {
		#region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="SettingsDocumentSaveAsExternal"/> class.
        /// </summary>
        public SettingsDocumentSaveAsExternal()
            : base()
        {
        }
        #endregion
        #region Public methods
        /// <summary>
        /// Saves the specified view instance.
        /// </summary>
        /// <param name="viewInstance">The view instance.</param>
        /// <param name="fileProxy">The file proxy.</param>
        /// <param name="headerAnalyser">The header analyser.</param>
        /// <param name="markAsSaved">The mark as saved.</param>
        /// <param name="fileWrapper">The settings file.</param>
        public bool SaveAs
        (
            ISettingsDocumentView viewInstance,
            IFileProxy fileProxy,
            SettingsDocumentHeaderAnalyser headerAnalyser,
            AFileSetting fileWrapper,
            MarkAsNonModified markAsSaved
        )
        {
            bool result = false;
            using (SaveFileDialog lDialog = new SaveFileDialog())
            {
                // The filter offers only the current file's extension, lower-cased, so the new
                // name keeps the same file type.
                string extension = Path.GetExtension(fileProxy.Path).ToLower();
                lDialog.Filter = string.Format(
                    "{0} (*{1})|*{1}",
                    LanguageResources.GetString("SettingFiles"),
                    extension);
                lDialog.FilterIndex = 1;
                lDialog.OverwritePrompt = true;
                lDialog.RestoreDirectory = true;

                if (lDialog.ShowDialog(ServicesManager.Get<IApplicationController>().GetActiveForm() ) == DialogResult.OK)
                {
                    // The old path is kept so the external path can be put back if the save fails.
                    string filePath = fileProxy.Path;
                    IExternalFileProxy extendedProxy = fileProxy as IExternalFileProxy;
                    Cursor lCursor = Cursor.Current;
                    try
                    {
                        Cursor.Current = Cursors.WaitCursor;

                        // The wrapper gets the new name and folder before the header update and
                        // save, because the save writes to the location held by the wrapper.
                        fileWrapper.FileName = Path.GetFileName( lDialog.FileName );
                        fileWrapper.FilePath = Path.GetDirectoryName( lDialog.FileName );

                        // Update the Comment that is user defined
                        headerAnalyser.UpdateSettingsHeader(fileWrapper);

                        // Proceed to the saving of the data to the temporary file
                        this.SaveData( viewInstance, fileWrapper, markAsSaved);
                        
                        // Update the external file path (original)
                        if (extendedProxy != null)
                        {
                            // The proxy is pointed at the new file only after SaveData returns,
                            // and it stops being treated as temporary.
                            extendedProxy.ExternalPath = lDialog.FileName;
                            extendedProxy.IsTemporary = false;
                        }
                        fileProxy.TypedData.Name = Path.GetFileName( lDialog.FileName );
   
                        result = true;
                    }
                    catch ( Exception ex )
                    {
                        // On failure the external path is restored; the wrapper's FileName and
                        // FilePath keep the new values.
                        if ( extendedProxy != null )
                        {
                            extendedProxy.ExternalPath = filePath;
                        }

                        string lMessage = string.Format( "{0} : {1}", LanguageResources.GetString( "CannotWriteFile" ), ex.Message );
                        EventLogger.Instance.WriteException( lMessage, ex );
                        // The error is shown in the view and logged rather than thrown, and SaveAs
                        // returns false.
                        viewInstance.SetViewState( false, lMessage, true);
                    }
                    finally
                    {
                        Cursor.Current = lCursor;
					}
                }
            }
            return result;
         }
        #endregion
    }
}
