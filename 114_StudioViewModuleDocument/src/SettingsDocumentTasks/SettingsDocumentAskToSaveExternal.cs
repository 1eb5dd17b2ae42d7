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
    public class SettingsDocumentAskToSaveExternal
    {
        #region Constructor
        /// <summary>
        /// Initializes a new instance of the <see cref="SettingsDocumentAskToSaveExternal"/> class.
        /// </summary>
        public SettingsDocumentAskToSaveExternal()
        {
        }
        #endregion
        #region Public methods
        /// <summary>
        /// Try to save the settings to file.
        /// </summary>
        /// <param name="fileProxy">The file proxy.</param>
        public bool TrySave(IFileProxy fileProxy)
        {
            string message = string.Format( "{0} {1}. {2}",
                fileProxy.Name,
                LanguageResources.GetString("WasModified"),
                LanguageResources.GetString("DoYouRealyWantCloseIt"));

            if ( StudioMessageBox.Show( message,
                LanguageResources.GetString( "Warning" ),
                MessageBoxButtons.OKCancel,
                MessageBoxIcon.Warning,
                MessageBoxDefaultButton.Button2 ) != DialogResult.OK )
            {
                return false;
            }

            return true;
        }
        #endregion
    }
}
