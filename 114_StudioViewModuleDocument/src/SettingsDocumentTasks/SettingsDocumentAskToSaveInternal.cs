using System.IO;
using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.Data.Driver.File;
using Studio.Data.Facade.Workers;
using Studio.Data.Library;
using Studio.Data.Library.File;
using Studio.Infrastructure;
using Studio.Logger;
using Studio.MsgBox;
using Studio.View.Library;
using Studio.View.Module.Document.Analyzers;

namespace Studio.View.Module.Document.SettingsDocumentTasks
{
    /// <summary>
    /// This class is the base class of the classes that save the settings document (SettingsDocument)
    /// to file depending on the type of the settings file (internal, AFileNamed or external, ExternalFile). 
    /// </summary>
    public class SettingsDocumentAskToSaveInternal : SettingsDocumentFileWriter
    {
		#region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="SettingsDocumentAskToSaveInternal"/> class.
        /// </summary>
        public SettingsDocumentAskToSaveInternal()
            : base()
        {
        }
        #endregion
        #region Public methods
        /// <summary>
        /// Try to save the settings to file.
        /// </summary>
        /// <param name="viewInstance">The view instance.</param>
        /// <param name="fileProxy">The file proxy.</param>
        /// <param name="headerAnalyser">The header analyser.</param>
        /// <param name="markAsSaved">The mark as saved.</param>
        /// <param name="fileWrapper">The settings file.</param>
        public bool TrySave
        (
            ISettingsDocumentView viewInstance,
            IFileProxy fileProxy,
            SettingsDocumentHeaderAnalyser headerAnalyser,
            AFileSetting fileWrapper,
            MarkAsNonModified  markAsSaved
        )
        {
            bool shippingResult = true;

            // Check for readonly attribute
            if ( fileProxy.FileIsReadOnly )
            {
                // For a read-only file the user can only accept losing the changes (returns true)
                // or cancel closing (returns false); nothing is saved.
                DialogResult msgBoxResult = StudioMessageBox.Show(string.Format("{0}\n{1}\n{2}",
                    LanguageResources.GetString("TheFollowingFileIsReadOnly"),
                    fileProxy.Path,
                    LanguageResources.GetString("ChangesWillBeLostWouldYouLikeToContinue")),
                    LanguageResources.GetString("Warning"),
                    MessageBoxButtons.OKCancel,
                    MessageBoxIcon.Warning,
                    MessageBoxDefaultButton.Button2 );
                shippingResult = (msgBoxResult == DialogResult.OK) ? true : false ;
                return shippingResult;
            }

            // Yes saves and then allows closing, No allows closing without saving, and Cancel or
            // any other result not listed keeps the document open.
            switch (StudioMessageBox.Show(string.Format("{0}: {1}?", LanguageResources.GetString("SaveChanges"), fileProxy.Name),
                                          LanguageResources.GetString("Warning"),
                                          MessageBoxButtons.YesNoCancel,
                                          MessageBoxIcon.Warning, 
                                          MessageBoxDefaultButton.Button3 ))
            {
                case DialogResult.Yes:
                    shippingResult = true;
                    // The comment buffer is copied into the header before the data are written, so
                    // the saved file contains the comment.
                    headerAnalyser.UpdateSettingsHeader(fileWrapper);
                    this.SaveData( viewInstance, fileWrapper, markAsSaved);
                    break;
                case DialogResult.No:
                    shippingResult = true;
                    break;
                case DialogResult.Cancel:
                    shippingResult = false;
                    break;
            }
            return shippingResult;
        }
        #endregion
    }
}
