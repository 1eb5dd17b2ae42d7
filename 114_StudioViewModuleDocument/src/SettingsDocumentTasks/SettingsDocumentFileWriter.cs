using System.Windows.Forms;

using Melrovex.Globalization;
using Studio.Data.Facade.Workers;
using Studio.View.Library;
using Studio.Data.Driver.File;

namespace Studio.View.Module.Document.SettingsDocumentTasks
{
    /// <summary>
    /// This class is the base class of the classes that save the settings document (SettingsDocument)
    /// to file depending on the type of the settings file (internal, AFileNamed or external, ExternalFile). 
    /// </summary>
    public class SettingsDocumentFileWriter
    {
        #region Protected methods
        /// <summary>
        /// Saves the data.
        /// </summary>
        /// <param name="viewInstance">The view instance.</param>
		/// <param name="fileWrapper">The settings file.</param>
        /// <param name="markAsSaved">The mark as saved.</param>
        protected void SaveData(ISettingsDocumentView viewInstance, AFileSetting fileWrapper, MarkAsNonModified markAsSaved)
        {
            // Display the data in read-only mode during saving
            viewInstance.SetViewState(false, LanguageResources.GetString("Saving"), false);

            // Write the settings file
            SettingsDocumentWriteToFileWorker worker = new SettingsDocumentWriteToFileWorker(fileWrapper, viewInstance as SettingsDocument, markAsSaved);
            // The worker runs in the background, but this method waits for it so that callers see
            // the file written when SaveData returns.
            worker.RunWorkerAsync();
            while (worker.IsBusy)
            {
                // Pumping messages keeps the window painting while it waits; this also lets other
                // UI events run, including re-entrant calls into this code.
                Application.DoEvents();
            }
        }
        #endregion
    }
}
