using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.Data.Facade.Workers;
using Studio.Data.Library.File;
using Studio.Data.Driver.File;
using Studio.Data.Library;
using Studio.Data.Model.Configuration;
using Studio.Data.Model;
using Studio.View.Controls.Dialog;
using Studio.View.Library;
using Studio.View.Module.Document.Analyzers;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.MsgBox;

namespace Studio.View.Module.Document.SettingsDocumentTasks
{
    /// <summary>
    /// This class is the base class of the classes that save the settings document (SettingsDocument)
    /// to file depending on the type of the settings file (internal, AFileNamed or external, ExternalFile). 
    /// </summary>
    public class SettingsDocumentSave : SettingsDocumentFileWriter
    {
        #region Public methods
        /// <summary>
        /// Saves the specified view instance.
        /// </summary>
        /// <param name="viewInstance">The view instance.</param>
        /// <param name="fileProxy">The file proxy.</param>
        /// <param name="headerAnalyser">The header analyser.</param>
        /// <param name="markAsSaved">The mark as saved.</param>
        /// <param name="fileWrapper">The settings file.</param>
        public void Save
        (
            ISettingsDocumentView viewInstance,
            IFileProxy fileProxy,
            SettingsDocumentHeaderAnalyser headerAnalyser,
            AFileSetting fileWrapper,
            MarkAsNonModified markAsSaved
        )
        {
            // A read-only file is reported and the save is abandoned before the header or data are
            // touched.
            if (fileProxy.FileIsReadOnly)
            {
                StudioMessageBox.Show( string.Format("{0}\n{1}\n{2}",
                    LanguageResources.GetString( "TheFollowingFileIsReadOnly" ),
                    fileProxy.Path, 
                    LanguageResources.GetString( "ChangesCanNotBeSaved" )),
                    LanguageResources.GetString( "Warning" ),
                    MessageBoxButtons.OK,
                    MessageBoxIcon.Warning);
                return;
            }

            // The previous cursor is kept so the finally block can restore it even if the header
            // update or the save throws.
            Cursor cursor = Cursor.Current;
            try
            {       
                Cursor.Current = Cursors.WaitCursor;

                // Update the Comment that is user defined
                headerAnalyser.UpdateSettingsHeader( fileWrapper );

                // Proceed to the saving of the data to the temporary file
                this.SaveData( viewInstance, fileWrapper, markAsSaved);
            }
            finally
            {
                Cursor.Current = cursor;
            } 
        }
        #endregion
    }
}
